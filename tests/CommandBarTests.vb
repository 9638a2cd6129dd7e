Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports GeometryTools
Imports RenveTia
Imports S = GeometryTools.EmbeddedResources

''' <summary>The bar-rearranging commands, run behind the licence check as the code after it runs them.</summary>
Public Class CommandBarTests
    ''' <summary>
    ''' Name of the menu that the selection and Bezier commands look for. The bar is created under
    ''' this name so that those commands find their items.
    ''' </summary>
    Private Const ETGTToolsMenu As String = "ETGTToolsMenu"

    ''' <summary>Builds a bar holding the given items, clicks the command, checks the bar and the current tool.</summary>
    Private Shared Sub AssertSwap(command As BaseCommand, barName As String, items As String(), anchor As String, inserted As String, Optional deleted As String() = Nothing)
        ' A new application for each call keeps bars and the current tool from carrying over
        ' between assertions.
        Dim app As New MxApplication()
        Dim bar As CommandBar = CType(app.Document.CommandBars.Create(barName, esriCmdBarType.esriCmdBarTypeToolbar), CommandBar)
        ' The bar holds the given items in order, then the anchor, then one unrelated item. For
        ' example, with the raster eight and comboPlayRefresh as the inserted item, the months
        ' item sits between it and the anchor and has to be removed for the next check to hold.
        For Each id As String In items.Concat({anchor, "other.item"})
            bar.Insert(New CommandItem(id, Nothing))
        Next
        ' OnClick finds the host application through AppState, not through OnCreate, so it is set
        ' before the click.
        AppState.hostApplication = app
        command.OnClick()
        Dim ids As List(Of String) = bar.Items.Select(Function(i) i.Id).ToList()
        ' Every call here leaves deleted as Nothing, so each given item other than the inserted
        ' one must be gone after the click.
        For Each id As String In If(deleted, items)
            If id <> inserted Then Assert.DoesNotContain(id, ids)
        Next
        ' Worked case: after the click ids might read {inserted, anchor, other.item}, giving 0 + 1
        ' = 1 = IndexOf(anchor).
        Assert.Equal(ids.IndexOf(inserted) + 1, ids.IndexOf(anchor))
        ' The inserted item is looked up by its UID. It must start a group and also become the
        ' application's current tool.
        Dim item As ICommandItem = bar.Find(New UID With {.Value = inserted})
        Assert.True(item.Group)
        Assert.Same(item, app.CurrentTool)
        ' The unrelated item survives, which shows that the command removes only the ids it
        ' handles.
        Assert.Contains("other.item", ids)
    End Sub

    <Fact>
    Public Sub CommandVbFourSwapTheRasterBarItems()
        Dim eight As String() = {NORTENIXCommonApp.s_uid_commandPrjExt, NORTENIXCommonApp.s_uid_commandPrjExtProp, NORTENIXCommonApp.s_uid_comboAnimateProp, NORTENIXCommonApp.s_uid_comboPlayRate,
            NORTENIXCommonApp.s_uid_unitControl_pre_and_after, NORTENIXCommonApp.s_uid_unitControl_years, NORTENIXCommonApp.s_uid_comboPlayRefresh, NORTENIXCommonApp.s_uid_unitControl_months}
        ' s_regular and s_spline each rebuild the same eight-item raster bar, but each leaves a
        ' different item in front of the 3D Analyst anchor.
        AssertSwap(New s_regular(), NORTENIXCommonApp.s_toolbarActiveRaster, eight, NORTENIXCommonApp.s_uid_3DAnalystControl, NORTENIXCommonApp.s_uid_comboPlayRefresh)
        AssertSwap(New s_spline(), NORTENIXCommonApp.s_toolbarActiveRaster, eight, NORTENIXCommonApp.s_uid_3DAnalystControl, NORTENIXCommonApp.s_uid_comboAnimateProp)
        ' four holds items two to five of eight. Its anchor, commandPrjExt, is the first of eight
        ' and so is not among the items to remove.
        Dim four As String() = eight.Skip(1).Take(4).ToArray()
        AssertSwap(New selBox(), NORTENIXCommonApp.s_toolbarActiveRaster, four, NORTENIXCommonApp.s_uid_commandPrjExt, NORTENIXCommonApp.s_uid_comboAnimateProp)
        AssertSwap(New selCircle(), NORTENIXCommonApp.s_toolbarActiveRaster, four, NORTENIXCommonApp.s_uid_commandPrjExt, NORTENIXCommonApp.s_uid_commandPrjExtProp)
    End Sub

    <Fact>
    Public Sub CircleDonutPieInsertThemselvesOnTheEditorBar()
        ' The GUID strings serve only as item ids. updates is the anchor, and each command keeps
        ' the entry of eight at index 3, 4 or 5 respectively.
        Dim updates As String = "{DB617AFB-C10D-11D2-9D86-0008C7F3F2AC}"
        Dim eight As String() = {"{05588578-CCD7-4F2A-A51F-3C9A93B3C9BA}", "{47F1EDCD-0300-46FF-AD52-D37F68D46472}", "{EAD486D5-66C0-482E-9B04-B852C883DFA1}",
            "{9C1AFF5C-0A66-45B7-A144-47C184676375}", "{9B1171DA-628C-495E-A034-789C9947157F}", "{5BCC3FC1-6ED6-40DC-A5B0-9C982ECFCAB6}",
            "{B3764802-AE29-4316-A076-F46AD20A97A7}", "{21669986-52FD-4CCB-8CB4-1E996CBF09C5}"}
        AssertSwap(New s_circle(), VelriVan.Editor_Toolbar, eight, updates, eight(3))
        AssertSwap(New s_donut(), VelriVan.Editor_Toolbar, eight, updates, eight(4))
        AssertSwap(New PieCommand(), VelriVan.Editor_Toolbar, eight, updates, eight(5))
    End Sub

    <Fact>
    Public Sub SelectionAndBezierCommandsInsertThemselvesOnTheToolsMenu()
        Dim four As String() = {"RenveTia.PolygonesCut", "RenveTia.selpoint", "RenveTia.selPolyline", "RenveTia.selPolygon"}
        AssertSwap(New selPolygon(), ETGTToolsMenu, four, "RenveTia.EndSketch", "RenveTia.selPolygon")
        AssertSwap(New selPolyline(), ETGTToolsMenu, four, "RenveTia.EndSketch", "RenveTia.selPolyline")
        ' This list includes EndSketch, the anchor of the two calls above, so for smootBezier it
        ' is removed and SelectByAtt is the anchor instead.
        Dim six As String() = {"RenveTia.smGPSPolylineEvents", "RenveTia.EndSketch", "RenveTia.PolygonesCut", "RenveTia.smootBezier", "RenveTia.selpoint", "RenveTia.selPolyline"}
        AssertSwap(New smootBezier(), ETGTToolsMenu, six, "RenveTia.SelectByAtt", "RenveTia.smootBezier")
    End Sub

    <Fact>
    Public Sub DensifyCommandsSwapTheirItem()
        ' The ids and the bar name come from the embedded string table by number. The densify and
        ' offset tests share the bar read with S.GetString(29062).
        Dim six As String() = {S.GetString(29130), S.GetString(29177), S.GetString(29218), S.GetString(29273), S.GetString(29324), S.GetString(29377)}
        AssertSwap(New densify(), S.GetString(29062), six, S.GetString(29093), S.GetString(29177))
        AssertSwap(New densifyAngle(), S.GetString(29062), six, S.GetString(29093), S.GetString(29218))
    End Sub

    <Fact>
    Public Sub OffsetCommandsSwapTheirItem()
        Dim three As String() = {S.GetString(29852), S.GetString(29903), S.GetString(29954)}
        AssertSwap(New offSingle(), S.GetString(29062), three, S.GetString(29815), three(0))
        AssertSwap(New offDouble(), S.GetString(29062), three, S.GetString(29815), three(1))
        AssertSwap(New offMulti(), S.GetString(29062), three, S.GetString(29815), three(2))
    End Sub

    <Fact>
    Public Sub SplitCommandsSwapTheirItem()
        Dim five As String() = {LookupTables.item_spadd, LookupTables.item_spmid, LookupTables.item_spdel, LookupTables.item_sppnt, LookupTables.item_spver}
        ' item_sptyp is not among the five items, so the anchor is never one of the ids being
        ' removed.
        AssertSwap(New splitMiddle(), LookupTables.item_menu_et, five, LookupTables.item_sptyp, LookupTables.item_sppnt)
        AssertSwap(New splitPoint(), LookupTables.item_menu_et, five, LookupTables.item_sptyp, LookupTables.item_spadd)
    End Sub

    <Fact>
    Public Sub WithoutItsBarACommandChangesNothing()
        ' This bar holds ids that selPolygon handles, but under another name. Because the commands
        ' find their bar by name, neither click changes it and no tool becomes current.
        Dim app As New MxApplication()
        Dim bar As CommandBar = CType(app.Document.CommandBars.Create("another bar", esriCmdBarType.esriCmdBarTypeToolbar), CommandBar)
        bar.Insert(New CommandItem("RenveTia.selPolygon", Nothing))
        bar.Insert(New CommandItem("RenveTia.EndSketch", Nothing))
        AppState.hostApplication = app
        Call New selPolygon().OnClick()
        Call New densify().OnClick()
        Assert.Equal({"RenveTia.selPolygon", "RenveTia.EndSketch"}, bar.Items.Select(Function(i) i.Id).ToArray())
        Assert.Null(app.CurrentTool)
    End Sub

    <Fact>
    Public Sub TheLicenceCheckKeepsACommandDisabled()
        Dim app As New MxApplication()
        ' hostApplication is cleared so that OnCreate(app) is the only way the app could reach
        ' AppState. The test checks that the licence check keeps OnCreate from storing it and
        ' leaves the command disabled.
        AppState.hostApplication = Nothing
        Dim command As New densify()
        command.OnCreate(app)
        Assert.False(command.Enabled)
        Assert.Null(AppState.hostApplication)
    End Sub

    <Fact>
    Public Sub NameComboEmbedsTheNameListOnToolbarsOnly()
        ' The combo's window handle must be that of the name-list control on the main toolbar. The
        ' combo accepts a drop on a toolbar but not on a menu.
        Dim combo As New ETGRNameCombo()
        Assert.Equal(AppState.oMainToolbar.cbNameList.Handle.ToInt32(), combo.hWnd)
        Assert.True(combo.OnDrop(esriCmdBarType.esriCmdBarTypeToolbar))
        Assert.False(combo.OnDrop(esriCmdBarType.esriCmdBarTypeMenu))
    End Sub
End Class
