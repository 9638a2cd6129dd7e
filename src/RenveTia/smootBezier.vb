' Provides an ArcMap command that, when clicked, puts the Bézier smoothing tool on the
' ETGTToolsMenu bar and makes it the active tool. OnCreate enables it only when a weighted sum of
' LookupTables values passes, and then saves the host in the shared AppState. OnClick reads the
' host, removes six RenveTia tools from the bar and inserts this command at the position of the
' SelectByAtt item. It then groups the item and selects it. Unlike the selection commands, it
' anchors on SelectByAtt, which frees it to remove EndSketch.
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
'''  Summary of smootBezier.
<ComClass(smootBezier.ClassId, smootBezier.InterfaceId, smootBezier.EventsId), _
 ProgId("RenveTia.smootBezier")> _
Public NotInheritable Class smootBezier

    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' COM identity of the command. The ClassId feeds the registry key below and must stay fixed.
    ''' </summary>
    Public Const ClassId As String = "0c85c2dc-6b72-4121-b8c4-02646df33f75"
    Public Const InterfaceId As String = "20bf3e6a-3ae2-4705-ba89-427fc5876f80"
    Public Const EventsId As String = "e5508be1-f150-4db5-b182-936c9a327097"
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
        ' Files the class as an ArcMap command, so it can be added to a bar by ProgID.
        MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region

    Public Sub New()

        ' Base-class fields ArcMap shows for this command: category, caption, message, tooltip,
        ' name, help ID and icon. m_name is the identifier.
        MyBase.m_category = "ETTools" 'localizable text 
        MyBase.m_caption = "Lissage des traces GPS" 'localizable text 
        MyBase.m_message = "Lissage des traces Gps avec une courbe de Bézier"
        MyBase.m_toolTip = "Lissage des traces Gps avec une courbe de Bézier"
        MyBase.m_name = "ETBezierSmooth" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        MyBase.m_helpID = 1011
        MyBase.m_checked = False
        MyBase.m_bitmap = ToolImages.bezier7

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)

        Dim CR_nn As Integer
        ' MachineCode is called before SymbolIndexes is read.
        LookupTables.MachineCode()
        ' Entries 5 and 8 weigh double. For example, values 4, 10, 6 and 2 at indexes 5, 2, 9 and
        ' 8 sum to 8 + 10 + 6 + 4 = 28.
        CR_nn = 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8)
        Select Case CR_nn
            Case 28

            ' Any sum but 28 disables the command and exits before the host is recorded.
            Case Else : m_enabled = False : Exit Sub
        End Select
        If Not hook Is Nothing Then

            ' The same shared slot the other RenveTia commands write. OnClick reads it back as
            ' IApplication.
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

            Dim cmd_item As ESRI.ArcGIS.Framework.ICommandItem
            Dim toolbar_cc As ESRI.ArcGIS.Framework.ICommandBar
            Dim toolbar_cc_item As ESRI.ArcGIS.Framework.ICommandItem
            Dim pApp As IApplication
            Dim cmd_cc_selliguid, cmd_cc_selpntguid, cmd_addsketguid, cmd_selectbyattguid, cmd_smoothguid, cmd_bezierguid, cmd_cc_cutplysguid As UID
            Dim cmd_item_cc_bezier As ESRI.ArcGIS.Framework.ICommandItem


            pApp = CType(AppState.hostApplication, IApplication)
            theMxDoc = pApp.Document

            ' If the document has no bar with this name, the click leaves everything unchanged.
            tbr_cc = theMxDoc.CommandBars.Find("ETGTToolsMenu", False, False)
            If tbr_cc Is Nothing Then Exit Sub

            cmd_selectbyattguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            ' SelectByAtt is the anchor and is never removed here. The other six UIDs name tools
            ' to clear from the bar.
            cmd_selectbyattguid.Value = "RenveTia.SelectByAtt" 'guid self str (classID PIA)

            cmd_smoothguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_smoothguid.Value = "RenveTia.smGPSPolylineEvents" 'guid self str (classID PIA)

            cmd_addsketguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_addsketguid.Value = "RenveTia.EndSketch" 'guid self str (classID PIA)

            cmd_cc_cutplysguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_cutplysguid.Value = "RenveTia.PolygonesCut" 'guid self str (classID PIA)

            cmd_bezierguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_bezierguid.Value = "RenveTia.smootBezier" 'guid self str (classID PIA)

            cmd_cc_selpntguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_selpntguid.Value = "RenveTia.selpoint" 'guid self str (classID PIA)

            cmd_cc_selliguid = New ESRI.ArcGIS.esriSystem.UIDClass 'objet uid
            cmd_cc_selliguid.Value = "RenveTia.selPolyline" 'guid self str (classID PIA)

            'supression des outils RenveTia presents le cas echeant
            cmd_item = tbr_cc.Find(cmd_smoothguid, False)
            ' Removes smGPSPolylineEvents, EndSketch, PolygonesCut, this command, selpoint and
            ' selPolyline when present, so repeated clicks do not duplicate the button. selPolygon
            ' is not in this list.
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_addsketguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_cutplysguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_bezierguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_selpntguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()
            cmd_item = tbr_cc.Find(cmd_cc_selliguid, False)
            If Not cmd_item Is Nothing Then cmd_item.Delete()


            ' Redraws the bar after the removals and before the insertion.
            CType(tbr_cc, ICommandItem).Refresh()

            Dim toolbarItem As Long

            toolbar_cc = TryCast(tbr_cc.Find(cmd_selectbyattguid, False), ICommandBar)

            toolbar_cc_item = tbr_cc.Find(cmd_selectbyattguid, False)

            ' Reads SelectByAtt's position. If SelectByAtt is absent, toolbar_cc_item is Nothing
            ' and this raises into the Catch.
            toolbarItem = toolbar_cc_item.Index

            ' Inserting at SelectByAtt's index gives the Bézier button that position. Add's return
            ' value is not kept.
            tbr_cc.Add(cmd_bezierguid, toolbarItem)


            ' The new item is found again by its UID.
            cmd_item_cc_bezier = tbr_cc.Find(cmd_bezierguid, False)

            ' If the item cannot be found, the click ends without selecting a tool, while the
            ' removals above stay in effect.
            If cmd_item_cc_bezier Is Nothing Then Exit Sub

            ' Starts a new group on the bar at this item.
            cmd_item_cc_bezier.Group = True

            ' Makes the Bézier command ArcMap's current tool.
            pApp.CurrentTool = cmd_item_cc_bezier

            ' Redraws the bar so the insertion and grouping show.
            CType(tbr_cc, ICommandItem).Refresh()


        Catch ex As Exception

            ' Any error from the lookups, deletions or insertion is reported here with the
            ' exception text and d. The bar keeps whatever deletions had already happened.
            Dim a1 As MsgBoxResult = MsgBox(Err.Description & " " & d)

        End Try

    End Sub

End Class
End Namespace
