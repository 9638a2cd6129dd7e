Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' Geometry helpers shared by the edit functions.
''' </summary>
Friend Module GeometryHelpers

    ''' <summary>
    ''' The centroid of an area geometry, or with bInside a point surely inside it (its label point).
    ''' </summary>
    Public Function ET_GetGeometryCentroid(ByVal pGeometry As IGeometry, ByVal bInside As Boolean) As IPoint
        Dim pArea As IArea = pGeometry
        If bInside Then Return pArea.LabelPoint
        Return pArea.Centroid
    End Function
End Module
End Namespace
