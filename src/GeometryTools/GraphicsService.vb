' Turns features read from a cursor into graphic elements on the focus map, and turns graphic
' elements on the map back into features of a layer. Each feature-to-graphic function walks the
' cursor once and copies each non-empty shape. It then derives an output shape (from a
' GeometryHelpers or GeometryFunctions call, a buffer, a centroid, the vertices or the shape
' itself) and hands it to GraphicsDrawer, labelled from an optional attribute field. They share
' one outline: check the cursor, set up the status-bar progressor, gather the source shapes in an
' InvalidArea, loop, then hide the progressor and repaint once. ET_Gr2ShapeDo goes the other way,
' projecting map graphics into a layer's spatial reference and passing them to GeometryEditTools.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Namespace GeometryTools
''' <summary>
''' The functions here keep no module-level state; each call builds its own references from pApp.
''' They share nothing but the focus map's graphics and screen display, so they can be called in any
''' order.
''' </summary>
Module GraphicsService


#Region "几何转换成图形元素"

    '功能:几何转换图形元素 2004-10-22
    Public Function ET_BoundingCircleGraphics(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication, _
                                    Optional ByVal bSingle As Boolean = False) As Boolean

        ' Draws a polygon from GeometryHelpers.ET_BoundingCircle around polygon and polyline
        ' features, either one per feature or, with bSingle True, one for all their vertices
        ' together. Point features are always pooled and get one shared polygon. sName enters as
        ' an attribute field name and becomes the per-row label. Returns True after a full pass,
        ' and False for a Nothing cursor or any exception.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        ' lTmp is a breadcrumb: each stage stores a marker number so the error message in the
        ' Catch block shows how far the run got; it has no other role.
        Dim lTmp As Long

        Dim pTargetPoly As IPolygon
        Dim pPolyline As IPolycurve2
        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pMultipoint As IPointCollection
        Dim pPointColl As IPointCollection
        Dim dRadius As Double
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pFeature As IFeature
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference

        ' These start as Nothing so the Finally block can pass them to ComHelper.ET_ReleaseObject
        ' even when the Try fails before they are assigned.
        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            ' The focus map doubles as the IActiveView whose ScreenDisplay receives the single
            ' repaint at the end.
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference
            ' A Nothing cursor returns False before the progressor is touched; the Finally block
            ' still runs on this Exit Function.
            If pFeatureCursor Is Nothing Then
                ET_BoundingCircleGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            ' The / operator yields a Double that is rounded to the nearest integer, ties to even,
            ' when stored in the Integer. lCount 500 gives a step of 5, 250 gives 2.5 rounded to
            ' 2, 350 gives 3.5 rounded to 4, and any lCount of 50 or less gives 0.
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            ' The range assumes lCount is the number of rows the cursor will return; for example,
            ' lCount 200 gives 1 to 201. The loop moves the bar only while its row counter is
            ' below lCount, so an inaccurate lCount changes only the bar, not the graphics drawn.
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter
            lTmp = 15
            ' The InvalidArea gathers the shape of every processed feature, so one Invalidate call
            ' after the loop repaints all affected screen areas instead of one refresh per
            ' feature.
            pInvalidArea = New InvalidArea
            lTmp = 16
            pInvalidArea.Display = pActiveView.ScreenDisplay

            lTmp = 17
            ' The first feature is fetched before the loop because it is also used to resolve the
            ' label field index.
            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            ' When sName names a field, FindField gives its index, or -1 if there is no such
            ' field; a blank sName or an empty cursor also gives -1. With -1 the text passed in is
            ' used unchanged as the label of every graphic, so an unknown field name ends up as a
            ' literal label.
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            ' lCounter counts every row read, including rows skipped for a Nothing or empty shape,
            ' and only drives the progress bar.
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            ' pMultipoint pools vertices across features: point shapes always, and polygon or
            ' polyline vertices only when bSingle is True. It is consumed once, after the loop.
            pMultipoint = New Multipoint
            Do While Not pFeature Is Nothing
                lTmp = 3
                ' Rows whose Shape is Nothing fall through to the progress update with nothing
                ' drawn and nothing added to the refresh area.
                If Not pFeature.Shape Is Nothing Then
                    ' ShapeCopy returns a separate geometry, so the densifying below never alters
                    ' the stored feature shape.
                    pGeometry = pFeature.ShapeCopy
                    ' Empty shapes jump to NextRecord without enlarging the refresh area or
                    ' changing the label, but pGeometry still holds the empty shape and the pooled
                    ' step after the loop reads its type.
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        ' A DBNull value becomes an empty label rather than failing in ToString.
                        ' sName is overwritten each row, which is harmless because the field is
                        ' looked up again only through lNumFields.
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    ' Polygons and polylines are read through IPolycurve2 and IPointCollection;
                    ' point shapes go to the pool, and other types such as multipoints are only
                    ' added to the refresh area.
                    If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        pPolyline = pGeometry
                        ' When SegmentHelpers.ET_Polycurve_IsSimple returns True the shape is
                        ' densified by angle. The very large maximum segment length leaves the 0.1
                        ' angle limit to decide where vertices go, so curve segments become vertex
                        ' chains that the point-based helper can use.
                        If SegmentHelpers.ET_Polycurve_IsSimple(pPolyline) Then
                            pPolyline.DensifyByAngle(100000000000.0, 0.1)
                        End If
                        ' pPointColl, pPolyline and pGeometry are the same object seen through
                        ' different interfaces, so the densified vertices are what the helper
                        ' receives.
                        pPointColl = pGeometry
                        If bSingle = False Then
                            ' At least two vertices are needed per feature; a shape with fewer is
                            ' skipped without a graphic.
                            If pPointColl.PointCount >= 2 Then
                                pTargetPoly = GeometryHelpers.ET_BoundingCircle(pPointColl, dRadius)
                                If Not pTargetPoly Is Nothing Then
                                    ' The label used is the one read for this row, or the
                                    ' passed-in text when no field was found.
                                    GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                                End If
                            End If
                        Else
                            ' In single mode vertices are only appended here; nothing is drawn for
                            ' them until the loop ends.
                            pMultipoint.AddPointCollection(pPointColl)
                        End If
                    ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPoint Then
                        pMultipoint.AddPoint(pGeometry)
                    End If
                    lTmp = 6
                End If
' Skipped rows land here as well, so the counter and the cursor always advance and a bad row
' cannot stall the loop.
NextRecord:
                lTmp = 8
                ' Example: with lCount 3 the bar is updated for counters 0, 1 and 2 but not for
                ' any fourth row the cursor returns.
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                ' The cursor is advanced before the counter is incremented, so lCounter equals the
                ' number of rows already handled when the loop test runs.
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            ' The pooled step is chosen by the type of the last shape read, not by what the pool
            ' holds. With bSingle False, a run of point features followed by one polygon ends on
            ' the polygon branch and draws no pooled polygon for the points. An empty cursor
            ' leaves pGeometry Nothing and skips the step.
            If Not pGeometry Is Nothing Then
                If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                    If bSingle = True Then
                        If pMultipoint.PointCount >= 2 Then
                            pTargetPoly = GeometryHelpers.ET_BoundingCircle(pMultipoint, dRadius)
                            If Not pTargetPoly Is Nothing Then
                                ' The pooled polygon carries the label of the last row read, since
                                ' sName is not reset between rows.
                                GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                            End If
                        End If
                    End If
                ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPoint Then
                    If pMultipoint.PointCount >= 2 Then
                        pTargetPoly = GeometryHelpers.ET_BoundingCircle(pMultipoint, dRadius)
                        If Not pTargetPoly Is Nothing Then
                            GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                        End If
                    End If
                End If
            End If
            ' Hide and Invalidate run only on success; after an exception the Catch block neither
            ' hides the progressor nor repaints.
            pStepPro.Hide()
            ' Invalidating all screen caches over the gathered area makes the new graphics appear
            ' in one repaint.
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_BoundingCircleGraphics = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            ' The message joins Err().Description, which VB fills from the caught exception, with
            ' the function name and the lTmp marker. A failure while choosing or drawing a shape
            ' shows 5, and one while reading the next row shows 8.
            Msg = MsgBox(Err().Description & "=>Function:ET_BoundingCircleGraphics:" & CStr(lTmp))
            ET_BoundingCircleGraphics = False
        Finally
            ' Finally runs on success, on the early Exit Function and after the Catch, so these
            ' two references always reach ComHelper.ET_ReleaseObject, possibly as Nothing.
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能:几何转换图形元素 2004-10-22
    Public Function ET_ConvexGraphics(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication, _
                                    Optional ByVal bSingle As Boolean = False) As Boolean
        ' Runs the same pass as ET_BoundingCircleGraphics, but the shape comes from
        ' GeometryHelpers.ET_ConvexFromGeometry and needs more than two vertices. A two-vertex
        ' polyline, or a pool of exactly two points, draws nothing here although it would pass the
        ' bounding-circle check.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        Dim lTmp As Long

        Dim pTargetPoly As IPolygon
        Dim pPolyline As IPolycurve2
        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pMultipoint As IPointCollection
        Dim pPointColl As IPointCollection
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pFeature As IFeature
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference


        ' Initialised to Nothing so the Finally block has defined values to release even if the
        ' document or map lookup throws.
        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference
            If pFeatureCursor Is Nothing Then
                ET_ConvexGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter
            lTmp = 15  'debug
            pInvalidArea = New InvalidArea
            lTmp = 16   'debug
            pInvalidArea.Display = pActiveView.ScreenDisplay

            lTmp = 17   'debug
            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            ' The label field is resolved once from the first row; all later rows reuse the same
            ' index, so the cursor's rows are expected to share one field layout.
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            pMultipoint = New Multipoint
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    ' The GoTo skips drawing but leaves pGeometry set to the empty shape, which
                    ' still counts as the last shape for the pooled step after the loop.
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        pPolyline = pGeometry
                        If SegmentHelpers.ET_Polycurve_IsSimple(pPolyline) Then
                            pPolyline.DensifyByAngle(100000000000.0, 0.1)
                        End If
                        ' The collection is taken from pPolyline here; it is the same densified
                        ' object as pGeometry.
                        pPointColl = pPolyline
                        If bSingle = False Then
                            ' The single Case Is > 2 acts as an If: counts of 0, 1 or 2 fall
                            ' through without a graphic.
                            Select Case pPointColl.PointCount
                                Case Is > 2
                                    pTargetPoly = GeometryHelpers.ET_ConvexFromGeometry(pPointColl)
                                    If Not pTargetPoly Is Nothing Then
                                        GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                                    End If
                            End Select
                        Else
                            ' Vertices of every polygon or polyline feature are appended in single
                            ' mode, so a feature with only two vertices can still contribute to
                            ' the pooled shape.
                            pMultipoint.AddPointCollection(pPointColl)
                        End If
                    ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPoint Then
                        pMultipoint.AddPoint(pGeometry)
                    End If
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            ' As in the bounding-circle function, the type of the last shape read decides whether
            ' the pooled vertices are turned into one polygon.
            If Not pGeometry Is Nothing Then
                If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                    If bSingle = True Then
                        If pMultipoint.PointCount > 2 Then
                            pTargetPoly = GeometryHelpers.ET_ConvexFromGeometry(pMultipoint)
                            If Not pTargetPoly Is Nothing Then
                                GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                            End If
                        End If
                    End If
                ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPoint Then
                    If pMultipoint.PointCount > 2 Then
                        pTargetPoly = GeometryHelpers.ET_ConvexFromGeometry(pMultipoint)
                        If Not pTargetPoly Is Nothing Then
                            GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                        End If
                    End If
                End If
            End If
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_ConvexGraphics = True
        Catch ee As Exception
            ' The tag in this message reads ET_Geometry2Graphic, a tag other functions in this
            ' module also use, so a reported error with that tag can come from more than one
            ' function.
            MsgBox(Err().Description & "=>Function:ET_Geometry2Graphic:" & CStr(lTmp))
            ET_ConvexGraphics = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能:要素转换为图形元素 2004-10-22
    Public Function ET_EnvelopeGraphics(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication, _
                                    Optional ByVal bSingle As Boolean = False) As Boolean

        ' Draws the rectangle of each polygon or polyline feature's envelope, or with bSingle True
        ' one rectangle around all of them; point features are always pooled into one rectangle.
        ' Whole geometries are pooled in a GeometryBag rather than vertices, so nothing is
        ' densified and a single pooled feature is enough.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        Dim lTmp As Long

        Dim pTargetEnvelope As IEnvelope
        Dim pTargetPoly As IPolygon
        Dim pPolyline As IPolycurve2
        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pGeometryBag As IGeometryBag
        Dim pMultipoint As IPointCollection
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pFeature As IFeature
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference
        Dim pEnumGeometry As IEnumGeometry
        Dim pGeometryColl As IGeometryCollection

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference
            If pFeatureCursor Is Nothing Then
                ET_EnvelopeGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter
            lTmp = 15
            pInvalidArea = New InvalidArea
            lTmp = 16
            pInvalidArea.Display = pActiveView.ScreenDisplay

            lTmp = 17
            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            pMultipoint = New Multipoint
            ' A GeometryBag keeps the pooled shapes unchanged and its Envelope covers all of them.
            ' For example, polylines spanning x 0 to 10 and x 5 to 20 give a pooled rectangle
            ' spanning x 0 to 20.
            pGeometryColl = New GeometryBag
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        If bSingle = False Then
                            ' Every non-empty polygon or polyline has an envelope, so each such
                            ' feature reaches ET_GetPolyFromEnvelope here with no vertex-count
                            ' test.
                            pTargetEnvelope = pGeometry.Envelope
                            pTargetPoly = GeometryHelpers.ET_GetPolyFromEnvelope(pTargetEnvelope)
                            GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                        Else
                            pGeometryColl.AddGeometry(pGeometry)
                        End If
                    ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPoint Then
                        ' Point shapes go into the bag whatever bSingle says, so all points of the
                        ' run share one rectangle.
                        pGeometryColl.AddGeometry(pGeometry)
                    End If
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            If Not pGeometry Is Nothing Then
                If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                    If bSingle = True Then
                        ' One pooled shape is enough; a bag holding a single point has an envelope
                        ' of zero width and height.
                        If pGeometryColl.GeometryCount > 0 Then
                            pGeometryBag = pGeometryColl
                            pTargetEnvelope = pGeometryBag.Envelope
                            pTargetPoly = GeometryHelpers.ET_GetPolyFromEnvelope(pTargetEnvelope)
                            GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                        End If
                    End If
                ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPoint Then
                    If pGeometryColl.GeometryCount > 0 Then
                        pGeometryBag = pGeometryColl
                        pTargetEnvelope = pGeometryBag.Envelope
                        pTargetPoly = GeometryHelpers.ET_GetPolyFromEnvelope(pTargetEnvelope)
                        GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                    End If
                End If
            End If
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_EnvelopeGraphics = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            ' This message also carries the ET_Geometry2Graphic tag rather than the function's own
            ' name.
            Msg = MsgBox(Err().Description & "=>Function:ET_Geometry2Graphic:" & CStr(lTmp))
            ET_EnvelopeGraphics = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    Public Function ET_BoundingRectangleGraphics(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Draws one polygon from GeometryHelpers.ET_BoundingRectangle for each polygon or polyline
        ' feature; there is no single mode, and point features are only added to the refresh area.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        ' lTmp is Integer here and in the functions below, Long in the three above; in both cases
        ' it only feeds the error message.
        Dim lTmp As Integer

        Dim dTolerance As Double
        Dim dHeight As Double
        Dim dLen As Double
        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pPolyline As IPolycurve
        Dim pFeature As IFeature
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pTargetPoly As IPolygon
        Dim pInvalidArea As IInvalidArea
        Dim pActiveView As IActiveView
        Dim pSpatialRef As ISpatialReference
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference
            If pFeatureCursor Is Nothing Then
                ET_BoundingRectangleGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter

            ' No marker is set before the label lookup, so an error anywhere in the setup above
            ' reports marker 0.
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        pPolyline = pGeometry
                        ' The shape goes to the helper as an IPolycurve without densifying, unlike
                        ' in the circle and convex functions, together with an empty string as its
                        ' second argument.
                        pTargetPoly = GeometryHelpers.ET_BoundingRectangle(pPolyline, "", dLen, dHeight)
                        If Not pTargetPoly Is Nothing Then
                            GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                        End If
                    End If
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                ' The progress update here behaves as in the other loop functions: counters from 0
                ' to lCount minus 1 move the bar.
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_BoundingRectangleGraphics = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            Msg = MsgBox(Err().Description & "=>Function:ET_BoundingRectangleGraphics:" & CStr(lTmp))
            ET_BoundingRectangleGraphics = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能:几何转换图形元素 2004-10-22
    Public Function ET_BufferGraphics(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal dBuf As Double, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Buffers every non-empty shape of any geometry type by dBuf and draws the resulting
        ' polygon. dBuf is in the units of the shape's coordinates: 10 around a point gives a disc
        ' of radius 10, and a negative value on a polygon shrinks it.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        Dim lTmp As Integer

        Dim pTargetPoly As IPolygon
        Dim pGeometry As IGeometry
        Dim pTopo1 As ITopologicalOperator
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pFeature As IFeature
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_BufferGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    ' Skipping an empty shape also keeps Buffer from ever being called on it.
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    pTopo1 = pGeometry
                    lTmp = 51
                    ' Markers 51 and 52 bracket the Buffer call, so an error message ending in 51
                    ' means the buffer itself failed, not the cast or the drawing.
                    pTargetPoly = pTopo1.Buffer(dBuf)
                    lTmp = 52
                    If Not pTargetPoly Is Nothing Then
                        GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                    End If
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_BufferGraphics = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            Msg = MsgBox(Err().Description & "=>Function:ET_BufferGraphics:" & CStr(lTmp))
            ET_BufferGraphics = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能:几何转换图形元素 2004-10-22
    Public Function ET_CentroidGraphics(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Draws a point graphic at the centroid of each polygon feature through IArea.Centroid.
        ' The centroid is the centre of mass, so for a concave shape such as an L or a ring it can
        ' lie outside the polygon.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        Dim lTmp As Integer

        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pArea As IArea
        Dim pTargetPoly As IPolygon
        Dim pFeature As IFeature
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap
            pSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_CentroidGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    ' Only the polygon case exists: polylines and points reach no branch and
                    ' produce no graphic, though they still count toward the progress bar.
                    Select Case pGeometry.GeometryType
                        Case esriGeometryType.esriGeometryPolygon
                            pArea = pGeometry
                            pTargetPoint = pArea.Centroid
                            GraphicsDrawer.ET_DrawPointGraphic(pTargetPoint, sName)
                    End Select
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_CentroidGraphics = True
        Catch ee As Exception
            ' The error tag reads ET_Geometry2Graphic here as well.
            MsgBox(Err().Description & "=>Function:ET_Geometry2Graphic:" & CStr(lTmp))
            ET_CentroidGraphics = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能:几何转换图形元素 2004-10-22
    Public Function ET_EACircleGraphics(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Draws the polygon returned by GeometryHelpers.ET_EACircle for each polygon feature;
        ' other shape types never reach the helper, and a Nothing result is skipped.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        Dim lTmp As Integer

        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pTargetPoly As IPolygon
        Dim pFeature As IFeature
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap
            pSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_EACircleGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    Select Case pGeometry.GeometryType
                        Case esriGeometryType.esriGeometryPolygon
                            pTargetPoly = GeometryHelpers.ET_EACircle(pGeometry)
                            If Not pTargetPoly Is Nothing Then
                                GraphicsDrawer.ET_DrawPolygonGraphic(pTargetPoly, sName)
                            End If
                    End Select
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_EACircleGraphics = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            Msg = MsgBox(Err().Description & "=>Function:ET_EACircleGraphics:" & CStr(lTmp))
            ET_EACircleGraphics = False
        Finally
            ' This Finally only clears the two locals; unlike the other functions it does not pass
            ' them to ComHelper.ET_ReleaseObject.
            pMxDoc = Nothing
            pMap = Nothing
        End Try
    End Function

    Public Function ET_GraphicPointAtDistance(ByVal pFeatureCursor As IFeatureCursor, ByVal sName As String, ByVal dSplitLength As Double, ByVal pEnv1 As IEnvelope, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean
        ' Places a single point graphic on the first feature of the cursor only, at dSplitLength
        ' along its outline: a polygon's boundary, or otherwise the shape itself as a polycurve.
        ' There is no loop and no progress bar.
        Dim lTmp As Long
        Dim dLen As Double
        Dim dAtDis As Double
        Dim lNumFields As Long
        Dim pFeature As IFeature
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pActiveView As IActiveView
        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pTopoOp As ITopologicalOperator2
        Dim pPolycurve As IPolycurve
        Dim pTargetPoly As IPolygon
        Dim pMxDoc As IMxDocument
        Dim pSpatialRef As ISpatialReference


        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap
            pSpatialRef = pMap.SpatialReference
            If pFeatureCursor Is Nothing Then
                ET_GraphicPointAtDistance = False
                Exit Function
            End If
            pFeature = pFeatureCursor.NextFeature
            ' A missing first feature and a Nothing shape both leave pGeometry Nothing and return
            ' False.
            If Not pFeature Is Nothing Then pGeometry = pFeature.Shape
            If pGeometry Is Nothing Then
                ET_GraphicPointAtDistance = False
                Exit Function
            End If
            ' The shape is read twice: Shape for the null test and ShapeCopy for the work, so the
            ' boundary and the point query act on a copy.
            pGeometry = pFeature.ShapeCopy
            If pGeometry.IsEmpty = True Then
                ET_GraphicPointAtDistance = False
                Exit Function
            End If
            ' A polygon's boundary comes from ITopologicalOperator2.Boundary as a polyline; any
            ' other type is cast straight to IPolycurve, so a point or multipoint shape fails the
            ' cast and reaches the Catch block with marker 0.
            If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Then
                pTopoOp = pGeometry
                pPolycurve = pTopoOp.Boundary
            Else
                pPolycurve = pGeometry
            End If
            dLen = pPolycurve.Length
            ' A zero length would make the ratio below a division by zero, so such shapes return
            ' False first.
            If dLen = 0 Then
                ET_GraphicPointAtDistance = False
                Exit Function
            End If
            lTmp = 1
            pInvalidArea = New InvalidArea
            lTmp = 16
            pInvalidArea.Display = pActiveView.ScreenDisplay
            pInvalidArea.Add(pGeometry)
            lTmp = 17
            ' pFeature needs no Nothing test here because the checks above already returned if it
            ' was missing.
            If Len(Trim(sName)) > 0 Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            ' The point is labelled with the feature's value of that field.
            If lNumFields <> -1 Then
                If Not IsDBNull(pFeature.Value(lNumFields)) Then
                    sName = pFeature.Value(lNumFields).ToString
                Else
                    sName = ""
                End If
            End If
            ' The distance becomes a fraction of the length because QueryPoint is called with
            ' asRatio True. For example, dSplitLength 25 on a length of 100 gives 0.25, a point a
            ' quarter of the way from the start vertex, while 150 gives 1.5 and is rejected with
            ' the message.
            dAtDis = dSplitLength / dLen
            If dAtDis > 1 Then
                MsgBox("输入的分割长度超出边长!")
                ET_GraphicPointAtDistance = False
                Exit Function
            End If
            ' QueryPoint fills a point supplied by the caller, so one is created first;
            ' esriNoExtension keeps the result on the curve itself.
            pTargetPoint = New ESRI.ArcGIS.Geometry.Point
            pPolycurve.QueryPoint(esriSegmentExtension.esriNoExtension, dAtDis, True, pTargetPoint)
            If pTargetPoint Is Nothing Then
            Else
                GraphicsDrawer.ET_DrawPointGraphic(pTargetPoint, sName)
            End If
            lTmp = 2
            ' The refresh area holds only the source shape added above.
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_GraphicPointAtDistance = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult
            Msg = MsgBox(Err().Description & "=>Function:ET_GraphicPointAtDistance:" & CStr(lTmp))
            ET_GraphicPointAtDistance = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能:要素转换为图形元素 2004-10-22
    Public Function ET_FeaturesToGraphicsRun(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Copies each feature's own shape into a graphic of the same kind: points, polylines and
        ' polygons go to the matching GraphicsDrawer function with the row's label, and other
        ' types such as multipoints produce nothing.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        Dim lTmp As Integer

        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pTargetPoly As IPolygon
        Dim pFeature As IFeature
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference
            If pFeatureCursor Is Nothing Then
                ET_FeaturesToGraphicsRun = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    ' The copied shape is passed on unchanged, so each graphic keeps the feature's
                    ' exact geometry.
                    Select Case pGeometry.GeometryType
                        Case esriGeometryType.esriGeometryPoint
                            GraphicsDrawer.ET_DrawPointGraphic(pGeometry, sName)
                        Case esriGeometryType.esriGeometryPolyline
                            GraphicsDrawer.ET_DrawPolylineGraphic(pGeometry, sName)
                        Case esriGeometryType.esriGeometryPolygon
                            GraphicsDrawer.ET_DrawPolygonGraphic(pGeometry, sName)
                    End Select
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_FeaturesToGraphicsRun = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            ' The tag reads ET_FeaturesToGraphics, without the Run suffix of this function's name.
            Msg = MsgBox(Err().Description & "=>Function:ET_FeaturesToGraphics:" & CStr(lTmp))
            ET_FeaturesToGraphicsRun = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能：多边形转换为随机点集 2004-10-22
    Public Function ET_RandomGraphicsPg(ByVal pFeatureCursor As IFeatureCursor, _
                                        ByVal sName As String, _
                                        ByVal lCount As Integer, _
                                        ByVal lNumPoints As Integer, _
                                        ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean
        ' For each polygon feature, asks GeometryFunctions.ET_PolygonRandomPoints for lNumPoints
        ' points and draws each one with the row's label; other shapes are skipped. With 4
        ' polygons and lNumPoints 25, 100 graphics are drawn if the helper returns 25 points each.
        Dim lNumIter As Integer
        Dim lNumFields As Integer
        Dim lTmp As Integer
        Dim i As Integer

        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pTargetPoly As IPolygon
        Dim pFeature As IFeature
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pPointColl As IPointCollection
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference
        Dim pEnumGeometry As IEnumGeometry
        Dim pGeoColl As IGeometryCollection

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference
            If pFeatureCursor Is Nothing Then
                ET_RandomGraphicsPg = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        pTargetPoly = pGeometry
                        pPointColl = GeometryFunctions.ET_PolygonRandomPoints(pTargetPoly, lNumPoints)
                        If Not pPointColl Is Nothing Then
                            ' The loop follows the collection's actual PointCount rather than
                            ' lNumPoints, so a shorter or empty collection draws only what it
                            ' holds.
                            For i = 0 To pPointColl.PointCount - 1
                                GraphicsDrawer.ET_DrawPointGraphic(pPointColl.Point(i), sName)
                            Next i
                        End If
                    End If
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_RandomGraphicsPg = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            ' The tag ET_RandomGraphics is shared with ET_RandomGraphicsPl, so the tag alone does
            ' not tell which of the two failed.
            Msg = MsgBox(Err().Description & "=>Function:ET_RandomGraphics:" & CStr(lTmp))
            ET_RandomGraphicsPg = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能：多边形转换为随机点集 2004-10-22
    Public Function ET_RandomGraphicsPl(ByVal pFeatureCursor As IFeatureCursor, _
                                        ByVal sName As String, _
                                        ByVal lCount As Integer, _
                                        ByVal lNumPoints As Integer, _
                                        ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean
        ' Places points on lines: polylines directly, and polygons through their boundary
        ' polyline. Both go through GeometryFunctions.ET_RandomPointsOnPolyline with lNumPoints,
        ' and each point is drawn with the row's label.
        Dim lNumIter As Integer
        Dim lNumFields As Integer
        Dim lTmp As Integer
        Dim i As Integer

        Dim pPolyline As IPolyline
        Dim pTargetPoint As IPoint
        Dim pGeometry As IGeometry
        Dim pTargetPoly As IPolygon
        Dim pFeature As IFeature
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pPointColl As IPointCollection
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference
        Dim pEnumGeometry As IEnumGeometry
        Dim pGeoColl As IGeometryCollection
        Dim pTopoOp As ITopologicalOperator

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_RandomGraphicsPl = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    If pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        ' The copied polyline is passed in as it is; other shape types fall
                        ' through both branches without a graphic.
                        pPointColl = GeometryFunctions.ET_RandomPointsOnPolyline(pGeometry, lNumPoints)
                        If Not pPointColl Is Nothing Then
                            For i = 0 To pPointColl.PointCount - 1
                                GraphicsDrawer.ET_DrawPointGraphic(pPointColl.Point(i), sName)
                            Next i
                        End If
                    ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        ' Boundary turns the polygon's rings into a polyline, so one line helper
                        ' serves both shape types and the points lie on the polygon's outline
                        ' rather than inside it.
                        pTopoOp = pGeometry
                        pPolyline = pTopoOp.Boundary
                        pPointColl = GeometryFunctions.ET_RandomPointsOnPolyline(pPolyline, lNumPoints)
                        If Not pPointColl Is Nothing Then
                            For i = 0 To pPointColl.PointCount - 1
                                GraphicsDrawer.ET_DrawPointGraphic(pPointColl.Point(i), sName)
                            Next i
                        End If
                    End If
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_RandomGraphicsPl = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            ' The marker value is shared with the polygon variant, as is the tag, so the two
            ' cannot be told apart from the message.
            Msg = MsgBox(Err().Description & "=>Function:ET_RandomGraphics:" & CStr(lTmp))
            ET_RandomGraphicsPl = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function

    '功能:将要素转换成结点图形元素 2004-10-22
    Public Function ET_VertexGraphics(ByVal pFeatureCursor As IFeatureCursor, _
                                    ByVal sName As String, _
                                    ByVal lCount As Integer, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Draws a point graphic at each vertex of every polygon and polyline feature by reading
        ' the shape as an IPointCollection; point features and other types produce nothing.
        Dim lNumIter As Integer         '迭代次数，绘点段长的百分之一
        Dim lNumFields As Integer       '相关属性字段
        Dim lTmp As Integer
        Dim lNumPoints As Integer
        Dim i As Integer

        Dim pTargetPoint As IPoint
        Dim pMultipoint As IPointCollection
        Dim pGeometry As IGeometry
        Dim pTargetPoly As IPolygon
        Dim pMxDoc As IMxDocument
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pFeature As IFeature
        Dim pActiveView As IActiveView
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim pSpatialRef As ISpatialReference

        pMxDoc = Nothing
        pMap = Nothing
        pGeometry = Nothing
        Try
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pSpatialRef = pMap.SpatialReference
            If pFeatureCursor Is Nothing Then
                ET_VertexGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar
            lNumIter = lCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lNumIter

            pInvalidArea = New InvalidArea
            ' The refresh area collects the source shapes; the point graphics lie on their
            ' vertices and so fall inside it.
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature

            lTmp = 18
            If Len(Trim(sName)) > 0 AndAlso Not pFeature Is Nothing Then
                lNumFields = pFeature.Fields.FindField(sName)
            Else
                lNumFields = -1
            End If
            Dim lCounter As Integer
            lCounter = 0
            lTmp = 2
            Do While Not pFeature Is Nothing
                lTmp = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = True Then GoTo NextRecord
                    'Add geometry to pInvalidArea object
                    pInvalidArea.Add(pGeometry)
                    lTmp = 4
                    If lNumFields <> -1 Then
                        If Not IsDBNull(pFeature.Value(lNumFields)) Then
                            sName = pFeature.Value(lNumFields).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lTmp = 5
                    If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        ' The collection spans all parts, and each closed ring repeats its first
                        ' vertex as its last, so a square ring yields five point graphics with two
                        ' stacked on the start corner.
                        pMultipoint = pGeometry
                        For i = 0 To pMultipoint.PointCount - 1
                            pTargetPoint = pMultipoint.Point(i)
                            GraphicsDrawer.ET_DrawPointGraphic(pTargetPoint, sName)
                        Next i
                    End If
                    lTmp = 6
                End If
NextRecord:
                lTmp = 8
                If lCount > lCounter Then
                    pStepPro.Position = lCounter
                    pStepPro.Message = "构建图形:" & Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lCounter = lCounter + 1
            Loop
            pStepPro.Hide()
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ET_VertexGraphics = True
        Catch ee As Exception
            Dim Msg As MsgBoxResult

            ' The tag reads ET_GeometryToVertexGraphic rather than this function's name.
            Msg = MsgBox(Err().Description & "=>Function:ET_GeometryToVertexGraphic:" & CStr(lTmp))
            ET_VertexGraphics = False
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function


#End Region

#Region "图形元素至Shapefile,GeoDatabase"
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '功能:图形元素转换为 Shapefile,GeoDatabase要素
    '     必须加载要素层并转换为要素类
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ET_Gr2ShapeDo(ByVal pFLayer As IFeatureLayer, _
                                    ByVal pRefresh As IInvalidArea, _
                                    ByVal sIn1 As String, _
                                    ByVal sOut As String, _
                                    ByVal iPriority As Integer, _
                                    ByVal sPlA As String, _
                                    ByVal sPg2Pl As String, _
                                    ByVal sPl2Pg As String, _
                                    ByVal bSel As Boolean, _
                                    ByVal lCount As Integer, _
                                    ByVal dBuff As Double, _
                                    ByVal bDelete As Boolean, _
                                    ByVal bOver As Boolean, _
                                    ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Writes map graphics into pFLayer: only the selected elements when bSel is True,
        ' otherwise every element in the map's graphics container. Fill-type elements become
        ' polygons when sIn1 is "多边形", line elements become polylines when sIn1 is "线", and marker
        ' elements become points when sOut is "点". Each geometry is projected into the layer's
        ' spatial reference and passed to a write call chosen by sOut. With bDelete True,
        ' successfully written elements are removed afterwards.
        Dim i As Integer
        Dim iEleCount As Integer
        Dim pPolycurve As IPolycurve2
        Dim pPoly As IPolygon
        Dim pPolyline As IPolyline
        Dim PPoint As IPoint
        Dim bFlag As Boolean
        Dim pGrapContainer As IGraphicsContainer
        Dim pElement As IElement
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim lTmp As Integer
        Dim lZOrder As Integer
        Dim pClonePoly As IPolygon
        Dim pActiveView As IActiveView
        Dim pScreenDisplay As IScreenDisplay
        Dim pGRElementSel As IGraphicsContainerSelect
        Dim pElementColl As IElementCollection
        Dim pFClass As IFeatureClass

        Dim sIOMode As String
        Dim bIO_PL As Boolean

        ' The collection is created before the Try so either loop can fill it; it records only
        ' elements whose write call returned True.
        pElementColl = New ElementCollection
        Try

            pFClass = pFLayer.FeatureClass
            ' lTmp holds the layer's current feature count here, not a step marker; passing
            ' Nothing as the filter counts every row.
            lTmp = pFClass.FeatureCount(Nothing)
            ' When the registration check returns False, a target layer that already holds 100 or
            ' more features stops the run with a trial-limit message and False. For example, 99
            ' existing features passes and 100 stops.
            If AccessValidator.ET_CheckRegCode(AccessValidator.ET_GetRegCode()) = False Then
                If lTmp >= 100 Then
                    MsgBox("试用版限制只能输出100个要素.")
                    ET_Gr2ShapeDo = False
                    Exit Function
                End If
            End If

            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = CType(pMxDoc.FocusMap, IMap)
            pActiveView = pMap

            Dim pFromSR As ISpatialReference
            Dim pToSR As ISpatialReference

            pFromSR = pMap.SpatialReference
            ' pToSR is the feature class's own spatial reference; every converted geometry is
            ' projected into it before being written.
            pToSR = CType(pFClass, IGeoDataset).SpatialReference

            pScreenDisplay = pActiveView.ScreenDisplay
            ' These defaults (append to the existing layer) hold whenever sIn1 matches neither
            ' case below and whenever the option string is not recognised.
            bIO_PL = True
            sIOMode = "添加到已有图层"

            ' Each option string maps to a pair. "新建图层" (new layer) gives bIO_PL False with the
            ' new-layer mode, while "新建图层,添加到已有图层" keeps the same mode with bIO_PL True. The
            ' polygon case reads sPg2Pl and adds the two "多边形边界" (polygon boundary) variants in
            ' the same pattern.
            Select Case sIn1
                Case "多边形"
                    If sPg2Pl = "添加到已有图层" Then
                        bIO_PL = True
                        sIOMode = "添加到已有图层"
                    ElseIf sPg2Pl = "新建图层" Then
                        bIO_PL = False
                        sIOMode = "新建图层"
                    ElseIf sPg2Pl = "新建图层,添加到已有图层" Then
                        bIO_PL = True
                        sIOMode = "新建图层"
                    ElseIf sPg2Pl = "多边形边界" Then
                        bIO_PL = False
                        sIOMode = "多边形边界"
                    ElseIf sPg2Pl = "多边形边界,添加到已有图层" Then
                        bIO_PL = True
                        sIOMode = "多边形边界"
                    Else
                        bIO_PL = True
                        sIOMode = "添加到已有图层"
                    End If
                ' Only the line case reads sPlA. These two values reach only ET_AddPolyline and
                ' ET_PolygonAsPolyline, so they have no effect when a polygon is written as a
                ' polygon.
                Case "线"
                    Select Case sPlA
                        Case "添加到已有图层"
                            bIO_PL = True
                            sIOMode = "添加到已有图层"
                        Case "新建图层"
                            bIO_PL = False
                            sIOMode = "新建图层"
                        Case "新建图层,添加到已有图层"
                            bIO_PL = True
                            sIOMode = "新建图层"
                        Case Else
                            bIO_PL = True
                            sIOMode = "添加到已有图层"
                    End Select
            End Select

            ' The map is read through IGraphicsContainerSelect for the selection here and through
            ' IGraphicsContainer in the other branch; the delete step always works through this
            ' selection interface.
            pGRElementSel = CType(pMap, IGraphicsContainerSelect)
            If bSel = True Then
                iEleCount = pGRElementSel.ElementSelectionCount
                ' With bSel True and nothing selected, the function returns False without writing
                ' anything.
                If iEleCount = 0 Then
                    ET_Gr2ShapeDo = False
                    Exit Function
                End If

                For i = 0 To iEleCount - 1
                    pElement = pGRElementSel.SelectedElement(i)
                    ' The fill-shaped element types are grouped, but each is taken only when sIn1
                    ' asks for polygons, so with sIn1 "线" they are skipped entirely.
                    If TypeOf pElement Is IEllipseElement _
                        Or TypeOf pElement Is ICircleElement _
                        Or TypeOf pElement Is IPolygonElement _
                        Or TypeOf pElement Is IRectangleElement _
                        Or TypeOf pElement Is IFillShapeElement Then
                        Select Case sIn1
                            Case "多边形"
                                pPolycurve = CType(pElement.Geometry, IPolycurve2)
                                ' Ellipse outlines are densified into straight segments before
                                ' projecting; only this selected-elements branch does so, while
                                ' the full-container branch passes ellipses on unchanged.
                                If TypeOf pElement Is IEllipseElement Then
                                    pPolycurve.DensifyByAngle(999999, 0.1)
                                End If

                                ' Tagging the geometry with the map's spatial reference first
                                ' tells Project what system the coordinates are in; Project then
                                ' converts them into the layer's system so the features land in
                                ' place.
                                pPolycurve.SpatialReference = pMap.SpatialReference
                                pPolycurve.Project(pToSR)

                                ' sOut "多边形" writes a polygon with iPriority; any other output
                                ' value writes the outline as a polyline using the layer-mode
                                ' settings chosen above.
                                Select Case sOut
                                    Case "多边形"
                                        bFlag = GeometryEditTools.ET_AddPolygon(pFLayer, pPolycurve, iPriority, pRefresh)
                                    Case Else
                                        bFlag = GeometryEditTools.ET_PolygonAsPolyline(pFLayer, pPolycurve, pRefresh, lCount, bIO_PL, sIOMode, bOver)
                                End Select

                                ' Only successful writes are queued, so a graphic whose write
                                ' failed stays on the map.
                                If bDelete = True Then
                                    If bFlag = True Then
                                        pElementColl.Add(pElement, -1)
                                    End If
                                End If
                        End Select
                    ElseIf TypeOf pElement Is ILineElement Then
                        Select Case sIn1
                            Case "线"
                                pPolyline = CType(pElement.Geometry, IPolyline)
                                pPolyline.SpatialReference = pMap.SpatialReference
                                pPolyline.Project(pToSR)
                                Select Case sOut
                                    Case "多边形"
                                        ' "缓冲区" (buffer) turns the line into a polygon buffered by
                                        ' dBuff before ET_AddPolygon; any other value hands the
                                        ' line itself to LineCopyHelper.ET_PolylineAsPolygon.
                                        If sPl2Pg = "缓冲区" Then
                                            pPolycurve = CType(CType(pPolyline, ITopologicalOperator2).Buffer( _
                                                                        dBuff), IPolycurve2)
                                            bFlag = GeometryEditTools.ET_AddPolygon(pFLayer, pPolycurve, iPriority, pRefresh)
                                        Else
                                            bFlag = LineCopyHelper.ET_PolylineAsPolygon(pFLayer, pPolyline, pRefresh)
                                        End If
                                    Case Else
                                        bFlag = GeometryEditTools.ET_AddPolyline(pFLayer, pPolyline, pRefresh, lCount, bIO_PL, sIOMode, bOver, pApp)
                                End Select

                                If bDelete = True Then
                                    If bFlag = True Then
                                        pElementColl.Add(pElement, -1)
                                    End If
                                End If
                        End Select
                    ElseIf TypeOf pElement Is IMarkerElement Then
                        ' Marker elements are keyed on sOut, not sIn1: they are written as points
                        ' whenever sOut is "点", whatever sIn1 says.
                        Select Case sOut
                            Case "点"
                                PPoint = CType(pElement.Geometry, IPoint)
                                PPoint.SpatialReference = pMap.SpatialReference
                                PPoint.Project(pToSR)
                                bFlag = GeometryEditTools.ET_AddPoint(pFLayer, PPoint, pRefresh)

                                If bDelete = True Then
                                    If bFlag = True Then
                                        pElementColl.Add(pElement, -1)
                                    End If
                                End If
                        End Select
                    End If
                Next i
            Else
                ' Reset must come before the first Next so the walk starts at the container's
                ' first element; the loop ends when Next returns Nothing.
                pGrapContainer = CType(pMap, IGraphicsContainer)
                pGrapContainer.Reset()
                pElement = pGrapContainer.Next
                Do While Not pElement Is Nothing
                    If TypeOf pElement Is IEllipseElement _
                        Or TypeOf pElement Is ICircleElement _
                        Or TypeOf pElement Is IPolygonElement _
                        Or TypeOf pElement Is IRectangleElement _
                        Or TypeOf pElement Is IFillShapeElement Then
                        Select Case sIn1
                            Case "多边形"
                                ' In this branch ellipse elements are cast and projected without
                                ' the densifying step of the selected-elements branch.
                                pPolycurve = CType(pElement.Geometry, IPolycurve2)

                                pPolycurve.SpatialReference = pMap.SpatialReference
                                pPolycurve.Project(pToSR)

                                Select Case sOut
                                    Case "多边形"
                                        bFlag = GeometryEditTools.ET_AddPolygon(pFLayer, pPolycurve, iPriority, pRefresh)
                                    Case Else
                                        bFlag = GeometryEditTools.ET_PolygonAsPolyline(pFLayer, pPolycurve, pRefresh, lCount, bIO_PL, sIOMode, bOver)
                                End Select

                                If bDelete = True Then
                                    If bFlag = True Then
                                        pElementColl.Add(pElement, -1)
                                    End If
                                End If
                        End Select
                    ElseIf TypeOf pElement Is ILineElement Then
                        Select Case sIn1
                            Case "线"
                                pPolyline = CType(pElement.Geometry, IPolyline)
                                pPolyline.SpatialReference = pMap.SpatialReference
                                pPolyline.Project(pToSR)
                                Select Case sOut
                                    Case "多边形"
                                        If sPl2Pg = "缓冲区" Then
                                            pPolycurve = CType(CType(pPolyline, ITopologicalOperator2).Buffer( _
                                                                    dBuff), IPolycurve2)
                                            bFlag = GeometryEditTools.ET_AddPolygon(pFLayer, pPolycurve, iPriority, pRefresh)
                                        Else
                                            bFlag = LineCopyHelper.ET_PolylineAsPolygon(pFLayer, pPolyline, pRefresh)
                                        End If
                                    Case Else
                                        bFlag = GeometryEditTools.ET_AddPolyline(pFLayer, pPolyline, pRefresh, lCount, _
                                                                bIO_PL, sIOMode, bOver, pApp)
                                End Select
                                If bDelete = True Then
                                    If bFlag = True Then
                                        pElementColl.Add(pElement, -1)
                                    End If
                                End If
                        End Select
                    ElseIf TypeOf pElement Is IMarkerElement Then
                        Select Case sOut
                            Case "点"
                                PPoint = CType(pElement.Geometry, IPoint)
                                PPoint.SpatialReference = pMap.SpatialReference
                                PPoint.Project(pToSR)
                                bFlag = GeometryEditTools.ET_AddPoint(pFLayer, PPoint, pRefresh)

                                If bDelete = True Then
                                    If bFlag = True Then
                                        pElementColl.Add(pElement, -1)
                                    End If
                                End If
                        End Select
                    End If
                    ' Next is called at the bottom of the loop, so every element, converted or
                    ' not, is visited exactly once.
                    pElement = pGrapContainer.Next
                Loop
            End If

            ' Deletion waits until the walk ends, so neither the container nor the selection
            ' changes while being read. The selection is then cleared and rebuilt from the queued
            ' elements, so when ET_DeleteSelectGraphic runs it holds exactly the converted
            ' graphics, not what the user had selected.
            If bDelete = True Then
                pGRElementSel.UnselectAllElements()
                For i = 0 To pElementColl.Count - 1
                    pElement = Nothing
                    ' QueryItem returns the element and its z-order through its arguments;
                    ' pElement is reset first so an empty slot leaves Nothing and is skipped.
                    pElementColl.QueryItem(i, pElement, lZOrder)
                    If Not pElement Is Nothing Then
                        pGRElementSel.SelectElement(pElement)
                    End If
                Next i
                ' The result of the delete call overwrites bFlag but does not change the return
                ' value.
                bFlag = GraphicsDrawer.ET_DeleteSelectGraphic()
            End If
            ET_Gr2ShapeDo = True
        Catch ee As Exception
            ' Unlike the feature-to-graphic functions, this message carries no step marker.
            MsgBox(Err().Description & "=>图形元素转换为要素" & "=>function:GraphicsToFeatures()出错!")
            ET_Gr2ShapeDo = False
        Finally
            ' These references reach ComHelper.ET_ReleaseObject on every exit path, including the
            ' early returns for the trial limit and an empty selection.
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Function
#End Region


End Module
End Namespace
