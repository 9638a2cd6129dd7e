' Provides an ArcMap command whose click replaces the split items on a host command bar with the
' item_spver command, placed where the item_sptyp item stands, and activates it. OnCreate checks
' the license and a weighted sum over LookupTables.SymbolIndexes, then stores the hook in the
' shared AppState.hostApplication that OnClick reads. OnClick removes any of five split items from
' the bar named by LookupTables.item_menu_et, refreshes, inserts and groups item_spver, and makes
' it the current tool. A step counter records how far OnClick got, so the error message shows
' which stage failed.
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
<ComClass(splitVertex.ClassId, splitVertex.InterfaceId, splitVertex.EventsId)> _
<ProgId("RenveTia.splitVertex")> _
Public NotInheritable Class splitVertex
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "692e63f4-ac07-4417-a16b-0ea0685efe79"
    Public Const InterfaceId As String = "9f355435-51d3-4af4-8bc0-969c06f38979"
    Public Const EventsId As String = "47321928-87e0-40c4-bbf2-3b2d0f7bc09d"
#End Region

    Public Sub New()
        m_category = "Tools"

        m_caption = "Split at Sketch Vertex"
        m_message = ""
        m_toolTip = ""
        m_name = "splitVertex"

        m_helpID = 1009

        m_checked = False

        m_bitmap = ToolImages.split_vertex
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
    ''' Writes this class's CLSID key, GUID in braces, into the ArcMap commands category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    ''' <summary>
    ''' Removes the same CLSID key from the commands category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)

        ' After the license check the command is disabled, with the hook not stored, unless two
        ' times entry 5 plus entry 2 plus entry 9 plus two times entry 8 of
        ' LookupTables.SymbolIndexes equals 28.
        LookupTables.check_license()
        If (2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8) <> 28) Then

            m_enabled = False
            Exit Sub
        End If


        ' A null hook leaves m_enabled and AppState.hostApplication as they were.
        If hook Is Nothing Then Exit Sub
        ' Stored before the type test, so a hook of any type replaces the host stored by an
        ' earlier command.
        AppState.hostApplication = hook


        ' TypeOf tests for IMxApplication without keeping a cast reference; once a hook arrives,
        ' m_enabled is set either way.
        If TypeOf hook Is IMxApplication Then

            m_enabled = True

        Else
            m_enabled = False

        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' l_op records progress for the error message: 1 while reading the host and UIDs, 2 while
    ''' deleting, 3 at the first refresh, 31 while locating item_sptyp, then 32 to 36 for adding,
    ''' checking, grouping, activating and the final refresh.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim l_op As Long
        Dim cmd_uid As ESRI.ArcGIS.esriSystem.UID = New UID
        Try
            l_op = 1

            ' With no stored host the Document read throws, and the message ends in step 1.
            Dim arc_map_app As IApplication = AppState.hostApplication
            Dim arc_map_doc As IDocument = arc_map_app.Document
            Dim v_command_bar_et As ICommandBar = arc_map_doc.CommandBars.Find(LookupTables.item_menu_et)
            ' A missing target bar ends the click with no change and no message.
            If v_command_bar_et Is Nothing Then Exit Sub
            '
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
            Dim cmd_sptyp_item As ICommandItem
            '
            l_op = 2
            ' Deleting all five split items, item_spver included, keeps repeated clicks from
            ' leaving more than one copy of it on the bar.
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
            l_op = 3
            v_command_bar_et.Refresh()
            '
            l_op = 31
            ' From here a missing item_sptyp makes ci_spe Nothing, so the Index read throws and
            ' the message ends in 31.
            Dim CBPopUp_md As ICommandBar = TryCast(v_command_bar_et.Find(cmd_sptyp_uid), ICommandBar)
            '
            Dim ci_spe As ICommandItem
            ci_spe = v_command_bar_et.Find(cmd_sptyp_uid)
            Dim position As Long
            ' Read after the deletions, so the index already excludes removed items: item_sptyp at
            ' index 6 with one deleted item before it reads as 5.
            position = ci_spe.Index
            '
            l_op = 32
            ' Inserting at the item_sptyp index places item_spver just before item_sptyp.
            v_command_bar_et.Add(cmd_spver_uid, position)
            Dim ci_sp As ICommandItem
            ' Found again by UID because the result of Add is not kept.
            ci_sp = v_command_bar_et.Find(cmd_spver_uid)
            l_op = 33
            ' If the inserted item cannot be found, the click stops here silently with l_op at 33.
            If ci_sp Is Nothing Then Exit Sub
            l_op = 34
            ' Group makes the item start a new group, and the next step activates it as the
            ' current tool.
            ci_sp.Group = True
            l_op = 35
            arc_map_app.CurrentTool = ci_sp
            '
            l_op = 36
            v_command_bar_et.Refresh()
            '
        Catch ex As Exception
            ' The step number in the message is the last l_op reached before the exception.
            MsgBox(Err.Description & LookupTables.msg_to_code & l_op)
        End Try
    End Sub

End Class
End Namespace
