' Turns a click on the ArcMap map into a report on one polyline feature of the layer named in the
' settings, written into the shared identify window `AppState.ET_Win`. `OnCreate` stores the host
' application that every other handler reads back from `AppState.hostApplication`. `OnClick` and
' the S key call `etPolylinePhotoShoot`, which either asks for a layer and saves it or rebuilds
' the window. `OnMouseDown` opens the window through `RenveTiaTracer`, builds a search box around
' the click in the layer's coordinates and hands it to `ecLengthComputation`, which fills grid
' rows 0 to 12 and, for layers that `ETTrackgpt` accepts, calls `ecPointDetection` for rows 13 to
' 21. `OnMouseUp` then blinks the graphic that `ecLengthComputation` drew.
Imports System.Math
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports GeometryTools

Namespace RenveTia
    ''' <summary>
    ''' COM-creatable tool class; the `ComClass` attribute takes its class, interface and events
    ''' identifiers from the three constants below, so changing any of them changes the identity
    ''' under which the tool is registered.
    ''' </summary>
    <ComClass(ETPolylineCharacteristics.ClassId, ETPolylineCharacteristics.InterfaceId, ETPolylineCharacteristics.EventsId), _
     ProgId("RenveTia.ETPolylineCharacteristics")> _
    Public NotInheritable Class ETPolylineCharacteristics

        Inherits BaseTool

        ' A creatable COM class must have a Guid attribute to specify its
        ' unique identifier. See also ProgID attribute
        Public Const ClassId As String = "9f1e81b4-4708-4ea6-819a-36f5c25beec6"
        Public Const InterfaceId As String = "070dc97a-37b1-43e3-95cd-6a82e65ec414"
        Public Const EventsId As String = "31557a49-517c-4eee-9ce9-11cc7d44d140"
        Private pEditor As IEditor
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
        ''' <summary>
        ''' Bound to the focus map each time `OnClick` or the S key runs.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

        ''' <summary>
        ''' View objects cached by `OnClick` and the S key; `OnMouseDown` also reassigns
        ''' `pActiveView`, while `OnMouseUp` declares a local of the same name that hides this
        ''' field.
        ''' </summary>
        Private pActiveView As IActiveView
        Private pDisplayTransformation As IDisplayTransformation
        Private pScreenDisplay As IScreenDisplay
        Private x1 As Integer
        Private y2 As Integer
        Private bDragging As Boolean
        Private pDragPoint As IPoint
        Private pStatusBar As IStatusBar
        Private dragEnvelope As IEnvelope
        ''' <summary>
        ''' Reset to 0 and False on each `OnClick` and S key press.
        ''' </summary>
        Private l_MarkerID As Long
        Private PlaceClick As IPoint
        Private bExecute As Boolean

        ''' <summary>
        ''' Message 72166 is reused for the caption, status message and tooltip, and later as the
        ''' identify window title, so one resource change renames all of them.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            m_category = EmbeddedResources.ET_LocalizeMessage(71)
            m_caption = EmbeddedResources.ET_LocalizeMessage(72166)       'Get polyline characteristics
            m_message = EmbeddedResources.ET_LocalizeMessage(72166)
            m_toolTip = EmbeddedResources.ET_LocalizeMessage(72166)
            m_name = EmbeddedResources.ET_LocalizeMessage(72675)
            m_helpID = 1180
            m_helpFile = AppState.helpFile
            ' Get the bitmap shown next to the command or tool
            m_bitmap = ToolImages.PlChar1
            ' A cursor resource that fails to load is swallowed here, so construction still
            ' succeeds and the tool simply has no custom cursor.
            Try
                Dim reader As New System.IO.MemoryStream(ToolImages.cursorIdentifyM)
                m_cursor = New System.Windows.Forms.Cursor(reader)
            Catch ex As Exception

            End Try

        End Sub

        ' These  routines perform the registration and 
        ' unregistration of the class for COM use.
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
        ''' The registry subkey comes from formatting localized message 1 with the class GUID, so
        ''' registration and unregistration depend on that resource text matching exactly.
        ''' </summary>
        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            Dim strSubKey As String = String.Format(EmbeddedResources.ET_LocalizeMessage(1), registerType.GUID)
            MxCommands.Register(strSubKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim strSubKey As String = String.Format(EmbeddedResources.ET_LocalizeMessage(1), registerType.GUID)
            MxCommands.Unregister(strSubKey)
        End Sub

#Region "Overridden Class Methods"

        ''' <summary>
        ''' Occurs when this tool is created
        ''' </summary>
        ''' <param name="hook">Instance of the application</param>
        ''' <remarks></remarks>
        Public Overrides Sub OnCreate(ByVal hook As Object)

            ' Any failure during creation is reported in a message box titled with the category
            ' text instead of being raised to the host.
            Try

                ' The support tables must be initialised before `SymbolIndexes` is read on the
                ' next line.
                LookupTables.ET_SupportModuleInitialise()

                ' The tool is enabled only when this weighted sum is exactly 28; for example,
                ' entries 5, 2, 9 and 8 holding 5, 6, 4 and 4 give 2*5 + 6 + 4 + 2*4 = 28.
                Dim l As Integer = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
                Dim selec As Integer = 28
                If l = selec Then
                    MyBase.m_enabled = True
                Else
                    MyBase.m_enabled = False
                    ' Leaving here skips storing the hook, so this instance never sets
                    ' `AppState.hostApplication`.
                    Exit Sub
                End If

                ' A missing hook leaves the tool enabled but stores no host application.
                If hook Is Nothing Then
                    Exit Sub
                End If

                Dim hook1 As IMxApplication
                hook1 = TryCast(hook, IMxApplication)

                ' Any host that is not ArcMap disables the tool.
                If hook1 Is Nothing Then
                    MyBase.m_enabled = False
                    Exit Sub
                End If

                ' Get the hook
                AppState.hostApplication = CType(hook, IMxApplication)
                ' `PlaceClick` is created once per tool creation, not per click.
                PlaceClick = New PointClass

            Catch ex As Exception
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, EmbeddedResources.ET_LocalizeMessage(71))
            End Try

        End Sub

        '''<summary>Occurs when this tool is clicked</summary>
        Public Overrides Sub OnClick()
            ' These casts sit outside the `Try`, so a missing host application raises out of
            ' `OnClick` instead of being swallowed.
            Dim ig As IApplication = CType(AppState.hostApplication, IApplication)
            Dim pMxDoc As IMxDocument = CType(ig.Document, IMxDocument)
            Try
                pActiveView = CType(pMxDoc.FocusMap, IActiveView)
                pDisplayTransformation = pActiveView.ScreenDisplay.DisplayTransformation
                m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)

                pScreenDisplay = pActiveView.ScreenDisplay
                pStatusBar = ig.StatusBar
                l_MarkerID = 0
                bExecute = False
                Dim pEnvelope As IEnvelope = pActiveView.Extent

                Dim lpFeatureLayer As IFeatureLayer
                Dim l_idLayerName As String = SettingsModule.Settings.IdentifyLayer
                lpFeatureLayer = LayerTools.ET_SelectLayer(l_idLayerName)
                ' With a missing, unsuitable or hidden layer this only asks for a new layer name;
                ' otherwise it closes and recreates the identify window.
                etPolylinePhotoShoot(pMxDoc, lpFeatureLayer, pEnvelope)

            Catch

            Finally
                ' The document reference is released whether or not the block failed; failures
                ' themselves are dropped silently.
                ComHelper.ET_ReleaseObject(pMxDoc)
            End Try

        End Sub

        '''<summary>Allows derived classes to override the deactivate method that can be used to handle clean-up logic.</summary>
        '''<returns>
        '''If true is returned, then other tools that are "child tools" will be deactivated when this tool is deactivated. If false 
        '''is returned, then child tools will not be deactivated (which implies that the child tool will decide when it is appropriate 
        '''to deactivate itself. 
        '''</returns>
        Public Overrides Function Deactivate() As Boolean

            ' Closing the shared window disposes it, which later makes `RenveTiaTracer` build a
            ' new one; the result is True on both paths, so child tools are always deactivated
            ' with this one.
            Try
                If AppState.ET_Win IsNot Nothing Then
                    AppState.ET_Win.Close()
                End If
                Deactivate = True
                Exit Function
            Catch
                Deactivate = True
                Exit Function
            End Try
        End Function

        '''<summary>Occurs when a mouse button is pressed.</summary>
        '''<param name="Button">A Button Constant corresponding to the mouse button clicked.</param>
        '''<param name="Shift">A Shift Constant corresponding to the state of the shift, ctrl, and alt keys.</param>
        '''<param name="X">The x-coordinate of the current mouse position (in pixels).</param>
        '''<param name="Y">The y-coordinate of the current mouse position (in pixels).</param>
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

            Dim pMap As IMap
            Dim pMxDoc As IMxDocument = Nothing
            pMap = Nothing

            Try
                Dim pSearchTolerance As Double
                Dim dPointCount As Integer
                Dim ig As IApplication = CType(AppState.hostApplication, IApplication)
                pMxDoc = CType(ig.Document, IMxDocument)
                pMap = pMxDoc.FocusMap
                pActiveView = CType(pMxDoc.FocusMap, IActiveView)
                Dim pEnvelope As IEnvelope = pActiveView.Extent

                Dim pSearchEnvelope As IEnvelope
                Dim pFeatureClass As IFeatureClass
                Dim lpFeatureLayer As IFeatureLayer
                Dim pGeoDataset As IGeoDataset
                Dim pFromSR, pToSR As ISpatialReference
                Dim pPoint As IPoint

                ' Without a usable layer, the click only triggers the layer prompt, and no search
                ' runs.
                lpFeatureLayer = LayerTools.ET_SelectLayer(SettingsModule.Settings.IdentifyLayer)
                If lpFeatureLayer Is Nothing Then
                    etPolylinePhotoShoot(pMxDoc, lpFeatureLayer, pEnvelope)
                    Exit Sub
                End If

                ' Converts the click from device pixels to map coordinates in the map's spatial
                ' reference.
                pPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
                pFeatureClass = lpFeatureLayer.FeatureClass
                ' A `Nothing` filter counts every feature in the class; outside a privileged
                ' network, a layer of 100 or more features shows message 11147 and stops, while 99
                ' still proceeds.
                dPointCount = pFeatureClass.FeatureCount(Nothing)
                If Not AccessValidator.IsPrivilegedNetwork(AccessValidator.GetGisName()) AndAlso dPointCount >= 100 Then
                    MsgBox(EmbeddedResources.ET_LocalizeMessage(11147), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                ' The window must be open before the query, because `ecLengthComputation` writes
                ' into its grid and closes it again when nothing is found.
                RenveTiaTracer(pPoint)
                pGeoDataset = CType(lpFeatureLayer, IGeoDataset)
                pFromSR = pGeoDataset.SpatialReference
                pToSR = pMap.SpatialReference
                ' `SearchTolerance` is in map units, and `Expand` with `asRatio` False adds it to
                ' every side; a tolerance of 2 turns the zero-size point envelope into a 4 by 4
                ' box centred on the click.
                pSearchTolerance = pMxDoc.SearchTolerance
                pSearchEnvelope = pPoint.Envelope
                pSearchEnvelope.Expand(pSearchTolerance, pSearchTolerance, False)

                ' Both geometries are first tagged with the map's spatial reference and then
                ' projected into the layer's, so the query box and point match the stored feature
                ' coordinates.
                pPoint.SpatialReference = pToSR
                pPoint.Project(pFromSR)
                pSearchEnvelope.SpatialReference = pToSR
                pSearchEnvelope.Project(pFromSR)

                ' The same feature class is passed as both source and target.
                ecLengthComputation(pPoint, pSearchEnvelope, pFeatureClass, pFromSR, pFeatureClass)

                Exit Sub

            Catch ex As System.Exception

                ' The message is assembled from the `Err` number, description and source between
                ' localized text fragments.
                MsgBox(EmbeddedResources.ET_LocalizeMessage(339) & Err.Number & EmbeddedResources.ET_LocalizeMessage(352) & Err.Description & EmbeddedResources.ET_LocalizeMessage(357) & Err.Source & EmbeddedResources.ET_LocalizeMessage(72524), MsgBoxStyle.OkOnly)
            Finally
                ' Released in `Finally`, so this also runs on the early `Exit Sub` paths inside
                ' the `Try`.
                ComHelper.ET_ReleaseObject(pMxDoc)
            End Try

        End Sub

        '''<summary>Occurs when the mouse pointer is moved over the control.</summary>
        '''<param name="Button">A Button Constant corresponding to the mouse button clicked.</param>
        '''<param name="Shift">A Shift Constant corresponding to the state of the shift, ctrl, and alt keys.</param>
        '''<param name="X">The x-coordinate of the current mouse position (in pixels).</param>
        '''<param name="Y">The y-coordinate of the current mouse position (in pixels).</param>
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Try
            Catch ex As System.Exception
                MsgBox(EmbeddedResources.ET_LocalizeMessage(339) & Err.Number & EmbeddedResources.ET_LocalizeMessage(352) & Err.Description & EmbeddedResources.ET_LocalizeMessage(357) & Err.Source & EmbeddedResources.ET_LocalizeMessage(443), MsgBoxStyle.OkOnly)
            End Try

        End Sub

        '''<summary>Occurs when the mouse button is released.</summary>
        '''<param name="Button">A Button Constant corresponding to the mouse button clicked.</param>
        '''<param name="Shift">A Shift Constant corresponding to the state of the shift, ctrl, and alt keys.</param>
        '''<param name="X">The x-coordinate of the current mouse position (in pixels).</param>
        '''<param name="Y">The y-coordinate of the current mouse position (in pixels).</param>
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

            Dim ig As IApplication = Nothing
            Dim pMxDoc As IMxDocument = Nothing
            Dim pMap As IMap
            Dim pActiveView As IActiveView
            Dim lmarkerid As Long
            Try

                ig = CType(AppState.hostApplication, IApplication)
                pMxDoc = CType(ig.Document, IMxDocument)
                pMap = pMxDoc.FocusMap
                pActiveView = pMxDoc.ActiveView
                ' Looks up the graphic by the same name (message 72619) that `ecLengthComputation`
                ' gives to the drawn polyline, so the two names must stay in step.
                lmarkerid = GraphicsDrawer.ET_GetMarkerId(EmbeddedResources.ET_LocalizeMessage(72619), EmbeddedResources.ET_LocalizeMessage(38734), EmbeddedResources.ET_LocalizeMessage(38615))
                ' Blinks and refreshes only when that graphic exists, i.e. after a click that
                ' found a feature.
                If lmarkerid > 0 Then
                    Dim bBlink As Boolean = GraphicsDrawer.ET_BlinkGeometry()
                    pActiveView.Refresh()

                End If

                Exit Sub
            Catch ex As System.Exception
            Finally
                ComHelper.ET_ReleaseObject(pMxDoc)
            End Try

        End Sub

        '''<summary>Occurs when a keyboard button is released.</summary>
        '''<param name="keyCode">The keycode for the current key Constant</param>
        '''<param name="shift">A Shift Constant corresponding to the state of the shift, ctrl, and alt keys.</param>
        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
            Dim ig As IApplication = CType(AppState.hostApplication, IApplication)
            Dim pMxDoc As IMxDocument = CType(ig.Document, IMxDocument)
            Try

                ' For letter keys the key code equals the uppercase character code, so `Asc("S")`
                ' (83) matches the S key whether or not Shift is held.
                Select Case keyCode
                    Case Asc("S")
                        pActiveView = CType(pMxDoc.FocusMap, IActiveView)
                        pDisplayTransformation = pActiveView.ScreenDisplay.DisplayTransformation
                        m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)
                        pScreenDisplay = pActiveView.ScreenDisplay
                        pStatusBar = ig.StatusBar
                        l_MarkerID = 0
                        bExecute = False
                        Dim dExtent As IEnvelope = pActiveView.Extent
                        ' Passing `Nothing` as the layer always takes the prompt branch of
                        ' `etPolylinePhotoShoot`, so S works as a "choose another layer" shortcut,
                        ' after which any open window is closed.
                        etPolylinePhotoShoot(pMxDoc, Nothing, dExtent)
                        If AppState.ET_Win IsNot Nothing Then
                            AppState.ET_Win.Close()
                        End If
                End Select

            Catch
            Finally
                ComHelper.ET_ReleaseObject(pMxDoc)
            End Try

        End Sub

        ''' <summary>
        ''' Does nothing; the tool draws nothing of its own on refresh.
        ''' </summary>
        Public Overrides Sub Refresh(ByVal hDC As Integer)

            Try

                Exit Sub
            Catch exp As Exception

            Finally

            End Try
        End Sub

        Public Overrides Sub OnDblClick()

        End Sub

        ''' <summary>
        ''' Reuses the shared window when it exists, is not disposed and is hidden; builds a new one
        ''' when it is missing or disposed; and leaves a visible window untouched, so its document,
        ''' display and point are not updated then.
        ''' </summary>
        Private Sub RenveTiaTracer(ByVal pPoint As IPoint)
            AppState.ET_Win_Localization = EmbeddedResources.ET_LocalizeMessage(72662)
            Dim controleValiditer As Boolean
            Dim ig As IApplication = CType(AppState.hostApplication, IApplication)
            Dim pMxDoc As IMxDocument = CType(ig.Document, IMxDocument)
            Try

                If AppState.ET_Win Is Nothing Then
                    AppState.ET_Win = New IdentifyForm
                    controleValiditer = True
                Else
                    If AppState.ET_Win.IsDisposed = True Then
                        AppState.ET_Win = New IdentifyForm
                        controleValiditer = True
                    Else
                        If AppState.ET_Win.Visible Then
                            controleValiditer = False
                        Else
                            controleValiditer = True
                        End If

                    End If
                End If

                If controleValiditer = True Then

                    With AppState.ET_Win

                        .ET_PMxdoc = pMxDoc
                        .Display = AppState.hostApplication.Display
                        .ET_Point = pPoint

                        .Show()

                    End With

                End If
            Catch

                ' The document reference is released only when an error occurs; on success it
                ' stays held by the window through `ET_PMxdoc`.
                ComHelper.ET_ReleaseObject(pMxDoc)
            End Try

        End Sub

        ''' <summary>
        ''' Takes the first feature in the search box, draws it, and fills grid rows 0 to 12 with
        ''' its endpoints, length, chord azimuth and shape properties.
        ''' </summary>
        Private Sub ecLengthComputation(ByVal pPoint As IPoint, ByVal dSearchEnvelope As IEnvelope, _
                                ByVal pFromFeatureClass As IFeatureClass, ByVal pFromSR As ISpatialReference, _
                                ByVal pToFeatureClass As IFeatureClass)
            '---------------------------------------------------------------
            Dim qualifiedAngle As Boolean
            Dim dAzimut, dDistance As Double
            Dim pToPoint As IPoint
            Dim pFeature As IFeature
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pGeometryCollection As IGeometryCollection
            Dim Line As ILine
            Dim pPolyline As IPolyline
            Dim pFromPoint As IPoint
            Dim LineLength As Double
            Dim dCumulatedSegmentLength As Double
            Dim dCumulatedArcLenth As Double
            Dim strAzimut As String = ""
            Dim bVariationDirection As Boolean
            Dim MoveCursor As Boolean
            Try

                ' Decides up front whether the Z-based statistics of `ecPointDetection` are added
                ' for this layer.
                bVariationDirection = LayerTools.ETTrackgpt(pFromFeatureClass)
                pFeatureCursor = LayerTools.ET_ReturnFeatureCursor((dSearchEnvelope), pFromFeatureClass, pFromSR, EmbeddedResources.ET_LocalizeMessage(266), EmbeddedResources.ET_LocalizeMessage(474))

                ' Only the first feature returned is reported, even when several fall within the
                ' tolerance box.
                pFeature = pFeatureCursor.NextFeature

                ' With nothing under the click, the window opened by RenveTiaTracer is closed
                ' again.
                If (pFeature Is Nothing) Then
                    AppState.ET_Win.Close()
                Else

                    ' A non-polyline shape makes this cast fail, which ends in the error message
                    ' below.
                    pPolyline = CType(pFeature.Shape, IPolyline)

                    'On procède à l'affichage
                    GraphicsDrawer.ET_DrawPolylineGraphic(pPolyline, EmbeddedResources.ET_LocalizeMessage(72619))

                    'Set the parameters.
                    pFromPoint = pPolyline.FromPoint
                    pToPoint = pPolyline.ToPoint
                    dCumulatedArcLenth = pPolyline.Length
                    pGeometryCollection = CType(pPolyline, IGeometryCollection)
                    qualifiedAngle = SegmentHelpers.ET_IsPolylinePath(pPolyline)

                    ' The chord is the straight line from the first to the last vertex; on a
                    ' closed polyline both ends coincide, so the chord is treated as length 0.
                    Line = New LineClass

                    Line.PutCoords(pFromPoint, pToPoint)

                    If Line.IsEmpty = True Or Line.IsClosed = True Then
                        LineLength = 0
                    Else
                        LineLength = Line.Length
                    End If
                    Select Case LineLength
                        ' A zero chord skips the division below and shows the text of message
                        ' 34824 in place of an azimuth.
                        Case 0
                            dCumulatedSegmentLength = 0
                            strAzimut = EmbeddedResources.ET_LocalizeMessage(34824)
                        Case Else
                            'arcLength
                            dCumulatedSegmentLength = dCumulatedArcLenth / LineLength
                            dAzimut = ComHelper.ET_Azimut(Line)
                            ' The chord azimuth is rounded to 4 decimals and then formatted as
                            ' degrees, minutes and seconds.
                            dDistance = Math.Round(ComHelper.ET_Azimut(Line), 4)
                            strAzimut = CogoTools.ET_DisplayDMS(dDistance, EmbeddedResources.ET_LocalizeMessage(15529), EmbeddedResources.ET_LocalizeMessage(15642), 4)

                    End Select

                    AppState.ET_Win.Text = EmbeddedResources.ET_LocalizeMessage(72166)
                    ' Rows are written by fixed index, so the window's grid must hold at least 13
                    ' rows here, and 22 when `ecPointDetection` runs.
                    With AppState.ET_Win.dataGrid
                        .Rows(0).Cells(1).Value = pFeature.OID.ToString
                        .Rows(1).Cells(1).Value = FormatNumber(pFromPoint.X, 4)
                        .Rows(2).Cells(1).Value = FormatNumber(pFromPoint.Y, 4)
                        .Rows(3).Cells(1).Value = FormatNumber(pToPoint.X, 4)
                        .Rows(4).Cells(1).Value = FormatNumber(pToPoint.Y, 4)
                        .Rows(5).Cells(1).Value = FormatNumber(dCumulatedArcLenth, 4)
                        .Rows(6).Cells(1).Value = strAzimut
                        ' For a polyline, the geometry count is its number of paths.
                        .Rows(7).Cells(1).Value = pGeometryCollection.GeometryCount
                        .Rows(8).Cells(1).Value = SegmentHelpers.ET_GetPolylinePackMode(pPolyline)
                        .Rows(9).Cells(1).Value = SegmentHelpers.ET_GetPolylineFittingMode(pPolyline)
                        .Rows(10).Cells(1).Value = qualifiedAngle.ToString
                        .Rows(11).Cells(1).Value = dCumulatedSegmentLength
                        .Rows(12).Cells(1).Value = pPolyline.IsClosed.ToString
                    End With
                    '-----------------------------------------------------------------------
                    If bVariationDirection = True Then
                        ecPointDetection(pPolyline)
                    End If

                    ' Commits any pending cell edit in the grid; the returned flag is not used.
                    MoveCursor = AppState.ET_Win.dataGrid.RefreshEdit()
                End If
            Catch ex As Exception
                MsgBox(Err.Description & EmbeddedResources.ET_LocalizeMessage(500), MsgBoxStyle.OkOnly)

            Finally
                ' The cursor is released whether a feature was found or not.
                ComHelper.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Sub

        ''' <summary>
        ''' Walks each segment, tracks the lowest and highest Z, and splits the segments by the sign
        ''' of the X change reported by `ETDirectionChecker` into two groups with sums,
        ''' length-weighted values and maxima; the results go into grid rows 13 to 21.
        ''' </summary>
        Private Sub ecPointDetection(ByVal lPolyline As IPolyline)

            Dim dDeltaR As Double
            Dim dDeltaY As Double
            Dim dDeltaX As Double
            Dim bDirectionFound As Boolean
            Dim dVariationDirectionDG As Double
            Dim dVariationDirectionDY As Double
            Dim dSegmentLength As Double
            ' Z values equal to this number are left out of the minimum and maximum, and any
            ' segment touching one is left out of the direction sums.
            Dim dpc As Double = 999999999
            Dim pi As Double
            Dim polyline2 As ISegmentCollection
            Dim pPolylinePoly As IPolycurve = lPolyline
            ' `4 * Atan(1)` gives pi, used below to convert radians to degrees.
            pi = 4 * Atan(1)
            Dim variationDirection As Boolean
            Dim dCumulatedNegatifR, dCumulatedNegatifY, dPolylineLength, dCumulatedSegmentLengthComputed As Double
            Dim dSegmentLengthComputed, dCumulatedPositifY, dMaxNegatifX, dMaxPositifX As Double
            Dim dWeightedNegatifX, dWeightedPositifX, dCumulatedAzimuth, dCumulatedPositifR As Double
            Dim dMaxDeltaAverage, dMinDeltaAverage As Double
            Dim pointIndex As Integer
            Dim pSegment As ISegment
            Dim lSegmentCollection As ISegmentCollection
            Try

                ' A zero-length polyline leaves rows 13 to 21 as they were.
                If Not (pPolylinePoly.Length > 0) Then Exit Sub
                dMaxPositifX = 0
                dMaxNegatifX = 0
                dWeightedPositifX = 0
                dWeightedNegatifX = 0
                dCumulatedAzimuth = 0
                dCumulatedPositifY = 0
                dCumulatedNegatifY = 0
                dCumulatedPositifR = 0
                dCumulatedNegatifR = 0
                dSegmentLengthComputed = 0
                dCumulatedSegmentLengthComputed = 0
                dPolylineLength = pPolylinePoly.Length

                ' The extremes start beyond any expected Z; if no valid Z is found, these starting
                ' values are what the grid shows.
                dMaxDeltaAverage = -9999999999999.0#
                dMinDeltaAverage = 9999999999999.0#
                lSegmentCollection = CType(pPolylinePoly, ISegmentCollection)

                For pointIndex = 0 To lSegmentCollection.SegmentCount - 1
                    pSegment = lSegmentCollection.Segment(pointIndex)
                    ' Zero-length segments contribute to nothing, not even the Z range.
                    If pSegment.Length > 0 Then
                        variationDirection = True
                        ' A segment with one sentinel end still adds its other, valid Z to the
                        ' range, because the range checks below run before the skip.
                        If pSegment.FromPoint.Z = dpc Or pSegment.ToPoint.Z = dpc Then
                            variationDirection = False
                        End If

                        If pSegment.FromPoint.Z <> dpc Then
                            If pSegment.FromPoint.Z > dMaxDeltaAverage Then
                                dMaxDeltaAverage = pSegment.FromPoint.Z
                            End If
                            If pSegment.FromPoint.Z < dMinDeltaAverage Then
                                dMinDeltaAverage = pSegment.FromPoint.Z
                            End If
                        End If
                        If pSegment.ToPoint.Z <> dpc Then
                            If pSegment.ToPoint.Z > dMaxDeltaAverage Then
                                dMaxDeltaAverage = pSegment.ToPoint.Z
                            End If
                            If pSegment.ToPoint.Z < dMinDeltaAverage Then
                                dMinDeltaAverage = pSegment.ToPoint.Z
                            End If
                        End If

                        ' Each segment is wrapped alone in a new polyline, because
                        ' `ETDirectionChecker` takes a polyline and returns its X, Y and R deltas
                        ' through its `ByRef` arguments.
                        polyline2 = New PolylineClass
                        polyline2.AddSegment(pSegment)
                        dSegmentLength = pSegment.Length
                        If variationDirection = False Then Continue For

                        bDirectionFound = SegmentHelpers.ETDirectionChecker(CType(polyline2, IPolyline), dDeltaX, dDeltaY, dDeltaR)

                        ' A segment whose X delta is exactly 0 joins neither group and counts only
                        ' in the cumulated total below.
                        Select Case dDeltaX
                            Case Is > 0
                                dSegmentLengthComputed = dSegmentLengthComputed + dSegmentLength
                                dCumulatedPositifY = dCumulatedPositifY + dDeltaY
                                dCumulatedPositifR = dCumulatedPositifR + dDeltaR
                                ' Weighting by length makes long segments count more; a delta of
                                ' 0.2 over a segment of length 50 adds 10.
                                dWeightedPositifX = dWeightedPositifX + dDeltaX * dSegmentLength
                                If dDeltaX > dMaxPositifX Then
                                    dMaxPositifX = dDeltaX
                                End If
                            Case Is < 0
                                dCumulatedSegmentLengthComputed = dCumulatedSegmentLengthComputed + dSegmentLength
                                dCumulatedNegatifY = dCumulatedNegatifY + dDeltaY
                                dCumulatedNegatifR = dCumulatedNegatifR + Abs(dDeltaR)
                                dWeightedNegatifX = dWeightedNegatifX + Abs(dDeltaX) * dSegmentLength
                                If Abs(dDeltaX) > dMaxNegatifX Then
                                    dMaxNegatifX = Abs(dDeltaX)
                                End If
                        End Select
                        ' Every non-skipped segment adds its Y delta here, whatever the sign of
                        ' its X delta.
                        dCumulatedAzimuth = dCumulatedAzimuth + dDeltaY
                    End If
                Next pointIndex

                ' The angle in degrees is `atan(summed R / summed length)`; a sum of 10 over a
                ' length of 10 gives `atan(1)`, which is 45 degrees, and a Y sum of 0 or less
                ' gives 0.
                Select Case dCumulatedPositifY
                    Case Is > 0
                        dVariationDirectionDY = Atan(dCumulatedPositifR / dSegmentLengthComputed) * 360 / (2 * pi)
                    Case Else
                        dVariationDirectionDY = 0
                End Select
                ' Same angle for the negative-X group, which summed absolute R values.
                Select Case dCumulatedNegatifY
                    Case Is > 0
                        dVariationDirectionDG = Atan(dCumulatedNegatifR / dCumulatedSegmentLengthComputed) * 360 / (2 * pi)
                    Case Else
                        dVariationDirectionDG = 0
                End Select

                ' Written with 6 decimals into the rows just below those filled by
                ' `ecLengthComputation`.
                With AppState.ET_Win.dataGrid
                    .Rows(13).Cells(1).Value = FormatNumber(dCumulatedAzimuth, 6)
                    .Rows(14).Cells(1).Value = FormatNumber(dMaxDeltaAverage, 6)
                    .Rows(15).Cells(1).Value = FormatNumber(dMinDeltaAverage, 6)
                    .Rows(16).Cells(1).Value = FormatNumber(dCumulatedPositifY, 6)
                    .Rows(17).Cells(1).Value = FormatNumber(dCumulatedNegatifY, 6)
                    .Rows(18).Cells(1).Value = FormatNumber(dMaxPositifX, 6)
                    .Rows(19).Cells(1).Value = FormatNumber(dMaxNegatifX, 6)
                    .Rows(20).Cells(1).Value = FormatNumber(dVariationDirectionDY, 6)
                    .Rows(21).Cells(1).Value = FormatNumber(dVariationDirectionDG, 6)
                End With

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Checks three conditions in order: no layer, a layer that fails `ET_ParameterExists` for
        ''' the text of message 3024, and a hidden layer. Each one asks for a layer name, saves it
        ''' (or the default from message 4005 when the answer is empty) and returns without touching
        ''' the window. Only a visible, suitable layer gets a fresh identify window.
        ''' </summary>
        Private Sub etPolylinePhotoShoot(ByVal pMxDoc As IMxDocument, _
                                           ByVal pLayer As IFeatureLayer, ByVal dextent As IEnvelope)

            Dim pLayerName2 As String
            Dim frm2 As InputDialog2
            Dim pLayerName3 As String
            Dim frm3 As InputDialog2
            Dim pLayerName4 As String
            Dim frm4 As InputDialog2
            Try

                If pLayer Is Nothing Then

                    frm2 = New InputDialog2
                    pLayerName2 = frm2.getModalResult(EmbeddedResources.ET_LocalizeMessage(72166), EmbeddedResources.ET_LocalizeMessage(4005), EmbeddedResources.ET_LocalizeMessage(4005), dextent, EmbeddedResources.ET_LocalizeMessage(9083), False, False, True)

                    ' An empty answer, such as a cancelled dialog, stores the default layer name
                    ' from message 4005 instead of a blank.
                    If Len(pLayerName2) > 0 Then
                        SettingsModule.Settings.IdentifyLayer = pLayerName2
                    Else
                        SettingsModule.Settings.IdentifyLayer = EmbeddedResources.ET_LocalizeMessage(4005)
                    End If

                    ' Settings are saved right away, so the next click looks up the newly chosen
                    ' layer.
                    SettingsModule.Settings.Save()
                    Exit Sub
                End If
                If Not LayerTools.ET_ParameterExists(EmbeddedResources.ET_LocalizeMessage(3024), pLayer) Then
                    frm3 = New InputDialog2
                    pLayerName3 = frm3.getModalResult(EmbeddedResources.ET_LocalizeMessage(72166), EmbeddedResources.ET_LocalizeMessage(4005), EmbeddedResources.ET_LocalizeMessage(4005), dextent, EmbeddedResources.ET_LocalizeMessage(9083), False, False, True)
                    If Len(pLayerName3) > 0 Then
                        SettingsModule.Settings.IdentifyLayer = pLayerName3
                    Else
                        SettingsModule.Settings.IdentifyLayer = EmbeddedResources.ET_LocalizeMessage(4005)
                    End If

                    SettingsModule.Settings.Save()
                    Exit Sub

                End If
                If Not pLayer.Visible Then
                    frm4 = New InputDialog2
                    pLayerName4 = frm4.getModalResult(EmbeddedResources.ET_LocalizeMessage(72166), EmbeddedResources.ET_LocalizeMessage(4005), EmbeddedResources.ET_LocalizeMessage(4005), dextent, EmbeddedResources.ET_LocalizeMessage(9083), False, False, True)

                    If Len(pLayerName4) > 0 Then
                        SettingsModule.Settings.IdentifyLayer = pLayerName4
                    Else
                        SettingsModule.Settings.IdentifyLayer = EmbeddedResources.ET_LocalizeMessage(4005)
                    End If

                    SettingsModule.Settings.Save()
                    Exit Sub

                End If

                ' Closing a form shown with Show disposes it, so the reference is cleared and a
                ' new window is built below.
                If AppState.ET_Win IsNot Nothing Then
                    AppState.ET_Win.Close()
                    AppState.ET_Win = Nothing
                End If
                If AppState.ET_Win Is Nothing Then

                    ' The new window is given its title, display and document but is not shown
                    ' here; `RenveTiaTracer` shows it on the next map click, because it is neither
                    ' disposed nor visible.
                    AppState.ET_Win = New IdentifyForm

                    With AppState.ET_Win
                        .Text = EmbeddedResources.ET_LocalizeMessage(72166)
                        .Display = AppState.hostApplication.Display
                        .ET_PMxdoc = pMxDoc

                    End With
                End If
            Catch ex As Exception

            End Try

        End Sub

#End Region

    End Class

End Namespace
