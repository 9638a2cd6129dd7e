' An ArcMap command that toggles drawing of vertex markers for one configured feature layer on top
' of the focus map. Clicking flips the m_DrawingEnabled1 flag, which drives both the button's
' checked state and the drawing; it also subscribes to the focus map's draw events and, if the
' configured layer is missing, asks for a layer name and saves it to settings. The AfterDraw
' handler gets the layer's vertices through a helper, projects each into the map's spatial
' reference and draws it with a marker built from settings. Editor start and stop events reread a
' setting and, when the toggle is on, refresh the view.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports GeometryTools

Namespace RenveTia
<ComClass(ETDrawVertices2.ClassId, ETDrawVertices2.InterfaceId, ETDrawVertices2.EventsId), ProgId("RenveTia.ETDrawVertices2")> _
Public NotInheritable Class ETDrawVertices2
    Inherits BaseCommand
    ''' <summary>
    ''' These three GUIDs feed the ComClass attribute; the class GUID also becomes the registry key
    ''' used by the registration functions below.
    ''' </summary>
    Public Const ClassId As String = "21df171a-666e-4615-9de0-f210999f8147"
    Public Const InterfaceId As String = "ce01de64-3d58-4104-8fce-9cb7ba44df89"
    Public Const EventsId As String = "b23109ea-bfd0-4a57-b063-1877fbba9494"
    Dim m_Editor As IEditor
    ''' <summary>
    ''' WithEvents lets the Handles clauses bind to the editor's start and stop editing events once
    ''' this field is assigned in OnCreate.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigning a new map to this WithEvents field detaches the handler from the previously
    ''' assigned map and attaches it to the new one, so only one map's AfterDraw is handled at a
    ''' time.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Dim m_DrawingEnabled As Boolean
    ''' <summary>
    ''' The toggle state set by OnClick; it is read by Checked, DoStartEditing and the draw handler.
    ''' </summary>
    Dim m_DrawingEnabled1 As Boolean
    Public Sub New()
        MyBase.New()
        m_category = ET.LanguageStrings.GetString(ET.LanguageStrings.category)
        m_caption = ET.LanguageStrings.GetString(ET.LanguageStrings.draw_graphic_plus_caption)
        m_message = ET.LanguageStrings.GetString(ET.LanguageStrings.draw_graphic_plus_caption)
        m_toolTip = ET.LanguageStrings.GetString(ET.LanguageStrings.draw_graphic_plus_caption)
        m_name = ET.LanguageStrings.GetString(ET.LanguageStrings.ghdrawvert)
        m_helpID = 1029
        m_helpFile = AppState.helpFile
        m_bitmap = ToolImages.draw_vertices2
    End Sub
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
        ' The doubled braces are literal braces in String.Format, so a GUID g yields the key
        ' CLSID\{g}.
        Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)

        MxCommands.Register(sKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)

        MxCommands.Unregister(sKey)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            LookupTables.CheckCOMRegistration()

            ' Unless the weighted sum of these check digits equals 28, the command marks itself
            ' disabled and returns before hooking the application or the editor.
            Select Case (2 * LookupTables.checkDigits(5) + LookupTables.checkDigits(2) + LookupTables.checkDigits(9) + 2 * LookupTables.checkDigits(8))

            Case 28
            Case Else
                m_enabled = False
                Exit Sub

            End Select

            ' Only an IMxApplication hook is stored; any other hook leaves the editor unhooked, so
            ' the editor event handlers never fire.
            If Not hook Is Nothing AndAlso TypeOf hook Is IMxApplication Then
                AppState.hostApplication = CType(hook, IMxApplication)

                m_Editor = EditorAccess.GetSetEditor()
                ' The editor is cast to the Editor class so the WithEvents field can receive
                ' OnStartEditing and OnStopEditing.
                m_pEditorEvents = CType(m_Editor, Editor)

            End If

        Catch ex As System.Exception
            ' Any failure during creation is reported in a message box titled with the localized
            ' category, and the command object still exists.
            Dim result As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, ET.LanguageStrings.GetString(ET.LanguageStrings.category))
        End Try
    End Sub
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' The button shows as pressed exactly while the vertex drawing toggle is on.
    ''' </summary>
    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            Return m_DrawingEnabled1
        End Get
    End Property
    Private Sub DoStartEditing() Handles m_pEditorEvents.OnStartEditing
        Dim pMxDoc As IMxDocument
        Dim pActiveView As IActiveView
        Dim pApp As IApplication
        pMxDoc = Nothing
        pActiveView = Nothing

        Try

            ' The setting is stored into m_DrawingEnabled, while whether this handler continues
            ' depends only on m_DrawingEnabled1.
            m_DrawingEnabled = LayerTools.GetET94String("EditinDrawing")
            ' The loop runs at most once and acts as an If: with the toggle off, it returns before
            ' refreshing, and the Finally block still runs on the still-Nothing references.
            While Not m_DrawingEnabled1
                Exit Sub
            End While

            pApp = AppState.hostApplication
            pMxDoc = CType(pApp.Document, IMxDocument)
            pActiveView = pMxDoc.FocusMap
            ' Re-subscribing here ties the draw handler to whichever map has focus when editing
            ' starts.
            m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
            ' The refresh makes the map redraw, which raises AfterDraw so the markers are painted
            ' for the new session.
            pActiveView.Refresh()
            pActiveView = Nothing
            pMxDoc = Nothing
            Exit Sub
        Catch ex As System.Exception

            m_DrawingEnabled = False
            Dim result As MsgBoxResult = MsgBox("An unexpected error has occurred." & vbNewLine & "Error Number. " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbNewLine & "DoStartEditing", MsgBoxStyle.OkOnly)

        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pActiveView)
        End Try
    End Sub
    Private Sub DoStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            m_DrawingEnabled = LayerTools.GetET94String("EditinDrawing")

        Catch ex As System.Exception

            Dim result As MsgBoxResult = MsgBox("An unexpected error has occurred." & vbNewLine & "Error Number. " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbNewLine & "DoStopEditing", MsgBoxStyle.OkOnly)

        End Try


    End Sub
    Public Overrides Sub OnClick()
        Dim pMxDoc As IMxDocument
        Dim pActiveView As IActiveView
        Dim pApp As IApplication
        Dim pFeatureLayer As IFeatureLayer
        Dim pLocalEnvelope As IEnvelope
        pMxDoc = Nothing
        pActiveView = Nothing

        Try
            ' Turn the edit drawing flag on or off
            m_DrawingEnabled1 = Not (m_DrawingEnabled1)

            ' The document and view are fetched whether the toggle was switched on or off, because
            ' both cases end with a refresh.
            pApp = AppState.hostApplication
            pMxDoc = CType(pApp.Document, IMxDocument)
            pActiveView = pMxDoc.FocusMap
            pLocalEnvelope = pActiveView.Extent
            If m_DrawingEnabled1 = True Then
                ' Subscription happens only when switching on; when switching off, the handler
                ' stays attached but draws nothing because it checks the flag.
                m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
                pFeatureLayer = LayerTools.GetFeatureLayerByName(SettingsModule.Settings.VerticesLayer2)
                If pFeatureLayer Is Nothing Then
                    Dim myDialogBox As New InputDialog2
                    Dim buff As String

                    ' The current view extent is passed to the dialog along with localized prompts
                    ' for choosing or creating the vertices layer.
                    buff = myDialogBox.getModalResult(ET.LanguageStrings.GetString(ET.LanguageStrings.select_vertices_layer), ET.LanguageStrings.GetString(ET.LanguageStrings.frmgeojoin_inputFC), ET.LanguageStrings.GetString(ET.LanguageStrings.frmgeojoin_inputFC), pLocalEnvelope, ET.LanguageStrings.GetString(ET.LanguageStrings.create_vertices_layer), False, False, False)
                    If Len(buff) > 0 Then
                        SettingsModule.Settings.VerticesLayer2 = buff
                    Else
                        ' If the dialog returns an empty string, the localized input feature class
                        ' caption is stored as the layer name instead.
                        SettingsModule.Settings.VerticesLayer2 = ET.LanguageStrings.GetString(ET.LanguageStrings.frmgeojoin_inputFC)
                    End If
                    SettingsModule.Settings.Save()
                End If

            End If

            ' The redraw raises AfterDraw, so markers appear when the toggle is on and disappear
            ' when it is off.
            pActiveView.Refresh()

        Catch ex As System.Exception
            ' On any error the toggle is forced off, so the button shows unchecked and the draw
            ' handler stops painting.
            m_DrawingEnabled1 = False
            Dim result As MsgBoxResult = MsgBox("An unexpected error has occurred." & vbNewLine & "Error Number. " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbNewLine & "OnClick", MsgBoxStyle.OkOnly)
        Finally
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pActiveView)
        End Try
    End Sub

    ''' <summary>
    ''' AfterDraw supplies the display being drawn and the current draw phase; the parameter named
    ''' ElementType carries that phase.
    ''' </summary>
    Private Sub searchElementByTypeinFeature(ByVal pDisplay As IDisplay, ByVal ElementType As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Dim map_scale As Long
        Dim rectEnv As tagRECT
        Dim loop_var As Long
        Dim pDispTransformation As IDisplayTransformation
        Dim pLayer As IFeatureLayer
        Dim pMap As IMap
        Dim pEditLayers As IEditLayers
        Dim pActiveView As IActiveView
        Dim pEnvelope As IEnvelope
        Dim pMarkerSymbol As ISimpleMarkerSymbol
        Dim pRGBColor As IRgbColor
        Dim pPoint As IPoint
        Dim pGeoDS As IGeoDataset
        Dim pSR As ISpatialReference
        Dim pPntColl As IPointCollection
        Dim pic As Integer
        Dim maxcount As Integer
        Dim barinepotreben As Double
        Dim tolerance1, tolerance2 As Double
        Dim pMxDoc As IMxDocument
        pMxDoc = Nothing
        pMap = Nothing

        Try

            ' The And operator evaluates both sides; markers are drawn only in the geography phase
            ' and only while the toggle is on.
            If ElementType = esriViewDrawPhase.esriViewGeography And m_DrawingEnabled1 = True Then


                Dim pApp As IApplication = AppState.hostApplication
                pMxDoc = CType(pApp.Document, IMxDocument)
                pActiveView = pMxDoc.FocusMap
                pDispTransformation = pDisplay.DisplayTransformation

                'Set symbol for each vertices that are to be search for
                pMarkerSymbol = New SimpleMarkerSymbolClass
                ' A setting value that matches none of these cases keeps the default style of a
                ' freshly created marker symbol.
                Select Case SettingsModule.Settings.VertexMarker2
                    Case "Square"
                        pMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSSquare

                    Case "Circle"
                        pMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCircle


                    Case "Diamond"
                        pMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSDiamond


                    Case "X"
                        pMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSX
                End Select

                barinepotreben = SettingsModule.Settings.VertexSize2
                ' With a reference scale set, the marker size is raised to at least the width of
                ' one device pixel in map units. For example, a visible width of 1000 over a 500
                ' pixel frame gives 2, so a configured size of 1 becomes 2.2.
                If pMxDoc.FocusMap.ReferenceScale > 0 Then
                    rectEnv = pDispTransformation.DeviceFrame
                    loop_var = rectEnv.right - rectEnv.left
                    pEnvelope = pDispTransformation.VisibleBounds
                    tolerance1 = pEnvelope.Width
                    tolerance2 = tolerance1 / loop_var
                    If barinepotreben < tolerance2 Then
                        barinepotreben = tolerance2 * 1.1
                    End If
                End If
                pMarkerSymbol.Size = barinepotreben
                pMarkerSymbol.Angle = 0
                pRGBColor = New RgbColor
                pRGBColor.Red = SettingsModule.Settings.VertexColor2.R
                pRGBColor.Green = SettingsModule.Settings.VertexColor2.G
                pRGBColor.Blue = SettingsModule.Settings.VertexColor2.B

                pMarkerSymbol.Color = pRGBColor


                maxcount = SettingsModule.Settings.MaxVertices
                'search NOT for layer by name, but by comparing the Name property of layer.
                pLayer = LayerTools.GetFeatureLayerByName(SettingsModule.Settings.VerticesLayer2)
                ' Without the configured layer nothing is drawn; the Finally block still releases
                ' the document reference.
                If pLayer Is Nothing Then Exit Sub
                pGeoDS = pLayer

                pSR = pGeoDS.SpatialReference

                pMap = pMxDoc.FocusMap

                If pLayer.Visible = True Then
                    ' The helper receives the view, layer, layer spatial reference, toggle flag
                    ' and vertex limit; a Nothing result means there is nothing to draw.
                    pPntColl = GeometryAnalysis.ET_GetVertices(pActiveView, pLayer, pSR, m_DrawingEnabled1, maxcount)
                    If pPntColl Is Nothing Then Exit Sub

                    For pic = 0 To pPntColl.PointCount - 1

                        pPoint = pPntColl.Point(pic)
                        'Project the vertex into the map spatial reference
                        If Not pPoint.IsEmpty Then
                            ' Each point is given the layer's spatial reference before projecting,
                            ' so Project converts from layer coordinates into the map's
                            ' coordinates.
                            pPoint.SpatialReference = pSR
                            pPoint.Project(pMap.SpatialReference)

                            'If the point is not empty and has x and y values draw them
                            If Not pPoint.IsEmpty Then
                                pDisplay.SetSymbol(pMarkerSymbol)
                                pDisplay.DrawPoint(pPoint)
                            End If
                        End If
                    Next
                End If
            End If


            Exit Sub

        Catch ex As System.Exception
            Dim result As MsgBoxResult = MsgBox("An unexpected error has occurred." & vbNewLine & "Error Number. " & Err.Number & vbNewLine & Err.Description & vbNewLine & "Map scale: " & map_scale & vbNewLine & Err.Source & vbNewLine & "searchElementByTypeinFeature", MsgBoxStyle.OkOnly)

        Finally
            ' Only the document and map references go through the COM release helper; the other
            ' locals are simply set to Nothing.
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)


            pActiveView = Nothing
            pLayer = Nothing
            pEditLayers = Nothing
            pDispTransformation = Nothing
            pEnvelope = Nothing
            pPoint = Nothing
            pPntColl = Nothing
            pGeoDS = Nothing
            pSR = Nothing
        End Try
    End Sub
End Class

End Namespace
