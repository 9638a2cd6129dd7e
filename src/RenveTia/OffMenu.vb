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
''' Menu that holds the three offset commands. It registers in the MxCommandBars category, so ArcMap
''' treats it as a menu rather than a command. The ComClass CLSID and ClassId must stay identical.
''' </summary>
<ComClass("db3dab7d-81a1-49dc-8a22-c61053e917e8", "8f2e1df8-b89d-4722-97dd-c6f382239181", "ffd20e5f-0ea0-4096-89a1-bb684c88dc08"), _
ProgId("RenveTia.OffMenu")> _
Public NotInheritable Class OffMenu
    Inherits BaseMenu

    Public Const ClassId As String = "db3dab7d-81a1-49dc-8a22-c61053e917e8"
    Public Const InterfaceId As String = "8f2e1df8-b89d-4722-97dd-c6f382239181"
    Public Const EventsId As String = "ffd20e5f-0ea0-4096-89a1-bb684c88dc08"

#Region "COM Registration Function(s)"
    <ComVisibleAttribute(False)> _
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        'Register
        MxCommandBars.Register(sKey)
    End Sub
    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        'Unregister
        MxCommandBars.Unregister(sKey)
    End Sub

#End Region

    ''Constructor
    Public Sub New()
        ' Each entry is an identifier string read from resources. The order of these calls is the
        ' order of the items on the menu.
        MyBase.AddItem(GeometryTools.EmbeddedResources.GetString(30101))
        MyBase.AddItem(GeometryTools.EmbeddedResources.GetString(30142))
        MyBase.AddItem(GeometryTools.EmbeddedResources.GetString(30183))
    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' An empty caption means the menu shows no text of its own.
            Return ""
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get

            ' The name comes from resources and identifies the menu to the framework.
            Return GeometryTools.EmbeddedResources.GetString(30086)

        End Get
    End Property
End Class
End Namespace
