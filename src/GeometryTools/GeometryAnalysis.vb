' Provides ArcMap analysis routines over a feature class or layer: drawing direction markers near
' line ends, collecting vertices, finding coincident points or lines, and classifying line end
' nodes by how many ends share a position. The routines share one pattern. An intersects spatial
' filter is built on the shape field. When the mode string is "window", the current view extent is
' projected into the caller's spatial reference and used as the query geometry. Otherwise the
' whole class is read. A window query that matches more features than the caller's limit sets
' bChecked to False and returns early, and every cursor is released in a Finally block.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Namespace GeometryTools
Module GeometryAnalysis

    ''' <summary>
    ''' Draws one marker per part of each feature, placed on the last segment of the part and
    ''' rotated to that segment's direction. Returns True once the cursor is exhausted, and False
    ''' when the window count exceeds lMax or an error occurs. bChecked is only ever set to False,
    ''' and only on the count cap.
    ''' </summary>
    Public Function ET_ArrowPoints(ByVal pActiveView As IActiveView, ByVal pFeatureClass As IFeatureClass, ByVal inSref As ISpatialReference, ByVal sWhat As String, _
                        ByRef bChecked As Boolean, _
                        ByVal Display As IDisplay, ByVal pAMSymbol As IArrowMarkerSymbol, ByVal pSymbol As IMarkerSymbol, ByVal lMax As Long, ByVal dAlong As Double) As Boolean
        Dim pFCursor As IFeatureCursor = Nothing
        Dim lFc As Long
        Dim pFeature As IFeature
        Dim pF As Long
        Dim dOffset1 As Double
        Dim lC As Long
        Dim dAngle As Double
        Dim pSegmCol As ISegmentCollection
        Dim pSeg As ISegment
        Dim pLine As ILine
        Dim pPoint As IPoint
        Dim pMap As IMap
        Try

L_Start:
            ' ie press toolbar button to draw arrow points every dAlong ft (i.e. 4 ft ) from end of any line < dToClose
            ' NOTE set draw map at 1:1000 to use full length of arrow
            Dim pQueryFilter As ISpatialFilter
            ' The filter's geometry is set only in window mode; the whole-map branch searches with
            ' Nothing, so no filter applies there.
            pQueryFilter = New SpatialFilter
            With pQueryFilter
                .GeometryField = pFeatureClass.ShapeFieldName
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            End With


            pMap = pActiveView.FocusMap
            ' The comparison is exact and case-sensitive. Any other value, including an empty
            ' string, reads the whole class and skips the lMax cap.
            If sWhat = "window" Then
                ' 2009 geom does not match def

                Dim pEnv As IEnvelope
                pEnv = pActiveView.Extent
                Dim pG As IGeometry
                pG = pEnv
                ' The view extent is tagged with the map's reference before projecting, so Project
                ' knows the source system and the query geometry ends up in inSref.
                pG.SpatialReference = pMap.SpatialReference
                pG.Project(inSref)
                ' Returned shapes come back in inSref, which is why the points are tagged with
                ' inSref further down in this mode.
                pQueryFilter.OutputSpatialReference(pQueryFilter.GeometryField) = inSref
                pQueryFilter.Geometry = pG
                pFCursor = pFeatureClass.Search(pQueryFilter, False)

                ' The first feature is fetched before the count check; on the early return the
                ' cursor is still released by Finally.
                pFeature = pFCursor.NextFeature
                lFc = pFeatureClass.FeatureCount(pQueryFilter)
                ' Example: with lMax 500 and 620 features intersecting the view, nothing is drawn,
                ' bChecked becomes False and the function returns False.
                If (lFc > lMax) Then
                    bChecked = False
                    Return False
                End If
            Else
                ' map
                pFCursor = pFeatureClass.Search(Nothing, False)
                pFeature = pFCursor.NextFeature
                lFc = pFeatureClass.FeatureCount(Nothing)
            End If
L_Loop:
            pF = 0
            lC = 1
            While Not pFeature Is Nothing

                Dim pGeomColl As IGeometryCollection
                If Not pFeature.Shape Is Nothing Then

                    If Not pFeature.Shape.IsEmpty Then

                        ' Each part must be a segment collection. A shape whose parts are not,
                        ' such as a point, raises an error that the Catch turns into False.
                        pGeomColl = pFeature.Shape
                        For k As Integer = 0 To pGeomColl.GeometryCount - 1
                            pSegmCol = pGeomColl.Geometry(k)
                            ' Only the last segment is used, so the marker always relates to the
                            ' part's end point.
                            pSeg = pSegmCol.Segment(pSegmCol.SegmentCount - 1)
                            ' Example: a 20-unit segment with 5 pixels equal to 2.5 units gives
                            ' 17.5, a position 2.5 units short of the end. A 2-unit segment gives
                            ' -0.5 and is reset below to the full length 2.
                            dOffset1 = pSeg.Length - ConvertPixelsToRW(5)

                            'draw at end feature

                            If dOffset1 <= 0 Then dOffset1 = pSeg.Length

                            lC = 2
                            ' Only a zero-length segment fails this test, because the reset above
                            ' makes dOffset1 at least the segment length. Such a segment is
                            ' skipped with lC left at 2.
                            If dOffset1 > 0 Then

                                lC = 21
                                pLine = New Line

                                If TypeOf pSeg Is ICircularArc Then
                                    ' For an arc, a tangent line of length 1 starts at distance
                                    ' dOffset1 along the arc (not a ratio, since asRatio is
                                    ' False). Its direction therefore follows the curvature near
                                    ' the end rather than the chord.
                                    pSeg.QueryTangent(esriSegmentExtension.esriExtendTangentAtTo, dOffset1, False, 1, pLine)
                                Else

                                    ' For any segment other than a circular arc, the chord from
                                    ' start to end supplies the direction.
                                    pLine.PutCoords(pSeg.FromPoint, pSeg.ToPoint)
                                End If

                                dAngle = GeometryFunctions.ET_GetAngle2(pLine.FromPoint, pLine.ToPoint)
                                ' The rotation is set on pAMSymbol, but pSymbol is what goes to
                                ' the display. The drawn marker turns only if the caller passes
                                ' symbols that share this arrow marker.
                                pAMSymbol.Angle = dAngle
                                Display.SetSymbol(pSymbol)


                                If (TypeOf pSeg Is ICircularArc) Then
                                    ' For an arc, the marker sits where the tangent starts,
                                    ' dOffset1 along the arc.
                                    pPoint = pLine.FromPoint

                                Else
                                    ' consider looping or curvature or w/e
                                    Dim pPolyTemp As IPolyline
                                    pPolyTemp = New Polyline
                                    pPolyTemp.FromPoint = pLine.FromPoint
                                    pPolyTemp.ToPoint = pLine.ToPoint
                                    ' For straight segments, the point comes from
                                    ' ET_PointAtPosition at dAlong on a two-vertex polyline along
                                    ' the chord. Here dOffset1 only decides whether anything is
                                    ' drawn.
                                    pPoint = GeometryFunctions.ET_PointAtPosition(pPolyTemp, dAlong, True)

                                End If
                                ' In window mode the point is in inSref because of the output spatial
                                ' reference; in whole-map mode it is in the feature class reference.
                                ' It is tagged and projected to the map before DrawPoint.
                                If sWhat = "window" Then
                                    pPoint.SpatialReference = inSref
                                Else
                                    pPoint.SpatialReference = CType(pFeatureClass, IGeoDataset).SpatialReference
                                End If
                                ' Tagging first is needed so that Project converts from the right
                                ' system into the map's, where DrawPoint expects coordinates.
                                pPoint.Project(pMap.SpatialReference)
                                Display.DrawPoint(pPoint)
                            End If


                        Next k


                    End If
                End If

                ' The cursor advances for every feature, including those with null or empty
                ' shapes.
                pFeature = pFCursor.NextFeature
                pF = pF + 1
            End While
            Return True
        Catch
            ' lC tells which stage failed: 1 before the loop, 2 after the offset is computed, 21
            ' once a part is being drawn.
            MsgBox("error " & Err.Number & ": " & Err.Description & " " & Err.Source & " ET_ArrowPoints() " & lC)
            Return False
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function


    ''' <summary>
    ''' Returns the map-unit length of pixelUnits pixels for the host document's focus map, not for
    ''' a view passed to the callers. Example: a 1000-pixel-wide device frame showing 500 map units
    ''' gives 0.5 per pixel, so 5 pixels are 2.5 units. On error it shows a message and returns 0.
    ''' </summary>
    Public Function ConvertPixelsToRW(ByVal pixelUnits As Double) As Double
        Dim pDoc As IMxDocument = Nothing
        Try
            pDoc = AppState.hostApplication.Document
            Dim pActiveView As IActiveView = pDoc.FocusMap
            Dim pDispTrans As IDisplayTransformation = pActiveView.ScreenDisplay.DisplayTransformation
            Dim pDevFrame As tagRECT = pDispTrans.DeviceFrame
            ' The scale is derived from widths alone; the height of the frame and bounds is not
            ' consulted.
            Dim pixelExtent As Long = pDevFrame.right - pDevFrame.left
            Dim pVisBounds As IEnvelope = pDispTrans.VisibleBounds
            Dim mapWidth As Double = pVisBounds.Width
            ' "/" is floating division, so a zero-width frame yields infinity or NaN rather than
            ' an exception.
            Dim pixelScale As Double = mapWidth / pixelExtent
            Return pixelUnits * pixelScale
        Catch
            MsgBox("error " & Err.Number & ": " & Err.Description & " " & Err.Source & " ConvertPixelsToRW()")
            Return 0
        Finally
            ComHelper.ET_ReleaseObject(pDoc)
        End Try

    End Function



    ''' <summary>
    ''' Always limited to the current view. It gathers the vertices of every intersecting feature,
    ''' in sRef, into one multipoint. It returns Nothing when the count exceeds lMaxFeatures
    ''' (bChecked False) or on error.
    ''' </summary>
    Public Function ET_GetVertices(ByVal pActiveView As IActiveView, ByVal pFLayer As IFeatureLayer, _
                                   ByVal sRef As ISpatialReference, _
                                   ByRef bChecked As Boolean, _
                                   ByVal lMaxFeatures As Long) As IPointCollection
        Dim pFCursor As IFeatureCursor = Nothing
        Try

            Dim pQueryFilter As ISpatialFilter
            pQueryFilter = New SpatialFilter
            With pQueryFilter
                .GeometryField = pFLayer.FeatureClass.ShapeFieldName
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            End With

            Dim pMap As IMap
            pMap = pActiveView.FocusMap

            Dim pEnv As IEnvelope
            pEnv = pActiveView.Extent
            Dim pG As IGeometry
            pG = pEnv

            ' prj window
            pG.SpatialReference = pMap.SpatialReference
            ' The extent is tagged with the map reference so it can be projected into sRef,
            ' matching the output reference set next.
            pG.Project(sRef)
            pQueryFilter.OutputSpatialReference(pQueryFilter.GeometryField) = sRef
            pQueryFilter.Geometry = pG

            Dim lFc As Integer
            ' The count is checked before any cursor is opened, so the over-limit path has nothing
            ' to release.
            lFc = pFLayer.FeatureClass.FeatureCount(pQueryFilter)
            If (lFc > lMaxFeatures) Then
                ET_GetVertices = Nothing
                bChecked = False
                Exit Function
            End If
            Dim pFeature As IFeature
            Dim pGeom As IGeometry
            Dim pGeomColl As IPointCollection
            Dim pMltP As IPointCollection
            pMltP = New Multipoint()
            Dim pF As Integer
            pF = 0

            ' Features come from the layer's Search while the count above came from the feature
            ' class.
            pFCursor = pFLayer.Search(pQueryFilter, False)
            pFeature = pFCursor.NextFeature
L_Loop:

            While Not pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    If Not pFeature.Shape.IsEmpty Then
                        ' ShapeCopy gives a copy, so adding its vertices leaves the feature's own
                        ' shape untouched.
                        pGeom = pFeature.ShapeCopy
                        ' The shape must implement IPointCollection; a point shape fails the cast
                        ' and ends in the Catch. Vertices shared by several features are added
                        ' once per feature.
                        pGeomColl = pGeom
                        ' EMT multipoint error shows group of extra poinst at 0,0
                        pMltP.AddPointCollection(pGeomColl)
                    End If
                End If
                pFeature = pFCursor.NextFeature
                pF = pF + 1
            End While
            ET_GetVertices = pMltP
            Exit Function
        Catch
            ' The Catch leaves bChecked unchanged and returns Nothing.
            MsgBox(Err.Description & " point feature & vertex tools command ")
            ET_GetVertices = Nothing
            Exit Function
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try

    End Function


    ''' <summary>
    ''' Returns a geometry bag of every line whose rounded near-end positions match an earlier line,
    ''' in either direction. The first line with a given key is never included.
    ''' </summary>
    Public Function ET_FindDupPolylines(ByVal pActiveView As IActiveView, ByVal pFeatureClass As IFeatureClass, _
                                     ByVal inSref As ISpatialReference, ByVal sWhat As String, _
                                     ByVal dFuzzy As Double, ByVal lMax As Long, ByRef bChecked As Boolean) As IGeometryCollection
        Dim pFCursor As IFeatureCursor = Nothing
        Dim lNumFC As Integer
        Dim lFC As Long
        Try


            lNumFC = pFeatureClass.FeatureCount(Nothing)
            ' The gate counts the whole class, even in window mode: 99 features pass without a
            ' valid license, 100 stop here and the unassigned result returns Nothing.
            If AccessValidator.ET_fCheckLicense(AccessValidator.ET_GetLicenseInfo()) = False Then
                If lNumFC >= 100 Then
                    MsgBox("License Error ET_FindDupPoints")
                    bChecked = False
                    Exit Function
                End If
            End If

            Dim iDec As Integer

            ' iDec is the number of decimals that positions are rounded to, derived from dFuzzy.
            iDec = ComHelper.ConvertFuzzyToDec(dFuzzy)

            ' Maps a line key to the OID of the first line that produced it; only the keys are
            ' consulted.
            Dim DictPnts As New Dictionary(Of String, String)
            Dim pPoly As IPolyline
            Dim pQueryFilter As ISpatialFilter
            pQueryFilter = New SpatialFilter
            With pQueryFilter
                .GeometryField = pFeatureClass.ShapeFieldName
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            End With
            Dim pMap As IMap
            pMap = pActiveView.FocusMap

            Dim pFeature As IFeature
            If sWhat = "window" Then
                ' 2009 geom does not match def

                Dim pEnv As IEnvelope
                pEnv = pActiveView.Extent
                Dim pG As IGeometry
                pG = pEnv
                pG.SpatialReference = pMap.SpatialReference
                pG.Project(inSref)
                pQueryFilter.OutputSpatialReference(pQueryFilter.GeometryField) = inSref
                pQueryFilter.Geometry = pG
                pFCursor = pFeatureClass.Search(pQueryFilter, False)
                pFeature = pFCursor.NextFeature
                lFC = pFeatureClass.FeatureCount(pQueryFilter)
                If (lFC > lMax) Then
                    bChecked = False
                    Return Nothing
                End If

            Else
                ' map
                pFCursor = pFeatureClass.Search(Nothing, False)
                pFeature = pFCursor.NextFeature
                lFC = pFeatureClass.FeatureCount(Nothing)
            End If

            Dim pGeomBag As IGeometryCollection
            pGeomBag = New GeometryBag

            Dim lC As Long
            lC = 0
            While Not pFeature Is Nothing

                If Not pFeature.Shape Is Nothing Then

                    ' The cast to IPolyline happens before the empty check, so a non-line class
                    ' raises an error into the Catch.
                    pPoly = pFeature.Shape
                    If Not pFeature.Shape.IsEmpty Then

                        Dim l As Long
                        l = pFeature.OID

                        Dim p1 As IPoint
                        Dim p2 As IPoint
                        p1 = pPoly.ToPoint
                        p2 = pPoly.FromPoint
                        p1 = New Point
                        p2 = New Point
                        ' Points at 0.1% and 99.9% of the length (ratios, since asRatio is True)
                        ' are compared instead of the exact ends. They fill the new points created
                        ' just above, which replace the earlier assignments.
                        pPoly.QueryPoint(esriSegmentExtension.esriNoExtension, 0.001, True, p1)
                        pPoly.QueryPoint(esriSegmentExtension.esriNoExtension, 0.999, True, p2)

                        Dim xS As String
                        Dim yS As String
                        Dim xE As String
                        Dim yE As String

                        ' Math.Round rounds midpoints to even, and ToString uses the current
                        ' culture. Example with iDec 0: line (0,0)-(100,0) gives p1 (0.1,0) and p2
                        ' (99.9,0), hence "0, 0" and "100, 0".
                        xS = Math.Round(p1.X, iDec).ToString
                        yS = Math.Round(p1.Y, iDec).ToString
                        xE = Math.Round(p2.X, iDec).ToString
                        yE = Math.Round(p2.Y, iDec).ToString


                        Dim sPointOID1 As String
                        Dim sPointOID2 As String
                        Dim SearchCoords1 As String
                        Dim SearchCoords2 As String
                        sPointOID1 = xS & ", " & yS
                        sPointOID2 = xE & ", " & yE
                        SearchCoords1 = sPointOID1 & " - " & sPointOID2
                        ' Example: the line above is keyed "0, 0 - 100, 0". The reversed line
                        ' (100,0)-(0,0) produces that string as SearchCoords2, so it counts as a
                        ' duplicate.
                        SearchCoords2 = sPointOID2 & " - " & sPointOID1


                        ' Only the two near-end positions are compared, so lines with matching
                        ' ends but different paths are also reported. A third copy is added too.
                        If Not DictPnts.ContainsKey(SearchCoords1) And Not DictPnts.ContainsKey(SearchCoords2) Then
                            DictPnts.Add(SearchCoords1, l)
                        Else
                            'Gather 'Duplicate In there.
                            pGeomBag.AddGeometry(pPoly)
                        End If

                    End If

                End If
                pFeature = pFCursor.NextFeature
                lC = lC + 1
            End While
            ET_FindDupPolylines = pGeomBag

        Catch
            MsgBox(Err.Description & " ET_FindDupLines on OID feature = OID")
            ET_FindDupPolylines = Nothing
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function


    ''' <summary>
    ''' Returns a multipoint of every point feature whose rounded x and y match an earlier point.
    ''' The first point with a given key is not included.
    ''' </summary>
    Public Function ET_FindDupPoints(ByVal pActiveView As IActiveView, ByVal pFeatureClass As IFeatureClass, _
                                     ByVal inSref As ISpatialReference, ByVal sWhat As String, _
                                     ByVal lMax As Long, ByVal dFuzzy As Double, ByRef bChecked As Boolean) As IPointCollection
        Dim pFCursor As IFeatureCursor = Nothing
        Dim lNumFC As Integer
        Dim lStep As Long
        Try
            ' problak ok sometimes shows more dups every time does not re identify exactly same dups

            lNumFC = pFeatureClass.FeatureCount(Nothing)
            If AccessValidator.ET_fCheckLicense(AccessValidator.ET_GetLicenseInfo()) = False Then
                If lNumFC >= 100 Then
                    MsgBox("License Error ET_FindDupPoints")
                    bChecked = False
                    Exit Function
                End If
            End If

            ' lStep is reported in the error message: 1 before the filter is built, 2 before the
            ' search, 5 once a point has been processed.
            lStep = 1
            Dim iDec As Integer
            iDec = ComHelper.ConvertFuzzyToDec(dFuzzy)

            Dim DictPnts As New Dictionary(Of String, String)
            Dim pPoint As IPoint
            Dim pQueryFilter As ISpatialFilter
            pQueryFilter = New SpatialFilter
            With pQueryFilter
                .GeometryField = pFeatureClass.ShapeFieldName
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            End With
            Dim pMap As IMap
            pMap = pActiveView.FocusMap

            Dim lCentroidFC As Integer
            Dim pFeature As IFeature
            lStep = 2
            If sWhat = "window" Then
                ' 2009 geom does not match def

                Dim pEnv As IEnvelope
                pEnv = pActiveView.Extent
                Dim pG As IGeometry
                pG = pEnv
                pG.SpatialReference = pMap.SpatialReference
                pG.Project(inSref)
                pQueryFilter.OutputSpatialReference(pQueryFilter.GeometryField) = inSref
                pQueryFilter.Geometry = pG
                pFCursor = pFeatureClass.Search(pQueryFilter, False)
                pFeature = pFCursor.NextFeature
                lCentroidFC = pFeatureClass.FeatureCount(pQueryFilter)
                If (lCentroidFC > lMax) Then
                    bChecked = False
                    Return Nothing
                End If

            Else
                ' map
                pFCursor = pFeatureClass.Search(Nothing, False)
                pFeature = pFCursor.NextFeature
                lCentroidFC = pFeatureClass.FeatureCount(Nothing)
            End If

            Dim pPointCollection As IPointCollection
            pPointCollection = New Multipoint

            Dim lC As Integer
            lC = 0
L_Loop:

            While Not pFeature Is Nothing

                If Not pFeature.Shape Is Nothing Then


                    ' The cast to IPoint comes before the empty check; a non-point class raises an
                    ' error and returns Nothing.
                    pPoint = pFeature.Shape
                    If Not pFeature.Shape.IsEmpty Then

                        Dim l As Integer
                        l = pFeature.OID
                        Dim xS As String
                        Dim yS As String
                        xS = Math.Round(pPoint.X, iDec).ToString
                        yS = Math.Round(pPoint.Y, iDec).ToString

                        Dim SearchCoords As String
                        ' Example with iDec 2: (10.004, 5.996) rounds to "10, 6", and so does
                        ' (9.996, 6.001), so the second one is a duplicate.
                        SearchCoords = xS & ", " & yS

                        If Not DictPnts.ContainsKey(SearchCoords) Then
                            DictPnts.Add(SearchCoords, l)
                        Else
                            ' dup
                            pPointCollection.AddPoint(pPoint)
                        End If
                        lStep = 5
                    End If
                End If

L_Nextpoint:
                pFeature = pFCursor.NextFeature
                lC = lC + 1
            End While
            ET_FindDupPoints = pPointCollection

        Catch
            MsgBox(Err.Description & " ET_FindDupPoints on OID feature = " & lStep)
            ET_FindDupPoints = Nothing
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function


    ''' <summary>
    ''' Groups the start and end points of every line by position, rounded to decimals taken from
    ''' the class's snap tolerance. It returns the positions selected by nType, each with its ID set
    ''' to the number of line ends there minus one.
    ''' </summary>
    Public Function ET_AnalyseNodes(ByVal pActiveView As IActiveView, ByVal pFeatureLayer As IFeatureLayer, ByVal inSref As ISpatialReference, _
                                    ByVal what As String, ByVal nType As String, ByVal bTrueCoords As Boolean, ByVal lMax As Long, _
                                    ByRef bChecked As Boolean) As IPointCollection
        Dim pFCursor As IFeatureCursor = Nothing
        Try
            Dim pFC As IFeatureClass
            pFC = pFeatureLayer.FeatureClass
            Dim lNumShapes As Integer

            lNumShapes = pFC.FeatureCount(Nothing)
            ' Same gate as the other finders: without a valid license, 100 or more features in the
            ' whole class stop the run.
            If AccessValidator.ET_fCheckLicense(AccessValidator.ET_GetLicenseInfo()) = False Then
                If lNumShapes >= 100 Then
                    MsgBox("License Error ET_FindDupPoints")
                    bChecked = False
                    Exit Function
                End If
            End If


            'Save List with Snap Tolerance
            Dim iDec As Integer
            Dim d As Double
            d = ComHelper.ET_GetSnapTolerance(pFC)
            iDec = ComHelper.ConvertToleranceToDec(d)

            ' DictionaryEndPoints maps a position key to a comma list of the OIDs of every line
            ' end found there. DictionaryTruePoints keeps the first exact point seen for that key.
            Dim DictionaryEndPoints As New Dictionary(Of String, String)
            Dim DictionaryTruePoints As New Dictionary(Of String, IPoint)
            Dim pQueryFilter As ISpatialFilter
            pQueryFilter = New SpatialFilter
            With pQueryFilter
                .GeometryField = pFC.ShapeFieldName
                .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            End With
            Dim pMap As IMap
            pMap = pActiveView.FocusMap
            Dim pFeature As IFeature
            Dim lFC As Integer

            If what = "window" Then
                ' 2009 geom does not match def
                Dim pEnv As IEnvelope
                pEnv = pActiveView.Extent
                Dim pG As IGeometry
                pG = pEnv
                pG.SpatialReference = pMap.SpatialReference
                pG.Project(inSref)
                pQueryFilter.OutputSpatialReference(pQueryFilter.GeometryField) = inSref
                pQueryFilter.Geometry = pG
                pFCursor = pFeatureLayer.Search(pQueryFilter, False)
                pFeature = pFCursor.NextFeature
                lFC = pFeatureLayer.FeatureClass.FeatureCount(pQueryFilter)
                If (lFC > lMax) Then
                    bChecked = False
                    Return Nothing
                End If
            Else
                pFCursor = pFeatureLayer.Search(Nothing, False)
                pFeature = pFCursor.NextFeature
                lFC = pFeatureLayer.FeatureClass.FeatureCount(Nothing)
            End If

            Dim pPointColl As IPointCollection
            pPointColl = New Multipoint

            Dim pPoly As IPolyline
            Dim pP1 As IPoint
            Dim pP2 As IPoint

            ' loop lines in layer
            Dim Line_OID As Integer
            Dim LineCount As Integer
            Dim sPointOID1 As String
            Dim sPointOID2 As String
            Dim StartX As String
            Dim EndX As String
            Dim StartY As String
            Dim EndY As String
            Dim sValues As String
            LineCount = 0
L_Loop:
            While Not pFeature Is Nothing

                ' A missing or empty shape jumps straight to advancing the cursor, so it adds no
                ' ends.
                If pFeature.Shape Is Nothing Then GoTo L_NextLine
                If pFeature.Shape.IsEmpty Then GoTo L_NextLine

                pPoly = pFeature.ShapeCopy
                Line_OID = pFeature.OID
                ' pP1 is the to point and pP2 the from point. StartX and EndX hold pP1's X and Y,
                ' and StartY and EndY hold pP2's X and Y.
                pP1 = pPoly.ToPoint
                pP2 = pPoly.FromPoint
                ' FormatNumber follows regional settings, including digit grouping, e.g.
                ' "1,234.50" under US settings. A grouping comma has no following space, so the
                ' later split on ", " still separates x from y.
                StartX = FormatNumber(pP1.X, iDec)
                EndX = FormatNumber(pP1.Y, iDec)
                StartY = FormatNumber(pP2.X, iDec)
                EndY = FormatNumber(pP2.Y, iDec)
                sPointOID1 = StartX & ", " & EndX
                sPointOID2 = StartY & ", " & EndY


                ' A closed line whose ends fall on the same key adds its own OID twice, counting
                ' as two ends.
                If Not DictionaryEndPoints.ContainsKey(sPointOID1) Then
                    DictionaryEndPoints.Add(sPointOID1, Line_OID.ToString)
                    DictionaryTruePoints.Add(sPointOID1, pP1)
                Else
                    sValues = DictionaryEndPoints.Item(sPointOID1)
                    DictionaryEndPoints.Item(sPointOID1) = sValues & ", " & Line_OID
                End If

                If Not DictionaryEndPoints.ContainsKey(sPointOID2) Then
                    DictionaryEndPoints.Add(sPointOID2, Line_OID.ToString)
                    DictionaryTruePoints.Add(sPointOID2, pP2)
                Else
                    sValues = DictionaryEndPoints.Item(sPointOID2)
                    DictionaryEndPoints.Item(sPointOID2) = sValues & ", " & Line_OID
                End If

L_NextLine:
                pFeature = pFCursor.NextFeature
                LineCount = LineCount + 1
            End While

            For Each pKey As String In DictionaryEndPoints.Keys
                Dim PointCoords() As String
                PointCoords = Split(pKey, ", ", 2)

                Dim sKeyValues As String
                sKeyValues = DictionaryEndPoints.Item(pKey)

                Dim sSplit() As String
                ' Example: "12, 15, 20" splits into three OIDs, so UBound gives 2.
                sSplit = Split(sKeyValues, ", ")

                Dim iOID As Integer
                iOID = UBound(sSplit)
                Dim pMPoint As IPoint
                pMPoint = New Point
                ' With bTrueCoords the first exact end found for the key is used. Otherwise the
                ' strings are turned back into Double under the same regional settings that
                ' formatted them.
                If bTrueCoords Then
                    pMPoint.PutCoords(DictionaryTruePoints.Item(pKey).X, DictionaryTruePoints.Item(pKey).Y)
                Else
                    ' The coordinate strings are converted implicitly to Double.
                    pMPoint.PutCoords(PointCoords(0), PointCoords(1))
                End If
                ' The point's ID carries the end count minus one, so callers can read how many
                ' ends met there.
                pMPoint.ID = iOID
                ' iOID 0 means one line end, 1 means two, above 1 means three or more. "end
                ' points" keeps one end, "start points" two, "free end points" three or more,
                ' "junctions" one or two, "pseudo nodes" one or three or more, "connected nodes"
                ' two or more. An unmatched nType returns an empty multipoint.
                If nType = "any point" Then
                    pPointColl.AddPoint(pMPoint)
                ElseIf nType = "end points" Then
                    If iOID = 0 Then
                        pPointColl.AddPoint(pMPoint)
                    End If

                ElseIf nType = "start points" Then
                    If iOID = 1 Then
                        pPointColl.AddPoint(pMPoint)
                    End If

                ElseIf nType = "free end points" Then
                    If iOID > 1 Then
                        pPointColl.AddPoint(pMPoint)
                    End If

                ElseIf nType = "junctions" Then
                    If iOID = 0 Or iOID = 1 Then
                        pPointColl.AddPoint(pMPoint)
                    End If

                ElseIf nType = "pseudo nodes" Then
                    If iOID = 0 Or iOID > 1 Then
                        pPointColl.AddPoint(pMPoint)
                    End If

                ElseIf nType = "connected nodes" Then
                    If iOID >= 1 Then
                        pPointColl.AddPoint(pMPoint)
                    End If
                End If

            Next pKey

            ET_AnalyseNodes = pPointColl

        Catch
            ' On error a message is shown, bChecked is left as it was and Nothing is returned.
            MsgBox(Err.Description & " ET_AnalyseNodes ")
            ET_AnalyseNodes = Nothing
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function


End Module
End Namespace
