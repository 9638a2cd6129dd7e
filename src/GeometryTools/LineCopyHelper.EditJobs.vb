Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Friend Module LineCopyHelper
    ''' <summary>Stores a closed line in the polygon layer as the polygon it encloses, one ring per path.</summary>
    Friend Function ET_AddPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea) As Boolean
        Dim pPaths As IGeometryCollection = CType(pPolyline, IGeometryCollection)
        Dim pRings As IGeometryCollection = New Polygon
        For i As Integer = 0 To pPaths.GeometryCount - 1
            Dim pRing As IPointCollection = New Ring
            pRing.AddPointCollection(CType(pPaths.Geometry(i), IPointCollection))
            pRings.AddGeometry(CType(pRing, IGeometry))
        Next
        Dim pPolygon As ITopologicalOperator2 = CType(pRings, ITopologicalOperator2)
        CType(pPolygon, IGeometry).SpatialReference = pPolyline.SpatialReference
        pPolygon.IsKnownSimple = False
        pPolygon.Simplify()
        If CType(pPolygon, IGeometry).IsEmpty Then Return False
        Dim pFeature As IFeature = pFLayer.FeatureClass.CreateFeature()
        pFeature.Shape = CType(pPolygon, IGeometry)
        pFeature.Store()
        pRefresh.Add(pPolygon)
        Return True
    End Function
End Module
End Namespace
