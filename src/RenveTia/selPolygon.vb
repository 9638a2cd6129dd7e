' Provides an ArcMap command that, when clicked, places the polygon-selection tool on the
' ETGTToolsMenu command bar and makes it the active tool. OnCreate first runs a check on values
' from LookupTables. Only if it passes does it store the host application in the shared AppState,
' which OnClick reads back as IApplication. OnClick removes any earlier copies of four RenveTia
' tools from the bar, reinserts this one at the position of the EndSketch item, marks it as
' starting a group and selects it. Any failure during the click is reported in a message box with
' the marker d.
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
'''  Summary of selPolygon.
<ComClass(selPolygon.ClassId, selPolygon.InterfaceId, selPolygon.EventsId), _
 ProgId("RenveTia.selPolygon")> _
Public NotInheritable Class selPolygon
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "5db5ba64-790f-48dd-88fc-ac33b8207450"
    Public Const InterfaceId As String = "c4bf9580-dac9-4229-b480-7523833dcaca"
    Public Const EventsId As String = "4fb60372-f0b1-41e2-9012-05426bc1e0f0"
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
        ' MxCommands registers the class as an ArcMap command, so OnClick can later add it to a
        ' bar by its ProgID.
        MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region

    Public Sub New()

        ' These base-class fields give ArcMap the category, caption, status-bar message, tooltip,
        ' internal name, help ID and icon it shows for the command. m_name is the identifier, not
        ' display text.
        MyBase.m_category = "ETTools" 'localizable text 
        MyBase.m_caption = "Selection Polygonale" 'localizable text 
        MyBase.m_message = "Selection polygonale d'elements sur le document"
        MyBase.m_toolTip = "Selection polygonale d'elements sur le document"
        MyBase.m_name = "ETSelPolyg" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        MyBase.m_helpID = 1026
        MyBase.m_checked = False
        MyBase.m_bitmap = ToolImages.select_by_polygon
    End Sub


    Public Overrides Sub OnCreate(ByVal hook As Object)

        Dim CR_nn As Integer
        ' MachineCode is called first, ahead of any read of SymbolIndexes.
        LookupTables.MachineCode()
        ' Entries 5 and 8 are weighted twice and entries 2 and 9 once. For example, values 4, 10,
        ' 6 and 2 at indexes 5, 2, 9 and 8 give 8 + 10 + 6 + 4 = 28, which passes.
        CR_nn = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
        Select Case CR_nn
            Case 28

            ' Any other sum disables the command and returns before the host is stored, so
            ' AppState.hostApplication keeps whatever value it already had.
            Case Else : m_enabled = False : Exit Sub
        End Select

        If Not hook Is Nothing Then

            ' The host is kept in shared state rather than in a field. OnClick depends on this
            ' assignment, and selPolyline and smootBezier write the same shared value.
            AppState.hostApplication = CType(hook, IMxApplication)

            'Disable if it is not ArcMap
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
            Dim item_index As Long
            Dim pApp As IApplication
            Dim cmd_cc_selliguid, cmd_cc_selplyguid, cmd_cc_selpntguid, cmd_addsketguid, cmd_cc_cutplysguid As UID
            Dim cmd_item_added As ESRI.ArcGIS.Framework.ICommandItem
            Dim cmd_item_cc_selplyg As ESRI.ArcGIS.Framework.ICommandItem


            pApp = CType(AppState.hostApplication, IApplication)
            theMxDoc = pApp.Document

            ' The bar is looked up by name among the document's command bars. When it is absent,
            ' the click does nothing at all.
            tbr_cc = theMxDoc.CommandBars.Find("ETGTToolsMenu", False, False)
            If tbr_cc Is Nothing Then Exit Sub


            cmd_addsketguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            ' UIDs are filled with ProgIDs rather than GUID strings, and ArcMap resolves each one
            ' to its registered class. Five are built, and all but EndSketch are targets for
            ' removal.
            cmd_addsketguid.Value = "RenveTia.EndSketch" 'guid self str (classID PIA)

            cmd_cc_cutplysguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_cutplysguid.Value = "RenveTia.PolygonesCut" 'guid self str (classID PIA)

            cmd_cc_selpntguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_selpntguid.Value = "RenveTia.selpoint" 'guid self str (classID PIA)

            cmd_cc_selliguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_selliguid.Value = "RenveTia.selPolyline" 'guid self str (classID PIA)

            cmd_cc_selplyguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_selplyguid.Value = "RenveTia.selPolygon" 'guid self str (classID PIA)

            'Si presence d'outils RenveTia precedemment charges, on les supprime
            cmd_item = tbr_cc.Find(cmd_cc_cutplysguid, False)
            ' Each listed tool is removed if present, including this command itself, so repeated
            ' clicks replace its button rather than adding duplicates. EndSketch is deliberately
            ' not removed because it is the anchor used below.
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_selpntguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_selliguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_selplyguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()


            ' The bar is redrawn once after the removals and again after the new item is selected.
            CType(tbr_cc, ICommandItem).Refresh()

            toolbar_cc = TryCast(tbr_cc.Find(cmd_addsketguid, False), ICommandBar)
            toolbar_cc_item = tbr_cc.Find(cmd_addsketguid, False)
            ' The anchor index is that of the EndSketch item, so the new button takes EndSketch's
            ' position. If EndSketch is not on the bar, toolbar_cc_item is Nothing and reading
            ' Index raises, which lands in the Catch with d = 1.
            item_index = toolbar_cc_item.Index

            cmd_item_added = tbr_cc.Add(cmd_cc_selplyguid, item_index)
            ' The item is fetched again by UID rather than taken from Add's return value. If it
            ' cannot be found, the click ends with nothing selected and the earlier deletions
            ' already applied.
            cmd_item_cc_selplyg = tbr_cc.Find(cmd_cc_selplyguid, False)


            If cmd_item_cc_selplyg Is Nothing Then
                Exit Sub
            Else
                ' Group = True makes the item begin a new group on the bar. Assigning it to
                ' CurrentTool then makes it ArcMap's active tool.
                cmd_item_cc_selplyg.Group = True
                pApp.CurrentTool = cmd_item_cc_selplyg
                CType(tbr_cc, ICommandItem).Refresh()
            End If


        Catch ex As Exception

            ' Shows the exception text followed by d. Any tools already deleted stay deleted,
            ' because nothing is rolled back.
            Dim a1 As MsgBoxResult = MsgBox(Err.Description & " " & d)

        End Try

    End Sub

End Class
End Namespace
