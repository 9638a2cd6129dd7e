' Builds an ArcMap menu, exposed to COM, whose entries are five ArcMapUI document commands named
' by ProgID. Registering the assembly writes the class's CLSID key into the ArcMap command-bars
' category, and unregistering removes it, so the menu is only offered to ArcMap while it is
' registered. The menu keeps no state of its own: ArcMap reads Name and Caption and shows the
' items queued by the constructor.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.esriEditor

Imports System.Runtime.InteropServices

Namespace RenveTia
<ComClass(SplitMenu.ClassId, SplitMenu.InterfaceId, SplitMenu.EventsId)> _
<ProgId("RenveTia.SplitMenu")> _
Public NotInheritable Class SplitMenu
    Inherits BaseMenu

#Region "COM GUIDs"
    Public Const ClassId As String = "cfe52532-b807-45c5-b6db-93612ebbd797"
    Public Const InterfaceId As String = "a2a5ec4a-45e8-47b4-adca-bd91faf51519"
    Public Const EventsId As String = "9b17ee53-a286-4c1b-854d-10e429ef6983"
#End Region

    ''' <summary>
    ''' Entries appear in the order they are added here, so moving these calls reorders the menu.
    ''' </summary>
    Public Sub New()
        MyBase.AddItem("esriArcMapUI.NewMenu")
        MyBase.AddItem("esriArcMapUI.OpenDocCommand")
        MyBase.AddItem("esriArcMapUI.OpenTemplateCommand")
        MyBase.AddItem("esriArcMapUI.OpenFromPortalDocCommand")
        MyBase.AddItem("esriArcMapUI.SignInToPortalCommand")
    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

    ''' <summary>
    ''' The doubled braces in the format string become literal braces, so a GUID of
    ''' cfe52532-b807-45c5-b6db-93612ebbd797 gives the key
    ''' HKEY_CLASSES_ROOT\CLSID\{cfe52532-b807-45c5-b6db-93612ebbd797}.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(sKey)
    End Sub

    ''' <summary>
    ''' Builds the same key as registration so the identical entry is removed from the command-bars
    ''' category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(sKey)
    End Sub
#End Region

    ''' <summary>
    ''' An empty string leaves the menu with no caption text.
    ''' </summary>
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "SplitMenu"
        End Get
    End Property
End Class
End Namespace
