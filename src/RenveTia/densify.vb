' Defines an ArcMap toolbar command exposed as a COM class and registered in the ArcMap commands
' category. The constructor takes the caption, message, tooltip, name and category from
' EmbeddedResources and the bitmap from ToolImages. OnCreate enables the command only when a
' LookupTables check yields 28 and the hook is an IMxApplication, and it stores the hook in
' AppState.hostApplication. OnClick depends on that stored application: it finds a command bar by
' name, deletes six known command items if present, and re-adds the one held in
' pID_win_performance at the convert item's position as the start of a group.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports GeometryTools

Namespace RenveTia
<ComClass(densify.ClassId, densify.InterfaceId, densify.EventsId), ProgId("RenveTia.densify")> Public NotInheritable Class densify
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

    #Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs fix the command's COM identity. Changing them makes the registry see a different
    ''' class from the one already registered.
    ''' </summary>
    Public Const ClassId As String = "c4e301f8-3172-4503-9056-8ae5d1a1fd2f"
    Public Const InterfaceId As String = "491fd013-1b63-45d0-af49-5000c1215312"
    Public Const EventsId As String = "0f6278c9-5a88-426c-8bd4-3221981ae82e"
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
    ''' The category key is formed by inserting the type's GUID into resource string 1.
    ''' Unregistration builds the same key, so both must keep using the same format string.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(EmbeddedResources.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(EmbeddedResources.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
    #End Region

    Public Sub New()
        MyBase.m_category = EmbeddedResources.GetString(71) 'register with a Custom category or application context specific category
        MyBase.m_caption = EmbeddedResources.GetString(25694) 'localizable text
        MyBase.m_message = EmbeddedResources.GetString(29437) 'localizable text 
        MyBase.m_toolTip = EmbeddedResources.GetString(29437) 'localizable text
        MyBase.m_name = EmbeddedResources.GetString(29460) 'unique id, non-localizable
        ' The same help ID is set in densifyAngle.
        MyBase.m_helpID = 1010

        MyBase.m_checked = False  'whether button starts out as checked
        MyBase.m_bitmap = ToolImages.densify7
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Dim functionResolver As Int32
        ' Initialize must run before SymbolIndexes is read. When the weighted sum of these four
        ' entries is not 28, the command stays disabled and never stores the hook.
        LookupTables.Initialize()
        functionResolver = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)

        If functionResolver <> 28 Then
            MyBase.m_enabled = False
            Return 'end routine
        End If

        ' A Nothing hook leaves m_enabled as it was and stores no application.
        If hook Is Nothing Then Exit Sub

        ' AppState holds this application for later use, and OnClick reads it back from there
        ' rather than from the hook.
        AppState.hostApplication = CType(hook, IMxApplication)

        If TypeOf hook Is IMxApplication Then
            MyBase.m_enabled = True
        Else
            MyBase.m_enabled = False
        End If

        Exit Sub

    End Sub

    Public Overrides Sub OnClick()
        ' Set to 1 before the toolbar lookup and to 2 before the edits, and shown at the end of
        ' the error message to tell which stage failed.
        Dim errLoc As Long

        Dim pID_wc As New UID
        Dim pCmdItem, pCmdItem_sep As ICommandItem
        Dim pSubTb As ICommandBar
        Dim pDoc As IDocument
        Dim pCmdBar As ICommandBar
        Dim pIndex As Long
        Dim pParent_cmd As ICommandItem
        Dim pApp As IApplication

        Try
            errLoc = 1
            pApp = AppState.hostApplication
            pDoc = pApp.Document
            ' The command bar is looked up by the name in resource 29062. If no bar has that name,
            ' the click silently does nothing.
            pCmdBar = CType(pDoc.CommandBars.Find(EmbeddedResources.GetString(29062), False, False), ICommandBar)

            If pCmdBar Is Nothing Then
                Exit Sub 'bomb out and do nothing if toolbar not found
            End If

            'logic: define IDs for existing commands in menu
            Dim pID_win_convert As New UID
            pID_win_convert.Value = EmbeddedResources.GetString(29093)

            Dim pID_win_extract As New UID
            pID_win_extract.Value = EmbeddedResources.GetString(29130)

            Dim pID_win_performance As New UID
            pID_win_performance.Value = EmbeddedResources.GetString(29177)

            Dim pID_win_separate As New UID
            pID_win_separate.Value = EmbeddedResources.GetString(29218)

            Dim pID_sa_custom As New UID
            pID_sa_custom.Value = EmbeddedResources.GetString(29273)

            Dim pID_sa_toolbar As New UID
            pID_sa_toolbar.Value = EmbeddedResources.GetString(29324)

            Dim pID_sa_wc_conv As New UID
            pID_sa_wc_conv.Value = EmbeddedResources.GetString(29377)

            'logic: delete existing command items
            errLoc = 2

            ' Each delete is guarded, so items already missing from the bar are skipped and a
            ' repeated click does not fail at this stage.
            pCmdItem = pCmdBar.Find(pID_win_extract, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(pID_win_performance, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(pID_win_separate, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(pID_sa_custom, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(pID_sa_toolbar, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(pID_sa_wc_conv, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            'logic: refresh toolbar
            CType(pCmdBar, ICommandItem).Refresh()

            pSubTb = TryCast(pCmdBar.Find(pID_win_convert, False), ICommandBar)
            ' If the convert item is absent, reading its Index throws, and the Catch reports
            ' location 2.
            pParent_cmd = pCmdBar.Find(pID_win_convert, False)
            pIndex = pParent_cmd.Index
            ' The performance item deleted above is inserted again at the index the convert item
            ' occupies.
            pCmdBar.Add(pID_win_performance, pIndex)

            ' The item is looked up again after Add, and the method stops quietly if it was not
            ' placed on this bar.
            pCmdItem_sep = pCmdBar.Find(pID_win_performance, False)
            If pCmdItem_sep Is Nothing Then
                Exit Sub
            End If
            ' Group = True makes the item begin a new group on the bar.
            pCmdItem_sep.Group = True 'spacer
            ' The re-added item also becomes the application's current tool.
            pApp.CurrentTool = pCmdItem_sep

            CType(pCmdBar, ICommandItem).Refresh()

            Exit Sub
        Catch ex As Exception
            ' The message joins the error description, the text of resource 29430 and the stage
            ' number held in errLoc.
            Dim result As MsgBoxResult = MsgBox(Err.Description & EmbeddedResources.GetString(29430) & CStr(errLoc))

            Exit Sub 'end routine
        End Try
    End Sub
End Class
End Namespace
