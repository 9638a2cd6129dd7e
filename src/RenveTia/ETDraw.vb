' Defines an ArcMap toolbar that holds six standard map selection and navigation controls, a
' separator, and two RenveTia commands, all referenced by ProgID. Registration places the class in
' the ArcMap command bars category, which is where the application finds toolbars. Caption gives
' the title shown to users, and Name gives the internal identifier.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports System.Runtime.InteropServices

Namespace RenveTia
<ComClass(ETDraw.ClassId, ETDraw.InterfaceId, ETDraw.EventsId)> _
<ProgId("RenveTia.ETDraw")> _
Public NotInheritable Class ETDraw
    Inherits BaseToolbar

#Region "COM GUIDs"
    Public Const ClassId As String = "bbea9fb7-3fea-41de-b45f-a5dd5386ef25"
    Public Const InterfaceId As String = "a88b6e9b-8c82-4374-a3a7-4fd3307ed25a"
    Public Const EventsId As String = "e4bc7399-384c-49d7-91c8-371528c4ce06"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registered under command bars rather than commands, because this class is a toolbar.
        MxCommandBars.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(regKey)
    End Sub

#End Region


    Public Sub New()
        MyBase.New()
        ' Items are resolved by ProgID and appear in the order added.
        AddItem("ESRI_ControlsMapTools.ControlsMapSelectFeatureTool")
        AddItem("ESRI_ControlsMapTools.ControlsMapZoomTool")
        AddItem("ESRI_ControlsMapTools.ControlsMapPanTool")
        AddItem("ESRI_ControlsMapTools.ControlsMapFullExtentCommand")
        AddItem("ESRI_ControlsMapTools.ControlsMapZoomInFixedCommand")
        AddItem("ESRI_ControlsMapTools.ControlsMapZoomOutFixedCommand")
        ' Starts a new group, which puts a separator before the next item.
        BeginGroup() 'Separator

        ' Must match the ProgId attribute of the command class, e.g. "RenveTia.ETDrawArrows" on
        ' ETDrawArrows.
        AddItem("RenveTia.ETDrawArrows")
        AddItem("RenveTia.ETCenterlines")
    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "TorvaRiaDrafting"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            ' Internal identifier of the toolbar, kept separate from the displayed caption.
            Return "RenveTia_ETDraw"
        End Get
    End Property

End Class
End Namespace
