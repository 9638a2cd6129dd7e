' Defines a second ArcMap toolbar, captioned "Shortcuts", that holds stock navigation, editing and
' selection commands. The constructor fills the item list that ArcMap displays. The COM hooks file
' the class's CLSID under the ArcMap command-bar category, so this toolbar is offered alongside
' the menu that has the same caption.
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports System.Runtime.InteropServices
Namespace RenveTia
<ComClass(ETGRToolbar.ClassId, ETGRToolbar.InterfaceId, ETGRToolbar.EventsId), _
ProgId("RenveTia.ETGRToolbar")> _
Public NotInheritable Class ETGRToolbar
    Inherits BaseToolbar

#Region "COM GUIDs"
    Public Const ClassId As String = "c042e765-046f-4587-ab18-d4e67796d7f2"
    Public Const InterfaceId As String = "e2096370-6860-497a-ade5-e7c89b7c0528"
    Public Const EventsId As String = "3047b8e7-9acc-4c70-b3d8-452f7094f567"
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
        ' The doubled braces in the format string are escapes that put literal braces around the
        ' GUID.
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

        ' Navigation comes first: zoom steps, full extent, pan and extent history, with one fixed
        ' zoom-in taken from the Editor library rather than ArcMapUI.
        AddItem("esriArcMapUI.ZoomInCommand")
        AddItem("esriArcMapUI.ZoomOutCommand")
        AddItem("esriArcMapUI.ZoomInFixedCommand")
        AddItem("esriArcMapUI.ZoomOutFixedCommand")
        AddItem("esriArcMapUI.ZoomFullExtentCommand")
        AddItem("esriArcMapUI.PanCommand")
        AddItem("esriEditor.FixedZoomInCommand")
        AddItem("esriArcMapUI.PreviousExtentCommand")
        AddItem("esriArcMapUI.NextExtentCommand")

        ' The reshape and split tools come from the Editor library. BeginGroup is never called
        ' here, so they sit beside the navigation commands without a separator.
        AddItem("esriEditor.SketchReshapeTool")
        AddItem("esriEditor.SplitTool")

        ' The bar ends with measure, select, attribute editing and the edit tool, in this order.
        AddItem("esriArcMapUI.MeasureTool")
        AddItem("esriArcMapUI.SelectTool")
        AddItem("esriEditor.EditAttributesCommand")
        AddItem("esriEditor.EditTool")

    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "Shortcuts"
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            ' This name must stay distinct from RenveTia_ETGRMenu and RenveTia_ETGTMainToolbar,
            ' because the caption matches the menu's.
            Return "RenveTia_ETGRToolbar"
        End Get
    End Property
End Class
End Namespace
