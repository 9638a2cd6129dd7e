' An ArcMap editing tool that splits one polygon of the current edit layer using settings from a
' shared dialog. OnCreate and the editor start/stop events set the tool's own enabled flag.
' OnClick captures the focus map's display and makes sure the shared SplitAreaForm in AppState
' exists. OnMouseDown reads the dialog's radio buttons and text boxes, finds the single feature
' under the click and shows its area. It then checks the inputs with ET_CheckAreaValue and hands
' off to GeometryEditTools2, which builds the split line and splits the feature inside one edit
' operation. Deactivate closes and clears the shared dialog, so the dialog lives only while the
' tool is active.
Imports System.Runtime.InteropServices
Imports System.IO
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports GeometryTools

Namespace RenveTia

<ComClass(ETSplitPolygonByArea.ClassId, ETSplitPolygonByArea.InterfaceId, ETSplitPolygonByArea.EventsId), ProgId("RenveTia.ETSplitPolygonByArea")> _
Public NotInheritable Class ETSplitPolygonByArea
    Inherits BaseTool


#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "ea42ec80-fc41-4f3e-8386-3bdfe3290145"
    Public Const InterfaceId As String = "b1b43d22-779e-464e-9634-9b2448ee3ff1"
    Public Const EventsId As String = "62acc59f-a7f0-428a-a805-0db58e797264"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' Builds the registry key "CLSID\{guid}" (the doubled braces in the format string produce
    ''' literal braces) and adds the class to the ArcMap commands category so ArcMap can list the
    ''' tool.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)

    End Sub
    ''' <summary>
    ''' Mirror of registration: removes the same CLSID key from the ArcMap commands category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)

    End Sub
#End Region

    Private m_pEditor As IEditor
    ''' <summary>
    ''' Assigning the editor to this WithEvents field in OnCreate subscribes OnStartEditing and
    ''' OnStopEditing.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned the focus map in OnClick, which hooks AfterDraw for that map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' This class's own flag, separate from MyBase.m_enabled; the Enabled property returns this
    ''' one, so the editor events control availability.
    ''' </summary>
    Private m_enabled As Boolean
    ''' <summary>
    ''' Only the value "draw" makes AfterDraw do anything.
    ''' </summary>
    Private m_pAction As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last mouse pixel position, stored by OnMouseMove and read by OnKeyUp.
    ''' </summary>
    Private m_CurrentX As Integer
    Private m_CurrentY As Integer
    Private m_ClearBufferAtNextDraw As Boolean


    Public Sub New()
        m_category = "ET Geoprocessing"
        m_caption = "提取特殊面"
        m_message = "Polygon Splitter by Line"
        m_toolTip = "Click on split line (and move mouse for feedback)"
        m_name = "提取特殊面"
        m_helpID = 1050
        m_helpFile = AppState.helpFile
        m_bitmap = ToolImages.cut_polygon
        Dim MemStream As MemoryStream
        ' If the cursor resource cannot be loaded, the error is swallowed and the tool keeps the
        ' default cursor.
        Try
            MemStream = New MemoryStream(ToolImages.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(MemStream)
        Catch ex As Exception

        End Try
    End Sub


#Region "Overrides BaseCommand"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            '检测license文件
            LookupTables.LoadLicenseInfo()
            ' A weighted sum of four entries loaded with the license info must equal 28. Otherwise
            ' the base flag is cleared and setup stops before the editor events are hooked.
            Dim releaseNum As Integer = (2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8))
            If releaseNum <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppState.hostApplication = hook
                    ' Assigning m_pEditorEvents here is what connects the start/stop editing
                    ' handlers below.
                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = m_pEditor
                    ' At creation the tool can only become enabled if an edit session is already
                    ' running. Otherwise it stays disabled until OnStartEditing sets the flag.
                    If m_pEditor.EditState = esriEditState.esriStateEditing Then
                        '获取许可
                        m_enabled = LayerTools.GeoToolsLic("提取特殊面")
                    End If
                    MyBase.m_enabled = m_enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            Dim x1 As MsgBoxResult = MsgBox(Err.Description, vbOKOnly, "ET Geoprocessing")
        End Try


    End Sub

    ''' <summary>
    ''' Reads the private m_enabled, not the base field, so the editor event handlers can switch the
    ''' tool on and off.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property

#End Region
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing


        Try

            ' The result of SimpleExecute becomes the enabled state. Any exception disables the
            ' tool and shows the error text with a hint about layer geometry.
            m_enabled = LayerTools.SimpleExecute("start", False, False)

        Catch
            m_enabled = False
            Dim x1 As MsgBoxResult = MsgBox(("Error " & Err.Number & " : " & Err.Description & "  from " & Err.Source) & vbLf & "Try to Gemotry check your layer, Snap Error or 多部件 ", vbOKOnly, Nothing)
        End Try

    End Sub
    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing


        Try

            ' Stopping an edit session re-evaluates the flag with the same call; on failure only
            ' the message is shown and the flag is left as it was.
            m_enabled = LayerTools.SimpleExecute("start", False, False)

        Catch
            Dim x1 As MsgBoxResult = MsgBox(("Error " & Err.Number & " : " & Err.Description & "  from " & Err.Source) & vbLf & "Try to Gemotry check your layer, Snap Error or 多部件 ", vbOKOnly, Nothing)
        End Try

    End Sub
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        '重画所有图层
        Try
            ' Performs one extra full refresh and then resets the action to "nothing", so the
            ' AfterDraw raised by that refresh does not refresh again.
            If m_pAction = "draw" Then
                m_pActiveView.Refresh()
                m_pAction = "nothing"
            End If
        Catch ex As Exception
            MsgBox(("Error " & Err.Number & " : " & Err.Description & "  from " & Err.Source) & vbLf & "提取特殊面", vbOKOnly, Nothing)
        End Try
    End Sub

#Region "Overrides BaseTool"
    Public Overrides Sub OnClick()
        Dim pArcMapApp As IApplication
        pArcMapApp = AppState.hostApplication
        Dim pMxDocument As IMxDocument
        pMxDocument = pArcMapApp.Document 'IMxDocument
        m_pActiveView = pMxDocument.FocusMap
        m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pMxDocument.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay

        ' The dialog is shared through AppState. An existing instance is kept, so values already
        ' typed into it survive repeated clicks on the tool.
        If Not AppState.splitAreaDialog Is Nothing Then
            Exit Sub
        Else
            AppState.splitAreaDialog = New SplitAreaForm
        End If

    End Sub
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pInputDialog As New InputDialog3
        Try
            ' Converts the pixel position stored by OnMouseMove into map coordinates and builds an
            ' envelope around it. Failures are only reported in a message box.
            Dim pCurrentMapPoint As IPoint = m_pDisplayTransformation.ToMapPoint(m_CurrentX, m_CurrentY)
            Dim pEnvelope As IEnvelope = pCurrentMapPoint.Envelope
            pEnvelope.Expand(1.1, 1.1, True)
        Catch ex As Exception
            Dim x2 As MsgBoxResult = MsgBox(Err.Description & " Error OnKey! ", vbOKOnly, Nothing)
        End Try
    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim lineNo As Long
        Dim RightorLeft As Boolean
        Dim mLeft As Double
        Dim mRight As Double
        Dim pSplitDone As Boolean
        Dim Go As Boolean = True
        Dim FeatCount As Integer
        Dim pActiveView As IActiveView
        Dim pEditLayers As IEditLayers
        Dim pEditor As IEditor
        Dim pEnvelope As IEnvelope
        Dim fc As IFeatureClass = Nothing
        Dim fcur As IFeatureCursor = Nothing
        Dim pFeatureLayer As IFeatureLayer
        Dim pProj As IGeoDataset
        Dim pFeatureProj As ISpatialReference
        Dim pMap As IMap = Nothing
        Dim pCursor As IMouseCursor
        Dim pMxDoc As IMxDocument = Nothing
        Dim pInvalidArea As IInvalidArea
        Dim Rb As IRubberBand
        Dim checktemp As String = String.Empty
        Dim bOperationOpen As Boolean = False
        Try
            ' If no dialog exists yet, this click creates it and clears Go. The click then only
            ' shows the dialog and the feature's area, with no split.
            If AppState.splitAreaDialog Is Nothing Then
                AppState.splitAreaDialog = New SplitAreaForm
                Go = False
            Else
                ' The checked radio button picks one of four resource strings, passed on as
                ' checktemp to ET_FindSplitAreaLine. If no button is checked, or the dialog is
                ' hidden, no split is attempted.
                If AppState.splitAreaDialog.RadioButton1.Checked Then
                    checktemp = EmbeddedResources.GetString(19358)
                ElseIf AppState.splitAreaDialog.RadioButton2.Checked Then
                    checktemp = EmbeddedResources.GetString(19367)

                ElseIf AppState.splitAreaDialog.RadioButton3.Checked Then
                    checktemp = EmbeddedResources.GetString(19344)

                ElseIf AppState.splitAreaDialog.RadioButton4.Checked Then
                    checktemp = EmbeddedResources.GetString(19351)
                Else
                    Go = False
                End If
                If Not AppState.splitAreaDialog.Visible Then
                    Go = False
                End If
            End If
            ' lineNo marks progress through the method and is included in the error message to
            ' show where a failure happened.
            lineNo = 1
            Dim pPar As Boolean
            Dim pTolerance As Double
            Dim pArea As IArea
            Dim pApp As IApplication
            Dim pFeature As IFeature
            Dim pMapProj As ISpatialReference
            Dim pPolygon As IPolygon
            Dim pMapPoint As IPoint
            Dim fieldname1 As String = AppState.splitAreaDialog.neigang.Text
            Dim fieldname2 As String = AppState.splitAreaDialog.facevalue.Text
            pEditor = EditorAccess.GetEditor()
            lineNo = 3
            m_ClearBufferAtNextDraw = True
            pApp = AppState.hostApplication
            pMxDoc = pApp.Document 'IMxDocument
            pMap = pMxDoc.FocusMap 'Get acive map obj.
            pMapProj = pMap.SpatialReference
            pTolerance = pMxDoc.SearchTolerance
            ' Get the map point
            pActiveView = pMap
            pEditLayers = m_pEditor
            pMapPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            Dim pt1 As IPolyline

            ' The dialog is shown on every click and given the display, document and clicked
            ' point. This happens before any feature check, so it appears even when the click hits
            ' nothing.
            With AppState.splitAreaDialog
                .m_display = AppState.hostApplication.Display
                .m_Document = pMxDoc
                .mousePoint = pMapPoint
                .Show()
            End With

            lineNo = 4

            'Query for selected features over input point's envelope
            pEnvelope = pMapPoint.Envelope
            ' Additive expand: a point at x=100 with a search tolerance of 2 becomes an envelope
            ' from 98 to 102 on each axis.
            pEnvelope.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)

            ' Get the edit layer
            pEditLayers = m_pEditor
            pFeatureLayer = pEditLayers.CurrentLayer
            fc = pFeatureLayer.FeatureClass
            pProj = fc
            pFeatureProj = pProj.SpatialReference
            ' The envelope is tagged with the map's spatial reference and then projected into the
            ' feature class's, so the query compares it with stored coordinates.
            pEnvelope.SpatialReference = pMapProj
            pEnvelope.Project(pFeatureProj)


            FeatCount = LayerTools.ET_GetFeaturesCountInEnvelope(pEnvelope, fc, pFeatureProj, "")

            ' Exactly one feature must lie under the click. Zero hits or overlapping features give
            ' a beep and leave the data unchanged.
            Select Case FeatCount
                Case 1
                    'do nothing yet, start the same as other tools.
                Case Else
                    Beep()
                    Exit Sub
            End Select

            lineNo = 5
            ' The clicked point is projected the same way, so it shares the feature class's
            ' coordinate system.
            pMapPoint.SpatialReference = pMapProj
            pMapPoint.Project(pFeatureProj)

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = m_pEditor.Display
            pPar = SettingsModule.Settings.AddressOver
            fcur = LayerTools.ET_GetFeaturesInEnvelopeCursor(pEnvelope, fc, pFeatureProj, "", EmbeddedResources.GetString(287))
            pFeature = fcur.NextFeature
            pPolygon = pFeature.ShapeCopy
            ' The shape's IArea supplies the area written to the dialog below.
            pArea = pPolygon
            lineNo = 6

            ' In a projected system the area is in squared linear units and shown with 4 decimals.
            ' In a geographic system it is in square degrees, which are much smaller numbers, so 8
            ' decimals are used.
            If TypeOf pFeatureProj Is IProjectedCoordinateSystem Then
                AppState.splitAreaDialog.txtArea.Text = FormatNumber(pArea.Area, 4)

            Else
                AppState.splitAreaDialog.txtArea.Text = FormatNumber(pArea.Area, 8)
            End If

            ' Validation runs only when a split is still possible. On success ET_CheckAreaValue
            ' fills the direction flag and both values through its ByRef parameters.
            If Go Then Go = ET_CheckAreaValue(RightorLeft, mRight, mLeft)
            lineNo = 7

            If Go Then
                pCursor = New MouseCursor
                pCursor.SetCursor(2)
                pt1 = GeometryEditTools2.ET_FindSplitAreaLine(pPolygon, checktemp, RightorLeft, mRight, mLeft, fieldname1, fieldname2, AppState.hostApplication)
                ' If no split line is found, no edit operation is started and nothing is changed.
                If Not pt1 Is Nothing Then
                    ' The split runs inside a single edit operation, so it is one undo step
                    ' labelled with the tool's caption. bOperationOpen lets the Catch block abort
                    ' it if the split throws.
                    m_pEditor.StartOperation()
                    bOperationOpen = True
                    pSplitDone = GeometryEditTools2.ET_SplitPolygon2(pFeatureLayer, pFeature.OID, pt1, pInvalidArea, AppState.hostApplication)
                    ' Redraws the area collected in pInvalidArea across all screen caches, so the
                    ' new shapes become visible.
                    pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
                    m_pEditor.StopOperation("提取特殊面")
                    bOperationOpen = False
                    Call TableWindowHelper.ET_RefreshTable(pFeatureLayer)
                End If

            Else
                ' When no split is attempted, the area is refreshed and minValue is set to a unit
                ' label that depends on whether the system is projected.
                If TypeOf pFeatureProj Is IProjectedCoordinateSystem Then
                    AppState.splitAreaDialog.txtArea.Text = FormatNumber(pArea.Area, 4)
                    AppState.splitAreaDialog.minValue.Text = "面积"
                Else
                    AppState.splitAreaDialog.txtArea.Text = FormatNumber(pArea.Area, 8)
                    AppState.splitAreaDialog.minValue.Text = "度面积"
                End If

            End If

            Exit Sub

        Catch ex As Exception
            ' Aborts a still-open operation so the editor is not left inside an unfinished edit.
            If bOperationOpen Then m_pEditor.AbortOperation()
            Dim x3 As MsgBoxResult = MsgBox(("Error " & Err.Number & " : " & Err.Description & "  from " & Err.Source) & vbLf & "提取特殊面 in Line " & CStr(lineNo), vbOKOnly, Nothing)
            Exit Sub
        Finally
            ' Runs on every exit path, including the early Beep exit, releasing the COM references
            ' to the document, map and cursor.
            ComHelper.ET_ReleaseObject(CObj(pMxDoc))
            ComHelper.ET_ReleaseObject(CObj(pMap))
            ComHelper.ET_ReleaseObject(CObj(fcur))

            pEditor = Nothing
            pActiveView = Nothing
            pEnvelope = Nothing
            Rb = Nothing
            pEditLayers = Nothing

            pFeatureLayer = Nothing
            fc = Nothing
            pFeatureProj = Nothing
            pInvalidArea = Nothing
            pCursor = Nothing
            pProj = Nothing

        End Try
    End Sub
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_CurrentX = X
            m_CurrentY = Y

        Catch ex As Exception
            Dim x5 As MsgBoxResult = MsgBox("Error " & Err.Number & " : " & Err.Description & "  from " & Err.Source & " Error OnMouseMove! ", vbOKOnly, Nothing)
        End Try
    End Sub
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub
    ''' <summary>
    ''' Closing and clearing the shared dialog means the next click after reactivation builds a
    ''' fresh form. Returning True lets ArcMap switch to another tool.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        If Not AppState.splitAreaDialog Is Nothing Then
            AppState.splitAreaDialog.Close()
            AppState.splitAreaDialog = Nothing
        End If

        Return True
    End Function


#End Region

    ''' <summary>
    ''' Checks the dialog's numbers and, if they are usable, returns True and sets the split side
    ''' and the two values through the ByRef parameters.
    ''' </summary>
    Private Function ET_CheckAreaValue(ByRef RightorLeft As Boolean, ByRef mRight As Double, ByRef mLeft As Double) As Boolean
        Dim pFlag As Boolean
        ' If the area, maxValue or minValue text is not numeric, the function returns False
        ' without a message.
        If Not IsNumeric((AppState.splitAreaDialog.txtArea.Text)) Or Not IsNumeric((AppState.splitAreaDialog.maxValue.Text)) Or Not IsNumeric((AppState.splitAreaDialog.minValue.Text)) Then
            pFlag = False
            Return pFlag
        End If
        ' First-part mode: maxValue must be below the current area. With an area of 500, a
        ' maxValue of 120 gives True, RightorLeft = True, mRight = 120 and mLeft = minValue; a
        ' maxValue of 500 shows a message and returns False.
        If AppState.splitAreaDialog.firstPartOption.Checked Then
            If CDbl(AppState.splitAreaDialog.maxValue.Text) >= CDbl(AppState.splitAreaDialog.txtArea.Text) Then
                Dim x9 As MsgBoxResult = MsgBox("在第一个面块时，输入的角度须小于目标面积!", vbOKOnly, Nothing)
                pFlag = False

            Else
                pFlag = True
                mRight = CDbl(AppState.splitAreaDialog.maxValue.Text)
                RightorLeft = True
                mLeft = CDbl(AppState.splitAreaDialog.minValue.Text)
            End If
            Return pFlag
        End If
        ' Other modes need 0 < maxValue < 100, both bounds excluded. For example, 100 and 0 are
        ' rejected with a message, while 35 returns True with RightorLeft = False and mRight = 35.
        If CDbl(AppState.splitAreaDialog.maxValue.Text) >= 100 Then
            Dim x7 As MsgBoxResult = MsgBox("角度超界，须小于100!", vbOKOnly, Nothing)
            pFlag = False
            Return pFlag
        ElseIf CDbl(AppState.splitAreaDialog.maxValue.Text) <= 0 Then
            Dim x8 As MsgBoxResult = MsgBox("角度超界，须大于0!", vbOKOnly, Nothing)
            pFlag = False
            Return pFlag
        Else
            pFlag = True
            mRight = CDbl(AppState.splitAreaDialog.maxValue.Text)
            RightorLeft = False
            mLeft = CDbl(AppState.splitAreaDialog.minValue.Text)
        End If

        Return pFlag
    End Function

End Class
End Namespace
