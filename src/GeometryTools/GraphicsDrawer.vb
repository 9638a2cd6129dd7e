' Draws geometries on the focus map of the host document, either straight onto its screen display
' or as named graphic elements. drawPl, drawPg, drawPg2, drawPnt and ETFlashGeometry paint through
' a display between StartDrawing and FinishDrawing and add nothing to the map.
' ET_DrawPointGraphic, ET_DrawPolygonGraphic, ET_DrawPolylineGraphic and ETS_DrawPl instead add an
' element to the map's graphics container under a name, which ET_DeleteGraphicElements later
' matches to remove it. ETFlashGeometry and ET_DeleteGraphicElements take their display or map as
' an argument; the other methods fetch the document afresh from AppState.hostApplication on each
' call. The direct-draw methods and ETFlashGeometry rethrow errors, while the element methods and
' ET_DeleteGraphicElements show them in a message box.
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace GeometryTools
Partial Module GraphicsDrawer
    ''' <summary>
    ''' Module fields written by drawPl, drawPg, drawPg2 and drawPnt, and replaced on every call, so
    ''' they hold only the objects of the latest call; each of those methods sets a field before it
    ''' reads it.
    ''' </summary>
    Dim pmxdocument As IMxDocument
    Dim pactiveview As IActiveView
    Dim pscreendisplay As IScreenDisplay
    Dim pSimpleLineSymbol As ISimpleLineSymbol
    Dim pSimpleFillSymbol As ISimpleFillSymbol
    Dim pSimpleMarkerSymbol As ISimpleMarkerSymbol

    Dim pRGBColor As IRgbColor
    Dim pscreendisplay2 As IScreenDisplay
#Region "Sub ET_DrawPl(ByVal pPl As IPolyline, ByVal C As System.Drawing.Color)"
    ''' <summary>
    ''' Draws the polyline once on the screen display as a solid line of width 2 in colour C; no
    ''' element is added, so the map keeps no record of it.
    ''' </summary>
    Public Sub drawPl(ByVal pL As IPolyline, ByVal C As System.Drawing.Color)
        Try
            Dim gxApplication As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication

            pmxdocument = gxApplication.Document
            ' The focus map is used through its IActiveView interface to reach the screen display
            ' it draws on.
            pactiveview = pmxdocument.FocusMap
            pscreendisplay = pactiveview.ScreenDisplay

            pSimpleLineSymbol = New SimpleLineSymbol
            pRGBColor = New RgbColor
            ' Only the R, G and B bytes of C are copied, so the alpha value of C has no effect on
            ' the drawn colour.
            pRGBColor.Red = C.R
            pRGBColor.Green = C.G
            pRGBColor.Blue = C.B
            pSimpleLineSymbol.Color = pRGBColor
            pSimpleLineSymbol.Width = 2

            With pscreendisplay
                ' StartDrawing must be paired with FinishDrawing, so FinishDrawing runs in a Finally
                ' and an error from SetSymbol or DrawPolyline is passed on to the caller.
                .StartDrawing(pscreendisplay.hDC, ESRI.ArcGIS.Display.esriScreenCache.esriNoScreenCache)
                Try
                    .SetSymbol(pSimpleLineSymbol)
                    .DrawPolyline(pL)
                Finally
                    .FinishDrawing()
                End Try
            End With
        Catch
            ' Rethrows the original exception unchanged; by then the inner Finally has already
            ' ended drawing.
            Throw
        Finally
            ' Runs on success and on error, so the document reference is passed to
            ' ET_ReleaseObject on every path out of the method.
            ET_ReleaseObject(pmxdocument)
        End Try
    End Sub
#End Region

#Region "Sub ET_DrawPg(ByVal pPg As IPolygon, ByVal C As System.Drawing.Color)"
    ''' <summary>
    ''' Same steps as drawPl, but the polygon is filled with a SimpleFillSymbol in colour C, keeping
    ''' that symbol's default style and outline.
    ''' </summary>
    Public Sub drawPg(ByVal pG As IPolygon, ByVal C As System.Drawing.Color)
        Try
            Dim gxApplication As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication

            pmxdocument = gxApplication.Document

            pactiveview = pmxdocument.FocusMap

            pscreendisplay = pactiveview.ScreenDisplay
            pSimpleFillSymbol = New SimpleFillSymbol
            pRGBColor = New RgbColor
            pRGBColor.Red = C.R
            pRGBColor.Green = C.G
            pRGBColor.Blue = C.B
            pSimpleFillSymbol.Color = pRGBColor

            With pscreendisplay
                .StartDrawing(pscreendisplay.hDC, ESRI.ArcGIS.Display.esriScreenCache.esriNoScreenCache)
                Try
                    .SetSymbol(pSimpleFillSymbol)
                    .DrawPolygon(pG)
                Finally
                    .FinishDrawing()
                End Try
            End With
        Catch
            Throw
        Finally
            ET_ReleaseObject(pmxdocument)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Like drawPg, but the caller supplies the fill symbol, so colour, style and outline are the
    ''' caller's; the module's symbol and colour fields are left as they were.
    ''' </summary>
    Public Sub drawPg2(ByVal pG As IPolygon, ByVal pFillSymbol2 As ISimpleFillSymbol)
        Try
            Dim gxApplication As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication

            pmxdocument = gxApplication.Document

            pactiveview = pmxdocument.FocusMap
            pscreendisplay = pactiveview.ScreenDisplay

            With pscreendisplay
                .StartDrawing(pscreendisplay.hDC, ESRI.ArcGIS.Display.esriScreenCache.esriNoScreenCache)
                Try
                    .SetSymbol(pFillSymbol2)
                    .DrawPolygon(pG)
                Finally
                    .FinishDrawing()
                End Try
            End With
        Catch
            Throw
        Finally
            ET_ReleaseObject(pmxdocument)
        End Try
    End Sub

#Region "Sub ET_DrawPnt(ByVal pnt As IPoint, ByVal C As System.Drawing.Color)"
    ''' <summary>
    ''' Same steps as drawPl for a single point, drawn as a simple marker of size 8 in colour C with
    ''' the marker's default style.
    ''' </summary>
    Public Sub drawPnt(ByVal pnt As IPoint, ByVal C As System.Drawing.Color)
        Try
            Dim gxApplication As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication

            pmxdocument = gxApplication.Document
            pactiveview = pmxdocument.FocusMap

            pscreendisplay = pactiveview.ScreenDisplay
            pSimpleMarkerSymbol = New SimpleMarkerSymbol
            pSimpleMarkerSymbol.Size = 8
            pRGBColor = New RgbColor
            pRGBColor.Red = C.R
            pRGBColor.Green = C.G
            pRGBColor.Blue = C.B
            pSimpleMarkerSymbol.Color = pRGBColor

            With pscreendisplay
                .StartDrawing(pscreendisplay.hDC, ESRI.ArcGIS.Display.esriScreenCache.esriNoScreenCache)
                Try
                    .SetSymbol(pSimpleMarkerSymbol)
                    .DrawPoint(pnt)
                Finally
                    .FinishDrawing()
                End Try
            End With
        Catch
            Throw
        Finally
            ET_ReleaseObject(pmxdocument)
        End Try
    End Sub
#End Region

#Region "Sub ET_DrawPointGraphic(ByVal pPoint As IPoint, Optional ByVal sName As String = "")"
    ''' <summary>
    ''' Adds a marker element at pPoint to the focus map's graphics container under the name sName,
    ''' which is what ET_DeleteGraphicElements matches, then redraws only the area of the point's
    ''' envelope.
    ''' </summary>
    Public Sub ET_DrawPointGraphic(ByVal pPoint As IPoint, Optional ByVal sName As String = "")
        Dim pActiveView As IActiveView
        Dim pGraphicsContainer As IGraphicsContainer

        Dim pElement As IElement
        Dim pElementProps As IElementProperties
        Dim pEnvelope As IEnvelope
        Dim pMarkerSym As IMarkerSymbol

        Dim pMap As IMap
        Dim pMxDocument As IMxDocument = Nothing
        Dim pMarkerELe As IMarkerElement
        Dim pScreenDisplay As IScreenDisplay

        Try
            ' A Nothing point leaves at once; Exit Sub inside Try still runs the Finally, with
            ' pMxDocument still Nothing.
            If pPoint Is Nothing Then Exit Sub
            pEnvelope = pPoint.Envelope
            ' The result of ET_CreateDrawSymbol is used through IMarkerSymbol, so that call must
            ' return an object that supports this interface or the assignment fails into the
            ' Catch.
            pMarkerSym = ET_CreateDrawSymbol(9100)

            Dim gxApplication As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication
            pMxDocument = gxApplication.Document
            ' The focus map is reached through three interfaces: IActiveView for the refresh, and
            ' IMap and IGraphicsContainer for holding the element.
            pActiveView = pMxDocument.FocusMap
            pMap = pMxDocument.FocusMap
            pGraphicsContainer = pMxDocument.FocusMap
            pMarkerELe = New MarkerElement
            pMarkerELe.Symbol = pMarkerSym
            pElement = pMarkerELe
            pElement.Geometry = pPoint
            pElementProps = pMarkerELe
            pElementProps.Name = sName
            pGraphicsContainer.AddElement(pElement, 0)
            ' Refreshes only the background phase and only inside the point's envelope, not the
            ' whole view.
            pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewBackground, Nothing, pEnvelope)
        Catch ex As Exception
            ' The error is shown to the user and not passed on, so a caller cannot tell whether
            ' the element was added.
            MsgBox(Err.Description & "")
        Finally
            ET_ReleaseObject(pMxDocument)
            pActiveView = Nothing : pScreenDisplay = Nothing : pGraphicsContainer = Nothing
            pElement = Nothing : pMarkerELe = Nothing : pElementProps = Nothing
        End Try
    End Sub
#End Region

#Region "Sub ET_DrawPolygonGraphic(ByVal pPolygon As IPolygon, Optional ByVal sName As String = "")"
    ''' <summary>
    ''' Polygon form of ET_DrawPointGraphic, with the same naming and refresh, but using a fill
    ''' symbol from ET_CreateDrawSymbol and a PolygonElement.
    ''' </summary>
    Public Sub ET_DrawPolygonGraphic(ByVal pPolygon As IPolygon, Optional ByVal sName As String = "")
        Dim pActiveView As IActiveView
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pTopologicalOperator As ITopologicalOperator
        Dim pElement As IElement
        Dim pElementProps As IElementProperties
        Dim pEnvelope As IEnvelope
        Dim pFillSymbol As IFillSymbol
        Dim pMap As IMap
        Dim pMxDocument As IMxDocument = Nothing
        Dim pScreenDisplay As IScreenDisplay
        Dim pFillShapeElement As IFillShapeElement
        Try
            If pPolygon Is Nothing Then Exit Sub
            ' The envelope is taken before Simplify can change the polygon, and that envelope
            ' bounds the refresh.
            pEnvelope = pPolygon.Envelope
            pFillSymbol = ET_CreateDrawSymbol(9068)
            Dim gxApplication As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication
            pMxDocument = gxApplication.Document
            pActiveView = pMxDocument.FocusMap
            pMap = pMxDocument.FocusMap
            pGraphicsContainer = pMxDocument.FocusMap
            pTopologicalOperator = pPolygon
            ' Simplify works on the caller's polygon object itself, not on a copy, so the caller
            ' sees the simplified geometry after the call.
            pTopologicalOperator.Simplify()
            pFillShapeElement = New PolygonElement
            pFillShapeElement.Symbol = pFillSymbol
            pElement = pFillShapeElement
            pElement.Geometry = pPolygon
            pElementProps = pFillShapeElement
            pElementProps.Name = sName
            pGraphicsContainer.AddElement(pElement, 0)
            pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewBackground, Nothing, pEnvelope)
        Catch e As System.Exception
            MsgBox(Err.Description & "")
        Finally
            ET_ReleaseObject(pMxDocument)
            ' Setting pPolygon to Nothing clears only this ByVal parameter; the caller's variable
            ' still refers to the polygon.
            pActiveView = Nothing : pScreenDisplay = Nothing : pFillSymbol = Nothing : pPolygon = Nothing : pGraphicsContainer = Nothing : pElement = Nothing : pFillShapeElement = Nothing : pEnvelope = Nothing
            pElementProps = Nothing
        End Try
    End Sub
#End Region

#Region "Sub ET_DrawPolylineGraphic(ByVal pPl As IPolyline, Optional ByVal sName As String = "")"
    ''' <summary>
    ''' Polyline form of ET_DrawPointGraphic, using a line symbol from ET_CreateDrawSymbol and a
    ''' LineElement; the envelope of pPl bounds the refresh.
    ''' </summary>
    Public Sub ET_DrawPolylineGraphic(ByVal pPl As IPolyline, Optional ByVal sName As String = "")
        Dim Moncao As Long
        Dim pActiveView As IActiveView
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pElement As IElement
        Dim pElementProps As IElementProperties
        Dim pEnvelope As IEnvelope
        Dim pLineSymbol As ILineSymbol
        Dim pMap As IMap
        Dim pMxDocument As IMxDocument = Nothing
        Dim pScreenDisplay As IScreenDisplay
        Dim pLineElement As ILineElement
        Try
            If pPl Is Nothing Then Exit Sub
            pLineSymbol = ET_CreateDrawSymbol(9083)
            pEnvelope = pPl.Envelope
            Dim gxApplication As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication
            pMxDocument = gxApplication.Document
            pActiveView = pMxDocument.FocusMap
            pMap = pMxDocument.FocusMap
            pGraphicsContainer = pMxDocument.FocusMap
            pLineElement = New LineElement
            pLineElement.Symbol = pLineSymbol
            pElement = pLineElement
            pElement.Geometry = pPl
            pElementProps = pLineElement
            pElementProps.Name = sName
            pGraphicsContainer.AddElement(pElement, 0)
            pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewBackground, Nothing, pEnvelope)
        Catch ex As Exception
            MsgBox(Err.Description & "" & Moncao)
        Finally
            ET_ReleaseObject(pMxDocument)
            pActiveView = Nothing : pScreenDisplay = Nothing : pGraphicsContainer = Nothing : pElement = Nothing : pLineElement = Nothing : pEnvelope = Nothing : pElementProps = Nothing
        End Try
    End Sub
#End Region

#Region "Sub ET_DeleteGraphicElements(ByVal sElName As String, ByVal pMap As IMap, Optional ByVal bLast As Boolean = False)"
    ''' <summary>
    ''' Removes from pMap's graphics container the elements whose name equals sElName, then redraws
    ''' the graphics phase over the area those elements covered.
    ''' </summary>
    Public Sub ET_DeleteGraphicElements(ByVal sElName As String, ByVal pMap As IMap, Optional ByVal bLast As Boolean = False)
        Dim bEx As Boolean
        Dim i As Long
        Dim pActiveView As IActiveView
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pElement As IElement
        Dim pElementProps As IElementProperties
        Dim pEnv As IEnvelope

        Try
            pGraphicsContainer = pMap
            pActiveView = pMap
            pGraphicsContainer.Reset()
            pElement = pGraphicsContainer.Next
            pGraphicsContainer.Reset()
            pElement = pGraphicsContainer.Next
            ' pEnv starts as a new envelope and grows by Union with each deleted element's
            ' envelope, so the final refresh area contains every removed element.
            pEnv = New ESRI.ArcGIS.Geometry.Envelope
            i = 0
            bEx = False
            Do While Not pElement Is Nothing
                i = i + 1
                pElementProps = pElement
                ' The match is on the whole name: elements with other names, or with names that
                ' only contain sElName, are left in place.
                Select Case pElementProps.Name
                    Case sElName
                        ' With bLast True, the bEx flag stops deletion after the first match met
                        ' in container order. For elements named A, B, A and sElName A, bLast
                        ' False removes both A elements, while bLast True removes only the first.
                        If bLast Then
                            If Not bEx Then
                                pEnv.Union(pElement.Geometry.Envelope)
                                pGraphicsContainer.DeleteElement(pElement)
                                bEx = True
                            End If
                        Else
                            pEnv.Union(pElement.Geometry.Envelope)
                            pGraphicsContainer.DeleteElement(pElement)
                        End If
                End Select
                pElement = pGraphicsContainer.Next
            Loop
            ' Only the graphics phase is redrawn, and only inside pEnv.
            pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)

        Catch
            ' The routine name is appended to the message, and the error is not passed on.
            MsgBox(Err.Description & "ET_DeleteGraphicElements")
        Finally
            pActiveView = Nothing : pGraphicsContainer = Nothing : pElement = Nothing : pEnv = Nothing : pElementProps = Nothing
        End Try
    End Sub
#End Region

#Region "Sub ETS_DrawPl(ByVal pPl As IPolyline, ByVal sName As String, Optional ByVal bDelete As Boolean = False, Optional ByVal sColor As String = ""Red"", Optional ByVal iWidth As Integer = 1, Optional ByVal iLineStyle As Integer = 0)"
    ''' <summary>
    ''' Adds a polyline element named sName with a line symbol built from sColor, iWidth and
    ''' iLineStyle. With bDelete True, every element already named sName is removed first, so
    ''' repeated calls replace the line instead of stacking copies.
    ''' </summary>
    Public Sub ETS_DrawPl(ByVal pPl As IPolyline, ByVal sName As String, Optional ByVal bDelete As Boolean = False, Optional ByVal sColor As String = "Red", Optional ByVal iWidth As Integer = 1, Optional ByVal iLineStyle As Integer = 0)
        Dim pActiveView As IActiveView
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pElement As IElement
        Dim pElementProps As IElementProperties
        Dim pEnv As IEnvelope
        Dim pFillSymbol As ISimpleFillSymbol
        Dim pMap As IMap
        Dim pMxDocument As IMxDocument = Nothing
        Dim pLineElement As ILineElement
        Dim pRgbColor As IRgbColor
        Dim pScreenDisplay As IScreenDisplay
        Try
            pRgbColor = New RgbColor
            ' Only the listed names set a colour. Any other value gives black.
            Select Case sColor
                ' For example, sColor "Red" gives 255, 0, 0, while "Blue" matches no Case and
                ' gives black.
                Case "红色", "Red"
                    pRgbColor.Red = 255
                    pRgbColor.Green = 0
                    pRgbColor.Blue = 0
                Case "绿色"
                    pRgbColor.Red = 0
                    pRgbColor.Green = 255
                    pRgbColor.Blue = 0
                Case "蓝色"
                    pRgbColor.Red = 0
                    pRgbColor.Green = 0
                    pRgbColor.Blue = 255
                Case Else
                    pRgbColor.Red = 0
                    pRgbColor.Green = 0
                    pRgbColor.Blue = 0
            End Select

            ' Simple line symbol
            Dim pSimpleLineSymbol As ISimpleLineSymbol = New SimpleLineSymbol
            pSimpleLineSymbol.Color = pRgbColor
            pSimpleLineSymbol.Style = CType(iLineStyle, esriSimpleLineStyle)  '0 - 实线,1 - 虚线, 2 - 小点
            pSimpleLineSymbol.Width = iWidth

            Dim gxApplication As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication
            pMxDocument = gxApplication.Document
            pActiveView = pMxDocument.FocusMap
            pMap = pMxDocument.FocusMap
            pGraphicsContainer = pMxDocument.FocusMap
            ' The document and container are fetched before this check, so a Nothing polyline
            ' still leaves through the Finally, and no old elements are deleted.
            If pPl Is Nothing Then Exit Sub
            ' bLast is left False, so every same-named element is removed;
            ' ET_DeleteGraphicElements refreshes its own area before the new element is added.
            If bDelete = True Then ET_DeleteGraphicElements(sName, pMap)
            ' Unlike the other element methods, the refresh area here is the whole current view
            ' extent, not the line's envelope.
            pEnv = pActiveView.Extent
            pLineElement = New LineElement
            pLineElement.Symbol = pSimpleLineSymbol
            pElement = pLineElement
            pElement.Geometry = pPl
            pElementProps = pLineElement
            pElementProps.Name = sName
            pGraphicsContainer.AddElement(pElement, 0)
            pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewBackground, Nothing, pEnv)
        Catch ex As Exception
            MsgBox(Err.Description & "")
        Finally
            ET_ReleaseObject(pMxDocument)
            pActiveView = Nothing : pScreenDisplay = Nothing : pFillSymbol = Nothing : pRgbColor = Nothing : pGraphicsContainer = Nothing : pElement = Nothing : pLineElement = Nothing : pEnv = Nothing : pElementProps = Nothing
        End Try
    End Sub
#End Region

#Region "Sub ET_FlashGeometry(ByVal pDisplay As IAppDisplay, ByVal pShape As IGeometry, ByVal lTimes As Long)"

    ''' <summary>
    ''' Flashes a polyline, point or multipoint on pDisplay by drawing it 3 * lTimes times with a 50
    ''' ms pause after each draw. It then invalidates the area around the shape so the display
    ''' redraws over the flash.
    ''' </summary>
    Public Sub ETFlashGeometry(ByVal pDisplay As ESRI.ArcGIS.Display.IAppDisplay, ByVal pShape As IGeometry, ByVal lTimes As Long)
        Try
            ' Make sure the input parameters are valid
            If (Not pShape Is Nothing) Then

                Dim bEmptyGeom As Boolean
                bEmptyGeom = pShape.IsEmpty
                If (bEmptyGeom) Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            ' Define a symbol that is used to flash the geometry
            Dim symbol As ISymbol
            ' Polygons and every other geometry type leave here without drawing, because no symbol
            ' is chosen for them.
            Select Case pShape.GeometryType

                Case esriGeometryType.esriGeometryPolyline
                    symbol = CType(ET_CreateLineSymbol(0, 128, 0, 4), ISymbol)
                Case esriGeometryType.esriGeometryPoint, esriGeometryType.esriGeometryMultipoint
                    symbol = CType(ET_CreateMarkerSymbol(0, 128, 0, 12), ISymbol)
                Case Else
                    Exit Sub
            End Select

            ' Prepare the display for flashing the geometry
            Dim appDisplay As IAppDisplay = pDisplay
            Dim previousCache As Short
            ' The current cache is saved so the Finally can restore it and the final Invalidate
            ' can target it.
            previousCache = appDisplay.ActiveCache
            appDisplay.ActiveCache = ESRI.ArcGIS.Display.esriScreenCache.esriNoScreenCache
            appDisplay.StartDrawing(0, ESRI.ArcGIS.Display.esriScreenCache.esriNoScreenCache)
            Try
                appDisplay.SetSymbol(symbol)

                ' Flash the geometry
                For j As Long = 0 To 3 * lTimes - 1
                    ' Draw the geometry
                    Select Case pShape.GeometryType
                        Case esriGeometryType.esriGeometryPoint
                            appDisplay.DrawPoint(pShape)
                        Case esriGeometryType.esriGeometryMultipoint
                            appDisplay.DrawMultipoint(pShape)
                        Case esriGeometryType.esriGeometryPolyline
                            appDisplay.DrawPolyline(pShape)
                    End Select


                    ' The sleep blocks the calling thread. For lTimes = 2 the loop draws 6 times
                    ' and sleeps about 300 ms in total; an lTimes of 0 or less gives no
                    ' iterations.
                    Threading.Thread.Sleep(50)
                Next
            Finally
                ' Ends drawing and restores the saved cache even if a draw call fails.
                appDisplay.FinishDrawing()
                appDisplay.ActiveCache = previousCache
            End Try

            Dim pEnv As IEnvelope
            pEnv = pShape.Envelope
            Dim bEmptyEnv As Boolean
            bEmptyEnv = pEnv.IsEmpty
            If (bEmptyEnv) Then
                Exit Sub
            End If
            ' Expand with asRatio True scales the envelope by 2 about its centre, so the
            ' invalidated area is twice the shape's width and height, leaving a margin around the
            ' geometry.
            pEnv.Expand((2), (2), True)
            ' Marks that area for redraw in the saved cache, so the flashed drawing is replaced
            ' when the display repaints.
            pDisplay.Invalidate(pEnv, True, previousCache)
        Catch
            ' Rethrows unchanged; if drawing had started, the inner Finally has already ended it
            ' and restored the cache.
            Throw
        End Try
    End Sub

#End Region

End Module
End Namespace
