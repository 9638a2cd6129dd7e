' Provides an ArcMap command whose click swaps the split items on a host command bar so that the
' item_spadd command takes the place of the item_sptyp item and becomes the active tool. OnCreate
' checks the license and a sum over LookupTables.SymbolIndexes, then stores the hook in
' AppState.hostApplication for OnClick to read. OnClick deletes any of five split items from the
' bar named by LookupTables.item_menu_et, refreshes it, inserts item_spadd at item_sptyp's index,
' groups it and selects it. Failures inside OnClick are reported in a message box rather than
' passed on to ArcMap.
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
<ComClass(splitPoint.ClassId, splitPoint.InterfaceId, splitPoint.EventsId)> _
<ProgId("RenveTia.splitPoint")> _
Public NotInheritable Class splitPoint
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "7cc387cb-0cb2-45b6-8eb5-4b43aada7397"
    Public Const InterfaceId As String = "47152646-03b2-4b11-bfcc-22757957f9f7"
    Public Const EventsId As String = "9741ea72-1f74-4f4b-99d6-7b75e7d3eaaf"
#End Region

    Public Sub New()
        m_category = "Tools"

        m_caption = "Split at Sketch Points"
        m_message = ""
        m_toolTip = ""
        m_name = "splitPoint"

        m_helpID = 1009

        m_checked = False

        m_bitmap = ToolImages.split_point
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
    ''' Writes the HKEY_CLASSES_ROOT CLSID key for this class, the GUID wrapped in braces, into the
    ''' ArcMap commands category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    ''' <summary>
    ''' Removes the same key that registration writes.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    ''' <summary>
    ''' The command stays disabled, without storing the hook, when two times entry 5 plus entry 2
    ''' plus entry 9 plus two times entry 8 of LookupTables.SymbolIndexes differs from 28.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        LookupTables.check_license()

        If ((2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8) <> 28)) Then

            m_enabled = False
            Exit Sub
        End If

        ' Returning on a null hook leaves m_enabled and the shared host unchanged.
        If hook Is Nothing Then Exit Sub
        ' Stored before the ArcMap test, so this overwrites the host kept by any command created
        ' earlier, whatever the hook's type.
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
    ''' Every exception in the body ends in one message box whose step number is 1, since l_op is
    ''' set once and never changed.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim l_op As Long
        Dim cmd_uid As ESRI.ArcGIS.esriSystem.UID = New UID
        Try
            l_op = 1

            ' A host that was never stored makes the Document read throw, which the Catch reports.
            Dim arc_map_app As IApplication = AppState.hostApplication
            Dim arc_map_doc As IDocument = arc_map_app.Document
            Dim v_command_bar_et As ICommandBar = arc_map_doc.CommandBars.Find(LookupTables.item_menu_et)
            ' If the bar named by item_menu_et is missing, nothing changes and no message appears.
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
            ' Each Find is checked before Delete, so an item already absent is skipped; the list
            ' includes item_spadd, so a second click does not add a duplicate.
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
            Dim ci As ICommandItem = v_command_bar_et.Find(cmd_sptyp_uid)
            Dim position As Long
            ' Adding at this index inserts item_spadd ahead of item_sptyp: with item_sptyp at
            ' index 3, item_spadd takes 3 and item_sptyp moves to 4.
            position = ci.Index
            '
            v_command_bar_et.Add(cmd_spadd_uid, position)
            Dim ci_sp As ICommandItem
            ' The inserted item is fetched again by UID because the Add call's result is
            ' discarded.
            ci_sp = v_command_bar_et.Find(cmd_spadd_uid)
            If ci_sp Is Nothing Then Exit Sub
            ' Group starts a new group at the inserted item, and assigning CurrentTool activates
            ' it at once.
            ci_sp.Group = True
            arc_map_app.CurrentTool = ci_sp
            '
            v_command_bar_et.Refresh()
            '
        Catch ex As Exception
            ' The text combines Err.Description with msg_to_code and step 1.
            MsgBox(Err.Description & LookupTables.msg_to_code & l_op)
        End Try
    End Sub

End Class
End Namespace
