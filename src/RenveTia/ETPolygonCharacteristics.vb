' Adds an ArcMap tool that reports the shape characteristics of the polygon under a mouse click.
' OnClick, or the S key in OnKeyUp, runs SelectIdentLayer, which validates the configured identify
' layer or asks the user for another one. It then recreates the shared AppState.infoWindow form.
' On each mouse press, OnMouseDown builds a search envelope around the click in the layer's
' spatial reference and calls CloseWindow, which makes sure the form exists and is shown. It then
' calls FindObject, which takes the first polygon found, draws it and fills rows 0–9 of the form's
' gridPolygon; when the class's edit flag is set, ET_GetPCDopInfo also fills rows 10–18. The view,
' transformation, screen display and status bar are cached in fields shared between these
' handlers.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports System.Drawing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports GeometryTools

Namespace RenveTia
''' <summary>
''' The ProgId and the three GUIDs below are how ArcMap finds this tool through COM.
''' </summary>
<System.Runtime.InteropServices.ProgId("RenveTia.ETPolygonCharacteristics")> _
<ComClass(ETPolygonCharacteristics.ClassId, ETPolygonCharacteristics.InterfaceId, ETPolygonCharacteristics.EventsId)> _
Public NotInheritable Class ETPolygonCharacteristics
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

    ' ВАЖНО ВАЖНО ВАЖНО
    ' Ни в коем случае не менять идентификаторы COM-объектов!
    Public Const ClassId As String = "94be3235-016e-4f37-828d-2defe3813d56"
    ''' <summary>
    ''' The interface and events GUIDs complete the ComClass triple.
    ''' </summary>
    Public Const InterfaceId As String = "cdb1a058-73a3-4735-b32e-d1aaf8df309e"
    Public Const EventsId As String = "e5cc37a7-bfdb-4596-8aaf-17b1b405b8ab"
    ' Переменные для редактирования
    Dim pEditor As IEditor

#Region "COM Регистрация"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and adds the tool's GUID to the ArcMap commands
    ''' category.
    ''' </summary>
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Требуется для регистрации макросов или панелей инструментов!
        ArcGISCategoryRegistration(registerType)
    End Sub
    ''' <summary>
    ''' Mirror of RegisterFunction, run on COM unregistration, so the category entry is removed
    ''' together with the class.
    ''' </summary>
    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Требуется для регистрации макросов или панелей инструментов!
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The resource text is a format string into which the type's GUID is substituted to build
        ' the category key.
        Dim regKey As String = String.Format(EmbeddedResources.GetText(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds the same key as registration, so unregistering removes exactly the entry that was
        ' added.
        Dim regKey As String = String.Format(EmbeddedResources.GetText(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' Sets the BaseTool caption, message, tooltip, name, help and bitmap fields before ArcMap
    ''' calls OnCreate.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Элементы следующей строки копируются в метод Arcgis OnCreate этой команды 
        ' Дальнейшие действия относительно своей команды пользователь выполняет в методе OnCreate!!!
        m_category = EmbeddedResources.GetText(71)                          'обозначение подменю (можно задать пустую строку,"")
        ' Caption, message and tooltip all use the same resource text, 72428, which FindObject and
        ' SelectIdentLayer also use as the form title.
        m_caption = EmbeddedResources.GetText(72428)                          ' Название инструмента
        m_message = EmbeddedResources.GetText(72428)
        m_toolTip = EmbeddedResources.GetText(72428)
        m_name = EmbeddedResources.GetText(72475)    ' Должно быть уникальным
        m_helpID = 1170
        m_helpFile = AppState.helpFile
        m_bitmap = ToolImages.PgChar1

        ' If the embedded cursor bytes cannot be read, the exception is swallowed and m_cursor
        ' stays unset.
        Try
            Dim Cur As MemoryStream = New MemoryStream(ToolImages.cursorIdentifyM)
            m_cursor = New System.Windows.Forms.Cursor(Cur)
        Catch ErrExc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Editor and map objects held WithEvents, so they can raise events into this class while
    ''' assigned.
    ''' </summary>
    Dim WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

    Dim WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    ''' <summary>
    ''' Active view, display transformation and screen display, refreshed by OnClick and by the S
    ''' key in OnKeyUp.
    ''' </summary>
    Dim pVie As IActiveView
    Dim pTr As IDisplayTransformation
    Dim pScr As IScreenDisplay
    Dim SLayer As Integer
    Dim NowFlash As Integer
    Dim FindFC As Boolean
    Dim pt As IPoint
    Private msText As ESRI.ArcGIS.Framework.IStatusBar
    Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope

    ''' <summary>
    ''' Reset to zero and False on each OnClick or S key press.
    ''' </summary>
    Dim SearchFCid As Long
    Dim pPt1 As IPoint
    Dim tbPolygoneOpen As Boolean

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            LookupTables.RegVerInt()
            ' Adds twice entry 5, entry 2, entry 9 and twice entry 8 of LookupTables.SymbolIndexes
            ' after RegVerInt runs.
            Dim vvt As Integer = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
            Dim v51 As Integer = 28
            ' If that sum is not exactly 28, the tool is disabled and the hook is never stored.
            If vvt <> v51 Then m_enabled = False : Exit Sub

            If Not hook Is Nothing Then
                ' The tool only works inside ArcMap: a hook that is not an IMxApplication disables
                ' it. A Nothing hook leaves m_enabled unchanged.
                Dim pMxApplication As IMxApplication = TryCast(hook, IMxApplication)
                If pMxApplication Is Nothing Then
                    Me.m_enabled = False
                Else
                    ' Stores the hook in AppState; every later handler reads the application from
                    ' there, so none of them can run before this line.
                    AppState.hostApplication = hook

                    pPt1 = New PointClass

                End If
            End If
        Catch   ' Ошибка
            ' Any failure during setup is reported in a message box titled with the resource-71
            ' text, and the tool stays in whatever enabled state it had reached.
            Dim v = MsgBox(Err.Description, 0&, EmbeddedResources.GetText(71))
        End Try
    End Sub

    ''' <summary>
    ''' Caches the focus map's display objects, then validates or asks for the identify layer
    ''' through SelectIdentLayer.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim Application As IApplication = AppState.hostApplication
        Dim pDoc As IMxDocument = Application.Document

        Try
            pVie = pDoc.FocusMap
            pTr = pVie.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = pDoc.FocusMap
            pScr = pVie.ScreenDisplay
            msText = Application.StatusBar
            SearchFCid = 0
            tbPolygoneOpen = False
            Dim pEnv As IEnvelope = pVie.Extent
            ' Looks up the layer named in the saved settings; a Nothing result makes
            ' SelectIdentLayer prompt for a layer.
            Dim pFLayer As IFeatureLayer = LayerTools.ETIdentLayer((SettingsModule.Settings.IdentifyLayer))
            SelectIdentLayer(pDoc, pFLayer, pEnv)
        Catch
        Finally
            ComHelper.ET_ReleaseObject(pDoc)
        End Try
    End Sub

    ''' <summary>
    ''' Closing the shared info form when another tool becomes active; it returns True even if Close
    ''' throws, so the tool can always be switched off.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        Try

            If Not AppState.infoWindow Is Nothing Then
                AppState.infoWindow.Close()
            End If
            Return True
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Identifies the polygon under a click: it checks the layer, builds a search envelope and
    ''' hands off to CloseWindow and then FindObject.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim gLayer As IFeatureLayer
        Dim pPoint As IPoint
        Dim Dist As Double
        Dim FCc As Integer

        Try
            Dim Application As IApplication = AppState.hostApplication
            pDoc = Application.Document
            pMap = pDoc.FocusMap
            pVie = pDoc.FocusMap
            Dim pEnv As IEnvelope = pVie.Extent

            Dim pFLayer As IFeatureLayer = LayerTools.ETIdentLayer(SettingsModule.Settings.IdentifyLayer)
            gLayer = pFLayer
            ' With no valid identify layer, a click opens the layer prompt instead of searching.
            If gLayer Is Nothing Then
                SelectIdentLayer(pDoc, pFLayer, pEnv)
                Exit Sub
            End If


            pPoint = pVie.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            Dim pFC As IFeatureClass
            pFC = gLayer.FeatureClass
            FCc = pFC.FeatureCount(Nothing)
            ' Unless ETTestShapeModProter returns True, feature classes with 100 or more features
            ' show a message and the click is ignored.
            If Not AccessValidator.ETTestShapeModProter(AccessValidator.ET_SELPROT()) Then If FCc >= 100 Then _
                MsgBox(EmbeddedResources.GetText(11147), MsgBoxStyle.OkOnly, Nothing) : Exit Sub

            ' Must run before FindObject, which writes straight into
            ' AppState.infoWindow.gridPolygon and would fail if the form did not exist yet.
            CloseWindow(pPoint)

            Dim Dataset As IGeoDataset

            Dataset = gLayer

            Dim pSRGraph As ISpatialReference
            pSRGraph = Dataset.SpatialReference

            Dist = pDoc.SearchTolerance

            Dim pGeo As IGeometry
            Dim pEnv2 As IEnvelope
            Dim pSRMap As ISpatialReference
            pSRMap = pMap.SpatialReference
            pGeo = pPoint
            pEnv2 = pGeo.Envelope
            ' The expansion is additive on each side, so a tolerance of 5 around the point (100,
            ' 200) gives an envelope from 95 to 105 in X and from 195 to 205 in Y. It is done
            ' before projecting, so the tolerance is in map units.
            pEnv2.Expand(Dist, Dist, False)
            pPoint.SpatialReference = pSRMap
            ' The point and envelope are first stamped with the map's spatial reference and then
            ' projected into the layer's, so the search matches the layer's coordinates.
            pPoint.Project(pSRGraph)
            pEnv2.SpatialReference = pSRMap
            pEnv2.Project(pSRGraph)

            FindObject(pPoint, pEnv2, pFC, pSRGraph, pFC)

        Catch ex As Exception
            ' Reports error number, description and source joined with resource texts; pDoc is
            ' released in Finally either way.
            Dim v = MsgBox(EmbeddedResources.GetText(339) & Err.Number & EmbeddedResources.GetText(352) & Err.Description + EmbeddedResources.GetText(357) + Err.Source + EmbeddedResources.GetText(72281), 0&, Nothing)
        Finally
            ComHelper.ET_ReleaseObject(pDoc)
        End Try
    End Sub
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

        Catch ex As Exception
            Dim v = MsgBox(EmbeddedResources.GetText(339) & Err.Number & EmbeddedResources.GetText(352) & Err.Description & EmbeddedResources.GetText(357) & Err.Source & EmbeddedResources.GetText(443), 0&, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Looks for a graphic tagged with resource text 72374, the same text FindObject passes to
    ''' ET_DrawPolygonGraphic. If one is found, it is switched off and the view is redrawn.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim Application As IApplication = Nothing
        Dim pDoc As IMxDocument = Nothing
        Try
            Application = AppState.hostApplication
            pDoc = Application.Document

            Dim pMap As IMap = pDoc.FocusMap
            Dim pView As IActiveView = pDoc.ActiveView
            Dim sngWin As Long
            sngWin = GraphicsDrawer.ET_FindSnglclkWin(EmbeddedResources.GetText(72374), EmbeddedResources.GetText(38734), EmbeddedResources.GetText(38615))
            If sngWin > 0 Then
                Dim snglOff As Boolean = GraphicsDrawer.ET_SnglClkOff()
                pView.Refresh()
            End If

        Catch
        Finally
            ComHelper.ET_ReleaseObject(pDoc)
        End Try

    End Sub
    ''' <summary>
    ''' Key code 83, the S key, re-caches the display objects like OnClick. It passes Nothing as the
    ''' layer, so SelectIdentLayer always prompts for a new identify layer, and then closes the info
    ''' form.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim Application As IApplication = AppState.hostApplication
        Dim pDoc As IMxDocument = Application.Document

        Try
            Select Case keyCode
                Case 83 ' S
                    pVie = pDoc.FocusMap
                    pTr = pVie.ScreenDisplay.DisplayTransformation
                    m_pActiveViewEvents = pDoc.FocusMap
                    pScr = pVie.ScreenDisplay
                    msText = Application.StatusBar
                    SearchFCid = 0
                    tbPolygoneOpen = False
                    Dim pEnv As IEnvelope = pVie.Extent
                    SelectIdentLayer(pDoc, Nothing, pEnv)
                    If Not AppState.infoWindow Is Nothing Then
                        AppState.infoWindow.Close()
                    End If
            End Select
        Catch
        Finally
            ComHelper.ET_ReleaseObject(pDoc)
        End Try
    End Sub
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Try

        Catch ex As Exception
        Finally

        End Try
    End Sub
    Public Overrides Sub OnDblClick()

    End Sub

    ''' <summary>
    ''' Ensures AppState.infoWindow holds a live IdentifyForm and shows it only when it is new,
    ''' disposed or hidden. An already visible form is left as it is, so its document, display and
    ''' subject point are not reset.
    ''' </summary>
    Private Sub CloseWindow(ByVal pSubjectPoint As IPoint)
        AppState.ET_Mess = EmbeddedResources.GetText(72415)
        Dim fire As Boolean
        Dim Application As IApplication = AppState.hostApplication
        Dim pDoc As IMxDocument = Application.Document
        Try
            If AppState.infoWindow Is Nothing Then
                AppState.infoWindow = New IdentifyForm
                fire = True
            Else
                If AppState.infoWindow.IsDisposed Then
                    AppState.infoWindow = New IdentifyForm : fire = True
                Else
                    ' A form that exists but is hidden is shown again and gets the current click
                    ' point as SubjectPoint.
                    If AppState.infoWindow.Visible Then fire = False Else fire = True
                End If
            End If
            If fire Then
                With AppState.infoWindow
                    .MxDocument = pDoc
                    .ScreenDisplay = AppState.hostApplication.Display
                    .SubjectPoint = pSubjectPoint
                    .Show()
                End With
            End If
        Catch
            ' pDoc is released only when an exception occurs.
            ComHelper.ET_ReleaseObject(pDoc)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first feature returned inside the search envelope, draws its polygon and writes
    ''' its measures into gridPolygon rows 0–9. When there is no feature, the info form is closed.
    ''' </summary>
    Private Sub FindObject(ByVal ClickPoint As IPoint, ByVal envSearchWind As IEnvelope, _
    ByVal FeatureClassMain As IFeatureClass, ByVal CoordinateSystem As ISpatialReference, _
    ByVal FClass As IFeatureClass)
        Dim d As Double = 0#
        Dim di As Double = 0
        Try

            ' Read before searching; it decides below whether the extra boundary statistics of
            ' ET_GetPCDopInfo are added.
            Dim ChangeFlag As Boolean = LayerTools.ET_GetEditFlag(FeatureClassMain)

            Dim pFeatureCursor As IFeatureCursor
            pFeatureCursor = LayerTools.ET_SearchFeatureCursor(envSearchWind, FeatureClassMain, CoordinateSystem, EmbeddedResources.GetText(266), EmbeddedResources.GetText(474))
            ' Only the first feature is used, and the cursor is released straight away, so
            ' overlapping polygons after the first are ignored.
            Dim pFeature As IFeature = pFeatureCursor.NextFeature
            ComHelper.ET_ReleaseObject(pFeatureCursor)
            Dim pPolygon, poly As IPolygon
            If Not pFeature Is Nothing Then
                pPolygon = pFeature.Shape
                GraphicsDrawer.ET_DrawPolygonGraphic(pPolygon, EmbeddedResources.GetText(72374))
                ' d and di start at zero and are shown in rows 2 and 3 after this call.
                poly = GeometryHelpers.cGTCur(pPolygon, EmbeddedResources.GetText(18149), d, di)
                Dim RectLong As Double = SegmentHelpers.ClGetLongestSide(pPolygon)
                Dim RectShort As Double = SegmentHelpers.ClGetShortestSide(pPolygon)
                Dim RectArea As Double = CType(pPolygon, IArea).Area

                Dim pPColl As IGeometryCollection = pPolygon
                Dim isRect As Boolean = SegmentHelpers.IsRectangle(pPolygon)

                Dim xMi As Integer = 0
                Dim xMa As Integer = 0
                ' xMi and xMa start at zero and are read after ClIsCorrect for rows 6 and 7.
                Dim isCorrect As Boolean = SegmentHelpers.ClIsCorrect(pPolygon, xMi, xMa)

                With AppState.infoWindow
                    .Text = EmbeddedResources.GetText(72428)
                    With .gridPolygon
                        ' Row order is fixed: 0 OID, 1 area, 2 d, 3 di, 4 longest side, 5 shortest
                        ' side, 6 xMi, 7 xMa, 8 ClMoIner, 9 rectangle flag. The form's grid must
                        ' already have these rows.
                        .Rows.Item(0).Cells(1).Value = pFeature.OID.ToString
                        .Rows.Item(1).Cells(1).Value = FormatNumber(RectArea, 4)
                        .Rows.Item(2).Cells(1).Value = FormatNumber(d, 4)
                        .Rows.Item(3).Cells(1).Value = FormatNumber(di, 4)
                        .Rows.Item(4).Cells(1).Value = FormatNumber(RectLong, 4)
                        .Rows.Item(5).Cells(1).Value = FormatNumber(RectShort, 4)
                        .Rows.Item(6).Cells(1).Value = xMi
                        .Rows.Item(7).Cells(1).Value = xMa
                        .Rows.Item(8).Cells(1).Value = SegmentHelpers.ClMoIner(pPolygon)
                        .Rows.Item(9).Cells(1).Value = isRect.ToString

                    End With
                End With
                If ChangeFlag Then ET_GetPCDopInfo(pPolygon)
                Dim vnR As Boolean = AppState.infoWindow.gridPolygon.RefreshEdit
            Else
                AppState.infoWindow.Close()
            End If
        Catch
            ' Any failure while searching or filling rows is reported with the error description
            ' plus the resource-500 text.
            Dim v = MsgBox(Err.Description & EmbeddedResources.GetText(500), 0&, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Walks each segment of the polygon boundary and sorts segments by the sign of dY from
    ''' ClGetSegmentProperties. It sums lengths, Uh and dX separately for positive and negative dY,
    ''' tracks Z extremes, and writes the results into gridPolygon rows 10–18.
    ''' </summary>
    Private Sub ET_GetPCDopInfo(ByVal pP As IPolygon)
        Dim ClMaxAngle, ClMINAn, lL, lS, afR As Double
        ' A Z equal to 999999999 is a marker: that vertex is left out of the Z extremes, and any
        ' segment touching it is left out of all sums.
        Dim w1 As Double = 999999999.0
        Dim cOG As Double
        Dim sumL As Double
        Dim sumUh As Double
        Dim sumDX As Double
        Dim sumDY As Double
        Dim LenS, Uh, dX, dY As Double
        Dim UmaxSum As Double
        Dim UminSum As Double
        Dim lP As Double

        Dim cL As Double
        Dim pPol As IPolycurve
        Dim tp As ITopologicalOperator
        tp = pP

        Dim pLine As IPolyline

        pLine = tp.Boundary
        pPol = pLine
        ' 4·atan(1) equals π; it converts radians to degrees below.
        Dim ccPi As Double = 4 * Math.Atan(1)
        Try
            If pPol.Length > 0 Then
                ClMaxAngle = 0
                ClMINAn = 0
                UmaxSum = 0
                UminSum = 0
                cL = 0
                sumDY = 0
                sumL = 0
                sumDX = 0
                sumUh = 0
                lL = 0
                lS = 0

                lP = pPol.Length
                ' LenRight and LenLeft start far outside any real Z and become the largest and
                ' smallest non-marker Z. For vertex Z values of 10, 15 and 999999999, they end as
                ' 15 and 10.
                Dim LenRight As Double = -9999999999999.0
                Dim LenLeft As Double = 9999999999999.0
                Dim pSc As ISegmentCollection
                pSc = pPol
                For i = 0 To pSc.SegmentCount - 1
                    Dim pSeg As ISegment = pSc.Segment(i)
                    ' Zero-length segments are skipped entirely.
                    If pSeg.Length > 0 Then


                        Dim bLo As Boolean = True

                        If pSeg.FromPoint.Z = w1 Or pSeg.ToPoint.Z = w1 Then bLo = False
                        If Not pSeg.FromPoint.Z = w1 Then
                            If pSeg.FromPoint.Z > LenRight Then LenRight = pSeg.FromPoint.Z
                            If pSeg.FromPoint.Z < LenLeft Then LenLeft = pSeg.FromPoint.Z
                        End If
                        If Not pSeg.ToPoint.Z = w1 Then
                            If pSeg.ToPoint.Z > LenRight Then LenRight = pSeg.ToPoint.Z
                            If pSeg.ToPoint.Z < LenLeft Then LenLeft = pSeg.ToPoint.Z
                        End If

                        Dim pPl As IPolyline
                        ' Each segment is wrapped in its own one-segment polyline, because
                        ' ClGetSegmentProperties takes a polyline.
                        pPl = New PolylineClass
                        Dim pSCSt As ISegmentCollection
                        pSCSt = pPl
                        pSCSt.AddSegment(pSeg)
                        LenS = pSeg.Length
                        If bLo Then
                            Dim Uh1 As Boolean = SegmentHelpers.ClGetSegmentProperties(pPl, dY, Uh, dX)
                            ' Segments with positive dY add to lL, sumDY, sumDX and ClMaxAngle;
                            ' negative dY adds to lS, sumL, sumUh and ClMINAn by absolute value.
                            ' dY of exactly zero adds only to cL.
                            If dY > 0 Then
                                lL = lL + LenS
                                sumDY = sumDY + Uh
                                sumDX = sumDX + dX
                                UmaxSum = UmaxSum + dY * LenS
                                If dY > ClMaxAngle Then ClMaxAngle = dY
                            Else
                                If dY < 0 Then
                                    lS = lS + LenS
                                    sumL = sumL + Uh
                                    sumUh = sumUh + Math.Abs(dX)
                                    UminSum = UminSum + Math.Abs(dY) * LenS
                                    If Math.Abs(dY) > ClMINAn Then ClMINAn = Math.Abs(dY)
                                End If
                            End If
                            cL = cL + Uh
                        End If

                    End If
                Next

                If sumDY > 0 Then
                    ' Length-weighted mean in degrees: if sumDX is 1 and lL is 1, atan(1) gives
                    ' 45. The check is on sumDY, not lL, so a zero lL with a positive sumDY would
                    ' still divide.
                    cOG = Math.Atan(sumDX / lL) * 360 / (2 * ccPi)
                Else : cOG = 0
                End If
                If sumL > 0 Then
                    ' Same conversion for the negative-dY group; afR stays 0 when sumL is not
                    ' positive.
                    afR = Math.Atan(sumUh / lS) * 360 / (2 * ccPi)
                Else
                    afR = 0
                End If

                ' Rows 10–18 hold cL, highest Z, lowest Z, sumDY, sumL, maximum dY, maximum
                ' absolute negative dY, cOG and afR. When the boundary has zero length, these rows
                ' are left unchanged.
                With AppState.infoWindow.gridPolygon
                    .Rows(10).Cells(1).Value = FormatNumber(cL, 6)
                    .Rows(11).Cells(1).Value = FormatNumber(LenRight, 6)
                    .Rows(12).Cells(1).Value = FormatNumber(LenLeft, 6)
                    .Rows(13).Cells(1).Value = FormatNumber(sumDY, 6)
                    .Rows(14).Cells(1).Value = FormatNumber(sumL, 6)
                    .Rows(15).Cells(1).Value = FormatNumber(ClMaxAngle, 6)
                    .Rows(16).Cells(1).Value = FormatNumber(ClMINAn, 6)
                    .Rows(17).Cells(1).Value = FormatNumber(cOG, 6)
                    .Rows(18).Cells(1).Value = FormatNumber(afR, 6)

                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks that the layer exists, has the field named by resource 1992 and is visible. When any
    ''' check fails, it asks for a layer through InputDialog2, saves the answer and returns without
    ''' creating a form.
    ''' </summary>
    Private Sub SelectIdentLayer(ByVal pDoc As IMxDocument, ByVal pFLayer As IFeatureLayer, ByVal pEnv As IEnvelope)
        Try
            If pFLayer Is Nothing Then
                Dim AddObject As New InputDialog2
                Dim FirstFC As String
                FirstFC = AddObject.getModalResult(EmbeddedResources.GetText(72428), EmbeddedResources.GetText(4005), EmbeddedResources.GetText(4005), pEnv, EmbeddedResources.GetText(9068), False, False, True)
                ' An empty answer stores the default resource-4005 text as the layer name. The
                ' settings are saved at once, so the next click uses the new name.
                If Len(FirstFC) > 0 Then SettingsModule.Settings.IdentifyLayer = FirstFC Else SettingsModule.Settings.IdentifyLayer = EmbeddedResources.GetText(4005)
                SettingsModule.Settings.Save()
                Exit Sub
            End If
            If Not LayerTools.ET_HasField(EmbeddedResources.GetText(1992), pFLayer) Then
                Dim AddObject As New InputDialog2
                Dim FirstFC As String
                FirstFC = AddObject.getModalResult(EmbeddedResources.GetText(72428), EmbeddedResources.GetText(4005), EmbeddedResources.GetText(4005), pEnv, EmbeddedResources.GetText(9068), False, False, True)
                If Len(FirstFC) > 0 Then SettingsModule.Settings.IdentifyLayer = FirstFC Else SettingsModule.Settings.IdentifyLayer = EmbeddedResources.GetText(4005)
                SettingsModule.Settings.Save()
                Exit Sub

            End If

            If Not pFLayer.Visible Then
                Dim AddObject As New InputDialog2
                Dim FirstFC As String
                FirstFC = AddObject.getModalResult(EmbeddedResources.GetText(72428), EmbeddedResources.GetText(4005), EmbeddedResources.GetText(4005), pEnv, EmbeddedResources.GetText(9068), False, False, True)
                If Len(FirstFC) > 0 Then SettingsModule.Settings.IdentifyLayer = FirstFC Else SettingsModule.Settings.IdentifyLayer = EmbeddedResources.GetText(4005)
                SettingsModule.Settings.Save()
                Exit Sub
            End If
            ' A valid layer always gets a fresh IdentifyForm: any existing form is closed and
            ' dropped first. The new form is not shown here; CloseWindow shows it on the next
            ' click.
            If Not AppState.infoWindow Is Nothing Then
                AppState.infoWindow.Close()
                AppState.infoWindow = Nothing
            End If
            If AppState.infoWindow Is Nothing Then
                AppState.infoWindow = New IdentifyForm
                With AppState.infoWindow
                    .Text = EmbeddedResources.GetText(72428)
                    .ScreenDisplay = AppState.hostApplication.Display
                    .MxDocument = pDoc
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
