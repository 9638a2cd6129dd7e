Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module LineCopyHelper
    ''' <summary>
    ''' Stores the polygon that the line's paths enclose (each path closed into a ring) as a new feature
    ''' of the layer, and adds it to the area to redraw. False when the paths enclose no area.
    ''' </summary>
    Public Function ET_PolylineAsPolygon(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea) As Boolean
        Dim pPaths As IGeometryCollection = pPolyline
        Dim pPolygon As IGeometryCollection = New Polygon
        For i As Integer = 0 To pPaths.GeometryCount - 1
            Dim pRing As IPointCollection = New Ring
            pRing.AddPointCollection(CType(pPaths.Geometry(i), IPointCollection))
            CType(pRing, IRing).Close()
            pPolygon.AddGeometry(CType(pRing, IGeometry))
        Next
        CType(pPolygon, IGeometry).SpatialReference = pPolyline.SpatialReference
        CType(pPolygon, ITopologicalOperator).Simplify()
        If CType(pPolygon, IGeometry).IsEmpty Then Return False
        Dim pFeature As IFeature = pFLayer.FeatureClass.CreateFeature()
        pFeature.Shape = CType(pPolygon, IGeometry)
        pFeature.Store()
        pRefresh.Add(CType(pPolygon, IGeometry))
        Return True
    End Function
End Module
End Namespace
