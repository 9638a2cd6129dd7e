Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module GeometryFunctions
    ''' <summary>False when X or Y (with bZ also Z) is not a finite number.</summary>
    Public Function ET_CheckPointIsFinite(ByVal pPoint As IPoint, ByVal bZ As Boolean) As Boolean
        If Double.IsNaN(pPoint.X) OrElse Double.IsInfinity(pPoint.X) OrElse Double.IsNaN(pPoint.Y) OrElse Double.IsInfinity(pPoint.Y) Then Return False
        Return Not bZ OrElse Not (Double.IsNaN(pPoint.Z) OrElse Double.IsInfinity(pPoint.Z))
    End Function
End Module
End Namespace
