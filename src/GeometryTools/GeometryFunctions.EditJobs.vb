Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module GeometryFunctions
    ''' <summary>The centre of the envelope; Nothing for a missing or empty one.</summary>
    Public Function GetCenterPoint(ByVal pEnvelope As IEnvelope) As IPoint
        If pEnvelope Is Nothing OrElse pEnvelope.IsEmpty Then Return Nothing
        Return GeometryHelpers.ET_GetGeometryCentroid(pEnvelope, False)
    End Function
End Module
End Namespace
