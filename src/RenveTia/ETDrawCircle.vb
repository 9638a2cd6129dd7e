' An ArcMap editing tool that adds a full circle to the current edit layer, either by dragging
' from a snapped center point or from a typed center and radius. Mouse moves keep the snapped
' cursor position in m_pLastVisitedMapPoint. OnMouseDown fixes the center and starts a rubber-band
' circle, and OnMouseUp stops it and passes the curve to DrawPolyCurve. The S, R, D, A and C keys
' open modal dialogs that change densify tolerances, radius mode, priority or action, and a typed
' center; once both a typed center and radius exist, the circle is built directly. DrawPolyCurve
' densifies, projects and simplifies the circle into a polygon and stores it inside one editor
' operation.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports GeometryTools
'____________________________________________________

Namespace RenveTia
<ComClass(ETDrawCircle.ClassId, ETDrawCircle.InterfaceId, ETDrawCircle.EventsId), ProgId("RenveTia.ETDrawCircle")> _
Public NotInheritable Class ETDrawCircle
    Inherits BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "6f6952f6-6f4c-42d7-bb88-51bcf28873da"
    Public Const InterfaceId As String = "bd2a62ac-a0f8-4f7f-9c9c-34302d7e8fc5"
    Public Const EventsId As String = "b0c8dc14-f931-425e-b916-cc62f04c1623"
#End Region

    ''' <summary>
    ''' Editor obtained in OnCreate; the same object is cast to ISnapEnvironment and IEditLayers
    ''' elsewhere in the class.
    ''' </summary>
    Private m_pEditor As IEditor
    ''' <summary>
    ''' Same editor held WithEvents, so that task-change and sketch-modified events can recompute
    ''' m_bEnabled and the layer type.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor 'IEditorEvents
    ''' <summary>
    ''' Focus map held WithEvents so AfterDraw fires; it is assigned in OnClick, so no view events
    ''' arrive before the tool is clicked.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map 'IActiveViewEvents
    ''' <summary>
    ''' Value reported by Enabled; recomputed from whether a feature is selected in either of two
    ''' resource-named feature classes.
    ''' </summary>
    Private m_bEnabled As Boolean
    Private mcCommand As String
    Private m_ActiveView As IActiveView
    Private m_DisplayTransformation As IDisplayTransformation
    Private m_ScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last screen coordinates seen by OnMouseMove; OnKeyUp converts them to a map point to place
    ''' its dialogs near the cursor.
    ''' </summary>
    Private m_X As Integer
    Private m_Y As Integer
    ''' <summary>
    ''' True while the dotted keyed-radius preview exists, so OnMouseMove only moves it instead of
    ''' rebuilding it on every move.
    ''' </summary>
    Private m_bShowDottedline As Boolean
    Private m_pNewCircleFeedback As INewCircleFeedback
    Private m_arrayPoints As IPoint
    Private m_pStatusBar As IStatusBar ' stores the application's status bar
    Private m_TargetEnv As IEnvelope  'stores the modal dialog's envelope
    Private lPrevToolHelpID As Long  'stores current help id while dlg form is displayed
    Private pSnapEnvironment As ISnapEnvironment
    ''' <summary>
    ''' Snapped map location under the cursor; it is both the drag center and the position of the
    ''' XOR snap agent, which must be inverted at the same point again to erase it.
    ''' </summary>
    Private m_pLastVisitedMapPoint As IPoint
    ''' <summary>
    ''' False until the first mouse move, so that no agent is erased before one has been drawn.
    ''' </summary>
    Private isDrawing As Boolean
    ''' <summary>
    ''' Set from the current edit layer's shape type; only polyline and polygon classes change it,
    ''' and any other type leaves the previous value.
    ''' </summary>
    Private m_bIsPolygonLayer As Boolean
    Private m_bUseKeyInRadius As Boolean
    ''' <summary>
    ''' In drag mode each mouse move overwrites this with the distance from the center; in keyed
    ''' mode it comes from the R dialog.
    ''' </summary>
    Private m_dCircleRadius As Double
    ''' <summary>
    ''' True after C yields a valid typed center; drawing a circle or any mouse up clears it.
    ''' </summary>
    Private m_bUseKeyInCenter As Boolean
    Private m_pCircleCenter As IPoint
    ''' <summary>
    ''' Center of the circle currently being made; status-bar distances during a drag are measured
    ''' from it.
    ''' </summary>
    Private m_pFixedCenterPoint As IPoint
    Private m_pMoveGeometryFeedback As IMoveGeometryFeedback
    ''' <summary>
    ''' Map scale at the time the dotted preview was built; Refresh discards the preview when the
    ''' scale no longer matches.
    ''' </summary>
    Private m_dMapScale As Double

    'A creatable COM class must have a Public Sub New() 
    'with no parameters, otherwise, the class will not be 
    'registered in the COM registry and cannot be created 
    'via CreateObject.
    Public Sub New()
        MyBase.New()

        ' Caption, message, tooltip and name all come from the resource strings, so the UI text
        ' changes there rather than here.
        MyBase.m_category = ET.Res_Strings.ETTool_Category
        MyBase.m_caption = ET.Res_Strings.ETDrawCircleCaption
        MyBase.m_message = ET.Res_Strings.ETDrawCircleState
        MyBase.m_toolTip = ET.Res_Strings.ETDrawCircleTip
        MyBase.m_name = ET.Res_Strings.ETDrawCircleName
        MyBase.m_helpID = 1015

        'Specify the local help file 
        MyBase.m_helpFile = AppState.helpFile

        'ToolBar bitmap
        MyBase.m_bitmap = ToolImages.circle_poly1
        'Cursor used for the tool
        Try
            ' Cursor is built from embedded cursor bytes; if that fails, the exception is
            ' swallowed and the default cursor stays.
            Dim ms As New IO.MemoryStream(ToolImages.CROSS02)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

#Region "COM Registration Function(s)"
    'Requires the RenveTia tool to register ArcMap commands
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Registration only adds the class GUID to the ArcMap commands category, so the command
        ' appears in ArcMap's customize list.
        ArcGISCategoryRegistration(registerType)
    End Sub

    'Requires the RenveTia tool to un-register ArcMap commands
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key is a resource format string with the type's GUID inserted.
        Dim categoryKey As String = String.Format(ET.Res_Strings.ArcMapCommands_RegKey, registerType.GUID)
        'Register this command 
        MxCommands.Register(categoryKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim categoryKey As String = String.Format(ET.Res_Strings.ArcMapCommands_RegKey, registerType.GUID)
        'Un-register this command
        MxCommands.Unregister(categoryKey)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' A weighted sum of four LookupTables digits must equal a fixed value, or the tool
            ' stays disabled and never hooks the editor.
            LookupTables.InitErrorHandler()

            Dim iVerifyCode As Integer
            'check application verification
            iVerifyCode = 2 * LookupTables.checkDigits(5) + LookupTables.checkDigits(2) + LookupTables.checkDigits(9) + 2 * LookupTables.checkDigits(8)
            If iVerifyCode <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then

                ' Only an ArcMap host is accepted; any other hook disables the tool, and a Nothing
                ' hook leaves it unhooked.
                If TypeOf hook Is IMxApplication Then
                    'Re-assign hook object to tool's local mxApplication variable 
                    AppState.hostApplication = hook
                    m_pEditor = EditorAccess.GetEditor()
                    ' Assigning to the WithEvents field subscribes the editor event handlers
                    ' below.
                    m_pEditorEvents = m_pEditor

                    ' Enablement is computed only if an edit session is already running; otherwise
                    ' m_bEnabled stays False until an editor event recomputes it.
                    If m_pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then

                        m_bEnabled = LayerTools.IsFeatureSelected(ET.Res_Strings.mstrYellowFC)
                        m_bEnabled = m_bEnabled Or LayerTools.IsFeatureSelected(ET.Res_Strings.mstrRedFC, False, False)

                    End If
                    ' Gives InvertAgent and the first mouse down a point to use before any mouse
                    ' move has occurred.
                    m_pLastVisitedMapPoint = New PointClass

                    pSnapEnvironment = m_pEditor

                Else

                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Any failure during creation only shows the error; fields set before the failure
            ' remain as they are.
            MsgBox(Err.Description, , ET.Res_Strings.ETTool_Category)
        End Try
    End Sub
    Public Overrides Function Deactivate() As Boolean
        ' Inverting the agent at its last position erases the XOR snap marker drawn by
        ' OnMouseMove.
        m_pEditor.InvertAgent(m_pLastVisitedMapPoint, 0)
        ' The dotted keyed-radius preview is cleared and dropped, so the next keyed-radius move
        ' rebuilds it.
        If Not m_pMoveGeometryFeedback Is Nothing Then
            m_pMoveGeometryFeedback.ClearGeometry()
            m_ActiveView.Refresh()
            m_bShowDottedline = False
            m_pMoveGeometryFeedback = Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returning True tells ArcMap the right click was handled, so no context menu is shown while
    ''' the tool is active.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
    End Property
     
    ''' <summary>
    ''' Runs when the editor task changes: recomputes enablement and, only if enabled, reads the
    ''' current edit layer's geometry type.
    ''' </summary>
    Private Sub m_pEditorEvents_OnCurrentTaskChanged() Handles m_pEditorEvents.OnCurrentTaskChanged
        Try
            'do we need to enable the control? feature selected
            m_bEnabled = LayerTools.IsFeatureSelected(ET.Res_Strings.mstrYellowFC)
            m_bEnabled = m_bEnabled Or LayerTools.IsFeatureSelected(ET.Res_Strings.mstrRedFC, False, False)
            If m_bEnabled Then

                Dim pEditLayers As IEditLayers = m_pEditor
                Dim pFClass As IFeatureClass = pEditLayers.CurrentLayer.FeatureClass
                If pFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    m_bIsPolygonLayer = False
                ElseIf pFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    m_bIsPolygonLayer = True
                End If
            End If
        Catch ex As Exception
            ' A failure here, for example no current layer, disables the tool as well as reporting
            ' the error.
            m_bEnabled = False
            MsgBox("Error Code: " & Err.Number & " - " & Err.Description & _
                    " - " & Err.Source & vbCrLf & _
                    "Failed to check GeoType of the selected layer!")
        End Try
    End Sub

    ''' <summary>
    ''' Wired to OnSketchModified; it repeats the enablement and layer-type check, but on failure it
    ''' keeps whatever m_bEnabled was computed.
    ''' </summary>
    Private Sub m_pEditorEvents_OnEndOperation() Handles m_pEditorEvents.OnSketchModified
        Try
            m_bEnabled = LayerTools.IsFeatureSelected(ET.Res_Strings.mstrYellowFC)
            m_bEnabled = m_bEnabled Or LayerTools.IsFeatureSelected(ET.Res_Strings.mstrRedFC, False, False)


            If m_bEnabled Then
                Dim pEditLayers As IEditLayers = m_pEditor
                Dim pFClass As IFeatureClass = pEditLayers.CurrentLayer.FeatureClass
                If pFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    m_bIsPolygonLayer = False
                ElseIf pFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    m_bIsPolygonLayer = True
                End If
            End If
        Catch ex As Exception
            MsgBox("Error Code: " & Err.Number & " - " & Err.Description & _
                    " - " & Err.Source & vbCrLf & _
                    "Failed to check GeoType of the selected layer!")
        End Try
    End Sub 'm_pEditorEvents_OnEndOperation

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        ' Refreshes the map once after a zoom so that the dotted line graphic is cleared
        Try
            ' When mcCommand is "Zoom", one extra refresh happens and the value becomes "PanZoom",
            ' so later draws do not refresh again.
            If mcCommand = "Zoom" Then
                m_ActiveView.Refresh()
                mcCommand = "PanZoom"
            End If
        Catch ex As Exception
            MsgBox("Error Code: " & Err.Number & " - " & Err.Description & _
                   " - " & Err.Source & vbCrLf & _
                   "Failed to refresh the map screen for Zoom/Pan function!")
        End Try
    End Sub



    ''' <summary>
    ''' Captures the view objects that every mouse and key handler uses; these handlers depend on
    ''' OnClick having run first.
    ''' </summary>
    Public Overrides Sub OnClick()
        ' Application initializations
        Dim pApplication As IApplication = AppState.hostApplication
        Dim pDoc As IMxDocument = pApplication.Document
        Try
            ' Store the active view as an IActiveView variable 
            m_ActiveView = pDoc.FocusMap

            'Instantiate display transformation object
            m_DisplayTransformation = m_ActiveView.ScreenDisplay.DisplayTransformation

            ' Store the focus map for its view events
            m_pActiveViewEvents = pDoc.FocusMap

            ' Store the screen display object as a global variable 
            m_ScreenDisplay = m_ActiveView.ScreenDisplay

            ' Store the Status Bar Object
            m_pStatusBar = pApplication.StatusBar

            'Initialize variables
            lPrevToolHelpID = 0
            isDrawing = False

            ' Layer type is read again here so that DrawPolyCurve matches the layer that is
            ' current when the tool is picked; errors in this block are ignored silently.
            Dim pEditLayers As IEditLayers = m_pEditor
            Dim pFClass As IFeatureClass = pEditLayers.CurrentLayer.FeatureClass
            If pFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                m_bIsPolygonLayer = False
            ElseIf pFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                m_bIsPolygonLayer = True
            End If

        Catch ex As Exception
        Finally
            ' Only the document reference is released; the view, display and status bar stay held
            ' in fields.
            ComHelper.ET_ReleaseObject(pDoc) 'release com object reference
        End Try
    End Sub


    ''' <summary>
    ''' Keyboard shortcuts: S sets densify tolerances, R enters keyed-radius mode, D returns to drag
    ''' mode, A sets priority or polygon action, and C types a center.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim Ret As Boolean
        Dim cets, ces, cetmp As String
        cets = String.Empty  'initialize to empty string

        Dim pSetTitle As InputDialog2 = New InputDialog2
        Dim pSetRadius As InputDialog3 = New InputDialog3
        Dim pAsker As New InputDialog
        Try
            ' Any key release first removes the dotted preview, so a dialog never opens over it.
            If Not m_pMoveGeometryFeedback Is Nothing Then
                m_pMoveGeometryFeedback.ClearGeometry()
                m_ActiveView.Refresh()
                m_bShowDottedline = False
            End If

            Dim pPctCenter As IPoint
            ' The cursor's map point envelope, scaled by 1.1, is passed to each dialog as its
            ' placement.
            pPctCenter = m_DisplayTransformation.ToMapPoint(m_X, m_Y)
            Dim pEnv As IEnvelope
            pEnv = pPctCenter.Envelope
            pEnv.Expand(1.1, 1.1, True)
            Select Case keyCode
                Case Keys.S
                    Dim PropTitle, PropTitle2 As Double
                    PropTitle = SettingsModule.Settings.DenTol1
                    PropTitle2 = SettingsModule.Settings.DenTol2
                    cets = pAsker.getModalResult(ET.Res_Strings.EtSetgenTitle, PropTitle, PropTitle2, ET.Res_Strings.EtSetdenTitle, ET.Res_Strings.EtSetgenInst, "", "", False, False, pEnv)

                    ' The dialog returns "value1,value2"; for "0.5,0.01", DenTol1 becomes 0.5 and
                    ' DenTol2 0.01. A result without a comma makes index 1 throw, which the outer
                    ' Catch reports.
                    If IsNumeric(Split(cets, ",")(0)) Then
                        PropTitle = Split(cets, ",")(0)
                    Else
                        MsgBox(ET.Res_Strings.EttxtInvalidNumber)
                        Exit Sub
                    End If
                    If IsNumeric(Split(cets, ",")(1)) Then
                        PropTitle2 = Split(cets, ",")(1)
                    Else
                        MsgBox(ET.Res_Strings.EttxtInvalidNumber)
                        Exit Sub
                    End If

                    ' The first tolerance must be above zero and the second may be zero;
                    ' DrawPolyCurve passes them to Densify as segment length and deviation.
                    If PropTitle <= 0 Or PropTitle2 < 0 Then
                        MsgBox(ET.Res_Strings.EtcvalidClString)
                        Exit Sub
                    End If
                    SettingsModule.Settings.DenTol1 = PropTitle
                    SettingsModule.Settings.DenTol2 = PropTitle2
                    SettingsModule.Settings.Save()
                Case Keys.R
                    ' Keyed mode is switched on before the dialog opens, so it stays on even if
                    ' the radius entered is rejected.
                    m_bUseKeyInRadius = True
                    m_pStatusBar.Message(0) = ET.Res_Strings.EtdistanceStatus
                    ' The dialog is prefilled with the current radius to three decimals; in drag
                    ' mode that is the last dragged distance.
                    m_dCircleRadius = pSetRadius.getModalResult(ET.Res_Strings.EtdistanceTitle, FormatNumber(m_dCircleRadius, 3), "", False, pEnv)
                    If m_dCircleRadius <= 0 Then
                        MsgBox(ET.Res_Strings.EtresSegSmallMsg)
                    ElseIf m_bUseKeyInCenter Then
                        Dim pConstrtCircleArc As IConstructCircularArc
                        Dim pArc As ICircularArc
                        pConstrtCircleArc = New CircularArcClass
                        pConstrtCircleArc.ConstructCircle(m_pCircleCenter, m_dCircleRadius, False)
                        pArc = pConstrtCircleArc
                        Ret = DrawPolyCurve(pArc)
                        m_bUseKeyInCenter = False
                    End If
                Case Keys.D
                    m_bUseKeyInRadius = False
                    m_pStatusBar.Message(0) = ET.Res_Strings.EtclickrStatus
                Case Keys.A 'Set Polygon Action
                    ' Polygon layers use a numeric priority; other layers use an action string
                    ' that DrawPolyCurve maps to output behaviour.
                    If m_bIsPolygonLayer Then
                        Dim pPri As Short
                        pPri = SettingsModule.Settings.Priority
                        cetmp = ComHelper.ET_FormatNAString(CStr(pPri))
                        ces = pSetTitle.getModalResult(ET.Res_Strings.EtplPriTitle, ET.Res_Strings.EtplPriPrompt, cetmp, pEnv, ET.Res_Strings.EtplPriInst)
                        If Len(ces) > 0 Then
                            ' An empty result means cancel and leaves the saved priority
                            ' unchanged; otherwise the text goes through ET_CheckNAString before
                            ' CShort.
                            pPri = CShort(ComHelper.ET_CheckNAString(ces))
                            SettingsModule.Settings.Priority = pPri 'save to our registry store
                        End If
                    Else
                        cetmp = SettingsModule.Settings.Pl_PolygonAction
                        ces = pSetTitle.getModalResult(ET.Res_Strings.EtplActnTitle, ET.Res_Strings.EtplActnPrompt, cetmp, pEnv, ET.Res_Strings.EtplActnInst)
                        If Len(ces) > 0 Then
                            SettingsModule.Settings.Pl_PolygonAction = ces
                        End If
                    End If
                    ' Settings are saved even when nothing was changed.
                    SettingsModule.Settings.Save()
                Case Keys.C
                    ' The center prompt uses the application's display transformation rather than
                    ' the one cached in OnClick.
                    pPctCenter = AppState.hostApplication.Display.DisplayTransformation.ToMapPoint(m_X, m_Y)
                    pEnv = pPctCenter.Envelope
                    pEnv.Expand(1.1, 1.1, True)

                    ' Both fields are prefilled with the cursor's map coordinates to five
                    ' decimals.
                    ces = pAsker.getModalResult(ET.Res_Strings.EtnewCenterTitle, FormatNumber(pPctCenter.X, 5), FormatNumber(pPctCenter.Y, 5), ET.Res_Strings.EtnewCenterPmptX, ET.Res_Strings.EtnewCenterPmptY, "", "", True, True, pEnv)
                    If Len(ces) > 0 Then
                        ' Or evaluates both sides, so a result with only one part throws at index
                        ' 1 and is handled by the outer Catch.
                        If Not IsNumeric(Split(ces, ",")(0)) Or Not IsNumeric(Split(ces, ",")(1)) Then
                            MsgBox(ET.Res_Strings.EttxtInvalidNumber)
                            m_bUseKeyInCenter = False
                        Else
                            Dim dTmpValue1, dTmpValue2 As Double
                            dTmpValue1 = Split(ces, ",")(0)
                            dTmpValue2 = Split(ces, ",")(1)
                            pPctCenter = New PointClass
                            pPctCenter.PutCoords(dTmpValue1, dTmpValue2)
                            ' Stored typed center, marked red; OnMouseDown uses it in place of the
                            ' snapped point.
                            m_pCircleCenter = pPctCenter
                            GraphicsDrawer.drawPnt(pPctCenter, System.Drawing.Color.Red)
                            m_bUseKeyInCenter = True
                        End If
                    Else
                        MsgBox(ET.Res_Strings.EtccancelCenter)
                        m_bUseKeyInCenter = False
                    End If
                    ' The circle is drawn immediately only in keyed-radius mode with a positive
                    ' radius; otherwise the center waits for R or a mouse down.
                    If m_bUseKeyInCenter Then
                        If m_bUseKeyInRadius Then
                            If m_dCircleRadius > 0 Then
                                Dim pConstrtCircleArc As IConstructCircularArc
                                Dim pArc As ICircularArc
                                pConstrtCircleArc = New CircularArcClass
                                pConstrtCircleArc.ConstructCircle(m_pCircleCenter, m_dCircleRadius, False)
                                pArc = pConstrtCircleArc
                                Ret = DrawPolyCurve(pArc)
                                m_bUseKeyInCenter = False
                                Exit Sub
                            End If
                        End If
                    End If
            End Select

        Catch ex As Exception
            MsgBox(Err.Description & vbCrLf)
        End Try
    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim ErrorLine As Long
        Dim pEnvelope As IEnvelope
        Dim pPoint As IPoint
        Try
            Dim bAreEditing As Boolean

            bAreEditing = ComHelper.ET_IsEditing(m_pEditor)
            ' By default the center is the snapped point from the last mouse move.
            m_pFixedCenterPoint = m_pLastVisitedMapPoint

            If m_bUseKeyInCenter Then
                m_pFixedCenterPoint = m_pCircleCenter
            End If

            ' In keyed-radius mode a click draws the whole circle at once with no rubber band;
            ' with a radius of zero or less, the click does nothing.
            If m_bUseKeyInRadius Then
                If m_dCircleRadius > 0 Then
                    ' ErrorLine records progress so that the error message shows which step
                    ' failed.
                    ErrorLine = 1
                    Dim bDrawn As Boolean
                    Dim pCurve As ICurve
                    Dim pConstructCircleArc As IConstructCircularArc = New CircularArcClass
                    pConstructCircleArc.ConstructCircle(m_pFixedCenterPoint, m_dCircleRadius, False)
                    ErrorLine = 2
                    pCurve = pConstructCircleArc
                    bDrawn = DrawPolyCurve(pCurve)
                    ErrorLine = 3
                    m_pNewCircleFeedback = Nothing
                    ErrorLine = 4
                End If
            Else
                ' Drag mode: the rubber-band circle starts at the center and grows as OnMouseMove
                ' feeds it points.
                m_pNewCircleFeedback = New NewCircleFeedback
                m_pNewCircleFeedback.Display = m_pEditor.Display
                m_pNewCircleFeedback.Start(m_pFixedCenterPoint)
            End If
            ErrorLine = 5
        Catch ex As Exception
            Dim Ret As MsgBoxResult
            Ret = MsgBox("Error Code: " & Err.Number & " - " & Err.Description & _
                    " - " & Err.Source & vbCrLf & _
                    "Failed on Mouse_down event!" & "Line:" & ErrorLine)
        Finally
            pPoint = Nothing
            pEnvelope = Nothing
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' Screen X and Y
            m_X = X
            m_Y = Y

            'draw the snap marker if necessary
            'if we already have a sketch active, erase the previous marker location
            If isDrawing Then m_pEditor.InvertAgent(m_pLastVisitedMapPoint, 0)

            isDrawing = True

            ' Event handler for after the circle is started
            m_pLastVisitedMapPoint = m_DisplayTransformation.ToMapPoint(X, Y)
            ' SnapPoint may move the point in place onto snappable geometry; the marker and the
            ' circle both use the snapped location.
            pSnapEnvironment.SnapPoint(m_pLastVisitedMapPoint)
            m_pEditor.InvertAgent(m_pLastVisitedMapPoint, 0)

            ' While dragging, the radius is the center-to-cursor distance; a center at (0,0) and a
            ' cursor at (3,4) show and store 5.
            If Not m_pNewCircleFeedback Is Nothing Then
                m_pNewCircleFeedback.MoveTo(m_pLastVisitedMapPoint)
                If Not m_pStatusBar Is Nothing Then
                    Dim pDistanceLine As ILine
                    pDistanceLine = New LineClass

                    ' Set the coordinates of the line to the circle center
                    ' and the New Point location.
                    pDistanceLine.PutCoords(m_pFixedCenterPoint, m_pLastVisitedMapPoint)
                    m_pStatusBar.Message(0) = ET.Res_Strings.ETDrawCircleMsg & FormatNumber(pDistanceLine.Length, 10)
                    m_dCircleRadius = pDistanceLine.Length
                End If
            End If

            ' In keyed-radius mode, the first move builds a polygon of that radius around the
            ' view's center point, or the cursor if there is none. Later moves only drag that
            ' outline to the cursor.
            If m_bUseKeyInRadius Then
                If Not m_bShowDottedline Then
                    Dim pPolygon As IPolygon
                    Dim pInnerEnv As IEnvelope
                    Dim pCenter As IPoint
                    pInnerEnv = m_ActiveView.Extent
                    pCenter = GeometryFunctions.GetCenterPoint(pInnerEnv)
                    If pCenter Is Nothing Then
                        pCenter = m_pLastVisitedMapPoint
                    End If
                    pPolygon = GeometryHelpers.ET_ConstructPolygonFromPoint(pCenter, m_dCircleRadius)
                    If pPolygon Is Nothing Then
                        Exit Sub
                    Else
                        m_pMoveGeometryFeedback = New MoveGeometryFeedback
                        With m_pMoveGeometryFeedback
                            .Display = m_ScreenDisplay
                            .AddGeometry(pPolygon)
                            .Start(pCenter)
                        End With
                        m_bShowDottedline = True
                        ' The scale is recorded so that Refresh can discard the preview after a
                        ' zoom.
                        m_dMapScale = CType(m_ActiveView, IMap).MapScale
                    End If
                Else
                    If Not m_pMoveGeometryFeedback Is Nothing Then m_pMoveGeometryFeedback.MoveTo(m_pLastVisitedMapPoint)
                End If
            End If

        Catch ex As Exception
            MsgBox("Error Code: " & Err.Number & " - " & Err.Description & _
                    " - " & Err.Source & vbCrLf & _
                    "Failed on Mouse_move event!")
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim Ret As Long
        Dim bDrawn As Boolean
        Dim pCurve As ICurve
        Try
            ' MoveTo with the last snapped point before Stop makes the finished radius match what
            ' was last shown.
            If Not m_pNewCircleFeedback Is Nothing Then
                m_pNewCircleFeedback.MoveTo(m_pLastVisitedMapPoint)
                ' Stop (complete) the shape
                pCurve = m_pNewCircleFeedback.Stop()
                If Not pCurve Is Nothing Then
                    bDrawn = DrawPolyCurve(pCurve)
                End If

                'make sure resources are released
                m_pNewCircleFeedback = Nothing
            End If
            ' A typed center only applies to the next click, whether or not a circle was drawn.
            Me.m_bUseKeyInCenter = False
        Catch ex As Exception
            MsgBox("Error Code: " & Err.Number & " - " & Err.Description & _
                    " - " & Err.Source & vbCrLf & _
                    "Failed on Mouse_up event!" & "Line:" & Ret)
        Finally
            ' Clearing the feedback in Finally ends the drag even if drawing failed.
            m_pNewCircleFeedback = Nothing
            pCurve = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Called on repaint: the snap agent is redrawn into the given device context, and the preview
    ''' is either redrawn or discarded.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        m_pEditor.InvertAgent(m_pLastVisitedMapPoint, hDC)
        If Not m_pMoveGeometryFeedback Is Nothing Then
            ' After a scale change the preview is removed and m_bShowDottedline is reset, so the
            ' next mouse move builds a new one.
            If m_dMapScale <> CType(m_ActiveView, IMap).MapScale Then
                m_pMoveGeometryFeedback.ClearGeometry()
                m_ActiveView.Refresh()
                m_bShowDottedline = False
                m_pMoveGeometryFeedback = Nothing
            Else
                m_pMoveGeometryFeedback.Refresh(hDC)
            End If
        End If
    End Sub

    Public Overrides Sub OnDblClick()

    End Sub
    ''' <summary>
    ''' Turns a circular curve into a stored feature and returns whether the add helper succeeded; a
    ''' failure aborts the open edit operation and returns False.
    ''' </summary>
    Private Function DrawPolyCurve(ByVal pArcSegment As ICurve) As Boolean
        Dim ErrorLine As Long            'for debug
        Dim bTrueArcSegment As Boolean
        Dim pIgnorePriority As Boolean   'True if you don't want priority to be checked, false o.w.
        Dim iPriority As Short           'Current Polygon Priority for Polygon input
        Dim sActionName As String
        Dim sPolyScale As Double
        Dim sPolyTol As Double
        Dim bDrawCurve As Boolean
        Dim iFieldID As Integer
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pEditLayers As IEditLayers
        Dim iFeatureClass As IFeatureClass
        Dim pFeatLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pSpaRef As ISpatialReference
        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pPolyCurve As IPolycurve2    'Returned Shape to be copied to the Database
        Dim pPolygon As IPolygon         'Final shape
        Dim pSegmentCollection As ISegmentCollection
        Dim pLineSegment As ISegment
        Dim cPoly As String = "POLYGON"
        Dim bIfAddOverPolygon As Boolean
        Dim pApplication As IApplication
        Dim pTopo As ITopologicalOperator2
        Dim bOperationStarted As Boolean

        'Check for errors during sketch generation
        Try
            bTrueArcSegment = SettingsModule.Settings.True_Arcs

            ' Polygon layers use only the saved priority; other layers map the saved action to a
            ' priority flag and output mode.
            If m_bIsPolygonLayer Then
                iPriority = SettingsModule.Settings.Priority
            Else
                sActionName = SettingsModule.Settings.Pl_PolygonAction
                ' "POLYGONINFO" maps to mode "POLYLINE" with priority ignored, and "POLYGONINFO
                ' (WITH AREAS)" maps to "POLYGONINFO (NO AREAS)" with priority ignored. An
                ' unlisted action keeps "POLYGON" with priority checked.
                Select Case sActionName
                    Case "POLYGON"
                        pIgnorePriority = True
                        cPoly = "POLYGON"
                    Case "POLYLINE"
                        pIgnorePriority = False
                        cPoly = "POLYLINE"
                    Case "POLYGONINFO"
                        pIgnorePriority = True
                        cPoly = "POLYLINE"
                    Case "POLYGONINFO (NO AREAS)"
                        pIgnorePriority = False
                        cPoly = "POLYGONINFO (NO AREAS)"
                    Case "POLYGONINFO (WITH AREAS)"
                        pIgnorePriority = True
                        cPoly = "POLYGONINFO (NO AREAS)"
                End Select
            End If

            sPolyScale = SettingsModule.Settings.DenTol1
            sPolyTol = SettingsModule.Settings.DenTol2

            'Don't allow a sketch with no defined values
            If sPolyTol = 0 And sPolyScale = 0 Then
                sPolyTol = 0.1
                sPolyScale = 0.1
            End If
            'Set control variables and get current sketch properties
            pApplication = AppState.hostApplication
            pMxDoc = pApplication.Document
            pMap = pMxDoc.FocusMap
            pEditLayers = m_pEditor  ' Enable us to get the Current Layer as Feature Layer
            pFeatLayer = pEditLayers.CurrentLayer
            iFeatureClass = pFeatLayer.FeatureClass
            pGeoDataset = pFeatLayer

            '***************************************************
            pSpaRef = pGeoDataset.SpatialReference
            'Generate the polygon
            pLineSegment = pArcSegment
            ' The circle becomes a polygon made of one circular-arc segment.
            pSegmentCollection = New Polygon
            pSegmentCollection.AddSegment(pLineSegment)
            pPolyCurve = pSegmentCollection
            pInvalidArea = New InvalidArea

            '***************************************************
            'Start editor and enter the polygon
            '***************************************************
            
            If LayerTools.CheckFieldName(iFeatureClass) = "Stream" Then
                If bTrueArcSegment Then
                    bDrawCurve = False
                Else
                    bDrawCurve = True
                End If
            Else
                bDrawCurve = True
            End If
            If bDrawCurve Then
                ' DenTol1 is the longest segment length and DenTol2 the largest allowed deviation;
                ' a radius 10 circle (circumference about 62.8) with length 0.5 gives at least
                ' about 126 segments.
                pPolyCurve.Densify(sPolyScale, sPolyTol)
                If pPolyCurve Is Nothing Then
                    DrawPolyCurve = False
                    Exit Function
                End If
            End If
            'NOTE: Assign the spatial reference of the focused map to the polycurve 
            '      Then LAT Long segments can be properly projected.
            '***************************************************
            pPolyCurve.SpatialReference = pMap.SpatialReference

            pPolyCurve.Project(pSpaRef)
            pPolygon = pPolyCurve

            pTopo = pPolygon
            ' Marking the shape as not simple makes Simplify actually run, giving a valid ring
            ' before it is stored.
            pTopo.IsKnownSimple = False
            pTopo.Simplify()

            'generate area field if necessary
            iFieldID = LayerTools.ET_CheckCreateAreaField(pPolygon, iFeatureClass, pSpaRef, "AREA")
            ' Create the new shape for fc
            m_pEditor.StartOperation()
            ' This flag lets the Catch abort only an operation that was really started.
            bOperationStarted = True
            bIfAddOverPolygon = SettingsModule.Settings.AddressOver
            If m_bIsPolygonLayer Then
                ' Polygon layers get the polygon with the priority; other layers get it through
                ' the polyline conversion with the action-derived mode and the AddressOver
                ' setting.
                DrawPolyCurve = GeometryEditTools.ET_AddPolygon(pFeatLayer, pPolygon, iPriority, pInvalidArea)
            Else
                DrawPolyCurve = GeometryEditTools.ET_PolygonAsPolyline(pFeatLayer, pPolygon, pInvalidArea, iFieldID, pIgnorePriority, cPoly, bIfAddOverPolygon)
            End If
            m_pEditor.StopOperation("Draw Circle")
            bOperationStarted = False

            ' The attribute table is refreshed so that the new record shows without a manual
            ' reload.
            TableWindowHelper.ET_RefreshTable(pFeatLayer) 'refresh the table after drawing an element

            'add invalid area to display and refresh
            pInvalidArea.Display = m_pEditor.Display
            ' Only the area gathered by the add helpers in pInvalidArea is redrawn, across all
            ' screen caches.
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
        Catch ex As Exception
            MsgBox("Error Code: " & Err.Number & " - " & Err.Description & _
                       " - " & Err.Source & vbCrLf & _
                       "Failed to add polygon!" & ErrorLine)
            If bOperationStarted Then m_pEditor.AbortOperation()
            DrawPolyCurve = False
        Finally
            ' The document and map are released explicitly; the other references are only set to
            ' Nothing.
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
            pEditLayers = Nothing
            pFeatLayer = Nothing
            pGeoDataset = Nothing
            pSpaRef = Nothing
            iFeatureClass = Nothing
            pInvalidArea = Nothing
            pLineSegment = Nothing
            pSegmentCollection = Nothing
            pPolyCurve = Nothing
        End Try
    End Function
End Class
End Namespace
