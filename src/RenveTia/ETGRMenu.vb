' Defines an ArcMap menu, captioned "Shortcuts", that groups three commands. ArcMap builds it from
' the item list the constructor fills. The COM registration hooks run when the assembly is
' registered for COM. They file the class's CLSID under the ArcMap command-bar category, which is
' what lists the menu among ArcMap's bars.
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports System.Runtime.InteropServices
Namespace RenveTia
<ComClass(ETGRMenu.ClassId, ETGRMenu.InterfaceId, ETGRMenu.EventsId), _
ProgId("RenveTia.ETGRMenu")> _
Public NotInheritable Class ETGRMenu
    Inherits BaseMenu

#Region "COM GUIDs"
    Public Const ClassId As String = "d5a49144-13bb-4a66-9238-78f7efd236f5"
    Public Const InterfaceId As String = "67b0128d-128f-451c-ae9b-e359ec2a3b20"
    Public Const EventsId As String = "425e4a63-6336-4a64-8d2e-8944ae1f807f"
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
        ' The doubled braces are format escapes for literal braces, so a GUID g yields
        ' HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim sRegKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(sRegKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sRegKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(sRegKey)
    End Sub

#End Region

    ''' <summary>
    ''' Items are added in display order, and each string is a command ProgID that ArcMap looks up.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        AddItem("ControlsOpenDocCommand")
        AddItem("esriArcMapUI.ExtensionItem")
        AddItem("esriArcMapUI.ExitCommand")

    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "Shortcuts"
        End Get
    End Property
    ''' <summary>
    ''' Name is the identifier ArcMap uses for the bar, while Caption is only the visible label.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "RenveTia_ETGRMenu"
        End Get
    End Property
End Class
End Namespace
