Namespace GeometryTools
''' <summary>
''' The base-map form: the name of the base polygon layer (uciNavigationBaseLayer) and of its model
''' field (uciNavigationModel) that the circle-graphics tool reads.
''' </summary>
Partial Friend Class BaseMapForm
End Class
End Namespace
