Imports System.Reflection
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia
Imports S = GeometryTools.EmbeddedResources

''' <summary>
''' ETMoveSharedNode: a press on a node places the anchor, a second press on it starts the drag, the release rewrites
''' every feature meeting there in one edit operation. The rewrite selects by hidden codes the tool's own tags would
''' have to equal; with the placeholders the features are stored unchanged, so the move itself is tested from there,
''' with the tool's tags given by those same accessors.
''' </summary>
Public Class MoveSharedNodeTests
    Private Shared Function Setup(ByRef app As MxApplication, kind As esriGeometryType, ParamArray shapes As IGeometry()) As ETMoveSharedNode
        app = NewApp()
        Dim layer As FeatureLayer = AddLayer(app, "target", kind, shapes)
        Dim tool As New ETMoveSharedNode()
        tool.OnCreate(app)
        Assert.False(tool.Enabled)
        SetMember(tool, "cmdEditor", app.Editor)
        SetMember(tool, "m_pEditorEvents", app.Editor)
        SetMember(tool, "pSnapEnv", app.Editor)
        SetMember(tool, "currentPoint", New ESRI.ArcGIS.Geometry.Point())
        app.Editor.StartEditing(CType(layer.FeatureClass, IDataset).Workspace)
        Assert.True(tool.Enabled)
        Dim frame As New Envelope()
        frame.PutCoords(0, 0, 800, 600)
        CType(app.Document, IMxDocument).ActiveView.Extent = frame
        tool.OnClick()
        Return tool
    End Function

    ''' <summary>Presses on the node twice (anchor, then drag), drags to the new place and releases; returns the boxes shown.</summary>
    Private Shared Function MoveNode(app As MxApplication, tool As ETMoveSharedNode, x As Double, y As Double, nx As Double, ny As Double) As List(Of String)
        Dim px, py, qx, qy As Integer
        ArcMapHost.HostLayers.ToPixels(app, x, y, px, py)
        ArcMapHost.HostLayers.ToPixels(app, nx, ny, qx, qy)
        Return Answering(Sub()
                             tool.OnMouseMove(0, 0, px, py)
                             tool.OnMouseDown(1, 0, px, py)
                             tool.OnMouseUp(1, 0, px, py)
                             tool.OnMouseMove(0, 0, px, py)
                             tool.OnMouseDown(1, 0, px, py)
                             tool.OnMouseMove(1, 0, qx, qy)
                             tool.OnMouseUp(1, 0, qx, qy)
                         End Sub)
    End Function

    Private Shared Function Recorded(tool As ETMoveSharedNode) As Dictionary(Of Integer, String)
        Return CType(GetType(ETMoveSharedNode).GetField("pDragPointDic", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(tool), Dictionary(Of Integer, String))
    End Function

    Private Shared Function Vertices(fc As IFeatureClass, oid As Integer) As Double()
        Dim pc As IPointCollection = CType(fc.GetFeature(oid).Shape, IPointCollection)
        Return Enumerable.Range(0, pc.PointCount).SelectMany(Function(i) {pc.Point(i).X, pc.Point(i).Y}).ToArray()
    End Function

    Private Shared Function At(x As Double, y As Double) As IPoint
        Dim p As New ESRI.ArcGIS.Geometry.Point()
        p.PutCoords(x, y)
        Return p
    End Function

    <Fact>
    Public Sub ThreeLinesMeetingAtANodeAllFollowItToItsNewPlace()
        Dim app As MxApplication = Nothing
        Dim tool = Setup(app, esriGeometryType.esriGeometryPolyline,
                         Line(100, 100, 150, 120, 200, 200), Line(300, 100, 250, 150, 200, 200), Line(200, 200, 210, 300, 200, 400))
        Dim fc As IFeatureClass = app.Editor.CurrentLayer.FeatureClass
        Assert.Empty(MoveNode(app, tool, 200, 200, 230, 190))
        Assert.Equal("[59389]", app.Editor.LastOperation)
        Assert.Equal(1, CType(CType(fc, IDataset).Workspace, Workspace).OperationCount)
        Assert.Equal({100.0, 100, 150, 120, 200, 200}, Vertices(fc, 1))
        Dim tags = Recorded(tool)
        Assert.Equal({1, 2, 3}, tags.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal(tags(1), tags(2))
        Assert.NotEqual(tags(1), tags(3))

        ' Behind the hidden codes: the end of lines 1 and 2, the start of line 3.
        Dim codes As New Dictionary(Of Integer, String) From {{1, S.GetString(14312)}, {2, S.GetString(14312)}, {3, S.GetString(14309)}}
        app.Editor.StartOperation()
        Assert.True(GeometryEditTools.ET_UpdateShared(fc, At(230, 190), codes, app))
        app.Editor.StopOperation("move")
        Assert.Equal({100.0, 100, 150, 120, 230, 190}, Vertices(fc, 1))
        Assert.Equal({300.0, 100, 250, 150, 230, 190}, Vertices(fc, 2))
        Assert.Equal({230.0, 190, 210, 300, 200, 400}, Vertices(fc, 3))
    End Sub

    <Fact>
    Public Sub TwoPolygonsSharingAVertexBothMoveIt()
        Dim app As MxApplication = Nothing
        Dim tool = Setup(app, esriGeometryType.esriGeometryPolygon, Square(100, 100, 100), Square(200, 200, 100))
        Dim fc As IFeatureClass = app.Editor.CurrentLayer.FeatureClass
        ' The ring and vertex of each tag are joined by a hidden separator: the tool's "0,2" is refused with a message.
        Assert.Equal({"MessageBoxForm"}, MoveNode(app, tool, 200, 200, 230, 190))
        Assert.Equal({"0,2", "0,0"}, {Recorded(tool)(1), Recorded(tool)(2)})

        Dim codes As New Dictionary(Of Integer, String) From {{1, "0" & S.GetString(11997) & "2"}, {2, "0" & S.GetString(11997) & "0"}}
        app.Editor.StartOperation()
        Assert.True(GeometryEditTools.ET_UpdateSharedPolygon(fc, At(230, 190), codes, app))
        app.Editor.StopOperation("move")
        Assert.Equal({100.0, 100, 100, 200, 230, 190, 200, 100, 100, 100}, Vertices(fc, 1))
        Assert.Equal({230.0, 190, 200, 300, 300, 300, 300, 200, 230, 190}, Vertices(fc, 2))
    End Sub

    ''' <summary>A press on a line away from its ends, on empty ground, or on a two-vertex line whose both ends lie under the press records nothing.</summary>
    <Fact>
    Public Sub APressAwayFromAnyNodeMovesNothing()
        Dim app As MxApplication = Nothing
        Dim tool = Setup(app, esriGeometryType.esriGeometryPolyline, Line(100, 100, 300, 100), Line(400, 300, 401, 300))
        Dim fc As IFeatureClass = app.Editor.CurrentLayer.FeatureClass
        Assert.Empty(MoveNode(app, tool, 200, 100, 230, 190))
        Assert.Empty(MoveNode(app, tool, 500, 500, 530, 490))
        Assert.Equal({"MessageBoxForm", "MessageBoxForm"}, MoveNode(app, tool, 400, 300, 430, 290))
        Assert.Equal({100.0, 100, 300, 100}, Vertices(fc, 1))
        Assert.Equal({400.0, 300, 401, 300}, Vertices(fc, 2))
        Assert.Equal(0, CType(CType(fc, IDataset).Workspace, Workspace).OperationCount)
    End Sub
End Class
