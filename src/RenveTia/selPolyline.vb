' Provides an ArcMap command that, when clicked, places the line-selection tool on the
' ETGTToolsMenu bar and activates it. OnCreate gates the command on a sum of LookupTables values
' and, if it passes, stores the host in the shared AppState. OnClick reads that host, clears
' earlier copies of four RenveTia tools from the bar, and inserts this command at EndSketch's
' position. It then groups the item and sets it as the current tool. The counter d records how far
' the click got, so a failure message shows the failing stage.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports GeometryTools


Namespace RenveTia
'''  Summary of selPolyline.
<ComClass(selPolyline.ClassId, selPolyline.InterfaceId, selPolyline.EventsId), _
 ProgId("RenveTia.selPolyline")> _
Public NotInheritable Class selPolyline


    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' COM identity of this command. ClassId also yields the registry key below, so it must not
    ''' change after registration.
    ''' </summary>
    Public Const ClassId As String = "0024f68c-deff-405f-9ab4-ec1f56ca0479"
    Public Const InterfaceId As String = "78bcc630-ed81-401b-bfdd-368c3c29170a"
    Public Const EventsId As String = "bab4b26f-2f0d-4866-8f16-430e8e0266d6"
#End Region

#Region "Component Category Registration"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registration 
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registration 
        ArcGISCategoryUnregistration(registerType)

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Files the class as an ArcMap command, which lets OnClick add it to a bar by ProgID.
        MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region

    Public Sub New()

        ' Caption, message, tooltip, name, help ID and bitmap are what ArcMap displays for the
        ' command. The message and tooltip text match the polygon command, while m_name is
        ' ETSelobjects.
        MyBase.m_category = "ETTools" 'localizable text 
        MyBase.m_caption = "Selection Lineaire" 'localizable text 
        MyBase.m_message = "Selection polygonale d'elements sur le document"
        MyBase.m_toolTip = "Selection polygonale d'elements sur le document"
        MyBase.m_name = "ETSelobjects" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        MyBase.m_helpID = 1026
        MyBase.m_checked = False
        MyBase.m_bitmap = ToolImages.select_by_line
    End Sub


    Public Overrides Sub OnCreate(ByVal hook As Object)
        Dim CR_nn As Integer
        ' MachineCode runs before SymbolIndexes is read.
        LookupTables.MachineCode()
        ' Entries 5 and 8 count double. For example, 4 at index 5, 10 at index 2, 6 at index 9 and
        ' 2 at index 8 give 8 + 10 + 6 + 4 = 28.
        CR_nn = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
        Select Case CR_nn
            Case 28

            ' A sum other than 28 disables the command and returns at once, leaving the shared
            ' host untouched.
            Case Else : m_enabled = False : Exit Sub
        End Select
        If Not hook Is Nothing Then

            ' Shared with the other RenveTia commands. OnClick reads this value back, so an
            ' earlier successful OnCreate is needed.
            AppState.hostApplication = CType(hook, IMxApplication)
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If

        End If

    End Sub

    Public Overrides Sub OnClick()
        Dim d As Long
        Dim theMxDoc As ESRI.ArcGIS.Framework.IDocument
        Dim uid_outils As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
        Dim tbr_cc As ESRI.ArcGIS.Framework.ICommandBar
        Try
            d = 1
            Dim cmd_item As ESRI.ArcGIS.Framework.ICommandItem
            Dim toolbar_cc As ESRI.ArcGIS.Framework.ICommandBar
            Dim toolbar_cc_item As ESRI.ArcGIS.Framework.ICommandItem
            Dim pApp As IApplication
            Dim cmd_cc_selliguid, cmd_cc_selplyguid, cmd_cc_selpntguid, cmd_addsketguid, cmd_cc_cutplysguid As UID
            Dim cmd_item_cc_selliny As ESRI.ArcGIS.Framework.ICommandItem

            pApp = CType(AppState.hostApplication, IApplication)
            theMxDoc = pApp.Document

            ' Without a bar named ETGTToolsMenu in the document, the click ends here with no
            ' change.
            tbr_cc = theMxDoc.CommandBars.Find("ETGTToolsMenu", False, False)
            If tbr_cc Is Nothing Then Exit Sub

            cmd_addsketguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_addsketguid.Value = "RenveTia.EndSketch" 'guid self str (classID PIA)

            cmd_cc_cutplysguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_cutplysguid.Value = "RenveTia.PolygonesCut" 'guid self str (classID PIA)

            cmd_cc_selpntguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_selpntguid.Value = "RenveTia.selpoint" 'guid self str (classID PIA)

            cmd_cc_selliguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            ' ProgID of this class. It is used both to remove an old copy and to add the new one.
            cmd_cc_selliguid.Value = "RenveTia.selPolyline" 'guid self str (classID PIA)

            cmd_cc_selplyguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_selplyguid.Value = "RenveTia.selPolygon" 'guid self str (classID PIA)


            'suppression des outils RenveTia presents le cas echeant
            cmd_item = tbr_cc.Find(cmd_cc_cutplysguid, False)
            ' Each tool present on the bar is deleted, this one included, so clicking again never
            ' leaves two copies. EndSketch is kept to serve as the insertion anchor.
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_selpntguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_selliguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_selplyguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()


            ' Redraws the bar after the deletions and before the insertion.
            CType(tbr_cc, ICommandItem).Refresh()

            Dim cmd_item_cc_selply As ESRI.ArcGIS.Framework.ICommandItem

            Dim toolbarItem As Long

            toolbar_cc = TryCast(tbr_cc.Find(cmd_addsketguid, False), ICommandBar)

            toolbar_cc_item = tbr_cc.Find(cmd_addsketguid, False)

            ' Reads the position of EndSketch. If EndSketch is missing, toolbar_cc_item is Nothing
            ' and this raises with d still 1.
            toolbarItem = toolbar_cc_item.Index

            ' d is advanced before Add and before the lookup, so the error text ends in 1 up to
            ' reading the anchor index, 2 if Add failed, and 3 if the lookup failed.
            d = 2
            ' Inserting at EndSketch's index puts the new button in EndSketch's place on the bar.
            cmd_item_cc_selliny = tbr_cc.Add(cmd_cc_selliguid, toolbarItem)
            d = 3
            cmd_item_cc_selply = tbr_cc.Find(cmd_cc_selliguid, False)

            ' If the new item cannot be found, the click stops without selecting a tool. The tools
            ' deleted above stay deleted.
            If cmd_item_cc_selply Is Nothing Then Exit Sub


            ' Marks the item as starting a group on the bar.
            cmd_item_cc_selply.Group = True

            ' Makes the inserted button ArcMap's active tool.
            pApp.CurrentTool = cmd_item_cc_selply


            CType(tbr_cc, ICommandItem).Refresh()


        Catch ex As Exception

            ' Reports the exception text with the stage marker d. Earlier deletions are not
            ' undone.
            Dim a1 As MsgBoxResult = MsgBox(Err.Description & " " & d)

        End Try

    End Sub

End Class
End Namespace
