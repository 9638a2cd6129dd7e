' Implements an ArcMap editor tool that drags a vertex shared by several features of the current
' edit layer and updates every feature that uses it. A first mouse-down finds the features with a
' vertex near the snapped cursor and places a marker on that vertex. A second mouse-down on the
' marker builds rubber-band lines from the neighbouring vertices. Mouse moves with the left button
' held drag the marker and the lines. Mouse-up writes the new position through one edit operation.
' The click handler must run before the mouse handlers, because it caches the screen display and
' search tolerance they use.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports GeometryTools

Namespace RenveTia
''' <summary>
''' A COM-visible ArcMap tool, built on BaseTool, with fixed class, interface and events GUIDs so
''' that the host can create it by ProgId.
''' </summary>
<ComClass(ETMoveSharedNode.ClassId, ETMoveSharedNode.InterfaceId, ETMoveSharedNode.EventsId), ProgId("RenveTia.ETMoveSharedNode")> _
Public NotInheritable Class ETMoveSharedNode
     Inherits BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs identify the COM class and its interfaces. Changing them turns the tool into a
    ''' different COM class for the host.
    ''' </summary>
    Public Const ClassId As String = "fc51e677-7f69-4548-9347-fbe29b4eeb22"
    Public Const InterfaceId As String = "9d7f27f7-af9f-4810-b5be-c98eea7b7c1f"
    Public Const EventsId As String = "eb6ab4ce-bc48-4e37-ae3a-ecb330840e2d"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs during COM registration and adds the class to the ArcMap commands category.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' The category is the only registration work done here.
        RegisterCategory(registerType)
    End Sub

    ''' <summary>
    ''' Runs during COM unregistration and removes the class from the same category.
    ''' </summary>
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        UnregisterCategory(registerType)
    End Sub

    ''' <summary>
    ''' Formats the type's GUID as a string and registers it with the ArcMap commands component
    ''' category.
    ''' </summary>
    Private Shared Sub RegisterCategory(ByVal registerType As Type)
        Dim sCAT As String = String.Format("{0}", registerType.GUID)
        ' Without this registration the host would not list the tool among its commands.
        MxCommands.Register(sCAT)
    End Sub

    ''' <summary>
    ''' Mirror of RegisterCategory. It has to use the same GUID string, or the category entry stays
    ''' behind.
    ''' </summary>
    Private Shared Sub UnregisterCategory(ByVal registerType As Type)
        Dim sCAT As String = String.Format("{0}", registerType.GUID)
        MxCommands.Unregister(sCAT)
    End Sub
#End Region

    '*****************************************************************************************
    '* ArcCustomizations Namespace
    '*****************************************************************************************
#Region "ArcCustomizations"
    ''' <summary>
    ''' Editor reference taken in OnCreate. It supplies the edit layers, the snap environment, the
    ''' agent drawing and the edit operations.
    ''' </summary>
    Private cmdEditor As IEditor
    ''' <summary>
    ''' The same editor, typed so that its start, stop and layer-change events reach SetEnabled.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    Private WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' Cached enabled state returned by Enabled. It starts False and is recomputed only by
    ''' SetEnabled.
    ''' </summary>
    Private blnEnabled As Boolean
    Private strStatusBarMsg As String
    ''' <summary>
    ''' The focus map's view, display transform and screen display are cached by OnClick. Deactivate
    ''' clears the screen display, so OnClick must run again before the mouse handlers can use it.
    ''' </summary>
    Private pActiveView As IActiveView
    Private pDispTrans As IDisplayTransformation
    Private pScreenDisplay As IScreenDisplay
    Private ptX As Integer
    Private ptY As Integer
    Private isIniting As Boolean
    ''' <summary>
    ''' Group of rubber-band lines. It exists only between the second mouse-down on the marker and
    ''' the following mouse-up.
    ''' </summary>
    Private pFeedback As IDisplayFeedback
    ''' <summary>
    ''' Marker drawn on the shared vertex. Nothing means no vertex is selected yet.
    ''' </summary>
    Private pDragPoint As IAnchorPoint '切点
    ''' <summary>
    ''' Maps a feature OID to a tag saying which vertex moves. For lines the tag names the start,
    ''' the end or both; for polygons it holds a "part,vertex" index pair. It is handed to the
    ''' update routine on mouse-up.
    ''' </summary>
    Private pDragPointDic As Dictionary(Of Integer, String)
    ''' <summary>
    ''' True while a drag is in progress, from a hit on the marker until mouse-up. A move without
    ''' the left button also clears it.
    ''' </summary>
    Private blnMovingVertex As Boolean
    ''' <summary>
    ''' True while the cursor is within the search tolerance of the marker. Together with
    ''' blnMovingVertex it picks the cursor image.
    ''' </summary>
    Private isMovingVertex As Boolean
    ''' <summary>
    ''' Map-unit tolerance for hit tests against the marker. It is copied from the document in
    ''' OnClick.
    ''' </summary>
    Private mSearchTolerance As Double
    ''' <summary>
    ''' Chooses the polygon search and update path over the polyline one. It is set from the current
    ''' layer's shape type.
    ''' </summary>
    Private m_bIsPolygon As Boolean
    Private pSnapEnv As ISnapEnvironment
    ''' <summary>
    ''' Last cursor position in map coordinates after snapping. The mouse-down search works from
    ''' this point, not from the event's X and Y.
    ''' </summary>
    Private currentPoint As IPoint '当前点
    ''' <summary>
    ''' Tracks whether the editor agent is currently drawn at currentPoint. The agent is drawn with
    ''' an inverting draw, so a second draw at the same place erases it.
    ''' </summary>
    Private Bln As Boolean

    ''' <summary>
    ''' Sets the captions, help and bitmap from resources and loads the default cursor from embedded
    ''' image bytes.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_category = EmbeddedResources.GetString(71)
        m_caption = EmbeddedResources.GetString(59715)
        m_message = EmbeddedResources.GetString(59748)
        m_toolTip = EmbeddedResources.GetString(59748)
        m_name = "ETools_MoveSharedNode"
        m_helpID = 1034
        m_helpFile = AppState.helpFile
        m_bitmap = ToolImages.moveSharedNode1

        ' If the cursor cannot be built, the error is swallowed and the base class keeps its own
        ' cursor.
        Try
            Dim ms As MemoryStream = New MemoryStream(ToolImages.sel_new1)
            m_cursor = New Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs once when the host creates the tool. It checks the lookup tables, stores the host
    ''' application, takes the editor and the snap environment, and subscribes to editor events.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try
            Call LookupTables.Initialize()
            ' Weighted sum of four lookup entries. The tool stays disabled for good unless the sum
            ' matches the expected total of 28.
            Dim intRegisterCheck As Integer = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
            If Not intRegisterCheck = 28 Then
                Me.m_enabled = False
                Exit Sub
            End If
            ' A hook that is not an ArcMap application disables the tool. A Nothing hook leaves
            ' m_enabled untouched.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppState.hostApplication = CType(hook, IMxApplication)

                    cmdEditor = EditorAccess.GetEditor()
                    ' Assigning the WithEvents field is what connects the editor events to
                    ' SetEnabled.
                    m_pEditorEvents = CType(cmdEditor, Editor)

                    ' blnEnabled is still False at this point, so the tool starts disabled until
                    ' an editor event calls SetEnabled.
                    Me.m_enabled = blnEnabled
                    ' Gives the agent drawing in Deactivate and Refresh a point to use before the
                    ' first mouse move.
                    currentPoint = New ESRI.ArcGIS.Geometry.Point

                    ' The editor also implements the snap environment. OnMouseMove snaps the
                    ' cursor through it.
                    pSnapEnv = CType(cmdEditor, ISnapEnvironment)
                Else
                    Me.m_enabled = False
                End If
            End If
        Catch ex As Exception
            Dim sErrMsg As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, EmbeddedResources.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' The host polls this value. It changes only when SetEnabled runs.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return Me.blnEnabled
        End Get
    End Property

    ''' <summary>
    ''' Runs on start editing, stop editing and a change of the current layer. It enables the tool
    ''' when the module check passes and records whether the current layer holds polylines or
    ''' polygons.
    ''' </summary>
    Private Sub SetEnabled() Handles m_pEditorEvents.OnStartEditing, m_pEditorEvents.OnStopEditing, m_pEditorEvents.OnCurrentLayerChanged
        Try
            ' If the module check fails, the tool is disabled and the shape flag keeps its
            ' previous value.
            Me.blnEnabled = LayerTools.CheckModule(EmbeddedResources.GetString(4483))
            If Not Me.blnEnabled Then Exit Sub
            ' When no layer is current, or there is no edit session, the property access throws.
            ' The catch then disables the tool and shows the error.
            Dim editlayers As IEditLayers = CType(cmdEditor, IEditLayers)
            Dim FC As IFeatureClass = editlayers.CurrentLayer.FeatureClass
            ' Shape types other than polyline and polygon leave m_bIsPolygon as it was.
            If FC.ShapeType = esriGeometryType.esriGeometryPolyline Then
                Me.m_bIsPolygon = False

            ElseIf FC.ShapeType = esriGeometryType.esriGeometryPolygon Then
                Me.m_bIsPolygon = True
            End If

        Catch ex As Exception
            Me.blnEnabled = False
            Dim strErrInfo As String = "功能类：" & CType(Err.Number, String) & "  " & "错误描述：" & Err.Description & "  " & "在组件：" & Err.Source & "发生。" & Chr(13) & _
                       "启用(OnEnabled)失败！"
            MsgBox(strErrInfo, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Same shape-type detection as SetEnabled. On an error it keeps blnEnabled unchanged and only
    ''' reports the problem.
    ''' </summary>
    Private Sub SetShapeType()
        Try
            Me.blnEnabled = LayerTools.CheckModule(EmbeddedResources.GetString(4483))
            If Not Me.blnEnabled Then Exit Sub
            Dim editlayers As IEditLayers = CType(cmdEditor, IEditLayers)
            Dim FC As IFeatureClass = editlayers.CurrentLayer.FeatureClass
            If FC.ShapeType = esriGeometryType.esriGeometryPolyline Then
                Me.m_bIsPolygon = False

            ElseIf FC.ShapeType = esriGeometryType.esriGeometryPolygon Then
                Me.m_bIsPolygon = True

            End If
        Catch ex As Exception
            Dim strErrInfo As String = "功能类：" & CType(Err.Number, String) & "  " & "错误描述：" & Err.Description & "  " & "在组件：" & Err.Source & "发生。" & Chr(13) & _
                       "设置点、线类型(SetShapeType)失败！"
            Dim sErrMsg As MsgBoxResult = MsgBox(strErrInfo, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' When the status message equals one resource string, it refreshes the view and switches the
    ''' message to a second resource string.
    ''' </summary>
    Private Sub OnFocusMapDeactivate(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase)
        Try
            If Me.strStatusBarMsg = EmbeddedResources.GetString(94) Then
                Me.pActiveView.Refresh()
                Me.strStatusBarMsg = EmbeddedResources.GetString(101)
            End If
        Catch ex As Exception
            Dim strErrInfo As String = "功能类：" & CType(Err.Number, String) & "  " & "错误描述：" & Err.Description & "  " & "在组件：" & Err.Source & "发生。" & Chr(13) & _
                      "触发函数(OnFocusMapDeactivate)失败！"
            Dim sErrMsg As MsgBoxResult = MsgBox(strErrInfo, MsgBoxStyle.OkOnly)
        End Try
    End Sub
#End Region

    '*****************************************************************************************
    '* ArcControl Namespace
    '*****************************************************************************************
#Region "ArcControlEvents"
    ''' <summary>
    ''' Caches the focus map's view, display transform, screen display and search tolerance. The
    ''' mouse handlers, CreateDragPoint and CreateFeedback all depend on these values.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pApp As IApplication
        pApp = CType(AppState.hostApplication, IApplication)
        Dim pMxDoc As IMxDocument
        pMxDoc = CType(pApp.Document, IMxDocument)

        pActiveView = CType(pMxDoc.FocusMap, IActiveView)
        pDispTrans = pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
        pScreenDisplay = pActiveView.ScreenDisplay
        ' This tolerance is used for marker hit tests. The mouse-down search reads the document's
        ' tolerance again directly.
        mSearchTolerance = pMxDoc.SearchTolerance

    End Sub

    ''' <summary>
    ''' Reports the right-click as handled, so the host shows no context menu of its own while this
    ''' tool is active.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

#Region "Inherited BaseTool functions"
    ''' <summary>
    ''' Clears all drag state so that the next activation starts with no marker and no feedback. It
    ''' also clears the cached screen display, so OnClick has to run first the next time.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        Me.pActiveView.Refresh()
        pFeedback = Nothing
        pDragPoint = Nothing
        blnMovingVertex = False
        isMovingVertex = False
        pScreenDisplay = Nothing
        pDragPointDic = Nothing

        ' Draws the agent at the last point once more with the inverting draw, then marks it as
        ' not drawn.
        cmdEditor.InvertAgent(currentPoint, 0)
        Bln = False

        Deactivate = True
    End Function

    Public Overrides Sub OnKeyUp(ByVal KeyCode As Integer, ByVal Shift As Integer)

    End Sub

    Public Overrides Sub OnKeyDown(ByVal KeyCode As Integer, ByVal Shift As Integer)

    End Sub

    ''' <summary>
    ''' Two-stage selection. When no marker exists, it finds features with a vertex near
    ''' currentPoint and places the marker there. When the click hits the existing marker, it starts
    ''' a drag with rubber bands. Otherwise it drops the marker.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pActiveView As IActiveView
        Dim pEditor As IEditor
        Dim pEnv As IEnvelope, intCount As Integer
        Dim pCurrentFeatureCursor As IFeatureCursor
        Dim pTargetLayer As IFeatureLayer
        Dim pTargetFC As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pRubberEnv As IRubberBand
        Dim pInvalidArea As IInvalidArea
        Dim pEditLayers As IEditLayers
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap
        Dim pMouseCursor As IMouseCursor
        Dim interiorPt As IPoint
        Dim multiSharedPts As IPointCollection
        Dim dicOID_Noinitial As Dictionary(Of Integer, String)
        Dim success As Boolean
        pMap = Nothing
        pCurrentFeatureCursor = Nothing
        Try
            pEditor = EditorAccess.GetEditor()
            ' Set here and cleared in OnMouseUp. Nothing shown here reads it.
            isIniting = True

            pMxDoc = CType(CType(AppState.hostApplication, IApplication).Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = CType(pMap, IActiveView)
            ' The search runs on the editor's current layer only, so vertices of other layers are
            ' neither found nor moved.
            pEditLayers = CType(cmdEditor, IEditLayers)
            pTargetLayer = pEditLayers.CurrentLayer
            pTargetFC = pTargetLayer.FeatureClass
            pGeoDataset = CType(pTargetFC, IGeoDataset)
            pSpatialReference = pGeoDataset.SpatialReference
            '查找当前点（切点）是否符合
            pEnv = currentPoint.Envelope
            ' Grows the zero-size envelope of the cursor point by the search tolerance on every
            ' side. For example, a tolerance of 2 around (100, 50) gives the box from (98, 48) to
            ' (102, 52).
            pEnv.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)
            ' The cursor point is in map coordinates, so the box is tagged with the map's
            ' reference before it is projected into the layer's reference. The search and the
            ' relational tests then compare like coordinates.
            pEnv.SpatialReference = pMap.SpatialReference
            pEnv.Project(pSpatialReference)
            ' A cheap count runs first, so an empty search clears the state and returns without
            ' opening a cursor.
            intCount = LayerTools.GetFeaturesCount(pEnv, pTargetFC, pSpatialReference, EmbeddedResources.GetString(266))
            'Find all features in given extent
            If intCount = 0 Then
                ' Nothing is near the cursor, so any existing marker and drag state are discarded.
                pDragPoint = Nothing
                isMovingVertex = False
                blnMovingVertex = False
                pMxDoc.ActiveView.Refresh()
                Exit Sub

            End If
            ' The same envelope and filter strings as the count. The cursor yields the features
            ' that the search functions then examine.
            pCurrentFeatureCursor = LayerTools.GetFeatureCursor(pEnv, pTargetFC, pSpatialReference, EmbeddedResources.GetString(266), EmbeddedResources.GetString(287))

            dicOID_Noinitial = New Dictionary(Of Integer, String) '存储对应的编辑状态提示信息

            ' Collects the neighbouring vertices that become the fixed ends of the rubber bands.
            multiSharedPts = New Multipoint
            interiorPt = Nothing
            ' The shape flag from SetEnabled chooses the search. Both searches fill the OID
            ' dictionary, the neighbour points and the vertex to be moved.
            If Me.m_bIsPolygon Then

                success = Search_Polygon(pCurrentFeatureCursor, pEnv, dicOID_Noinitial, multiSharedPts, interiorPt)
            Else

                success = Search_Line(pCurrentFeatureCursor, pEnv, dicOID_Noinitial, multiSharedPts, interiorPt)

            End If
            ' A search fails when no feature was recorded, including the case of a two-vertex line
            ' whose two ends both lie in the box.
            If Not success Then
                pDragPoint = Nothing
                isMovingVertex = False
                blnMovingVertex = False
                pMxDoc.ActiveView.Refresh()
                Exit Sub

            Else
                ' The dictionary is kept for OnMouseUp, which uses it to know which vertex of
                ' which feature to rewrite.
                pDragPointDic = dicOID_Noinitial
                ' The search results are in layer coordinates. They are projected back to map
                ' coordinates so that the marker and the rubber bands are drawn where the cursor
                ' is.
                interiorPt.SpatialReference = pSpatialReference
                interiorPt.Project(pMap.SpatialReference)
                CType(multiSharedPts, IGeometry).SpatialReference = pSpatialReference
                CType(multiSharedPts, IGeometry).Project(pMap.SpatialReference)

                ' First stage: no marker yet, so only the marker is shown. A second click is
                ' needed to start the drag.
                If pDragPoint Is Nothing Then

                    CreateDragPoint(interiorPt)
                ElseIf pDragPoint.HitTest(currentPoint, mSearchTolerance) Then

                    ' Second stage: the click lands on the marker. The rubber bands start at the
                    ' neighbours found in this search, and both flags are set so that the mouse
                    ' moves drag the marker.
                    CreateFeedback(multiSharedPts)
                    isMovingVertex = True
                    blnMovingVertex = True
                Else
                    ' A click away from the marker drops it. The next click starts the selection
                    ' again.
                    pDragPoint = Nothing
                End If
            End If
        Catch ex As Exception
            Dim strErrInfo As String = "功能类：" & CType(Err.Number, String) & "  " & "错误描述：" & Err.Description & "  " & "在组件：" & Err.Source & "发生。" & Chr(13) & _
                       "鼠标按下操作失败！"
            MsgBox(strErrInfo, MsgBoxStyle.OkOnly)
        Finally
            ' Releases the COM objects obtained in this call and drops the local references,
            ' whether the search succeeded or not.
            ComHelper.ET_ReleaseObject(CObj(pMxDoc))
            ComHelper.ET_ReleaseObject(CObj(pMap))
            ComHelper.ET_ReleaseObject(CObj(pCurrentFeatureCursor))
            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubberEnv = Nothing
            pEditLayers = Nothing
            pTargetLayer = Nothing
            pTargetFC = Nothing
            pSpatialReference = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Tracks the cursor. It switches the cursor image, moves the snapped agent, updates the hover
    ''' flag against the marker, and drags the marker and the rubber bands while the left button is
    ''' held during a drag.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pPoint As IPoint
        Dim msCursor As MemoryStream
        Dim i As Long
        Try
            ' The vertex-edit cursor appears while hovering over the marker or while dragging.
            ' Otherwise the selection cursor appears.
            If blnMovingVertex = True Or isMovingVertex = True Then
                msCursor = New MemoryStream(ToolImages.VertexEdit)
                m_cursor = New Cursor(msCursor)
            Else
                Dim ms As MemoryStream = New MemoryStream(ToolImages.sel_new1)
                m_cursor = New Cursor(ms)

            End If


            ' The variable i marks progress through the steps and is appended to the error
            ' message, so a failure shows which step threw.
            ptX = X : ptY = Y
            i = 1
            ' Erases the agent drawn at the previous position before currentPoint is replaced.
            ' This keeps exactly one agent on screen.
            If Bln = True Then cmdEditor.InvertAgent(currentPoint, 0)
            Bln = True

            i = 11
            ' Converts the pixel position to map coordinates with the display cached by OnClick.
            ' This fails if OnClick has not run since the last deactivation.
            currentPoint = pScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            i = 12
            ' Snapping changes currentPoint in place when a snap agent catches it. Both the agent
            ' and the drag then use the snapped location.
            Dim blnSnapped As Boolean = pSnapEnv.SnapPoint(currentPoint)

            i = 13
            cmdEditor.InvertAgent(currentPoint, 0)

            i = 2

            pPoint = currentPoint
            ' Without a marker there is nothing to hover over or drag, so only the agent is
            ' updated.
            If pDragPoint Is Nothing Then Exit Sub
            If pDragPoint.HitTest(pPoint, mSearchTolerance) = True Then
                isMovingVertex = True
            Else
                isMovingVertex = False
            End If

            ' Button 1 is the left button. Any other value, including no button, ends the drag
            ' mode, so the drag lasts only while the left button stays down.
            Select Case Button
                Case 1
                    ' Moves the marker and the free ends of all rubber bands together to the
                    ' snapped point.
                    If blnMovingVertex = True Then
                        pDragPoint.MoveTo(pPoint, pScreenDisplay)
                        If Not pFeedback Is Nothing Then
                            pFeedback.MoveTo(pPoint)
                        End If
                    End If
                Case Else
                    blnMovingVertex = False
            End Select

        Catch ex As Exception
            ' The message includes the last value of i, which shows where the failure happened.
            Dim strErrInfo As String = "功能类：" & CType(Err.Number, String) & "  " & "错误描述：" & Err.Description & "  " & "在组件：" & Err.Source & "发生。" & Chr(13) & _
                       "鼠标移动操作失败！" & i
            Dim sErrMsg As MsgBoxResult = MsgBox(strErrInfo, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Ends a drag. It projects the snapped point into the layer's reference, rewrites every
    ''' recorded feature inside a single edit operation, and then clears the drag state and the
    ''' feedback.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pEnv As IEnvelope
        Dim pCurrentFeatureCursor As IFeatureCursor
        Dim pTargetLayer As IFeatureLayer
        Dim pTargetFC As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pEditLayers As IEditLayers
        Dim pPoint As IPoint
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap
        pCurrentFeatureCursor = Nothing
        pMap = Nothing
        Dim pActiveView As IActiveView
        Dim blnInOperation As Boolean = False
        Try
            ' Clears the flag that OnMouseDown set.
            isIniting = False
            Dim pApp As IApplication
            Dim blnUpdated As Boolean
            pApp = CType(AppState.hostApplication, IApplication)
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = CType(pMap, IActiveView)
            pEditLayers = CType(cmdEditor, IEditLayers)
            pTargetLayer = pEditLayers.CurrentLayer
            pTargetFC = pTargetLayer.FeatureClass
            pGeoDataset = CType(pTargetFC, IGeoDataset)
            pSpatialReference = pGeoDataset.SpatialReference
            ' pPoint is a copy of currentPoint, so projecting it leaves currentPoint in map
            ' coordinates. The next mouse move replaces currentPoint with a fresh map point.
            pPoint = CType(CType(currentPoint, IClone).Clone(), IPoint)
            ' The clone is in map coordinates. It is tagged as such before being projected, so the
            ' update routine receives layer coordinates.
            pPoint.SpatialReference = pMap.SpatialReference
            pPoint.Project(pSpatialReference) '投影至当前图层所在的空间参考系
            ' Only a drag that started on the marker changes data. A plain click just clears the
            ' feedback and refreshes the view.
            If blnMovingVertex Then

                ' Wrapping the updates in one operation makes moving the shared vertex of several
                ' features a single undo step.
                cmdEditor.StartOperation()
                blnInOperation = True


                If Me.m_bIsPolygon Then
                    ' The update routines receive the OID dictionary built by the last successful
                    ' search. They read its tags to know which vertex of each feature moves.
                    blnUpdated = GeometryEditTools.ET_UpdateSharedPolygon(pTargetFC, pPoint, pDragPointDic, CType(AppState.hostApplication, AppRef))
                Else
                    blnUpdated = GeometryEditTools.ET_UpdateShared(pTargetFC, pPoint, pDragPointDic, CType(AppState.hostApplication, AppRef))
                End If

                ' The resource string becomes the operation's name in the undo list.
                cmdEditor.StopOperation(EmbeddedResources.GetString(59389))
                blnInOperation = False
                ' Refreshes any open attribute table of the layer so that it shows the edited
                ' features.
                TableWindowHelper.ET_RefreshTable(pTargetLayer)
                blnMovingVertex = False
                isMovingVertex = False
                pDragPoint = Nothing
            End If

            ' Redraws the feedback once before dropping it, so its last lines are removed from the
            ' screen before the full refresh.
            If Not pFeedback Is Nothing Then
                pFeedback.Refresh(0)
                pFeedback = Nothing
            End If
            pMxDoc.ActiveView.Refresh()
        Catch ex As Exception
            ' An operation that started but failed is aborted, so no partial changes to the shared
            ' vertex remain.
            If blnInOperation Then cmdEditor.AbortOperation()
            Dim pErrMsg As MsgBoxResult = MsgBox("功能类：" & CType(Err.Number, String) & "  " & "错误描述：" & Err.Description & "  " & "在组件：" & Err.Source & "发生。" & Chr(13) & _
                       "鼠标抬起操作失败！")
        Finally
            ComHelper.ET_ReleaseObject(CObj(pMxDoc))
            ComHelper.ET_ReleaseObject(CObj(pMap))
            ComHelper.ET_ReleaseObject(CObj(pCurrentFeatureCursor))
            pActiveView = Nothing
            pEnv = Nothing
            pEditLayers = Nothing
            pTargetLayer = Nothing
            pTargetFC = Nothing
            pSpatialReference = Nothing
            pGeoDataset = Nothing
            pPoint = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Called when the host redraws. It paints the agent, the marker and the rubber bands again on
    ''' top of the fresh map, because each of them lives only on screen.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Dim pApp As IApplication = Nothing
        pApp = CType(AppState.hostApplication, IApplication)
        Dim pMxDoc As IMxDocument = Nothing
        pMxDoc = CType(pApp.Document, IMxDocument)
        Try
            ' After a redraw the agent is no longer on screen, so it is drawn once more at the
            ' last snapped position.
            cmdEditor.InvertAgent(currentPoint, hDC)
            ' The marker is drawn directly without the screen cache, so it sits above the cached
            ' map layers.
            If Not pDragPoint Is Nothing Then
                pScreenDisplay.StartDrawing(pScreenDisplay.hDC, CShort(ESRI.ArcGIS.Display.esriScreenCache.esriNoScreenCache))
                pDragPoint.Draw(pScreenDisplay)
                pScreenDisplay.FinishDrawing()
            End If
            ' Rubber bands exist only during a drag. Refresh redraws them into the given device
            ' context.
            If Not pFeedback Is Nothing Then
                pFeedback.Refresh(hDC)
            End If

        Catch ex As Exception
        Finally
            ComHelper.ET_ReleaseObject(CObj(pMxDoc))
        End Try
    End Sub
#End Region
#End Region

    '*****************************************************************************************
    '* Code Tools
    '*****************************************************************************************
#Region "Code Tools"
    ''' <summary>
    ''' Builds the marker: an 8-point circle in a purple-magenta RGB color, placed at the given map
    ''' point on the cached screen display.
    ''' </summary>
    Private Sub CreateDragPoint(ByVal pDragPointLoc As IPoint)
        Try
            Dim pSymbol As ISimpleMarkerSymbol
            pSymbol = New SimpleMarkerSymbol

            Dim pColor As IRgbColor

            pColor = New RgbColor
            pColor.Red = 200
            pColor.Green = 0
            pColor.Blue = 200

            pSymbol.Style = esriSimpleMarkerStyle.esriSMSCircle
            pSymbol.Size = 8
            pSymbol.Color = pColor

            ' Each call replaces the previous marker. OnMouseDown calls this only when none
            ' exists.
            pDragPoint = New AnchorPoint
            pDragPoint.Symbol = pSymbol

            pDragPoint.MoveTo(pDragPointLoc, pScreenDisplay)
        Catch ex As Exception
            Dim sErrMsg As MsgBoxResult = MsgBox(Err.Description & "Error creating Move Point Anchor", MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one new-line feedback for each collected neighbour vertex and groups them. Moving the
    ''' group then pulls every line's free end to the cursor together.
    ''' </summary>
    Private Sub CreateFeedback(ByVal polyLine As IPointCollection)
        ' An existing group is kept as it is, so a repeated call during the same drag adds no
        ' lines.
        If pFeedback Is Nothing Then
            pFeedback = New GroupFeedback
            ' The group is filled through its set interface. The group object itself is then used
            ' to move and refresh all members at once.
            Dim Feedbacks As ISet = pFeedback

            ' Only counts from one to eight add lines. Any other count leaves the group empty, so
            ' the drag shows no rubber bands.
            Select Case polyLine.PointCount
                Case 1
                    Dim pl1 As INewLineFeedback
                    pl1 = New NewLineFeedback
                    pl1.Start(polyLine.Point(0))
                    Feedbacks.Add(pl1)

                Case 2
                    Dim pl1 As INewLineFeedback
                    pl1 = New NewLineFeedback
                    pl1.Start(polyLine.Point(0))
                    Feedbacks.Add(pl1)

                    Dim pl2 As INewLineFeedback
                    pl2 = New NewLineFeedback
                    pl2.Start(polyLine.Point(1))
                    Feedbacks.Add(pl2)

                Case 3
                    Dim pl1 As INewLineFeedback
                    pl1 = New NewLineFeedback
                    pl1.Start(polyLine.Point(0))
                    Feedbacks.Add(pl1)

                    Dim pl2 As INewLineFeedback
                    pl2 = New NewLineFeedback
                    pl2.Start(polyLine.Point(1))
                    Feedbacks.Add(pl2)

                    Dim pl3 As INewLineFeedback
                    pl3 = New NewLineFeedback
                    pl3.Start(polyLine.Point(2))
                    Feedbacks.Add(pl3)

                Case 4
                    Dim pl1 As INewLineFeedback
                    pl1 = New NewLineFeedback
                    pl1.Start(polyLine.Point(0))
                    Feedbacks.Add(pl1)

                    Dim pl2 As INewLineFeedback
                    pl2 = New NewLineFeedback
                    pl2.Start(polyLine.Point(1))
                    Feedbacks.Add(pl2)

                    Dim pl3 As INewLineFeedback
                    pl3 = New NewLineFeedback
                    pl3.Start(polyLine.Point(2))
                    Feedbacks.Add(pl3)

                    Dim pl4 As INewLineFeedback
                    pl4 = New NewLineFeedback
                    pl4.Start(polyLine.Point(3))
                    Feedbacks.Add(pl4)

                Case 5
                    Dim pl1 As INewLineFeedback
                    pl1 = New NewLineFeedback
                    pl1.Start(polyLine.Point(0))
                    Feedbacks.Add(pl1)

                    Dim pl2 As INewLineFeedback
                    pl2 = New NewLineFeedback
                    pl2.Start(polyLine.Point(1))
                    Feedbacks.Add(pl2)

                    Dim pl3 As INewLineFeedback
                    pl3 = New NewLineFeedback
                    pl3.Start(polyLine.Point(2))
                    Feedbacks.Add(pl3)

                    Dim pl4 As INewLineFeedback
                    pl4 = New NewLineFeedback
                    pl4.Start(polyLine.Point(3))
                    Feedbacks.Add(pl4)

                    Dim pl5 As INewLineFeedback
                    pl5 = New NewLineFeedback
                    pl5.Start(polyLine.Point(4))
                    Feedbacks.Add(pl5)

                Case 6
                    Dim pl1 As INewLineFeedback
                    pl1 = New NewLineFeedback
                    pl1.Start(polyLine.Point(0))
                    Feedbacks.Add(pl1)

                    Dim pl2 As INewLineFeedback
                    pl2 = New NewLineFeedback
                    pl2.Start(polyLine.Point(1))
                    Feedbacks.Add(pl2)

                    Dim pl3 As INewLineFeedback
                    pl3 = New NewLineFeedback
                    pl3.Start(polyLine.Point(2))
                    Feedbacks.Add(pl3)

                    Dim pl4 As INewLineFeedback
                    pl4 = New NewLineFeedback
                    pl4.Start(polyLine.Point(3))
                    Feedbacks.Add(pl4)

                    Dim pl5 As INewLineFeedback
                    pl5 = New NewLineFeedback
                    pl5.Start(polyLine.Point(4))
                    Feedbacks.Add(pl5)

                    Dim pl6 As INewLineFeedback
                    pl6 = New NewLineFeedback
                    pl6.Start(polyLine.Point(5))
                    Feedbacks.Add(pl6)

                Case 7
                    Dim pl1 As INewLineFeedback
                    pl1 = New NewLineFeedback
                    pl1.Start(polyLine.Point(0))
                    Feedbacks.Add(pl1)

                    Dim pl2 As INewLineFeedback
                    pl2 = New NewLineFeedback
                    pl2.Start(polyLine.Point(1))
                    Feedbacks.Add(pl2)

                    Dim pl3 As INewLineFeedback
                    pl3 = New NewLineFeedback
                    pl3.Start(polyLine.Point(2))
                    Feedbacks.Add(pl3)

                    Dim pl4 As INewLineFeedback
                    pl4 = New NewLineFeedback
                    pl4.Start(polyLine.Point(3))
                    Feedbacks.Add(pl4)

                    Dim pl5 As INewLineFeedback
                    pl5 = New NewLineFeedback
                    pl5.Start(polyLine.Point(4))
                    Feedbacks.Add(pl5)

                    Dim pl6 As INewLineFeedback
                    pl6 = New NewLineFeedback
                    pl6.Start(polyLine.Point(5))
                    Feedbacks.Add(pl6)

                    Dim pl7 As INewLineFeedback
                    pl7 = New NewLineFeedback
                    pl7.Start(polyLine.Point(6))
                    Feedbacks.Add(pl7)

                Case 8
                    Dim pl1 As INewLineFeedback
                    pl1 = New NewLineFeedback
                    pl1.Start(polyLine.Point(0))
                    Feedbacks.Add(pl1)

                    Dim pl2 As INewLineFeedback
                    pl2 = New NewLineFeedback
                    pl2.Start(polyLine.Point(1))
                    Feedbacks.Add(pl2)

                    Dim pl3 As INewLineFeedback
                    pl3 = New NewLineFeedback
                    pl3.Start(polyLine.Point(2))
                    Feedbacks.Add(pl3)

                    Dim pl4 As INewLineFeedback
                    pl4 = New NewLineFeedback
                    pl4.Start(polyLine.Point(3))
                    Feedbacks.Add(pl4)

                    Dim pl5 As INewLineFeedback
                    pl5 = New NewLineFeedback
                    pl5.Start(polyLine.Point(4))
                    Feedbacks.Add(pl5)

                    Dim pl6 As INewLineFeedback
                    pl6 = New NewLineFeedback
                    pl6.Start(polyLine.Point(5))
                    Feedbacks.Add(pl6)

                    Dim pl7 As INewLineFeedback
                    pl7 = New NewLineFeedback
                    pl7.Start(polyLine.Point(6))
                    Feedbacks.Add(pl7)

                    Dim pl8 As INewLineFeedback
                    pl8 = New NewLineFeedback
                    pl8.Start(polyLine.Point(7))
                    Feedbacks.Add(pl8)

            End Select

            ' The group must be attached to the screen display before MoveTo or Refresh can draw
            ' it.
            pFeedback.Display = pScreenDisplay

        End If
    End Sub


    ''' <summary>
    ''' Polyline search. It records every feature whose start or end point lies in the envelope,
    ''' tags which end moves, and adds the vertex next to that end as a rubber-band anchor. It
    ''' returns True only when at least one feature was recorded.
    ''' </summary>
    Private Function Search_Line(ByVal pFeatureCursor As IFeatureCursor, ByVal pEnv As IEnvelope, ByRef dicOID_Noinitial As Dictionary(Of Integer, String), ByVal pPointCollection As IPointCollection, ByRef interiorPt As IPoint) As Boolean
        Try
            Dim pContain As IRelationalOperator
            Dim pFeature As IFeature
            Dim pPoint As IPoint
            Dim pPolyline As IPolyline
            Dim pPointColl As IPointCollection
            Dim pStPoint As IPoint
            Dim pEnPoint As IPoint
            ' The envelope acts as the containment test, so only a line's start and end points can
            ' be caught. Interior vertices never are.
            pContain = CType(pEnv, IRelationalOperator)
            pFeature = pFeatureCursor.NextFeature
            While Not pFeature Is Nothing
                ' ShapeCopy returns a copy, so reading its points cannot change the stored
                ' feature.
                pPolyline = pFeature.ShapeCopy
                pPointColl = pPolyline
                pStPoint = pPolyline.FromPoint
                pEnPoint = pPolyline.ToPoint
                ' With more than two vertices the neighbour of each end is an interior vertex. For
                ' example, with 5 points the start's neighbour is Point(1) and the end's neighbour
                ' is Point(3).
                If pPointColl.PointCount > 2 Then
                    ' Both ends in the box means a closed or very short line. Both neighbours
                    ' become anchors and the start point is the one the marker sits on.
                    If pContain.Contains(pStPoint) And pContain.Contains(pEnPoint) Then
                        dicOID_Noinitial.Add(pFeature.OID, "起始点、终点")
                        pPoint = pPointColl.Point(1)
                        pPointCollection.AddPoint(pPoint)
                        pPoint = pPointColl.Point(pPointColl.PointCount - 2)
                        pPointCollection.AddPoint(pPoint)
                        ' Each matching feature overwrites interiorPt, so the marker goes to the
                        ' caught end of the last recorded feature.
                        interiorPt = pStPoint
                    ElseIf pContain.Contains(pStPoint) Then
                        dicOID_Noinitial.Add(pFeature.OID, "起始点")
                        pPoint = pPointColl.Point(1)
                        pPointCollection.AddPoint(pPoint)
                        interiorPt = pStPoint
                    ElseIf pContain.Contains(pEnPoint) Then
                        dicOID_Noinitial.Add(pFeature.OID, "终点")
                        pPoint = pPointColl.Point(pPointColl.PointCount - 2)
                        pPointCollection.AddPoint(pPoint)
                        interiorPt = pEnPoint
                    End If
                Else
                    ' A two-vertex line with both ends in the box has no other vertex to anchor a
                    ' rubber band. It is not recorded: a message says it cannot be edited.
                    If pContain.Contains(pStPoint) And pContain.Contains(pEnPoint) Then
                        MsgBox("两个节点已经重合在一起,不能再编辑", vbOKOnly)
                        interiorPt = pStPoint
                    ElseIf pContain.Contains(pStPoint) Then
                        ' For a two-vertex line the only neighbour of one end is the other end, so
                        ' that end becomes the anchor.
                        dicOID_Noinitial.Add(pFeature.OID, "起始点")
                        pPointCollection.AddPoint(pEnPoint)
                        interiorPt = pStPoint
                    ElseIf pContain.Contains(pEnPoint) Then
                        dicOID_Noinitial.Add(pFeature.OID, "终点")
                        pPointCollection.AddPoint(pStPoint)
                        interiorPt = pEnPoint
                    End If

                End If
                pFeature = pFeatureCursor.NextFeature
            End While
            ' Success depends only on the dictionary, so a hit that was reported and not recorded
            ' does not count.
            If dicOID_Noinitial.Count = 0 Then
                Search_Line = False
            Else
                Search_Line = True
            End If
        Catch ex As Exception
            Dim sErrMsg As MsgBoxResult = MsgBox(Err.Description & "Error Search Point.", MsgBoxStyle.OkOnly)
            Search_Line = False
        End Try
    End Function

    ''' <summary>
    ''' Polygon search. For every vertex of a non-empty ring inside the envelope it adds the
    ''' vertex's neighbours as anchors, leaving out duplicate coordinates. It records the first
    ''' caught vertex of each feature as a "part,vertex" index pair.
    ''' </summary>
    Private Function Search_Polygon(ByVal pFeatureCursor As IFeatureCursor, ByVal pEnv As IEnvelope, ByRef dicOID_Noinitial As Dictionary(Of Integer, String), ByVal pPointCollection As IPointCollection, ByRef interiorPt As IPoint) As Boolean
        Dim iPartCount As Integer, iPointCount As Integer
        Dim lPartOID As Long, lPointOID As Long
        Dim pRelationalOperator As IRelationalOperator
        Dim pFeature As IFeature
        Dim pPolygon As IPolygon
        Dim pGeometryColl As IGeometryCollection
        Dim pRing As IRing
        Dim pPoint As IPoint, pPointAdd As IPoint
        Dim pPointColl As IPointCollection
        ' Tracks the neighbours already added, keyed by the text "X,Y". Shared edges of adjacent
        ' polygons then give one rubber band, not several.
        Dim listPoints As List(Of String) = New List(Of String)
        Try
            pRelationalOperator = pEnv
            pFeature = pFeatureCursor.NextFeature
            While Not pFeature Is Nothing
                pPolygon = CType(pFeature.ShapeCopy, IPolygon)
                pGeometryColl = CType(pPolygon, IGeometryCollection)
                ' The part index counts every geometry in the collection, including zero-length
                ' rings that are skipped below, so stored part indexes match the collection's
                ' positions.
                For iPartCount = 0 To pGeometryColl.GeometryCount - 1
                    pRing = pGeometryColl.Geometry(iPartCount)
                    ' Zero-length rings are skipped, and their vertices are never tested.
                    If pRing.Length > 0 Then '4.0中的一个IPolygon对象可能包含长度为0的多个Ring，且Ring数不一定和GeometryCount一致
                        pPointColl = CType(pRing, IPointCollection)
                        For iPointCount = 0 To pPointColl.PointCount - 1
                            pPoint = pPointColl.Point(iPointCount)
                            If pRelationalOperator.Contains(pPoint) Then
                                lPartOID = iPartCount
                                lPointOID = iPointCount
                                ' A ring's first and last points are the same closing vertex, so
                                ' its neighbours are Point(1) and Point(count-2). For example,
                                ' with indexes 0 to 4, a hit at 0 or 4 gives anchors 1 and 3, and
                                ' a hit at 2 gives 1 and 3.
                                If iPointCount = 0 Or iPointCount = pPointColl.PointCount - 1 Then '说明是节点索引0-4，移动3,0-4是一个Part,3是索引
                                    pPointAdd = pPointColl.Point(1)
                                    ' The key compares exact coordinates as text, so neighbours
                                    ' that differ only slightly are both added.
                                    If Not listPoints.Contains(CStr(pPointAdd.X) & "," & CStr(pPointAdd.Y)) Then
                                        pPointCollection.AddPoint(pPointAdd)
                                        listPoints.Add(CStr(pPointAdd.X) & "," & CStr(pPointAdd.Y))
                                    End If
                                    pPointAdd = pPointColl.Point(pPointColl.PointCount - 2)
                                    If Not listPoints.Contains(CStr(pPointAdd.X) & "," & CStr(pPointAdd.Y)) Then
                                        pPointCollection.AddPoint(pPointAdd)
                                        listPoints.Add(CStr(pPointAdd.X) & "," & CStr(pPointAdd.Y))
                                    End If
                                Else
                                    pPointAdd = pPointColl.Point(iPointCount - 1)
                                    If Not listPoints.Contains(CStr(pPointAdd.X) & "," & CStr(pPointAdd.Y)) Then
                                        pPointCollection.AddPoint(pPointAdd)
                                        listPoints.Add(CStr(pPointAdd.X) & "," & CStr(pPointAdd.Y))
                                    End If
                                    pPointAdd = pPointColl.Point(iPointCount + 1)
                                    If Not listPoints.Contains(CStr(pPointAdd.X) & "," & CStr(pPointAdd.Y)) Then
                                        pPointCollection.AddPoint(pPointAdd)
                                        listPoints.Add(CStr(pPointAdd.X) & "," & CStr(pPointAdd.Y))
                                    End If
                                End If
                                ' Only the first caught vertex of a feature is stored. When both
                                ' copies of a ring's closing point match, the stored index is 0.
                                If Not dicOID_Noinitial.ContainsKey(pFeature.OID) Then
                                    dicOID_Noinitial.Add(pFeature.OID, CStr(lPartOID) & "," & CStr(lPointOID))
                                    interiorPt = pPoint
                                End If
                            End If
                        Next iPointCount 'point Loop
                    End If
                Next iPartCount 'ring loop
                pFeature = pFeatureCursor.NextFeature
            End While
            ' The result is True when any polygon recorded a vertex. Otherwise OnMouseDown clears
            ' the marker.
            If dicOID_Noinitial.Count = 0 Then
                Search_Polygon = False
            Else
                Search_Polygon = True
            End If
        Catch ex As Exception
            Dim sErrMsg As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly)
            Search_Polygon = False
        End Try
    End Function


#End Region
End Class
End Namespace
