Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module CogoTools
    ''' <summary>
    ''' A line of the given length from the previous segment's end, at the angle (degrees) turned clockwise
    ''' from the direction back along the previous segment: 90 turns left, 270 turns right.
    ''' </summary>
    Public Function ET_SegmentFromAngleDistance(ByVal pPrevious As ISegment, ByVal dAngle As Double, ByVal dDistance As Double) As ISegment
        Return ET_LineFromBearing(pPrevious.ToPoint.X, pPrevious.ToPoint.Y, ComHelper.ET_GetBearingFromLine(pPrevious) + 180 + dAngle, dDistance)
    End Function

    Public Function GetSegmentFromBearingAndDistance(ByVal dX As Double, ByVal dY As Double, ByVal dBearing As Double, ByVal dDistance As Double) As ISegment
        Return ET_LineFromBearing(dX, dY, dBearing, dDistance)
    End Function
End Module
End Namespace
