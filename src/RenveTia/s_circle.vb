' Adds an ArcMap command for drawing circles that, when clicked, clears the circle and polygon
' tools from the editor toolbar and adds back only its own button, which it then makes the current
' tool. Registration puts the class into the ArcMap command category. The constructor fills the
' display text, help ID and icon. OnCreate enables the command only when four weighted
' LookupTables.SymbolIndexes entries sum to 28 and the hook is an IMxApplication. It also writes
' the hook into the shared AppState.hostApplication, which OnClick later casts to IApplication.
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
''' ClassId is the GUID that OnClick uses for Circle, so the command removes its own button and adds
''' it back.
''' </summary>
<ComClass(s_circle.ClassId, s_circle.InterfaceId, s_circle.EventsId), _
 ProgId("RenveTia.s_circle")> _
Public NotInheritable Class s_circle
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "Class Factory Component Registration "

    ''' <summary>
    ''' Invoked during COM registration of the assembly. It delegates to the ArcGIS category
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
        ' The triple braces give a key such as HKEY_CLASSES_ROOT\CLSID\{guid}, with the braces
        ' taken literally.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Puts the class into the MxCommands category so that ArcMap lists it among its commands.
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Uses the same key format as registration, so the category entry that registration added
        ' is removed.
        MxCommands.Unregister(regKey)
    End Sub
#End Region

#Region "ESRI Registration and Component Registration Information Section"
    Public Const InterfaceId As String = "f77b0fbc-2459-4611-9a1f-9d2e489d5fda"
    Public Const EventsId As String = "60243422-280d-439a-aa48-5555e14097aa"
    ''' <summary>
    ''' Must match the Circle UID in OnClick, compared without regard to case, for the click to
    ''' restore this command's own button.
    ''' </summary>
    Public Const ClassId As String = "9c1aff5c-0a66-45b7-a144-47c184676375"

#End Region

    Public Sub New()
        MyBase.New()

        m_category = VelriVan.csVelriVan ' localizable text 
        m_caption = VelriVan.s_circle_cap1  ' localizable text
        m_message = VelriVan.s_circle_bar1 ' localizable text
        m_toolTip = VelriVan.s_circle_bar1 ' localizable text

        m_name = VelriVan.s_circle_name  'fully qualified name

        ' Help context ID, distinct from the 1090 and 1016 that the sibling commands use.
        m_helpID = 1015

        m_checked = False

        m_bitmap = ToolImages.circle_poly1
    End Sub


    'OnCreate method
    Public Overrides Sub OnCreate(ByVal hook As System.Object)
        ' Called before the indexes are read.
        LookupTables.CheckAppState()

        ' The sum weights entries 5 and 8 by two. For example, values 3, 8, 6 and 5 at indexes 5,
        ' 2, 9 and 8 give 6 + 8 + 6 + 10 = 28 and enable the command. A sum of 27 or 29 disables
        ' it.
        Dim stateCode As Integer = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
        If stateCode = 28 Then
            ' With a matching code and a null hook, nothing is stored and m_enabled is left
            ' unchanged.
            If (hook IsNot Nothing) Then
                ' The hook is saved in the shared AppState before the type test. That field is the
                ' only way OnClick reaches the application.
                AppState.hostApplication = CType(hook, IMxApplication)
                ' Only an IMxApplication hook enables the command. Any other hook disables it.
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

            ' Uses the application saved by OnCreate to reach the document's command bars.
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
            ' The three circle UIDs equal the ClassIds of this class, s_donut and PieCommand.
            Circle.Value = "{9C1AFF5C-0A66-45B7-A144-47C184676375}"
            Circle_Donut.Value = "{9B1171DA-628C-495E-A034-789C9947157F}"
            Circle_Segment.Value = "{5BCC3FC1-6ED6-40DC-A5B0-9C982ECFCAB6}"
            TrimDangleEnd.Value = "{B3764802-AE29-4316-A076-F46AD20A97A7}"
            Add_Vertex.Value = "{21669986-52FD-4CCB-8CB4-1E996CBF09C5}"
            ' Exits before any tool is deleted when the updates anchor is not on the toolbar.
            If m_pCommandBar.Find(updates) Is Nothing Then Exit Sub
            'delete default polygon commands from toolbar
            pCmdItem = m_pCommandBar.Find(newfeature)
            ' Each delete is guarded by a Find, so tools that are absent are skipped. Deleting
            ' Circle also removes any earlier copy of this button.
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

            ' One refresh follows the eight guarded deletions.
            m_pCommandBar.Refresh()

            'get existing editor toolbar
            pCmdBar = TryCast(m_pCommandBar.Find(updates), ICommandBar)

            'add circle to toolbar
            Dim pctmItem = m_pCommandBar.Find(updates)
            ' The anchor index is read after the deletions. updates was confirmed present before
            ' the deletions.
            deleted = pctmItem.Index
            ' The button takes the index updates holds after the deletions. For example, if
            ' updates was at index 5 with one deleted tool before it, Index reads 4 and Circle is
            ' added at 4.
            m_pCommandBar.Add(Circle, deleted)

            'find cmd
            pCmdItem = m_pCommandBar.Find(Circle)

            'check found item
            If pCmdItem Is Nothing Then Exit Sub

            'set command as group item
            pCmdItem.Group = True

            'set as current tool
            pApp.CurrentTool = pCmdItem

            ' The button was marked as a group start and made the current tool above. This refresh
            ' shows the final layout.
            m_pCommandBar.Refresh()

            ' Returning here keeps the Catch block from running on success.
            Exit Sub

        Catch ex As Exception
            ' Reached from any exception in the steps above. The message ends with errCode, which
            ' nothing in this method sets.
            MsgBox(Err.Description & VelriVan.co_newfeature_err & errCode)
        End Try
    End Sub

End Class
End Namespace
