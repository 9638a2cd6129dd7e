Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module GeometryHelpers
    ''' <summary>
    ''' An area given in one unit, in another. Units are named as typed: hectares, square kilometres, acres,
    ''' mu, square feet; any other name, "" included, counts as square metres (a projected layer's unit).
    ''' </summary>
    Public Function ET_ConvertUnits(ByVal dValue As Double, ByVal sUnitIn As String, ByVal sUnitOut As String) As Double
        Return dValue * ET_SquareMetres(sUnitIn) / ET_SquareMetres(sUnitOut)
    End Function

    Private Function ET_SquareMetres(ByVal sUnit As String) As Double
        Select Case LCase(Trim(sUnit)).Replace(" ", "")
            Case "ha", "hectare", "hectares", "公顷" : Return 10000
            Case "km2", "squarekilometers", "squarekilometres", "平方公里", "平方千米" : Return 1000000
            Case "ac", "acre", "acres" : Return 4046.8564224
            Case "mu", "亩" : Return 10000 / 15
            Case "ft2", "squarefeet" : Return 0.09290304
            Case Else : Return 1
        End Select
    End Function

    ''' <summary>A point surely inside the polygon (the flag is not read).</summary>
    Public Function ET_GetInsidePoint(ByVal pPolygon As IPolygon, ByVal b As Boolean) As IPoint
        Return ET_GetGeometryCentroid(pPolygon, True)
    End Function

    Public Function ET_DistanceAlongCurve(ByVal pPolyline As IPolyline, ByVal pPoint As IPoint, ByVal eExtension As esriSegmentExtension, ByVal bAsRatio As Boolean, ByVal sCaller As String) As Double
        Return ET_GetSegmentPartFromPoint(pPolyline, pPoint, eExtension, bAsRatio, sCaller)
    End Function

    ''' <summary>A closed ring through the points in their order.</summary>
    Public Function ET_PolygonsFromPointCollection(ByVal pPoints As IPointCollection) As IRing
        Dim pRing As IPointCollection = New Ring
        pRing.AddPointCollection(pPoints)
        CType(pRing, IRing).Close()
        Return CType(pRing, IRing)
    End Function
End Module
End Namespace
