Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia

''' <summary>ETDrawCircle: a circle dragged on the map is stored in the edit layer as a polygon, or as its outline splitting the lines it crosses.</summary>
Public Class DrawCircleTests
    ''' <summary>The tool behind the licence check on a new layer, in an edit session, one map unit a pixel, densifying by 1.</summary>
    Private Shared Function Setup(ByRef app As MxApplication, kind As esriGeometryType, ParamArray shapes As IGeometry()) As ETDrawCircle
        ' Each call makes a fresh application, so layers, settings and operation counts start
        ' over.
        app = NewApp()
        Dim layer As FeatureLayer = AddLayer(app, "target", kind, shapes)
        Dim tool As New ETDrawCircle()
        tool.OnCreate(app)
        Assert.False(tool.Enabled)
        SetMember(tool, "m_pEditor", app.Editor)
        SetMember(tool, "m_pEditorEvents", app.Editor)
        SetMember(tool, "pSnapEnvironment", app.Editor)
        SetMember(tool, "m_pLastVisitedMapPoint", New ESRI.ArcGIS.Geometry.Point())
        app.Editor.StartEditing(CType(layer.FeatureClass, IDataset).Workspace)
        Dim frame As New Envelope()
        frame.PutCoords(0, 0, 800, 600)
        CType(app.Document, IMxDocument).ActiveView.Extent = frame
        ' DenTol1 = 1 and DenTol2 = 0 make the stored circle a densified ring, which is why areas
        ' are checked within a range around 100π.
        SettingsModule.Settings.DenTol1 = 1
        SettingsModule.Settings.DenTol2 = 0
        ' OnClick activates the tool before any mouse event reaches it.
        tool.OnClick()
        Return tool
    End Function

    Private Shared Sub Pixels(app As MxApplication, x As Double, y As Double, ByRef px As Integer, ByRef py As Integer)
        ' Converts map coordinates to pixels through the host display, so the mouse events carry
        ' positions the tool turns back into map units.
        ArcMapHost.HostLayers.ToPixels(app, x, y, px, py)
    End Sub

    ''' <summary>Presses at the centre, drags to a point of the circle and releases; returns the boxes shown.</summary>
    Private Shared Function Drag(app As MxApplication, tool As ETDrawCircle, cx As Double, cy As Double, ex As Double, ey As Double) As List(Of String)
        Dim px1, py1, px2, py2 As Integer
        Pixels(app, cx, cy, px1, py1)
        Pixels(app, ex, ey, px2, py2)
        ' A move without buttons comes before the press, as a real cursor arrives before pressing,
        ' and the release ends the drag. Answering returns the names of the forms shown, so an
        ' empty list means no dialog appeared.
        Return Answering(Sub()
                             tool.OnMouseMove(0, 0, px1, py1)
                             tool.OnMouseDown(1, 0, px1, py1)
                             tool.OnMouseMove(1, 0, px2, py2)
                             tool.OnMouseUp(1, 0, px2, py2)
                         End Sub)
    End Function

    Private Shared Function Features(app As MxApplication) As List(Of IFeature)
        ' Collects every feature of the first map layer through an unfiltered cursor, stopping
        ' when NextFeature returns Nothing.
        Dim fc As IFeatureClass = CType(CType(app.Document, IMxDocument).FocusMap.Layer(0), IFeatureLayer).FeatureClass
        Dim list As New List(Of IFeature)
        Dim cursor As IFeatureCursor = fc.Search(Nothing, False)
        Dim f As IFeature = cursor.NextFeature()
        While f IsNot Nothing
            list.Add(f)
            f = cursor.NextFeature()
        End While
        Return list
    End Function

    Private Shared Function Areas(app As MxApplication) As Double()
        ' The areas are sorted ascending so that the checks don't depend on storage order. The
        ' expected lists in the priority test are written in that order.
        Return Features(app).Select(Function(f) CType(f.Shape, IArea).Area).OrderBy(Function(a) a).ToArray()
    End Function

    <Fact>
    Public Sub ACircleOfRadiusTenOnAnEmptyPolygonLayerIsOnePolygonOfAreaNear314()
        Dim app As MxApplication = Nothing
        Dim tool = Setup(app, esriGeometryType.esriGeometryPolygon)
        ' The drag from (300,300) to (310,300) gives radius 10, whose true area is 100π ≈ 314.16.
        Assert.Empty(Drag(app, tool, 300, 300, 310, 300))
        Assert.Equal(1, Areas(app).Length)
        Assert.InRange(Areas(app)(0), 313.0, 314.2)
        Assert.Equal("Draw Circle", app.Editor.LastOperation)
        ' The single stored circle counts as one edit operation in the layer's workspace.
        Assert.Equal(1, CType(CType(Features(app)(0).Class, IDataset).Workspace, Workspace).OperationCount)
    End Sub

    ''' <summary>A square covering the circle's right part (the segment beyond x = 305, area about 61): each priority gives its own result.</summary>
    <Fact>
    Public Sub EachPriorityResolvesTheOverlapWithAnExistingPolygonItsOwnWay()
        ' Worked numbers: the rectangle 305..330 by 280..320 has area 25 × 40 = 1000 and spans the
        ' circle's y range of 290..310. The part of the radius-10 circle beyond x = 305 is
        ' 100·acos(0.5) − 5·√75 ≈ 104.72 − 43.30 ≈ 61.4.
        Dim circle As Double = 313.6, overlap As Double = 61.4, square As Double = 1000
        ' Priority -2 keeps both shapes whole, and -1 leaves only the square less the overlap.
        ' Priority 0 cuts the overlap from the circle, 1 makes the overlap its own polygon and
        ' cuts it from both, and 2 cuts it from the square.
        Dim expected As New Dictionary(Of Short, Double()) From {
            {-2, {circle, square}},
            {-1, {square - overlap}},
            {0, {circle - overlap, square}},
            {1, {overlap, circle - overlap, square - overlap}},
            {2, {circle, square - overlap}}}
        For Each priority As Short In expected.Keys
            Dim app As MxApplication = Nothing
            ' A fresh app for each priority checks each result on its own. The priority is set
            ' only after the tool has been activated.
            Dim tool = Setup(app, esriGeometryType.esriGeometryPolygon, Rectangle(305, 280, 330, 320))
            SettingsModule.Settings.Priority = priority
            Assert.Empty(Drag(app, tool, 300, 300, 300, 310))
            Dim got As Double() = Areas(app)
            ' The message names the priority and the areas found, so a failing case shows what it
            ' got.
            Assert.True(expected(priority).Length = got.Length, "priority " & priority & ": " & String.Join(", ", got))
            For i As Integer = 0 To got.Length - 1
                ' The ±1.5 margin covers the densified circle's shortfall from the exact areas.
                Assert.InRange(got(i), expected(priority)(i) - 1.5, expected(priority)(i) + 1.5)
            Next
        Next
    End Sub

    Private Shared Function Rectangle(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As IGeometry
        Dim pc As IPointCollection = New Polygon()
        ' Five points, the last repeating the first to close the ring: up the left side, across
        ' the top, down the right and back.
        For Each xy As Double() In {({x1, y1}), ({x1, y2}), ({x2, y2}), ({x2, y1}), ({x1, y1})}
            Dim p As New ESRI.ArcGIS.Geometry.Point()
            p.PutCoords(xy(0), xy(1))
            pc.AddPoint(p)
        Next
        Return CType(pc, IGeometry)
    End Function

    <Fact>
    Public Sub OnALineLayerTheOutlineIsStoredAndSplitsTheLineItCrossesKeepingItsAttributes()
        Dim app As MxApplication = Nothing
        ' The line from x 270 to 330 crosses the circle at x 290 and 310, giving three 20-unit
        ' pieces. The outline of about 2π·10 ≈ 62.83 is stored as new features.
        Dim tool = Setup(app, esriGeometryType.esriGeometryPolyline, Line(270, 300, 330, 300))
        SettingsModule.Settings.Pl_PolygonAction = "POLYGON"
        Assert.Empty(Drag(app, tool, 300, 300, 300, 310))
        Dim all = Features(app)
        ' Field 2 holds f1 on the original line, which tells its pieces apart from the outline
        ' features.
        Dim pieces = all.Where(Function(f) CStr(f.Value(2)) = "f1").Select(Function(f) CType(f.Shape, IPolyline).Length).OrderBy(Function(l) l).ToArray()
        Assert.Equal(3, pieces.Length)
        For Each length As Double In pieces
            Assert.InRange(length, 19.9, 20.1)
        Next
        Dim outline As Double = all.Where(Function(f) CStr(f.Value(2)) <> "f1").Sum(Function(f) CType(f.Shape, IPolyline).Length)
        Assert.InRange(outline, 62.5, 62.9)
    End Sub

    ''' <summary>With the action POLYLINE the outline is not stored; a line crossing the circle eight times is split at every crossing.</summary>
    <Fact>
    Public Sub AsPolylineTheOutlineOnlySplitsALineAtAllItsCrossings()
        Dim app As MxApplication = Nothing
        ' Four horizontal runs at y 294, 298, 302 and 306, each from x 280 to 320, are joined by
        ' 4-unit verticals at x 320 and 280. Each run crosses the radius-10 circle twice (x = 300
        ' ± 8 or ± 9.8), while the verticals lie 20 units out and cross nothing: 8 crossings, 9
        ' pieces.
        Dim zigzag = Line(280, 294, 320, 294, 320, 298, 280, 298, 280, 302, 320, 302, 320, 306, 280, 306)
        Dim tool = Setup(app, esriGeometryType.esriGeometryPolyline, zigzag)
        SettingsModule.Settings.Pl_PolygonAction = "POLYLINE"
        Assert.Empty(Drag(app, tool, 300, 300, 300, 310))
        Dim all = Features(app)
        Assert.Equal(9, all.Count)
        Assert.All(all, Sub(f) Assert.Equal("f1", f.Value(2)))
        ' The pieces' lengths must add up to the original 4·40 + 3·4 = 172, so no stretch is lost
        ' or doubled.
        Assert.Equal(zigzag.Length, all.Sum(Function(f) CType(f.Shape, IPolyline).Length), 6)
    End Sub

    ''' <summary>Key R sets the radius: a press then draws that circle at once; a radius of 0 is refused and a drag draws nothing.</summary>
    <Fact>
    Public Sub AKeyedInRadiusDrawsOnAPressAndARadiusOfZeroDrawsNothing()
        Dim app As MxApplication = Nothing
        Dim tool = Setup(app, esriGeometryType.esriGeometryPolygon)
        Dim px, py As Integer
        Pixels(app, 300, 300, px, py)
        ' The move tells the tool where the cursor is before the key is pressed.
        tool.OnMouseMove(0, 0, px, py)
        ' Answering 0 to the radius box brings a message refusing it, and the drag that follows
        ' then stores nothing.
        Assert.Equal({"InputDialog3", "MessageBoxForm"}, Answering(Sub() tool.OnKeyUp(Windows.Forms.Keys.R, 0), "0"))
        Assert.Empty(Drag(app, tool, 300, 300, 310, 300))
        Assert.Empty(Areas(app))
        ' Answering 10 shows only the input box, and the press that follows draws the radius-10
        ' circle without any drag.
        Assert.Equal({"InputDialog3"}, Answering(Sub() tool.OnKeyUp(Windows.Forms.Keys.R, 0), "10"))
        Assert.Empty(Answering(Sub()
                                   tool.OnMouseMove(0, 0, px, py)
                                   tool.OnMouseDown(1, 0, px, py)
                               End Sub))
        Assert.Equal(1, Areas(app).Length)
        Assert.InRange(Areas(app)(0), 313.0, 314.2)
    End Sub
End Class
