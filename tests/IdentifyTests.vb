Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia

''' <summary>The four identify tools: the feature under the click measured in the shared form, highlighted by a named graphic until the button comes up.</summary>
Public Class IdentifyTests
    ''' <summary>A host whose view shows map x 0..800, y 0..600 at one unit a pixel (pixel y = 600 - y), the layer named as the identify layer.</summary>
    Private Shared Function Setup(kind As esriGeometryType, ParamArray shapes As IGeometry()) As Map
        Dim app = NewApp()
        AddLayer(app, "parcels", kind, shapes)
        Dim map As Map = CType(CType(app.Document, IMxDocument).FocusMap, Map)
        Dim env As New Envelope()
        env.PutCoords(0, 0, 800, 600)
        map.Extent = env
        SettingsModule.Settings.IdentifyLayer = "parcels"
        Return map
    End Function

    ''' <summary>A line of vertices (x, y, z) in a new class with Z values, added to the map as the identify layer.</summary>
    Private Shared Sub AddZLine(map As Map, ParamArray xyz As Double())
        Dim fc As New FeatureClass("heights", esriGeometryType.esriGeometryPolyline, Nothing, Nothing, True)
        Dim pc As IPointCollection = New Polyline()
        For i As Integer = 0 To xyz.Length - 1 Step 3
            Dim p As New ESRI.ArcGIS.Geometry.Point With {.Z = xyz(i + 2)}
            p.PutCoords(xyz(i), xyz(i + 1))
            pc.AddPoint(p)
        Next
        Dim f As IFeature = fc.CreateFeature()
        f.Shape = CType(pc, IGeometry)
        f.Store()
        Dim view As IEnvelope = map.Extent
        map.AddLayer(New FeatureLayer With {.Name = "heights", .FeatureClass = fc})
        map.Extent = view
        SettingsModule.Settings.IdentifyLayer = "heights"
    End Sub

    Private Shared Function Names(map As Map) As String()
        Return map.Elements.Select(Function(e) CType(e, IElementProperties).Name).ToArray()
    End Function

    ''' <summary>
    ''' Clicks the tool (its layer test, on a hidden field name, sends it to the layer prompt), presses at
    ''' the map point, checks the highlight while the button is down, and returns the grid's values.
    ''' </summary>
    Private Shared Function Identify(tool As BaseTool, map As Map, x As Integer, y As Integer, highlight As String, form As Func(Of IdentifyForm)) As String()
        tool.OnCreate(GeometryTools.AppState.hostApplication)
        Assert.Equal({"InputDialog2"}, Answering(AddressOf tool.OnClick, "parcels"))
        Assert.Empty(Answering(Sub() tool.OnMouseDown(1, 0, x, 600 - y)))
        Assert.Equal({highlight}, Names(map))
        tool.OnMouseUp(1, 0, x, 600 - y)
        Assert.Empty(map.Elements)
        Dim values As String() = form().dataGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value)).ToArray()
        Assert.True(tool.Deactivate())
        Assert.True(form().IsDisposed)
        Return values
    End Function

    <Fact>
    Public Sub NearestPointOnTheLineWithItsDistanceAlong()
        Dim map = Setup(esriGeometryType.esriGeometryPolyline, Line(0, 0, 100, 0))
        Dim grid = Identify(New ETIdentifyPoints(), map, 30, 2, "[color.identifyColor]", Function() AppState.g_pListNotices)
        Assert.Equal({"1", FormatNumber(30, 4), FormatNumber(0, 4), FormatNumber(30, 4), FormatNumber(0.3, 4)}, grid.Take(5))
    End Sub

    <Fact>
    Public Sub PolygonShapeStatistics()
        Dim map = Setup(esriGeometryType.esriGeometryPolygon, Square(0, 0, 10))
        Dim grid = Identify(New ETPolygonCharacteristics(), map, 5, 5, "[72374]", Function() AppState.infoWindow)
        ' Area, the smallest rectangle's sides, longest and shortest side, smallest and largest corner, polar moment of inertia, rectangle.
        Assert.Equal({"1", FormatNumber(100, 4), FormatNumber(10, 4), FormatNumber(10, 4), FormatNumber(10, 4), FormatNumber(10, 4), "90", "90"}, grid.Take(8))
        Assert.Equal(10000 / 6, CDbl(grid(8)), 6)
        Assert.Equal("True", grid(9))
    End Sub

    <Fact>
    Public Sub PolylineEndsLengthAndBearing()
        Dim map = Setup(esriGeometryType.esriGeometryPolyline, Line(0, 0, 3, 4))
        Dim grid = Identify(New ETPolylineCharacteristics(), map, 2, 2, "[72619]", Function() AppState.ET_Win)
        Assert.Equal({"1", FormatNumber(0, 4), FormatNumber(0, 4), FormatNumber(3, 4), FormatNumber(4, 4), FormatNumber(5, 4), "36[15529]52[15642]" & CStr(11.64) & """"}, grid.Take(7))
        Assert.Equal({"1", "1", "0", "True", "1", "False"}, grid.Skip(7).Take(6))
    End Sub

    <Fact>
    Public Sub PolylineSlopesInAClassWithHeights()
        Dim map = Setup(esriGeometryType.esriGeometryPolyline)
        AddZLine(map, 0, 0, 0, 4, 0, 3, 8, 0, 0)
        Dim tool As New ETPolylineCharacteristics()
        Assert.Empty(Answering(Sub() tool.OnMouseDown(1, 0, 2, 600)))
        Dim grid = AppState.ET_Win.dataGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value)).ToArray()
        tool.Deactivate()
        ' Length over the ground, highest and lowest Z, over-ground lengths rising and falling, steepest rise and fall, mean slopes up and down.
        Dim slope As String = FormatNumber(Math.Atan(0.75) * 180 / Math.PI, 6)
        Assert.Equal({FormatNumber(10, 6), FormatNumber(3, 6), FormatNumber(0, 6), FormatNumber(5, 6), FormatNumber(5, 6), slope, slope, slope, slope}, grid.Skip(13).Take(9))
    End Sub

    <Fact>
    Public Sub SegmentNearestTheClickIsTheQuarterArc()
        Dim first As New ESRI.ArcGIS.Geometry.Line()
        first.PutCoords(Pt(0, 0), Pt(10, 0))
        Dim arc As New CircularArc()
        arc.PutCoords(Pt(10, 10), Pt(10, 0), Pt(20, 10), esriArcOrientation.esriArcCounterClockwise)
        Dim shape As ISegmentCollection = New Polyline()
        shape.AddSegment(first)
        shape.AddSegment(arc)
        Dim map = Setup(esriGeometryType.esriGeometryPolyline, CType(shape, IGeometry))
        Dim grid = Identify(New ETSegmentCharacteristics(), map, 17, 3, "[72619]", Function() AppState.ET_frmSegmentCharacteristics)
        ' Ends, distances along to them, index, kind; then the chord's length and bearing, the central angle and the turn.
        Assert.Equal({FormatNumber(10, 4), FormatNumber(0, 4), FormatNumber(20, 4), FormatNumber(10, 4), FormatNumber(10, 4), FormatNumber(10 + 5 * Math.PI, 4), "1", "[72834]"}, grid.Skip(1).Take(8))
        Assert.Equal({FormatNumber(Math.Round(Math.Sqrt(200), 4), 4), "45[15529]0[15642]0""", FormatNumber(90, 4), "LeftTurn"}, grid.Skip(9).Take(4))
    End Sub

    <Fact>
    Public Sub ClickOnNothingClosesTheEmptyFormAndLargeLayersAreRefused()
        Dim map = Setup(esriGeometryType.esriGeometryPolygon, Square(0, 0, 10))
        Dim tool As New ETPolygonCharacteristics()
        Dim form As New IdentifyForm()
        Dim empty As Integer = -1
        AddHandler form.FormClosing, Sub() empty = form.dataGrid.Rows.Cast(Of DataGridViewRow)().Count(Function(r) r.Cells(1).Value Is Nothing)
        AppState.infoWindow = form
        Assert.Empty(Answering(Sub() tool.OnMouseDown(1, 0, 300, 300)))
        Assert.Equal(22, empty)
        Assert.True(form.IsDisposed)
        Assert.Empty(map.Elements)

        Dim squares = Enumerable.Range(0, 100).Select(Function(i) CType(Square(i * 20, 0, 10), IGeometry)).ToArray()
        map = Setup(esriGeometryType.esriGeometryPolygon, squares)
        Assert.Equal({"MessageBoxForm"}, Answering(Sub() tool.OnMouseDown(1, 0, 5, 595)))
        Assert.Empty(map.Elements)
    End Sub

    Private Shared Function Pt(x As Double, y As Double) As IPoint
        Dim p As New ESRI.ArcGIS.Geometry.Point()
        p.PutCoords(x, y)
        Return p
    End Function
End Class
