' Provides an ArcMap command that, when clicked, changes which split item sits on a host command
' bar and makes the inserted item the active tool. OnCreate runs a license check and a table
' check, then stores the hook in the shared AppState.hostApplication, which OnClick reads back, so
' OnClick relies on some OnCreate having stored a valid host. OnClick finds the bar named by
' LookupTables.item_menu_et, deletes any of five split items on it, and puts the item_sppnt
' command where the item_sptyp item stands. Because the inserted item is among those deleted
' first, repeated clicks do not pile up copies.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports GeometryTools

Namespace RenveTia
<ComClass(splitMiddle.ClassId, splitMiddle.InterfaceId, splitMiddle.EventsId)> _
<ProgId("RenveTia.splitMiddle")> _
Public NotInheritable Class splitMiddle
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "9144b1a5-2d9e-4999-a1d4-a01cd3432369"
    Public Const InterfaceId As String = "8b7b9556-acd6-46c9-98ef-f7b1cfb44958"
    Public Const EventsId As String = "089b05e8-d695-4e9e-9181-f4e8dd733274"
#End Region

    Public Sub New()
        m_category = "Tools"

        m_caption = "Split at Middle Point"
        m_message = ""
        m_toolTip = ""
        m_name = "splitMiddle"

        m_helpID = 1009

        m_checked = False

        m_bitmap = ToolImages.split_middle

    End Sub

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
    ''' Writes the CLSID key, built with escaped braces around the GUID, into the ArcMap commands
    ''' category so the command can be placed on toolbars.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region

    ''' <summary>
    ''' The license check runs first; after it the command is disabled unless two times entry 5 plus
    ''' entry 2 plus entry 9 plus two times entry 8 of LookupTables.SymbolIndexes equals 28, and
    ''' when disabled this way the hook is never stored.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        LookupTables.check_license()

        If ((2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8) <> 28)) Then

            m_enabled = False
            Exit Sub
        End If

        ' A null hook returns before anything is stored, leaving m_enabled and
        ' AppState.hostApplication untouched.
        If hook Is Nothing Then Exit Sub
        ' The hook is stored before the ArcMap test, so even a hook that is not an IMxApplication
        ' replaces any host stored earlier.
        AppState.hostApplication = hook

        Dim arc_map_app As IMxApplication
        arc_map_app = TryCast(hook, IMxApplication)
        ' Disable if it is not valid
        If arc_map_app Is Nothing Then
            m_enabled = False
            Exit Sub
        End If

        ' Otherwise enable it
        m_enabled = True

    End Sub

    ''' <summary>
    ''' Any exception in the body is caught and shown as the error text, LookupTables.msg_to_code
    ''' and l_op; this method never moves l_op past 1, so every failure reports step 1.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim l_op As Long
        Dim cmd_uid As ESRI.ArcGIS.esriSystem.UID = New UID
        Try
            l_op = 1

            ' If no host was ever stored, reading Document throws and the Catch shows the message.
            Dim arc_map_app As IApplication = AppState.hostApplication
            Dim arc_map_doc As IDocument = arc_map_app.Document
            Dim v_command_bar_et As ICommandBar = arc_map_doc.CommandBars.Find(LookupTables.item_menu_et)

            ' Without the target bar the click ends quietly, with no message.
            If v_command_bar_et Is Nothing Then Exit Sub

            Dim cmd_sptyp_uid As New UID
            cmd_sptyp_uid.Value = LookupTables.item_sptyp
            Dim cmd_spadd_uid As New UID
            cmd_spadd_uid.Value = LookupTables.item_spadd
            Dim cmd_spmid_uid As New UID
            cmd_spmid_uid.Value = LookupTables.item_spmid
            Dim cmd_spdel_uid As New UID
            cmd_spdel_uid.Value = LookupTables.item_spdel
            Dim cmd_sppnt_uid As New UID
            cmd_sppnt_uid.Value = LookupTables.item_sppnt
            Dim cmd_spver_uid As New UID
            cmd_spver_uid.Value = LookupTables.item_spver
            ' All five split items are removed, including item_sppnt itself, so after each click
            ' at most one copy of the inserted item is on the bar.
            Dim cmd_sptyp_item As ICommandItem
            '
            cmd_sptyp_item = v_command_bar_et.Find(cmd_spadd_uid)
            If Not cmd_sptyp_item Is Nothing Then
                cmd_sptyp_item.Delete()
            End If
            '
            cmd_sptyp_item = v_command_bar_et.Find(cmd_spmid_uid)
            If Not cmd_sptyp_item Is Nothing Then
                cmd_sptyp_item.Delete()
            End If
            '
            cmd_sptyp_item = v_command_bar_et.Find(cmd_spdel_uid)
            If Not cmd_sptyp_item Is Nothing Then
                cmd_sptyp_item.Delete()
            End If
            '
            cmd_sptyp_item = v_command_bar_et.Find(cmd_sppnt_uid)
            If Not cmd_sptyp_item Is Nothing Then
                cmd_sptyp_item.Delete()
            End If
            '
            cmd_sptyp_item = v_command_bar_et.Find(cmd_spver_uid)
            If Not cmd_sptyp_item Is Nothing Then
                cmd_sptyp_item.Delete()
            End If
            '
            v_command_bar_et.Refresh()
            '
            Dim CBPopUp_md As ICommandBar = TryCast(v_command_bar_et.Find(cmd_sptyp_uid), ICommandBar)
            '
            Dim ci_spe As ICommandItem
            ' The item is looked up after the deletions; if item_sptyp is not on the bar, ci_spe
            ' is Nothing and reading Index throws into the Catch.
            ci_spe = v_command_bar_et.Find(cmd_sptyp_uid)
            Dim position As Long
            ' The index reflects the bar after the deletions: if one deleted item stood before
            ' item_sptyp at index 5, the index read here is 4, and adding at 4 puts item_sppnt
            ' there and pushes item_sptyp to 5.
            position = ci_spe.Index
            '
            v_command_bar_et.Add(cmd_sppnt_uid, position)
            ' Add's result is not kept, so the new item is found again by its UID before it is
            ' changed.
            Dim ci_sp As ICommandItem
            ci_sp = v_command_bar_et.Find(cmd_sppnt_uid)
            If ci_sp Is Nothing Then Exit Sub
            ' Setting Group starts a new group at this item, and assigning it to CurrentTool
            ' activates it right after insertion.
            ci_sp.Group = True
            arc_map_app.CurrentTool = ci_sp
            '
            v_command_bar_et.Refresh()
            '
        Catch ex As Exception
            ' Err.Description carries the text of the exception caught here.
            MsgBox(Err.Description & LookupTables.msg_to_code & l_op)
        End Try
    End Sub

End Class
End Namespace
