Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports GeometryTools

Namespace RenveTia
''' <summary>
''' COM-visible tool class. The three GUIDs below identify it to the host application, so they must
''' stay fixed.
''' </summary>
<ComClass(ETIdentifyPoints.ClassId, ETIdentifyPoints.InterfaceId, ETIdentifyPoints.EventsId), _
ProgId("RenveTia.ETIdentifyPoints")> _
Public NotInheritable Class ETIdentifyPoints
    Inherits BaseTool

#Region "GUIDs"
    ''' <summary>
    ''' Changing this GUID makes the tool a different COM class, and the registry keys built in
    ''' ArcGISCategoryRegistration follow it.
    ''' </summary>
    Public Const ClassId As String = "0ae866d9-1808-4658-bfcd-599fbf088eec"
    Public Const InterfaceId As String = "947ed5a3-08d4-4ef1-906c-c14250590b90"
    Public Const EventsId As String = "7f385f7d-54b6-475a-a118-655a47146605"
#End Region

    '============================================'
    '========  CLASS WIDE VARIABLES -- ALL ======'
    '========== VARIABLES NEED TO BE SET IN'
    '========== INITIAL ROUTINE ================='
    Private m_pEditor As IEditor
    ''' <summary>
    ''' These members are reassigned on every click or key press instead of being kept from one
    ''' activation to the next.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor

    Private WithEvents m_pActiveViewEvents As Map
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private m_p_x As Integer
    Private m_p_y As Integer

    Private m_bPanning As Boolean
    Private m_pPoint_Start As IPoint
    Private m_pStatusBar As IStatusBar
    Private m_pEnvelope As IEnvelope
    Private m_lngStartTime As Long
    Private m_pTempPt As IPoint

    Private m_bDifferentLayerSelected As Boolean

    ''' <summary>
    ''' Captions come from c1 resource keys. The toolbar looks this tool up by the same key used for
    ''' m_name.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        MyBase.m_category = c1("identify.identifyPoints.category")
        MyBase.m_caption = c1("identify.identifyPoints.caption")
        MyBase.m_message = c1("identify.identifyPoints.caption")
        MyBase.m_toolTip = c1("identify.identifyPoints.caption")

        ' Must stay equal to the key that ETIdentifyToolbar passes to AddItem, or the button will
        ' not appear on the toolbar.
        MyBase.m_name = c1("identify.identifyPoints.name")   'unique id, non-localizable (e.g. "MyCategory_ArcMapTool")

        ' A failure to load the bitmap or cursor is swallowed, so the tool still gets created with
        ' whatever was set before the failure.
        Try
            MyBase.m_helpID = 1150
            MyBase.m_helpFile = AppState.helpFile
            MyBase.m_bitmap = ToolImages.IdentifyPoint

            ' The cursor is built from an embedded byte resource through a memory stream, not from
            ' a file on disk.
            Dim cStream As New System.IO.MemoryStream(ToolImages.cursorIdentifyM)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(cStream)

        Catch ex As Exception
        End Try
    End Sub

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

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are format escapes, so the key reads HKEY_CLASSES_ROOT\CLSID\{guid}
        ' with literal braces.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registers the class in the host's command category so it can be placed on toolbars.
        MxCommands.Register(sKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Mirrors the registration, so unregistering removes the command from the same category.
        MxCommands.Unregister(sKey)

    End Sub

#Region "Overriden Class Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This routine is used to perform any initialization routines such as finding the
    ''' associated hook for commands that are in the same library. 
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' Any failure here is shown in a message box and leaves the enabled flag as it was.
        Try

            ' The lookup tables must be initialised before the check below reads SymbolIndexes.
            LookupTables.Initialize()

            ' If this weighted sum of lookup entries is not 28, the tool stays disabled and the
            ' hook is never stored.
            Dim flag1 As Boolean = ((2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + _
                    LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)) <> 28)
            If flag1 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ' The host application is kept in shared AppState, and the other handlers read
                    ' it from there rather than from the hook.
                    AppState.hostApplication = CType(hook, IMxApplication)

                    '-----------------------
                    m_pTempPt = New Point
                Else
                    ' Any hook that is not the map application disables the tool.
                    MyBase.m_enabled = False
                End If
            End If

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, c1("identify.identifyPoints.category"))
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnClick()
        ' Reads the shared host, so OnCreate must have stored it before the tool is clicked.
        Dim p_app As IApplication = AppState.hostApplication
        Dim p_doc As IMxDocument = p_app.Document
        Try

            '===== SET VARIABLES FOR THE TOOL =============
            '==== FIND CURRENT EDITOR VIEW AND DISPLAY ===='
            'Set ESRI objects
            m_pActiveView = CType(p_doc.FocusMap, IActiveView)
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation

            ' Assigning the WithEvents field attaches it to the current focus map.
            m_pActiveViewEvents = CType(p_doc.FocusMap, Map)

            m_pScreenDisplay = m_pActiveView.ScreenDisplay

            ' get our status bar
            m_pStatusBar = p_app.StatusBar

            ' Clears the per-activation state, so nothing carries over from an earlier use of the
            ' tool.
            m_lngStartTime = 0
            m_bDifferentLayerSelected = False

            ' get current full extent of focus map
            Dim pEnv As IEnvelope
            pEnv = CType(m_pActiveView, IActiveView).Extent

            Dim pLayer As IFeatureLayer
            Dim sLayer As String = SettingsModule.Settings.IdentifyLayer
            pLayer = LayerTools.getLayerByName(sLayer)
            ' The layer may be Nothing here. FlashEachFeature then prompts for a layer instead of
            ' preparing the form.
            FlashEachFeature(p_doc, pLayer, pEnv)

        Catch
        Finally
            ComHelper.ET_ReleaseObject(p_doc)
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method is called when the user deselects the command. It handles any
    ''' closing of forms that is required if the user deselects the command while the 
    ''' form is still open. 
    ''' </summary>
    ''' <returns>Returns true for success. </returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function Deactivate() As Boolean

        ' Always returns True, so the host can always switch away from this tool, even if closing
        ' the form throws.
        Try
            ' This is required because the user can click on a different menu item
            ' so we need to check if there is a form property of this class that is
            ' not empty 
            If Not AppState.g_pListNotices Is Nothing Then

                ' if so, close it since this tool is losing focus
                AppState.g_pListNotices.Close()
            End If

            Return True
        Catch
            Return True
        End Try
    End Function

#End Region

#Region "Overriding Mouse events from ICommand"

    ''' -----------------------------------------------------------------------------

    ''' <summary>
    ''' Handles the event where the user clicks and releases the mouse button on the
    ''' attached Aximap object. 
    ''' </summary>
    ''' <param name="Button"></param>
    ''' <param name="Shift"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>

    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        ' Define objects for this routine.
        Dim tmpDoc As IMxDocument = Nothing
        ' The focus map supplies the spatial reference the clicked point starts in.
        Dim tmpMap As IMap = Nothing

        Try
            ' initialize these objects
            Dim p_app As IApplication = AppState.hostApplication

            tmpDoc = CType(p_app.Document, IMxDocument)

            ' set view objects
            tmpMap = tmpDoc.FocusMap
            m_pActiveView = CType(tmpDoc.FocusMap, IActiveView)

            ' get current full extent of focus map
            Dim pEnv As IEnvelope
            pEnv = CType(m_pActiveView, IActiveView).Extent

            ' The layer is looked up by the name saved in settings on every click, so a rename
            ' takes effect on the next click.
            Dim pLayer As IFeatureLayer = LayerTools.getLayerByName(SettingsModule.Settings.IdentifyLayer)

            ' With no layer found, the click only opens the layer prompt and is not used to
            ' identify anything.
            If pLayer Is Nothing Then
                FlashEachFeature(tmpDoc, pLayer, pEnv)
                Exit Sub
            End If
            ' get the clicked point
            Dim pPoint As IPoint = m_pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            '----------------------------
            Dim tmpFClass As IFeatureClass = pLayer.FeatureClass
            ' Counts every feature in the class, because no filter is passed.
            Dim featCount As Integer = tmpFClass.FeatureCount(Nothing)

            ' Unlicensed copies stop at 100 or more features, so a class with exactly 100 is
            ' already blocked.
            If Not AccessValidator.isLicensed(AccessValidator.getMD5()) AndAlso featCount >= 100 Then
                Dim beeNetMsg As MsgBoxResult = MsgBox("BeeNet Licensing Required for datasets greater than 100 records.", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            ' flash the point
            ET_FlashPointFeature(pPoint)

            ' collect the current tolerance of the fcArea
            Dim pGeoLy As IGeoDataset
            pGeoLy = CType(pLayer, IGeoDataset)

            Dim pSR As ISpatialReference = pGeoLy.SpatialReference
            Dim pSR1 As ISpatialReference = tmpMap.SpatialReference

            Dim dTolerance As Double
            ' The tolerance is added to the point's envelope in map coordinates, before the
            ' projection below.
            dTolerance = tmpDoc.SearchTolerance

            Dim pEnvelope As IEnvelope
            pEnvelope = pPoint.Envelope
            ' With asRatio False the growth is additive. A point's empty envelope grows to a box 2
            ' × tolerance wide, so a tolerance of 5 gives a 10 by 10 box.
            pEnvelope.Expand(dTolerance, dTolerance, False)

            ' change the projection of our points
            pPoint.SpatialReference = pSR1
            ' The map's reference must be assigned before Project, so that point and box end up in
            ' the layer's coordinates for the search and the measure.
            pPoint.Project(pSR)
            pEnvelope.SpatialReference = pSR1
            pEnvelope.Project(pSR)

            ' call routine to populate the list notices of distance
            ListAttributesPoint(pPoint, pEnvelope, tmpFClass, pSR, tmpFClass)

            Exit Sub

        Catch ex As Exception
            Dim beeNetMsg As MsgBoxResult = MsgBox("Error ET22045:  (Reported Error Message)" & vbCrLf _
                 & Err.Number & vbCrLf & Err.Description & vbCrLf & Err.Source & vbCrLf _
                 & " in " & GetModuleAndProcedure(), MsgBoxStyle.OkOnly)

        Finally
            ' The document is released on every path, including the early exits above.
            ComHelper.ET_ReleaseObject(tmpDoc)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles the event where the user moves the mouse over the AxMap object. 
    ''' </summary>
    ''' <param name="Button"></param>
    ''' <param name="Shift"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>

    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        '============ MOUSE MOVE ============
        Try

        Catch ex As Exception
            ' The Try block is empty, so this message cannot currently appear.
            Dim beeNetMsg As MsgBoxResult = MsgBox("Error ET22045:  (Reported Error Message)" & vbCrLf _
                & Err.Number & vbCrLf & Err.Description & vbCrLf & Err.Source & vbCrLf _
                & " in " & GetModuleAndProcedure(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles the ending event of the mouse being pressed and released on the AxMap
    ''' object. 
    ''' </summary>
    ''' <param name="Button"></param>
    ''' <param name="Shift"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>

    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        ' Initialize this ESRI variable
        Dim p_app As IApplication = Nothing
        ' These locals shadow the class fields of the same name, so this handler never changes the
        ' stored view.
        Dim m_pMxDocument As IMxDocument = Nothing

        Dim duration As Long
        Dim m_pMap As IMap
        Dim m_pActiveView As IActiveView

        Try
            p_app = AppState.hostApplication
            m_pMxDocument = CType(p_app.Document, IMxDocument)
            m_pMap = m_pMxDocument.FocusMap
            m_pActiveView = m_pMxDocument.ActiveView

            ' The flash count is read with a default value. A value of zero or less skips both the
            ' flash and the refresh.
            duration = GraphicsDrawer.GetREGDWORD(c1("color.identifyColor"), c1("flashCount"), c1("flashCount.default"))
            If duration > 0 Then
                Dim bFlashed As Boolean = GraphicsDrawer.ET_FlashPointGraphic()
                m_pActiveView.Refresh()
            End If
        Catch ex As Exception
        Finally
            ' release unused objects 
            ComHelper.ET_ReleaseObject(m_pMxDocument)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Handles the event when a key is pressed and released. 
    ''' </summary>
    ''' <param name="keyCode"></param>
    ''' <param name="shift"></param>

    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        'Initialize this ESRI variable
        Dim p_app As IApplication = AppState.hostApplication
        Dim m_pMxDocument As IMxDocument = p_app.Document

        Try

            ' Key code 83 is the S key. It forces the layer prompt because the layer passed on is
            ' Nothing.
            Select Case keyCode
                Case 83
                    '===== SET VARIABLES FOR THE TOOL =============
                    '==== FIND CURRENT EDITOR VIEW AND DISPLAY ===='
                    'Set ESRI objects
                    m_pActiveView = m_pMxDocument.FocusMap
                    m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation

                    m_pActiveViewEvents = CType(m_pMxDocument.FocusMap, Map)
                    m_pScreenDisplay = m_pActiveView.ScreenDisplay

                    ' get our status bar
                    m_pStatusBar = p_app.StatusBar

                    m_lngStartTime = 0
                    m_bDifferentLayerSelected = False

                    ' get current full extent of focus map
                    Dim pEnv As IEnvelope
                    pEnv = CType(m_pActiveView, IActiveView).Extent

                    ' This runs before the form is closed, so the form that FlashEachFeature
                    ' prepares for a valid layer is closed straight after.
                    FlashEachFeature(m_pMxDocument, Nothing, pEnv)
                    If Not (AppState.g_pListNotices Is Nothing) Then
                        AppState.g_pListNotices.Close()
                    End If
                    Exit Select
            End Select

        Catch
        Finally
            ComHelper.ET_ReleaseObject(m_pMxDocument)
        End Try

    End Sub

#End Region

#Region "Overriden Class Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Occurs whenever the map is redrawn either by Panning, Zooming or any other event
    ''' that involves refreshing of the view. 
    ''' </summary>
    ''' <param name="hDC"></param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Try

        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Occurs when the user double clicks on the AxMap View. 
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnDblClick()

    End Sub

#End Region

#Region "Module Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Shows the list notices form for the clicked point. 
    ''' </summary>
    ''' <param name="pPoint">The clicked point on the map.</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub ET_FlashPointFeature(ByVal pPoint As IPoint)
        ' Records this tool as the current one in shared AppState before the form is shown.
        AppState.currentTool = c1("identify.identifyPoints.tool")
        Dim bShowForm As Boolean
        Dim p_app As IApplication = AppState.hostApplication
        Dim p_doc As IMxDocument = p_app.Document
        Try
            ' Covers three cases: no form yet, an existing form, and a form disposed by an earlier
            ' Close. Only the disposed form is replaced.
            If AppState.g_pListNotices Is Nothing Then
                AppState.g_pListNotices = New IdentifyForm
                bShowForm = True
            ElseIf Not AppState.g_pListNotices.IsDisposed Then
                If AppState.g_pListNotices.Visible Then
                    ' A form that is already visible keeps its earlier point, document and
                    ' display, because they are only set when the form is shown.
                    bShowForm = False
                Else
                    bShowForm = True
                End If
            Else
                AppState.g_pListNotices = New IdentifyForm
                bShowForm = True
            End If

            If bShowForm Then
                With AppState.g_pListNotices
                    .m_pxDoc = p_doc
                    .m_pApp = AppState.hostApplication.Display
                    .m_pPoint = pPoint
                    .Show()
                End With
            End If

        Catch ex As Exception
            ' The document is released only when showing the form fails.
            ComHelper.ET_ReleaseObject(p_doc)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates and populates the list notices form. 
    ''' </summary>
    ''' <param name="pClickPoint">The clicked point on the map which the reference is determined.</param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub ListAttributesPoint(ByVal pClickPoint As IPoint, ByVal pSearchEnvelope As IEnvelope, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal pTargetClass As IFeatureClass)
        ' The fields of the shared form's grid are filled in place. The grid must already have
        ' rows 0 to 7, or at least 0 to 6 when the layer has Z or M only.
        Dim newForm As Boolean
        Dim distance As Double
        Dim pPoint1 As IPoint
        Dim pPoint2 As IPoint

        Dim reference As Double
        Dim pFeature As IFeature
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pPLine As IPolyline
        Dim pTopoOper As ITopologicalOperator
        Dim pInvalidArea As IInvalidArea
        Dim sFeature1 As String = ""
        Dim lengthPrettyPrint As String = ""
        pPoint1 = New Point
        pPoint2 = New Point
        Dim currentShape As IPoint
        Dim currentLine As ILine
        distance = 0
        newForm = True
        Try
            Dim tmpHasZ As Boolean = LayerTools.hasZ(pFeatureClass)
            Dim tmpHasM As Boolean = LayerTools.hasM(pFeatureClass)
            ' The search box is already in the layer's reference, and pSR is passed with it.
            pFeatureCursor = LayerTools.getSearchCursor(pSearchEnvelope, pFeatureClass, pSR, c1("colSHAPE"), c1("query.subFields"))

            ' Only the first feature the cursor returns is identified, even when several fall
            ' inside the box.
            pFeature = pFeatureCursor.NextFeature

            If Not pFeature Is Nothing Then

                ' Polygons are measured along their boundary. Any other shape must cast to a
                ' polyline, or the error message below is shown.
                If pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    pTopoOper = CType(pFeature.Shape, ITopologicalOperator)
                    pPLine = CType(pTopoOper.Boundary, IPolyline)
                Else
                    pPLine = CType(pFeature.Shape, IPolyline)
                End If

                '------------
                pInvalidArea = New InvalidArea()
                pInvalidArea.Display = m_pActiveView.ScreenDisplay
                ' The line's area is invalidated after the point graphic is drawn, so the graphic
                ' shows up on all screen caches.
                pInvalidArea.Add(pPLine)

                currentShape = New Point

                ' footnote: distance passed through by reference
                pPLine.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pClickPoint, True, currentShape, distance, reference, newForm)

                ' do something with the attribute information
                GraphicsDrawer.ET_DrawPointGraphic(currentShape, c1("color.identifyColor"))

                ' invalidate shape
                pInvalidArea.Invalidate(CType(esriScreenCache.esriAllScreenCaches, Short))

                Dim p_dist As Double = pPLine.Length * distance

                pPLine.QueryPoint(esriSegmentExtension.esriNoExtension, distance - 0.000001, True, pPoint1)
                pPLine.QueryPoint(esriSegmentExtension.esriNoExtension, distance + 0.000001, True, pPoint2)


                Dim Length As Double
                ' If either point is empty, a message is shown instead of a length.
                If pPoint1.IsEmpty Or pPoint2.IsEmpty Then
                    lengthPrettyPrint = c1("errror.emptyPoint")
                Else
                    currentLine = New Line
                    currentLine.PutCoords(pPoint1, pPoint2)

                    ' Get the length and unit name.
                    Length = Math.Round(ComHelper.pGeomLength2D(currentLine), 4)

                    lengthPrettyPrint = CogoTools.printLength(Length, " Units", c1("units.suffix"), 4)
                End If

                ' create our list box form
                AppState.g_pListNotices.Text = c1("identify.identifyPoints.listCaption")
                With AppState.g_pListNotices.lstNotice
                    ' Row layout: 0 OID, 1 X, 2 Y, 3 distance along, 4 fraction, 5 chord length, 6
                    ' and 7 Z and M.
                    .Rows(0).Cells(1).Value = pFeature.OID.ToString
                    .Rows(1).Cells(1).Value = FormatNumber(currentShape.X, 4)
                    .Rows(2).Cells(1).Value = FormatNumber(currentShape.Y, 4)
                    .Rows(3).Cells(1).Value = FormatNumber(p_dist, 4)
                    .Rows(4).Cells(1).Value = FormatNumber(distance, 4)
                    .Rows(5).Cells(1).Value = lengthPrettyPrint
                    If tmpHasZ And tmpHasM Then
                        .Rows(6).Cells(1).Value = FormatNumber(currentShape.Z, 4)
                        .Rows(7).Cells(1).Value = FormatNumber(currentShape.M, 4)
                    ElseIf tmpHasZ Then
                        .Rows(6).Cells(1).Value = FormatNumber(currentShape.Z, 4)
                    ElseIf tmpHasM Then
                        ' With M but no Z, M moves up into row 6.
                        .Rows(6).Cells(1).Value = FormatNumber(currentShape.M, 4)
                    End If
                End With

                Dim iii As Boolean = AppState.g_pListNotices.lstNotice.RefreshEdit()

            Else
                ' When no feature is found in the box, the form is closed and nothing is listed.
                AppState.g_pListNotices.Close()
            End If

        Catch ex As Exception

            ' Every failure ends here, including a missing grid row or a shape that is not a line.
            Dim beeNetMsg As MsgBoxResult = MsgBox(Err.Description & c1("error.suffix"), MsgBoxStyle.OkOnly)
        Finally
            ComHelper.ET_ReleaseObject(pFeatureCursor)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Checks the identify layer and prompts for a new one when it is missing, not
    ''' of the expected kind or not visible; otherwise prepares the list notices form.
    ''' </summary>
    ''' <param name="fastxDoc"></param>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------

    Private Sub FlashEachFeature(ByVal fastxDoc As IMxDocument, ByVal myLayer As IFeatureLayer, ByVal newExtent As IEnvelope)
        ' The same prompt runs when the layer is missing, of the wrong kind, or hidden. In each
        ' case the settings are saved and the method exits without preparing the form.
        Dim SEs As String
        Dim frmGetModal As InputDialog2
        Try
            If myLayer Is Nothing Then
                ' local variable SEs
                frmGetModal = New InputDialog2
                ' An empty answer, such as a cancel, stores the divider value as the layer name,
                ' so the next lookup finds nothing and prompts again.
                SEs = frmGetModal.getModalResult(c1("identify.label.identifyLayer"), divider, divider, newExtent, c1("caption.cancel"), False, False, True)

                If Len(SEs) > 0 Then
                    SettingsModule.Settings.IdentifyLayer = SEs
                Else
                    SettingsModule.Settings.IdentifyLayer = divider
                End If
                ' Saving right away keeps the chosen layer for later clicks and later sessions.
                SettingsModule.Settings.Save()
                Exit Sub

            ElseIf Not LayerTools.non_PLayer(c1("layer.pLayer"), myLayer) Then
                ' local variable SEs
                frmGetModal = New InputDialog2
                SEs = frmGetModal.getModalResult(c1("identify.label.identifyLayer"), divider, divider, newExtent, c1("caption.cancel"), False, False, True)

                If Len(SEs) > 0 Then
                    SettingsModule.Settings.IdentifyLayer = SEs
                Else
                    SettingsModule.Settings.IdentifyLayer = divider
                End If
                SettingsModule.Settings.Save()
                Exit Sub
            ElseIf Not (myLayer.Visible) Then


                ' local variable SEs
                frmGetModal = New InputDialog2
                SEs = frmGetModal.getModalResult(c1("identify.label.identifyLayer"), divider, divider, newExtent, c1("caption.cancel"), False, False, True)

                If Len(SEs) > 0 Then
                    SettingsModule.Settings.IdentifyLayer = SEs
                Else
                    SettingsModule.Settings.IdentifyLayer = divider
                End If
                SettingsModule.Settings.Save()
                Exit Sub
            End If

            ' handle the form, and if it does not exist and we have a good selected layer
            ' allow user to click on a feature to display attributes
            If Not AppState.g_pListNotices Is Nothing Then AppState.g_pListNotices.Close() : AppState.g_pListNotices = Nothing
            If AppState.g_pListNotices Is Nothing Then
                ' create our list box form
                AppState.g_pListNotices = New IdentifyForm
                With AppState.g_pListNotices
                    .Text = c1("identify.identifyPoints.formCaption")
                    ' may just need a core pApp, and not the entire prog object
                    .m_pApp = AppState.hostApplication.Display
                    ' The form is given the caller's document, which the caller may release
                    ' afterwards.
                    .m_pxDoc = fastxDoc
                End With
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region


End Class
End Namespace
