' An ArcMap editing tool where the user drags a line across a feature of the current edit layer,
' and on release that feature is passed to EditTools.ET_OffsetPolylineMulti with an offset
' distance, a copy count and a mode. OnClick stores the focus map's view, display and
' transformation, and the mouse and key handlers later use them to turn screen pixels into map
' points. Mouse down starts a rubber-band line, mouse move follows the cursor, and mouse up
' selects the crossed feature and runs the offset inside one editor operation. Distance, copy
' count and mode are read from SettingsModule.Settings, which the S and A keys or prompts during
' mouse up can change and save. Editor events keep the enabled flag in step with whether the
' configured edit layer is being edited.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools

Namespace RenveTia
<ComClass(ETOffsetMulti.ClassId, ETOffsetMulti.InterfaceId, ETOffsetMulti.EventsId), _
ProgId("RenveTia.ETOffsetMulti")> Public NotInheritable Class ETOffsetMulti
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "The Member Variables."
    ''' <summary>
    ''' Editor found in OnCreate; its display, edit layers and operations are used by every mouse
    ''' handler.
    ''' </summary>
    Dim g_pEditor As IEditor
    ''' <summary>
    ''' Backs the Enabled property; set in OnCreate and refreshed by the editor start, stop and
    ''' layer-change events.
    ''' </summary>
    Dim g_bEditing As Boolean
    Dim g_pActiveView As IActiveView
    Dim g_pDisplayTransformation As IDisplayTransformation
    ''' <summary>
    ''' Rubber-band line created on each mouse down and stopped on mouse up; OnMouseMove only
    ''' touches it while m_bIsSketching is True.
    ''' </summary>
    Dim g_pNewLineFeedback As INewLineFeedback
    Private g_pSketchFeedback As IScreenDisplay

    ''' <summary>
    ''' Compared with "True" in Refresh_ActiveView, which refreshes the view once and then sets it
    ''' back to "False".
    ''' </summary>
    Private strFlag As String
    Private m_bIsSketching As Boolean
    ''' <summary>
    ''' Last pixel position seen by OnMouseMove, kept so OnKeyUp can build a map point near the
    ''' cursor.
    ''' </summary>
    Private intX As Integer
    Private intY As Integer
    ''' <summary>
    ''' Map point where the drag began, set in OnMouseDown and projected into the layer's spatial
    ''' reference in OnMouseUp.
    ''' </summary>
    Private pFirstPoint As IPoint
    Private pCurrentPoint As IPoint

    ''' <summary>
    ''' Declared WithEvents so that assigning the editor in OnCreate connects the Handles clauses of
    ''' the editing check methods.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Assigned in OnClick; from then on every AfterDraw of the focus map reaches
    ''' Refresh_ActiveView.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    ''' <summary>
    ''' The CLSID that ComClass gives the class.
    ''' </summary>
    Public Const ClassId As String = "39b3df71-5686-4ad1-8fbc-f65b76339bf2"
    ''' <summary>
    ''' Interface and events GUIDs that ComClass uses together with ClassId.
    ''' </summary>
    Public Const InterfaceId As String = "a2cb2011-7175-4c20-b1cf-cd470a00242a"
    Public Const EventsId As String = "4a9256ec-7fb9-4cc9-8188-9eef8586f0f6"

#End Region

    Public Sub New()
        MyBase.New()

        ' Category, caption, name, help and bitmap set here are what ArcMap shows for the tool.
        MyBase.m_category = ModuleConstants.ET_GEOTOOLS_CATE

        MyBase.m_caption = "Multiple Parallel"
        MyBase.m_message = "Multiple copies constructtion of parallel lines"
        MyBase.m_toolTip = "Constructtion of multiple copies parallel lines"
        MyBase.m_name = ModuleConstants.ET_NAME_OFFSET_MULTI
        MyBase.m_helpID = 1120
        MyBase.m_helpFile = AppState.helpFile
        MyBase.m_bitmap = ToolImages.offset_multi

        Try
            ' The cursor is built from embedded resource bytes; if that fails a message is shown
            ' and the tool goes on without the custom cursor.
            Dim ms As New System.IO.MemoryStream(ToolImages.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
            MsgBox(Err.Description & "Bitmap resource or Cursor" _
                & "could not be found.")
        End Try
    End Sub

#Region "Registration of ArcMap Command"

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registration"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces in the format string come out as literal braces, so the key ends in
        ' the type's GUID wrapped in {}.
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(key)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(key)
    End Sub
#End Region
#End Region
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' check custom control
            LookupTables.ET_CheckCust()
            ' The tool is disabled and setup stops unless this weighted sum of
            ' LookupTables.SymbolIndexes entries equals 28.
            If (2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ' The host is stored in AppState so that OnClick and OnMouseUp can reach the
                    ' document later.
                    AppState.hostApplication = CType(hook, IMxApplication)
                    g_pEditor = EditorAccess.getEditorInstance()
                    m_pEditorEvents = CType(g_pEditor, ESRI.ArcGIS.Editor.Editor)
                    ' Only when editing is already under way is the layer check made; otherwise
                    ' g_bEditing keeps its default False until an editor event updates it.
                    Select Case g_pEditor.EditState
                        Case esriEditState.esriStateEditing
                            g_bEditing = LayerTools.IsEditLayer(ET_EDIT_LAYER_NAME)
                    End Select
                    MyBase.m_enabled = g_bEditing
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch
            MsgBox(Err.Description, , ModuleConstants.ET_GEOTOOLS_CATE)
        End Try
    End Sub

#Region "Control Enabled"

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return g_bEditing
        End Get
    End Property
#End Region

#Region "Functions Called By Main Function"
    ''' <summary>
    ''' On stop editing the flag is worked out again; if the check throws, the tool counts as not
    ''' editing and the error is shown.
    ''' </summary>
    Private Sub Check_Editing_Is_Off() Handles m_pEditorEvents.OnStopEditing
        Try
            g_bEditing = LayerTools.IsEditLayer(ET_EDIT_LAYER_NAME) 'to see that user is in edit mode
        Catch
            g_bEditing = False
            MsgBox("Error Num: " & Err.Number & " " _
                & Err.Description & vbCrLf & Err.Source & Chr(13) & "Check_Editing_Is_Off")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Runs on start editing and on every change of current layer, so the tool is enabled only
    ''' while the configured layer is the one being edited.
    ''' </summary>
    Private Sub Check_Editing_On() Handles m_pEditorEvents.OnStartEditing, m_pEditorEvents.OnCurrentLayerChanged
        'Purpose: Check to see that editing is on
        Try
            g_bEditing = LayerTools.IsEditLayer(ET_EDIT_LAYER_NAME) 'to see that user is in edit mode
        Catch
            MsgBox("Error Num: " & Err.Number & " " _
                & Err.Description & vbCrLf & Err.Source & Chr(13) & "Check_Editing_On")
            Exit Sub
        End Try
    End Sub

    Private Sub Refresh_ActiveView _
       (ByVal pDC As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Refresh causes another draw and so another AfterDraw; setting the flag back stops
            ' the handler from refreshing again and again.
            If strFlag = "True" Then
                g_pActiveView.Refresh()
                strFlag = "False"
                Exit Sub
            End If

        Catch
            MsgBox("Error Num: " & Err.Number & " " _
                & Err.Description & vbCrLf & Err.Source & Chr(13) & "Refresh_ActiveView")
            Exit Sub
        End Try
    End Sub
#End Region

#Region "Main"
    Public Overrides Sub OnClick()
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument

        pApp = CType(AppState.hostApplication, IApplication)
        pMxDoc = CType(pApp.Document, IMxDocument)
        ' The focus map is captured at activation; mouse and key events converting points before
        ' this has run would find the transformation unset.
        g_pActiveView = CType(pMxDoc.FocusMap, IActiveView)
        g_pDisplayTransformation = g_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)
        g_pSketchFeedback = g_pActiveView.ScreenDisplay

    End Sub

    ''' <summary>
    ''' Returning True tells ArcMap the tool handled the right click, so no default context menu
    ''' opens.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim dOffDist As Double

        Dim loc_ModalResult As New InputDialog3
        Try
            Dim pEnvelope As IEnvelope
            ' The envelope is built around the last position seen by OnMouseMove, widened by the
            ' ratio 1.1, and handed to the input dialog.
            Dim g_Point_Temp As IPoint = g_pDisplayTransformation.ToMapPoint(intX, intY)
            pEnvelope = g_Point_Temp.Envelope
            pEnvelope.Expand(1.1, 1.1, True)
            Select Case keyCode
                Case Keys.S
                    ' S asks for a new offset distance; only a positive answer is stored and
                    ' saved, so zero or negative leaves the old setting.
                    dOffDist = SettingsModule.Settings.OffDist
                    dOffDist = loc_ModalResult.getModalResult("Offset Distance", CStr(dOffDist), "Standard format numbers", False, pEnvelope)
                    If dOffDist > 0 Then
                        SettingsModule.Settings.OffDist = dOffDist
                        SettingsModule.Settings.Save()
                    End If

                Case Keys.A
                    Dim nMCNumbers As Short
                    nMCNumbers = SettingsModule.Settings.OffCopies
                    ' A asks for a copy count; CShort throws on text it cannot convert, and the
                    ' Catch then shows "Wrong input".
                    nMCNumbers = CShort(loc_ModalResult.getModalResult("Multiple Copies", CStr(nMCNumbers), "Intergers number only", False, pEnvelope))
                    If nMCNumbers > 0 Then
                        SettingsModule.Settings.OffCopies = nMCNumbers
                        SettingsModule.Settings.Save()
                    Else
                        nMCNumbers = SettingsModule.Settings.OffCopies
                    End If

            End Select
        Catch
            MsgBox(Err.Description & vbCrLf _
                & "Wrong input, Try again!")
        End Try
    End Sub

    Public Overrides Sub OnKeyDown _
        (ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' The position is recorded on every move, sketching or not, for later use by OnKeyUp.
            intX = X
            intY = Y
            If m_bIsSketching Then
                g_pNewLineFeedback.MoveTo(g_pDisplayTransformation.ToMapPoint(X, Y))
            End If
        Catch ex As Exception
            MsgBox("Error Num: " & Err.Number & " " _
                & Err.Description & vbCrLf & Err.Source & Chr(13) _
                & "OnMouseMove")
            Exit Sub
        End Try
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' A fresh feedback line is started on the editor display at the pressed point, and
            ' that point is kept as the start of the selection line.
            m_bIsSketching = True
            g_pNewLineFeedback = New NewLineFeedback
            g_pNewLineFeedback.Display = g_pEditor.Display
            g_pNewLineFeedback.Start(g_pDisplayTransformation.ToMapPoint(X, Y))
            pFirstPoint = g_pDisplayTransformation.ToMapPoint(X, Y)

        Catch
            MsgBox("Error Num: " & Err.Number & " " _
                & Err.Description & vbCrLf & Err.Source & Chr(13) & "OnMouseDown")
            Exit Sub
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Ends the drag, selects the one feature the line crosses, gathers distance, count and mode,
    ''' and runs the offset as one undoable operation named "Offset Multi".
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim i As Long
        Dim loc_Status As Boolean
        Dim bEditorChecked As Boolean
        Dim bIsMultiFeatureConv As Boolean
        Dim bOperationOpen As Boolean = False
        Dim dOffDist As Double
        Dim lngSel As Long
        Dim pEditLayers As IEditLayers
        Dim pEditFeatureClass As IFeatureClass
        Dim pEditFeatureLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pMouseCursor As IMouseCursor
        Dim pMxDoc As IMxDocument = Nothing
        Dim ag_Map As IMap = Nothing
        Dim pFeatCursor_Selected As IFeatureCursor = Nothing

        Dim loc_ModalResult As New InputDialog3

        Dim pInvalidArea As IInvalidArea
        Dim nOffMultiModes As Short
        Dim nMC As Short
        Dim pApp As IApplication
        Dim pMultipoint As IPointCollection
        Dim pEnvelope_AOI As IEnvelope
        Dim pEnvelope_aoi_int As IEnvelope
        Dim pSpatialReference_Output As ISpatialReference
        Dim pPolyline_SpatFltr As IPolyline

        Try
            ' set draw status
            m_bIsSketching = False
            bEditorChecked = ComHelper.CheckEditor(g_pEditor)

            ' i records the stage reached so that the error message in Catch can report where the
            ' failure happened.
            i = 1
            ' get exted action setting value
            If SettingsModule.Settings.Extend_Action = "Parallel Each" Then
                bIsMultiFeatureConv = True
            Else
                bIsMultiFeatureConv = False
            End If

            i = 2
            pApp = CType(AppState.hostApplication, IApplication)
            pMxDoc = CType(pApp.Document, IMxDocument)
            ag_Map = pMxDoc.FocusMap 'there is a focus map and a selected map the property could be one or the other

            pEditLayers = CType(g_pEditor, IEditLayers)
            pEditFeatureLayer = pEditLayers.CurrentLayer
            pEditFeatureClass = pEditFeatureLayer.FeatureClass
            dOffDist = SettingsModule.Settings.OffDist

            ' precalculations
            pGeoDataset = CType(pEditFeatureLayer, IGeoDataset)

            pSpatialReference = pGeoDataset.SpatialReference

            pEnvelope_AOI = pFirstPoint.Envelope
            pEnvelope_aoi_int = pFirstPoint.Envelope
            ' The area round the start point is grown by the document search tolerance and later
            ' positions the prompts.
            pEnvelope_AOI.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)

            g_pNewLineFeedback.MoveTo(g_pDisplayTransformation.ToMapPoint(X, Y))
            Dim pPolyline_extend As IPolyline
            pPolyline_extend = g_pNewLineFeedback.Stop

            pCurrentPoint = g_pDisplayTransformation.ToMapPoint(X, Y)

            i = 21
            ' Points from the display are in the map's coordinates; they are first tagged with the
            ' map's spatial reference and then projected into the layer's, so selection and offset
            ' work in layer coordinates.
            pSpatialReference_Output = ag_Map.SpatialReference
            pFirstPoint.SpatialReference = pSpatialReference_Output
            pCurrentPoint.SpatialReference = pSpatialReference_Output
            pEnvelope_AOI.SpatialReference = pSpatialReference_Output

            pFirstPoint.Project(pSpatialReference)
            pCurrentPoint.Project(pSpatialReference)
            pEnvelope_AOI.Project(pSpatialReference)

            i = 22
            pMultipoint = New ESRI.ArcGIS.Geometry.Multipoint
            pMultipoint.AddPoint(pFirstPoint)
            pMultipoint.AddPoint(pCurrentPoint)
            ' The start and release points become a polyline, which serves as the selection
            ' geometry here and for the cursor below.
            pPolyline_SpatFltr = ComHelper.GetRoutePolyLineFromMultiPoint(pMultipoint)

            ' make spatial selection
            lngSel = LayerTools.ET_SelectFeaturesByGeometry(pPolyline_SpatFltr, pEditFeatureClass, pSpatialReference, "")

            ' Work goes on only if exactly one feature is selected; none and several both end with
            ' the same message.
            If lngSel <> 1 Then
                MsgBox("There is no feature selected.")
                Exit Sub
            End If

            i = 23
            ' checek out parallel distance 
            If SettingsModule.Settings.OffParEach Then
                ' With OffParEach set, the distance is asked for on every drag; a positive answer
                ' becomes the saved default, and zero or negative stops before any edit.
                dOffDist = loc_ModalResult.getModalResult("Offset Distance", CStr(dOffDist), "Standard format numbers", False, pEnvelope_AOI)
                If dOffDist <= 0 Then
                    MsgBox("Please input a positive and non-zero Offset Distance.")
                    Exit Sub
                Else
                    SettingsModule.Settings.OffDist = dOffDist
                    SettingsModule.Settings.Save()
                End If
            End If

            ' check out multi copies numbers
            nMC = SettingsModule.Settings.OffCopies
            ' The saved copy count is used as it is unless it is zero or negative, and only then
            ' is the user asked.
            If nMC <= 0 Then
                nMC = CShort(loc_ModalResult.getModalResult("Multiple Copies", CStr(nMC), "Intergers number only", False, pEnvelope_AOI))
                If nMC <= 0 Then
                    MsgBox("Please intergers number only for Multiple Copies!")
                    Exit Sub
                Else
                    SettingsModule.Settings.OffCopies = nMC
                    SettingsModule.Settings.Save()
                End If
            End If

            i = 24
            'check mode setting
            If SettingsModule.Settings.OffMit Then
                ' OffMit is checked before OffBev and OffBev before OffRound, so the first one set
                ' picks the mode value 2, 4 or 8; with none set nothing is edited.
                nOffMultiModes = 2
            ElseIf SettingsModule.Settings.OffBev Then
                nOffMultiModes = 4
            ElseIf SettingsModule.Settings.OffRound Then
                nOffMultiModes = 8
            Else
                MsgBox("There is no mode selected.")
                Exit Sub
            End If

            i = 3
            ' A cursor over the selected features along the same line is what the offset routine
            ' reads.
            pFeatCursor_Selected = LayerTools.ET_GetFeatureCursor_Selected(pPolyline_SpatFltr, pEditFeatureClass, _
                        pSpatialReference, "", "Features")
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)
            pInvalidArea = New InvalidArea
            ' The invalid area is tied to the editor display, passed to the offset routine and
            ' invalidated at the end to repaint.
            pInvalidArea.Display = g_pEditor.Display

            i = 4
            ' start edit operation
            g_pEditor.StartOperation()
            ' The flag shows an operation is open, so that Catch aborts it instead of leaving it
            ' pending.
            bOperationOpen = True

            i = 41
            loc_Status = EditTools.ET_OffsetPolylineMulti(pEditFeatureClass, pFeatCursor_Selected, pCurrentPoint, _
            nOffMultiModes, dOffDist, nMC, pInvalidArea, pSpatialReference, _
            pSpatialReference_Output, CType(AppState.hostApplication, AppRef))

            i = 42
            ' The flag is cleared after a successful stop, so a later error does not abort a
            ' finished operation.
            g_pEditor.StopOperation("Offset Multi")
            bOperationOpen = False

            ' refresh attribute table
            TableWindowHelper.ET_RefreshTable(pEditFeatureLayer)

            i = 5
            ' All screen caches are invalidated, so every cached layer is redrawn.
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

        Catch
            ' Any failure after StartOperation rolls back the partial edit before the error and
            ' stage number are shown.
            If bOperationOpen Then
                g_pEditor.AbortOperation()
                bOperationOpen = False
            End If
            MsgBox("Error Num: " & Err.Number & " " _
                & Err.Description & vbCrLf & Err.Source & Chr(13) _
                & "Main" & Chr(13) & i)
            Exit Sub
        Finally
            ' release object
            ComHelper.ET_ReleaseObject(pMxDoc)
            ' Finally runs after the early Exit Sub paths too, so these COM references are
            ' released whichever way the method ends.
            ComHelper.ET_ReleaseObject(ag_Map)
            ComHelper.ET_ReleaseObject(pFeatCursor_Selected)

            pMouseCursor = Nothing
            pEditLayers = Nothing
            pEditFeatureLayer = Nothing
            pGeoDataset = Nothing
            pSpatialReference = Nothing
            pEditFeatureClass = Nothing
        End Try
    End Sub

#End Region

End Class
End Namespace
