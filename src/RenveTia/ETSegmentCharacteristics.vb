' Identifies the one segment nearest a click on a chosen line or polygon layer in ArcMap and lists
' its coordinates, distances along the line, curve parameters and Z/M values in the shared
' IdentifyForm grid. OnClick, or the S key, runs ShowSegmentForm, which either asks for a layer
' name (saved in My.Settings.IdentifyLayer) or replaces the form with a fresh hidden one.
' OnMouseDown then builds a search box in the layer's spatial reference, shows the form through
' CreateSegmentForm and fills it in SegmentCharacteristicsIdentify. The chosen segment is drawn as
' a named graphic on mouse down and deleted on mouse up. Every handler reads or replaces the form
' held in AppState.ET_frmSegmentCharacteristics, and Deactivate closes it.
Option Explicit On
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices            'ComClass
Imports System.IO, System.Threading
Imports GeometryTools
Namespace RenveTia
''' <summary>
''' ComClass exposes the tool to COM under the three identifiers below, and ProgId gives it a
''' readable name, so ArcMap can create it as a command.
''' </summary>
<ComClass(ETSegmentCharacteristics.ClassId, ETSegmentCharacteristics.InterfaceId, ETSegmentCharacteristics.EventsId), _
ProgId("RenveTia.ETSegmentCharacteristics")> _
Public NotInheritable Class ETSegmentCharacteristics : Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool
    ''' <summary>
    ''' ClassId is the CLSID that RegisterFunction writes under, so changing it leaves any earlier
    ''' registration pointing at a class that no longer exists.
    ''' </summary>
    Public Const ClassId As String = "81d9da7b-c616-4c11-99fb-ee73ca949da4"
    Public Const InterfaceId As String = "dc6b75aa-fbf2-40be-a4ee-8e7450f5ab57"
    Public Const EventsId As String = "02d34c31-ead1-4556-aeaa-ccf4fdbbb139"

    ' Reference to the parent editor. (This is the editor that hosts this tool.)
    Private m_pEditor As IEditor
    ' Same as pEditor, but with different interface --- for editor events.
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Holds the focus map, which OnClick and the S key assign again each time so the events follow
    ''' the map in use.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' The cached view, transformation and screen display are refreshed from the focus map in
    ''' OnClick, OnMouseDown and on the S key, not only once at creation.
    ''' </summary>
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private m_pointX As Integer
    Private m_pointY As Integer
    Private m_OKToSketch As Boolean
    Private m_pointStart As IPoint
    Private pStatusBar As IStatusBar
    Private m_pEnv As IEnvelope
    ''' <summary>
    ''' Reset to zero and False in OnClick and on the S key.
    ''' </summary>
    Private m_TrackingLayerID As Long
    Private pStartPoint As IPoint
    Private boolExtendMe As Boolean

#Region "Implementation"
    ''' <summary>
    ''' Sets the category, caption, help entry and images ArcMap shows for the tool; the cursor is
    ''' built from embedded bytes.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        m_category = "Geodatabase"
        m_caption = "Segment Characteristics"
        m_message = "Segment Characteristics"
        m_toolTip = "Segment Characteristics"
        m_name = "ET_SegCharacteristics"

        m_helpID = 1160
        m_helpFile = AppState.helpFile

        m_bitmap = ToolImages.IdentifySegment
        ' If the cursor bytes cannot be read, the exception is swallowed and the tool keeps the
        ' default cursor.
        Try
            Dim stream As New System.IO.MemoryStream(ToolImages.cursorIdentifyM)
            Me.m_cursor = New System.Windows.Forms.Cursor(stream)
        Catch ex As Exception
        End Try

    End Sub

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Called by COM registration; adds the class to the ArcMap command category through
    ''' MxCommands.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces print literal braces, so for this class the key reads
        ' CLSID\{81d9da7b-c616-4c11-99fb-ee73ca949da4}.
        Dim sKeyName As String = String.Format("CLSID\{{{0}}}", registerType.GUID)

        MxCommands.Register(sKeyName)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKeyName As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKeyName)

    End Sub

#End Region

    ''' <summary>
    ''' Runs once when ArcMap loads the tool; it leaves the tool disabled when the check below fails
    ''' or when the host is not ArcMap.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' RegisterKeys_Version runs before the next test reads LookupTables.SymbolIndexes.
            LookupTables.RegisterKeys_Version()

            ' If this weighted sum of four SymbolIndexes entries is not 28, the tool is disabled
            ' and OnCreate stops before it stores the host application.
            If (2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                Dim pMxApplication As IMxApplication = TryCast(hook, IMxApplication)
                If pMxApplication Is Nothing Then  'This is not ArcMap
                    MyBase.m_enabled = False
                Else
                    ' The hook is kept in AppState because every other handler reads the
                    ' application, its document and its display from there.
                    AppState.hostApplication = hook
                    pStartPoint = New Point
                End If
            End If
        Catch ex As Exception
            ' Any failure during setup only shows a message box titled Geodatabase, and the
            ' enabled state stays as already set.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Geodatabase")
        End Try

    End Sub

    ''' <summary>
    ''' Prepares view references and then calls ShowSegmentForm with the layer named in settings.
    ''' That call prompts for a layer when the name is missing, invalid or hidden; otherwise it
    ''' swaps in a new hidden form for OnMouseDown to show.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication = AppState.hostApplication
        Dim pMxDocument As IMxDocument = pApp.Document

        Try
            m_pActiveView = pMxDocument.FocusMap
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = pMxDocument.FocusMap
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
            pStatusBar = pApp.StatusBar
            m_TrackingLayerID = 0
            boolExtendMe = False
            Dim pEnv As IEnvelope = m_pActiveView.Extent
            ' A Nothing result (an empty or unknown name) sends ShowSegmentForm down its prompt
            ' path.
            Dim pFLayer As IFeatureLayer = LayerTools.GetFeatureLayerByName((My.Settings.IdentifyLayer))
            ShowSegmentForm(pMxDocument, pFLayer, pEnv)
        Catch
        Finally
            ' The document is released whether or not the calls above failed; errors inside the
            ' Try are silently ignored.
            ComHelper.ET_ReleaseObject(pMxDocument)
        End Try

    End Sub


    ''' <summary>
    ''' Returns True on both paths, so ArcMap can always switch away from the tool even when closing
    ''' the form throws.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean


        Try

            If Not (AppState.ET_frmSegmentCharacteristics Is Nothing) Then
                AppState.ET_frmSegmentCharacteristics.Close()
            End If
            Return True
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Handles one identify click: checks the layer and the feature-count limit, shows the form,
    ''' builds the search box and fills the grid.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDocument As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pPoint As IPoint

        Try
            Dim pApp As IApplication = AppState.hostApplication
            pMxDocument = pApp.Document
            pMap = pMxDocument.FocusMap
            m_pActiveView = pMxDocument.FocusMap

            Dim pEnv As IEnvelope = m_pActiveView.Extent
            Dim pFLayer As IFeatureLayer = LayerTools.GetFeatureLayerByName(My.Settings.IdentifyLayer)
            ' With no layer configured, the click only opens the layer prompt; no search is made.
            If pFLayer Is Nothing Then
                ShowSegmentForm(pMxDocument, pFLayer, pEnv)
                Exit Sub
            End If
            ' Converts the screen pixel to map coordinates through the focus map's display
            ' transformation.
            pPoint = m_pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            Dim pFClass As IFeatureClass = pFLayer.FeatureClass
            Dim nFeatureCount As Integer = pFClass.FeatureCount(Nothing)
            ' Without a registered network key, layers with 100 or more features are refused; 99
            ' features still pass.
            If AccessValidator.ET_Is_Registered_Network(AccessValidator.GetRegistrationKey()) = False Then
                If nFeatureCount >= 100 Then
                    MsgBox(ET_ErrorMsgs(11147))
                    Exit Sub
                End If
            End If
            ' The form must exist and be shown before SegmentCharacteristicsIdentify writes into
            ' its grid.
            CreateSegmentForm(pPoint)
            Dim pGeoDataset As IGeoDataset = pFLayer
            Dim pMapSR As ISpatialReference = pMap.SpatialReference
            'get the search tolerance from the Mxdocument's Search tolerance value
            Dim nTolerance As Double
            Dim pSR As ISpatialReference

            ' The point envelope is grown by the search tolerance on each side; for a point at
            ' (100, 200) and a tolerance of 3, Expand with asRatio False gives X 97 to 103 and Y
            ' 197 to 203.
            nTolerance = pMxDocument.SearchTolerance
            pEnv = pPoint.Envelope
            pEnv.Expand(nTolerance, nTolerance, False)
            'first project the envelope and the input point to the feature dataset SR before the selection
            pSR = pGeoDataset.SpatialReference
            ' Both geometries are first tagged with the map's reference, so Project can convert
            ' them into the layer's stored coordinates; the intersect query and the
            ' closest-segment search then work in the layer's units.
            pPoint.SpatialReference = pMapSR
            pPoint.Project(pSR)
            pEnv.SpatialReference = pMapSR
            pEnv.Project(pSR)
            ' The same feature class is passed for both class parameters.
            SegmentCharacteristicsIdentify(pPoint, pEnv, pFClass, pSR, pFClass)

        Catch ex As Exception
            MsgBox("ET Error: " & Err.Number.ToString & " - " & Err.Description & " : " & Err.Source & ET_ErrorMsgs(72726))
        Finally
            ComHelper.ET_ReleaseObject(pMxDocument)
        End Try

    End Sub

    ''' <summary>
    ''' The Try block is empty, so mouse movement does nothing.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

        Catch ex As Exception
            MsgBox("ET Error: " & Err.Number.ToString & " - " & Err.Description & " : " & Err.Source & ET_ErrorMsgs(443))
        End Try
    End Sub

    ''' <summary>
    ''' Removes the highlight drawn on mouse down, so the segment stays marked only while the button
    ''' is held.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pApp As IApplication = Nothing
        Dim pMxDocument As IMxDocument = Nothing

        Try
            pApp = AppState.hostApplication
            pMxDocument = pApp.Document

            Dim pMap As IMap = pMxDocument.FocusMap
            Dim pActiveView As IActiveView = pMxDocument.ActiveView
            ' The first name is the same ET_ErrorMsgs(72619) name used by ET_DrawPolylineGraphic
            ' in SegmentCharacteristicsIdentify; the returned count decides whether a redraw is
            ' needed.
            Dim nResult As Long = GraphicsDrawer.ET_DeleteGraphicsByName(ET_ErrorMsgs(72619), ET_ErrorMsgs(38734), ET_ErrorMsgs(38615))

            ' The view is redrawn only when at least one graphic was deleted.
            If nResult > 0 Then
                Dim bStatus As Boolean = GraphicsDrawer.ET_RefreshView()
                pActiveView.Refresh()
            End If
        Catch ex As Exception
        Finally
            ComHelper.ET_ReleaseObject(pMxDocument)
        End Try

    End Sub

    ''' <summary>
    ''' Only the S key is handled; any other key falls through to the empty Case Else.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pApp As IApplication = AppState.hostApplication
        Dim pMxDocument As IMxDocument = pApp.Document
        Try
            Select Case keyCode
                ' Refreshes the same cached references as OnClick.
                Case Keys.S
                    m_pActiveView = pMxDocument.FocusMap
                    m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
                    m_pActiveViewEvents = pMxDocument.FocusMap
                    m_pScreenDisplay = m_pActiveView.ScreenDisplay
                    pStatusBar = pApp.StatusBar
                    m_TrackingLayerID = 0
                    boolExtendMe = False

                    Dim pEnv As IEnvelope = m_pActiveView.Extent
                    ' Passing Nothing as the layer always takes the prompt path, so S always asks
                    ' for a layer name.
                    ShowSegmentForm(pMxDocument, Nothing, pEnv)
                    ' After the prompt, any open segment form is closed, so the next click opens
                    ' it again with the new layer.
                    If Not AppState.ET_frmSegmentCharacteristics Is Nothing Then
                        Call AppState.ET_frmSegmentCharacteristics.Close()
                    End If

                Case Else

            End Select
        Catch
        Finally
            ComHelper.ET_ReleaseObject(pMxDocument)
        End Try
    End Sub

    ''' <summary>
    ''' Refresh and OnDblClick do no drawing or work for this tool.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Try
        Catch ex As System.Exception
        Finally
        End Try
    End Sub

    Public Overrides Sub OnDblClick()
    End Sub
#End Region 'ET_Implementations
#Region "ET_Functions"
    ''' <summary>
    ''' Shows the shared form for a click, creating a new one when none exists or the old one was
    ''' disposed. A form that is already visible is left as it is, so its m_pPoint keeps the earlier
    ''' click; a hidden or new form gets the document, display and point, then Show.
    ''' </summary>
    Private Sub CreateSegmentForm(ByVal pPoint As IPoint)

        ' Sets the shared selection colour to Cyan on every click.
        AppState.ET_SelectionColor = "Cyan"

        Dim bNotOpen As Boolean
        Dim pApp As IApplication = AppState.hostApplication
        Dim pMxDocument As IMxDocument = pApp.Document
        Try
            ' bNotOpen ends True for a new, disposed or hidden form and False only for a visible
            ' one.
            If AppState.ET_frmSegmentCharacteristics Is Nothing Then
                AppState.ET_frmSegmentCharacteristics = New IdentifyForm
                bNotOpen = True
            Else
                If AppState.ET_frmSegmentCharacteristics.IsDisposed Then
                    AppState.ET_frmSegmentCharacteristics = New IdentifyForm
                    bNotOpen = True
                Else
                    If AppState.ET_frmSegmentCharacteristics.Visible = True Then
                        bNotOpen = False
                    Else
                        bNotOpen = True
                    End If
                End If
            End If
            If bNotOpen Then
                With AppState.ET_frmSegmentCharacteristics
                    .m_pMxDocument = pMxDocument
                    .m_pDisplay = AppState.hostApplication.Display
                    .m_pPoint = pPoint
                    .Show()
                End With
            End If

        Catch
            ' The document is released only when an exception is raised; on success the form keeps
            ' it in m_pMxDocument.
            ComHelper.ET_ReleaseObject(pMxDocument)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the segment closest to pPoint on the first feature whose shape meets pEnvelope,
    ''' highlights it, and writes its values into dgCharacteristics rows 0 to 16. The grid must
    ''' already hold at least 17 rows and the form must exist, which CreateSegmentForm provides.
    ''' </summary>
    Private Sub SegmentCharacteristicsIdentify(ByVal pPoint As IPoint, ByVal pEnvelope As IEnvelope, ByVal pFeatClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal pCutFClass As IFeatureClass)
        Dim nArcStart As Double
        Dim nArcEnd As Double
        Dim nArcMid As Double
        Dim nArcCenter As Double
        Dim nArcChord As Double
        Dim nArcRadius As Double
        Dim nBearing As Double
        Dim nArcDelta As Double
        Dim bClockwise As Boolean
        Dim nX As Double
        Dim nY As Double
        Dim pFromPoint As IPoint
        Dim pToPoint As IPoint
        Dim pFeature As IFeature
        Dim pFeatCursor As IFeatureCursor
        Dim pPolyline As IPolyline
        Dim pLine1 As IPolyline
        Dim pSegColl As ISegmentCollection
        Dim pSegment As ISegment
        Dim nFirstIndex As Integer
        Dim sDirection As String = String.Empty
        Dim sBearing As String = ""
        Dim pBoundary As ITopologicalOperator

        Try
            Dim pRows As Object
            Dim bIsM As Boolean
            Dim bIsZ As Boolean

            bIsZ = LayerTools.ET_IsZAware(pFeatClass)
            bIsM = LayerTools.ET_IsMAware(pFeatClass)
            ' Only the first feature from this intersect cursor is used; any other matches are
            ' ignored.
            pFeatCursor = LayerTools.ET_GetFeatureCursorIntersect(pEnvelope, pFeatClass, pSR, ET_ErrorMsgs(266), ET_ErrorMsgs(474))
            pFeature = pFeatCursor.NextFeature
            ' When nothing lies within the search box, the form is closed and no graphic is drawn.
            If pFeature Is Nothing Then
                AppState.ET_frmSegmentCharacteristics.Close()
                Exit Sub
            Else
                ' A polygon is reduced to its boundary so that polygons and polylines go through
                ' the same closest-segment search.
                If pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    pBoundary = pFeature.Shape
                    pLine1 = pBoundary.Boundary
                Else
                    pLine1 = pFeature.Shape
                End If

                nFirstIndex = 0

                ' nFirstIndex starts at 0, and the value it holds after this call is shown in row
                ' 7.
                pSegment = SegmentHelpers.ET_ClosestSegmentOnPolyline(pLine1, pPoint, nFirstIndex)
                If pSegment Is Nothing Then
                    Exit Sub
                Else
                    ' The segment is wrapped in a new one-segment polyline because the graphic
                    ' drawer takes a polyline; the graphic's name is the one OnMouseUp deletes.
                    pSegColl = New Polyline
                    pSegColl.AddSegment(pSegment)
                    pPolyline = pSegColl
                    GraphicsDrawer.ET_DrawPolylineGraphic(pPolyline, ET_ErrorMsgs(72619))
                    pFromPoint = pSegment.FromPoint
                    pToPoint = pSegment.ToPoint
                    ' Distances are measured along the whole line from its start; nY is for the
                    ' segment's from point and nX for its to point, and they appear in rows 5 and
                    ' 6 in that order.
                    nY = GeometryHelpers.ET_DistanceToStartFromLine1(pLine1, pFromPoint, esriSegmentExtension.esriNoExtension, False, ET_ErrorMsgs(36524))
                    nX = GeometryHelpers.ET_DistanceToStartFromLine1(pLine1, pToPoint, esriSegmentExtension.esriNoExtension, False, ET_ErrorMsgs(36524))

                    Dim sCurve As String
                    ' Circular arcs are tested first, so the elliptic branch sees only segments
                    ' that are not ICircularArc.
                    If TypeOf pSegment Is ICircularArc Then
                        AppState.m_OKtoTrackPoly = True

                        ' ET_GetArcParameters fills radius, central angle, bearing and direction;
                        ' the radius, angle and bearing are then rounded to four places, and the
                        ' bearing is turned into degrees-minutes-seconds text.
                        bClockwise = CogoTools.ET_GetArcParameters(pSegment, nBearing, nArcRadius, nArcDelta, nArcMid, nArcCenter, nArcChord, sDirection)

                        sCurve = ET_ErrorMsgs(72834)
                        nArcRadius = Math.Round(nArcRadius, 4)
                        nArcDelta = Math.Round(nArcDelta, 4)
                        nBearing = Math.Round(nBearing, 4)
                        sBearing = CogoTools.ET_ConvertDecimalDegreesToDMS(nBearing, ET_ErrorMsgs(15529), ET_ErrorMsgs(15642), 4)
                    Else
                        ' For an elliptic arc, nArcRadius holds the arc length, not a radius, and
                        ' the start and end angles come from FromAngle and ToAngle with False.
                        Dim pElliptic As IEllipticArc = TryCast(pSegment, IEllipticArc)
                        If pElliptic IsNot Nothing Then
                            Dim pEA As IEllipticArc
                            pEA = pSegment
                            nArcDelta = pEA.CentralAngle
                            nArcRadius = Math.Round(pSegment.Length, 4)
                            nArcStart = pEA.FromAngle(False)
                            nArcEnd = pEA.ToAngle(False)
                            sCurve = ET_ErrorMsgs(72859)
                        Else
                            AppState.m_OKtoTrackPoly = False
                            ' For a straight segment, nArcRadius carries the segment length. It and
                            ' the bearing reach the grid through the Case Else branch.
                            nBearing = Math.Round(ComHelper.ET_getBearingFromSegment(pSegment), 4)
                            nArcRadius = Math.Round(pSegment.Length, 4)
                            sBearing = CogoTools.ET_ConvertDecimalDegreesToDMS(nBearing, ET_ErrorMsgs(15529), ET_ErrorMsgs(15642), 4)
                            sCurve = ET_ErrorMsgs(5611)
                        End If
                    End If

                    ' The form title is replaced with the ET_ErrorMsgs(72090) text, the same text
                    ' used as the title argument in the layer prompt.
                    AppState.ET_frmSegmentCharacteristics.Text = ET_ErrorMsgs(72090)

                    With AppState.ET_frmSegmentCharacteristics.dgCharacteristics

                        ' Rows 0 to 8 hold the same fields for every segment type: OID, from X and
                        ' Y, to X and Y, the two distances, the index and the curve type text.
                        .Rows(0).Cells(1).Value = pFeature.OID.ToString
                        ' FormatNumber writes four decimals, so 12.3 appears as 12.3000.
                        .Rows(1).Cells(1).Value = FormatNumber(pFromPoint.X, 4)
                        .Rows(2).Cells(1).Value = FormatNumber(pFromPoint.Y, 4)
                        .Rows(3).Cells(1).Value = FormatNumber(pToPoint.X, 4)
                        .Rows(4).Cells(1).Value = FormatNumber(pToPoint.Y, 4)
                        .Rows(5).Cells(1).Value = FormatNumber(nY, 4)
                        .Rows(6).Cells(1).Value = FormatNumber(nX, 4)
                        .Rows(7).Cells(1).Value = nFirstIndex.ToString
                        .Rows(8).Cells(1).Value = sCurve
                        ' The curve text chosen above selects which labels and values rows 9 to 12
                        ' show, so the branch texts and these Case values must stay the same
                        ' messages.
                        Select Case sCurve
                            Case ET_ErrorMsgs(72834)
                                .Rows(9).Cells(0).Value = ET_ErrorMsgs(72876)
                                .Rows(10).Cells(0).Value = ET_ErrorMsgs(15448) '"Directional Bearing"
                                .Rows(11).Cells(0).Value = ET_ErrorMsgs(72901) '"Central Angle"
                                .Rows(12).Cells(0).Value = ET_ErrorMsgs(16808) '"Direction"

                                .Rows(9).Cells(1).Value = FormatNumber(nArcRadius, 4)
                                .Rows(10).Cells(1).Value = sBearing
                                .Rows(11).Cells(1).Value = FormatNumber(nArcDelta, 4)
                                .Rows(12).Cells(1).Value = sDirection
                            ' Row 9 uses the same label here and for straight segments, since both
                            ' put a length in nArcRadius.
                            Case ET_ErrorMsgs(72859)
                                .Rows(9).Cells(0).Value = ET_ErrorMsgs(72928)
                                .Rows(10).Cells(0).Value = ET_ErrorMsgs(72901)
                                .Rows(11).Cells(0).Value = ET_ErrorMsgs(72941)
                                .Rows(12).Cells(0).Value = ET_ErrorMsgs(72962)
                                .Rows(9).Cells(1).Value = FormatNumber(nArcRadius, 4)
                                .Rows(10).Cells(1).Value = FormatNumber(nArcDelta, 4)
                                .Rows(11).Cells(1).Value = FormatNumber(nArcStart, 4)
                                .Rows(12).Cells(1).Value = FormatNumber(nArcEnd, 4)
                            ' Straight segments use only rows 9 and 10; rows 11 and 12 are blanked
                            ' in both cells so earlier arc values do not remain.
                            Case Else
                                .Rows(9).Cells(0).Value = ET_ErrorMsgs(72928)
                                .Rows(10).Cells(0).Value = ET_ErrorMsgs(15484) ' "Bearing"
                                .Rows(11).Cells(0).Value = ""
                                .Rows(12).Cells(0).Value = ""

                                .Rows(9).Cells(1).Value = FormatNumber(nArcRadius, 4)
                                .Rows(10).Cells(1).Value = sBearing
                                .Rows(11).Cells(1).Value = ""
                                .Rows(12).Cells(1).Value = ""
                        End Select

                        ' When the class has both Z and M, rows 13 to 16 hold from and to Z and
                        ' then M. With only one of them, rows 13 and 14 hold that pair. With
                        ' neither, rows 13 to 16 are not written.
                        Select Case bIsZ And bIsM
                            Case True
                                .Rows(13).Cells(1).Value = FormatNumber(pFromPoint.Z, 4)
                                .Rows(14).Cells(1).Value = FormatNumber(pToPoint.Z, 4)
                                .Rows(15).Cells(1).Value = FormatNumber(pFromPoint.M, 4)
                                .Rows(16).Cells(1).Value = FormatNumber(pToPoint.M, 4)
                            Case False
                                If bIsZ = True Then
                                    .Rows(13).Cells(1).Value = FormatNumber(pFromPoint.Z, 4)
                                    .Rows(14).Cells(1).Value = FormatNumber(pToPoint.Z, 4)
                                Else
                                    If bIsM = True Then
                                        .Rows(13).Cells(1).Value = FormatNumber(pFromPoint.M, 4)
                                        .Rows(14).Cells(1).Value = FormatNumber(pToPoint.M, 4)
                                    End If
                                End If
                        End Select
                    End With

                    ' RefreshEdit makes a cell that is in edit mode show the value just written to
                    ' it.
                    pRows = AppState.ET_frmSegmentCharacteristics.dgCharacteristics.RefreshEdit
                End If
            End If
        Catch e As Exception
            ' Any failure while reading or writing shows the error text with an added message, and
            ' the grid may stay partly filled.
            Dim ioResponse As MsgBoxResult = MsgBox(Err.Description & ET_ErrorMsgs(500))
        Finally
            ' The cursor is released on every path, including the early exits.
            ComHelper.ET_ReleaseObject(pFeatCursor)
        End Try
    End Sub

    ''' <summary>
    ''' Either asks the user for a layer name and saves it to settings, or replaces the shared form
    ''' with a new hidden one for a valid, visible layer.
    ''' </summary>
    Private Sub ShowSegmentForm(ByVal pMxDocument As IMxDocument, ByVal pLayer As IFeatureLayer, ByVal pEnv As IEnvelope)
        Try
            ' With no layer, the prompt's result is saved as the IdentifyLayer setting; an empty
            ' result clears the setting, so the next click prompts again.
            If pLayer Is Nothing Then
                Dim oIdentifyForm As New InputDialog2
                Dim slayerlist As String = oIdentifyForm.getModalResult(ET_ErrorMsgs(72090), "", "", pEnv, ET_ErrorMsgs(4030), False, False, True)
                If Len(slayerlist) > 0 Then
                    My.Settings.IdentifyLayer = slayerlist
                Else
                    My.Settings.IdentifyLayer = ""
                End If
                ' Save keeps the choice across sessions.
                My.Settings.Save()
                Exit Sub
            End If

            ' A layer that fails ET_validateUnitName goes to the Else branch, which prompts just
            ' as for a missing layer.
            If LayerTools.ET_validateUnitName(ET_ErrorMsgs(4483), pLayer) Then
                ' A valid but hidden layer prompts again instead of being searched.
                If Not pLayer.Visible Then
                    Dim oIdentifyForm As New InputDialog2
                    Dim slayerlist As String = oIdentifyForm.getModalResult(ET_ErrorMsgs(72090), "", "", pEnv, ET_ErrorMsgs(4030), False, False, True)
                    If Len(slayerlist) > 0 Then
                        My.Settings.IdentifyLayer = slayerlist
                    Else
                        My.Settings.IdentifyLayer = ""
                    End If
                    My.Settings.Save()
                Else
                    ' Any existing form is closed and dropped, so the next CreateSegmentForm sees
                    ' a new form that is not visible, gives it the click point and shows it.
                    If Not AppState.ET_frmSegmentCharacteristics Is Nothing Then
                        AppState.ET_frmSegmentCharacteristics.Close()
                        AppState.ET_frmSegmentCharacteristics = Nothing
                    End If
                    ' The new form is given its title, display and document but is not shown here.
                    If AppState.ET_frmSegmentCharacteristics Is Nothing Then
                        AppState.ET_frmSegmentCharacteristics = New IdentifyForm
                        With AppState.ET_frmSegmentCharacteristics
                            .Text = ET_ErrorMsgs(72166)
                            .m_pDisplay = AppState.hostApplication.Display
                            .m_pMxDocument = pMxDocument
                        End With
                    End If
                End If
            Else
                ' Same prompt-and-save steps as the missing-layer case; exceptions anywhere in
                ' this method are silently ignored.
                Dim oIdentifyForm As New InputDialog2
                Dim slayerlist As String = oIdentifyForm.getModalResult(ET_ErrorMsgs(72090), "", "", pEnv, ET_ErrorMsgs(4030), False, False, True)
                If Len(slayerlist) > 0 Then
                    My.Settings.IdentifyLayer = slayerlist
                Else
                    My.Settings.IdentifyLayer = ""
                End If
                My.Settings.Save()
            End If
        Catch ex As Exception
        End Try

    End Sub
#End Region
End Class
End Namespace
