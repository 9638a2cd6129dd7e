Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia

''' <summary>The drawing toggles: arrows, nodes and vertices drawn over a layer after each redraw of the map.</summary>
Public Class DrawingToggleTests
    ''' <summary>A display that notes each point drawn with the angle its marker had at that moment.</summary>
    Private Class Recorder
        Implements IDisplay
        ''' <summary>
        ''' Each entry reads x,y@angle. The angle is rounded to 6 places so that 90 degrees compares
        ''' as text despite floating-point noise.
        ''' </summary>
        Public ReadOnly Points As New List(Of String)
        ''' <summary>
        ''' Holds the last symbol set. DrawPoint reads its angle at draw time, so one symbol object
        ''' turned between points still records each point's own angle.
        ''' </summary>
        Private m_symbol As IMarkerSymbol
        ''' <summary>
        ''' These are read-only auto properties, so the transformation stays Nothing and hDC stays
        ''' 0.
        ''' </summary>
        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IDisplay.DisplayTransformation
        Public ReadOnly Property hDC As Integer Implements IDisplay.hDC
        Public Sub StartDrawing(hDC As Integer, cacheID As Short) Implements IDisplay.StartDrawing
        End Sub
        Public Sub FinishDrawing() Implements IDisplay.FinishDrawing
        End Sub
        Public Sub SetSymbol(symbol As ISymbol) Implements IDisplay.SetSymbol
            m_symbol = CType(symbol, IMarkerSymbol)
        End Sub
        Public Sub DrawPoint(geometry As IGeometry) Implements IDisplay.DrawPoint
            Dim p As IPoint = CType(geometry, IPoint)
            Points.Add(p.X & "," & p.Y & "@" & Math.Round(m_symbol.Angle, 6))
        End Sub
        ''' <summary>
        ''' Lines and polygons are ignored; only points are recorded.
        ''' </summary>
        Public Sub DrawPolyline(geometry As IGeometry) Implements IDisplay.DrawPolyline
        End Sub
        Public Sub DrawPolygon(geometry As IGeometry) Implements IDisplay.DrawPolygon
        End Sub
    End Class

    Private Shared Function MapOf(app As MxApplication) As Map
        Return CType(CType(app.Document, IMxDocument).FocusMap, Map)
    End Function

    Private Shared Function Drawn(map As Map) As String()
        ' Returns everything drawn on the map's screen display so far, in drawing order. Each
        ' entry is cast to IPoint, so only points may have been drawn.
        Return CType(map.ScreenDisplay, ScreenDisplay).Drawn.Select(Function(g) CType(g, IPoint).X & "," & CType(g, IPoint).Y).ToArray()
    End Function

    Private Shared Function Coords(points As IPointCollection) As String()
        ' Sorted as text so the result doesn't depend on the order the analysis returns points.
        ' Repeated points stay, such as the two 0,0 entries of a closed ring.
        Return Enumerable.Range(0, points.PointCount).Select(Function(i) points.Point(i).X & "," & points.Point(i).Y).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub ArrowPointsSitAtEachLineEndTurnedAlongIt()
        Dim app = NewApp()
        Dim lines = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, Line(0, 0, 10, 0), Line(0, 0, 0, 10))
        Dim display As New Recorder()
        Dim arrow As New ArrowMarkerSymbol()
        Dim bOn As Boolean = True
        ' The limit of 10 admits both lines. Each line's end point gets an arrow turned along it:
        ' 0 degrees for the line along x and 90 for the line along y.
        Assert.True(GeometryAnalysis.ET_ArrowPoints(MapOf(app), lines.FeatureClass, Nothing, "window", bOn, display, arrow, arrow, 10, 1))
        Assert.Equal({"10,0@0", "0,10@90"}, display.Points)
        ' More lines in the window than allowed switches the toggle off and draws nothing.
        Assert.False(GeometryAnalysis.ET_ArrowPoints(MapOf(app), lines.FeatureClass, Nothing, "window", bOn, display, arrow, arrow, 1, 1))
        ' The toggle flag is passed by reference and comes back switched off.
        Assert.False(bOn)
        Assert.Equal(2, display.Points.Count)
    End Sub

    <Fact>
    Public Sub NodeAnalysisFindsDanglesAndPseudoNodes()
        Dim app = NewApp()
        ' Three segments run along y = 0 with a branch up from 10,0. The points 0,0, 30,0 and
        ' 10,10 each end one line (dangles), 20,0 joins two (a pseudo node) and 10,0 joins three.
        Dim network = AddLayer(app, "network", esriGeometryType.esriGeometryPolyline, Line(0, 0, 10, 0), Line(10, 0, 20, 0), Line(20, 0, 30, 0), Line(10, 0, 10, 10))
        ' Three lines join 0,0 and 10,0, so both nodes meet three lines and neither kind is found.
        Dim closed = AddLayer(app, "closed", esriGeometryType.esriGeometryPolyline, Line(0, 0, 10, 0), Line(0, 0, 5, 5, 10, 0), Line(0, 0, 5, -5, 10, 0))
        Dim bOn As Boolean = True
        ' Runs the node analysis on a layer for the given kind with a limit of 100 and returns the
        ' sorted coordinates.
        Dim Nodes = Function(layer As IFeatureLayer, kind As String) Coords(GeometryAnalysis.ET_AnalyseNodes(MapOf(app), layer, Nothing, EmbeddedResources.MSGs(17009), kind, False, 100, bOn))
        Assert.Equal({"0,0", "10,10", "30,0"}, Nodes(network, "end points"))
        Assert.Equal({"20,0"}, Nodes(network, "start points"))
        Assert.Empty(Nodes(closed, "end points"))
        Assert.Empty(Nodes(closed, "start points"))
    End Sub

    <Fact>
    Public Sub VerticesOfTwoPolygons()
        Dim app = NewApp()
        Dim polys = AddLayer(app, "polys", esriGeometryType.esriGeometryPolygon, Square(0, 0, 10), Square(20, 0, 10))
        Dim bOn As Boolean = True
        Dim vertices = GeometryAnalysis.ET_GetVertices(MapOf(app), polys, Nothing, bOn, 100)
        ' The ten points are each square's five ring points, so 0,0 and 20,0 each appear twice.
        Assert.Equal({"0,0", "0,0", "0,10", "10,0", "10,10", "20,0", "20,0", "20,10", "30,0", "30,10"}, Coords(vertices))
    End Sub

    <Fact>
    Public Sub ArrowsToggleDrawsOnRedrawWhileEditing()
        Dim app = NewApp()
        Dim lines = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, Line(0, 0, 10, 0), Line(0, 0, 0, 10))
        Dim command As New ETDrawArrows()
        command.OnCreate(app)
        SetMember(command, "m_pEditor", app.Editor)
        SetMember(command, "m_pEditorEvents", app.Editor)
        Assert.False(command.Enabled)
        ' The command is enabled only inside the edit session.
        app.Editor.StartEditing(CType(lines.FeatureClass, IDataset).Workspace)
        Assert.True(command.Enabled)
        command.OnClick()
        Assert.True(command.Checked)
        ' The location setting is compared with a hidden name, so the arrows go to the lines' middles.
        Assert.Equal({"5,0", "0,5"}, Drawn(MapOf(app)))
        ' Ending the session without saving disables the command. The refresh that follows adds no
        ' points, so the count stays 2.
        app.Editor.StopEditing(False)
        Assert.False(command.Enabled)
        MapOf(app).Refresh()
        Assert.Equal(2, Drawn(MapOf(app)).Length)
    End Sub

    <Fact>
    Public Sub NodesToggleAnalysesTheEditLayerOnRedraw()
        Dim app = NewApp()
        ' One hundred vertical lines, at x 0 to 99.
        Dim lines = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, Enumerable.Range(0, 100).Select(Function(i) CType(Line(i, 0, i, 10), IGeometry)).ToArray())
        Dim command As New ETDrawNodes()
        command.OnCreate(app)
        SetMember(command, "m_pEditor", app.Editor)
        SetMember(command, "m_pEditorEvents", app.Editor)
        app.Editor.StartEditing(CType(lines.FeatureClass, IDataset).Workspace)
        Assert.True(command.Enabled)
        ' Unregistered, the analysis refuses the 100 lines of the edit layer and switches the toggle off.
        Assert.Equal({"MessageBoxForm"}, Answering(AddressOf command.OnClick))
        Assert.False(command.Checked)
        Assert.Empty(Drawn(MapOf(app)))
    End Sub

    <Fact>
    Public Sub VerticesTogglesDrawTheNamedLayerOnRedraw()
        Dim app = NewApp()
        AddLayer(app, "polys", esriGeometryType.esriGeometryPolygon, Square(0, 0, 10))
        ' Each vertex toggle reads its layer by name from its own setting.
        SettingsModule.Settings.VerticesLayer2 = "polys"
        SettingsModule.Settings.VerticesLayer3 = "polys"
        For Each command As ESRI.ArcGIS.ADF.BaseClasses.BaseCommand In {New ETDrawVertices2(), New ETDrawVertices3()}
            command.OnCreate(app)
            ' Drawn accumulates across both commands, so the count before each click is kept in
            ' order to compare only that click's points.
            Dim before As Integer = Drawn(MapOf(app)).Length
            command.OnClick()
            Assert.True(command.Checked)
            ' The square's ring in order: up the left side, across the top, down the right and
            ' back to the start.
            Assert.Equal({"0,0", "0,10", "10,10", "10,0", "0,0"}, Drawn(MapOf(app)).Skip(before))
            command.OnClick()
            ' A second click switches the toggle off and draws nothing more.
            Assert.Equal(before + 5, Drawn(MapOf(app)).Length)
        Next
    End Sub
End Class
