' Defines a second ArcMap toolbar command, registered through COM with the same category logic and
' enable check as densify, but with its own GUIDs, caption, name and bitmap. OnCreate stores the
' hook in AppState.hostApplication only after the LookupTables sum equals 28, and OnClick needs
' that stored application. A click finds the command bar named by resource 29062, removes the same
' six command items if present, and puts back the item held in pID_win_separate at the convert
' item's index, marked as the start of a group.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports GeometryTools

Namespace RenveTia
<ComClass(densifyAngle.ClassId, densifyAngle.InterfaceId, densifyAngle.EventsId), ProgId("RenveTia.densifyAngle")> Public NotInheritable Class densifyAngle
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

    #Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs give this command a COM identity distinct from densify's. Reusing densify's
    ''' values would make the two classes clash in the registry.
    ''' </summary>
    Public Const ClassId As String = "c5e29e8b-32d9-402f-8514-d6fb0444b9fd"
    Public Const InterfaceId As String = "9573adb6-795c-4ff8-8366-c89118ee6aa3"
    Public Const EventsId As String = "9ddf2852-dc57-4ef5-8ee0-55e247327c08"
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
    ''' The key comes from resource string 1 with this type's GUID inserted, and unregistration must
    ''' build the identical key.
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
        ' Only the caption, the name and the bitmap differ from densify. The category, the message
        ' and tooltip text, and the help ID are shared.
        MyBase.m_caption = EmbeddedResources.GetString(29475) 'localizable text
        MyBase.m_message = EmbeddedResources.GetString(29437) 'localizable text 
        MyBase.m_toolTip = EmbeddedResources.GetString(29437) 'localizable text
        MyBase.m_name = EmbeddedResources.GetString(29508) 'unique id, non-localizable
        MyBase.m_helpID = 1010

        MyBase.m_checked = False  'whether button starts out as checked
        MyBase.m_bitmap = ToolImages.densify_angle7

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Dim functionResolver As Int32
        ' The check must pass for the command to enable: after Initialize, the weighted sum of
        ' four SymbolIndexes entries has to equal 28.
        LookupTables.Initialize()
        functionResolver = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)

        If functionResolver <> 28 Then
            MyBase.m_enabled = False
            Return 'end routine
        End If

        ' With no hook, the enabled flag is left unchanged and nothing is stored in AppState.
        If hook Is Nothing Then Exit Sub

        ' OnClick later reads the application back from AppState.hostApplication.
        AppState.hostApplication = CType(hook, IMxApplication)

        If TypeOf hook Is IMxApplication Then
            MyBase.m_enabled = True
        Else
            MyBase.m_enabled = False
        End If

        Exit Sub

    End Sub

    Public Overrides Sub OnClick()
        ' Nothing in this method assigns errLoc, so it stays 0 and the error message always ends
        ' in 0.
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
            pApp = AppState.hostApplication
            pDoc = pApp.Document
            ' When no bar has the name from resource 29062, the method returns without changing
            ' anything.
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
            ' If the convert item cannot be found, reading Index throws, and the failure goes to
            ' the message box.
            pParent_cmd = pCmdBar.Find(pID_win_convert, False)
            pIndex = pParent_cmd.Index
            ' The separate item, removed above, goes back in at the convert item's index.
            pCmdBar.Add(pID_win_separate, pIndex)

            ' The item is found again to confirm the Add placed it on this bar, and the method
            ' stops quietly otherwise.
            pCmdItem_sep = pCmdBar.Find(pID_win_separate, False)
            If pCmdItem_sep Is Nothing Then
                Exit Sub
            End If
            ' Setting Group starts a new group at this item.
            pCmdItem_sep.Group = True 'spacer
            ' The inserted item is made the application's current tool.
            pApp.CurrentTool = pCmdItem_sep

            CType(pCmdBar, ICommandItem).Refresh()

            Exit Sub
        Catch ex As Exception
            ' The message joins the error description and the text of resource 29430 with errLoc.
            MsgBox(Err.Description & EmbeddedResources.GetString(29430) & CStr(errLoc))

            Exit Sub 'end routine
        End Try
    End Sub
End Class
End Namespace
