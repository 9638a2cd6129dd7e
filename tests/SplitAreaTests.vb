Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia

''' <summary>
''' ETSplitPolygonByArea: a polygon of the edit layer cut by a straight line so that one part has the area or
''' percentage asked. The side reaches the sweep as a hidden string, so the split tests start behind it.
''' </summary>
Public Class SplitAreaTests
    ''' <summary>The edit layer, editing: a 10 by 10 square (OID 1) and its neighbour on the right (OID 2).</summary>
    Private Shared Function Setup(ByRef layer As FeatureLayer, Optional side As Double = 10) As MxApplication
        Dim app = NewApp()
        layer = AddLayer(app, "parcels", esriGeometryType.esriGeometryPolygon, Square(0, 0, side), Square(side, 0, side))
        app.Editor.StartEditing(CType(layer.FeatureClass, IDataset).Workspace)
        app.Editor.SetCurrentLayer(layer, 0)
        Return app
    End Function

    ''' <summary>What the tool does once the side is "Left": the sweep line, then the split in one edit operation.
    ''' Returns the dialogs answered on the way.</summary>
    Private Shared Function Split(app As MxApplication, layer As FeatureLayer, bArea As Boolean, dRequired As Double, ByRef bDone As Boolean) As List(Of String)
        Dim done As Boolean
        Dim seen = Answering(Sub()
                                 Dim polygon As IPolygon = CType(layer.FeatureClass.GetFeature(1).ShapeCopy, IPolygon)
                                 Dim line As IPolyline = GeometryEditTools2.ET_FindSplitAreaLine(polygon, "Left", bArea, dRequired, 0.5, "", "", app)
                                 If line Is Nothing Then Exit Sub
                                 Dim invalid As IInvalidArea = New InvalidArea
                                 app.Editor.StartOperation()
                                 done = GeometryEditTools2.ET_SplitPolygon2(layer, 1, line, invalid, app)
                                 invalid.Invalidate(-2)
                                 app.Editor.StopOperation("提取特殊面")
                             End Sub)
        bDone = done
        Return seen
    End Function

    ''' <summary>The features that are neither the square nor its neighbour.</summary>
    Private Shared Function NewParts(layer As FeatureLayer) As List(Of IFeature)
        Dim parts As New List(Of IFeature)
        Dim cursor = layer.FeatureClass.Search(Nothing, False)
        Dim f = cursor.NextFeature()
        Do While f IsNot Nothing
            If f.OID > 2 Then parts.Add(f)
            f = cursor.NextFeature()
        Loop
        Return parts
    End Function

    Private Shared Sub AssertThirtyAndSeventy(layer As FeatureLayer)
        Dim parts = NewParts(layer)
        Dim areas = parts.Select(Function(f) CType(f.Shape, IArea).Area).OrderBy(Function(a) a).ToList()
        Assert.Equal(2, areas.Count)
        Assert.InRange(areas(0), 29.5, 30.5)
        Assert.InRange(areas(1), 69.5, 70.5)
        Assert.All(parts, Sub(f) Assert.Equal("f1", f.Value(2)))
        Assert.Throws(Of ArgumentException)(Function() layer.FeatureClass.GetFeature(1))
    End Sub

    <Fact>
    Public Sub ThirtySquareUnitsFromTheLeftWithinTheToleranceAndTheNeighbourGetsTheCutVertex()
        Dim layer As FeatureLayer = Nothing
        Dim app = Setup(layer)
        Dim done As Boolean
        Assert.Empty(Split(app, layer, True, 30, done))
        Assert.True(done)
        AssertThirtyAndSeventy(layer)
        Assert.Equal(6, PointCount(layer, 2))
        Assert.Equal(1, CType(CType(layer.FeatureClass, IDataset).Workspace, Workspace).OperationCount)
        app.Editor.StopEditing(True)
    End Sub

    <Fact>
    Public Sub ThirtyPercentGivesTheSameAndAnAreaLargerThanThePolygonSplitsNothing()
        Dim layer As FeatureLayer = Nothing
        Dim app = Setup(layer)
        Dim done As Boolean
        Assert.Empty(Split(app, layer, False, 30, done))
        Assert.True(done)
        AssertThirtyAndSeventy(layer)
        app.Editor.StopEditing(True)

        ' The tolerance of 0.5 is in percent whatever the size: 30 % of a 2 by 2 square is 1.2.
        app = Setup(layer, 2)
        Split(app, layer, False, 30, done)
        Assert.InRange(NewParts(layer).Min(Function(f) CType(f.Shape, IArea).Area), 1.18, 1.22)
        app.Editor.StopEditing(True)

        app = Setup(layer)
        Assert.Equal({"MessageBoxForm"}, Split(app, layer, True, 150, done))
        Assert.False(done)
        Assert.Equal(2, layer.FeatureClass.FeatureCount(Nothing))
        Assert.Equal(100.0, CType(layer.FeatureClass.GetFeature(1).Shape, IArea).Area, 6)
        app.Editor.StopEditing(True)
    End Sub

    ''' <summary>Through the tool's handlers: disabled by the licence; a click with no side chosen asks nothing and
    ''' splits nothing; after the tool is deactivated a new dialog serves the next click.</summary>
    <Fact>
    Public Sub WithoutASideTheClickSplitsNothingAndAfterDeactivateANewDialogServes()
        Dim layer As FeatureLayer = Nothing
        Dim app = Setup(layer)
        Dim tool As New ETSplitPolygonByArea()
        tool.OnCreate(app)
        SetMember(tool, "m_pEditor", app.Editor)
        SetMember(tool, "m_pEditorEvents", app.Editor)
        app.Editor.StopEditing(True)
        app.Editor.StartEditing(CType(layer.FeatureClass, IDataset).Workspace)
        app.Editor.SetCurrentLayer(layer, 0)
        Assert.False(tool.Enabled)
        Dim px, py As Integer
        ArcMapHost.HostLayers.ToPixels(app, 5, 5, px, py)

        tool.OnClick()
        Dim dialog = AppState.splitAreaDialog
        Assert.False(dialog.Visible)
        Assert.Empty(Answering(Sub() tool.OnMouseDown(1, 0, px, py)))
        Assert.True(dialog.Visible)
        dialog.RadioButton1.Checked = False
        dialog.firstPartOption.Checked = True
        dialog.maxValue.Text = "30"
        dialog.minValue.Text = "0.5"
        Assert.Empty(Answering(Sub() tool.OnMouseDown(1, 0, px, py)))
        Assert.False(IsNumeric(dialog.minValue.Text))
        Assert.Equal(2, layer.FeatureClass.FeatureCount(Nothing))
        Assert.Equal(0, CType(CType(layer.FeatureClass, IDataset).Workspace, Workspace).OperationCount)

        Assert.True(tool.Deactivate())
        Assert.True(dialog.IsDisposed)
        tool.OnClick()
        Assert.Empty(Answering(Sub() tool.OnMouseDown(1, 0, px, py)))
        Assert.True(AppState.splitAreaDialog.Visible)
        tool.Deactivate()
        app.Editor.StopEditing(True)
    End Sub
End Class
