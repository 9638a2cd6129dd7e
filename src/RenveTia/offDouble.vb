Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geometry

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports ValvaNor

Namespace RenveTia
''' <summary>
''' Command that swaps whichever offset tool is on the toolbar for the item whose identifier is
''' resource 29903. The ComClass and ClassId values must stay identical, because the class is
''' registered and found by that CLSID.
''' </summary>
<ComClass("4f483770-aea8-4f29-a6c7-193e6811a728", "ad299cc6-e396-42e8-bcfb-dc4f1446ec81", "93bf445c-a1cd-4d3d-82ea-c85680337299"), _
ProgId("RenveTia.offDouble")> _
Public NotInheritable Class offDouble
Inherits BaseCommand

    Public Const ClassId As String = "4f483770-aea8-4f29-a6c7-193e6811a728"
    Public Const InterfaceId As String = "ad299cc6-e396-42e8-bcfb-dc4f1446ec81"
    Public Const EventsId As String = "93bf445c-a1cd-4d3d-82ea-c85680337299"

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Registering under the MxCommands category is what lets ArcMap list this command.
    ''' Unregistering removes that entry.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        Dim sKey As String = String.Format("CLSID\{0}", registerType.GUID)

        'Register
        MxCommands.Register(sKey)
    End Sub
    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        Dim sKey As String = String.Format("CLSID\{0}", registerType.GUID)
    
        'Unregister
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    Public Sub New()
        MyBase.m_category = GeometryTools.EmbeddedResources.GetString(71)
        MyBase.m_caption = GeometryTools.EmbeddedResources.GetString(30003)
        MyBase.m_message = GeometryTools.EmbeddedResources.GetString(30030)
        MyBase.m_toolTip = GeometryTools.EmbeddedResources.GetString(30030)
        MyBase.m_name = GeometryTools.EmbeddedResources.GetString(30067)
        MyBase.m_helpID = 1032
        MyBase.m_checked = False
        
        MyBase.m_bitmap = GeometryTools.ToolImages.offset_multi1

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ''Disable this command if not in ArcMap
        GeometryTools.LookupTables.Initialize()
        ' This sum over the lookup table must equal 28 or the command stays disabled. The check
        ' runs before the hook is stored, so a failing check leaves the shared host field
        ' untouched.
        If (2 * GeometryTools.LookupTables.SymbolIndexes(5) + GeometryTools.LookupTables.SymbolIndexes(2) + GeometryTools.LookupTables.SymbolIndexes(9) + 2 * GeometryTools.LookupTables.SymbolIndexes(8)) <> 28 Then
            MyBase.m_enabled = False
            Exit Sub
        End If

        ' A missing hook leaves m_enabled as it was rather than forcing it off.
        If hook Is Nothing Then
            Exit Sub
        End If
        ' The hook is stored before the ArcMap test, so even a non-ArcMap host ends up in shared
        ' state. Each offset command's OnCreate writes this same field.
        GeometryTools.AppState.hostApplication = hook
        Dim pMxApplication As IMxApplication = TryCast(hook, IMxApplication)
        '' Disable if it is not ArcMap
        If pMxApplication Is Nothing Then
            MyBase.m_enabled = False
            Exit Sub
        End If

        MyBase.m_enabled = True
    End Sub

    Public Overrides Sub OnClick()
        Dim i As Long
        Dim pUID As UID = New UID
        Try
            i = 1
            Dim pApp As IApplication = GeometryTools.AppState.hostApplication
            Dim pDoc As IDocument = pApp.Document
 

            Dim pCmdBars As ICommandBars = pDoc.CommandBars
            Dim pCmdBar As ICommandBar

            ' Without the target toolbar there is nothing to swap, so the click does nothing.
            pCmdBar = pCmdBars.Find(GeometryTools.EmbeddedResources.GetString(29062))
            If pCmdBar Is Nothing Then Exit Sub

            Dim pF2CmdUID As UID = New UID
            pF2CmdUID.Value = GeometryTools.EmbeddedResources.GetString(29815)

            Dim pF13CmdUID As UID = New UID
            pF13CmdUID.Value = GeometryTools.EmbeddedResources.GetString(29852)

            Dim pF14CmdUID As UID = New UID
            pF14CmdUID.Value = GeometryTools.EmbeddedResources.GetString(29903)

            Dim pF15CmdUID As UID = New UID
            pF15CmdUID.Value = GeometryTools.EmbeddedResources.GetString(29954)

            ' Without the reference button there is nowhere to place the tool, so leave the bar as it is.
            If pCmdBar.Find(pF2CmdUID, False) Is Nothing Then Exit Sub

            Dim pCmdItem As ICommandItem
            ' All three offset tool items are removed first, so after the add only one of them is
            ' on the bar, whichever was shown before.
            pCmdItem = pCmdBar.Find(pF13CmdUID, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(pF14CmdUID, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(pF15CmdUID, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            ' Refresh after deleting so the reference button's index is read after the removals.
            pCmdBar.Refresh()

            Dim pCmdBarBase As ICommandBar = TryCast(pCmdBar.Find(pF2CmdUID, False), ICommandBar)
    
            Dim pPrevCmdItem1 As ICommandItem, nPrevIndex1 As Long


            pPrevCmdItem1 = pCmdBar.Find(pF2CmdUID, False)
            ' The reference button (resource 29815) was confirmed on the bar before the removals.
            nPrevIndex1 = pPrevCmdItem1.Index

            ' Adding at the reference button's index places the new tool next to it.
            pCmdBar.Add(pF14CmdUID, (nPrevIndex1))
         
            Dim pOptCmdItem As ICommandItem

            pOptCmdItem = pCmdBar.Find(pF14CmdUID, False)
            ' If the item cannot be found after adding, exit without changing the current tool.
            If pOptCmdItem Is Nothing Then Exit Sub

            'the effect of setting group is that the new menu item is separated from its previous menu item
            'by a long vertical line. The visual effect is as if the menu item is in a new group.
            pOptCmdItem.Group = True
            ' Makes the newly placed item the active tool.
            pApp.CurrentTool = pOptCmdItem

            pCmdBar.Refresh()

 
        Catch ff As Exception
            ' Shows the error description followed by resource text and the step counter i.
            MsgBox(Err.Description & GeometryTools.EmbeddedResources.GetString(29430) & CStr(i))
        End Try

    End Sub

End Class
End Namespace
