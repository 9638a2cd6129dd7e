' Defines a COM-visible ArcMap menu that groups eight RenveTia sketch commands, each named by its
' ProgID. When the assembly is registered for COM, the shared register hooks file the class under
' ArcMap's command-bar category so the menu can be found and placed. The constructor then fills
' the menu in the order the items are added.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs

Namespace RenveTia
'''  SketchMenu class implementation
<ComClass(SketchMenu.ClassId, SketchMenu.InterfaceId, SketchMenu.EventsId), _
 ProgId("RenveTia.SketchMenu")> _
Public NotInheritable Class SketchMenu

    Inherits BaseMenu

#Region "COM GUIDs"
    ''' <summary>
    ''' These three GUIDs fix the COM identity of the menu class, its interface and its events. The
    ''' registry key below is built from the class GUID, so changing these leaves earlier
    ''' registrations pointing at nothing.
    ''' </summary>
    Public Const ClassId As String = "2a36de5d-4428-4a89-8cf9-16d3bf60dc02"
    Public Const InterfaceId As String = "b38a6ac3-006d-4303-a3bd-3864e95522da"
    Public Const EventsId As String = "982f4824-5f87-4ccd-a66e-fd92e7bd6ea9"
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
        ' The tripled braces emit literal braces around the GUID, giving a key such as
        ' HKEY_CLASSES_ROOT\CLSID\{2a36de5d-4428-4a89-8cf9-16d3bf60dc02}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(regKey)

    End Sub

#End Region

    Public Sub New()

        ' Items appear on the menu in the order they are added. Each string is a ProgID that must
        ' match the ProgId of a registered command class.
        AddItem("RenveTia.BufferPoly")
        AddItem("RenveTia.EndSketch")
        AddItem("RenveTia.LineBearingDistance")
        AddItem("RenveTia.LineBufEsri")
        AddItem("RenveTia.PointToShape")
        AddItem("RenveTia.PointsMerge")
        AddItem("RenveTia.PointsToLine")
        AddItem("RenveTia.ShapeToPoint")


    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' The caption is empty, so Name below is the only identifying string this class
            ' supplies.
            Caption = ""
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "RenveTiaSketchMenu"
        End Get
    End Property

End Class

End Namespace
