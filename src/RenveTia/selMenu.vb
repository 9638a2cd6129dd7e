' Defines a COM-visible ArcMap menu holding four RenveTia selection commands, each referenced by
' ProgID. COM registration files the class in ArcMap's command-bar category, and the constructor
' lists the items. Two of the entries are the selPolyline and selPolygon commands. Clicking either
' of those also inserts it on the ETGTToolsMenu bar and makes it the current tool.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs


Namespace RenveTia
'''  SelMenu class implementation
<ComClass(SelMenu.ClassId, SelMenu.InterfaceId, SelMenu.EventsId), _
 ProgId("RenveTia.SelMenu")> _
Public NotInheritable Class SelMenu
    Inherits BaseMenu

#Region "COM GUIDs"
    ''' <summary>
    ''' COM identity of the menu. ClassId also forms the registry key used by the category
    ''' registration below, so it must stay stable once registered.
    ''' </summary>
    Public Const ClassId As String = "e6b78a19-d400-4759-9d17-9155aa2de6af"
    Public Const InterfaceId As String = "9418941f-52df-4d78-a3f2-e97d71f3bb2f"
    Public Const EventsId As String = "4ffbaf00-4f69-4781-b488-ad359b9b8614"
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
        ' MxCommandBars files this class as a menu or command bar. The command classes use
        ' MxCommands instead.
        MxCommandBars.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(regKey)

    End Sub

#End Region

    Public Sub New()

        ' The menu shows items in the order of these calls. Each ProgID must match the ProgId
        ' attribute of a registered class, such as the one declared on selPolyline.
        AddItem("RenveTia.selPolyline")
        AddItem("RenveTia.selPolygon")
        AddItem("RenveTia.SelMenuItem3")
        AddItem("RenveTia.SelMenuItem4")

    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Caption = ""
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            ' Distinct from RenveTiaSketchMenu. With an empty caption, this is the only string
            ' that tells the two menus apart here.
            Name = "RenveTiaSelMenu"
        End Get
    End Property

End Class
End Namespace
