' Stand-in for the host API (ESRI.ArcGIS.Geometry): the hand-over between the stand-in's geometry and
' NetTopologySuite. Arcs go over densified to one-degree steps; what comes back is made of lines.
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry
    Public Module GeometryNts
        Friend ReadOnly Factory As New NG.GeometryFactory()

        ''' <summary>Point, Multipoint, Envelope (a rectangle), segment, path or ring (a line string), Polyline (a line
        ''' string or several), Polygon (a polygon or several: rings are shells or holes by how they nest, whatever their
        ''' orientation), GeometryBag (a collection).</summary>
        Public Function ToNts(geometry As IGeometry) As NG.Geometry
            Select Case True
                Case geometry Is Nothing
                    Return Factory.CreateGeometryCollection()
                Case TypeOf geometry Is Point
                    Dim p As Point = CType(geometry, Point)
                    Return If(p.IsEmpty, Factory.CreatePoint(), Factory.CreatePoint(New NG.Coordinate(p.X, p.Y)))
                Case TypeOf geometry Is Multipoint
                    Return Factory.CreateMultiPointFromCoords(CType(geometry, Multipoint).m_points.Select(Function(q) New NG.Coordinate(q.X, q.Y)).ToArray())
                Case TypeOf geometry Is Envelope
                    Dim e As Envelope = CType(geometry, Envelope)
                    Return If(e.IsEmpty, Factory.CreatePolygon(), Factory.ToGeometry(New NG.Envelope(e.XMin, e.XMax, e.YMin, e.YMax)))
                Case TypeOf geometry Is Polygon
                    Return PolygonToNts(CType(geometry, Polygon))
                Case TypeOf geometry Is Polyline
                    Dim lines As NG.LineString() = CType(geometry, Polyline).m_parts.Where(Function(p) p.m_segs.Count > 0).Select(Function(p) Factory.CreateLineString(Coords(p.m_segs))).ToArray()
                    Return If(lines.Length = 1, CType(lines(0), NG.Geometry), Factory.CreateMultiLineString(lines))
                Case TypeOf geometry Is CurveBase
                    Dim c As CurveBase = CType(geometry, CurveBase)
                    If c.SegmentList().Count > 0 Then Return Factory.CreateLineString(Coords(c.SegmentList()))
                    Dim lone As Point = c.FirstVertex()
                    Return If(lone Is Nothing, CType(Factory.CreateLineString(), NG.Geometry), Factory.CreatePoint(New NG.Coordinate(lone.X, lone.Y)))
                Case TypeOf geometry Is GeometryBag
                    Return Factory.CreateGeometryCollection(CType(geometry, GeometryBag).m_items.Select(Function(g) ToNts(g)).ToArray())
            End Select
            Throw New NotSupportedException("No NetTopologySuite form for " & geometry.GetType().Name)
        End Function

        ''' <summary>Point to Point, MultiPoint to Multipoint, line strings to a Polyline, polygons to a Polygon (exterior
        ''' rings clockwise, holes counter-clockwise), any other collection to a GeometryBag.</summary>
        Public Function FromNts(geometry As NG.Geometry) As IGeometry
            Select Case True
                Case geometry Is Nothing
                    Return Nothing
                Case TypeOf geometry Is NG.Point
                    Dim p As New Point()
                    If Not geometry.IsEmpty Then p.PutCoords(geometry.Coordinate.X, geometry.Coordinate.Y)
                    Return p
                Case TypeOf geometry Is NG.MultiPoint
                    Dim mp As New Multipoint()
                    For Each c As NG.Coordinate In geometry.Coordinates
                        mp.AddPoint(Geo.Pt(c.X, c.Y))
                    Next
                    Return mp
                Case TypeOf geometry Is NG.LineString, TypeOf geometry Is NG.MultiLineString
                    Dim pl As New Polyline()
                    For i As Integer = 0 To geometry.NumGeometries - 1
                        If Not geometry.GetGeometryN(i).IsEmpty Then pl.AddGeometry(PartFrom(New Path(), geometry.GetGeometryN(i).Coordinates))
                    Next
                    Return pl
                Case TypeOf geometry Is NG.Polygon, TypeOf geometry Is NG.MultiPolygon
                    Dim pg As New Polygon()
                    For i As Integer = 0 To geometry.NumGeometries - 1
                        Dim p As NG.Polygon = CType(geometry.GetGeometryN(i), NG.Polygon)
                        If p.IsEmpty Then Continue For
                        pg.AddGeometry(RingFrom(p.Shell.Coordinates, False))
                        For Each h As NG.LinearRing In p.Holes
                            pg.AddGeometry(RingFrom(h.Coordinates, True))
                        Next
                    Next
                    Return pg
                Case Else
                    Dim bag As New GeometryBag()
                    For i As Integer = 0 To geometry.NumGeometries - 1
                        bag.AddGeometry(FromNts(geometry.GetGeometryN(i)))
                    Next
                    Return bag
            End Select
        End Function

        ''' <summary>The parts of the given dimension in a result (points, lines or polygons), as one Multipoint, Polyline or Polygon.</summary>
        Friend Function FromNtsAs(geometry As NG.Geometry, dimension As esriGeometryDimension) As IGeometry
            Dim parts As New List(Of NG.Geometry)
            Collect(geometry, parts)
            Select Case dimension
                Case esriGeometryDimension.esriGeometry0Dimension
                    Return FromNts(Factory.CreateMultiPoint(parts.OfType(Of NG.Point)().ToArray()))
                Case esriGeometryDimension.esriGeometry1Dimension
                    Return FromNts(Factory.CreateMultiLineString(parts.OfType(Of NG.LineString)().ToArray()))
                Case Else
                    Return FromNts(Factory.CreateMultiPolygon(parts.OfType(Of NG.Polygon)().ToArray()))
            End Select
        End Function

        Private Sub Collect(g As NG.Geometry, parts As List(Of NG.Geometry))
            If TypeOf g Is NG.GeometryCollection Then
                For i As Integer = 0 To g.NumGeometries - 1
                    Collect(g.GetGeometryN(i), parts)
                Next
            ElseIf Not g.IsEmpty Then
                parts.Add(g)
            End If
        End Sub

        ''' <summary>The vertices of the segments, with arcs densified.</summary>
        Private Function Coords(segs As List(Of SegmentBase)) As NG.Coordinate()
            Dim result As New List(Of NG.Coordinate) From {New NG.Coordinate(segs(0).m_from.X, segs(0).m_from.Y)}
            For Each s As SegmentBase In segs
                For Each t As Double In s.Stops(0, 0)
                    Dim x As Double, y As Double
                    s.PointAt(t, x, y)
                    result.Add(New NG.Coordinate(x, y))
                Next
                result.Add(New NG.Coordinate(s.m_to.X, s.m_to.Y))
            Next
            Return result.ToArray()
        End Function

        Private Function PartFrom(part As PathBase, coordinates As NG.Coordinate()) As PathBase
            For i As Integer = 0 To coordinates.Length - 1
                If i = 0 OrElse Not coordinates(i).Equals2D(coordinates(i - 1)) Then part.AppendVertex(Geo.Pt(coordinates(i).X, coordinates(i).Y))
            Next
            Return part
        End Function

        Private Function RingFrom(coordinates As NG.Coordinate(), counterClockwise As Boolean) As PathBase
            If NetTopologySuite.Algorithm.Orientation.IsCCW(coordinates) <> counterClockwise Then coordinates = coordinates.Reverse().ToArray()
            Return PartFrom(New Ring(), coordinates)
        End Function

        ''' <summary>The ring closed, as a NetTopologySuite ring; Nothing for fewer than three distinct vertices.</summary>
        Private Function ClosedRing(part As PathBase) As NG.LinearRing
            If part.m_segs.Count = 0 Then Return Nothing
            Dim c As List(Of NG.Coordinate) = Coords(part.m_segs).ToList()
            If Not c(0).Equals2D(c(c.Count - 1)) Then c.Add(c(0).Copy())
            If c.Count < 4 Then Return Nothing
            Return Factory.CreateLinearRing(c.ToArray())
        End Function

        Friend Function RingPolygon(ring As Ring) As NG.Polygon
            Dim r As NG.LinearRing = ClosedRing(ring)
            Return If(r Is Nothing, Factory.CreatePolygon(), Factory.CreatePolygon(r))
        End Function

        ''' <summary>For each ring of the polygon, how many others enclose it: even depth makes a shell, odd a hole, whose
        ''' parent is the smallest enclosing ring one level up (-1 for none).</summary>
        Friend Function RingDepths(polygon As Polygon, Optional ByRef parent As Integer() = Nothing, Optional ByRef rings As NG.LinearRing() = Nothing) As Integer()
            Dim n As Integer = polygon.m_parts.Count
            rings = polygon.m_parts.Select(Function(p) ClosedRing(p)).ToArray()
            Dim rs As NG.LinearRing() = rings
            Dim areas As Double() = rs.Select(Function(r) If(r Is Nothing, 0, Math.Abs(NetTopologySuite.Algorithm.Area.OfRing(r.CoordinateSequence)))).ToArray()
            Dim encloses(n - 1, n - 1) As Boolean
            Dim depth(n - 1) As Integer
            parent = Enumerable.Repeat(-1, n).ToArray()
            For j As Integer = 0 To n - 1
                If rs(j) Is Nothing Then Continue For
                Dim pj As NG.Polygon = Factory.CreatePolygon(rs(j))
                For i As Integer = 0 To n - 1
                    If i <> j AndAlso rs(i) IsNot Nothing AndAlso areas(j) > areas(i) AndAlso pj.Covers(rs(i)) Then
                        encloses(j, i) = True
                        depth(i) += 1
                    End If
                Next
            Next
            For i As Integer = 0 To n - 1
                For j As Integer = 0 To n - 1
                    If encloses(j, i) AndAlso depth(j) = depth(i) - 1 AndAlso (parent(i) < 0 OrElse areas(j) < areas(parent(i))) Then parent(i) = j
                Next
            Next
            Return depth
        End Function

        Private Function PolygonToNts(polygon As Polygon) As NG.Geometry
            Dim parent As Integer() = Nothing, rings As NG.LinearRing() = Nothing
            Dim depth As Integer() = RingDepths(polygon, parent, rings)
            Dim result As New List(Of NG.Polygon)
            For i As Integer = 0 To rings.Length - 1
                If rings(i) Is Nothing OrElse depth(i) Mod 2 = 1 Then Continue For
                Dim holes As New List(Of NG.LinearRing)
                For k As Integer = 0 To rings.Length - 1
                    If parent(k) = i AndAlso depth(k) Mod 2 = 1 Then holes.Add(rings(k))
                Next
                result.Add(Factory.CreatePolygon(rings(i), holes.ToArray()))
            Next
            If result.Count = 1 Then Return result(0)
            Return Factory.CreateMultiPolygon(result.ToArray())
        End Function
    End Module
End Namespace
