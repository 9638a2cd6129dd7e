Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia

''' <summary>GeometryTools functions that no command calls: offsets, extension, labels, splines, Ms and random points.</summary>
Public Class GeometryToolsTests
    <Fact>
    Public Sub DoubleOffsetKeepsTheOriginalWhenOneSideComesOutEmpty()
        Dim app = NewApp()
        ' A closed 2-by-2 square stored as one line, whose inner offset can come out empty.
        Dim fc = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, Line(0, 0, 0, 2, 2, 2, 2, 0, 0, 0)).FeatureClass
        ' One dialog is shown and the feature count stays 1, so the original is kept and nothing
        ' is added.
        Assert.Single(Answering(Sub() EditTools.ET_OffsetDouble(fc, fc.Search(Nothing, False), 1, 0, 5, False, New InvalidArea(), Nothing, Nothing, app)))
        Assert.Equal(1, fc.FeatureCount(Nothing))
    End Sub

    <Fact>
    Public Sub ExtensionReachesAFarLineFromTheNearerEnd()
        Dim app = NewApp()
        ' A 10-unit line along x and a far vertical line at x 500 spanning y -50..50.
        Dim layer = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, Line(0, 0, 10, 0), Line(500, -50, 500, 50))
        Dim nearEnd As New ESRI.ArcGIS.Geometry.Point(), target As New ESRI.ArcGIS.Geometry.Point()
        nearEnd.PutCoords(10, 0)
        ' The target lies beyond the far line, and the extension must stop where it meets that
        ' line.
        target.PutCoords(600, 0)
        Dim ok As Boolean
        Assert.Empty(Answering(Sub() ok = EditTools.ET_ExtendPolyline2(layer.FeatureClass.Update(Nothing, False), layer, Nothing, nearEnd, target, Nothing, 0.01, New InvalidArea(), False, False, app)))
        Assert.True(ok)
        Dim shape As IPolyline = CType(layer.FeatureClass.GetFeature(1).Shape, IPolyline)
        ' The From point stays at 0 while the near end moves from 10 to 500.
        Assert.Equal({0.0, 500.0}, {shape.FromPoint.X, shape.ToPoint.X})
    End Sub

    <Fact>
    Public Sub PointAtDistanceIsLabelledWithTheFieldValue()
        Dim app = NewApp()
        Dim layer = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, Line(0, 0, 10, 0))
        ' Places a point graphic at distance 5 along the line and names it from the line's NAME
        ' value.
        Assert.Empty(Answering(Sub() GraphicsService.ET_GraphicPointAtDistance(layer.FeatureClass.Search(Nothing, False), "NAME", 5, Nothing, app)))
        Dim map = CType(CType(app.Document, IMxDocument).FocusMap, Map)
        Assert.Equal({"f1"}, map.Elements.Select(Function(e) CType(e, IElementProperties).Name))
    End Sub

    <Fact>
    Public Sub SplineOfPointSymmetricDataIsSymmetric()
        ' The four points are symmetric about (1.5, 0.5), since (x, y) maps to (3 − x, 1 − y)
        ' within the set.
        Dim pts = {0.0, 0.0, 1.0, 1.0, 2.0, 0.0, 3.0, 1.0}
        Dim given = Enumerable.Range(0, 4).Select(Function(k) New ETPoint With {.X = pts(2 * k), .Y = pts(2 * k + 1)}).ToArray()
        ' curve has 13 slots, 0 to 12, so index 6 is the middle and slots 5 and 7 mirror each
        ' other.
        Dim curve(12) As ETPoint
        GeometryFunctions.ET_T_Spline(given, 1, curve)
        ' By that symmetry the middle sample lies at the centre's y of 0.5, and samples 5 and 7
        ' sum to 1.
        Assert.Equal(0.5, curve(6).Y, 6)
        Assert.Equal(1.0, curve(5).Y + curve(7).Y, 6)
    End Sub

    <Fact>
    Public Sub MissingMsAreInterpolatedWithinTheirOwnPath()
        Dim line As New Polyline()
        CType(line, IMAware).MAware = True
        ' Two paths with Ms 0, NaN, 10 and 100, NaN, 200 at x steps of 10. Interpolating each
        ' missing M from its own path's neighbours gives 5 and 150.
        For Each part As Double() In {New Double() {0, 0, 10, Double.NaN, 20, 10}, New Double() {100, 100, 110, Double.NaN, 120, 200}}
            Dim path As New Path()
            For k As Integer = 0 To 4 Step 2
                Dim p As New ESRI.ArcGIS.Geometry.Point()
                p.PutCoords(part(k), 0)
                CType(p, IMAware).MAware = True
                p.M = part(k + 1)
                CType(path, IPointCollection).AddPoint(p)
            Next
            CType(line, IGeometryCollection).AddGeometry(path)
        Next
        Dim parts As IGeometryCollection = CType(GeometryFunctions.ET_InterpolateMs(line), IGeometryCollection)
        Assert.Equal({5.0, 150.0}, {CType(parts.Geometry(0), IPointCollection).Point(1).M, CType(parts.Geometry(1), IPointCollection).Point(1).M})
    End Sub

    <Fact(Timeout:=10000)>
    Public Async Function RandomPointsInAPolygonWithoutAreaAreNone() As Task
        ' The call runs on another task raced against a 5-second delay, so a call that never
        ' returns fails the test instead of hanging it. The 10-second timeout is the outer bound.
        Dim points = Task.Run(Function() GeometryFunctions.ET_PolygonRandomPoints(Square(0, 0, 0), 5))
        Assert.Same(points, Await Task.WhenAny(points, Task.Delay(5000)))
        ' A square of side 0 has no area, so no points come back.
        Assert.Equal(0, points.Result.PointCount)
    End Function
End Class
