' Copies, merges and validates attribute values between ArcGIS features, and writes polylines (a
' polygon's boundary or a given line) into a target line layer. ET_GetValidFieldValues builds an
' index-to-text map of the copyable source values, and both polyline-writing functions use it to
' fill the new feature. After writing, they hand a spatially filtered cursor to the intersect or
' split helpers. ET_PasteAttributes walks a cursor and calls ET_UpdateAttributes for each feature,
' which applies a name-to-text map and commits each row through the cursor.
' ET_MergeUpdateAttributes and ET_GetAttDic work on per-field rule objects that carry a pair name
' and a union rule.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor

Namespace GeometryTools

    Partial Module AttributeCopier

        ''' <summary>
        ''' Returns the rules from ET_GetRange with paired entries collapsed: when two keys name
        ''' each other as pair, only the one visited first is kept. Entries whose pair is GLOBALID
        ''' are always kept. Returns Nothing if anything throws.
        ''' </summary>
        Public Function ET_GetAttDic(ByVal sLayerName As String) As Dictionary(Of String, AppState.attRulesX)
            Dim sKey As String
            Dim sPair As String
            Dim pListPair As List(Of String)
            Dim attListDic As Dictionary(Of String, AppState.attRulesX)
            Try
                ' Holds every pair name seen so far, so a later key that appears here was already
                ' covered by an earlier entry.
                pListPair = New List(Of String)
                ET_GetAttDic = New Dictionary(Of String, AppState.attRulesX)
                attListDic = ET_GetRange(sLayerName)
                For Each sKey In attListDic.Keys
                    sPair = attListDic.Item(sKey).pair
                    ' The comparison ignores case, so "GlobalID" and "globalid" both take the
                    ' unconditional branch.
                    If UCase(sPair) <> "GLOBALID" Then
                        '过滤掉配对中再出现的
                        If Not pListPair.Contains(sPair) Then
                            pListPair.Add(sPair)
                        End If
                        If Not pListPair.Contains(sKey) Then
                            ET_GetAttDic.Add(sKey, attListDic.Item(sKey))
                        End If
                    Else
                        ' Keys come from a dictionary, so they are unique and Add cannot meet a
                        ' duplicate here.
                        ET_GetAttDic.Add(sKey, attListDic.Item(sKey))
                    End If
                Next sKey
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Merges pf1's values into pF2 field by field, using each rule's union setting; the map
        ''' key is the field name. Only pF2's in-memory values change and nothing is stored, so the
        ''' caller must store pF2. On an exception it shows the message and returns False, and any
        ''' fields already merged stay changed on pF2.
        ''' </summary>
        Public Function ET_MergeUpdateAttributes(ByVal pFeatureClass As IFeatureClass, _
                                                 ByVal updateDic As Dictionary(Of String, AppState.attRulesX), _
                                                 ByVal pf1 As IFeature, _
                                                 ByVal pF2 As IFeature) As Boolean
            Dim key As String
            Dim sUnion As String
            Dim fieldIndex As Integer
            Dim pField As IField

            Try
                For Each key In updateDic.Keys
                    sUnion = updateDic(key).union
                    ' Names that are missing from the class (-1) or are read-only are skipped
                    ' without error.
                    fieldIndex = pFeatureClass.FindField(key)
                    If fieldIndex <> -1 Then
                        pField = pFeatureClass.Fields.Field(fieldIndex)
                        If pField.Editable Then
                            ' In the esriFieldType enumeration the four numeric types (small
                            ' integer, integer, single, double) come at or before Double, so this
                            ' one test selects all numeric fields.
                            If pField.Type <= esriFieldType.esriFieldTypeDouble Then
                                '数值字段
                                Select Case sUnion
                                    ' This rule copies pf1's value over pF2's, but only when pf1's
                                    ' value is numeric, so a null source leaves the target as it
                                    ' was.
                                    Case EmbeddedResources.GetString(23799)
                                        If IsNumeric(pf1.Value(fieldIndex)) Then
                                            pF2.Value(fieldIndex) = pf1.Value(fieldIndex)
                                        End If
                                    ' This rule has no body, so pF2 keeps its own value.
                                    Case EmbeddedResources.GetString(23810)
                                    ' This rule keeps the larger value: pf1=12 and pF2=5 gives 12.
                                    ' If either value is null or non-numeric, nothing changes.
                                    Case EmbeddedResources.GetString(23819)
                                        If IsNumeric(pf1.Value(fieldIndex)) And IsNumeric(pF2.Value(fieldIndex)) Then
                                            If CDbl(pf1.Value(fieldIndex)) > CDbl(pF2.Value(fieldIndex)) Then
                                                pF2.Value(fieldIndex) = pf1.Value(fieldIndex)
                                            End If
                                        End If
                                    ' This rule keeps the smaller value: pf1=3 and pF2=8 gives 3.
                                    ' Both values must be numeric.
                                    Case EmbeddedResources.GetString(23834)
                                        If IsNumeric(pf1.Value(fieldIndex)) And IsNumeric(pF2.Value(fieldIndex)) Then
                                            If CDbl(pf1.Value(fieldIndex)) < CDbl(pF2.Value(fieldIndex)) Then
                                                pF2.Value(fieldIndex) = pf1.Value(fieldIndex)
                                            End If
                                        End If
                                    ' This rule writes the mean: 4 and 10 give 7. An integer field
                                    ' then receives a fractional double, which the field
                                    ' conversion has to absorb.
                                    Case EmbeddedResources.GetString(33974)
                                        If IsNumeric(pf1.Value(fieldIndex)) And IsNumeric(pF2.Value(fieldIndex)) Then
                                            pF2.Value(fieldIndex) = (CDbl(pf1.Value(fieldIndex)) + CDbl(pF2.Value(fieldIndex))) / 2
                                        End If
                                    ' This rule writes the sum: 4 and 10 give 14. Both values must
                                    ' be numeric, otherwise the target is untouched.
                                    Case EmbeddedResources.GetString(23849)
                                        If IsNumeric(pf1.Value(fieldIndex)) And IsNumeric(pF2.Value(fieldIndex)) Then
                                            pF2.Value(fieldIndex) = CDbl(pf1.Value(fieldIndex)) + CDbl(pF2.Value(fieldIndex))
                                        End If
                                End Select
                            ElseIf pField.Type = esriFieldType.esriFieldTypeString Then
                                '文本字段
                                Select Case sUnion
                                    ' For text fields only the copy rule acts, and it copies even
                                    ' a null value. The other two rules listed leave pF2
                                    ' unchanged.
                                    Case EmbeddedResources.GetString(23799)
                                        pF2.Value(fieldIndex) = pf1.Value(fieldIndex)
                                    Case EmbeddedResources.GetString(23810)
                                    Case EmbeddedResources.GetString(34298)
                                End Select
                            ElseIf pField.Type = esriFieldType.esriFieldTypeDate Then
                                '日期字段
                                Select Case sUnion
                                    ' Date fields behave like text fields: the copy rule
                                    ' overwrites pF2, including with null, and the other rules do
                                    ' nothing.
                                    Case EmbeddedResources.GetString(23799)
                                        pF2.Value(fieldIndex) = pf1.Value(fieldIndex)
                                    Case EmbeddedResources.GetString(23810)
                                    Case EmbeddedResources.GetString(34298)
                                End Select
                            End If
                        End If
                    End If
                Next key
                ET_MergeUpdateAttributes = True
            Catch
                MsgBox(Err.Description)
                ET_MergeUpdateAttributes = False
            End Try
        End Function

        ''' <summary>
        ''' Maps each output field index to the source value as text, for source fields that are
        ''' matched by name in pOutFC and pass that field's CheckValue. Callers assign these strings
        ''' back to the fields and rely on the field's type conversion. Returns Nothing on any
        ''' exception, which callers test for.
        ''' </summary>
        Public Function ET_GetValidFieldValues(ByVal pOutFC As IFeatureClass, _
                                               ByVal pInF As IFeature) As Dictionary(Of Integer, String)
            Dim i As Integer
            Dim outIndex As Integer
            Dim pInField As IField
            Dim pOutField As IField
            Dim sValue As String
            Dim pDic As Dictionary(Of Integer, String)
            Dim pInFields As IFields
            Dim pOutFields As IFields

            Try
                pDic = New Dictionary(Of Integer, String)
                pInFields = pInF.Fields
                pOutFields = pOutFC.Fields
                ' The loop runs over the input feature's fields, so output fields with no
                ' same-named input field get no entry and keep their defaults.
                For i = 0 To pInFields.FieldCount - 1
                    pInField = pInFields.Field(i)
                    '跳过几何、OID、GUID、GlobalID和栅格字段
                    If pInField.Type <> esriFieldType.esriFieldTypeGeometry And _
                        pInField.Type <> esriFieldType.esriFieldTypeOID And _
                        pInField.Type <> esriFieldType.esriFieldTypeGUID And _
                        pInField.Type <> esriFieldType.esriFieldTypeGlobalID And _
                        pInField.Type <> esriFieldType.esriFieldTypeRaster Then
                        ' Matching is by name only, so a same-named field with a different type is
                        ' still attempted and then filtered by CheckValue.
                        outIndex = pOutFC.FindField(pInField.Name)
                        If outIndex <> -1 Then
                            pOutField = pOutFields.Field(outIndex)
                            If pOutField.Editable Then
                                ' Null source values are left out instead of being written, so the
                                ' target field keeps its default.
                                If Not IsDBNull(pInF.Value(i)) Then
                                    sValue = pInF.Value(i).ToString
                                    ' CheckValue tests the text form against the output field, so
                                    ' values that the field's domain or type would reject never
                                    ' reach the map.
                                    If pOutField.CheckValue(sValue) Then
                                        pDic.Add(outIndex, sValue)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next i
                ET_GetValidFieldValues = pDic
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Turns pPolygon's boundary into a polyline in pFLayer's class. With bAdd it inserts that
        ''' line with pNewFeature's attributes and then intersects it with existing features.
        ''' Without bAdd it splits existing features along the line. With sAction "Difference" it
        ''' then removes features whose midpoint lies inside the polygon. The features touched are
        ''' handed to pRefresh for redraw. Returns False after showing the error.
        ''' </summary>
        Public Function ET_PolygonAsPolylineCopyAttributes(ByVal pFLayer As IFeatureLayer, _
                                                        ByVal pPolygon As IPolygon, _
                                                        ByVal pNewFeature As IFeature, _
                                                        ByVal pRefresh As IInvalidArea, _
                                                        ByVal fCount As Integer, _
                                                        ByVal bAdd As Boolean, _
                                                        ByVal sAction As String, _
                                                        ByVal bOver As Boolean) As Boolean

            Dim pCursor As IFeatureCursor = Nothing
            Dim bSelectResult As Boolean
            Dim bSplitResult As Boolean
            Dim pNewPolyline As IPolyline
            Dim pTopoOpt As ITopologicalOperator2
            Dim pFClass As IFeatureClass
            Dim pMAware As IMAware
            Dim pZAware As IZAware
            Dim pIZAware As IZ
            Dim bMAware As Boolean
            Dim bZAware As Boolean
            Dim pGeoDataSet As IGeoDataset
            Dim pSpatialRef As ISpatialReference
            Dim dbTolerance As Double
            Dim pInFeat As IFeature
            Dim pFLDic As Dictionary(Of Integer, String)
            Dim pFldIndex As Integer

            Try
                pFClass = pFLayer.FeatureClass
                bZAware = LayerTools.ET_IsZAware(pFClass)
                bMAware = LayerTools.ET_IsMAware(pFClass)
                pGeoDataSet = pFClass
                pSpatialRef = pGeoDataSet.SpatialReference

                ' Boundary of a polygon yields its rings as a polyline, which is the geometry
                ' written to the line layer.
                pTopoOpt = pPolygon
                pNewPolyline = pTopoOpt.Boundary
                pZAware = pNewPolyline
                pMAware = pNewPolyline
                ' The new line is given the target class's M and Z settings so that the store does
                ' not fail on a geometry that disagrees with the class. A line that only now
                ' becomes Z-aware gets a flat Z of 0.
                pMAware.MAware = bMAware
                '与目标图层具有相同的ZAware和MAware属性
                If bZAware = True Then
                    If pZAware.ZAware = False Then
                        pZAware.ZAware = True
                        pIZAware = pNewPolyline
                        pIZAware.SetConstantZ(0)
                    End If
                Else
                    pZAware.ZAware = False
                End If

                pTopoOpt = pNewPolyline
                ' Clearing IsKnownSimple forces Simplify to really run instead of trusting a
                ' cached flag.
                pTopoOpt.IsKnownSimple = False
                pTopoOpt.Simplify()
                dbTolerance = ComHelper.ET_XyTolerance(pFClass)

                ' In the add branch the line becomes a new stored feature before any neighbour
                ' processing, so the intersect step below can find it as well.
                If bAdd Then
                    pInFeat = pFClass.CreateFeature
                    pNewPolyline.SnapToSpatialReference()
                    pInFeat.Shape = pNewPolyline
                    ' A Nothing map, which comes from an exception in the helper, still stores the
                    ' feature with default attributes.
                    pFLDic = ET_GetValidFieldValues(pFClass, pNewFeature)
                    If Not pFLDic Is Nothing Then
                        For Each pFldIndex In pFLDic.Keys      '遍历输入字段
                            pInFeat.Value(pFldIndex) = pFLDic(pFldIndex)
                        Next
                    End If
                    pInFeat.Store()
                    ' "Split" stops right after the insert: no intersect runs, and the
                    ' "Difference" step below is skipped too.
                    If sAction = "Split" Then
                        pRefresh.Add(pNewPolyline)
                        ET_PolygonAsPolylineCopyAttributes = True
                        Exit Function
                    End If
                    ' A zero or negative fCount skips the spatial query and only schedules a
                    ' redraw of the line.
                    If fCount > 0 Then
                        pCursor = LayerTools.ET_CreateSpatialFilteredCursor(pNewPolyline, pFClass, pSpatialRef, _
                            "NONE", _
                            vbNullString)
                        bSelectResult = EditTools.ET_SelectAndIntersect2(pFLayer, pCursor, fCount, _
                            pRefresh, dbTolerance, bOver)
                    Else
                        pRefresh.Add(pNewPolyline)
                    End If
                Else
                    If fCount > 0 Then
                        pCursor = LayerTools.ET_CreateSpatialFilteredCursor(pNewPolyline, pFClass, pSpatialRef, _
                            "NONE", _
                            vbNullString)
                        bSplitResult = PolylineSplitter.ET_SplitWithPolyline2(pFLayer, pCursor, _
                            pNewPolyline, fCount, _
                            pRefresh, dbTolerance, bOver)
                    Else
                        pRefresh.Add(pNewPolyline)
                    End If
                End If
                ' Runs after either branch, on the features now in the class, including any
                ' created by the split or intersect helpers.
                If sAction = "Difference" Then
                    '增加图形置换功能
                    Dim pF As IFeature
                    Dim p1 As IPoint
                    Dim p2 As IRelationalOperator
                    Dim p3 As IRelationalOperator

                    ' The earlier cursor is released before it is replaced, so only one cursor
                    ' from this call is open at a time; Finally releases the last one.
                    ComHelper.ET_ReleaseObject(pCursor)
                    pCursor = Nothing
                    pCursor = LayerTools.ET_CreateSpatialFilteredCursor(pPolygon, pFClass, pSpatialRef, _
                        "NONE", _
                        vbNullString)
                    ' p3 keeps a reference to the boundary line, because pNewPolyline is reused
                    ' inside the loop for each feature's shape copy.
                    p2 = pPolygon
                    p3 = pNewPolyline

                    pF = pCursor.NextFeature
                    Do Until pF Is Nothing
                        If Not pF.Shape Is Nothing Then
                            ' ShapeCopy gives a separate geometry, so the queries below do not
                            ' touch the stored shape.
                            pNewPolyline = pF.ShapeCopy
                            If pNewPolyline.IsEmpty Then
                                pF.Delete()
                            Else
                                pRefresh.Add(pNewPolyline)
                                p1 = New PointClass
                                ' With asRatio True, 0.5 is half the line's length, so p1 is the
                                ' midpoint along the line, not the midpoint of its extent.
                                pNewPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, p1)
                                ' A midpoint lying on the boundary line marks a piece of the
                                ' boundary itself, which is kept. A midpoint strictly inside the
                                ' polygon marks a piece to delete. Pieces whose midpoint is
                                ' outside are kept.
                                If p3.Contains(p1) Then

                                ElseIf p2.Contains(p1) Then
                                    '半段线在多边形里面，删除
                                    pF.Delete()
                                End If
                            End If
                        End If

                        pF = pCursor.NextFeature
                    Loop

                End If
                ' Exit Function inside Try still runs Finally, so the cursor is released on both
                ' the success and the error paths.
                ET_PolygonAsPolylineCopyAttributes = True
                Exit Function
            Catch
                MsgBox(Err.Description & "at line:" & Erl)
                ET_PolygonAsPolylineCopyAttributes = False
                Exit Function
            Finally
                ComHelper.ET_ReleaseObject(pCursor)
            End Try

        End Function

        ''' <summary>
        ''' Same workflow as ET_PolygonAsPolylineCopyAttributes but for a given polyline, and
        ''' without the "Difference" step. The passed pPolyline object itself is changed: its M and
        ''' Z awareness, simplification and snapping all stay on the caller's geometry.
        ''' </summary>
        Public Function ET_AddPolylineCopyAttributes(ByVal pFLayer As IFeatureLayer, _
                                                        ByVal pPolyline As IPolyline, _
                                                        ByVal pNewFeature As IFeature, _
                                                        ByVal pRefresh As IInvalidArea, _
                                                        ByVal fCount As Integer, _
                                                        ByVal bAdd As Boolean, _
                                                        ByVal sAction As String, _
                                                        ByVal bOver As Boolean) As Boolean

            Dim bSelectResult As Boolean
            Dim bSplitResult As Boolean
            Dim pFClass As IFeatureClass
            Dim pZAware As IZAware
            Dim pIZAware As IZ
            Dim pMAware As IMAware
            Dim bMAware As Boolean
            Dim bZAware As Boolean
            Dim pGeoDataSet As IGeoDataset
            Dim pSpatialRef As ISpatialReference
            Dim pTopoOp As ITopologicalOperator2
            Dim dbTolerance As Double
            Dim pCursor As IFeatureCursor = Nothing
            Dim pInFeat As IFeature
            Dim pFldIndex As Integer
            Dim pDic As Dictionary(Of Integer, String)

            Try
                pFClass = pFLayer.FeatureClass
                bZAware = LayerTools.ET_IsZAware(pFClass)
                bMAware = LayerTools.ET_IsMAware(pFClass)

                pGeoDataSet = pFClass
                pSpatialRef = pGeoDataSet.SpatialReference

                ' pPolyline is adjusted to the target class's Z and M settings; a line that only
                ' now becomes Z-aware gets a constant Z of 0.
                pZAware = pPolyline
                pMAware = pPolyline
                pMAware.MAware = bMAware
                '与目标图层具有相同的ZAware和MAware属性
                If bZAware = True Then
                    If pZAware.ZAware = False Then
                        pZAware.ZAware = True
                        pIZAware = pPolyline
                        pIZAware.SetConstantZ(0)
                    End If
                Else
                    pZAware.ZAware = False
                End If

                ' Simplify repairs self-overlaps or bad segment order before the line is stored
                ' and used as a filter.
                pTopoOp = pPolyline
                pTopoOp.IsKnownSimple = False
                pTopoOp.Simplify()

                dbTolerance = ComHelper.ET_XyTolerance(pFClass)
                If bAdd Then
                    pInFeat = pFClass.CreateFeature
                    ' Snapping to the spatial reference fits coordinates to the class's resolution
                    ' before the shape is assigned.
                    pPolyline.SnapToSpatialReference()
                    pInFeat.Shape = pPolyline
                    pDic = ET_GetValidFieldValues(pFClass, pNewFeature)

                    If Not pDic Is Nothing Then
                        For Each pFldIndex In pDic.Keys      '遍历输入字段
                            pInFeat.Value(pFldIndex) = pDic(pFldIndex)
                        Next
                    End If
                    pInFeat.Store()
                    If sAction = "Split" Then
                        pRefresh.Add(pPolyline)
                        ET_AddPolylineCopyAttributes = True
                        Exit Function
                    End If
                    ' In the add branch a count of 0 becomes 1, so the intersect step runs even
                    ' when the caller reported no features. Only a negative count reaches the
                    ' redraw-only branch.
                    If fCount = 0 Then
                        fCount = 1
                    End If
                    If fCount > 0 Then
                        pCursor = LayerTools.ET_CreateSpatialFilteredCursor(pPolyline, pFClass, pSpatialRef, _
                            "NONE", _
                            vbNullString)
                        bSelectResult = EditTools.ET_SelectAndIntersect2(pFLayer, pCursor, fCount, _
                            pRefresh, dbTolerance, bOver)
                    Else
                        pRefresh.Add(pPolyline)
                    End If
                Else
                    ' Without bAdd the count is not raised, so 0 skips the split and only
                    ' schedules a redraw.
                    If fCount > 0 Then
                        pCursor = LayerTools.ET_CreateSpatialFilteredCursor(pPolyline, pFClass, pSpatialRef, _
                         "NONE", _
                         vbNullString)
                        bSplitResult = PolylineSplitter.ET_SplitWithPolyline2(pFLayer, pCursor, _
                            pPolyline, fCount, _
                            pRefresh, dbTolerance, bOver)
                    Else
                        pRefresh.Add(pPolyline)
                    End If
                End If

                ET_AddPolylineCopyAttributes = True
                Exit Function
            Catch
                MsgBox(Err.Description & "at line:" & Erl)
                Return False
            Finally
                ComHelper.ET_ReleaseObject(pCursor)
            End Try

        End Function

        ''' <summary>
        ''' Applies fieldDic to every feature that the cursor returns from the target class and
        ''' schedules each one's shape for redraw. If AccessValidator's check fails and the class
        ''' already holds 100 or more features, the whole batch is refused with a message and
        ''' nothing is changed.
        ''' </summary>
        Public Function ET_PasteAttributes(ByVal pFLayer As IFeatureLayer, _
                                            ByVal pFeatureCursor As IFeatureCursor, _
                                            ByVal pRefresh As IInvalidArea, _
                                            ByVal fieldDic As Dictionary(Of String, String), _
                                            ByVal bEditing As Boolean, _
                                            ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean
            Dim pSourceFeature As IFeature
            Dim pGeometry As IGeometry

            Dim bResult As Boolean
            Dim lCount As Integer
            Dim pTargetFC As IFeatureClass

            Try
                '获取目标图层要素数据量
                pTargetFC = pFLayer.FeatureClass
                ' A Nothing filter counts every feature in the class, not just those the cursor
                ' will return.
                lCount = pTargetFC.FeatureCount(Nothing)
                If Not AccessValidator.ET_Basic(AccessValidator.ET_OnlyPerEdit()) Then
                    If lCount >= 100 Then
                        MsgBox("当前设置不允许批量处理大于或等于100条数据")
                        ET_PasteAttributes = False
                        Exit Function
                    End If
                End If

                '批量编辑源图形
                pSourceFeature = pFeatureCursor.NextFeature
                ' Features without a shape are skipped entirely: they are neither updated nor
                ' redrawn.
                Do Until pSourceFeature Is Nothing
                    If Not pSourceFeature.Shape Is Nothing Then
                        pGeometry = pSourceFeature.Shape

                        ' The same cursor is passed down, so each update is written back through
                        ' it.
                        bResult = ET_UpdateAttributes(pFeatureCursor, _
                                                      pSourceFeature, _
                                                      pTargetFC, _
                                                       bEditing, fieldDic)
                        ' The geometry was read before the update, so the redraw area is the
                        ' feature's shape as it was fetched.
                        pRefresh.Add(pGeometry)
                    End If
                    pSourceFeature = pFeatureCursor.NextFeature
                Loop
                ET_PasteAttributes = True
                Exit Function
            Catch
                Dim errInt As Long
                MsgBox(Err.Description & "  Error Line = " & CStr(errInt))
                ET_PasteAttributes = False
                Exit Function
            End Try

        End Function

        ''' <summary>
        ''' Writes fieldDic's text values (keyed by field name, with "NULL" meaning null) into
        ''' pFeature and commits the row with pFeatureCursor.UpdateFeature, so the cursor must be
        ''' one that supports updates. When bEditing is False and the workspace name is not
        ''' "ArcCatalog", it opens and saves its own edit session for this single row, and an error
        ''' rolls that session back.
        ''' </summary>
        Public Function ET_UpdateAttributes(ByVal pFeatureCursor As IFeatureCursor, _
                                          ByVal pFeature As IFeature, _
                                          ByVal pTargetFClass As IFeatureClass, _
                                          ByVal bEditing As Boolean, _
                                          ByVal fieldDic As Dictionary(Of String, String)) As Boolean
            Dim bExist As Boolean
            Dim lAreaIndex As Integer
            Dim dblArea As Double
            Dim deleteAREA As String = ""
            Dim bSingle As Boolean
            Dim pFieldDic As Dictionary(Of Integer, String)
            Dim key As String
            Dim value As String
            Dim sNewValue As String
            Dim newValue As Object
            Dim fieldIndex As Integer
            Dim pField As IField
            Dim isValueValid As Boolean
            Dim pOpenWSE As IWorkspaceEdit = Nothing
            Dim bOpOpen As Boolean = False

            Try
                ' The area value and the field to hold it come from ET_CalculateArea and
                ' ET_FieldExist. bExist stays False unless both report success, so lAreaIndex is
                ' used only when it was really set.
                bSingle = ET_CalculateArea(pTargetFClass, dblArea)
                If bSingle = True Then
                    pFieldDic = New Dictionary(Of Integer, String)
                    bExist = ET_FieldExist(pTargetFClass, pFieldDic, deleteAREA)
                    If bExist = True Then
                        lAreaIndex = pTargetFClass.FindField(deleteAREA)
                    End If
                End If
                ' The area is written before the field loop, so a field in fieldDic with the same
                ' name would overwrite it, except for a "NULL" value, which is handled below.
                If bExist = True Then
                    pFeature.Value(lAreaIndex) = dblArea
                End If
                '将有效的字段赋值
1:              For Each key In fieldDic.Keys
                    ' fieldDic's keys are field names; names the class lacks are skipped silently.
                    value = key
11:                 fieldIndex = pTargetFClass.FindField(value)
                    If fieldIndex = -1 Then
                        Continue For
                    End If
                    pField = pTargetFClass.Fields.Field(fieldIndex)

12:                 sNewValue = fieldDic(key)
                    ' Only the text "NULL", in any letter case, means null; an empty string stays
                    ' an empty string.
                    If UCase(sNewValue) = "NULL" Then
                        newValue = DBNull.Value
                    Else
                        newValue = sNewValue
                    End If

13:                 If IsDBNull(newValue) Then
                        ' Null is written only to nullable fields. On the area field the computed
                        ' area is written instead, so "NULL" cannot blank it out.
                        If pField.IsNullable Then
                            If bExist Then
                                If fieldIndex = lAreaIndex Then
                                    pFeature.Value(lAreaIndex) = dblArea
                                Else
                                    pFeature.Value(fieldIndex) = newValue
                                End If
                            Else
                                pFeature.Value(fieldIndex) = newValue
                            End If
                        End If
                    Else
                        '检查字段内容是否有效
                        isValueValid = ET_CheckValueValid(pTargetFClass, value, newValue)
                        ' An invalid value shows one message per field and the loop continues, so
                        ' the other fields are still applied.
                        If isValueValid Then
                            ' Numeric fields need text that IsNumeric accepts; "12.5" is stored
                            ' while "abc" is skipped without a message. Field types other than
                            ' numeric, text and date are never written.
                            If pField.Type <= esriFieldType.esriFieldTypeDouble Then
                                If IsNumeric(newValue) Then
                                    pFeature.Value(fieldIndex) = newValue
                                End If
                            ElseIf pField.Type = esriFieldType.esriFieldTypeString Then
                                pFeature.Value(fieldIndex) = newValue
                            ElseIf pField.Type = esriFieldType.esriFieldTypeDate Then
                                ' IsDate screens the text before CDate so that text which is not a
                                ' date is skipped instead of throwing.
                                If IsDate(sNewValue) Then
                                    pFeature.Value(fieldIndex) = CDate(newValue)
                                End If
                            End If
                        Else
                            MsgBox("字段值无效：" & value)

                        End If
                    End If
19:
                Next key
                '更新
                Dim pWorkspaceEdit As IWorkspaceEdit
                Dim pWorkspace As IWorkspace

                Dim sWorkSpaceName As String
                sWorkSpaceName = ""
2:              pWorkspace = LayerTools.GetWorkSpace(pTargetFClass, sWorkSpaceName)

21:             pWorkspaceEdit = pWorkspace

3:              If bEditing = False Then
                    ' With bEditing False, each call opens, and below saves, its own edit session
                    ' with undo enabled, one row per session. The "ArcCatalog" case writes with no
                    ' session at all.
                    If sWorkSpaceName <> "ArcCatalog" Then
                        pWorkspaceEdit.StartEditing(True)
                        pOpenWSE = pWorkspaceEdit
                        pWorkspaceEdit.StartEditOperation()
                        bOpOpen = True
                    End If
                End If

4:              pFeatureCursor.UpdateFeature(pFeature)
5:              If bEditing = False Then
                    ' StopEditing(True) saves the edits; pOpenWSE is cleared so that a later error
                    ' cannot roll back a session that is already saved.
                    If sWorkSpaceName <> "ArcCatalog" Then
                        pWorkspaceEdit.StopEditOperation()
                        bOpOpen = False
                        pWorkspaceEdit.StopEditing(True)
                        pOpenWSE = Nothing
                    End If
                End If

6:              ET_UpdateAttributes = True
                Exit Function
            Catch
                MsgBox(Err.Description & "at line:" & Erl())
                ' pOpenWSE is set only while this call owns an open session. The operation is
                ' aborted only if it is still open, then the session ends without saving, so a
                ' failed row leaves no partial edit.
                If Not pOpenWSE Is Nothing Then
                    If bOpOpen Then pOpenWSE.AbortEditOperation()
                    pOpenWSE.StopEditing(False)
                End If
                ET_UpdateAttributes = False
                Exit Function
            End Try
        End Function

    End Module

End Namespace
