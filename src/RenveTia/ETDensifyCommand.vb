' Adds an ArcMap editor command that densifies the selected features of the current edit layer
' using two tolerances the user enters. OnCreate runs a lookup-table check and, inside ArcMap,
' attaches to the editor's events. The start, stop and layer-change handlers recompute
' m_booEnabled, which the Enabled property reports. OnClick reads the selection, asks for the
' tolerances through InputDialog, and wraps EditTools.ET_Densify in a single editor operation so
' the change is undone as one step. It then redraws the dataset extent and refreshes the attribute
' table.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.SystemUI
Imports GeometryTools

Namespace RenveTia
''' <summary>
''' The three GUID constants fix the COM class, interface and event identities; a changed GUID
''' registers as a different COM class.
''' </summary>
<ComClass(ETDensifyCommand.ClassId, ETDensifyCommand.InterfaceId, ETDensifyCommand.EventsId)> _
<ProgId("RenveTia.ETDensifyCommand")> _
Public NotInheritable Class ETDensifyCommand
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "3c1a10e9-57aa-4512-ae29-7a5ac62a54b2"
    Public Const InterfaceId As String = "8ea0e22a-bce0-4bfd-8f26-a08748e98425"
    Public Const EventsId As String = "d83b1944-986d-4ee1-94f3-05fe19721f92"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and adds the class to the ArcMap commands
    ''' component category, so the command can be found in the application.
    ''' </summary>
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
        ' The doubled braces are escapes, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{3c1a10e9-57aa-4512-ae29-7a5ac62a54b2} for this class.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' Editor obtained in OnCreate; OnClick uses it for the current layer, the display and the edit
    ''' operation.
    ''' </summary>
    Private m_pEditor As IEditor
    ''' <summary>
    ''' The same editor object typed as the Editor class, so WithEvents can wire up the Handles
    ''' methods below.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Cached enabled state, recomputed by the editor event handlers and returned by Enabled.
    ''' </summary>
    Private m_booEnabled As Boolean

    Public Sub New()
        MyBase.m_category = ETGlobal.c_sCAT
        MyBase.m_caption = ETGlobal.c_sETDENSIFY_COMMAND_CAPTION
        MyBase.m_message = ETGlobal.c_sETDENSIFY_COMMAND_MESSAGE
        MyBase.m_toolTip = ETGlobal.c_sETDENSIFY_COMMAND_MESSAGE
        MyBase.m_name = ETGlobal.c_sETDENSIFY_COMMAND_NAME
        MyBase.m_helpFile = AppState.helpFile
        ' Help topic 1010 in the shared help file.
        MyBase.m_helpID = 1010
        MyBase.m_checked = False
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            'disable if not registered
            LookupTables.InitTables()
            ' When the weighted sum of these four lookup entries is not 28, the command stays
            ' disabled and never attaches to the editor, so none of its event handlers run.
            If 2 * LookupTables.checkDigits(5) + LookupTables.checkDigits(2) + LookupTables.checkDigits(9) + 2 * LookupTables.checkDigits(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            ' With a Nothing hook nothing is set and m_enabled keeps its default.
            If hook Is Nothing = False Then
                If TypeOf hook Is IMxApplication Then
                    AppState.hostApplication = hook
                    m_pEditor = EditorAccess.ETGetEditor()
                    ' This assignment attaches ETGetEnabled and ETGetEnabledForGMap; before it,
                    ' editor events do not reach this class.
                    m_pEditorEvents = m_pEditor
                    ' m_booEnabled is still False here unless an editor event has already fired,
                    ' so the command starts disabled until editing starts or the layer changes.
                    m_enabled = m_booEnabled
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Failures are shown in a message box and are not rethrown to the framework.
            MsgBox(Err.Description, , ETGlobal.c_sCAT)
        End Try
    End Sub
    ''' <summary>
    ''' The framework polls this property; it returns the event-driven m_booEnabled rather than
    ''' m_enabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_booEnabled
        End Get
    End Property

#Region "Additional Methods"
    Private Sub ETGetEnabled() Handles m_pEditorEvents.OnStartEditing, m_pEditorEvents.OnCurrentLayerChanged

        ' ETCanEdit with the writable-layer constant decides the state; any exception forces the
        ' command to disabled.
        Try
            m_booEnabled = LayerTools.ETCanEdit(ETGlobal.c_sLAYER_WRITABLE)
        Catch ex As Exception
            m_booEnabled = False
            MsgBox(CStr("Error Number: " & CStr(Err.Number) & " Error Descriprion: " & Err.Description & " Error Source: " & Err.Source) & " on ETGetEnabled", , Nothing)
        End Try
        'Error handles
    End Sub
    'Input:
    'Layers( the first layer will be used)
    'Output:
    'Nothing
    'Purpose:
    'enable the button state
    Private Sub ETGetEnabledForGMap() Handles m_pEditorEvents.OnStopEditing

        ' Reruns the same check when editing stops; on an exception m_booEnabled keeps whatever
        ' value it had.
        Try
            m_booEnabled = LayerTools.ETCanEdit(ETGlobal.c_sLAYER_WRITABLE)
        Catch ex As Exception
            'Handeling the error
            MsgBox(CStr("Error Number: " & CStr(Err.Number) & " Error Descriprion: " & Err.Description & " Error Source: " & Err.Source) & " on ETGetEnabledForGMap", , Nothing)
            'End of the error handles
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Densifies the selected features of the current edit layer inside one undoable editor
    ''' operation, after validating the tolerances from the dialog.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pMxApp As IApplication
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pEditLayers As IEditLayers = Nothing
        Dim pCursor As IFeatureCursor = Nothing
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pEnv As IEnvelope
        Dim pInvRegion As IInvalidArea
        Dim count As Integer
        Dim pCursor2 As IMouseCursor
        Dim pSRs As ISpatialReference
        Dim pMoSRs As ISpatialReference
        Dim sBuf As String
        Dim dblTol1, dblTol2 As Double
        Dim pForm As InputDialog
        Dim booKeepAttrib As Boolean
        Dim booResult As Boolean
        Dim booOpStarted As Boolean = False


        Try
            pMxApp = AppState.hostApplication
            pMxDoc = pMxApp.Document
            pMap = pMxDoc.FocusMap
            ' The map's spatial reference (pMoSRs) and the dataset's own spatial reference (pSRs)
            ' are both passed to ET_Densify.
            pMoSRs = pMap.SpatialReference
            pEnv = pMxDoc.ActiveView.Extent
            pEditLayers = m_pEditor
            ' The editor's current target layer; if it is Nothing, the next line throws and the
            ' Catch reports it.
            pFeatLayer = pEditLayers.CurrentLayer
            pFeatClass = pFeatLayer.FeatureClass
            pGeoDataset = pFeatClass
            pSRs = pGeoDataset.SpatialReference

            'Get a FeatureCursor of selected features for the active feature layer
            pCursor = LayerTools.ETGetSelectedFeatures(count, pFeatLayer, ETGlobal.c_sDLG_SELECT_BUFFID)
            If pCursor Is Nothing Then MsgBox("No Selected Features", , Nothing) : Exit Sub

            pForm = New InputDialog
            With pForm
                ' The stored tolerances prefill the dialog.
                dblTol1 = SettingsModule.Settings.DenTol1
                dblTol2 = SettingsModule.Settings.DenTol2
                booKeepAttrib = SettingsModule.Settings.GenParEach

                ' The dialog result is colon-separated and its first two fields are the
                ' tolerances, e.g. "2.5:0.1" gives dblTol1 = 2.5 and dblTol2 = 0.1.
                sBuf = .getModalResult(ETGlobal.c_sETDENSIFY_COMMAND_CAPTION, dblTol1, dblTol2, ETGlobal.c_sLBL_KPBUFFATTRIBUTES, c_sLBL_OUTPUTOPTION, ETGlobal.c_sCMB_ITEM_INPUT_FEAT, ETGlobal.c_sCMB_ITEM_INPUT_FEAT, False, False, pEnv)
                If IsNumeric(Split(sBuf, ":")(0)) Then
                    dblTol1 = CDbl(Split(sBuf, ":")(0))
                Else
                    MsgBox(ETGlobal.c_sERR_INPUT_TOL)
                    Exit Sub
                End If
                If IsNumeric(Split(sBuf, ":")(1)) Then
                    dblTol2 = CDbl(Split(sBuf, ":")(1))
                Else
                    MsgBox(ETGlobal.c_sERR_INPUT_TOL)
                    Exit Sub
                End If

                ' The first tolerance must be strictly positive and the second may be zero, e.g.
                ' 1:0 passes while 0:0 and 1:-1 are rejected.
                If dblTol1 <= 0 Or dblTol2 < 0 Then
                    MsgBox(ETGlobal.c_sERR_WRONG_DEN_TOL)
                    Exit Sub
                End If
            End With
            ' Tied to the editor's display and filled with the dataset extent once the densify
            ' finishes.
            pInvRegion = New InvalidArea
            pInvRegion.Display = m_pEditor.Display


            pCursor2 = New MouseCursor
            pCursor2.SetCursor(2)
            ' The operation is opened just before the edit; booOpStarted tells the Catch whether
            ' there is an open operation to abort.
            m_pEditor.StartOperation()
            booOpStarted = True

            booResult = EditTools.ET_Densify(pCursor, ETGlobal.c_sID, dblTol1, dblTol2, pSRs, pMoSRs, count, pInvRegion, AppState.hostApplication)
            ' The whole dataset extent is redrawn, not just the selected shapes.
            pInvRegion.Add(pGeoDataset.Extent)
            pInvRegion.Invalidate(esriScreenCache.esriAllScreenCaches)
            ' The text becomes the undo entry's name; clearing the flag afterwards keeps a failure
            ' in the table refresh from aborting an operation that is already closed.
            m_pEditor.StopOperation("RenveTia Operation:Densification by tolerance")
            booOpStarted = False

            TableWindowHelper.ET_RefreshTable(pFeatLayer)
        Catch ex As Exception
            ' Rolls back any edits ET_Densify made before the failure.
            If booOpStarted Then m_pEditor.AbortOperation()
            MsgBox(CStr("Error Number: " & CStr(Err.Number) & " Error Descriprion: " & Err.Description & " Error Source: " & Err.Source) & " on OnClick ", , Nothing)
            'End of the error handles
        Finally
            ' Only the document, map and cursor get an explicit COM release; the other references
            ' are just cleared.
            ComHelper.ET_ReleaseObject(pMxDoc)
            ComHelper.ET_ReleaseObject(pMap)
            ComHelper.ET_ReleaseObject(pCursor)
            pFeatLayer = Nothing
            pInvRegion = Nothing
            pCursor2 = Nothing
            pFeatClass = Nothing
            pGeoDataset = Nothing
            pEnv = Nothing
        End Try
    End Sub

End Class
End Namespace
