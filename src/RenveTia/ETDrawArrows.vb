' Adds a toggle command that draws arrow markers on the polylines of the current edit layer after
' each map redraw, but only while editing. OnClick flips bState and, when switching on, subscribes
' to the focus map's draw events. The AfterDraw handler builds an arrow symbol from the settings
' and passes it with the layer to GeometryAnalysis.ET_ArrowPoints. Editor events recompute
' bEnabled through ETCanEdit, and Checked shows the toggle only while the command is enabled.
' OnCreate applies the same lookup-table check used by the densify command.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports System.Runtime.InteropServices
Imports GeometryTools

Namespace RenveTia
''' <summary>
''' The GUID constants below give the COM identity; the ProgId is the string the ETDraw toolbar uses
''' to add this command.
''' </summary>
<ComClass(ETDrawArrows.ClassId, ETDrawArrows.InterfaceId, ETDrawArrows.EventsId)> _
<ProgId("RenveTia.ETDrawArrows")> _
Public NotInheritable Class ETDrawArrows
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "366dc31a-0830-46f3-a0d0-f8f28f644646"
    Public Const InterfaceId As String = "27e6e8f2-13fe-4094-9328-32555b417b78"
    Public Const EventsId As String = "9caae8ac-1bd8-4461-ad4d-2913c1908aa3"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

#Region "Class level Members and Properties"
    ''' <summary>
    ''' Editor obtained in OnCreate; AfterDraw reads its edit state and its current layer.
    ''' </summary>
    Private m_pEditor As IEditor

    ''' <summary>
    ''' The same editor typed as the class, so the Handles clauses below can attach to its events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

    'active view event
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    ''' <summary>
    ''' bEnabled is the editability result from ETCanEdit; bState is the on/off toggle flipped by
    ''' each click.
    ''' </summary>
    Private bEnabled, bState As Boolean
#End Region


    Public Sub New()
        m_category = ETGlobal.c_sCAT
        m_caption = ETGlobal.c_sETDRAWARROWS_COMMAND_CAPTION
        m_message = ETGlobal.c_sETDRAWARROWS_COMMAND_MESSAGE
        m_toolTip = ETGlobal.c_sETDRAWARROWS_COMMAND_MESSAGE
        m_name = ETGlobal.c_sETDRAWARROWS_COMMAND_NAME
        m_helpFile = AppState.helpFile
        ' Help topic 1030, with the arrow image as the button bitmap.
        m_helpID = 1030
        m_bitmap = ToolImages.arrow1
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            'disable if not registered
            LookupTables.InitTables()
            ' If the lookup check fails, the command stays disabled and never subscribes to editor
            ' or map events.
            If 2 * LookupTables.checkDigits(5) + LookupTables.checkDigits(2) + LookupTables.checkDigits(9) + 2 * LookupTables.checkDigits(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            If hook Is Nothing = False Then
                If TypeOf hook Is IMxApplication Then
                    AppState.hostApplication = hook
                    m_pEditor = EditorAccess.ETGetEditor()
                    ' Attaching here is what lets the editor handlers below run.
                    m_pEditorEvents = m_pEditor
                    m_enabled = bEnabled
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , ETGlobal.c_sCAT)
        End Try
    End Sub
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Returns the event-driven bEnabled, which starts as False until an editor event sets
            ' it.
            Return bEnabled
        End Get
    End Property
    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            ' While disabled this always reads False, yet bState is kept, so the arrows reappear
            ' when the command is enabled again.
            Return IIf(bEnabled = True, bState, False)
        End Get
    End Property

#Region "Additional Methods"
    Private Sub ETGetEnabled() Handles m_pEditorEvents.OnStartEditing, m_pEditorEvents.OnCurrentLayerChanged
        Dim pMxDoc As IMxDocument = Nothing
        Dim pActiveView As IActiveView = Nothing

        Try
            ' Uses the annotation edit-session constant, unlike the densify command's
            ' writable-layer constant.
            bEnabled = LayerTools.ETCanEdit(ETGlobal.c_sLAYER_ANNOTATIONEDITSESSION)
            'Handle the state
            If bState = True Then
                Dim pMxApp As IApplication = AppState.hostApplication
                pMxDoc = pMxApp.Document
                pActiveView = pMxDoc.FocusMap
                m_pActiveViewEvents = pMxDoc.FocusMap
                pActiveView.Refresh()
                pActiveView = Nothing : pMxDoc = Nothing
            End If

        Catch ex As Exception
            ' An exception disables the command until the next editor event.
            bEnabled = False
            MsgBox(CStr("Error Number: " & CStr(Err.Number) & " Error Descriprion: " & Err.Description & " Error Source: " & Err.Source) & " on ETGetEnabled", , Nothing)
            'Handeling the error
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pActiveView)
            'End of the error handles
        End Try
    End Sub
    Private Sub ETGetEnabledForGMap() Handles m_pEditorEvents.OnStopEditing

        ' After editing stops, AfterDraw exits on its edit-state test, so the next redraw shows no
        ' arrows.
        Try
            bEnabled = LayerTools.ETCanEdit(ETGlobal.c_sLAYER_ANNOTATIONEDITSESSION)
        Catch ex As Exception
            'Handeling the error
            MsgBox(CStr("Error Number: " & CStr(Err.Number) & " Error Descriprion: " & Err.Description & " Error Source: " & Err.Source) & " on ETGetEnabledForGMap", , Nothing)
            'End of the error handles
        End Try
    End Sub
#End Region

    Public Overrides Sub OnClick()
        Dim pMxApp As IApplication
        Dim pMxDoc As IMxDocument = Nothing
        Dim pActiveView As IActiveView = Nothing
        Try
            ' Each click flips the toggle; turning it off does not unsubscribe, because AfterDraw
            ' tests bState before drawing.
            bState = Not (bState)
            'Get the focus map
            pMxApp = AppState.hostApplication
            pMxDoc = pMxApp.Document
            pActiveView = pMxDoc.FocusMap
            If bState = True Then
                ' Switching on subscribes to the current focus map's AfterDraw.
                m_pActiveViewEvents = pMxDoc.FocusMap
            End If

            'Refresh the view
            pActiveView.Refresh()
            'End of the get the focus map
        Catch ex As Exception
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pActiveView)
            'End of the error handles
        End Try
    End Sub
    '-
    'Class level Procedures
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        ' Runs after each drawing phase of the subscribed map and draws arrows only for the
        ' geography phase while editing with the toggle on.
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pFeatLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pEnv As IEnvelope
        Dim pActiveView As IActiveView
        Dim pDisplayTrans As IDisplayTransformation
        Dim pArrowMarkSymbol As IArrowMarkerSymbol
        Dim pColor As IRgbColor
        Dim pSimpMarkSym As IMarkerSymbol
        Dim dblXmin, dblXmax As Double
        Dim lpixX As Long
        Dim dblPaSize As Double
        Dim pRect As tagRECT
        Dim nPV As Long

        Dim iMaxArrows As Integer
        Dim sLocation As String
        Dim dblOffset As Double

        Try
            Dim pMxApp As IApplication
            'Condition to draw Arrows Symbols
            If m_pEditor.EditState <> esriEditState.esriStateEditing Then Exit Sub
            ' Limiting drawing to the geography phase draws the arrows once per redraw instead of
            ' once per phase.
            If phase = esriViewDrawPhase.esriViewGeography And bState = True Then
                'Get the focus map
                pMxApp = AppState.hostApplication
                pMxDoc = pMxApp.Document
                pActiveView = pMxDoc.FocusMap
                pDisplayTrans = display.DisplayTransformation

                pColor = New ESRI.ArcGIS.Display.RgbColor
                ' The arrow colour is built from the stored RGB components.
                pColor.Red = SettingsModule.Settings.ArrowsColor.R
                pColor.Green = SettingsModule.Settings.ArrowsColor.G
                pColor.Blue = SettingsModule.Settings.ArrowsColor.B


                pArrowMarkSymbol = New ESRI.ArcGIS.Display.ArrowMarkerSymbol
                pArrowMarkSymbol.Style = esriArrowMarkerStyle.esriAMSPlain
                dblPaSize = SettingsModule.Settings.ArrowsSize
                iMaxArrows = SettingsModule.Settings.MaxArrows
                sLocation = SettingsModule.Settings.ArrowsLocation
                ' The vertices setting gives an offset of 1 and any other value gives 0.5; the
                ' offset is passed straight to ET_ArrowPoints.
                Select Case sLocation
                    Case ETGlobal.c_sVERTICES : dblOffset = 1
                    Case Else : dblOffset = 0.5
                End Select
                ' With a reference scale set, the size is kept at no less than two pixels' worth
                ' of map units: a visible width of 1000 on a 500-pixel frame gives 2 units per
                ' pixel, so a smaller setting is raised to 4.
                If pMxDoc.FocusMap.ReferenceScale > 0 Then
                    'Recalculation of symbol size for the reference scale
                    pRect = pDisplayTrans.DeviceFrame
                    lpixX = pRect.right - pRect.left
                    pEnv = pDisplayTrans.VisibleBounds
                    dblXmin = pEnv.Width
                    dblXmax = dblXmin / lpixX
                    If dblPaSize < dblXmax * 2 Then dblPaSize = dblXmax * 2
                End If

                pArrowMarkSymbol.Size = dblPaSize
                pArrowMarkSymbol.Color = pColor

                ' The same symbol is also held as IMarkerSymbol, because ET_ArrowPoints takes it
                ' both ways.
                pSimpMarkSym = pArrowMarkSymbol

                pFeatLayer = CType(m_pEditor, IEditLayers).CurrentLayer

                ' With no current layer the toggle turns itself off, so later redraws skip
                ' drawing.
                If pFeatLayer Is Nothing Then bState = False : Exit Sub

                pGeoDataset = pFeatLayer

                pSpatialReference = pGeoDataset.SpatialReference
                pMap = pMxDoc.FocusMap
                If pFeatLayer.Visible = True Then
                    ' Only visible polyline layers get arrows; the other geometry types are passed
                    ' over silently.
                    If pFeatLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        GeometryAnalysis.ET_ArrowPoints(pActiveView, pFeatLayer.FeatureClass, pSpatialReference, ETGlobal.c_sID, bState, display, pArrowMarkSymbol, pSimpMarkSym, iMaxArrows, dblOffset)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Draw errors are reported with the handler name and nPV.
            MsgBox(CStr("Error Number: " & CStr(Err.Number) & " Error Descriprion: " & Err.Description & " OnMaping_PointDrafting m_ClickN=" & CStr(nPV) & " Error Source: " & Err.Source) & " on m_pActiveViewEvents_AfterDraw ", , Nothing)
        Finally
            ' Releases the COM references to the document and map obtained during the draw.
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
        End Try
    End Sub

End Class
End Namespace
