' Four ArcMap commands, each registered in the MxCommands category, that rearrange one toolbar
' when clicked. When a command is created it runs the same table check from
' GeometryTools.LookupTables. If the check passes and the hook is an IMxApplication, the command
' stores the hook in the shared GeometryTools.AppState.hostApplication and enables itself. OnClick
' reads that shared application and finds the toolbar named by s_toolbarActiveRaster. It then
' deletes a fixed set of items by UID, inserts one item before an anchor item, marks it as a group
' start and makes it the current tool. The deleted and inserted UIDs overlap across the four
' classes, so what the toolbar holds depends on which command was clicked last.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display


Imports NORTENIXCommonApp
Imports NORTENIXCommonApp.dim_values
Imports NORTENIXCommonApp.functions

Namespace RenveTia

''' <summary>
''' Command whose click puts the s_uid_comboPlayRefresh item on the toolbar just before the
''' s_uid_3DAnalystControl item. The ComClass attribute takes the three GUID constants below, so
''' they must stay distinct from every other class's.
''' </summary>
<ComClass(s_regular.ClassId, s_regular.InterfaceId, s_regular.EventsId), _
ProgId("RenveTia.s_regular")> _
Public NotInheritable Class s_regular
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' ClassId becomes the type's GUID, and the registration functions put that GUID into the
    ''' registry key. Unregister before changing it, or the old key stays behind.
    ''' </summary>
    Public Const ClassId As String = "7767f2d3-8338-43fe-91fe-d63b653d3791"
    Public Const InterfaceId As String = "8cf5b9fd-8536-4b56-946e-f14563f66dd7"
    Public Const EventsId As String = "52f76409-83ff-4d2a-af89-5dd04eaffd86"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Called during COM registration (for example by regasm) with this type. ComVisible(False)
    ''' keeps these helpers off the COM interface.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Doubled braces are literal braces, so ClassId 7767f2d3-8338-43fe-91fe-d63b653d3791
        ' yields HKEY_CLASSES_ROOT\CLSID\{7767f2d3-8338-43fe-91fe-d63b653d3791}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Adds the CLSID key to the ArcMap commands component category, which is how ArcMap finds
        ' the command for its customize lists.
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Rebuilds the key from the same GUID as registration, so the category entry removed is
        ' the one Register added.
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        ' Category, caption, message and tooltip are all built from character codes. The category
        ' sequence is identical in all four commands, so they are listed together. Message and
        ' tooltip here use one shared sequence.
        MyBase.m_category = ChrW(87) & ChrW(101) & ChrW(110) & ChrW(103) & ChrW(101) & ChrW(69) 
        MyBase.m_caption = Char.ConvertFromUtf32(71288) & Char.ConvertFromUtf32(87056) & ChrW(26576) & ChrW(20540) & ChrW(19977) & ChrW(32456) & ChrW(23450) & ChrW(20301) & ChrW(50) & ChrW(42) & ChrW(50)   'localizable text 
        MyBase.m_message = ChrW(28023) & ChrW(39029) & ChrW(26680) & ChrW(28216) & ChrW(80) & ChrW(97) & ChrW(110) & ChrW(28369) & ChrW(22260) & ChrW(31561)   'localizable text 
        MyBase.m_toolTip = ChrW(28023) & ChrW(39029) & ChrW(26680) & ChrW(28216) & ChrW(80) & ChrW(97) & ChrW(110) & ChrW(28369) & ChrW(22260) & ChrW(31561)    'localizable text 

        ' The command name is also built from character codes. It must not collide with any other
        ' command name known to the host.
        MyBase.m_name = ChrW(68) & ChrW(114) & ChrW(97) & ChrW(119) & ChrW(83) & ChrW(113) & ChrW(117) & ChrW(97) & ChrW(114) & ChrW(101) & ChrW(68) & ChrW(101) & ChrW(102) 'unique command name

        MyBase.m_helpID = 1130
        m_checked = False
        ' The bitmap comes from the shared GeometryTools.ToolImages resource rather than from a
        ' file next to the assembly.
        m_bitmap = GeometryTools.ToolImages.hex3
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' startCheck is called before SymbolIndexes is read, on every creation of this command.
        GeometryTools.LookupTables.startCheck()

        ' The weighted sum 2·[5] + [2] + [9] + 2·[8] must equal exactly 28. For example, if
        ' entries 5, 2, 9 and 8 were all 4, the sum would be 8+4+4+8 = 24, so the command is
        ' disabled and the hook is never stored.
        If (2 * GeometryTools.LookupTables.SymbolIndexes(5) + GeometryTools.LookupTables.SymbolIndexes(2) + GeometryTools.LookupTables.SymbolIndexes(9) + 2 * GeometryTools.LookupTables.SymbolIndexes(8)) <> 28 Then
            m_enabled = False
            Return          'Function won't execute if False
        End If
        ' With a null hook nothing is stored in the shared state, and m_enabled keeps whatever
        ' value it had.
        If hook IsNot Nothing Then
            'Initialize the application object
            GeometryTools.AppState.hostApplication = CType(hook, IMxApplication)
            ' hostApplication is shared by all four commands: each creation overwrites it, and
            ' every OnClick reads it back.
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Every exception, including one from a missing anchor item, ends in the catch and is shown in
    ''' a message box instead of propagating to ArcMap.
    ''' </summary>
    Public Overrides Sub OnClick()
        ' lineNum is never assigned in this method, so the error message always ends with 0.
        Dim lineNum As System.Int64
        Try
            Dim m_paraApplication As ESRI.ArcGIS.Framework.IApplication
            ' Reads the application stored by the latest successful OnCreate of any of the four
            ' commands. If none stored one, this is Nothing and the Document access throws into
            ' the catch.
            m_paraApplication = CType(GeometryTools.AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
            Dim m_paraDocument As ESRI.ArcGIS.Framework.IDocument
            m_paraDocument = m_paraApplication.Document
            Dim m_toolbarActiveRaster As ESRI.ArcGIS.Framework.ICommandBar
            ' Finds the toolbar by the s_toolbarActiveRaster identifier among the document's
            ' command bars. If the toolbar is absent, the whole rearrangement is skipped without a
            ' message.
            m_toolbarActiveRaster = CType(m_paraDocument.CommandBars.Find(s_toolbarActiveRaster, False, False), ESRI.ArcGIS.Framework.ICommandBar)

            If Not (m_toolbarActiveRaster Is Nothing) Then
                '2 清理工具条	
                Dim uid_3DAnalystControl As New UID
                ' Each UID takes its value from the matching s_uid_ constant, and Find and Add use
                ' it to identify the toolbar item.
                uid_3DAnalystControl.Value = CStr(s_uid_3DAnalystControl)
                Dim uid_commandPrjExt As New UID
                uid_commandPrjExt.Value = CStr(s_uid_commandPrjExt)
                Dim uid_commandPrjExtProp As New UID
                uid_commandPrjExtProp.Value = CStr(s_uid_commandPrjExtProp)
                Dim uid_comboAnimateProp As New UID
                uid_comboAnimateProp.Value = CStr(s_uid_comboAnimateProp)
                Dim uid_comboPlayRate As New UID
                uid_comboPlayRate.Value = CStr(s_uid_comboPlayRate)
                Dim uid_unitControl_pre_and_after As New UID
                uid_unitControl_pre_and_after.Value = CStr(s_uid_unitControl_pre_and_after)
                Dim uid_unitControl_years As New UID
                uid_unitControl_years.Value = CStr(s_uid_unitControl_years)
                Dim uid_comboPlayRefresh As New UID
                uid_comboPlayRefresh.Value = CStr(s_uid_comboPlayRefresh)
                Dim uid_unitControl_months As New UID
                uid_unitControl_months.Value = CStr(s_uid_unitControl_months)


                ' Each removal is guarded by a Find, so items already absent are skipped. The list
                ' covers the items the other three commands insert (comboAnimateProp and
                ' commandPrjExtProp) and this command's own comboPlayRefresh.
                Dim m_commandItem As ESRI.ArcGIS.Framework.ICommandItem
                ' commandPrjExt is removed as well. selBox and selCircle use it as their anchor,
                ' so their OnClick finds no anchor after this click unless the item is put back.
                m_commandItem = m_toolbarActiveRaster.Find(uid_commandPrjExt, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_commandPrjExtProp, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_comboAnimateProp, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_comboPlayRate, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_unitControl_pre_and_after, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_unitControl_years, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                ' Deleting comboPlayRefresh before it is re-added below keeps the toolbar at one
                ' copy of it, no matter how often this command is clicked.
                m_commandItem = m_toolbarActiveRaster.Find(uid_comboPlayRefresh, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_unitControl_months, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If


                ' Redraws after the deletions, so they are visible even if the insertion step
                ' below throws.
                CType(m_toolbarActiveRaster, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

                Dim m_activeRasterToolbar As ESRI.ArcGIS.Framework.ICommandBar
                m_activeRasterToolbar = TryCast(m_toolbarActiveRaster.Find(uid_3DAnalystControl, False), ESRI.ArcGIS.Framework.ICommandBar)
                Dim m_comBarItem As ESRI.ArcGIS.Framework.ICommandItem
                ' The 3DAnalystControl item is the anchor, and this command never deletes it. If
                ' it is not on the toolbar, Find returns Nothing and reading Index throws into the
                ' catch, after the deletions have already happened.
                m_comBarItem = m_toolbarActiveRaster.Find(uid_3DAnalystControl, False)

                Dim dItemIdx As Int64
                dItemIdx = m_comBarItem.Index
                ' Adding at the anchor's index puts the new item where the anchor was and moves
                ' the anchor one place right. For example, an anchor at index 3 leaves
                ' comboPlayRefresh at 3 and the anchor at 4.
                m_toolbarActiveRaster.Add(uid_comboPlayRefresh, dItemIdx)

                Dim m_tool As ESRI.ArcGIS.Framework.ICommandItem
                ' Fetches the toolbar's item for the UID. If the add produced nothing, the method
                ' returns without changing the current tool or refreshing again.
                m_tool = m_toolbarActiveRaster.Find(uid_comboPlayRefresh, False)
                If m_tool Is Nothing Then
                    Exit Sub
                End If

                ' Group = True makes the item start a new group, so a separator is drawn before
                ' it.
                m_tool.Group = True
                ' Makes the inserted item the application's current tool.
                m_paraApplication.CurrentTool = m_tool

                ' Second redraw, so the inserted item and its separator appear.
                CType(m_toolbarActiveRaster, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

            End If

        Catch ex As Exception
            Dim msgtmp As Microsoft.VisualBasic.MsgBoxResult
            ' Err.Description carries the caught exception's text, followed by s_errorInLine and
            ' then lineNum.
            msgtmp = MsgBox(Err.Description + s_errorInLine + CStr(lineNum))
        End Try
    End Sub

End Class

''' <summary>
''' Same flow as s_regular, except that it inserts the comboAnimateProp item before the
''' 3DAnalystControl anchor.
''' </summary>
<ComClass(s_spline.ClassId, s_spline.InterfaceId, s_spline.EventsId), _
ProgId("RenveTia.s_spline")> _
Public NotInheritable Class s_spline
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs must differ from those of the other three commands, because each class registers
    ''' its own CLSID.
    ''' </summary>
    Public Const ClassId As String = "818ccd2f-7fcf-4dc7-ad3e-32101b143536"
    Public Const InterfaceId As String = "b4146b56-55d7-4c18-867f-d60510ee3a81"
    Public Const EventsId As String = "365f82f7-e11e-4254-a07d-cc92a6e79739"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary>
    ''' The attribute order differs from UnregisterFunction in s_regular, which does not change how
    ''' it is applied.
    ''' </summary>
    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' For this class the key is
        ' HKEY_CLASSES_ROOT\CLSID\{818ccd2f-7fcf-4dc7-ad3e-32101b143536}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        ' Same category code sequence as the other commands, so ArcMap groups all four together.
        MyBase.m_category = ChrW(87) & ChrW(101) & ChrW(110) & ChrW(103) & ChrW(101) & ChrW(69) 'localizable text 
        MyBase.m_caption = Char.ConvertFromUtf32(71288) & Char.ConvertFromUtf32(87056) & ChrW(26576) & ChrW(20540) & ChrW(19977) & ChrW(27425) & ChrW(26854) & ChrW(26354) & ChrW(32447) 'localizable text 
        MyBase.m_message = ChrW(28023) & ChrW(39029) & ChrW(26680) & ChrW(28216) & ChrW(80) & ChrW(97) & ChrW(110) & ChrW(28369) & ChrW(22260) & ChrW(31561) 'localizable text 
        MyBase.m_toolTip = ChrW(28023) & ChrW(39029) & ChrW(26680) & ChrW(28216) & ChrW(80) & ChrW(97) & ChrW(110) & ChrW(28369) & ChrW(22260) & ChrW(31561) 'localizable text 

        ' FourSplines must stay unique among the command names the host knows.
        MyBase.m_name = "FourSplines"              'unique command name

        MyBase.m_helpID = 1014
        m_checked = False
        m_bitmap = GeometryTools.ToolImages.draw_spline1
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        GeometryTools.LookupTables.startCheck()

        ' Same gate as in the other commands, so any change to the shared table that moves this
        ' sum off 28 disables all four at once.
        If (2 * GeometryTools.LookupTables.SymbolIndexes(5) + GeometryTools.LookupTables.SymbolIndexes(2) + GeometryTools.LookupTables.SymbolIndexes(9) + 2 * GeometryTools.LookupTables.SymbolIndexes(8)) <> 28 Then
            m_enabled = False
            Return          'Function won't execute if False
        End If

        ' With a null hook nothing is stored, and m_enabled keeps its value.
        If hook IsNot Nothing Then
            'Initialize the application object
            GeometryTools.AppState.hostApplication = CType(hook, IMxApplication)
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If

        End If
    End Sub

    Public Overrides Sub OnClick()
        ' As in s_regular, lineNum is never assigned, so error messages end with 0.
        Dim lineNum As System.Int64
        Try
            Dim m_paraApplication As ESRI.ArcGIS.Framework.IApplication
            m_paraApplication = CType(GeometryTools.AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
            Dim m_paraDocument As ESRI.ArcGIS.Framework.IDocument
            m_paraDocument = m_paraApplication.Document
            Dim m_toolbarActiveRaster As ESRI.ArcGIS.Framework.ICommandBar
            ' If this toolbar is absent, nothing below runs and no message is shown.
            m_toolbarActiveRaster = CType(m_paraDocument.CommandBars.Find(s_toolbarActiveRaster, False, False), ESRI.ArcGIS.Framework.ICommandBar)

            If Not (m_toolbarActiveRaster Is Nothing) Then
                '2 清理工具条	
                Dim uid_3DAnalystControl As New UID
                uid_3DAnalystControl.Value = CStr(s_uid_3DAnalystControl)
                Dim uid_commandPrjExt As New UID
                uid_commandPrjExt.Value = CStr(s_uid_commandPrjExt)
                Dim uid_commandPrjExtProp As New UID
                uid_commandPrjExtProp.Value = CStr(s_uid_commandPrjExtProp)
                Dim uid_comboAnimateProp As New UID
                uid_comboAnimateProp.Value = CStr(s_uid_comboAnimateProp)
                Dim uid_comboPlayRate As New UID
                uid_comboPlayRate.Value = CStr(s_uid_comboPlayRate)
                Dim uid_unitControl_pre_and_after As New UID
                uid_unitControl_pre_and_after.Value = CStr(s_uid_unitControl_pre_and_after)
                Dim uid_unitControl_years As New UID
                uid_unitControl_years.Value = CStr(s_uid_unitControl_years)
                Dim uid_comboPlayRefresh As New UID
                uid_comboPlayRefresh.Value = CStr(s_uid_comboPlayRefresh)
                Dim uid_unitControl_months As New UID
                uid_unitControl_months.Value = CStr(s_uid_unitControl_months)


                ' The deletion list matches s_regular's, so after this click comboPlayRefresh and
                ' commandPrjExt are gone.
                Dim m_commandItem As ESRI.ArcGIS.Framework.ICommandItem
                m_commandItem = m_toolbarActiveRaster.Find(uid_commandPrjExt, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_commandPrjExtProp, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                ' Removing comboAnimateProp before re-adding it leaves exactly the copy inserted
                ' below.
                m_commandItem = m_toolbarActiveRaster.Find(uid_comboAnimateProp, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_comboPlayRate, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_unitControl_pre_and_after, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_unitControl_years, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_comboPlayRefresh, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If

                m_commandItem = m_toolbarActiveRaster.Find(uid_unitControl_months, False)
                If Not (m_commandItem Is Nothing) Then
                    m_commandItem.Delete()
                End If


                ' Redraws so the deletions show even if the anchor lookup fails.
                CType(m_toolbarActiveRaster, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

                Dim m_activeRasterToolbar As ESRI.ArcGIS.Framework.ICommandBar
                m_activeRasterToolbar = TryCast(m_toolbarActiveRaster.Find(uid_3DAnalystControl, False), ESRI.ArcGIS.Framework.ICommandBar)
                Dim m_comBarItem As ESRI.ArcGIS.Framework.ICommandItem
                ' The anchor is 3DAnalystControl. If it is missing, the Index read throws into the
                ' catch.
                m_comBarItem = m_toolbarActiveRaster.Find(uid_3DAnalystControl, False)

                Dim dItemIdx As Int64
                dItemIdx = m_comBarItem.Index
                Dim m_icommandItem As ESRI.ArcGIS.Framework.ICommandItem
                ' Add returns the new item, but the code ignores that value and uses the Find
                ' result below.
                m_icommandItem = m_toolbarActiveRaster.Add(uid_comboAnimateProp, dItemIdx)

                Dim m_tool As ESRI.ArcGIS.Framework.ICommandItem
                ' If no item with this UID exists after the add, the method exits before the group
                ' and current-tool changes.
                m_tool = m_toolbarActiveRaster.Find(uid_comboAnimateProp, False)
                If m_tool Is Nothing Then
                    Exit Sub
                End If

                ' Starts a new group, so a separator precedes the inserted item.
                m_tool.Group = True
                ' The inserted item becomes the application's current tool.
                m_paraApplication.CurrentTool = m_tool

                CType(m_toolbarActiveRaster, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

            End If

        Catch ex As Exception
            Dim msgtmp As Microsoft.VisualBasic.MsgBoxResult
            ' Shows the exception text, s_errorInLine and 0.
            msgtmp = MsgBox(Err.Description + s_errorInLine + CStr(lineNum))
        End Try
    End Sub

End Class


''' <summary>
''' Inserts comboAnimateProp before the commandPrjExt item. Its shorter deletion list leaves
''' comboPlayRefresh, the years and months controls, and commandPrjExt on the toolbar.
''' </summary>
<ComClass(selBox.ClassId, selBox.InterfaceId, selBox.EventsId), _
ProgId("RenveTia.selBox")> _
Public NotInheritable Class selBox
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs are distinct from the other classes' and feed the ComClass attribute above.
    ''' </summary>
    Public Const ClassId As String = "09c11a94-d1cc-417c-9b5b-53e1ecef5d41"
    Public Const InterfaceId As String = "badb4a50-f758-4ce9-a6c1-ec6b150b9b41"
    Public Const EventsId As String = "1cc4b691-81f7-4c69-be93-00b9d470c9c2"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' For this class the key is
        ' HKEY_CLASSES_ROOT\CLSID\{09c11a94-d1cc-417c-9b5b-53e1ecef5d41}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        ' Shares the category code sequence with the other three commands.
        MyBase.m_category = ChrW(87) & ChrW(101) & ChrW(110) & ChrW(103) & ChrW(101) & ChrW(69) 'localizable text 
        ' The caption is a shorter code sequence than the two commands above.
        MyBase.m_caption = ChrW(31665) & ChrW(24418) & ChrW(21306) & ChrW(22495) 'localizable text 
        MyBase.m_message = ChrW(28023) & ChrW(39029) & ChrW(26680) & ChrW(28216) & ChrW(80) & ChrW(97) & ChrW(110) & ChrW(28369) & ChrW(22260) & ChrW(31561) 'localizable text 
        MyBase.m_toolTip = ChrW(28023) & ChrW(39029) & ChrW(26680) & ChrW(28216) & ChrW(80) & ChrW(97) & ChrW(110) & ChrW(28369) & ChrW(22260) & ChrW(31561) 'localizable text 

        MyBase.m_name = "SelBox"              'unique command name

        ' Help ID 1026 is shared with selCircle.
        MyBase.m_helpID = 1026
        m_checked = False
        m_bitmap = GeometryTools.ToolImages.select_by_rect
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        GeometryTools.LookupTables.startCheck()

        ' Same weighted-sum gate as the other commands, and it must evaluate to 28.
        If (2 * GeometryTools.LookupTables.SymbolIndexes(5) + GeometryTools.LookupTables.SymbolIndexes(2) + GeometryTools.LookupTables.SymbolIndexes(9) + 2 * GeometryTools.LookupTables.SymbolIndexes(8)) <> 28 Then
            m_enabled = False
            Return          'Function won't execute if False
        End If

        ' The early return has the same effect as the nested If in the other classes: with no hook
        ' nothing is stored and m_enabled keeps its value.
        If hook Is Nothing Then Return
        'Initialize the application object
        GeometryTools.AppState.hostApplication = CType(hook, IMxApplication)
        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If

    End Sub

    Public Overrides Sub OnClick()
        Dim lineNum As System.Int64
        Try
            ' lineNum is set to 1 and never changed, so any error box from this method reports 1.
            lineNum = 1

            Dim m_paraApplication As ESRI.ArcGIS.Framework.IApplication
            m_paraApplication = CType(GeometryTools.AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
            Dim m_paraDocument As ESRI.ArcGIS.Framework.IDocument
            m_paraDocument = m_paraApplication.Document

            Dim m_toolbarActiveRaster As ESRI.ArcGIS.Framework.ICommandBar

            m_toolbarActiveRaster = CType(m_paraDocument.CommandBars.Find(s_toolbarActiveRaster, False, False), ESRI.ArcGIS.Framework.ICommandBar)
            ' A missing toolbar ends the click quietly, before any UID is built.
            If m_toolbarActiveRaster Is Nothing Then
                Exit Sub
            End If

            ' Only five UIDs are needed here, because the anchor is commandPrjExt, not
            ' 3DAnalystControl.
            Dim uid_commandPrjExt As New UID
            uid_commandPrjExt.Value = CStr(s_uid_commandPrjExt)
            Dim uid_commandPrjExtProp As New UID
            uid_commandPrjExtProp.Value = CStr(s_uid_commandPrjExtProp)
            Dim uid_comboAnimateProp As New UID
            uid_comboAnimateProp.Value = CStr(s_uid_comboAnimateProp)
            Dim uid_comboPlayRate As New UID
            uid_comboPlayRate.Value = CStr(s_uid_comboPlayRate)
            Dim uid_unitControl_pre_and_after As New UID
            uid_unitControl_pre_and_after.Value = CStr(s_uid_unitControl_pre_and_after)

            Dim m_commandItem As ESRI.ArcGIS.Framework.ICommandItem
            ' commandPrjExt is not deleted, because it is the anchor the insertion below depends
            ' on.
            m_commandItem = m_toolbarActiveRaster.Find(uid_commandPrjExtProp, False)
            If Not (m_commandItem Is Nothing) Then
                m_commandItem.Delete()
            End If

            ' Removing comboAnimateProp before re-adding it keeps a single copy after each click.
            m_commandItem = m_toolbarActiveRaster.Find(uid_comboAnimateProp, False)
            If Not (m_commandItem Is Nothing) Then
                m_commandItem.Delete()
            End If

            m_commandItem = m_toolbarActiveRaster.Find(uid_comboPlayRate, False)
            If Not (m_commandItem Is Nothing) Then
                m_commandItem.Delete()
            End If

            m_commandItem = m_toolbarActiveRaster.Find(uid_unitControl_pre_and_after, False)
            If Not (m_commandItem Is Nothing) Then
                m_commandItem.Delete()
            End If


            ' Redraws so the deletions show even if the anchor lookup fails.
            CType(m_toolbarActiveRaster, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

            Dim m_activeRasterToolbar As ESRI.ArcGIS.Framework.ICommandBar
            m_activeRasterToolbar = TryCast(m_toolbarActiveRaster.Find(uid_commandPrjExt, False), ESRI.ArcGIS.Framework.ICommandBar)
            Dim m_comBarItem As ESRI.ArcGIS.Framework.ICommandItem
            ' The anchor is commandPrjExt. s_regular and s_spline delete it, so after either of
            ' them runs this Find returns Nothing and the Index read falls into the catch,
            ' reporting 1.
            m_comBarItem = m_toolbarActiveRaster.Find(uid_commandPrjExt, False)

            Dim dItemIdx As Int64
            dItemIdx = m_comBarItem.Index
            Dim m_icommandItem As ESRI.ArcGIS.Framework.ICommandItem
            ' The new item takes the anchor's index, which pushes commandPrjExt one place right.
            m_icommandItem = m_toolbarActiveRaster.Add(uid_comboAnimateProp, dItemIdx)


            Dim m_tool As ESRI.ArcGIS.Framework.ICommandItem
            ' Looks the item up again rather than using Add's return value. If the item is absent,
            ' the method exits.
            m_tool = m_toolbarActiveRaster.Find(uid_comboAnimateProp, False)
            If m_tool Is Nothing Then
                Exit Sub
            End If

            ' Starts a new group, so a separator is drawn before the inserted item.
            m_tool.Group = True
            m_paraApplication.CurrentTool = m_tool

            ' Final redraw shows the inserted item and its separator.
            CType(m_toolbarActiveRaster, ESRI.ArcGIS.Framework.ICommandItem).Refresh()
        Catch ex As Exception
            Dim msgtmp As Microsoft.VisualBasic.MsgBoxResult
            msgtmp = MsgBox(Err.Description + s_errorInLine + CStr(lineNum))
        End Try
    End Sub

End Class

''' <summary>
''' Same flow as selBox, except that it inserts commandPrjExtProp before the commandPrjExt item.
''' </summary>
<ComClass(selCircle.ClassId, selCircle.InterfaceId, selCircle.EventsId), _
ProgId("RenveTia.selCircle")> _
Public NotInheritable Class selCircle
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs must not repeat those of the other three commands.
    ''' </summary>
    Public Const ClassId As String = "7f15f3cd-aa85-440e-9066-1ea63012c3e9"
    Public Const InterfaceId As String = "7ccb4e9f-fefe-49bf-84ee-8ed90a4685b9"
    Public Const EventsId As String = "8eaa2632-2f76-4dcb-86ff-8eda7f1e5b26"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' For this class the key is
        ' HKEY_CLASSES_ROOT\CLSID\{7f15f3cd-aa85-440e-9066-1ea63012c3e9}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        MyBase.m_category = ChrW(87) & ChrW(101) & ChrW(110) & ChrW(103) & ChrW(101) & ChrW(69) 'localizable text 
        ' The caption differs from selBox's only in its third character code.
        MyBase.m_caption = ChrW(31665) & ChrW(24418) & ChrW(22278) & ChrW(22495) 'localizable text 
        MyBase.m_message = ChrW(28023) & ChrW(39029) & ChrW(26680) & ChrW(28216) & ChrW(80) & ChrW(97) & ChrW(110) & ChrW(28369) & ChrW(22260) & ChrW(31561) 'localizable text 
        MyBase.m_toolTip = ChrW(28023) & ChrW(39029) & ChrW(26680) & ChrW(28216) & ChrW(80) & ChrW(97) & ChrW(110) & ChrW(28369) & ChrW(22260) & ChrW(31561) 'localizable text 

        ' SelCircle must stay unique among the host's command names.
        MyBase.m_name = "SelCircle"              'unique command name

        ' Same help ID as selBox.
        MyBase.m_helpID = 1026
        m_checked = False
        m_bitmap = GeometryTools.ToolImages.select_by_circle
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        GeometryTools.LookupTables.startCheck()

        ' The shared gate again: the weighted sum of the four entries must be 28, or the command
        ' stays disabled.
        If (2 * GeometryTools.LookupTables.SymbolIndexes(5) + GeometryTools.LookupTables.SymbolIndexes(2) + GeometryTools.LookupTables.SymbolIndexes(9) + 2 * GeometryTools.LookupTables.SymbolIndexes(8)) <> 28 Then
            m_enabled = False
            Return          'Function won't execute if False
        End If
        ' With a null hook nothing is stored, and m_enabled keeps its value.
        If hook IsNot Nothing Then
            'Initialize the application object
            GeometryTools.AppState.hostApplication = CType(hook, IMxApplication)
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If

        End If
    End Sub


    Public Overrides Sub OnClick()
        Dim lineNum As System.Int64
        Try
            ' Fixed at 1, so any error box from this method reports 1.
            lineNum = 1

            Dim m_paraApplication As ESRI.ArcGIS.Framework.IApplication
            m_paraApplication = CType(GeometryTools.AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication)
            Dim m_paraDocument As ESRI.ArcGIS.Framework.IDocument
            m_paraDocument = m_paraApplication.Document

            Dim m_toolbarActiveRaster As ESRI.ArcGIS.Framework.ICommandBar

            m_toolbarActiveRaster = CType(m_paraDocument.CommandBars.Find(s_toolbarActiveRaster, False, False), ESRI.ArcGIS.Framework.ICommandBar)
            ' A missing toolbar ends the click silently.
            If m_toolbarActiveRaster Is Nothing Then
                Exit Sub
            End If

            Dim uid_commandPrjExt As New UID
            uid_commandPrjExt.Value = CStr(s_uid_commandPrjExt)
            Dim uid_commandPrjExtProp As New UID
            uid_commandPrjExtProp.Value = CStr(s_uid_commandPrjExtProp)
            Dim uid_comboAnimateProp As New UID
            uid_comboAnimateProp.Value = CStr(s_uid_comboAnimateProp)
            Dim uid_comboPlayRate As New UID
            uid_comboPlayRate.Value = CStr(s_uid_comboPlayRate)
            Dim uid_unitControl_pre_and_after As New UID
            uid_unitControl_pre_and_after.Value = CStr(s_uid_unitControl_pre_and_after)

            Dim m_commandItem As ESRI.ArcGIS.Framework.ICommandItem
            ' commandPrjExtProp is deleted first because it is the item re-added below, so one
            ' copy remains after each click.
            m_commandItem = m_toolbarActiveRaster.Find(uid_commandPrjExtProp, False)
            If Not (m_commandItem Is Nothing) Then
                m_commandItem.Delete()
            End If

            m_commandItem = m_toolbarActiveRaster.Find(uid_comboAnimateProp, False)
            If Not (m_commandItem Is Nothing) Then
                m_commandItem.Delete()
            End If

            m_commandItem = m_toolbarActiveRaster.Find(uid_comboPlayRate, False)
            If Not (m_commandItem Is Nothing) Then
                m_commandItem.Delete()
            End If

            m_commandItem = m_toolbarActiveRaster.Find(uid_unitControl_pre_and_after, False)
            If Not (m_commandItem Is Nothing) Then
                m_commandItem.Delete()
            End If


            ' Redraws so the deletions show even if the later steps throw.
            CType(m_toolbarActiveRaster, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

            Dim m_activeRasterToolbar As ESRI.ArcGIS.Framework.ICommandBar
            m_activeRasterToolbar = TryCast(m_toolbarActiveRaster.Find(uid_commandPrjExt, False), ESRI.ArcGIS.Framework.ICommandBar)
            Dim m_comBarItem As ESRI.ArcGIS.Framework.ICommandItem
            ' The anchor is commandPrjExt. If s_regular or s_spline removed it, reading Index
            ' throws into the catch.
            m_comBarItem = m_toolbarActiveRaster.Find(uid_commandPrjExt, False)

            Dim dItemIdx As Int64
            dItemIdx = m_comBarItem.Index
            ' Add's return value is discarded, and the item is fetched with Find below.
            m_toolbarActiveRaster.Add(uid_commandPrjExtProp, dItemIdx)


            Dim m_tool As ESRI.ArcGIS.Framework.ICommandItem
            ' If the item cannot be found after the add, the method exits before changing the
            ' current tool.
            m_tool = m_toolbarActiveRaster.Find(uid_commandPrjExtProp, False)
            If m_tool Is Nothing Then
                Exit Sub
            End If

            ' Starts a new group with a separator before the item.
            m_tool.Group = True
            ' The inserted item becomes the application's current tool.
            m_paraApplication.CurrentTool = m_tool

            CType(m_toolbarActiveRaster, ESRI.ArcGIS.Framework.ICommandItem).Refresh()
        Catch ex As Exception
            ' The message box result is not kept here. The text is the exception description,
            ' s_errorInLine, then 1.
            MsgBox(Err.Description + s_errorInLine + CStr(lineNum))
        End Try
    End Sub

End Class

End Namespace
