' Provides an ArcMap tool that passes the navigation base layer's features inside a dragged
' rectangle to GraphicsService.ET_EACircleGraphics. Enabled allows the tool only while the base
' map form names a found layer with an EA_Radius field. OnClick, run when the tool is picked,
' caches the focus map's view and display and hooks its AfterDraw event. OnMouseDown then tracks a
' rubber-band envelope, reads EA_TotalPoints for it and opens a feature cursor over it. It hands
' that cursor, the model name and the point total to the graphics routine.
Imports System.Runtime.InteropServices

Imports System.Windows.Forms

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display

Imports System.IO

Imports GeometryTools


Namespace RenveTia
<ComClass(ETEACircleGraphics.ClassId, ETEACircleGraphics.InterfaceId, ETEACircleGraphics.EventsId), _
 ProgId("RenveTia.ETEACircleGraphics")> _
Public NotInheritable Class ETEACircleGraphics
  Inherits BaseTool

  ''' <summary>
  ''' These are the fixed COM identities bound by the ComClass attribute; changing ClassId gives the
  ''' tool a new COM identity and registry key.
  ''' </summary>
  Public Const ClassId As String = "705c8b61-bfe9-4895-83ef-d8f2f25abbe1"
  Public Const InterfaceId As String = "0d1e1915-acb5-4378-9b31-a8ec54c7fbab"
  Public Const EventsId As String = "c5d06546-dfff-43da-a1ba-630a2fc1b8fd"

  Public Sub New()

    MyBase.New()

    m_category = gc_category
    m_caption = "Create EA Circle Graphics"
    m_message = "RenveTia Draw EA Circle Graphics"
    m_toolTip = "RenveTia Draw EA Circle Graphics"
    m_name = gcl_Empty 'localizable text 
    m_helpID = 1056
    m_helpFile = AppState.helpFile

    ' '' get bitmap of the button
    '------------------------------------------------------------------------
    m_bitmap = ToolImages.eacircle_g1
    '------------------------------------------------------------------------


    ' get the cursor of the tool 
    Try
      ' The cursor is built from resource bytes. Any failure is swallowed and m_cursor stays
      ' unset, so the constructor never fails over the cursor.
      Dim FileSteam As New System.IO.MemoryStream(ToolImages.Select_Rect_ET)
      m_cursor = New Cursor(FileSteam)

    Catch ex As Exception

    End Try


  End Sub

#Region "COM Registration Function(s)"
  ''' <summary>
  ''' Runs when the assembly is registered for COM and adds the class to ArcMap's MxCommands
  ''' category; UnregisterFunction reverses it.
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
    ' The doubled braces produce literal braces, giving
    ' HKEY_CLASSES_ROOT\CLSID\{705c8b61-bfe9-4895-83ef-d8f2f25abbe1} for this class.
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
  ''' Holds the cached result of the last Enabled query. OnCreate copies it into m_enabled, so it is
  ''' False there unless Enabled has already been queried.
  ''' </summary>
  Private _ETEACircleGraphicsEnabled As Boolean
  ''' <summary>
  ''' Read by the AfterDraw handler, which refreshes once while it holds "graphics" and then
  ''' switches it to "result".
  ''' </summary>
  Private m_Mode As String

  ''' <summary>
  ''' Filled by OnClick. OnMouseDown declares a local of the same name, so that method's cleanup
  ''' never clears this field.
  ''' </summary>
  Private m_ActiveView As IActiveView
  Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

  Private m_DisplayTransformation As IDisplayTransformation
  Private m_pScreenDisp As IScreenDisplay

#End Region

#Region "Mouse Position"
  ''' <summary>
  ''' The last pointer position, overwritten on every mouse move.
  ''' </summary>
  Private m_X As Integer
  Private m_Y As Integer
#End Region

  ''' <summary>
  ''' Set True when a mouse button goes down in the map.
  ''' </summary>
  Private m_IsMouseIn As Boolean


#Region "Get Objects"
  Private ReadOnly Property MapX() As ESRI.ArcGIS.Carto.Map
    Get
      Return m_pActiveViewEvents
    End Get
  End Property

#End Region


  Public Overrides Sub OnCreate(ByVal hook As Object)

    Try
      LookupTables.mGetAVersion()

      ' Unless this sum equals 28, the tool is disabled here and the hook is never stored.
      If 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8) = 28 Then
        'do nothing
      Else
        m_enabled = False
        Exit Sub
      End If

      If Not hook Is Nothing Then

        ' Only an ArcMap hook is kept; any other hook disables the tool.
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
          AppState.hostApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

          m_enabled = _ETEACircleGraphicsEnabled

        Else
          m_enabled = False
        End If

      End If

    Catch ex As Exception
      MsgBox(Err.Description, MsgBoxStyle.OkOnly, gc_category)
    End Try
  End Sub


#Region "CheckExtension"
  Public Overrides ReadOnly Property Enabled() As Boolean
    Get
      Dim m_BaseLayer As IFeatureLayer
      ' Each query re-evaluates. A missing base map form, a blank name after trimming, a layer
      ' that cannot be found or a layer without EA_Radius all yield False. Example: "  Roads " is
      ' looked up as "Roads", and if that layer lacks EA_Radius the tool stays disabled.
      If AppState.m_frmBaseMap Is Nothing Then Return False
      If Len(Trim(AppState.m_frmBaseMap.uciNavigationBaseLayer.Text)) > 0 Then

        Dim m_LayerName As String
        m_LayerName = Trim(AppState.m_frmBaseMap.uciNavigationBaseLayer.Text)

        m_BaseLayer = LayerTools.ET_GetLayer(m_LayerName)

        If m_BaseLayer Is Nothing Then
          _ETEACircleGraphicsEnabled = False
          Return False
        End If

        _ETEACircleGraphicsEnabled = LayerTools.ET_IsFieldInFields("EA_Radius", m_BaseLayer)
      Else
        _ETEACircleGraphicsEnabled = False
      End If


      Return _ETEACircleGraphicsEnabled

    End Get
  End Property

#End Region

  ''' <summary>
  ''' Switching m_Mode to "result" right after the refresh keeps later draws from refreshing again;
  ''' in any other mode nothing happens. It needs m_ActiveView from OnClick, which is also where
  ''' this event gets hooked.
  ''' </summary>
  Private Sub ETEACircleGraphics_Draw(ByVal pDisplay As IDisplay, ByVal drawPhase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

    Try
      Select Case m_Mode
        Case Is = "graphics"
          m_ActiveView.Refresh()
          m_Mode = "result"
      End Select


    Catch ex As Exception
      MsgBox("Error: " & Err.Number & " " & Err.Description & " " & Err.Source & _
             " Exit Sub ")

    End Try
  End Sub

  ''' <summary>
  ''' Runs when the tool is selected. It caches the focus map's view, display transformation and
  ''' screen display and hooks AfterDraw, so it always precedes any refresh by the draw handler.
  ''' </summary>
  Public Overrides Sub OnClick()
    Dim pApp As ESRI.ArcGIS.Framework.IApplication
    Dim pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument

    pApp = CType(AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
    pDoc = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)

    m_ActiveView = CType(pDoc.FocusMap, ESRI.ArcGIS.Carto.IActiveView)
    m_DisplayTransformation = m_ActiveView.ScreenDisplay.DisplayTransformation
    m_pActiveViewEvents = CType(pDoc.FocusMap, ESRI.ArcGIS.Carto.Map)

    m_pScreenDisp = m_ActiveView.ScreenDisplay
  End Sub


  ''' <summary>
  ''' Key code 113 opens help through AppState.ET_ShowHelp; other keys are ignored and any error is
  ''' swallowed.
  ''' </summary>
  Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    Try
      Select Case keyCode
        Case 113
          AppState.ET_ShowHelp(0, gc_NORTENIX_help)
      End Select

    Catch ex As Exception
    End Try

  End Sub

  Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
  End Sub

#Region "Mouse Commands"
  Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    Dim m_InvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
    Dim pRubberband As IRubberBand
    Dim m_Envelope As IEnvelope
    Dim m_Area As IArea

    Dim m_FeatureCursor As IFeatureCursor

    Dim m_ActiveView As IActiveView
    Dim m_FeatureLayer As IFeatureLayer
    Dim m_FeatureClass As IFeatureClass
    Dim m_GeoDataset As IGeoDataset
    Dim m_SpatialReference As ISpatialReference
    Dim m_Map As ESRI.ArcGIS.Carto.IMap
    Dim m_Document As IMxDocument = Nothing
    Dim m_IMouseCursor As ESRI.ArcGIS.Framework.IMouseCursor
    Dim m_TotalPoints As Integer

    m_Map = Nothing

    m_FeatureCursor = Nothing

    Try
      pRubberband = New ESRI.ArcGIS.Display.RubberEnvelope
      m_IsMouseIn = True
      Dim pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
      Dim pApp As ESRI.ArcGIS.Framework.IApplication

      pApp = CType(AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
      pDoc = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)

      m_Document = pDoc
      m_Map = m_Document.FocusMap
      m_ActiveView = CType(m_Map, IActiveView)
      ' The layer and model names come from the base map form; if that form is absent the access
      ' throws and the Catch reports it.
      Dim mstrBaseLayer As String = Trim(AppState.m_frmBaseMap.uciNavigationBaseLayer.Text)
      Dim pModel As String = AppState.m_frmBaseMap.uciNavigationModel.Text
      m_FeatureLayer = LayerTools.ET_GetLayer(mstrBaseLayer)

      If m_FeatureLayer Is Nothing Then
        Exit Sub
      End If

      m_FeatureClass = m_FeatureLayer.FeatureClass

      If m_FeatureClass Is Nothing Then
        Exit Sub
      End If
      m_GeoDataset = m_FeatureClass
      m_SpatialReference = m_GeoDataset.SpatialReference

      ' TrackNew lets the user drag a rectangle on the screen display and returns it in map
      ' coordinates; Nothing ends the click here.
      m_Envelope = pRubberband.TrackNew(m_Document.ActiveView.ScreenDisplay, Nothing)


      If m_Envelope Is Nothing Then Exit Sub
      ' The envelope is tagged with the map's spatial reference and projected into the feature
      ' class's, so the field lookup and cursor query below work in the layer's own coordinates.
      m_Envelope.SpatialReference = m_Map.SpatialReference
      m_Envelope.Project(m_SpatialReference)


      'get the total points defined in the EA_TotalPoints field
      m_TotalPoints = LayerTools.ET_GetFieldValuewithQI(m_Envelope, m_FeatureClass, m_SpatialReference, "EA_TotalPoints")
      ' A zero or negative total stops the tool before any cursor is opened.
      If m_TotalPoints <= 0 Then Exit Sub

      m_Area = m_Envelope
      'Everything has to be set.  There is no graphic rubber band that is going to work
      m_FeatureCursor = LayerTools.ET_GetFeatureCursorfromEnvelope(m_Envelope, m_FeatureClass, m_SpatialReference, "EA_TotalPoints", 474)

      m_IMouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
      m_IMouseCursor.SetCursor(2)

      Dim varResults As Boolean
      ' The feature cursor is released in Finally as soon as this call returns, so it is valid
      ' only for the duration of the call.
      varResults = GraphicsService.ET_EACircleGraphics(m_FeatureCursor, pModel, m_TotalPoints, CType(AppState.hostApplication, ESRI.ArcGIS.Framework.AppRef))

      Exit Sub
    Catch ex As Exception
      MsgBox("Error: " & Err.Number & " " & Err.Description & _
             " " & Err.Source & " Exit Sub ")
      Exit Sub
    Finally
      m_Document = Nothing
      m_Map = Nothing
      ' Only the feature cursor goes through ET_ReleaseObject; the m_ActiveView set to Nothing
      ' below is the method's local, not the class field.
      ComHelper.ET_ReleaseObject(m_FeatureCursor)

      m_ActiveView = Nothing
      m_Envelope = Nothing
      pRubberband = Nothing
      m_FeatureLayer = Nothing
      m_FeatureClass = Nothing
      m_SpatialReference = Nothing
      m_InvalidArea = Nothing
      m_IMouseCursor = Nothing
      m_GeoDataset = Nothing

    End Try


  End Sub

  ''' <summary>
  ''' Records the pointer position in m_X and m_Y; any error shows a message box.
  ''' </summary>
  Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    Try
      m_X = X
      m_Y = Y

    Catch ex As Exception
      MsgBox("Error: " & Err.Number & " " & Err.Description & " " & Err.Source & _
             " Exit Sub ")

    End Try

  End Sub
#End Region

  ''' <summary>
  ''' Release does nothing, because TrackNew in OnMouseDown already handles the whole drag.
  ''' </summary>
  Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

  End Sub

End Class
End Namespace
