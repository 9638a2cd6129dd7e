' Toggles an on-screen overlay that marks the vertices of one configured feature layer on the
' ArcMap focus map. OnCreate stores the host application and the editor. The editor's start and
' stop events record whether the configured layer is displayed, and on edit start a checked
' command re-hooks the focus map and refreshes it. OnClick flips m_Checked, hooks the focus map's
' AfterDraw event, asks for a layer name when the configured one cannot be found, and refreshes
' the view. ET_DrawVertices3 then paints a marker at each non-empty point from
' GeometryAnalysis.ET_GetVertices during the geography phase while m_Checked is True, drawing
' straight onto the display rather than adding graphic elements.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.geodatabase
Imports ESRI.ArcGIS.Geometry

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display

Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog

Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt


Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Bitmap
Imports System.Drawing.Printing
Imports System.ComponentModel

Imports GeometryTools

Namespace RenveTia
<ComClass(ETDrawVertices3.ClassId, ETDrawVertices3.InterfaceId, ETDrawVertices3.EventsId), _
 ProgId("RenveTia.ETDrawVertices3")> _
Public NotInheritable Class ETDrawVertices3
  Inherits BaseCommand

  ''' <summary>
  ''' These are the fixed COM identities tied to the class by the ComClass attribute. Changing
  ''' ClassId gives the command a new COM identity and a different registry key.
  ''' </summary>
  Public Const ClassId As String = "7028cad9-7316-4247-a568-6e3d6495d57e"
  Public Const InterfaceId As String = "7b324246-e0c8-468d-845e-7a47305858ef"
  Public Const EventsId As String = "11bee2f9-85cc-4e63-b7d9-b521dee397ea"

  ''' <summary>
  ''' Caption, message, tooltip and name all come from the shared gcl_Empty constant, so the button
  ''' is identified by its bitmap; help resolves against AppState.helpFile.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    m_category = gc_category
    m_caption = gcl_Empty
    m_message = gcl_Empty
    m_toolTip = gcl_Empty
    m_name = gcl_Empty
    m_helpID = 1029

    m_helpFile = AppState.helpFile

    '------------------------------------------------------------------------
    m_bitmap = ToolImages.draw_vertices3
    '------------------------------------------------------------------------
  End Sub


#Region "COM Registration Function(s)"
  ''' <summary>
  ''' Runs when the assembly is registered for COM and adds the class to ArcMap's MxCommands
  ''' category so it can be placed on a toolbar; UnregisterFunction below removes it again.
  ''' </summary>
  <ComRegisterFunction(), ComVisibleAttribute(False)> _
  Public Shared Sub RegisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryRegistration(registerType)
  End Sub
  <ComUnregisterFunction(), ComVisibleAttribute(False)> _
  Public Shared Sub UnregisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryUnregistration(registerType)
  End Sub

  Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
    ' Doubled braces in the format string are literal braces, so for this class the key reads
    ' HKEY_CLASSES_ROOT\CLSID\{7028cad9-7316-4247-a568-6e3d6495d57e}.
    Dim sKey As String = [String].Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
    ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
  End Sub

  Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
    Dim sKey As String = [String].Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
    ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
  End Sub

#End Region

#Region "Objects"

  ''' <summary>
  ''' m_pEditor and m_pEditorEvents hold the same editor object; the WithEvents copy is what routes
  ''' OnStartEditing and OnStopEditing to the handlers below.
  ''' </summary>
  Private m_pEditor As IEditor
  Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

  ''' <summary>
  ''' Set to the focus map when the overlay is on; assigning it connects ET_DrawVertices3 to that
  ''' map's AfterDraw. It is not cleared when the overlay is switched off, so the draw handler
  ''' relies on m_Checked to stop painting.
  ''' </summary>
  Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

#End Region

#Region "Output Variables"
  ''' <summary>
  ''' Written at edit start and stop from whether VerticesLayer3 is displayed, and forced to False
  ''' when the start handler fails.
  ''' </summary>
  Private m_VertexExists As Boolean

  ''' <summary>
  ''' Overlay on/off state: toggled by OnClick, reported through Checked so the button shows
  ''' pressed, and tested by the draw handler before anything is painted.
  ''' </summary>
  Private m_Checked As Boolean
#End Region

#Region "Get Objects"
  Private ReadOnly Property Editorx() As ESRI.ArcGIS.Editor.Editor
    Get
      Return m_pEditorEvents
    End Get
  End Property
  Private ReadOnly Property Mapx() As ESRI.ArcGIS.Carto.Map
    Get
      Return m_pActiveViewEvents
    End Get
  End Property
#End Region

  Public Overrides Sub OnCreate(hook As Object)
    Try
      LookupTables.mGetAVersion()

      ' Unless this weighted sum of four LookupTables entries, read after mGetAVersion, equals 28,
      ' the command returns here without storing the host application or hooking the editor, so no
      ' edit events ever reach it.
      If 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8) = 28 Then
        'do nothing
      Else
        m_enabled = False
        Exit Sub
      End If

      If Not hook Is Nothing Then

        ' Only an ArcMap hook is accepted; any other hook leaves AppState.hostApplication and the
        ' editor unset.
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
          AppState.hostApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

          m_pEditor = EditorAccess.GetEditor()
          m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
        End If

      End If

    Catch ex As Exception
      ' A failure only shows a message; whatever was assigned before it stays in place.
      MsgBox(Err.Description, MsgBoxStyle.OkOnly, gc_category)
    End Try

  End Sub

#Region "CheckExtension"

  Public Overrides ReadOnly Property Enabled() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property Checked() As Boolean
    Get
      Return m_Checked

    End Get
  End Property


#End Region

#Region "OnClick"
  ''' <summary>
  ''' On edit start the layer check is repeated, and if the overlay is already on, the current focus
  ''' map is hooked again and refreshed so the markers are redrawn on it.
  ''' </summary>
  Private Sub ETDrawVertices3_Enviro() Handles m_pEditorEvents.OnStartEditing
    Dim m_Document As IMxDocument
    Dim m_ActiveView As IActiveView

    m_Document = Nothing
    m_ActiveView = Nothing

    Try

      m_VertexExists = LayerTools.ET_IsLayerDisplayed(SettingsModule.Settings.VerticesLayer3)
      '--------------------------------------------------------------------------------------------------------------
      'm_VertexExists is an enviromental set up.  If the user turns them on then everytime navigation is used the
      'graphics are update or drawn or removed.
      '---------------------------------------------------------------------------------------------------------
      If m_Checked = True Then

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
        m_Document = CType(pApp.Document, IMxDocument)
        m_ActiveView = CType(m_Document.FocusMap, IActiveView)

        '--------------------------------------------------
        m_pActiveViewEvents = CType(m_Document.FocusMap, ESRI.ArcGIS.Carto.Map)
        '----------------------------------

        m_ActiveView.Refresh()

        m_ActiveView = Nothing
        m_Document = Nothing
      End If

      Exit Sub
    Catch ex As Exception
      m_VertexExists = False
      MsgBox("Error: " & Err.Number & " " & Err.Description & " " & Err.Source & _
             " Exit Sub ")

      Exit Sub
    Finally
      ' Finally also runs after both Exit Sub paths, so the document and view references are
      ' released whether or not the refresh succeeded.
      ComHelper.ET_ReleaseObject(m_Document)
      ComHelper.ET_ReleaseObject(m_ActiveView)
    End Try

  End Sub

  ''' <summary>
  ''' On edit stop only the layer-display flag is updated; the overlay keeps its current on/off
  ''' state.
  ''' </summary>
  Private Sub ETDrawVertices3_Disable() Handles m_pEditorEvents.OnStopEditing
    Try

      m_VertexExists = LayerTools.ET_IsLayerDisplayed(SettingsModule.Settings.VerticesLayer3)

    Catch ex As Exception
      MsgBox("Error: " & Err.Number & " " & Err.Description & " " & Err.Source & _
             " Exit Sub ")
    End Try

  End Sub

  Public Overrides Sub OnClick()
    Dim modelName As String

    Dim pEnv As IEnvelope

    Dim m_Document As IMxDocument
    Dim m_ActiveView As IActiveView

    m_Document = Nothing
    m_ActiveView = Nothing


    Try

      ' The toggle comes first so the Catch can undo it if any later step throws.
      m_Checked = Not m_Checked

      Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
      m_Document = CType(pApp.Document, IMxDocument)
      m_ActiveView = CType(m_Document.FocusMap, IActiveView)

      ' The current extent is passed to InputDialog2 below when a layer has to be chosen.
      pEnv = m_ActiveView.Extent

      '--------------------------------------------------
      If m_Checked = True Then

        ' Hooking AfterDraw before the refresh below lets the first redraw paint the markers. When
        ' unchecking, the same refresh repaints the map without them because the handler tests
        ' m_Checked.
        m_pActiveViewEvents = CType(m_Document.FocusMap, ESRI.ArcGIS.Carto.Map)

        Dim lyr As IFeatureLayer
        '--------------------------------------------
        lyr = LayerTools.ET_GetLayer(SettingsModule.Settings.VerticesLayer3)

        ' A missing layer triggers a prompt. A non-empty answer becomes VerticesLayer3, an empty
        ' one stores gc_Empty, and the settings are saved either way. The overlay stays checked
        ' even when nothing was chosen; the draw handler then exits at its own layer lookup.
        If lyr Is Nothing Then

          Dim pENVrf As New InputDialog2
          modelName = pENVrf.getModalResult("Set Vertices Layer3", "", gc_Empty, pEnv, "Feature Class", False, False, False)
          If Len(modelName) > 0 Then
            SettingsModule.Settings.VerticesLayer3 = modelName
          Else
            SettingsModule.Settings.VerticesLayer3 = gc_Empty
          End If
          SettingsModule.Settings.Save()
        End If

      End If
      '----------------------------------
      m_ActiveView.Refresh()

      Exit Sub
    Catch ex As Exception
      ' Errors are reported here, and m_Checked goes back to its value before the click.
      m_Checked = Not m_Checked
      MsgBox("Error: " & Err.Number & " " & Err.Description & " " & Err.Source & _
             " Exit Sub ")
      Exit Sub
    Finally
      ComHelper.ET_ReleaseObject(m_Document)
      ComHelper.ET_ReleaseObject(m_ActiveView)
    End Try

  End Sub

#End Region

#Region "Draw Vertices"
  ''' <summary>
  ''' Runs after each draw phase of the hooked map but acts only in the geography phase and only
  ''' while the overlay is on, so the markers are painted over the features just drawn.
  ''' </summary>
  Private Sub ET_DrawVertices3(ByVal pDisplay As IDisplay, ByVal drawPhase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
    Dim llTestVertex As Long
    Dim lpRect As tagRECT
    Dim ldViewWindow As Double
    Dim ipGeoDataset As IGeoDataset

    Dim pPntColl As ESRI.ArcGIS.Geometry.IPointCollection
    Dim lShp As Integer

    Dim pPnt As ESRI.ArcGIS.Geometry.IPoint

    Dim m_ActiveView As IActiveView
    Dim m_DisplayTransformation As IDisplayTransformation
    Dim m_EditLayers As IEditLayers
    Dim pEnv As IEnvelope

    Dim llLayerCount As Long
    Dim lylLayers As IFeatureLayer
    Dim pnymMap As IMap
    Dim lngValue As Double
    Dim m_pSpatialRefereence As ISpatialReference

    Dim m_pSimpleMarkerSymbol As ISimpleMarkerSymbol

    Dim m_Document As IMxDocument = Nothing
    pnymMap = Nothing

    Try

      If (drawPhase = esriViewDrawPhase.esriViewGeography) And (m_Checked = True) Then
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
        m_Document = CType(pApp.Document, IMxDocument)
        m_ActiveView = CType(m_Document.FocusMap, IActiveView)

        '--------------------------------------------------
        m_DisplayTransformation = pDisplay.DisplayTransformation

        'set the marker symbology.
        m_pSimpleMarkerSymbol = New SimpleMarkerSymbol
        ' A marker setting outside these four cases keeps the new symbol's default style.
        Select Case SettingsModule.Settings.VertexMarker3
          Case "star"
            m_pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSSquare
          Case "circle"
            m_pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCircle
          Case "diamond"
            m_pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSDiamond
          Case "X"
            m_pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSX
        End Select


        'set the size
        ldViewWindow = SettingsModule.Settings.VertexSize3
        ' With a reference scale set, the size is raised to at least the visible width per device
        ' pixel. Example: 5000 units across a 1000-pixel frame gives 5; a VertexSize3 of 3 becomes
        ' 5.5 after the 1.1 factor, while 8 stays 8. With no reference scale VertexSize3 is used
        ' as is.
        Select Case m_Document.FocusMap.ReferenceScale
          Case Is > 0
            lpRect = m_DisplayTransformation.DeviceFrame

            llTestVertex = lpRect.right - lpRect.left

            pEnv = m_DisplayTransformation.VisibleBounds
            lngValue = pEnv.Width

            Dim lngTestValue As Double
            lngTestValue = lngValue / llTestVertex

            If ldViewWindow < lngTestValue Then
              ldViewWindow = lngTestValue * 1.1
            End If
        End Select

        m_pSimpleMarkerSymbol.Size = (ldViewWindow)
        m_pSimpleMarkerSymbol.Angle = 0

        'declare a new color object
        Dim m_pColor As IRgbColor = New RgbColor
        'get the color from the color symbol 
        m_pColor.Red = SettingsModule.Settings.VertexColor3.R
        m_pColor.Green = SettingsModule.Settings.VertexColor3.G
        m_pColor.Blue = SettingsModule.Settings.VertexColor3.B

        'assign the selected color to the simple marker symbol 
        m_pSimpleMarkerSymbol.Color = CType(m_pColor, IColor)

        'set the maximum number of vertice that can be drawn
        lShp = SettingsModule.Settings.MaxVertices
        '---------------------------------------------
        lylLayers = LayerTools.ET_GetLayer(SettingsModule.Settings.VerticesLayer3)
        ' Exit Sub here still runs the Finally block, which releases the document and map.
        If lylLayers Is Nothing Then Exit Sub

        ipGeoDataset = lylLayers
        '----------------------------
        m_pSpatialRefereence = ipGeoDataset.SpatialReference
        pnymMap = m_Document.FocusMap

        If lylLayers.Visible = True Then

          ' The points are taken in the layer's coordinate system. Each one is tagged with that
          ' spatial reference and then projected into the map's before it is drawn.
          pPntColl = GeometryAnalysis.ET_GetVertices(m_ActiveView, lylLayers, m_pSpatialRefereence, m_Checked, lShp)
          If pPntColl Is Nothing Then Exit Sub

          Dim lPnt As Integer

          For lPnt = 0 To pPntColl.PointCount - 1

            pPnt = pPntColl.Point(lPnt)

            ' Empty points are skipped both before and after Project, so a point left empty by
            ' projection is dropped rather than drawn.
            If pPnt.IsEmpty = True Then GoTo NextPoint

            pPnt.SpatialReference = m_pSpatialRefereence

            pPnt.Project(pnymMap.SpatialReference)

            If pPnt.IsEmpty = True Then GoTo NextPoint

            pDisplay.SetSymbol(m_pSimpleMarkerSymbol)
            pDisplay.DrawPoint(pPnt)
NextPoint:
          Next lPnt

        End If

      End If
      '--------------------------------------------------

      Exit Sub

    Catch ex As Exception
      ' Because this handler fires on every redraw, an error that persists shows a message on each
      ' refresh while the overlay is on.
      MsgBox("Error: " & Err.Number & " " & Err.Description & _
             " llLayerCount:" & llLayerCount & _
             " Source: " & Err.Source & " Exit Sub")

      Exit Sub
    Finally
      ' Only the document and map go through ET_ReleaseObject; the other locals are simply set to
      ' Nothing.
      ComHelper.ET_ReleaseObject(m_Document)
      ComHelper.ET_ReleaseObject(pnymMap)
      m_ActiveView = Nothing
      lylLayers = Nothing
      m_EditLayers = Nothing
      m_DisplayTransformation = Nothing
      pEnv = Nothing
      pPnt = Nothing
      pPntColl = Nothing
      ipGeoDataset = Nothing
      m_pSpatialRefereence = Nothing
    End Try


  End Sub


#End Region

End Class
End Namespace
