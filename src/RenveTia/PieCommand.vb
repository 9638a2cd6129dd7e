' Adds an ArcMap command that rebuilds part of the editor toolbar so that its own button becomes
' the one circle-segment tool shown, then makes it the active tool. The COM hooks add the class to
' the ArcMap command category under its ClassId. The constructor sets the caption, tooltip, help
' ID and icon. OnCreate enables the command only when a weighted sum of four
' LookupTables.SymbolIndexes entries equals 28 and the hook is an IMxApplication. OnCreate also
' stores the hook in the shared AppState.hostApplication, which OnClick reads, so OnClick relies
' on OnCreate having run first.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports GeometryTools

Namespace RenveTia
''' <summary>
''' The ClassId given here is the same GUID that OnClick assigns to Circle_Segment, so a click
''' removes this command's own button and adds it back.
''' </summary>
<ComClass(PieCommand.ClassId, PieCommand.InterfaceId, PieCommand.EventsId), _
 ProgId("RenveTia.s_pie")> _
Public NotInheritable Class PieCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "Class Factory Component Registration "

    ''' <summary>
    ''' Runs when the assembly is registered for COM and only passes the type on to the category
    ''' registration below.
    ''' </summary>
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces in the format string are literal braces, so a GUID g becomes
        ' HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Adding the key to the MxCommands category is what makes ArcMap list the class as a
        ' command.
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' The key is built the same way as in registration, so unregistering removes exactly the
        ' entry that registration added.
        MxCommands.Unregister(regKey)
    End Sub
#End Region

#Region "ESRI Registration and Component Registration Information Section"
    Public Const InterfaceId As String = "6734a199-4a89-4ecc-8c7f-25b5386b0890"
    Public Const EventsId As String = "252decf2-deb8-429d-8bd1-95206c25e30c"
    ''' <summary>
    ''' Must stay equal to the Circle_Segment UID in OnClick, compared without regard to case, or
    ''' OnClick would place some other command on the bar instead of this one.
    ''' </summary>
    Public Const ClassId As String = "5bcc3fc1-6ed6-40dc-a5b0-9c982ecfcab6"

#End Region


#Region "ESRI Base Command Members"
    Public Sub New()
        MyBase.New()

        m_category = VelriVan.csVelriVan ' localizable text 
        m_caption = VelriVan.s_pie_cap1  ' localizable text
        m_message = VelriVan.s_pie_bar1 ' localizable text
        m_toolTip = VelriVan.s_pie_bar1 ' localizable text

        m_name = VelriVan.s_pie_name  'fully qualified name

        ' Help context ID; the sibling commands use 1015 and 1016.
        m_helpID = 1090

        m_checked = False

        m_bitmap = ToolImages.circ_segment ' resource ID of this icon 
    End Sub

' OnCreate method
Public Overrides Sub OnCreate(ByVal hook As System.Object)
        ' CheckAppState is called before any SymbolIndexes entry is read, and that order is kept
        ' in all three commands.
        LookupTables.CheckAppState()

        ' Entries 5 and 8 count twice and entries 2 and 9 once. For example, values 5, 6, 4 and 4
        ' at indexes 5, 2, 9 and 8 give 10 + 6 + 4 + 8 = 28 and pass. Any other sum disables the
        ' command.
        Dim stateCode As Integer = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
        ' When the code matches but hook is Nothing, this method does not assign m_enabled, so it
        ' keeps whatever value it already had.
        If stateCode = 28 Then
            ' e.g. save the hook object and do some initialization here
            If (hook IsNot Nothing) Then
                ' The hook is stored in the shared AppState before its type is tested, and the
                ' OnClick of every circle command reads it from there.
                AppState.hostApplication = DirectCast(hook, IMxApplication)
                If TypeOf hook Is IMxApplication Then
                    m_enabled = True
                Else
                    m_enabled = False
                    Exit Sub
                End If
            End If
        Else
            m_enabled = False
        End If
End Sub

    'ESRI command click
    Public Overrides Sub OnClick()
        Dim errCode As Long
        Try
            Dim deleted As Long
            Dim m_pCommandBar, pCmdBar As ICommandBar
            Dim pCmdItem As ICommandItem
            Dim newUID As New ESRI.ArcGIS.esriSystem.UID
            Dim pDocument As IDocument
            Dim pApp As IApplication
            ' Reads the host that OnCreate stored. The cast to IApplication gives access to
            ' Document and CurrentTool.
            pApp = CType(AppState.hostApplication, IApplication)
            pDocument = pApp.Document()
            ' Exits quietly when the editor toolbar named by VelriVan.Editor_Toolbar is not loaded.
            m_pCommandBar = CType(pDocument.CommandBars.Find(VelriVan.Editor_Toolbar), ICommandBar)
            If m_pCommandBar Is Nothing Then Exit Sub

            'uids of commands
            Dim updates, newfeature, delete, Split, Circle, Circle_Donut, Circle_Segment, TrimDangleEnd, Add_Vertex As New UID
            ' The UIDs select toolbar items by command identity. Circle, Circle_Donut and
            ' Circle_Segment match the ClassIds of s_circle, s_donut and this class.
            updates.Value = "{DB617AFB-C10D-11D2-9D86-0008C7F3F2AC}"
            newfeature.Value = "{05588578-CCD7-4F2A-A51F-3C9A93B3C9BA}"
            delete.Value = "{47F1EDCD-0300-46FF-AD52-D37F68D46472}"
            Split.Value = "{EAD486D5-66C0-482E-9B04-B852C883DFA1}"
            Circle.Value = "{9C1AFF5C-0A66-45B7-A144-47C184676375}"
            Circle_Donut.Value = "{9B1171DA-628C-495E-A034-789C9947157F}"
            Circle_Segment.Value = "{5BCC3FC1-6ED6-40DC-A5B0-9C982ECFCAB6}"
            TrimDangleEnd.Value = "{B3764802-AE29-4316-A076-F46AD20A97A7}"
            Add_Vertex.Value = "{21669986-52FD-4CCB-8CB4-1E996CBF09C5}"
            ' Exits before any tool is deleted when the updates anchor is not on the toolbar.
            If m_pCommandBar.Find(updates) Is Nothing Then Exit Sub
            'delete default polygon commands from toolbar
            pCmdItem = m_pCommandBar.Find(newfeature)
            ' Each of the eight tools is deleted only if it is found, so a bar missing some of
            ' them is handled. The list includes this command's own button, which is added back
            ' below.
            If pCmdItem IsNot Nothing Then pCmdItem.Delete()
            pCmdItem = m_pCommandBar.Find(delete)
            If pCmdItem IsNot Nothing Then pCmdItem.Delete()
            pCmdItem = m_pCommandBar.Find(Split)
            If pCmdItem IsNot Nothing Then pCmdItem.Delete()
            pCmdItem = m_pCommandBar.Find(Circle)
            If pCmdItem IsNot Nothing Then pCmdItem.Delete()
            pCmdItem = m_pCommandBar.Find(Circle_Donut)
            If pCmdItem IsNot Nothing Then pCmdItem.Delete()
            pCmdItem = m_pCommandBar.Find(Circle_Segment)
            If pCmdItem IsNot Nothing Then pCmdItem.Delete()
            pCmdItem = m_pCommandBar.Find(TrimDangleEnd)
            If pCmdItem IsNot Nothing Then pCmdItem.Delete()
            pCmdItem = m_pCommandBar.Find(Add_Vertex)
            If pCmdItem IsNot Nothing Then pCmdItem.Delete()

            ' The bar is refreshed once, after all the deletions, rather than after each one.
            m_pCommandBar.Refresh()

            'get existing editor toolbar
            pCmdBar = TryCast(m_pCommandBar.Find(updates), ICommandBar)

            'add circle- segment to toolbar
            Dim pctmItem = m_pCommandBar.Find(updates)
            ' The index is read after all deletions, so it counts only the items that remain.
            ' updates was confirmed present before the deletions.
            deleted = pctmItem.Index
            ' The button is inserted at the index updates holds now. For example, if updates was
            ' at index 6 with two deleted tools before it, Index reads 4 and the button goes in at
            ' 4.
            m_pCommandBar.Add(Circle_Segment, deleted)

            'find cmd
            pCmdItem = m_pCommandBar.Find(Circle_Segment)


            'check found item
            If pCmdItem Is Nothing Then Exit Sub

            'set command as group item
            pCmdItem.Group = True

            'set as current tool
            pApp.CurrentTool = pCmdItem

            ' Setting Group to True above makes the button start a group, and CurrentTool makes it
            ' the active tool. This last refresh then shows the rebuilt bar.
            m_pCommandBar.Refresh()

            ' Leaving here skips the Catch, so the message box appears only when an earlier step
            ' raised an exception.
            Exit Sub

        Catch ex As Exception
            ' The message joins Err.Description, VelriVan.co_newfeature_err and errCode. This
            ' method never assigns errCode, so the message shows 0 after it.
            MsgBox(Err.Description & VelriVan.co_newfeature_err & errCode)
        End Try

    End Sub

#End Region
End Class
End Namespace
