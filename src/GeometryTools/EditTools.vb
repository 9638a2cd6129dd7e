' Editing tools for the line and polygon feature classes of the host ArcGIS application: extend a
' line to the next line, densify, generalize, explode multiparts, flip, delete duplicate lines and
' dangles, smooth, split lines where they cross, collapse line ends to one node, merge lines at
' pseudo nodes, and build parallel offsets. Most tools take a caller-supplied feature cursor, edit
' a copy of each shape and write it back through UpdateFeature, Store, or an insert cursor and
' feature buffer that a Finally block releases. Every edited or created shape is added to an
' IInvalidArea so the caller can redraw it. On a caught error each tool shows a message box and
' returns False. ET_SelectAndIntersect2 chains ET_SelfIntersectFind, ET_SelfIntersect and
' ET_GetIntFeatures2 before it hands the grouped split vertices to the polyline splitter.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports RenveTia

Namespace GeometryTools
    Partial Module EditTools
        ''' <summary>
        ''' Lengthens the first feature from pFeatureCursor at the end nearer pStartPoint until it
        ''' meets another feature of the same layer, then optionally splits that other feature at
        ''' the meeting point. Returns False when the shape cannot be projected, is multipart, meets
        ''' nothing within the extension length, or the split target is ambiguous. When the split
        ''' step fails, the extension that was already written through the cursor stays in place.
        ''' </summary>
        Public Function ET_ExtendPolyline2(ByVal pFeatureCursor As IFeatureCursor, ByVal pFLayer As IFeatureLayer, _
                                     ByVal pInSref As ISpatialReference, ByVal pStartPoint As IPoint, _
                                     ByVal pEndPoint As IPoint, ByVal pEnv As IEnvelope, ByVal dFuzzy As Double, _
                                     ByVal pRefresh As IInvalidArea, _
                                     ByVal bSplit As Boolean, ByVal bOver As Boolean, _
                                     ByVal pApp As IApplication) As Boolean
            'Purpose:       Extend and Connect polyline features to previous ones
            'use the start and endpoints to compute how far the polyline is to be extended.
            Dim bHasMDef As Boolean, bHasZDef As Boolean
            Dim bSearch, bExtFraction As Boolean
            Dim dLength As Double
            Dim retVal As MsgBoxResult
            Dim bRet, bproject As Boolean
            Dim pNFeature As IFeature
            Dim pFeatureBuf As IFeatureBuffer = Nothing
            Dim pFeatureCursor0 As IFeatureCursor = Nothing
            Dim pCurFeatureCursor1 As IFeatureCursor = Nothing
            Dim pOldGeom As IGeometry
            Dim pMultipoint, pIntMultipoint As IMultipoint
            Dim pIntGeomColl, pGeomColl As IGeometryCollection
            Dim pProximityOperator As IProximityOperator
            Dim pTopoOp As ITopologicalOperator
            Dim pFeature1, pCandFeature1 As IFeature
            Dim pPolyline1, pCandPolyline As IPolyline
            Dim pFeatureClass As IFeatureClass
            Dim pSpatialReference As ISpatialReference
            Dim pTempEnv As IEnvelope
            Dim lCount0 As Long
            Dim pFeatureCount As Integer
            ' Attribute rules of the layer, looked up by layer name and handed to the splitter
            ' together with the target feature.
            Dim attDic As Dictionary(Of String, AppState.attRulesX)
            Dim newVertices() As etVertex
            Try
                'main function
                pFeatureClass = pFLayer.FeatureClass
                ' The unfiltered count of the whole class, not the number of features in the
                ' cursor, decides the licensing limit below.
                pFeatureCount = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, a class of 100 or more features is still extended,
                ' but the split step is switched off after the message instead of the run being
                ' aborted.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso pFeatureCount >= 100 AndAlso bSplit = True Then
                    retVal = MsgBox(AccessValidator.etResources.GetString("cannot_read_registry_try_< 100_msg"))
                    bSplit = False
                End If
                'get Z and/or M parameters if available
                LayerTools.ET_LayerHasZM(pFLayer, bHasZDef, bHasMDef)
                ' dLength, the distance from pStartPoint to pEndPoint, is the length of the
                ' tangent below, so it sets how far the extension line reaches.
                dLength = GeometryFunctions.ET_Dist1(pStartPoint.X, pStartPoint.Y, pEndPoint.X, pEndPoint.Y)
                'for starters a feature is returned, get it's shape
                pFeature1 = pFeatureCursor.NextFeature
                ' ShapeCopy lets the geometry be projected and edited without touching the stored
                ' shape until it is assigned back further down.
                pPolyline1 = pFeature1.ShapeCopy
                pSpatialReference = pPolyline1.SpatialReference
                bproject = False
                ' ET_CheckSpatialReference returns False on a mismatch and sets bproject when
                ' projecting into pInSref is allowed. Only then is the copy projected; otherwise
                ' the run stops with False before anything is written.
                bRet = ComHelper.ET_CheckSpatialReference(pInSref, pSpatialReference, bproject)
                If bRet = False Then
                    If bproject = True Then
                        'just do it because the user has previously selected this as the layers sref
                        pPolyline1.Project(pInSref)
                    Else
                        MsgBox(AccessValidator.etResources.GetString("ET_GeN_cannot_project_Continue"))
                        ET_ExtendPolyline2 = False
                        Exit Function
                    End If
                End If

                Dim pGeomCol As IGeometryCollection = pPolyline1
                ' Only single-part lines are accepted, because the extension is taken from the
                ' last segment of one path and the ends are read through FromPoint and ToPoint.
                If pGeomCol.GeometryCount > 1 Then
                    retVal = MsgBox(AccessValidator.etResources.GetString("Agt_cannot_accept_Multiparts_msg"))
                    ET_ExtendPolyline2 = False
                    Exit Function
                End If
                ' The original ends are kept so that the end which is not extended can be written
                ' back unchanged when the shape is rebuilt.
                Dim pStartPt As IPoint = pPolyline1.FromPoint
                Dim pEndPt As IPoint = pPolyline1.ToPoint

                ' Distance from each end of the line to pStartPoint; the nearer end is the one
                ' extended. Example: ends at (0,0) and (10,0) with pStartPoint at (1,1) give
                ' dTargetEndLine about 9.06 and dTargetStartLine about 1.41, so the start end is
                ' chosen.
                Dim dTargetEndLine As Double = GeometryFunctions.ET_Dist1(pEndPt.X, pEndPt.Y, pStartPoint.X, pStartPoint.Y)
                Dim dTargetStartLine As Double = GeometryFunctions.ET_Dist1(pStartPt.X, pStartPt.Y, pStartPoint.X, pStartPoint.Y)

                ' The tangent is taken from a clone, so reversing it leaves pPolyline1 and its
                ' orientation as they were for the final update.
                Dim pClone As IClone = pPolyline1
                Dim pTempPolyline As IPolyline = pClone.Clone
                ' The end nearer to pStartPoint is the one extended. When the start end is chosen,
                ' the copy is reversed so that its last segment lies at the original start, and
                ' bExtFraction records that choice.
                If dTargetEndLine > dTargetStartLine Then
                    pTempPolyline.ReverseOrientation()
                    bExtFraction = True
                Else
                    bExtFraction = False
                End If
                'modify the target features shape to create a linestring to the next point
                Dim pSegments As ISegmentCollection = pTempPolyline
                Dim pENDSegment As ISegment
                Dim pExtendLine As ILine
                ' After any reversal the last segment ends at the chosen end, so a tangent at its
                ' To point points outward, away from the rest of the line.
                pENDSegment = pSegments.Segment(pSegments.SegmentCount - 1)
                pExtendLine = New Line
                If dTargetEndLine > dTargetStartLine Then
                    ' QueryTangent at ratio 1 with the To end extended gives a line of length
                    ' dLength that starts at the segment's To point and follows the segment's
                    ' direction: a straight continuation beyond the chosen end.
                    pENDSegment.QueryTangent(esriSegmentExtension.esriExtendTangentAtTo, 1, True, dLength, pExtendLine)
                    pTempPolyline.ReverseOrientation()
                Else
                    pENDSegment.QueryTangent(esriSegmentExtension.esriExtendTangentAtTo, 1, True, dLength, pExtendLine)
                End If
                'we have an extended line
                'create local polyline and add the extension segment
                Dim pExtenLine As IPolyline
                Dim pGEOMSegments As ISegmentCollection
                ' The tangent line is wrapped in a one-segment polyline so that it can drive a
                ' spatial search and a topological intersect.
                pGEOMSegments = New Polyline
                pGEOMSegments.AddSegment(pExtendLine)
                pExtenLine = pGEOMSegments
                'we now have the extension line

                'collect the points where the extension line intersects the other lines
                pCurFeatureCursor1 = LayerTools.ET_GetSearchCursor(pExtenLine, pFLayer.FeatureClass, pInSref, "", "")
                pNFeature = pCurFeatureCursor1.NextFeature
                pMultipoint = New Multipoint
                pGeomColl = pMultipoint
                While Not pNFeature Is Nothing
                    ' The extended line touches its own extension at the chosen end, so it is
                    ' skipped by OID to keep that point out of the pool.
                    If pFeature1.OID = pNFeature.OID Then
                        'do nothing
                    Else
                        pOldGeom = pNFeature.Shape
                        pTopoOp = pOldGeom
                        ' A 0-dimension intersect returns the points where the extension crosses
                        ' or touches the other feature. There may be several, and all are pooled
                        ' into one multipoint.
                        pIntMultipoint = pTopoOp.Intersect(pExtenLine, esriGeometryDimension.esriGeometry0Dimension)
                        If pIntMultipoint Is Nothing Then
                            'do nothing
                        Else
                            'add the intersection points to the collection
                            pIntGeomColl = pIntMultipoint
                            pGeomColl.AddGeometryCollection(pIntGeomColl)
                        End If
                    End If
                    pNFeature = pCurFeatureCursor1.NextFeature
                End While
                pCurFeatureCursor1 = Nothing

                ' No other feature lies on the extension within dLength of the chosen end, so
                ' nothing has been changed and the run ends with False.
                If pGeomColl.GeometryCount = 0 Then
                    'no extend features found
                    'abort the extend run
                    ET_ExtendPolyline2 = False
                    Exit Function
                End If

                pMultipoint = pGeomColl
                pProximityOperator = pMultipoint
                Dim findPt As IPoint

                If bExtFraction = True Then
                    ' The pooled point nearest the chosen original end is the first feature the
                    ' extension reaches. pStartPt and pEndPt come from pPolyline1, which was never
                    ' reversed, so the original start is the reference when bExtFraction is set.
                    findPt = pProximityOperator.ReturnNearestPoint(pStartPt, esriSegmentExtension.esriNoExtension)
                Else
                    findPt = pProximityOperator.ReturnNearestPoint(pEndPt, esriSegmentExtension.esriNoExtension)
                End If
                If bExtFraction = True Then
                    ' Setting FromPoint or ToPoint moves that end onto findPt, stretching the end
                    ' segment to the meeting point. The opposite end is reassigned its own
                    ' original point.
                    pPolyline1.FromPoint = findPt
                    pPolyline1.ToPoint = pEndPt
                Else
                    pPolyline1.ToPoint = findPt
                    pPolyline1.FromPoint = pStartPt
                End If
                pFeature1.Shape = pPolyline1
                ' UpdateFeature writes through the caller's cursor, so that cursor has to be an
                ' update cursor.
                pFeatureCursor.UpdateFeature(pFeature1)
                pRefresh.Add(pPolyline1)
                'split the target feature at the extended intersection if Splitting is enabled
                If bSplit = True Then
                    ' A small search box around the meeting point. Expand with asRatio False moves
                    ' each side out by dFuzzy, so a point at (10,20) with dFuzzy 0.5 gives a box
                    ' from 9.5 to 10.5 by 19.5 to 20.5.
                    pTempEnv = findPt.Envelope
                    pTempEnv.Expand(dFuzzy, dFuzzy, False)
                    lCount0 = LayerTools.ET_GetFeatureCount(pTempEnv, pFLayer.FeatureClass, pInSref, "")

                    ' Exactly two features are expected in the box: the extended line and the line
                    ' it reached. Any other count means a node or further lines are already there,
                    ' so the split is refused and False is returned, although the extension has
                    ' already been stored.
                    If lCount0 <> 2 Then
                        'there is already an intersection
                        retVal = MsgBox("There is already an intersection at the extended point. Split is discontinued.", MsgBoxStyle.OkOnly)
                        ET_ExtendPolyline2 = False
                        Exit Function
                    End If
                    ' pFeatureCursor is ByVal, so reusing the variable for this local search only
                    ' affects this method.
                    pFeatureCursor = LayerTools.ET_GetSearchCursor(pTempEnv, pFLayer.FeatureClass, pInSref, "", "")
                    pCandFeature1 = Nothing
                    attDic = AttributeCopier.ET_GetAttDic(pFLayer.Name)
                    pNFeature = pFeatureCursor.NextFeature
                    ' After the count check this loop leaves pCandFeature1 as the feature in the
                    ' box that is not the extended line. If the box held several such features,
                    ' the last one found would be kept.
                    While Not pNFeature Is Nothing
                        If pNFeature.OID = pFeature1.OID Then
                            'do nothing
                        Else
                            pCandFeature1 = pNFeature
                        End If
                        pNFeature = pFeatureCursor.NextFeature
                    End While

                    If pCandFeature1 Is Nothing Then
                        ET_ExtendPolyline2 = False
                        Exit Function
                    End If
                    pCandPolyline = pCandFeature1.ShapeCopy
                    pRefresh.Add(pCandPolyline)
                    ' A buffered insert cursor and a single feature buffer are prepared for the
                    ' splitter, which writes the new pieces. Both are released in Finally.
                    pFeatureCursor0 = pFeatureClass.Insert(True)
                    pFeatureBuf = pFeatureClass.CreateFeatureBuffer
                    ' A single split vertex: the meeting point's coordinates plus its position
                    ' along the target line, as computed by ET_GetSegmentPartFromPoint.
                    ReDim newVertices(0)
                    newVertices(0) = New etVertex
                    newVertices(0).X = findPt.X
                    newVertices(0).Y = findPt.Y
                    newVertices(0).Pos = GeometryHelpers.ET_GetSegmentPartFromPoint(pCandPolyline, findPt, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                    ' The target is deleted only when the splitter reports success, so a failed
                    ' split leaves the target line whole and still touched by the extended line.
                    bSearch = PolylineSplitter.ET_DoSplitPolylineLocal2(pFeatureCursor0, pFeatureBuf, pCandFeature1, newVertices, attDic, pFeatureClass, dFuzzy, bOver)
                    If bSearch = True Then
                        pCandFeature1.Delete()
                    End If
                End If
                ET_ExtendPolyline2 = True
            Catch ex As Exception
                ' In a Catch block Err.Description carries the exception message. Edits already
                ' written through the cursors before the error are not undone here.
                retVal = MsgBox(Err.Description & AccessValidator.etResources.GetString("Ext_commit_failed_msg"))
                ET_ExtendPolyline2 = False
            Finally
                'clean up
                ComHelper.ET_ReleaseObject(pCurFeatureCursor1)
                ComHelper.ET_ReleaseObject(pFeatureCursor0)
                ComHelper.ET_ReleaseObject(pFeatureBuf)
            End Try
        End Function

        ''' <summary>
        ''' Adds vertices to each polygon or polyline from the cursor. It works in pMapSRef, so
        ''' iPar0 and iPar1 are read in the map's units, then projects the result back and updates
        ''' it through the cursor. sGenType selects DensifyByAngle only when it equals "Densify by
        ''' angle" exactly; any other text uses Densify. Returns False on an unsupported geometry
        ''' type or a caught error. A feature whose result is empty is left unchanged, and a single
        ''' warning covers all such features at the end.
        ''' </summary>
        Public Function ET_Densify(ByVal pFeatureCursor As IFeatureCursor, ByVal sGenType As String, _
                             ByVal iPar0 As Double, _
                             ByVal iPar1 As Double, ByVal pInSref As ISpatialReference, ByVal pMapSRef As ISpatialReference, ByVal fCount As Integer, _
                             ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
            Dim pCurve As IPolycurve2
            Dim pGeo As IGeometry
            Dim pPoly As IPolygon
            Dim pFeature As IFeature
            Dim bRetVal As Boolean
            Dim lCount As Integer
            Dim lincr As Integer
            Dim pStatusBar As IStatusBar
            Dim pStepProgressor As IStepProgressor
            Try
                pStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                ' Converting fCount/100 to Integer rounds to the nearest whole number, with ties
                ' going to the even number: 250 features give a step of 2, 150 give 2, and 50 or
                ' fewer give 0.
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr
                ' bRetVal only records whether some feature densified to an empty shape. The
                ' function still returns True in that case, after the warning.
                bRetVal = True
                pFeature = pFeatureCursor.NextFeature()
                lCount = 0
                Do While Not pFeature Is Nothing
                    ' Features with no shape are skipped but still counted for progress.
                    If Not pFeature.Shape Is Nothing Then
                        pGeo = pFeature.ShapeCopy()
                        ' Empty shapes are skipped before they are added to the redraw area.
                        If pGeo.IsEmpty = True Then
                            GoTo GetNextFeature
                        End If
                        pRefresh.Add(pGeo)

                        ' Polygons and polylines are both handled through IPolycurve2; pPoly is
                        ' only an intermediate cast.
                        Select Case pGeo.GeometryType
                            Case esriGeometryType.esriGeometryPolygon
                                pPoly = pGeo
                                pCurve = pPoly
                            Case esriGeometryType.esriGeometryPolyline
                                pCurve = pGeo
                            Case Else
                                ' Unknown Geometry type
                                MsgBox(AccessValidator.etResources.GetString("T3_geom_type_error"))
                                ' An unsupported geometry ends the whole run with False. Features
                                ' updated before it keep their changes.
                                Return False
                        End Select

                        ' The copy is first stamped with pInSref, so that Project converts it from
                        ' the input reference into the map's.
                        pCurve.SpatialReference = pInSref
                        pCurve.Project(pMapSRef)
                        Select Case sGenType
                            Case "Densify by angle"
                                ' For "Densify by angle" both parameters go to DensifyByAngle;
                                ' otherwise the same two values go to Densify. Their meaning
                                ' follows the chosen method.
                                pCurve.DensifyByAngle(iPar0, iPar1)
                            Case Else
                                pCurve.Densify(iPar0, iPar1)
                        End Select

                        ' An empty result jumps past the update, so that feature's stored shape
                        ' stays as it was.
                        If pCurve.IsEmpty = True Then
                            bRetVal = False
                            GoTo GetNextFeature
                        End If
                        'project back
                        pCurve.SpatialReference = pMapSRef
                        pCurve.Project(pInSref)
                        pFeature.Shape = pCurve
                        pFeatureCursor.UpdateFeature(pFeature)
                    End If
GetNextFeature:
                    ' Progress is updated only while the counter is below fCount. Position is
                    ' reset to the counter before each Step, so the bar follows the feature count
                    ' rather than the sum of the steps.
                    If fCount > lCount Then
                        pStepProgressor.Position = lCount
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(lCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    pFeature = pFeatureCursor.NextFeature()
                    lCount = lCount + 1
                Loop
                pStepProgressor.Hide()
                If bRetVal = False Then
                    Dim retVal As MsgBoxResult
                    retVal = MsgBox(AccessValidator.etResources.GetString("RSM_Densify_issue_msg"))
                End If
                ET_Densify = True
            Catch ex As Exception
                Dim retErr As MsgBoxResult
                retErr = MsgBox(Err.Description & AccessValidator.etResources.GetString("DensifyProposal_commit_failed__msg"))
                ET_Densify = False
            End Try
        End Function

        ''' <summary>
        ''' Simplifies each polyline or polygon from the cursor with IPolycurve.Generalize, using
        ''' iPar0 as the largest offset allowed from the original, and writes the result through
        ''' UpdateFeature. When pInSref and pMapSRef differ and projecting is allowed, the work is
        ''' done in the map reference and the result is projected back; when projecting is not
        ''' allowed the run stops with False. Shapes that generalize to nothing are skipped and
        ''' reported once after the loop.
        ''' </summary>
        Public Function ET_Generalize(ByVal pFeatureCursor As IFeatureCursor, _
                                      ByVal iPar0 As Double, _
                                      ByVal pInSref As ISpatialReference, _
                                      ByVal pMapSRef As ISpatialReference, _
                                      ByVal fCount As Integer, _
                                      ByVal pRefresh As IInvalidArea, _
                                      ByVal pApp As IApplication) As Boolean
            'generalizes line or polygon features
            Dim bproject As Boolean = False
            Try
                Dim pCurve As IPolycurve
                Dim pCurve2 As IPolycurve
                Dim pFeature As IFeature
                Dim bRetVal As Boolean
                Dim lCount As Integer
                Dim lincr As Integer
                Dim retVal As MsgBoxResult
                Dim pStepProgressor As IStepProgressor
                Dim pStatusBar As IStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                ' The step is fCount/100 rounded to Integer, so 50 or fewer features give a step
                ' of 0.
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr
                pFeature = pFeatureCursor.NextFeature()
                lCount = 0
                bRetVal = True
                Do While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        ' The copy is read as IPolycurve. A shape that is neither a line nor a
                        ' polygon fails this cast and the run ends in Catch.
                        pCurve2 = pFeature.ShapeCopy()
                        If pCurve2.IsEmpty = True Then
                            GoTo GetNextFeature
                        End If
                        pRefresh.Add(pCurve2)
                        pCurve = pCurve2
                        ' The same check runs for every feature, although both references stay the
                        ' same for the whole run. The bproject value it sets decides between
                        ' projecting and stopping.
                        If ComHelper.ET_CheckSpatialReference(pInSref, pMapSRef, bproject) = False Then
                            If bproject = True Then
                                'just do it because the user has previously selected this as the layers sref
                                pCurve.SpatialReference = pInSref
                                pCurve.Project(pMapSRef)
                            Else
                                retVal = MsgBox(AccessValidator.etResources.GetString("ET_GeN_cannot_project_Continue"))
                                Return False
                            End If
                        End If

                        ' Generalize drops vertices that lie closer than iPar0 to the simplified
                        ' line, measured in the units of the reference the curve is in at this
                        ' point.
                        pCurve.Generalize(iPar0)
                        If pCurve.IsEmpty = True Then
                            bRetVal = False
                            GoTo GetNextFeature
                        End If
                        'project back
                        If ComHelper.ET_CheckSpatialReference(pInSref, pMapSRef, bproject) = False Then
                            If bproject = True Then
                                pCurve.SpatialReference = pMapSRef
                                pCurve.Project(pInSref)
                            Else
                                retVal = MsgBox(AccessValidator.etResources.GetString("ET_GeN_cannot_project_Continue"))
                                Return False
                            End If
                        End If
                        pFeature.Shape = pCurve
                        ' UpdateFeature requires the caller's cursor to be an update cursor.
                        pFeatureCursor.UpdateFeature(pFeature)
                    End If
GetNextFeature:
                    If fCount > lCount Then
                        pStepProgressor.Position = lCount
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(lCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    pFeature = pFeatureCursor.NextFeature()
                    lCount = lCount + 1
                Loop

                pStepProgressor.Hide()
                If bRetVal = False Then
                    retVal = MsgBox(AccessValidator.etResources.GetString("SME_Generalize_issue__msg"), MsgBoxStyle.OkOnly)
                End If
                ET_Generalize = True
            Catch ex As Exception
                Dim retErr As MsgBoxResult
                retErr = MsgBox(Err.Description & AccessValidator.etResources.GetString("Generalize_commit_failed__msg"))
                ET_Generalize = False
            End Try
        End Function

        ''' <summary>
        ''' Replaces each multipart feature from the cursor with one new feature per part, copying
        ''' attributes through the layer's attribute rules, and deletes the original when no insert
        ''' has failed so far. Features with an empty shape are deleted. Single-part features are
        ''' left untouched.
        ''' </summary>
        Public Function ET_Explode(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, _
                                   ByVal fCount As Long, ByVal pRefresh As IInvalidArea, _
                                   ByVal pInSref As ISpatialReference, ByVal pApp As IMxApplication) As Boolean
            'purpose:       explodes the selected multipart features into single part features
            'each part is inserted as a new feature.
            ' the input features are deleted at the end of the iteration if all the parts have been created successfully
            Dim bHasM, bHasZ As Boolean
            Dim bRetVal, bAddFeat As Boolean
            Dim pFeature As IFeature
            Dim pPartsGeom As IGeometryCollection
            Dim pGeom As IGeometry
            Dim pGemCol0 As IGeometryCollection
            Dim pFeatureBuffer As IFeatureBuffer = Nothing
            Dim pBufferCursor As IFeatureCursor = Nothing
            ' bAddFeat starts True and is only ever set to False. After the first failed insert,
            ' no later multipart original and no later empty feature is deleted for the rest of
            ' the run.
            bAddFeat = True
            Try
                LayerTools.ET_LayerHasZM(pFLayer, bHasZ, bHasM)
                Dim newGeom As IGeometry
                Dim i, lIndex As Integer
                'get the attributes
                Dim attDic As Dictionary(Of String, AppState.attRulesX) = AttributeCopier.ET_GetAttDic(pFLayer.Name)
                ' One buffered insert cursor and one feature buffer serve every part of every
                ' feature. Both are released in Finally.
                pBufferCursor = pFLayer.FeatureClass.Insert(True)
                pFeatureBuffer = pFLayer.FeatureClass.CreateFeatureBuffer
                pFeature = pFeatureCursor.NextFeature
                lIndex = 0
                'loop thru all features
                While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        ' The stored shape is read directly; its parts become the geometries of
                        ' the new features.
                        pGeom = pFeature.Shape
                        If pGeom.IsEmpty Then
                            ' Empty shapes jump to the deletion at EmptyFeature.
                            GoTo EmptyFeature
                        End If
                        'check if this feature has parts
                        pGemCol0 = pGeom
                        ' A collection of one part is already single-part and is skipped without
                        ' change.
                        If pGemCol0.GeometryCount <= 1 Then
                            GoTo getNextFeature
                        End If
                        'get a new geometry for each part
                        pPartsGeom = GeometryHelpers.ET_GetGeometryParts(pGeom)
                        For i = 0 To (pPartsGeom.GeometryCount - 1)
                            newGeom = pPartsGeom.Geometry(i)
                            'add this new feature to the cursor and store
                            bRetVal = GeometryEditTools.ET_InsertFeature(pBufferCursor, pFeatureBuffer, pFeature, newGeom, attDic)
                            If bRetVal = False Then
                                bAddFeat = False
                            End If
                        Next
                        ' the original feature has been split into individual parts, and can be deleted
                        If bAddFeat = True Then
                            ' The original goes only when every insert so far has succeeded, so
                            ' its parts never exist without either the original or their full set.
                            pFeature.Delete()
                        End If
                        ' Jumps over the EmptyFeature label so that the multipart original is not
                        ' deleted a second time.
                        GoTo getNextFeature
EmptyFeature:
                        'the feature has an empty geometry
                        If bAddFeat = True Then
                            pFeature.Delete()
                        End If
                    End If
getNextFeature:
                    pFeature = pFeatureCursor.NextFeature
                    lIndex = lIndex + 1
                End While
                ET_Explode = True
            Catch ex As Exception
                MsgBox(Err.Description & AccessValidator.etResources.GetString("Exp_commit_failed_msg"))
                ET_Explode = False
            Finally
                ComHelper.ET_ReleaseObject(pBufferCursor)
                ComHelper.ET_ReleaseObject(pFeatureBuffer)
            End Try
        End Function

        ''' <summary>
        ''' Reverses the direction of each polyline from the cursor, snaps it to its spatial
        ''' reference and saves it with IFeature.Store, so the cursor does not have to be an update
        ''' cursor. Missing or empty shapes are skipped, and any error ends the run with False.
        ''' </summary>
        Public Function ET_Flip(ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Integer, _
                                ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
            'reverses the direction of the selected polylines
            Try
                Dim pPolyline, pCurve As IPolyline
                Dim lincr, lCount As Integer
                Dim pFeature As IFeature
                Dim pStepProgressor As IStepProgressor
                Dim pStatusBar As IStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                ' The step is fCount/100 rounded to Integer, as in the other progress set-ups in
                ' this module.
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr
                pFeature = pFeatureCursor.NextFeature()
                lCount = 0
                Do While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        ' A polygon shape fails this IPolyline cast, and the run then ends in
                        ' Catch.
                        pCurve = pFeature.ShapeCopy()
                        If pCurve.IsEmpty = True Then
                            GoTo GetNextFeature
                        End If
                        pRefresh.Add(pCurve)
                        pPolyline = pCurve
                        pPolyline.ReverseOrientation()
                        ' Snapping rounds the reversed coordinates to the spatial reference's
                        ' resolution before the shape is stored.
                        pPolyline.SnapToSpatialReference()
                        pFeature.Shape = pPolyline
                        pFeature.Store()
                    End If
GetNextFeature:
                    If fCount > lCount Then
                        pStepProgressor.Position = lCount
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(lCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    pFeature = pFeatureCursor.NextFeature()
                    lCount = lCount + 1
                Loop

                pStepProgressor.Hide()
                ET_Flip = True
            Catch ex As Exception
                MsgBox(Err.Description & AccessValidator.etResources.GetString("Flip_commit_failed__msg"))
                ET_Flip = False
            End Try
        End Function

        ''' <summary>
        ''' Deletes each polyline from the cursor whose points near its start and near its end,
        ''' rounded to the class tolerance, match those of a polyline kept earlier in the same pass,
        ''' in either direction. The first line of a matching set survives. Only the two sampled
        ''' points are compared, so lines with the same ends but different middles also count as
        ''' duplicates.
        ''' </summary>
        Public Function ET_RemoveDupPolylines(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, _
            ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
            'deletes polylines that have the same start and end points as a previous one (in either direction)
            Dim ldblVal As Long
            Dim strStPt1, strEnPt1, strStPtEn1, strEnPtSt1 As String
            Try
                Dim lIndex As Integer
                Dim pStartPoint, pEndPoint As IPoint
                Dim pPolyline As IPolyline
                Dim pStr1, pStr3, pStr2, pStr4 As String
                Dim pDistance1 As Double
                Dim lincr, iParam As Integer
                Dim iCount As Integer = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, classes of 100 or more features are refused
                ' outright, before anything is deleted.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso iCount >= 100 Then
                    Dim retVal As MsgBoxResult
                    retVal = MsgBox(AccessValidator.etResources.GetString("deldupefeatures_insufficient_count_msg"))
                    ET_RemoveDupPolylines = False
                    Exit Function
                End If

                Dim pFeature As IFeature
                Dim pStepProgressor As IStepProgressor
                Dim pStatusBar As IStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr

                ' The class tolerance sets how many decimals the coordinates are rounded to, so
                ' points that differ by less than that rounding give equal keys.
                pDistance1 = ComHelper.ET_GetTolerance(pFeatureClass)
                iParam = ComHelper.ET_GetDecimals(pDistance1)

                pFeature = pFeatureCursor.NextFeature
                ' Keys of every surviving line, in start-then-end order. Contains scans the list,
                ' so a pass over n lines costs on the order of n squared string comparisons.
                Dim pStringList As New List(Of String)
                lIndex = 0
                While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        pPolyline = pFeature.Shape
                        ' Empty lines are skipped and kept.
                        If pFeature.Shape.IsEmpty Then
                            GoTo NextFeature
                        End If
                        pRefresh.Add(pPolyline)
                        'for safety get points close to the start and end of the line
                        pStartPoint = New ESRI.ArcGIS.Geometry.Point
                        pEndPoint = New ESRI.ArcGIS.Geometry.Point
                        ldblVal = 1
                        ' Points at 0.1% and 99.9% of the length are taken instead of the true
                        ' ends. As ratios they scale with each line, so a reversed copy samples
                        ' the same two places in swapped order.
                        pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.001, True, pStartPoint)
                        pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.999, True, pEndPoint)
                        ldblVal = 2
                        ' Rounding to iParam decimals makes nearly equal coordinates produce the
                        ' same text.
                        pStr1 = Math.Round(pStartPoint.X, iParam).ToString
                        pStr2 = Math.Round(pStartPoint.Y, iParam).ToString
                        pStr3 = Math.Round(pEndPoint.X, iParam).ToString
                        pStr4 = Math.Round(pEndPoint.Y, iParam).ToString
                        strStPt1 = pStr1 & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & pStr2
                        strEnPt1 = pStr3 & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & pStr4

                        ' Both orders are built, but only the start-then-end key is stored.
                        ' Example: A from (0,0) to (100,0) samples (0.1,0) then (99.9,0). Its
                        ' reversed copy B samples (99.9,0) then (0.1,0), so B's end-then-start key
                        ' equals A's stored key and B is deleted.
                        strStPtEn1 = strStPt1 & AccessValidator.etResources.GetString("dupe_feature_separator") & strEnPt1
                        strEnPtSt1 = strEnPt1 & AccessValidator.etResources.GetString("dupe_feature_separator") & strStPt1
                        ldblVal = 3
                        If pStringList.Contains(strStPtEn1) = False And pStringList.Contains(strEnPtSt1) = False Then
                            pStringList.Add(strStPtEn1)
                        Else
                            ldblVal = 31
                            ' A duplicate's key is not added, so the earlier line remains the one
                            ' that later lines are compared with.
                            pFeature.Delete()
                            ldblVal = 32
                        End If
                        ldblVal = 4
                    End If
NextFeature:
                    If fCount > lIndex Then
                        pStepProgressor.Position = lIndex
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(lIndex)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If

                    pFeature = pFeatureCursor.NextFeature()
                    lIndex = lIndex + 1
                End While
                pStepProgressor.Hide()
                ET_RemoveDupPolylines = True
            Catch ex As Exception
                Dim retErr As MsgBoxResult
                retErr = MsgBox(Err.Description & AccessValidator.etResources.GetString("deldupefeatures_commit_failed_msg") & ldblVal)
                ET_RemoveDupPolylines = False
            End Try
        End Function

        ''' <summary>
        ''' Smooths every part of each polyline or polygon from the cursor with ET_SmoothPart, using
        ''' sCurType, iPar0 and iPar1, and replaces the feature's shape with the smoothed parts
        ''' through UpdateFeature. Curved segments are first densified by angle. Closed polylines
        ''' are opened by ET_OpenCurve and polygons reordered by ET_ReorderSegInsertVertex before
        ''' the parts are extracted. Parts that ET_SmoothPart does not accept are left out of the
        ''' result.
        ''' </summary>
        Public Function ET_SmoothRun(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, _
                    ByVal sCurType As String, ByVal iPar0 As Integer, ByVal iPar1 As Integer, _
                            ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal pInSref As ISpatialReference, ByVal pApp As IApplication) As Boolean
            'smooths each part of the selected features
            Dim lCount As Integer
            Dim bRing As Boolean
            Dim pMultiCurve As IGeometryCollection
            Dim k As Integer
            Dim pEnv As IEnvelope
            Dim pRun As IGeometry = Nothing
            Try
                Dim pSmoothedPointCollection As IPointCollection
                Dim pCurve As IPolycurve2
                Dim pPolygon As IPolygon
                Dim pCurveCopy As IPolycurve2
                Dim pNewCurve As IGeometryCollection
                Dim pDistance1 As Double
                Dim lincr, iParam As Integer
                Dim iCount As Integer = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, classes of 100 or more features are refused before
                ' any shape is changed.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso iCount >= 100 Then
                    MsgBox(AccessValidator.etResources.GetString("deldupefeatures_insufficient_count_msg"))
                    ET_SmoothRun = False
                    Exit Function
                End If

                Dim pFeature As IFeature
                Dim pStepProgressor As IStepProgressor
                Dim pStatusBar As IStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr

                pDistance1 = ComHelper.ET_GetTolerance(pFeatureClass)
                iParam = ComHelper.ET_GetDecimals(pDistance1)

                pFeature = pFeatureCursor.NextFeature
                While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        pCurve = pFeature.ShapeCopy
                        If pCurve.IsEmpty Then
                            GoTo NextFeature
                        End If
                        pRefresh.Add(pCurve)
                        ' With a densify distance of 1e11 the distance limit only matters for
                        ' extremely long curves, so the 0.2 angle decides where vertices are added
                        ' along curved segments.
                        pCurve.DensifyByAngle(100000000000.0, 0.2)
                        If pCurve.GeometryType = esriGeometryType.esriGeometryPolyline Then
                            ' Closed polylines are opened before their parts are taken. bRing is
                            ' set True for every polyline and False for every polygon before it is
                            ' passed to ET_SmoothPart.
                            If pCurve.IsClosed = True Then
                                pCurveCopy = GeometryFunctions.ET_OpenCurve(pCurve)
                                pCurve = pCurveCopy
                            End If
                            pMultiCurve = GeometryHelpers.ET_GetPolylineParts(pCurve)
                            pNewCurve = New Polyline
                            bRing = True
                        Else
                            ' Polygons are passed through ET_ReorderSegInsertVertex before their
                            ' rings are extracted, and the result replaces pCurve.
                            pPolygon = GeometryFunctions.ET_ReorderSegInsertVertex(pCurve)
                            pCurve = pPolygon
                            pMultiCurve = GeometryHelpers.ET_GetPolygonParts(pCurve)
                            pNewCurve = New Polygon
                            bRing = False
                        End If
                        ' The envelope of the prepared shape goes to ET_SmoothPart for every part
                        ' of this feature.
                        pEnv = pCurve.Envelope
                        For k = 0 To pMultiCurve.GeometryCount - 1
                            pSmoothedPointCollection = pMultiCurve.Geometry(k)
                            ' Only parts for which ET_SmoothPart returns True add pRun to the new
                            ' geometry. If none succeed, the feature is stored with an empty
                            ' geometry of the same type.
                            If ET_SmoothPart(sCurType, iPar0, iPar1, pSmoothedPointCollection, pRun, pEnv, bRing) Then
                                pNewCurve.AddGeometry(pRun)
                            End If
                        Next
                        pFeature.Shape = pNewCurve
                        pFeatureCursor.UpdateFeature(pFeature)
                    End If
NextFeature:
                    ' Here the counter is advanced before the progress update, unlike the other
                    ' loops in this module.
                    pFeature = pFeatureCursor.NextFeature
                    lCount = lCount + 1
                    If fCount > lCount Then
                        pStepProgressor.Position = lCount
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(lCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                End While
                pStepProgressor.Hide()
                ET_SmoothRun = True
            Catch ex As Exception
                Dim retVal As MsgBoxResult
                retVal = MsgBox(Err.Description & AccessValidator.etResources.GetString("Smooth_commit_failed_msg"))
                ET_SmoothRun = False
            End Try
        End Function

        ''' <summary>
        ''' Splits the selected lines where they meet one another. First, each line that crosses
        ''' itself is replaced by its pieces through ET_SelfIntersect; every piece or untouched line
        ''' is collected by OID. ET_GetIntFeatures2 then lists every crossing point and
        ''' shared-stretch end per feature, the list is sorted by feature id, and each feature's run
        ''' of vertices goes to ET_DoSplitPolylineLocal2. The original is deleted only when its
        ''' split succeeds. CurrentState marks the stage for the error message.
        ''' </summary>
        Public Function ET_SelectAndIntersect2(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, _
                                                ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, _
                                                ByVal dFuzzy As Double, ByVal bOver As Boolean) As Boolean
            'purpose:       Searches the selected line features for intersections with other lines either
            '               at their endpoints (dangles) or midpoints (crossings) and splits
            '               the lines at the intersection points.
            '               Self intersecting lines are split first.
            Dim CurrentState, ifid As Integer
            Dim bRet, bSelfIntersection As Boolean
            Dim iCount0, inewPID, ipid2 As Integer
            Dim pFeature As IFeature
            Dim pFeatureBuf As IFeatureBuffer = Nothing
            Dim pCursor As IFeatureCursor = Nothing
            Try
                Dim pPolyline As IPolyline
                Dim pCandidateFeatures, pCandFeatures As IGeometryCollection
                Dim dXt As Double
                Dim pFeatureArray As Dictionary(Of Integer, IFeature)
                Dim pIntFeatureArray1() As Integer
                Dim [iN], p1, lincr, iPrec, iFCount, iM, lRange As Integer
                Dim pApp As IApplication
                Dim pFeatureClass As IFeatureClass = pFLayer.FeatureClass
                iFCount = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, classes of 100 or more features are refused before
                ' any split.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso iFCount >= 100 Then
                    Dim retVal As MsgBoxResult
                    retVal = MsgBox(AccessValidator.etResources.GetString("cannot_read_registry_try_< 100_msg"))
                    ET_SelectAndIntersect2 = False
                    Exit Function
                End If

                ' The host application comes from AppState rather than from a parameter.
                pApp = AppState.hostApplication
                Dim pStepProgressor As IStepProgressor
                Dim pStatusBar As IStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr

                CurrentState = 101
                'get attributes
                Dim attDic As Dictionary(Of String, AppState.attRulesX) = AttributeCopier.ET_GetAttDic(pFLayer.Name)
                ' The class resolution gives the precision that is passed to ET_GetIntFeatures2.
                dXt = ComHelper.ET_GetResolution(pFeatureClass)
                iPrec = ComHelper.ET_GetPrecision(dXt)

                CurrentState = 1
                'initialize
                inewPID = 0
                ' pFeatureArray maps OID to feature for every line that takes part in the
                ' intersection stage, including pieces created by self-intersection splits.
                pFeatureArray = New Dictionary(Of Integer, IFeature)
                CurrentState = 11
                iCount0 = 0
                pCandFeatures = New GeometryBag
                pFeature = pFeatureCursor.NextFeature
                While Not pFeature Is Nothing
                    If pFeature.Shape Is Nothing Then
                        GoTo NextFeature
                    End If
                    pPolyline = pFeature.ShapeCopy
                    ' The shape is added to the redraw area before the empty check, so empty
                    ' shapes are added as well.
                    pRefresh.Add(pPolyline)
                    If pPolyline.IsEmpty Then
                        GoTo NextFeature
                    End If
                    CurrentState = 1101
                    'check feature for self intersections
                    pCandidateFeatures = ET_SelfIntersectFind(pPolyline, dFuzzy)
                    CurrentState = 1102
                    If pCandidateFeatures.GeometryCount > 0 Then
                        'split the self intersecting polyline, the new features are added to the feature array
                        CurrentState = 1103
                        ' ET_SelfIntersect inserts the pieces, adds them to pFeatureArray under
                        ' their new OIDs, and deletes the original, so the original OID is not
                        ' added in this branch.
                        bSelfIntersection = ET_SelfIntersect(pCandidateFeatures, pFeature, pFeatureClass, attDic, pFeatureArray, dFuzzy, bOver)
                        CurrentState = 1104
                    Else
                        ' The guard keeps Dictionary.Add from throwing if the same OID comes up
                        ' twice.
                        If Not pFeatureArray.ContainsKey(pFeature.OID) Then
                            pFeatureArray.Add(pFeature.OID, pFeature)
                        End If
                    End If
NextFeature:
                    CurrentState = 111
                    If fCount > iCount0 Then
                        pStepProgressor.Position = iCount0
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(iCount0)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    CurrentState = 112
                    pFeature = pFeatureCursor.NextFeature()
                    CurrentState = 113
                    iCount0 = iCount0 + 1
                End While
                pStepProgressor.Hide()
                'get features that intersect
                CurrentState = 12
                ' With at most one line left there is nothing to intersect, so the method returns
                ' without splitting.
                If pFeatureArray.Count <= 1 Then
                    Return True
                End If
                Dim pOrigFeature0 As IFeature
                Dim pIntVertices1() As etVertex
                Dim newVertices2() As etVertex

                CurrentState = 14
                pIntVertices1 = ET_GetIntFeatures2(pFeatureArray, iPrec) ' all intersections per location
                CurrentState = 15
                ' UBound 0 covers both an empty result, which comes back as a single slot, and a
                ' result of just one vertex. In either case nothing is split.
                If UBound(pIntVertices1) = 0 Then
                    Return True
                End If
                'sort the intersections by feature id
                CurrentState = 2
                [iN] = UBound(pIntVertices1)
                If [iN] > 0 Then
                    ReDim pIntFeatureArray1([iN])
                    For iM = 0 To [iN]
                        If Not pIntVertices1(iM) Is Nothing Then
                            pIntFeatureArray1(iM) = pIntVertices1(iM).FID
                        End If
                    Next
                    ' Array.Sort with a key array reorders pIntVertices1 by FID, so all vertices
                    ' of one feature form one consecutive run. The order inside a run is not fixed
                    ' by this sort.
                    Array.Sort(pIntFeatureArray1, pIntVertices1)
                End If
                pCursor = pFeatureClass.Insert(True)
                pFeatureBuf = pFeatureClass.CreateFeatureBuffer
                CurrentState = 23
                ' lRange counts the slots still needed after the runs already split, so each new
                ' buffer is sized to what is left.
                lRange = UBound(pIntVertices1)
                ReDim newVertices2(lRange)
                ipid2 = 0
                'Split each feature at its intersection points
                CurrentState = 3
                ' Walks the sorted list once, collecting one run per FID. Example with FIDs
                ' 3,3,7,7,7: indices 0 and 1 fill the buffer for 3. At index 2 the buffer is
                ' trimmed to two, feature 3 is split, lRange becomes 4-2=2, and a three-slot
                ' buffer starts with the first vertex for 7. The last two vertices are then
                ' appended, and after the loop feature 7 is split with all three.
                For p1 = 0 To UBound(pIntVertices1)
                    If p1 = 0 Then
                        'Get first feature
                        ifid = pIntVertices1(p1).FID
                        newVertices2(ipid2) = New etVertex
                        newVertices2(ipid2).X = pIntVertices1(p1).X
                        newVertices2(ipid2).Y = pIntVertices1(p1).Y
                        newVertices2(ipid2).Z = pIntVertices1(p1).Z
                        newVertices2(ipid2).M = pIntVertices1(p1).M
                        newVertices2(ipid2).Pos = pIntVertices1(p1).Pos
                        newVertices2(ipid2).FID = pIntVertices1(p1).FID
                        ipid2 = ipid2 + 1
                    ElseIf pIntVertices1(p1).FID = ifid Then 'here we add on to the existing array
                        newVertices2(ipid2) = New etVertex
                        newVertices2(ipid2).X = pIntVertices1(p1).X
                        newVertices2(ipid2).Y = pIntVertices1(p1).Y
                        newVertices2(ipid2).Z = pIntVertices1(p1).Z
                        newVertices2(ipid2).M = pIntVertices1(p1).M
                        newVertices2(ipid2).Pos = pIntVertices1(p1).Pos
                        newVertices2(ipid2).FID = pIntVertices1(p1).FID
                        ipid2 = ipid2 + 1
                    Else
                        'a new feature starts: split the previous one
                        ReDim Preserve newVertices2(ipid2 - 1)
                        ' Every FID in the list is a key of pFeatureArray, because
                        ' ET_GetIntFeatures2 only tags vertices with that dictionary's keys.
                        pOrigFeature0 = pFeatureArray(ifid)
                        ' The whole run for one feature goes to the splitter at once, so a line
                        ' crossed at several places is cut in a single step.
                        bRet = PolylineSplitter.ET_DoSplitPolylineLocal2(pCursor, pFeatureBuf, pOrigFeature0, newVertices2, attDic, pFeatureClass, dFuzzy, bOver)
                        If bRet = True Then
                            pOrigFeature0.Delete()
                        End If
                        lRange = lRange - ipid2
                        ReDim newVertices2(lRange)
                        'then reset the feature id
                        ifid = pIntVertices1(p1).FID
                        newVertices2(0) = New etVertex
                        newVertices2(0).X = pIntVertices1(p1).X
                        newVertices2(0).Y = pIntVertices1(p1).Y
                        newVertices2(0).Z = pIntVertices1(p1).Z
                        newVertices2(0).M = pIntVertices1(p1).M
                        newVertices2(0).Pos = pIntVertices1(p1).Pos
                        newVertices2(0).FID = pIntVertices1(p1).FID
                        ipid2 = 1
                    End If
                Next
                'deal with the last remaining feature in the array
                CurrentState = 4
                ' The last run is not followed by a different FID, so it is trimmed and split
                ' here, after the loop.
                ReDim Preserve newVertices2(ipid2 - 1)
                pOrigFeature0 = pFeatureArray(ifid)
                bRet = PolylineSplitter.ET_DoSplitPolylineLocal2(pCursor, pFeatureBuf, pOrigFeature0, newVertices2, attDic, pFeatureClass, dFuzzy, bOver)

                CurrentState = 5
                If bRet = True Then
                    pOrigFeature0.Delete()
                End If
                Return True
            Catch ex As Exception
                ' CurrentState names the stage that was reached when the error occurred.
                MsgBox(Err.Description & AccessValidator.etResources.GetString("ET_SNI_Failed_message") & CStr(CurrentState) & "")
                ET_SelectAndIntersect2 = False
            Finally
                'clean up
                ComHelper.ET_ReleaseObject(pCursor)
                ComHelper.ET_ReleaseObject(pFeatureBuf)
            End Try
        End Function

        ''' <summary>
        ''' Splits a line where it crosses itself by simplifying a copy, and returns the resulting
        ''' paths as separate polylines in a GeometryBag, each turned to run the same way as the
        ''' original line. When simplification leaves two or fewer paths the bag is empty. On error
        ''' a message is shown and Nothing is returned.
        ''' </summary>
        Public Function ET_SelfIntersectFind(ByVal pPolyline0 As IPolyline, ByVal dFuzzy As Double) As IGeometryCollection
            'use the topological operator to split the polyline at its self intersections
            'each resulting path is returned as a polyline oriented as the original line
            Dim dStart, dEnd As Double
            Try
                Dim iTID2 As Integer
                Dim pGeoColl, ptempGeomColl2 As IGeometryCollection
                Dim pPolyline1 As IPolyline
                Dim pPath As IPath
                Dim pPointStart, pPointEnd As IPoint
                Dim pClone As IClone
                Dim pTempGeomColl1 As IGeometryCollection
                Dim pTempPolyline As IPolyline = New Polyline
                pClone = pTempPolyline
                ' IClone.Assign copies pPolyline0 into a fresh polyline, so simplifying does not
                ' alter the caller's geometry.
                pClone.Assign(pPolyline0)

                Dim pTopo1 As ITopologicalOperator2 = pTempPolyline
                ' Clearing IsKnownSimple makes Simplify do the work instead of relying on a cached
                ' simple flag.
                pTopo1.IsKnownSimple = False
                pTopo1.Simplify()
                pTempGeomColl1 = pTempPolyline
                pGeoColl = New GeometryBag
                ' More than two paths must result before any piece is returned; otherwise the
                ' empty bag goes back to the caller.
                If pTempGeomColl1.GeometryCount > 2 Then
                    For iTID2 = 0 To (pTempGeomColl1.GeometryCount - 1)
                        pPath = pTempGeomColl1.Geometry(iTID2)

                        ptempGeomColl2 = New Polyline
                        ptempGeomColl2.AddGeometry(pPath)
                        pPolyline1 = ptempGeomColl2
                        pPointStart = New ESRI.ArcGIS.Geometry.Point
                        pPointEnd = New ESRI.ArcGIS.Geometry.Point
                        ' Points at 20% and 80% of each path are located on the original line. If
                        ' the 20% point lies further along, for example at position 0.7 against
                        ' 0.4 for the 80% point, the path runs backwards and is reversed.
                        pPath.QueryPoint(esriSegmentExtension.esriNoExtension, 0.2, True, pPointStart)
                        pPath.QueryPoint(esriSegmentExtension.esriNoExtension, 0.8, True, pPointEnd)
                        dStart = GeometryHelpers.ET_GetSegmentPartFromPoint(pPolyline0, pPointStart, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                        dEnd = GeometryHelpers.ET_GetSegmentPartFromPoint(pPolyline0, pPointEnd, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                        If dStart > dEnd Then 'this is not reversing the start and end points but the linestring direction
                            pPolyline1.ReverseOrientation()
                        End If
                        pGeoColl.AddGeometry(pPolyline1)
                    Next
                End If
                ET_SelfIntersectFind = pGeoColl
            Catch ex As Exception
                MsgBox(Err.Description & AccessValidator.etResources.GetString("Self_INT_comms_failed_msg"))
                ET_SelfIntersectFind = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Replaces pOrigFeature with one new feature per self-intersection piece. The pieces are
        ''' ordered by where their midpoints fall along the original, and each gets a from–to range
        ''' made by adding its share of the length to the previous end. ET_InsertSplitFeature writes
        ''' each piece using updateDic, and the new OID and feature are added to splitDic. The
        ''' original is deleted after all pieces are inserted. Returns False after a message when
        ''' any step throws.
        ''' </summary>
        Public Function ET_SelfIntersect(ByVal pSelfIntersected As IGeometryCollection, ByVal pOrigFeature As IFeature, ByVal pFeatureClass As IFeatureClass, ByVal updateDic As Dictionary(Of String, AppState.attRulesX), ByRef splitDic As Dictionary(Of Integer, IFeature), ByVal dFuzzy As Double, ByVal bOver As Boolean) As Boolean
            'creates a new feature for each self intersected part and deletes the original feature
            Dim iCount As Integer
            Dim lMillis As Long
            Dim dStart, dArea, dFrctn2 As Double
            Dim iPos As Integer
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeatureBuf As IFeatureBuffer = Nothing
            Try
                Dim etPositions() As Double
                Dim pSelfIntPolyline, pIndexPolyline As IPolyline
                Dim pIndex As IPoint
                Dim etPosArray() As Double
                Dim newFeatureDic As Dictionary(Of String, Integer)
                Dim pPolyline0 As IPolyline
                Dim pPolylineDic As New Dictionary(Of Double, IPolyline)
                pPolyline0 = pOrigFeature.ShapeCopy

                'get the part positions on the original polyline
                ReDim etPositions(pSelfIntersected.GeometryCount)
                For iCount = 0 To pSelfIntersected.GeometryCount - 1
                    pSelfIntPolyline = pSelfIntersected.Geometry(iCount)
                    pIndex = New ESRI.ArcGIS.Geometry.Point
                    pSelfIntPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pIndex)
                    ' The midpoint position of each piece along the original is both its sort key
                    ' and its dictionary key.
                    dArea = GeometryHelpers.ET_GetSegmentPartFromPoint(pPolyline0, pIndex, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                    etPositions(iCount) = dArea
                    ' Pieces are looked up by midpoint position, so two pieces with the identical
                    ' position share one entry, the one stored first.
                    If Not pPolylineDic.ContainsKey(dArea) Then
                        pPolylineDic.Add(dArea, pSelfIntPolyline)
                    End If
                Next
                Array.Sort(etPositions)
                ' Every attribute key starts at 0 in newFeatureDic before the dictionary is handed
                ' to the insert helper.
                newFeatureDic = New Dictionary(Of String, Integer)
                For Each sKey As String In updateDic.Keys
                    newFeatureDic.Add(sKey, 0)
                Next

                'add the new features and delete the original one
                etPosArray = New Double(2) {}
                dStart = 0
                pFeatureCursor = pFeatureClass.Insert(True)
                pFeatureBuf = pFeatureClass.CreateFeatureBuffer
                For iCount = 1 To UBound(etPositions)
                    pIndexPolyline = pPolylineDic(etPositions(iCount))
                    'get the length of this segment and add to the start position
                    dFrctn2 = dStart + (pIndexPolyline.Length / pPolyline0.Length)
                    etPosArray(0) = dStart
                    etPosArray(1) = dFrctn2
                    iPos = PolylineSplitter.ET_InsertSplitFeature(pFeatureCursor, pFeatureBuf, etPosArray, updateDic, newFeatureDic, pOrigFeature, pIndexPolyline, bOver)
                    'add the feature to the feature array
                    splitDic.Add(iPos, pFeatureClass.GetFeature(iPos))
                    dStart = dFrctn2
                Next
                ' The original is deleted only after every piece has been inserted without an
                ' error.
                pOrigFeature.Delete()

                Return True

            Catch ex As Exception
                Dim sMsg(4) As String
                sMsg(0) = Err.Description
                sMsg(1) = AccessValidator.etResources.GetString("Self_INT_action_failed_msg")
                sMsg(2) = CStr(lMillis)
                sMsg(3) = AccessValidator.etResources.GetString("feature_field_msg")
                sMsg(4) = CStr(iCount)
                MsgBox(String.Concat(sMsg))
                Return False
            Finally
                ComHelper.ET_ReleaseObject(pFeatureCursor)
                ComHelper.ET_ReleaseObject(pFeatureBuf)
            End Try

        End Function

        ''' <summary>
        ''' Compares each pair of features in fDic once and returns the points where they meet as
        ''' etVertex records, two per point: one with each feature's FID and the point's position
        ''' along that feature. A pair that crosses or touches yields those points. Only pairs with
        ''' no such point are checked for shared stretches, whose two ends are recorded. The array
        ''' is trimmed to the filled length, or to one slot when nothing was found.
        ''' </summary>
        Public Function ET_GetIntFeatures2(ByVal fDic As Dictionary(Of Integer, IFeature), ByVal iPrec As Integer) As etVertex()
            'Purpose:       Search through all the features for intersections
            'this is done first for crossing points. Second for shared paths.
            'Output:        An array of intersection vertices with the feature id and the position along the feature
            Dim iIntCount, etCounter As Integer
            ' lstr marks the stage reported in the error message.
            Dim lstr As Long
            Dim counti As Integer
            Dim pCntFeature As IFeature
            Dim pGemCol1 As IGeometryCollection
            Dim pFIntFeature2 As IFeature
            Dim opShape0, opShape1 As IPolyline
            Dim pPathColl As IPath
            Dim pCntPoint As IPoint
            Dim pTopoOp1 As ITopologicalOperator
            Dim etVertices() As etVertex
            Try
                Dim lFeatureCount As Integer = fDic.Count
                ' An empty dictionary returns Nothing rather than an array.
                If lFeatureCount = 0 Then
                    Return Nothing
                End If
                Dim lincr As Integer
                Dim pApp As IApplication = AppState.hostApplication
                Dim strFidInt1 As List(Of String)
                Dim pStepProgressor As IStepProgressor
                Dim pStatusBar As IStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                lincr = lFeatureCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = lFeatureCount + 1
                pStepProgressor.StepValue = lincr

                ' Storage for n features is reserved up front as n*n*5+1 slots, 21 slots for two
                ' features, and trimmed at the end.
                ReDim etVertices(lFeatureCount * lFeatureCount * 5)
                ' Each processed pair is stored in both id orders, so the Contains test matches
                ' whichever order comes up later.
                strFidInt1 = New List(Of String)
                For Each lFeatureId As Integer In fDic.Keys
                    pCntFeature = fDic.Item(lFeatureId)
                    opShape0 = pCntFeature.ShapeCopy
                    For Each sIndex As Integer In fDic.Keys 'all the other features
                        ' A feature is not compared with itself.
                        If lFeatureId = sIndex Then
                            Continue For
                        End If
                        pFIntFeature2 = fDic.Item(sIndex)
                        opShape1 = pFIntFeature2.ShapeCopy
                        If strFidInt1.Contains(lFeatureId.ToString & AccessValidator.etResources.GetString("ET_GeC_far_separator") & sIndex.ToString) Or _
                            strFidInt1.Contains(sIndex.ToString & AccessValidator.etResources.GetString("ET_GeC_far_separator") & lFeatureId.ToString) Then
                            'this pair has already been done
                            Continue For
                        End If
                        pGemCol1 = New GeometryBag
                        'is there any crossing?
                        pTopoOp1 = opShape0
                        ' The 0-dimension intersect returns the points where the two lines cross
                        ' or touch, as a multipoint.
                        pGemCol1 = pTopoOp1.Intersect(opShape1, esriGeometryDimension.esriGeometry0Dimension)
                        If pGemCol1.GeometryCount > 0 Then
                            'get line intersection points
                            For counti = 0 To pGemCol1.GeometryCount - 1
                                pCntPoint = pGemCol1.Geometry(counti)
                                ' Each point is recorded twice: once with its position along
                                ' opShape0 and FID lFeatureId, and once with its position along
                                ' opShape1 and FID sIndex, so both lines are cut at the same
                                ' place.
                                etVertices(etCounter) = New etVertex
                                etVertices(etCounter).X = pCntPoint.X
                                etVertices(etCounter).Y = pCntPoint.Y
                                etVertices(etCounter).Z = pCntPoint.Z
                                etVertices(etCounter).M = pCntPoint.M
                                etVertices(etCounter).Pos = GeometryHelpers.ET_GetSegmentPartFromPoint(opShape0, pCntPoint, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                                etVertices(etCounter).FID = lFeatureId
                                etCounter += 1
                                etVertices(etCounter) = New etVertex
                                etVertices(etCounter).X = pCntPoint.X
                                etVertices(etCounter).Y = pCntPoint.Y
                                etVertices(etCounter).Z = pCntPoint.Z
                                etVertices(etCounter).M = pCntPoint.M
                                etVertices(etCounter).Pos = GeometryHelpers.ET_GetSegmentPartFromPoint(opShape1, pCntPoint, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                                etVertices(etCounter).FID = sIndex 'this is enough for the polyline split function
                                etCounter += 1
                            Next
                            ' Pairs that cross are not also checked for overlapping stretches.
                            GoTo PartNext
                        End If
                        ' if not get the shared paths
                        pGemCol1 = pTopoOp1.Intersect(pFIntFeature2.Shape, esriGeometryDimension.esriGeometry1Dimension)
                        If pGemCol1.GeometryCount = 0 Then
                            GoTo PartNext
                        End If
                        'add the endpoints of all shared paths
                        For counti = 0 To pGemCol1.GeometryCount - 1
                            pPathColl = pGemCol1.Geometry(counti)

                            pCntPoint = New ESRI.ArcGIS.Geometry.Point
                            pPathColl.QueryFromPoint(pCntPoint)
                            etVertices(etCounter) = New etVertex
                            etVertices(etCounter).X = pCntPoint.X
                            etVertices(etCounter).Y = pCntPoint.Y
                            etVertices(etCounter).Z = pCntPoint.Z
                            etVertices(etCounter).M = pCntPoint.M
                            etVertices(etCounter).Pos = GeometryHelpers.ET_GetSegmentPartFromPoint(opShape0, pCntPoint, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                            etVertices(etCounter).FID = lFeatureId
                            etCounter += 1
                            etVertices(etCounter) = New etVertex
                            etVertices(etCounter).X = pCntPoint.X
                            etVertices(etCounter).Y = pCntPoint.Y
                            etVertices(etCounter).Z = pCntPoint.Z
                            etVertices(etCounter).M = pCntPoint.M
                            etVertices(etCounter).Pos = GeometryHelpers.ET_GetSegmentPartFromPoint(opShape1, pCntPoint, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                            etVertices(etCounter).FID = sIndex
                            etCounter += 1

                            pCntPoint = New ESRI.ArcGIS.Geometry.Point
                            pPathColl.QueryToPoint(pCntPoint)
                            etVertices(etCounter) = New etVertex
                            etVertices(etCounter).X = pCntPoint.X
                            etVertices(etCounter).Y = pCntPoint.Y
                            etVertices(etCounter).Z = pCntPoint.Z
                            etVertices(etCounter).M = pCntPoint.M
                            etVertices(etCounter).Pos = GeometryHelpers.ET_GetSegmentPartFromPoint(opShape0, pCntPoint, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                            etVertices(etCounter).FID = lFeatureId
                            etCounter += 1
                            etVertices(etCounter) = New etVertex
                            etVertices(etCounter).X = pCntPoint.X
                            etVertices(etCounter).Y = pCntPoint.Y
                            etVertices(etCounter).Z = pCntPoint.Z
                            etVertices(etCounter).M = pCntPoint.M
                            etVertices(etCounter).Pos = GeometryHelpers.ET_GetSegmentPartFromPoint(opShape1, pCntPoint, esriSegmentExtension.esriNoExtension, True, "ET_SelfInter_FindTransFrac")
                            etVertices(etCounter).FID = sIndex
                            etCounter += 1
                        Next
PartNext:
                        'register the pair so it is not done again
                        strFidInt1.Add(lFeatureId.ToString & AccessValidator.etResources.GetString("ET_GeC_far_separator") & sIndex.ToString)
                        strFidInt1.Add(sIndex.ToString & AccessValidator.etResources.GetString("ET_GeC_far_separator") & lFeatureId.ToString)
                    Next
                    lstr = 2
                    ' Progress counts outer features, not pairs.
                    If lFeatureCount > iIntCount Then
                        pStepProgressor.Position = iIntCount
                        pStepProgressor.Message = AccessValidator.etResources.GetString("T32_update_msg") & Str(iIntCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    iIntCount = iIntCount + 1
                Next
                lstr = 4
                ' Trimming keeps exactly the filled entries. With none, a one-slot array holding
                ' Nothing is returned, which the caller reads as UBound 0.
                If etCounter > 0 Then
                    ReDim Preserve etVertices(etCounter - 1)
                Else
                    ReDim etVertices(0)
                End If
                lstr = 5

                pStepProgressor.Hide()
                ET_GetIntFeatures2 = etVertices
            Catch ex As Exception
                Dim retVal As MsgBoxResult
                retVal = MsgBox(Err.Description & "" & CStr(lstr))
                ' On error the caller receives a one-slot array, which it treats like a run with
                ' no intersections.
                ReDim etVertices(0)
                ET_GetIntFeatures2 = etVertices
            End Try
        End Function

        ''' <summary>
        ''' Deletes lines of pFeatureClass that lie wholly inside pGeom, are shorter than dDangTol,
        ''' and have an end that no other line found by the search shares. Ends are matched by their
        ''' X and Y formatted to the class precision, so ends that agree after that rounding count
        ''' as one node. Returns False after a message on error.
        ''' </summary>
        Public Function ET_DeleteSelectedDangles(ByVal pFeatureClass As IFeatureClass, ByVal inSref As ISpatialReference, ByVal pGeom As IGeometry, ByVal dDangTol As Double, ByVal pApp As IApplication) As Boolean
            'delete the dangles within a geometry that are shorter than a measured tolerance.
            Dim inPt1, OutPt1 As String
            Dim DList3() As String
            Dim bRetVal As Boolean
            Dim iI As Integer
            Dim DList4() As String
            Dim retStr, pKey, pStr5 As String
            Dim pEndPoint, pStartPoint0 As IPoint
            Dim iUBound As Integer
            Dim fCursor As IFeatureCursor = Nothing
            Try
                Dim ptid As Integer
                Dim pTempPolyline As IPolyline
                Dim pRelOperator As IRelationalOperator
                Dim pStr1, pStr3, pStr2, pStr4 As String
                Dim pIndexList1 As List(Of String)
                Dim dXt As Double
                Dim etFeatureCount, iPrec As Integer
                Dim iCount As Integer = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, classes of 100 or more features are refused before
                ' any deletion.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso iCount >= 100 Then
                    Dim retVal As MsgBoxResult
                    retVal = MsgBox(AccessValidator.etResources.GetString("cannot_read_registry_try_< 100_msg"))
                    ET_DeleteSelectedDangles = False
                    Exit Function
                End If
                ' A tolerance of zero or less is replaced by a very large length, so every dangle
                ' contained in pGeom qualifies.
                If dDangTol <= 0 Then
                    dDangTol = 999999999999 'no dangles bigger than this
                End If
                dXt = ComHelper.ET_GetResolution(pFeatureClass)
                iPrec = ComHelper.ET_GetPrecision(dXt)
                Dim pFeature As IFeature
                Dim pSpatialFilter As ISpatialFilter
                ' etDataset maps each formatted end position to the OIDs of the lines ending
                ' there, joined by the list separator.
                Dim etDataset As New Dictionary(Of String, String)
                pSpatialFilter = New SpatialFilter
                With pSpatialFilter
                    .GeometryField = pFeatureClass.ShapeFieldName
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End With
                ' Shapes come back in inSref, so all end keys are built in one coordinate system.
                pSpatialFilter.OutputSpatialReference(pSpatialFilter.GeometryField) = inSref
                pSpatialFilter.Geometry = pGeom
                ' The search takes every line that intersects pGeom, including lines that reach
                ' outside it, so their ends still count as neighbours at the boundary. Recycling
                ' is off, so each returned feature is a separate object.
                fCursor = pFeatureClass.Search(pSpatialFilter, False)
                pFeature = fCursor.NextFeature
                ' The filtered count is read here but is not used to limit the loop.
                etFeatureCount = pFeatureClass.FeatureCount(pSpatialFilter)
                iI = 0
                'register the features at each endpoint
                While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        pTempPolyline = pFeature.Shape
                        If pFeature.Shape.IsEmpty Then
                            GoTo NextFeature
                        End If
                        ptid = CInt(pFeature.OID)
                        pEndPoint = pTempPolyline.ToPoint
                        pStartPoint0 = pTempPolyline.FromPoint
                        ' FormatNumber rounds to iPrec decimals and applies the current culture's
                        ' digit grouping: with iPrec 3, 1234.56789 becomes 1,234.568 in a culture
                        ' that groups with commas.
                        pStr1 = FormatNumber(pEndPoint.X, iPrec)
                        pStr2 = FormatNumber(pEndPoint.Y, iPrec)
                        pStr3 = FormatNumber(pStartPoint0.X, iPrec)
                        pStr4 = FormatNumber(pStartPoint0.Y, iPrec)
                        inPt1 = pStr1 & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & pStr2
                        OutPt1 = pStr3 & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & pStr4

                        ' A closed line puts its own OID under one key twice, so that node lists
                        ' two entries and is not taken as a dangle.
                        If Not etDataset.ContainsKey(inPt1) Then
                            etDataset.Add(inPt1, ptid.ToString)
                        Else
                            ' add to next location
                            retStr = etDataset.Item(inPt1)
                            etDataset.Item(inPt1) = retStr & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & ptid.ToString
                        End If
                        If Not etDataset.ContainsKey(OutPt1) Then
                            etDataset.Add(OutPt1, ptid.ToString)
                        Else
                            ' add to next location
                            retStr = etDataset.Item(OutPt1)
                            etDataset.Item(OutPt1) = retStr & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & ptid.ToString
                        End If
                    End If
NextFeature:
                    pFeature = fCursor.NextFeature
                    iI = iI + 1
                End While
                'a dangle has an endpoint where only one feature ends
                pIndexList1 = New List(Of String)
                For Each pKey In etDataset.Keys
                    ' The key is split into its X and Y text, but only the OID list below decides
                    ' the outcome.
                    DList3 = Split(pKey, AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator"), 2)
                    pStr5 = etDataset.Item(pKey)
                    DList4 = Split(pStr5, AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator"))
                    iUBound = UBound(DList4)
                    ' A position with a single OID marks that line as a dangle candidate.
                    If iUBound = 0 Then
                        ' The candidate is reloaded from the class by its OID.
                        pFeature = pFeatureClass.GetFeature(CInt(DList4(0)))
                        pTempPolyline = pFeature.Shape
                        pRelOperator = pGeom
                        ' Lines only partly inside pGeom are kept even when they dangle.
                        If pRelOperator.Contains(pFeature.Shape) Then
                            If pTempPolyline.Length < dDangTol Then
                                ' A line that dangles at both ends appears under two keys; the
                                ' list keeps it from being deleted twice.
                                If pIndexList1.Contains(DList4(0)) = False Then
                                    pIndexList1.Add(DList4(0))
                                    pFeature.Delete()
                                End If
                            End If
                        End If
                    End If
                Next
                ET_DeleteSelectedDangles = True
            Catch ex As Exception
                Dim asdf As MsgBoxResult
                asdf = MsgBox("Error #: " & Err.Number & AccessValidator.etResources.GetString("commonAttr_error_description") & Err.Description & AccessValidator.etResources.GetString("commonAttr_error_source") & Err.Source & AccessValidator.etResources.GetString("delDPM_update_failed_message"), MsgBoxStyle.OkOnly)
                ET_DeleteSelectedDangles = False
            Finally
                ComHelper.ET_ReleaseObject(fCursor)
            End Try
        End Function

        ''' <summary>
        ''' Collapses line ends inside pEnv onto one node. Lines wholly inside the envelope are
        ''' deleted, and every end of a cursor line that lies inside is moved to one computed point:
        ''' the centroid of the distinct end positions when there are three or more, their midpoint
        ''' when there are two. With fewer, nothing moves. In Z- or M-aware classes the node takes
        ''' the largest valid Z and M of the recorded ends.
        ''' </summary>
        Public Function ET_RemoveRedundantNodes(ByVal pFeatureClass As IFeatureClass, _
                    ByVal pFeatureCursor As IFeatureCursor, ByVal pInSref As ISpatialReference, ByVal pEnv As IEnvelope, ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
            'purpose:   lines that fall completely inside the envelope are deleted,
            '           the line endpoints inside the envelope are moved to one common node.
            '           the node gets the highest Z and M value of the moved endpoints
            Dim dArea As Double
            Dim iCursor0 As Integer
            Dim bRetVal As Boolean
            Try
                Dim pArea As IArea
                Dim pNode As IPoint
                Dim pPolygon As IPolygon
                Dim pLine As ILine
                Dim pStartPoint, pEndPoint As IPoint
                Dim pPolyline As IPolyline
                Dim sStartPoint, sEndPoint, sEndType As String
                Dim bMAware, bZAware As Boolean
                Dim dMMax, dMValue, dMMin, dPrecis, dZMax, dZValue, dZMin As Double
                Dim pNodeDic As Dictionary(Of Integer, String)
                Dim lCount, lincr As Integer
                Dim pNodeList As List(Of String)
                Dim iPrecis, lOID As Integer
                Dim iCount As Integer = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, classes of 100 or more features are refused before
                ' anything changes.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso iCount >= 100 Then
                    MsgBox(AccessValidator.etResources.GetString("cannot_read_registry_try_< 100_msg"))
                    ET_RemoveRedundantNodes = False
                    Exit Function
                End If

                Dim pFeature As IFeature
                Dim pMAware As IMAware
                Dim pNodePoints As IPointCollection
                Dim pStepProgressor As IStepProgressor
                Dim pRelOp As IRelationalOperator
                Dim pStatusBar As IStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr
                dZMin = 0
                dZMax = 0
                dMMin = 0
                dMMax = 0
                'get the Z Domain
                bRetVal = ComHelper.ET_GetZDomain(pFeatureClass, dZMin, dZMax)
                If bRetVal = False Then
                    dZMin = -999999999
                    dZMax = 999999999
                End If
                'get the M Domain
                bRetVal = ComHelper.ET_GetMDomain(pFeatureClass, dMMin, dMMax)
                If bRetVal = False Then
                    dMMin = -999999999
                    dMMax = 999999999
                End If
                bZAware = LayerTools.ET_HasZ(pFeatureClass)
                bMAware = LayerTools.ET_HasM(pFeatureClass)
                ' A very fine precision of 1e-15 drives the decimals of the end keys, so only ends
                ' that coincide to that many decimals count as one position.
                dPrecis = 0.000000000000001
                iPrecis = ComHelper.ET_GetPrecision(dPrecis)
                iCursor0 = 1
                pNodeDic = New Dictionary(Of Integer, String)
                pNodeList = New List(Of String)
                ' The envelope's relational operator tests containment of whole lines and of
                ' single ends.
                pRelOp = pEnv
                pNodePoints = New Multipoint
                pFeature = pFeatureCursor.NextFeature
                lCount = 0
                Dim pNodeVertex As IPoint
                Dim pZAware As IZAware
                While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        pPolyline = pFeature.ShapeCopy
                        If pPolyline.IsEmpty Then
                            ' Empty lines are deleted here, unlike in the other tools in this
                            ' module.
                            pFeature.Delete()
                            GoTo NextFeature
                        End If
                        pStartPoint = pPolyline.FromPoint
                        pEndPoint = pPolyline.ToPoint
                        pRefresh.Add(pPolyline)
                        If pRelOp.Contains(pPolyline) Then
                            'the whole line is inside the envelope
                            iCursor0 = 11022
                            ' A line wholly inside the envelope is removed; none of its ends are
                            ' recorded for the node.
                            pFeature.Delete()
                        Else
                            sStartPoint = FormatNumber(pStartPoint.X, iPrecis) & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & FormatNumber(pStartPoint.Y, iPrecis)
                            sEndPoint = FormatNumber(pEndPoint.X, iPrecis) & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & FormatNumber(pEndPoint.Y, iPrecis)
                            ' The four cases record which end moves: none, both as StartEnd, Start
                            ' only, or End only. A point is added to pNodePoints only when its
                            ' formatted key is new, so coincident ends count once.
                            If Not pRelOp.Contains(pStartPoint) And Not pRelOp.Contains(pEndPoint) Then
                                'no endpoint inside the envelope
                            ElseIf pRelOp.Contains(pStartPoint) And pRelOp.Contains(pEndPoint) Then
                                iCursor0 = 110202
                                ' pNodeDic is keyed on the OID, which the cursor yields once per
                                ' feature.
                                pNodeDic.Add(pFeature.OID, "StartEnd")
                                If Not pNodeList.Contains(sStartPoint) Then
                                    pNodePoints.AddPoint(pStartPoint)
                                    pNodeList.Add(sStartPoint)
                                End If
                                If Not pNodeList.Contains(sEndPoint) Then
                                    pNodePoints.AddPoint(pEndPoint)
                                    pNodeList.Add(sEndPoint)
                                End If
                            ElseIf pRelOp.Contains(pStartPoint) Then
                                pNodeDic.Add(pFeature.OID, "Start")
                                If Not pNodeList.Contains(sStartPoint) Then
                                    pNodePoints.AddPoint(pStartPoint)
                                    pNodeList.Add(sStartPoint)
                                End If
                            Else
                                pNodeDic.Add(pFeature.OID, "End")
                                If Not pNodeList.Contains(sEndPoint) Then
                                    pNodePoints.AddPoint(pEndPoint)
                                    pNodeList.Add(sEndPoint)
                                End If
                            End If
                        End If
                        iCursor0 = 9999
                    End If
NextFeature:
                    If fCount > lCount Then
                        pStepProgressor.Position = lCount
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(lCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    pFeature = pFeatureCursor.NextFeature
                    lCount = lCount + 1
                End While
                pStepProgressor.Hide()
                pFeature = Nothing
                'compute the new node from the collected endpoints
                iCursor0 = 121
                ' With three or more distinct ends, the node is the centroid of the polygon
                ' returned by ET_CreatePolygon, or failing that by ET_CreatePolygonFromPoints. If
                ' both return Nothing, the midpoint of the first two points is used.
                If pNodeList.Count > 2 Then
                    pPolygon = GeometryHelpers.ET_CreatePolygon(pNodePoints)
                    If Not pPolygon Is Nothing Then
                        pArea = pPolygon
                        pNode = pArea.Centroid
                    Else
                        pPolygon = GeometryHelpers.ET_CreatePolygonFromPoints(pNodePoints, dArea)
                        If Not pPolygon Is Nothing Then
                            pArea = pPolygon
                            pNode = pArea.Centroid
                        Else
                            pLine = New Line
                            pLine.PutCoords(pNodePoints.Point(0), pNodePoints.Point(1))
                            pNode = New ESRI.ArcGIS.Geometry.Point
                            pLine.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pNode)
                        End If
                    End If
                ElseIf pNodeList.Count = 2 Then
                    pLine = New Line
                    pLine.PutCoords(pNodePoints.Point(0), pNodePoints.Point(1))
                    pNode = New ESRI.ArcGIS.Geometry.Point
                    pLine.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pNode)
                Else
                    ET_RemoveRedundantNodes = True
                    Exit Function
                End If
                iCursor0 = 2
                ' The node's Z and M awareness is set to match the class so that it can carry the
                ' values assigned below.
                pZAware = pNode
                pMAware = pNode
                pZAware.ZAware = bZAware
                pMAware.MAware = bMAware
                iCursor0 = 21
                If bZAware Or bMAware Then
                    'the node gets the highest valid Z and M values
                    dZValue = dZMin
                    dMValue = dMMin
                    For Each lOID In pNodeDic.Keys
                        pFeature = pFeatureClass.GetFeature(lOID)
                        pPolyline = pFeature.Shape
                        sEndType = pNodeDic(lOID)
                        Select Case sEndType
                            Case "StartEnd"
                                pNodeVertex = pPolyline.FromPoint
                            Case "Start"
                                pNodeVertex = pPolyline.FromPoint
                            Case "End"
                                pNodeVertex = pPolyline.ToPoint
                            Case Else
                                pNodeVertex = New ESRI.ArcGIS.Geometry.Point
                        End Select
                        If bZAware AndAlso GeometryFunctions.ET_HasValidZM(pNodeVertex, True) AndAlso pNodeVertex.Z > dZValue Then
                            dZValue = pNodeVertex.Z
                        End If
                        If bMAware AndAlso GeometryFunctions.ET_HasValidZM(pNodeVertex, False) AndAlso pNodeVertex.M > dMValue Then
                            dMValue = pNodeVertex.M
                        End If
                    Next
                    If bZAware Then
                        pNode.Z = dZValue
                    End If
                    If bMAware Then
                        pNode.M = dMValue
                    End If
                End If
                'move the endpoints to the node
                iCursor0 = 3
                ' Each recorded line is reloaded, its recorded end or ends are set to the node,
                ' and it is stored. A StartEnd line gets both ends on the node.
                For Each lOID In pNodeDic.Keys
                    pFeature = pFeatureClass.GetFeature(lOID)
                    pPolyline = pFeature.Shape
                    sEndType = pNodeDic(lOID)
                    Select Case sEndType
                        Case "StartEnd"
                            pPolyline.FromPoint = pNode
                            pPolyline.ToPoint = pNode
                        Case "Start"
                            pPolyline.FromPoint = pNode
                        Case "End"
                            pPolyline.ToPoint = pNode
                    End Select
                    pFeature.Shape = pPolyline
                    pFeature.Store()
                Next
                iCursor0 = 4
                ET_RemoveRedundantNodes = True
            Catch ex As Exception
                Dim retVal As MsgBoxResult
                retVal = MsgBox(Err.Description & AccessValidator.etResources.GetString("ET_GC_failed_msg") & CStr(iCursor0) & "")
                ET_RemoveRedundantNodes = False
            End Try
        End Function

        ''' <summary>
        ''' Merges pairs of lines from the cursor that meet at a node inside pEnv where exactly two
        ''' line ends meet, when both lines carry the same value in the field at lDisIndex, or
        ''' whatever their values when lDisIndex is -1. Feature 1 takes the joined geometry and,
        ''' field by field, absorbs feature 2's attributes under the layer's attribute rules.
        ''' Feature 2 is then deleted. Deleted ids are tracked so that later nodes find the
        ''' surviving feature.
        ''' </summary>
        Public Function ET_RemovePseudo(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, _
                                        ByVal lDisIndex As Integer, ByVal fCount As Integer, _
                                        ByVal pRefresh As IInvalidArea, ByVal pEnv As IEnvelope, ByVal pApp As IApplication) As Boolean
            'Purpose:   merges the two lines that meet at a pseudo node inside the envelope
            '           when they have the same value in the dissolve field.
            '           the attributes are combined according to the attribute rules
            Dim iState As Integer
            Try
                Dim pToPoint, pFromPoint As IPoint
                Dim pFeature1, pFeature2 As IFeature
                Dim pPolyline1, pPolyline2, pPolyline As IPolyline
                Dim bOrient, bMAware, bZAware As Boolean
                Dim sToPoint, sFromPoint As String
                Dim sKeyParts() As String
                Dim iFieldIndex As Integer
                Dim pMergedIds As Dictionary(Of Integer, Integer)
                Dim sCategory As String
                Dim sParts1(), sParts2() As String
                Dim sEntry1, sEntry2, sCategory1, sCategory2 As String
                Dim dXt, dValue1, dValue2 As Double
                Dim iNodeCount, iOID1, iOID2 As Integer
                Dim sEntries() As String
                Dim sEntryList As String
                Dim lincr, iPrec As Integer
                Dim sOldValue As String
                Dim lCount As Integer
                Dim sNodeKey, sFieldName As String
                Dim iFCount As Integer
                Dim pRingPolyline As IPolyline
                Dim iUBound As Integer
                Dim pFeature As IFeature
                Dim pFeatureClass As IFeatureClass = pFLayer.FeatureClass
                iFCount = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, classes of 100 or more features are refused before
                ' any merge.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso iFCount >= 100 Then
                    Dim retVal As MsgBoxResult
                    retVal = MsgBox(AccessValidator.etResources.GetString("cannot_read_registry_try_< 100_msg"))
                    ET_RemovePseudo = False
                    Exit Function
                End If

                Dim iPairIndex As Integer
                Dim sPairField As String
                Dim iOID As Integer
                Dim pSplitPoint As IPoint
                Dim pNewPolyline As IPolyline
                Dim pStepProgressor As IStepProgressor
                Dim pRelOp As IRelationalOperator
                Dim pStatusBar As IStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr
                iState = 101
                Dim sUnion As String
                Dim dPairValue1, dPairValue2 As Double
                ' pNodeDic maps each formatted end inside pEnv to entries of OID and category
                ' joined by one separator, with the entries joined by another.
                Dim pNodeDic As Dictionary(Of String, String)
                Dim attDic As Dictionary(Of String, AppState.attRulesX) = AttributeCopier.ET_GetAttDic(pFLayer.Name)
                bZAware = LayerTools.ET_HasZ(pFeatureClass)
                bMAware = LayerTools.ET_HasM(pFeatureClass)
                dXt = ComHelper.ET_GetResolution(pFeatureClass)
                iPrec = ComHelper.ET_GetPrecision(dXt)
                pNodeDic = New Dictionary(Of String, String)
                ' pMergedIds maps each deleted OID to the OID that absorbed it.
                pMergedIds = New Dictionary(Of Integer, Integer)
                pFeature = pFeatureCursor.NextFeature
                pRelOp = pEnv
                lCount = 0
                iState = 1
                'register the features and their dissolve category at each endpoint inside the envelope
                While Not pFeature Is Nothing
                    iState = 2
                    If pFeature.Shape Is Nothing Then
                        GoTo NextFeature
                    End If
                    pPolyline = pFeature.ShapeCopy
                    If pPolyline.IsEmpty Then
                        GoTo NextFeature
                    End If
                    pRefresh.Add(pPolyline)
                    iOID = pFeature.OID
                    iState = 41
                    ' With no dissolve field every line gets the same category, so any two lines
                    ' at a pseudo node merge.
                    If lDisIndex = -1 Then
                        sCategory = ""
                    Else
                        iState = 43
                        ' Null values in the dissolve field are treated as one shared category.
                        If IsDBNull(pFeature.Value(lDisIndex)) Then
                            sCategory = ""
                        Else
                            sCategory = pFeature.Value(lDisIndex).ToString
                        End If
                    End If
                    iState = 5
                    pToPoint = pPolyline.ToPoint
                    pFromPoint = pPolyline.FromPoint
                    sToPoint = FormatNumber(pToPoint.X, iPrec) & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & FormatNumber(pToPoint.Y, iPrec)
                    sFromPoint = FormatNumber(pFromPoint.X, iPrec) & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & FormatNumber(pFromPoint.Y, iPrec)
                    iState = 6
                    ' A closed line has both ends under one key and is not registered, so it
                    ' cannot form a pseudo node with itself.
                    If sToPoint <> sFromPoint Then
                        If pRelOp.Contains(pToPoint) Then
                            If Not pNodeDic.ContainsKey(sToPoint) Then
                                pNodeDic.Add(sToPoint, CStr(iOID) & AccessValidator.etResources.GetString("dupe_feature_separator") & sCategory)
                            Else
                                sOldValue = pNodeDic(sToPoint)
                                pNodeDic(sToPoint) = sOldValue & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & CStr(iOID) & AccessValidator.etResources.GetString("dupe_feature_separator") & sCategory
                            End If
                        End If
                        If pRelOp.Contains(pFromPoint) Then
                            If Not pNodeDic.ContainsKey(sFromPoint) Then
                                pNodeDic.Add(sFromPoint, CStr(iOID) & AccessValidator.etResources.GetString("dupe_feature_separator") & sCategory)
                            Else
                                sOldValue = pNodeDic(sFromPoint)
                                pNodeDic(sFromPoint) = sOldValue & AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator") & CStr(iOID) & AccessValidator.etResources.GetString("dupe_feature_separator") & sCategory
                            End If
                        End If
                    End If
                    iState = 5
NextFeature:
                    If fCount > lCount Then
                        pStepProgressor.Position = lCount
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(lCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    pFeature = pFeatureCursor.NextFeature
                    lCount = lCount + 1
                End While
                pStepProgressor.Hide()
                iNodeCount = pNodeDic.Count
                ' The progress bar is reset for the second stage, which runs over the collected
                ' nodes.
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = iNodeCount + 1
                pStepProgressor.StepValue = lincr
                lCount = 0
                For Each sNodeKey In pNodeDic.Keys
                    iState = 81
                    sKeyParts = Split(sNodeKey, AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator"), 2)
                    sEntryList = pNodeDic(sNodeKey)
                    sEntries = Split(sEntryList, AccessValidator.etResources.GetString("ET_GeC_map_interface_list_separator"))
                    iUBound = UBound(sEntries)
                    iState = 82
                    ' Exactly two entries at a node make a pseudo node. Three or more ends form a
                    ' junction and a single end a dangle; both are left alone.
                    If iUBound = 1 Then
                        'a pseudo node: exactly two lines end here
                        sEntry1 = sEntries(0)
                        sEntry2 = sEntries(1)
                        sParts1 = Split(sEntry1, AccessValidator.etResources.GetString("dupe_feature_separator"))
                        sParts2 = Split(sEntry2, AccessValidator.etResources.GetString("dupe_feature_separator"))
                        iState = 83
                        iOID1 = CInt(sParts1(0))
                        sCategory1 = sParts1(1)
                        iOID2 = CInt(sParts2(0))
                        sCategory2 = sParts2(1)
                        If iOID1 <> iOID2 AndAlso sCategory1 = sCategory2 Then
                            'follow the features that were already merged into other ones
                            Do While pMergedIds.ContainsKey(iOID1)
                                iOID1 = pMergedIds(iOID1)
                            Loop
                            pFeature1 = pFeatureClass.GetFeature(iOID1)
                            If Not pFeature1 Is Nothing Then
                                Do While pMergedIds.ContainsKey(iOID2)
                                    iOID2 = pMergedIds(iOID2)
                                Loop
                                ' When both ids resolve to the same feature, the two ends already
                                ' belong to one line and nothing is merged.
                                If iOID1 <> iOID2 Then
                                    iState = 84
                                    pFeature2 = pFeatureClass.GetFeature(iOID2)
                                    If Not pFeature2 Is Nothing Then
                                        pPolyline2 = pFeature2.Shape
                                        pPolyline1 = pFeature1.Shape
                                        bOrient = GeometryFunctions.ET_OrientPolylines(pPolyline1, pPolyline2)
                                        ' ET_OrientPolylines runs before ET_MergePolylines, which
                                        ' returns the joined line that feature 1 keeps.
                                        pPolyline1 = GeometryFunctions.ET_MergePolylines(pPolyline1, pPolyline2)
                                        iState = 85
                                        'combine the attributes
                                        For Each sFieldName In attDic.Keys
                                            sUnion = attDic(sFieldName).union
                                            sPairField = attDic(sFieldName).pair
                                            ' FindField returns -1 for a name that is not in the
                                            ' class; reading or writing that index throws, and the
                                            ' run stops in Catch.
                                            iFieldIndex = pFeatureClass.FindField(sFieldName)
                                            iPairIndex = pFeatureClass.FindField(sPairField)
                                            iState = 851
                                            Select Case sUnion
                                                Case ""
                                                    'keep the value
                                                Case ""
                                                    pFeature1.Value(iFieldIndex) = pFeature2.Value(iFieldIndex)
                                                Case ""
                                                    If CDbl(pFeature1.Value(iFieldIndex)) < CDbl(pFeature2.Value(iFieldIndex)) Then
                                                        pFeature1.Value(iFieldIndex) = pFeature2.Value(iFieldIndex)
                                                    End If
                                                Case ""
                                                    If CDbl(pFeature1.Value(iFieldIndex)) > CDbl(pFeature2.Value(iFieldIndex)) Then
                                                        pFeature1.Value(iFieldIndex) = pFeature2.Value(iFieldIndex)
                                                    End If
                                                Case ""
                                                    pFeature1.Value(iFieldIndex) = CDbl(pFeature2.Value(iFieldIndex)) + CDbl(pFeature1.Value(iFieldIndex))
                                                Case Else
                                                    iState = 86
                                                    If Len(attDic(sFieldName)) > 0 Then
                                                        If IsNumeric(pFeature1.Value(iFieldIndex)) And IsNumeric(pFeature1.Value(iPairIndex)) And IsNumeric(pFeature2.Value(iFieldIndex)) And IsNumeric(pFeature2.Value(iPairIndex)) Then
                                                            'a range pair: combine the from and to values of both features
                                                            dValue1 = CDbl(pFeature1.Value(iFieldIndex))
                                                            dPairValue1 = CDbl(pFeature1.Value(iPairIndex))
                                                            dValue2 = CDbl(pFeature2.Value(iFieldIndex))
                                                            dPairValue2 = CDbl(pFeature2.Value(iPairIndex))
                                                            If dValue1 <= dPairValue1 Then
                                                                If dValue1 <= dValue2 Then
                                                                    If sUnion = "" Then
                                                                        If dValue1 > 0 Then
                                                                            pFeature1.Value(iFieldIndex) = dValue1
                                                                            pFeature1.Value(iPairIndex) = dPairValue2
                                                                        Else
                                                                            pFeature1.Value(iFieldIndex) = dValue2
                                                                            pFeature1.Value(iPairIndex) = dPairValue2
                                                                        End If
                                                                    Else
                                                                        pFeature1.Value(iFieldIndex) = dValue1
                                                                        pFeature1.Value(iPairIndex) = dPairValue2
                                                                    End If
                                                                Else
                                                                    If sUnion = "" Then
                                                                        If dValue2 > 0 Then
                                                                            pFeature1.Value(iFieldIndex) = dValue2
                                                                            pFeature1.Value(iPairIndex) = dPairValue1
                                                                        Else
                                                                            pFeature1.Value(iFieldIndex) = dValue1
                                                                            pFeature1.Value(iPairIndex) = dPairValue1
                                                                        End If
                                                                    Else
                                                                        pFeature1.Value(iFieldIndex) = dValue2
                                                                        pFeature1.Value(iPairIndex) = dPairValue1
                                                                    End If
                                                                End If
                                                            Else
                                                                ' Example: feature 1 from 20 to 10 and feature 2
                                                                ' from 30 to 20 reach this branch with dValue1 <=
                                                                ' dValue2. Both inner outcomes store 30 and 10, a
                                                                ' descending range covering both lines.
                                                                If dValue1 <= dValue2 Then
                                                                    If sUnion = "" Then
                                                                        If dValue1 > 0 Then
                                                                            pFeature1.Value(iFieldIndex) = dValue2
                                                                            pFeature1.Value(iPairIndex) = dPairValue1
                                                                        Else
                                                                            pFeature1.Value(iFieldIndex) = dValue2
                                                                            pFeature1.Value(iPairIndex) = dPairValue2
                                                                        End If
                                                                    Else
                                                                        pFeature1.Value(iFieldIndex) = dValue2
                                                                        pFeature1.Value(iPairIndex) = dPairValue1
                                                                    End If
                                                                Else
                                                                    If sUnion = "" Then
                                                                        If dValue2 > 0 Then
                                                                            pFeature1.Value(iFieldIndex) = dValue1
                                                                            pFeature1.Value(iPairIndex) = dPairValue2
                                                                        Else
                                                                            pFeature1.Value(iFieldIndex) = dValue1
                                                                            pFeature1.Value(iPairIndex) = dPairValue1
                                                                        End If
                                                                    Else
                                                                        pFeature1.Value(iFieldIndex) = dValue1
                                                                        pFeature1.Value(iPairIndex) = dPairValue2
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            'keep the numeric values, else take the values of the other feature
                                                            If IsNumeric(pFeature1.Value(iFieldIndex)) Then
                                                                pFeature1.Value(iFieldIndex) = pFeature1.Value(iFieldIndex)
                                                            Else
                                                                pFeature1.Value(iFieldIndex) = pFeature2.Value(iFieldIndex)
                                                            End If
                                                            If IsNumeric(pFeature1.Value(iPairIndex)) Then
                                                                pFeature1.Value(iPairIndex) = pFeature1.Value(iPairIndex)
                                                            Else
                                                                pFeature1.Value(iPairIndex) = pFeature2.Value(iPairIndex)
                                                            End If
                                                        End If
                                                    Else
                                                        pFeature1.Value(iFieldIndex) = pFeature2.Value(iFieldIndex)
                                                    End If
                                            End Select
                                        Next
                                        iState = 9
                                        ' Mapping iOID2 to iOID1 lets later nodes that still list
                                        ' iOID2 find the surviving feature.
                                        If pMergedIds.ContainsKey(iOID2) Then
                                            pMergedIds(iOID2) = iOID1
                                        Else
                                            pMergedIds.Add(iOID2, iOID1)
                                        End If
                                        ' Feature 2 is deleted before feature 1 is stored.
                                        pFeature2.Delete()
                                        pRingPolyline = pPolyline1
                                        ' Two lines that meet at both ends merge into a closed
                                        ' line. ET_FindRingSplitPoint looks for a point to restart
                                        ' it at, and ET_ReorderRing rebuilds the ring from there.
                                        If pRingPolyline.IsClosed Then
                                            'a closed line starts at the node where it meets other lines if there is one
                                            pSplitPoint = GeometryFunctions.ET_FindRingSplitPoint(pRingPolyline, pFeatureClass, pFeature1.OID)
                                            If pSplitPoint Is Nothing Then
                                                iState = 91
                                                pRingPolyline.SnapToSpatialReference()
                                                pFeature1.Shape = pRingPolyline
                                                pFeature1.Store()
                                                iState = 92
                                            Else
                                                iState = 93
                                                pNewPolyline = GeometryFunctions.ET_ReorderRing(pRingPolyline, pSplitPoint)
                                                If Not pNewPolyline Is Nothing Then
                                                    pNewPolyline.SnapToSpatialReference()
                                                    pFeature1.Shape = pNewPolyline
                                                End If
                                                iState = 94
                                                pFeature1.Store()
                                                iState = 95
                                            End If
                                        Else
                                            pPolyline1.SnapToSpatialReference()
                                            pFeature1.Shape = pPolyline1
                                            pFeature1.Store()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If iNodeCount > lCount Then
                        pStepProgressor.Position = lCount
                        pStepProgressor.Message = "" & Str(lCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    lCount = lCount + 1
                Next
                pStepProgressor.Hide()
                ET_RemovePseudo = True
            Catch ex As Exception
                ' iState names the stage that was reached when the error occurred.
                MsgBox(Err.Description & "" & CStr(iState) & "")
                ET_RemovePseudo = False
            End Try
        End Function

        ''' <summary>
        ''' Builds one line parallel to the first feature of the cursor, dOffDist away on the side
        ''' where pEndPoint lies, and inserts it as a new feature with the original's attributes
        ''' through ET_InsertFeature with no rule dictionary. Unless bCopy is True, the original is
        ''' then deleted. The offset is constructed in pMapSRef, so the distance is in the map's
        ''' units.
        ''' </summary>
        Public Function ET_OffsetPolyline(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, _
        ByVal pEndPoint As IPoint, ByVal vMethod As Integer, ByVal dOffDist As Double, ByVal bCopy As Boolean,
        ByVal pRefresh As IInvalidArea, ByVal pInSref As ISpatialReference, _
        ByVal pMapSRef As ISpatialReference) As Boolean
            'purpose:       Offset a polyline parallel to the original by a constant distance
            'the side is defined by the end point
            Dim bSide As Boolean
            Dim dDist, dDist0 As Double
            ' Stage marker appended to the error message.
            Dim lCount As Long
            Dim bRetVal As Boolean
            Dim pFeatureBuffer As IFeatureBuffer = Nothing
            Dim pFeatureBufferCursor As IFeatureCursor = Nothing
            Dim pStartPoint As IPoint = New Point
            Dim pConstructCurve As IConstructCurve
            Try
                Dim pFeature As IFeature = pFeatureCursor.NextFeature
                Dim pPolyline As IPolyline = pFeature.ShapeCopy
                pRefresh.Add(pPolyline)
                ' QueryPointAndDistance with extended tangents finds where pEndPoint falls
                ' relative to the line, and sets bSide True when the point is on the right. Only
                ' bSide is used from its outputs.
                pPolyline.QueryPointAndDistance(esriSegmentExtension.esriExtendTangents, pEndPoint, True, pStartPoint, dDist, dDist0, bSide)
                If bSide = False Then
                    ' A point on the left flips the sign, so 5 becomes -5 and the sign of the
                    ' distance follows the chosen side.
                    dOffDist = dOffDist * -1
                End If
                lCount = 3
                ' The copy is stamped as pInSref so that Project converts it into the map
                ' reference before offsetting.
                pPolyline.SpatialReference = pInSref
                pPolyline.Project(pMapSRef)
                pConstructCurve = New Polyline
                lCount = 4
                ' vMethod is shifted up by one to form the construction option passed to
                ' ConstructOffset.
                pConstructCurve.ConstructOffset(pPolyline, dOffDist, vMethod + 1)
                lCount = 5
                Dim pTempPolyline As IPolyline = pConstructCurve
                ' When the offset comes out empty, no feature is inserted and the original is
                ' kept, yet True is returned.
                If Not pTempPolyline Is Nothing Then
                    If pTempPolyline.IsEmpty = False Then
                        pTempPolyline.SpatialReference = pMapSRef
                        ' The offset is projected back so that it is inserted in the same
                        ' reference as the source feature.
                        pTempPolyline.Project(pInSref)
                        pFeatureBufferCursor = pFeatureClass.Insert(True)
                        pFeatureBuffer = pFeatureClass.CreateFeatureBuffer
                        lCount = 98
                        bRetVal = GeometryEditTools.ET_InsertFeature(pFeatureBufferCursor, pFeatureBuffer, pFeature, pTempPolyline, Nothing)
                        lCount = 99
                        pRefresh.Add(pTempPolyline)
                        If bCopy = False Then
                            ' The original is deleted only after the offset has been inserted.
                            pFeature.Delete()
                        End If
                    End If
                End If
                ET_OffsetPolyline = True
            Catch ex As Exception
                MsgBox(Err.Description & AccessValidator.etResources.GetString("ET_GC_failed_msg") & CStr(lCount) & AccessValidator.etResources.GetString("ET_GP_failed"))
                ET_OffsetPolyline = False
            Finally
                ComHelper.ET_ReleaseObject(pFeatureBufferCursor)
                ComHelper.ET_ReleaseObject(pFeatureBuffer)
            End Try

        End Function

        ''' <summary>
        ''' Creates two parallel copies of each line from the cursor, one at +dOffDist and one at
        ''' -dOffDist, so the original lies midway between them, and inserts both with the
        ''' original's attributes. Offsets are built in pMapSRef and projected back to pInSref. When
        ''' a pair cannot be built the original is kept and one warning is shown after the loop.
        ''' Without bCopy, each original with two offsets is deleted.
        ''' </summary>
        Public Function ET_OffsetDouble(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, _
                                        ByVal fCount As Integer, _
                                        ByVal vMethod As Integer, ByVal dOffDist As Double, ByVal bCopy As Boolean, _
                                        ByVal pRefresh As IInvalidArea, ByVal pInSref As ISpatialReference, _
                                        ByVal pMapSRef As ISpatialReference, ByVal pApp As IApplication) As Boolean
            'purpose:       Offset two polylines symmetrically about a master trend polyline
            Dim lCount As Long
            Dim pConstructCurve As IConstructCurve
            Dim pFeatureBuffer As IFeatureBuffer = Nothing
            Dim pFeatureBufferCursor As IFeatureCursor = Nothing
            Dim pTempPolyline, pTempPolyline1, pPolyline As IPolyline
            Dim bRetVal As Boolean
            Dim lincr, i, iCount As Integer
            Dim pFeature As IFeature
            Dim pStepProgressor As IStepProgressor
            Dim pStatusBar As IStatusBar
            Dim retval As MsgBoxResult
            Try
                iCount = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, classes of 100 or more features are refused before
                ' any insert.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso iCount >= 100 Then
                    retval = MsgBox(AccessValidator.etResources.GetString("cannot_read_registry_try_< 100_msg"))
                    ET_OffsetDouble = False
                    Exit Function
                End If
                pStatusBar = pApp.StatusBar
                pStepProgressor = pStatusBar.ProgressBar
                lincr = fCount / 100
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = lincr

                pFeature = pFeatureCursor.NextFeature
                i = 0
                bRetVal = True
                ' One buffered insert cursor and one feature buffer serve all inserts of the run
                ' and are released in Finally.
                pFeatureBufferCursor = pFeatureClass.Insert(True)
                pFeatureBuffer = pFeatureClass.CreateFeatureBuffer
                Do While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        'define the line geometry from the feature
                        pPolyline = pFeature.ShapeCopy
                        If pPolyline.IsEmpty Then
                            GoTo GetNextFeature
                        End If
                        pRefresh.Add(pPolyline)
                        pPolyline.SpatialReference = pInSref
                        pPolyline.Project(pMapSRef)
                        pConstructCurve = New Polyline
                        ' The first offset uses dOffDist as given, the second its negative. A new
                        ' construct object is made for each, so the first result is not
                        ' overwritten by the second.
                        pConstructCurve.ConstructOffset(pPolyline, dOffDist, vMethod + 1)
                        pTempPolyline = pConstructCurve
                        pConstructCurve = New Polyline
                        pConstructCurve.ConstructOffset(pPolyline, dOffDist * -1, vMethod + 1)
                        pTempPolyline1 = pConstructCurve
                        If Not pTempPolyline Is Nothing Then
                            ' Both offsets must be non-empty. Otherwise neither is inserted, the
                            ' original is kept, and the warning after the loop is shown.
                            If Not pTempPolyline.IsEmpty And Not pTempPolyline1.IsEmpty Then
                                pTempPolyline.SpatialReference = pMapSRef
                                pTempPolyline.Project(pInSref)
                                pTempPolyline1.SpatialReference = pMapSRef
                                pTempPolyline1.Project(pInSref)
                                lCount = 98
                                ' Both inserts use the original feature as attribute source and
                                ' pass no rule dictionary.
                                bRetVal = GeometryEditTools.ET_InsertFeature(pFeatureBufferCursor, pFeatureBuffer, pFeature, pTempPolyline, Nothing)
                                bRetVal = GeometryEditTools.ET_InsertFeature(pFeatureBufferCursor, pFeatureBuffer, pFeature, pTempPolyline1, Nothing)
                                lCount = 99
                                pRefresh.Add(pTempPolyline)
                                pRefresh.Add(pTempPolyline1)
                                lCount = 100
                                ' Without bCopy the original is deleted, once both offsets replace it.
                                If bCopy = False Then
                                    pFeature.Delete()
                                End If
                            Else
                                bRetVal = False
                            End If
                        End If
                    End If
GetNextFeature:
                    If fCount > i Then
                        pStepProgressor.Position = i
                        pStepProgressor.Message = AccessValidator.etResources.GetString("Agt_update_msg") & Str(i)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    lCount = 101
                    pFeature = pFeatureCursor.NextFeature
                    i = i + 1
                Loop
                pStepProgressor.Hide()
                If bRetVal = False Then
                    retval = MsgBox(AccessValidator.etResources.GetString("Gnr_create_multiple_ring_buffers_failed_msg"))
                End If
                ET_OffsetDouble = True
            Catch ex As Exception
                retval = MsgBox(Err.Description & AccessValidator.etResources.GetString("ET_GC_failed_msg") & CStr(lCount) & AccessValidator.etResources.GetString("ET_GDPL_failed"))
                ET_OffsetDouble = False
            Finally
                ComHelper.ET_ReleaseObject(pFeatureBufferCursor)
                ComHelper.ET_ReleaseObject(pFeatureBuffer)
            End Try
        End Function

        ''' <summary>
        ''' Adds lNumber parallel copies of the first line in the cursor, the k-th at k times
        ''' dOffDist on the side of pEndPoint, each inserted as a new feature with the original's
        ''' attributes; the original stays. Example: dOffDist 5 and lNumber 3, with pEndPoint on the
        ''' right, give copies at 5, 10 and 15.
        ''' </summary>
        Public Function ET_OffsetPolylineMulti(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, _
                                               ByVal pEndPoint As IPoint, ByVal vMethod As Integer, ByVal dOffDist As Double, _
                                               ByVal lNumber As Long, _
                                               ByVal pRefresh As IInvalidArea, ByVal pInSref As ISpatialReference, _
                                               ByVal pMapSRef As ISpatialReference, ByVal pApp As IApplication) As Boolean
            'purpose:       offsets a polyline parallel to the original several times,
            '               each copy one more offset distance away from the original
            '               the side is defined by the end point
            Dim bSide As Boolean
            Dim dDist, dDist0 As Double
            Dim lCount As Long
            Dim bRetVal As Boolean
            Dim dOffset As Double
            Dim lIndex As Long
            Dim pFeatureBuffer As IFeatureBuffer = Nothing
            Dim pFeatureBufferCursor As IFeatureCursor = Nothing
            Dim pStartPoint As IPoint = New Point
            Dim pTempPolyline As IPolyline
            Dim iCount As Integer
            Dim pConstructCurve As IConstructCurve
            Dim pFeature As IFeature
            Dim pPolyline As IPolyline
            Try
                iCount = pFeatureClass.FeatureCount(Nothing)
                ' Without a valid registration, classes of 100 or more features are refused before
                ' any copy is made.
                If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False AndAlso iCount >= 100 Then
                    Dim retval As MsgBoxResult
                    retval = MsgBox(AccessValidator.etResources.GetString("cannot_read_registry_try_< 100_msg"))
                    ET_OffsetPolylineMulti = False
                    Exit Function
                End If
                pFeature = pFeatureCursor.NextFeature
                pPolyline = pFeature.ShapeCopy
                pRefresh.Add(pPolyline)
                lCount = 2
                ' bSide comes back True when pEndPoint lies to the right of the line, and False
                ' flips the sign of every offset.
                pPolyline.QueryPointAndDistance(esriSegmentExtension.esriExtendTangents, pEndPoint, True, pStartPoint, dDist, dDist0, bSide)
                If bSide = False Then
                    dOffDist = dOffDist * -1
                End If
                lCount = 3
                pPolyline.SpatialReference = pInSref
                ' The original is projected once into the map reference, and every offset below is
                ' measured from it.
                pPolyline.Project(pMapSRef)
                pConstructCurve = New Polyline
                lCount = 4
                ' An lNumber of 0 or less skips the loop, so nothing is inserted, but True is
                ' still returned.
                For lIndex = 1 To lNumber
                    dOffset = dOffDist * lIndex
                    ' The same construct object is rebuilt from the projected original on each
                    ' pass, so each offset is measured from the original line, not from the
                    ' previous copy.
                    pConstructCurve.ConstructOffset(pPolyline, dOffset, vMethod + 1)
                    lCount = 5
                    pTempPolyline = pConstructCurve
                    If Not pTempPolyline Is Nothing Then
                        If pTempPolyline.IsEmpty = False Then
                            pTempPolyline.SpatialReference = pMapSRef
                            pTempPolyline.Project(pInSref)
                            ' The insert cursor is opened on the first non-empty offset and
                            ' reused; a new feature buffer is created on each pass.
                            If pFeatureBufferCursor Is Nothing Then pFeatureBufferCursor = pFeatureClass.Insert(True)
                            pFeatureBuffer = pFeatureClass.CreateFeatureBuffer
                            lCount = 98
                            bRetVal = GeometryEditTools.ET_InsertFeature(pFeatureBufferCursor, pFeatureBuffer, pFeature, pTempPolyline, Nothing)
                            lCount = 99
                            pRefresh.Add(pTempPolyline)
                        End If
                    End If
                Next
                ET_OffsetPolylineMulti = True
            Catch ex As Exception
                MsgBox(Err.Description & AccessValidator.etResources.GetString("ET_GC_failed_msg") & CStr(lCount) & "")
                ET_OffsetPolylineMulti = False
            Finally
                ComHelper.ET_ReleaseObject(pFeatureBufferCursor)
                ComHelper.ET_ReleaseObject(pFeatureBuffer)
            End Try
        End Function

    End Module

End Namespace
