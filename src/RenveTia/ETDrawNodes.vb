' Implements an ArcMap toggle command that, while an edit session is active, overlays marker
' symbols on the nodes of the current edit layer after each map redraw. Editor events keep an
' edit-session flag current, and that flag alone drives Enabled and gates Checked. Clicking flips
' the toggle and subscribes to the focus map's AfterDraw event. The AfterDraw handler asks
' GeometryAnalysis.ET_AnalyseNodes for node points and colors each one by its ID with
' settings-driven symbols. OnCreate must run first, since it stores the host application and
' editor that the later handlers depend on.
Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Math
Imports System.Windows.forms.Cursors
Imports ETGTCommonApp
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.fRAMEwork
Imports GeometryTools

Namespace RenveTia
<ProgId("RenveTia.ETDrawNodes")> _
<ComClass(ETDrawNodes.ClassId, ETDrawNodes.InterfaceId, ETDrawNodes.EventsId)> _
Public NotInheritable Class ETDrawNodes
    Inherits BaseCommand

    ''' <summary>
    ''' The editor is held twice: m_pEditor serves calls such as EditState and CurrentLayer, and the
    ''' WithEvents field is set from it in OnCreate so the Handles clauses below receive start, stop
    ''' and layer-change notifications.
    ''' </summary>
    Private m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As Editor

    ''' <summary>
    ''' Set to the focus map when the toggle is turned on, which wires DrawNodes to its AfterDraw
    ''' event; it is not cleared when the toggle goes off, so DrawNodes relies on m_bChecked to stay
    ''' idle.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
#Region "ClassId"
    ''' <summary>
    ''' Fixed COM identities used by the ComClass attribute; changing them breaks the registration
    ''' ArcMap already holds for this command.
    ''' </summary>
    Public Const ClassId = "74370697-53b9-4886-9cd4-95ab11d38183"
    Public Const InterfaceId = "bad2590e-774f-417a-af98-0b530755b097"
    Public Const EventsId = "5739f426-2df6-4f2d-9806-dc0d68df1e59"
#End Region
#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)

        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)

        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The category key is a resource format string filled with the type's GUID; unregistration
        ' builds the same key, so the two must stay in step.
        Dim sKey As String = String.Format(EmbeddedResources.MSGs(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(EmbeddedResources.MSGs(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region


    ''' <summary>
    ''' True while LayerTools.ET_CheckEditing last reported a usable edit session; it is
    ''' re-evaluated on start of editing, stop of editing and change of current layer.
    ''' </summary>
    Private m_bCurrentEditSession As Boolean
    ''' <summary>
    ''' The user's toggle state; it is flipped by OnClick and cleared by DrawNodes when the editor
    ''' has no current layer.
    ''' </summary>
    Private m_bChecked As Boolean

    ''' <summary>
    ''' Category, caption, tooltip and name come from the resource table, so the visible text
    ''' changes with that table rather than here.
    ''' </summary>
    Public Sub New()

        m_category = EmbeddedResources.MSGs(71)
        m_caption = EmbeddedResources.MSGs(26575)
        m_message = EmbeddedResources.MSGs(26596)
        m_toolTip = EmbeddedResources.MSGs(26596)
        m_name = EmbeddedResources.MSGs(26693)

        m_helpID = 1027
        m_helpFile = AppState.helpFile

        m_bitmap = ToolImages.nodes1
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' After the lookup tables are initialised, a weighted sum of four SymbolIndexes
            ' entries must equal 28; any other value leaves the command disabled and exits before
            ' the editor is hooked, so no edit events reach this instance.
            LookupTables.ET_InitVariables()
            ' Leave this funny arithmetic code
            If ((2 * LookupTables.SymbolIndexes(5)) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + (2 * LookupTables.SymbolIndexes(8))) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then


                ' Only an ArcMap host is accepted; the application and editor are stored for the
                ' handlers, and assigning the editor to the WithEvents field starts its event
                ' delivery.
                If TypeOf (hook) Is IMxApplication Then
                    AppState.hostApplication = DirectCast(hook, IMxApplication)
                    m_pEditor = EditorAccess.ET_GetEditor()
                    m_pEditorEvents = m_pEditor
                    m_enabled = m_bCurrentEditSession

                Else
                    m_enabled = False
                End If
            End If
        Catch
            ' Any failure during setup is shown in a message box titled with the category text
            ' rather than rethrown.
            Dim ff As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, EmbeddedResources.MSGs(71))
        End Try
    End Sub
    ''' <summary>
    ''' Enabled reports only the edit-session flag, not m_enabled, so the command greys out whenever
    ''' editing stops.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bCurrentEditSession
        End Get
    End Property

    ''' <summary>
    ''' A toggle left on outside an edit session reads as unchecked, but m_bChecked keeps its value
    ''' and takes effect again when the next session starts.
    ''' </summary>
    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            If Not m_bCurrentEditSession Then
                Return False
            Else
                Return m_bChecked
            End If
        End Get
    End Property

    Private Sub ET_StartCurrentEditSession() Handles m_pEditorEvents.OnStartEditing, m_pEditorEvents.OnCurrentLayerChanged
        Dim mxd As IMxDocument = Nothing
        Dim AView As IActiveView = Nothing
        Try
            m_bCurrentEditSession = LayerTools.ET_CheckEditing(EmbeddedResources.MSGs(3024))
            ' When the toggle is already on, the AfterDraw subscription is moved to whatever map
            ' now has focus and that map is refreshed, so nodes of a new edit layer are drawn
            ' without another click.
            If m_bChecked = True Then
                Dim app As IApplication
                app = AppState.hostApplication
                mxd = app.Document
                AView = mxd.FocusMap
                m_pActiveViewEvents = mxd.FocusMap
                AView.Refresh()
                AView = Nothing
                mxd = Nothing
            End If

        Catch
            ' A failed check counts as no edit session, which disables the command.
            m_bCurrentEditSession = False
            MsgBox(EmbeddedResources.MSGs(339) & Err.Number _
&
EmbeddedResources.MSGs(352) & Err.Description _
&
EmbeddedResources.MSGs(357) & Err.Source _
&
EmbeddedResources.MSGs(4492))
        Finally
            Call ComHelper.ET_ReleaseObject(mxd)
            Call ComHelper.ET_ReleaseObject(AView)
        End Try
    End Sub
    ''' <summary>
    ''' Stop-editing re-runs the same check instead of forcing false, so the flag follows whatever
    ''' ET_CheckEditing reports at that moment.
    ''' </summary>
    Private Sub ET_FinishCurrentEditSession() Handles m_pEditorEvents.OnStopEditing
        Try
            m_bCurrentEditSession = LayerTools.ET_CheckEditing(EmbeddedResources.MSGs(3024))
        Catch
            MsgBox(EmbeddedResources.MSGs(339) & Err.Number _
&
EmbeddedResources.MSGs(352) & Err.Description _
&
EmbeddedResources.MSGs(357) & Err.Source _
&
EmbeddedResources.MSGs(4575))
        End Try
    End Sub
    ''' <summary>
    ''' Flips the toggle, then subscribes to the focus map's AfterDraw only when turning on; the
    ''' refresh runs in both directions so markers appear, or vanish on the next redraw. Errors are
    ''' swallowed silently and the toggle stays flipped.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim mxd As IMxDocument = Nothing
        Dim AView As IActiveView = Nothing
        Try

            m_bChecked = Not m_bChecked
            Dim app As IApplication
            app = AppState.hostApplication
            mxd = app.Document
            AView = mxd.FocusMap

            If m_bChecked = True Then
                m_pActiveViewEvents = mxd.FocusMap
            End If
            AView.Refresh()
        Catch

        Finally
            Call ComHelper.ET_ReleaseObject(mxd)
            Call ComHelper.ET_ReleaseObject(AView)
        End Try

    End Sub


    ''' <summary>
    ''' Handles every AfterDraw of the subscribed map but draws only in the geography phase, with
    ''' the toggle on and the editor in an editing state, so other phases return at once.
    ''' </summary>
    Private Sub DrawNodes(ByVal pDisplay As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Dim m_Rect As tagRect
        Dim i As Long
        Dim pGeoDataset As IGeoDataset
        Dim pPointCollection As IPointCollection
        Dim pActiveView As IActiveView
        Dim pRgbColor As IRgbColor
        Dim pMarkerSymbol As ISimpleMarkerSymbol
        Dim pDispTrans As IDisplayTransformation
        Dim iEditLayers As IEditLayers
        Dim bTrueCoords As Boolean
        Dim pCoorSystem As ISpatialReference
        Dim pEnv As IEnvelope
        Dim width As Long
        Dim ace As IFeatureLayer
        Dim amap As IMap

        Dim mxd As IMxDocument = Nothing
        amap = Nothing
        Dim pRgbColor3 As IRgbColor
        Dim PseudoMarkerSymbol As ISimpleMarkerSymbol
        Dim pRgbColor2 As IRgbColor
        Dim NoMarkerSymbol As ISimpleMarkerSymbol
        Dim pPoint As IPoint

        Try
            If m_pEditor.EditState <> esriEditState.esriStateEditing Then Exit Sub
            If phase = esriViewDrawPhase.esriViewGeography And m_bChecked Then
                Dim pApp As IApplication
                pApp = AppState.hostApplication
                mxd = pApp.Document

                pActiveView = mxd.FocusMap

                pDispTrans = pDisplay.DisplayTransformation
                pMarkerSymbol = New ESRI.ArcGIS.Display.SimpleMarkerSymbol
                NoMarkerSymbol = New ESRI.ArcGIS.Display.SimpleMarkerSymbol
                PseudoMarkerSymbol = New ESRI.ArcGIS.Display.SimpleMarkerSymbol
                ' The marker style setting is matched against four resource strings; all three
                ' symbols share the chosen style and differ only in color. If nothing matches,
                ' they keep the default style of a new SimpleMarkerSymbol.
                Select Case SettingsModule.Settings.NodeMarker
                    Case EmbeddedResources.MSGs(26523)
                        PseudoMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSSquare
                        pMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSSquare
                        NoMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSSquare
                    Case EmbeddedResources.MSGs(26536)
                        PseudoMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCircle
                        pMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCircle
                        NoMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCircle
                    Case EmbeddedResources.MSGs(26549)
                        PseudoMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSDiamond
                        pMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSDiamond
                        NoMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSDiamond
                    Case EmbeddedResources.MSGs(26564)
                        PseudoMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCross
                        pMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCross
                        NoMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCross
                End Select
                '-------------------------------------------------------
                Dim mysize As Double
                mysize = SettingsModule.Settings.NodeSize
                ' With a reference scale set, the size is held above one device pixel's worth of
                ' map width. Example: visible bounds 5000 map units wide over a 1000-pixel frame
                ' give 5 per pixel, so a NodeSize of 3 becomes 5.5, while a NodeSize of 8 is kept.
                If mxd.FocusMap.ReferenceScale > 0.0# Then
                    m_Rect = pDispTrans.DeviceFrame
                    width = m_Rect.right - m_Rect.left
                    pEnv = pDispTrans.VisibleBounds
                    Dim minsize As Double
                    minsize = pEnv.Width
                    Dim McPointSize As Double
                    McPointSize = minsize / width
                    If mysize < McPointSize Then mysize = McPointSize * 1.1
                End If
                '--------------------------------------------------------

                pMarkerSymbol.Size = mysize
                pMarkerSymbol.Angle = 0.0#
                NoMarkerSymbol.Size = mysize
                NoMarkerSymbol.Angle = 0.0#
                PseudoMarkerSymbol.Size = mysize
                PseudoMarkerSymbol.Angle = 0.0#

                ' The dangle color goes to points with ID 0, the pseudo color to ID 1 and the
                ' regular color to IDs above 1, as chosen in the loop below.
                pRgbColor = New RgbColor
                pRgbColor.Red = SettingsModule.Settings.DangleColor.R
                pRgbColor.Green = SettingsModule.Settings.DangleColor.G
                pRgbColor.Blue = SettingsModule.Settings.DangleColor.B
                NoMarkerSymbol.Color = pRgbColor
                pRgbColor2 = New RgbColor
                pRgbColor2.Red = SettingsModule.Settings.RegularColor.R
                pRgbColor2.Green = SettingsModule.Settings.RegularColor.G
                pRgbColor2.Blue = SettingsModule.Settings.RegularColor.B
                pMarkerSymbol.Color = pRgbColor2
                pRgbColor3 = New RgbColor
                pRgbColor3.Red = SettingsModule.Settings.PseudoColor.R
                pRgbColor3.Green = SettingsModule.Settings.PseudoColor.G
                pRgbColor3.Blue = SettingsModule.Settings.PseudoColor.B
                PseudoMarkerSymbol.Color = pRgbColor3
                iEditLayers = m_pEditor
                ace = iEditLayers.CurrentLayer
                ' With no current edit layer the toggle is turned off, so drawing stays off until
                ' the user clicks again.
                If ace Is Nothing Then
                    m_bChecked = False
                    Exit Sub
                End If

                pGeoDataset = ace
                pCoorSystem = pGeoDataset.SpatialReference

                amap = mxd.FocusMap
                Dim bDraw1 As Boolean
                bDraw1 = SettingsModule.Settings.bDrawDangles
                Dim bDraw2 As Boolean
                bDraw2 = SettingsModule.Settings.bDrawRegular
                Dim bDraw3 As Boolean
                bDraw3 = SettingsModule.Settings.bDrawPseudo

                Dim showdir As String
                ' The three draw flags pick one resource string passed to ET_AnalyseNodes; each of
                ' the seven combinations with at least one flag on has a branch, and the Else,
                ' reached only when all are off, reuses the all-on string.
                If (bDraw1 And bDraw2 And bDraw3) Then
                    showdir = EmbeddedResources.MSGs(64)
                ElseIf (bDraw1 And (Not bDraw2) And (Not bDraw3)) Then
                    showdir = EmbeddedResources.MSGs(17230)
                ElseIf ((Not bDraw1) And bDraw3 And (Not bDraw2)) Then
                    showdir = EmbeddedResources.MSGs(17243)
                ElseIf ((Not bDraw1) And (Not bDraw3) And bDraw2) Then
                    showdir = EmbeddedResources.MSGs(17256)
                ElseIf (bDraw1 And bDraw3 And (Not bDraw2)) Then
                    showdir = EmbeddedResources.MSGs(17271)
                ElseIf (bDraw1 And (Not bDraw3) And bDraw2) Then
                    showdir = EmbeddedResources.MSGs(17278)
                ElseIf ((Not bDraw1) And bDraw3 And bDraw2) Then
                    showdir = EmbeddedResources.MSGs(17285)
                Else
                    showdir = EmbeddedResources.MSGs(64)
                End If

                ' Nodes are analysed only for a visible polyline layer; other geometry types draw
                ' nothing.
                If ace.Visible Then
                    If ace.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then

                        bTrueCoords = SettingsModule.Settings.bTrueCoords
                        Dim MaxNodes As Integer
                        MaxNodes = SettingsModule.Settings.MaxNodes
                        pPointCollection = GeometryAnalysis.ET_AnalyseNodes(pActiveView, ace, pCoorSystem, EmbeddedResources.MSGs(17009), _
                        showdir, bTrueCoords, MaxNodes, m_bChecked)
                        ' A Nothing result from the analysis means there is nothing to draw for
                        ' this redraw.
                        If pPointCollection Is Nothing Then Exit Sub
                        Dim j As Integer
                        For j = 0 To pPointCollection.PointCount - 1
                            pPoint = pPointCollection.Point(j)
                            If Not pPoint.IsEmpty Then
                                ' Points arrive in the layer's coordinate system and are projected
                                ' into the map's; a point that projection leaves empty is skipped.
                                pPoint.SpatialReference = pCoorSystem
                                pPoint.Project(amap.SpatialReference)
                                If Not pPoint.IsEmpty Then
                                    ' The ID set by the analysis selects the symbol; a negative ID
                                    ' matches no case and is drawn with whatever symbol the
                                    ' display last held.
                                    Select Case pPoint.ID

                                        Case Is = 0
                                            pDisplay.SetSymbol(NoMarkerSymbol)

                                        Case Is = 1
                                            pDisplay.SetSymbol(PseudoMarkerSymbol)

                                        Case Is > 1
                                            pDisplay.SetSymbol(pMarkerSymbol)

                                    End Select
                                    pDisplay.DrawPoint(pPoint)
                                End If
                            End If
                        Next j
                    End If
                End If
            End If
        Catch
            ' Errors are reported in a message box built from resource fragments joined with the
            ' error number, description and source.
            Dim ff As MsgBoxResult = MsgBox(EmbeddedResources.MSGs(339) & Err.Number _
           &
               EmbeddedResources.MSGs(352) & Err.Description _
           &
               EmbeddedResources.MSGs(26025) & i _
           &
               EmbeddedResources.MSGs(26032) & Err.Source _
           &
               EmbeddedResources.MSGs(26041))

        Finally
            ' Only the document and map go through ET_ReleaseObject; the other references are just
            ' set to Nothing.
            Call ComHelper.ET_ReleaseObject(mxd)
            Call ComHelper.ET_ReleaseObject(amap)

            pMarkerSymbol = Nothing
            NoMarkerSymbol = Nothing
            PseudoMarkerSymbol = Nothing
            pActiveView = Nothing
            ace = Nothing
            iEditLayers = Nothing
            pRgbColor = Nothing
            pRgbColor2 = Nothing
            pRgbColor3 = Nothing
            pDispTrans = Nothing
            pEnv = Nothing
            pPoint = Nothing
            pPointCollection = Nothing
            pGeoDataset = Nothing
            pCoorSystem = Nothing

        End Try

    End Sub

End Class
End Namespace
