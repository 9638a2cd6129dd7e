Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' Stand-ins, while GeometryEditTools.vb is out of the build, for the four writers that
''' GraphicsService.ET_Gr2ShapeDo calls: same declarations, no work, each reports nothing written.
''' They go when GeometryEditTools.vb comes in with the real ones.
''' </summary>
Partial Module GeometryEditTools
    Public Function ET_AddPolygon(ByVal pFLayer As IFeatureLayer, ByVal pNewPolygon As IPolygon, ByVal iPriority As Integer, ByVal pRefresh As IInvalidArea) As Boolean
        Return False
    End Function

    Public Function ET_AddPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea, ByVal fCount As Integer, ByVal bAdd As Boolean, ByVal sAction As String, ByVal bOver As Boolean, ByVal pApp As IApplication) As Boolean
        Return False
    End Function

    Public Function ET_PolygonAsPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolygon As IPolygon, ByVal pRefresh As IInvalidArea, ByVal fCount As Integer, ByVal bAdd As Boolean, ByVal sAction As String, ByVal bOver As Boolean) As Boolean
        Return False
    End Function

    Public Function ET_AddPoint(ByVal pFLayer As IFeatureLayer, ByVal pPoint As IPoint, ByVal pRefresh As IInvalidArea) As Boolean
        Return False
    End Function
End Module
End Namespace
