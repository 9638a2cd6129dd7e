' Adds an ArcMap command for drawing donut-shaped circles that, when clicked, strips the editor
' toolbar of a fixed set of editing and circle tools and adds back only its own button as the
' active tool. COM registration lists the class in the ArcMap command category, and the
' constructor sets its text, help ID and icon. OnCreate gates enabling on a weighted sum of four
' LookupTables.SymbolIndexes entries equalling 28 and on an IMxApplication hook. It stores that
' hook in the shared AppState.hostApplication, which OnClick then uses to reach the document and
' set CurrentTool.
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
''' ClassId is also the Circle_Donut UID used in OnClick, so a click deletes this command's button
''' and adds it back.
''' </summary>
<ComClass(s_donut.ClassId, s_donut.InterfaceId, s_donut.EventsId), _
 ProgId("RenveTia.s_donut")> _
Public NotInheritable Class s_donut 
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "Class Factory Component Registration "

    ''' <summary>
    ''' Runs when the assembly is registered for COM and forwards the type to the category
    ''' registration.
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
        ' Doubled braces are literal in String.Format, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{guid}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registering under MxCommands is what makes ArcMap offer the class as a command.
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Uses the same key format, so unregistration removes the registration made above.
        MxCommands.Unregister(regKey)
    End Sub
#End Region

#Region "ESRI Registration and Component Registration Information Section"
    Public Const InterfaceId As String = "9d908076-174a-4625-aa72-c75c3b420555"
    Public Const EventsId As String = "440ad6f1-ec30-47de-b8d0-267952282603"
    ''' <summary>
    ''' Has to stay equal to the Circle_Donut UID in OnClick, compared without regard to case, or a
    ''' click would add another command's button.
    ''' </summary>
    Public Const ClassId As String = "9b1171da-628c-495e-a034-789c9947157f"

#End Region

#Region "ESRI Base Command Members"
    Public Sub New()
        MyBase.New()

        m_category = VelriVan.csVelriVan ' localizable text 
        m_caption = VelriVan.s_donut_cap1  ' localizable text
        m_message = VelriVan.s_donut_bar1  ' localizable text
        m_toolTip = VelriVan.s_donut_bar1 ' localizable text

        m_name = VelriVan.s_donut_name  'fully qualified name

        ' Help context ID; the sibling commands use 1015 and 1090.
        m_helpID = 1016

        m_checked = False 

        m_bitmap = ToolImages.circle_donut1 
    End Sub

'OnCreate method
Public Overrides Sub OnCreate(ByVal hook As System.Object)
        ' Runs before SymbolIndexes is read, in the same order as in the sibling commands.
        LookupTables.CheckAppState()

        ' Entries 5 and 8 are doubled. For example, values 4, 7, 7 and 3 at indexes 5, 2, 9 and 8
        ' give 8 + 7 + 7 + 6 = 28, which passes.
        Dim stateCode As Integer = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
        ' With a matching code and a null hook, the method returns before storing anything and
        ' leaves m_enabled unchanged.
        If stateCode = 28 Then
            ' e.g. save the hook object and do some initialization here
            If (hook Is Nothing) Then Exit Sub
            ' The hook goes into the shared AppState before the type test, and OnClick reads it
            ' back from there.
            AppState.hostApplication = DirectCast(hook, IMxApplication)
            ' An IMxApplication hook enables the command and returns at once, skipping the disable
            ' below.
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
                Exit Sub
            End If
            ' Reached only when the hook is not an IMxApplication.
            m_enabled = False
        Else
            ' A code other than 28 disables the command without storing the hook.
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
            ' Depends on OnCreate having stored the host, since this is the only source of the
            ' application used here.
            pApp = CType(AppState.hostApplication, IApplication)
            pDocument = pApp.Document()
            m_pCommandBar = CType(pDocument.CommandBars.Find(VelriVan.Editor_Toolbar), ICommandBar)
            If m_pCommandBar Is Nothing Then Exit Sub


            'uids of commands
            Dim updates, newfeature, delete, Split, Circle, Circle_Donut, Circle_Segment, TrimDangleEnd, Add_Vertex As New UID
            updates.Value = "{DB617AFB-C10D-11D2-9D86-0008C7F3F2AC}"
            newfeature.Value = "{05588578-CCD7-4F2A-A51F-3C9A93B3C9BA}"
            delete.Value = "{47F1EDCD-0300-46FF-AD52-D37F68D46472}"
            Split.Value = "{EAD486D5-66C0-482E-9B04-B852C883DFA1}"
            Circle.Value = "{9C1AFF5C-0A66-45B7-A144-47C184676375}"
            ' Circle, Circle_Donut and Circle_Segment equal the ClassIds of s_circle, this class
            ' and PieCommand.
            Circle_Donut.Value = "{9B1171DA-628C-495E-A034-789C9947157F}"
            Circle_Segment.Value = "{5BCC3FC1-6ED6-40DC-A5B0-9C982ECFCAB6}"
            TrimDangleEnd.Value = "{B3764802-AE29-4316-A076-F46AD20A97A7}"
            Add_Vertex.Value = "{21669986-52FD-4CCB-8CB4-1E996CBF09C5}"
            ' Exits before any tool is deleted when the updates anchor is not on the toolbar.
            If m_pCommandBar.Find(updates) Is Nothing Then Exit Sub
            'delete default polygon commands from toolbar
            pCmdItem = m_pCommandBar.Find(newfeature)
            ' Every delete is guarded by its own Find, so tools that are missing are skipped.
            ' Circle_Donut is among them, which clears any earlier copy of this button.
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

            ' The bar is refreshed once, after all eight guarded deletions.
            m_pCommandBar.Refresh()

            'get existing editor toolbar
            pCmdBar = TryCast(m_pCommandBar.Find(updates), ICommandBar)
            'add circle donut to toolbar
            Dim pctmItem = m_pCommandBar.Find(updates)
            ' The index is taken after the deletions. updates was confirmed present before the
            ' deletions.
            deleted = pctmItem.Index
            ' The donut button is inserted at the index updates now holds. For example, if updates
            ' was at index 7 with three deleted tools before it, Index reads 4 and the button goes
            ' in at 4.
            m_pCommandBar.Add(Circle_Donut, deleted)

            'find cmd
            pCmdItem = m_pCommandBar.Find(Circle_Donut)


            'check found item
            If pCmdItem Is Nothing Then Exit Sub

            'set command as group item
            pCmdItem.Group = True

            'set as current tool
            pApp.CurrentTool = pCmdItem

            ' The button was made a group start and the current tool above. This refresh shows the
            ' result.
            m_pCommandBar.Refresh()

            ' Ends the normal path so the Catch message is shown only after an exception.
            Exit Sub

        Catch ex As Exception
            ' Shows the error text, VelriVan.co_newfeature_err and errCode, which is 0.
            MsgBox(Err.Description & VelriVan.co_newfeature_err & errCode)
        End Try

    End Sub

#End Region

End Class
End Namespace
