Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module ComHelper
    ''' <summary>True while the editor runs an edit session.</summary>
    Friend Function CheckEditor(ByVal pEditor As IEditor) As Boolean
        Return AccessValidator.ET_CheckEditing(pEditor)
    End Function

    Friend Function ET_IsEditing(ByVal pEditor As IEditor) As Boolean
        Return AccessValidator.ET_CheckEditing(pEditor)
    End Function

    ''' <summary>A one-part polyline through the points in their order, in their spatial reference.</summary>
    Friend Function GetRoutePolyLineFromMultiPoint(ByVal pPoints As IPointCollection) As IPolyline
        Dim pPolyline As IPointCollection = New Polyline
        For i As Integer = 0 To pPoints.PointCount - 1
            pPolyline.AddPoint(pPoints.Point(i))
        Next
        CType(pPolyline, IGeometry).SpatialReference = CType(pPoints, IGeometry).SpatialReference
        Return CType(pPolyline, IPolyline)
    End Function
End Module
End Namespace
