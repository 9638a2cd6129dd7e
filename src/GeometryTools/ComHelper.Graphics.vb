Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module ComHelper
    ''' <summary>The length of the line in the plane, its Z values left out.</summary>
    Friend Function pGeomLength2D(ByVal pLine As ILine) As Double
        Dim pFrom As IPoint = pLine.FromPoint, pTo As IPoint = pLine.ToPoint
        Return Math.Sqrt((pTo.X - pFrom.X) ^ 2 + (pTo.Y - pFrom.Y) ^ 2)
    End Function

    ''' <summary>The bearing of the line, degrees clockwise from north (the polyline tool's name for ET_LineGetAngle).</summary>
    Friend Function ET_Azimut(ByVal pLine As ILine) As Double
        Return ET_LineGetAngle(pLine)
    End Function

    ''' <summary>The bearing of the segment's chord, degrees clockwise from north.</summary>
    Friend Function ET_getBearingFromSegment(ByVal pSegment As ISegment) As Double
        Dim pLine As ILine = New Line
        pLine.PutCoords(pSegment.FromPoint, pSegment.ToPoint)
        Return ET_LineGetAngle(pLine)
    End Function

    ''' <summary>The snap tolerance of the class: its XY tolerance.</summary>
    Friend Function ET_GetSnapTolerance(ByVal pFeatureClass As IFeatureClass) As Double
        Return ET_GetTolerance(pFeatureClass)
    End Function

    ''' <summary>The number of decimals a tolerance implies (the analysis functions' names for ET_GetPrecision).</summary>
    Friend Function ConvertToleranceToDec(ByVal dTolerance As Double) As Integer
        Return ET_GetPrecision(dTolerance)
    End Function

    Friend Function ConvertFuzzyToDec(ByVal dFuzzy As Double) As Integer
        Return ET_GetPrecision(dFuzzy)
    End Function

    ''' <summary>The class and routine that called this one, for error messages.</summary>
    Friend Function GetModuleAndProcedure() As String
        Dim pMethod As Reflection.MethodBase = New Diagnostics.StackFrame(1).GetMethod()
        Return pMethod.DeclaringType.Name & "." & pMethod.Name
    End Function
End Module
End Namespace
