Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module ComHelper
    ''' <summary>The distance within which the class's edits snap places together: its XY tolerance.</summary>
    Friend Function ET_GetSnapTolerance(ByVal pFeatureClass As IFeatureClass) As Double
        Return ET_GetTolerance(pFeatureClass)
    End Function

    Friend Function ET_GetDecimalPlaces(ByVal dValue As Double) As Integer
        Return ET_GetPrecision(dValue)
    End Function

    ''' <summary>The bearing from the segment's from point to its to point.</summary>
    Friend Function ET_GetBearingFromLine(ByVal pSegment As ISegment) As Double
        Dim pLine As ILine = New Line
        pLine.PutCoords(pSegment.FromPoint, pSegment.ToPoint)
        Return ET_LineGetAngle(pLine)
    End Function
End Module
End Namespace
