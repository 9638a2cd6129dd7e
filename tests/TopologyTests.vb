Imports System.IO
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia

''' <summary>Polygons built from lines by clsTopology, and the GeometryConverter chain around it.</summary>
Public Class TopologyTests

    ''' <summary>The twelve unit segments of a 2 by 2 grid over (0,0)-(2,2), so some nodes lie on the axes.</summary>
    Private Shared Function GridSegments() As List(Of Double())
        ' Each pass of the two loops adds one horizontal and one vertical unit segment, so the
        ' grid has 3 × 2 × 2 = 12 segments. For example, a=0 and b=1 give (1,0)-(2,0) and
        ' (0,1)-(0,2).
        Dim segs As New List(Of Double())
        For a As Integer = 0 To 2
            For b As Integer = 0 To 1
                segs.Add({b, a, b + 1, a})
                segs.Add({a, b, a, b + 1})
            Next
        Next
        Return segs
    End Function

    Private Shared Function Pline(id As Integer, ParamArray pts As Double()()) As clsET_Pline
        ' Each point array gives x and y, then 0, then an optional third value cast to Short, or 0
        ' when it is absent. LineClosedByArcGivesHalfDisc sets that value to 1 on the middle point
        ' of its arc.
        Return New clsET_Pline(id, pts.Select(Function(p) New clsET_Point(p(0), p(1), 0, CShort(If(p.Length > 2, p(2), 0)))).ToList())
    End Function

    Private Shared Function GridPlines() As List(Of clsET_Pline)
        ' The Select index numbers the two-point plines 0 to 11, in the same order as
        ' GridSegments.
        Return GridSegments().Select(Function(s, i) Pline(i, {s(0), s(1)}, {s(2), s(3)})).ToList()
    End Function

    ''' <summary>createTopologyM, removeDangles, constructPolygons and createPolygonsM in turn.</summary>
    Private Shared Function Build(plines As List(Of clsET_Pline)) As List(Of clsET_Polygon)
        Dim topo As New clsTopology()
        ' Any negative return from createTopologyM is accepted, while each later step must return
        ' uSUCCESS exactly. Nothing stands where FileVariantsRoundTripTheGrid passes a frmRun.
        Assert.True(topo.createTopologyM(plines, Nothing) < 0)
        Assert.Equal(CInt(frmRun.enumReturn.uSUCCESS), topo.removeDangles(Nothing))
        Assert.Equal(CInt(frmRun.enumReturn.uSUCCESS), topo.constructPolygons(Nothing))
        Return topo.createPolygonsM(Nothing)
    End Function

    ''' <summary>Twice the signed area of a closed point list, counter-clockwise positive.</summary>
    Private Shared Function Area2(pts As IEnumerable(Of Double())) As Double
        Dim p As Double()() = pts.ToArray()
        ' This is the shoelace sum over the p.Length-1 consecutive pairs, so the ring must repeat
        ' its first point at the end. For (0,0),(0,1),(1,1),(1,0),(0,0) the terms are 0, -1, -1,
        ' 0, giving -2, which is clockwise.
        Return Enumerable.Range(0, p.Length - 1).Sum(Function(i) p(i)(0) * p(i + 1)(1) - p(i + 1)(0) * p(i)(1))
    End Function

    Private Shared Function Areas(bag As IGeometryCollection) As Double()
        ' Sorting the areas lets the tests compare results regardless of the order in which
        ' polygons come out.
        Return Enumerable.Range(0, bag.GeometryCount).Select(Function(i) CType(bag.Geometry(i), IArea).Area).OrderBy(Function(a) a).ToArray()
    End Function

    <Fact>
    Public Sub GridOfLinesGivesFourClockwiseSquares()
        Dim polygons As List(Of clsET_Polygon) = Build(GridPlines())
        Assert.Equal(4, polygons.Count)
        For Each pg As clsET_Polygon In polygons
            ' Five points means the four corners plus the first one repeated to close the ring.
            Assert.Equal(5, pg.outerRing.Count)
            Assert.Empty(pg.innerRings)
            Assert.Equal(-2.0, Area2(pg.outerRing.Select(Function(p) New Double() {p.x, p.y})))
        Next
        ' Each square is identified by its lower-left corner. The keys are sorted as strings, so
        ' the expected array is in that order.
        Assert.Equal({"0 0", "0 1", "1 0", "1 1"}, polygons.Select(Function(pg) pg.outerRing.Min(Function(p) p.x) & " " & pg.outerRing.Min(Function(p) p.y)).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub SquareWithIslandAndDangleGivesSquareWithHoleAndIsland()
        ' The plines are a 4 by 4 square made of four edges, a closed 1 by 1 island inside it, and
        ' a dangle running from the corner (4,4) out to (5,5).
        Dim plines As New List(Of clsET_Pline) From {
            Pline(0, {0, 0}, {4, 0}), Pline(1, {4, 0}, {4, 4}), Pline(2, {4, 4}, {0, 4}), Pline(3, {0, 4}, {0, 0}),
            Pline(4, {1, 1}, {2, 1}, {2, 2}, {1, 2}, {1, 1}), Pline(5, {4, 4}, {5, 5})}
        Dim polygons As List(Of clsET_Polygon) = Build(plines)
        Assert.Equal(2, polygons.Count)
        Assert.Equal({0, 1}, polygons.Select(Function(pg) pg.innerRings.Count).OrderBy(Function(n) n).ToArray())
        ' No ring may reach x = 5, so the dangle must not survive into any polygon.
        Assert.DoesNotContain(polygons, Function(pg) pg.outerRing.Any(Function(p) p.x = 5))
        Dim bag As IGeometryCollection = GeometryConverter.ETE_CreateArcPolygons(polygons, 0)
        ' The island has area 1, and the outer polygon has 16 - 1 = 15 because the island is cut
        ' out of it as a hole.
        Assert.Equal({1.0, 15.0}, Areas(bag))
    End Sub

    <Fact>
    Public Sub LineClosedByArcGivesHalfDisc()
        ' The straight chord runs from (1,5) to (5,5). The test expects the second line, whose
        ' middle point (3,5) carries 1, to come out as a circular arc of radius 2.
        Dim plines As New List(Of clsET_Pline) From {Pline(0, {1, 5}, {5, 5}), Pline(1, {5, 5}, {3, 5, 1}, {1, 5})}
        Dim polygons As List(Of clsET_Polygon) = Build(plines)
        Assert.Single(polygons)
        Dim bag As IGeometryCollection = GeometryConverter.ETE_CreateArcPolygons(polygons, 0)
        Dim pg As IPolygon = CType(bag.Geometry(0), IPolygon)
        ' Half a disc of radius 2 has area π × 2² / 2 = 2π, compared to 9 decimal places.
        Assert.Equal(2 * Math.PI, CType(pg, IArea).Area, 9)
        ' YMax = 5 + 2 shows that the arc bulges upward from the chord.
        Assert.Equal(7.0, pg.Envelope.YMax, 9)
        Dim segs As ISegmentCollection = CType(pg, ISegmentCollection)
        Dim arc As ICircularArc = Enumerable.Range(0, segs.SegmentCount).Select(Function(i) segs.Segment(i)).OfType(Of ICircularArc)().Single()
        Assert.Equal(2.0, arc.Radius, 9)
        Assert.False(arc.IsCounterClockwise)
    End Sub

    <Fact>
    Public Sub FileVariantsRoundTripTheGrid()
        Dim inFile As String = IO.Path.GetTempFileName(), outFile As String = IO.Path.GetTempFileName()
        ' Each record is an Int32 id, an Int32 point count, then x, y as doubles and an Int16 per
        ' point. That is 4 + 4 + 2 × 18 = 44 bytes, and 12 records make 528 bytes.
        Using w As New BinaryWriter(File.Create(inFile))
            Dim segs As List(Of Double()) = GridSegments()
            For i As Integer = 0 To segs.Count - 1
                w.Write(i)
                w.Write(2)
                For k As Integer = 0 To 2 Step 2
                    w.Write(segs(i)(k)) : w.Write(segs(i)(k + 1)) : w.Write(CShort(0))
                Next
            Next
        End Using
        Dim topo As New clsTopology()
        Using form As New frmRun()
            Assert.Equal(-9, topo.createTopology(inFile, form))
            ' Progress runs in percent of the file read: a 528-byte file reports up to 90 of 100.
            Assert.Equal(100, form.pbProgress.Maximum)
            Assert.Equal(90, form.pbProgress.Value)
        End Using
        ' The results of these two steps are not asserted here; only the file output is checked.
        topo.removeDangles(Nothing)
        topo.constructPolygons(Nothing)
        Assert.Equal(CInt(frmRun.enumReturn.uSUCCESS), topo.createPolygons(outFile, Nothing))
        Using r As New BinaryReader(File.OpenRead(outFile))
            Assert.Equal(4, r.ReadInt32())
            For n As Integer = 1 To 4
                ' Each polygon is written with seven points. Only the first five, the closed ring,
                ' are checked for area, and the seventh must be 0, 0, -1. The sixth is read but
                ' not checked.
                Assert.Equal(7, r.ReadInt32())
                Dim pts As List(Of Double()) = Enumerable.Range(0, 7).Select(Function(i) New Double() {r.ReadDouble(), r.ReadDouble(), r.ReadInt16()}).ToList()
                Assert.Equal(-2.0, Area2(pts.Take(5)))
                Assert.Equal({0.0, 0.0, -1.0}, pts(6))
            Next
        End Using
        File.Delete(inFile)
        File.Delete(outFile)
    End Sub

    <Fact>
    Public Sub BagOfPolylinesGivesTheEnclosedPolygons()
        Dim bag As IGeometryCollection = New GeometryBag()
        ' Four numbers per segment give seven segments: the outline of the 2 by 1 rectangle split
        ' at (1,0) and (1,1), plus the divider from (1,0) to (1,1).
        Dim s As Double() = {0, 0, 1, 0, 1, 0, 2, 0, 2, 0, 2, 1, 2, 1, 1, 1, 1, 1, 0, 1, 0, 1, 0, 0, 1, 0, 1, 1}
        For i As Integer = 0 To s.Length - 1 Step 4
            Dim pl As IPointCollection = New Polyline()
            pl.AddPoint(New ESRI.ArcGIS.Geometry.Point With {.X = s(i), .Y = s(i + 1)})
            pl.AddPoint(New ESRI.ArcGIS.Geometry.Point With {.X = s(i + 2), .Y = s(i + 3)})
            bag.AddGeometry(CType(pl, IGeometry))
        Next
        Dim arc As ICircularArc = New CircularArc()
        ' The centre is (1,1), so the radius is 1. Going clockwise from (0,1) to (2,1) passes over
        ' (1,2), forming a semicircle above the top edge with area π/2.
        arc.PutCoords(New ESRI.ArcGIS.Geometry.Point With {.X = 1, .Y = 1}, New ESRI.ArcGIS.Geometry.Point With {.X = 0, .Y = 1},
                      New ESRI.ArcGIS.Geometry.Point With {.X = 2, .Y = 1}, esriArcOrientation.esriArcClockwise)
        Dim arcLine As ISegmentCollection = New Polyline()
        arcLine.AddSegment(CType(arc, ISegment))
        bag.AddGeometry(CType(arcLine, IGeometry))
        Dim polygons As IGeometryCollection = GeometryConverter.GetPolygomsGeometryBagFromPolylines(bag, Nothing, False)
        Dim expected As Double() = {1.0, 1.0, Math.PI / 2}
        Assert.Equal(expected.OrderBy(Function(a) a).ToArray(), Areas(polygons), New RoundedComparer())
        ' ET_GenerateIntersectArea with True must produce the same sorted areas as the bag built
        ' from polylines.
        Assert.Equal(Areas(polygons), Areas(GeometryConverter.ET_GenerateIntersectArea(bag, Nothing, True)), New RoundedComparer())
    End Sub

    Private Class RoundedComparer
        Implements IEqualityComparer(Of Double)
        Public Overloads Function Equals(a As Double, b As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            Return Math.Abs(a - b) < 0.000000001
        End Function
        Public Overloads Function GetHashCode(a As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            ' A constant hash keeps values that differ by less than the 1e-9 tolerance from
            ' hashing apart, leaving Equals to decide.
            Return 0
        End Function
    End Class
End Class
