' Builds the program's main ArcMap toolbar, captioned with the application short title. The
' constructor adds items in display order. It mixes stock ArcMap and Editor commands, named by
' ProgID or by CLSID string, with the program's own commands from other TorvaRia assemblies. It
' calls BeginGroup to put a separator before the next item. The COM hooks register the class in
' the ArcMap command-bar category, and Name keeps this bar's identity separate from the other
' bars.
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports System.Runtime.InteropServices
Imports TorvaRiaWinControl
Namespace RenveTia
<ComClass(ETGTMainToolbar.ClassId, ETGTMainToolbar.InterfaceId, ETGTMainToolbar.EventsId), _
ProgId("RenveTia.ETGTMainToolbar")> _
Public NotInheritable Class ETGTMainToolbar
    Inherits BaseToolbar

#Region "COM GUIDs"
    Public Const ClassId As String = "b622c6e8-0ea5-4ff7-b07e-1547d2a6a4f8"
    Public Const InterfaceId As String = "9d96a4f8-99bc-4601-b222-c04f08f67d12"
    Public Const EventsId As String = "7a8564d4-7ff3-46a2-acea-24dbf2287e06"
#End Region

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

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Produces HKEY_CLASSES_ROOT\CLSID\{guid}, where the doubled braces are format escapes for
        ' literal braces.
        Dim sRegKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(sRegKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sRegKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(sRegKey)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        ' esriArcMapUI.NewDocument
        AddItem("esriArcMapUI.NewDocument")                          'New
        ' New and Open share a group; the first separator comes before Save.
        AddItem("esriArcMapUI.OpenDocument")         'Open
        BeginGroup()
        ' esriArcMapUI.SaveDocument
        AddItem("esriArcMapUI.SaveDocument")                          'Save
        ' An item given as a CLSID in braces is identified by class ID instead of by ProgID, and
        ' AddItem accepts either string form.
        AddItem("{1233C801-67BC-11D3-AE2A-00C04F8ED685}")            ' esriArcMapUI.PrintCommand

        BeginGroup()
        ' esriArcMapUI.Cut
        AddItem("esriArcMapUI.Cut")                                 'Cut
        ' esriArcMapUI.Copy
        AddItem("esriArcMapUI.Copy")                                'Copy
        ' esriArcMapUI.Paste
        AddItem("esriArcMapUI.Paste")                                'Paste
        AddItem("{ED874855-9233-4C99-A28F-D74AB713988D}")           ' Undo ; name="esriArcMapUI.UndoCommand"
        AddItem("{2F59D388-669D-47C4-9EE5-8F8AE1C69766}")           ' Redo ; name="esriArcMapUI.RedoCommand"
        ' The sketch, reshape and split tools join the clipboard and undo group with no separator
        ' between them.
        AddItem("esriEditor.CreateSketchTool")           ' Create Sketch
        AddItem("esriEditor.SketchReshapeTool")           'SketchReshapeTool
        AddItem("esriEditor.SplitTool")           'SplitTool

        BeginGroup()
        ' esriArcMapUI.ZoomInCommand
        AddItem("esriArcMapUI.ZoomInCommand")
        AddItem("esriArcMapUI.ZoomOutCommand")
        ' The navigation commands fall into four groups of two, and each group is opened by its
        ' own BeginGroup call.
        BeginGroup()
        ' esriArcMapUI.ZoomInFixedCommand
        AddItem("esriArcMapUI.ZoomInFixedCommand")                                 'ZoomInFixedCommand
        AddItem("esriArcMapUI.ZoomOutFixedCommand")                                 'ZoomOutFixedCommand
        BeginGroup()
        ' esriArcMapUI.ZoomToFullExtentCommand
        AddItem("esriArcMapUI.ZoomToFullExtentCommand")
        ' esriArcMapUI.PanCommand
        AddItem("esriArcMapUI.PanCommand")                             'Pan
        BeginGroup()
        ' esriArcMapUI.PreviousExtentCommand
        AddItem("esriArcMapUI.PreviousExtentCommand")                   'BackwardExtent
        ' esriArcMapUI.NextExtentCommand
        AddItem("esriArcMapUI.NextExtentCommand")               'FowardExtent

        BeginGroup()
        ' From here on, the items are the program's own commands, named by the ProgIDs their
        ' assemblies register.
        AddItem("TorvaRiaWinControl.TorvaRiaOutputValidationVB")      'Output Validation

        BeginGroup()
        ' TorvaRiaWinControl.TorvaRiaControlPointViewer
        AddItem("TorvaRiaWinControl.TorvaRiaControlPointViewer")
        ' TorvaRiaNumericalTool.ETDVSDSearchTool
        AddItem("TorvaRiaNumericalTool.ETDVSDSearchTool")
        AddItem("TorvaRiaNumericalTool.ETDVReportTool")
        AddItem("TorvaRiaTDTT.TorvaRiaTDTTToolbarCommands")

        BeginGroup()
        ' The last group holds the remaining program commands, including GPS and three
        ' TorvaRiaJzVMXComponent entries added in this order.
        AddItem("TorvaRiaGeothermire.GeothermireToolbarCommands")
        AddItem("TorvaRiaWinControl.TorvaRiaGPSToolbarCommand") 'GPS
        AddItem("TorvaRiaJzVMXComponent.TorvaRiaTinhtoanAuConnadeManu")
        AddItem("TorvaRiaJzVMXComponent.TorvaRiaTinhtoanAuConnadeSMU")
        AddItem("TorvaRiaJzVMXComponent.TorvaRiaTinhtoanAuConnadeAuto")
    End Sub
    Public Overrides ReadOnly Property Caption() As String
        Get
            ' The caption matches the category that ETGRNameCombo sets, so the toolbar and that
            ' tool share one label.
            Return TorvaRiaWinControl.APP_NAME.APP_SHORT_TITLE
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            ' Name must differ from the other bars' names, because it identifies this bar to
            ' ArcMap.
            Return "RenveTia_ETGTMainToolbar"
        End Get
    End Property
End Class
End Namespace
