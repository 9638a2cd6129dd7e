' Refreshes the attribute table window already open for a feature layer; if none is open, nothing
' happens.
Option Explicit On
Option Strict On

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ETGTCommonApp

Namespace GeometryTools
Module TableWindowHelper

    Public Sub ET_RefreshTable(ByVal pFL As IFeatureLayer)
        Dim pTableWindow As ITableWindow
        pTableWindow = New TableWindow
        ' The new TableWindow is only used to call FindViaFeatureLayer, and its result replaces
        ' it.
        pTableWindow = pTableWindow.FindViaFeatureLayer(pFL, False)
        If pTableWindow Is Nothing = False Then
            pTableWindow.Refresh()
        End If
    End Sub
End Module
End Namespace
