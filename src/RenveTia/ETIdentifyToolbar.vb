' Defines a COM-visible ArcMap toolbar that holds four identify items. Registration adds the
' class's CLSID key to the ArcMap command bars category, and unregistration removes it. The
' constructor adds items by the names c1 returns, and the caption and name also come from c1.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs

Namespace RenveTia
<ComClass(ETIdentifyToolbar.ClassId, ETIdentifyToolbar.InterfaceId, ETIdentifyToolbar.EventsId), ProgId("RenveTia.ETIdentifyToolbar")> _
Public NotInheritable Class ETIdentifyToolbar
    Inherits BaseToolbar
    ' *******************************************'
    ' Purpose: Identfy Tools
    ' *******************************************'
#Region "GUIDs"
    ''' <summary>
    ''' The ComClass attribute registers the class under these GUIDs, so changing them stops
    ''' existing registrations from matching this class.
    ''' </summary>
    Public Const ClassId As String = "5cd49d03-77c4-42a4-894f-679c4ebd803d"
    Public Const InterfaceId As String = "4773ef8c-6064-4094-8d58-d90ab0057c08"
    Public Const EventsId As String = "58106445-7c65-49d5-916c-f757402c1453"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are escapes that print literal braces, giving for example
        ' HKEY_CLASSES_ROOT\CLSID\{5cd49d03-77c4-42a4-894f-679c4ebd803d}.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(sKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(sKey)

    End Sub

#End Region

#Region "Class ETIdentifyToolbar Implementation"
    Public Sub New()
        ' Items are added in this order: lines, points, polylines, polygons. The points key is the
        ' same one ETIdentifyPoints uses for its m_name.
        AddItem(c1("identify.identifyLines.name"))
        AddItem(c1("identify.identifyPoints.name"))
        AddItem(c1("identify.identifyPolylines.name"))
        AddItem(c1("identify.identifyPolygons.name"))

    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return c1("caption.identifyToolbar")
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return c1("name.identifyToolbar")
        End Get
    End Property

#End Region

End Class
End Namespace
