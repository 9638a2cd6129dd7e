Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports RenveTia

''' <summary>ETDensifyCommand: the selected features of the edit layer densified in one edit operation.</summary>
Public Class DensifyTests
    ''' <summary>
    ''' Builds a polyline layer with one 100-unit line and a polygon layer with a 40-unit square,
    ''' then gives the command the editor and starts editing. The command stays disabled until the
    ''' session starts.
    ''' </summary>
    Private Shared Function Setup(ByRef lines As FeatureLayer, ByRef polygons As FeatureLayer) As ETDensifyCommand
        Dim app = NewApp()
        lines = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, Line(0, 0, 100, 0))
        polygons = AddLayer(app, "polygons", esriGeometryType.esriGeometryPolygon, Square(0, 0, 40))
        Dim command As New ETDensifyCommand()
        command.OnCreate(app)
        Assert.False(command.Enabled)
        SetMember(command, "m_pEditor", app.Editor)
        SetMember(command, "m_pEditorEvents", app.Editor)
        ' Both layers share this workspace, so the operation count read from it at the end also
        ' covers the polygon edit.
        app.Editor.StartEditing(CType(lines.FeatureClass, IDataset).Workspace)
        Return command
    End Function

    <Fact>
    Public Sub DensifiesTheSelectedLineAndPolygonInOneOperationEach()
        Dim lines As FeatureLayer = Nothing, polygons As FeatureLayer = Nothing
        Dim command = Setup(lines, polygons)
        Dim editor = CType(GeometryTools.AppState.hostApplication, ESRI.ArcGIS.ArcMapUI.MxApplication).Editor
        Assert.True(command.Enabled)
        lines.SelectionSet.Add(1)
        polygons.SelectionSet.Add(1)
        editor.SetCurrentLayer(lines, 0)
        ' With the answer 10:0 to the input box, the 100-unit line becomes 11 points, one every 10
        ' units from 0 to 100.
        Assert.Equal({"InputDialog"}, Answering(AddressOf command.OnClick, "10:0"))
        Assert.Equal(11, PointCount(lines, 1))
        editor.SetCurrentLayer(polygons, 0)
        Answering(AddressOf command.OnClick, "10:0")
        ' The square's 160-unit perimeter gives 16 segments, which is 17 points with the ring's
        ' closing point repeated.
        Assert.Equal(17, PointCount(polygons, 1))
        Assert.Equal(2, CType(CType(lines.FeatureClass, IDataset).Workspace, Workspace).OperationCount)
        editor.StopEditing(True)
        ' Stopping the session disables the command again.
        Assert.False(command.Enabled)
    End Sub

    <Fact>
    Public Sub WithNothingSelectedNothingChanges()
        Dim lines As FeatureLayer = Nothing, polygons As FeatureLayer = Nothing
        Dim command = Setup(lines, polygons)
        ' With nothing selected a message box is shown, the line keeps its 2 points and no
        ' operation is recorded.
        Assert.Equal({"MessageBoxForm"}, Answering(AddressOf command.OnClick, "10:0"))
        Assert.Equal(2, PointCount(lines, 1))
        Assert.Equal(0, CType(CType(lines.FeatureClass, IDataset).Workspace, Workspace).OperationCount)
    End Sub
End Class
