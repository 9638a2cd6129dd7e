Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia

''' <summary>ETOffsetMulti: a drag across one line of the edit layer inserts parallel copies on the release side.</summary>
Public Class OffsetMultiTests
    ''' <summary>
    ''' Gives each test a new host with one polyline layer, an editor that is editing it, and stored
    ''' settings of distance 5 and three copies, so a drag yields copies at 5, 10 and 15 unless a
    ''' test changes them.
    ''' </summary>
    Private Shared Function Setup(ByRef app As MxApplication, ParamArray shapes As IGeometry()) As ETOffsetMulti
        app = NewApp()
        Dim lines As FeatureLayer = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, shapes)
        Dim tool As New ETOffsetMulti()
        tool.OnCreate(app)
        ' The tool must be disabled before editing starts; the first test checks that it is
        ' enabled while editing and disabled again after StopEditing.
        Assert.False(tool.Enabled)
        SetMember(tool, "g_pEditor", app.Editor)
        SetMember(tool, "m_pEditorEvents", app.Editor)
        app.Editor.StartEditing(CType(lines.FeatureClass, IDataset).Workspace)
        SettingsModule.Settings.OffDist = 5
        SettingsModule.Settings.OffCopies = 3
        tool.OnClick()
        Return tool
    End Function

    ''' <summary>Presses at one map point, moves and releases at another, answering any box.</summary>
    Private Shared Function Drag(app As MxApplication, tool As ETOffsetMulti, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As List(Of String)
        ' The mouse handlers take pixels, so map points go through the host's view transform
        ' first.
        Dim px1, py1, px2, py2 As Integer
        ArcMapHost.HostLayers.ToPixels(app, x1, y1, px1, py1)
        ArcMapHost.HostLayers.ToPixels(app, x2, y2, px2, py2)
        ' Answering records the name of each dialog raised during press, move and release, so an
        ' empty list means no box appeared.
        Return Answering(Sub()
                             tool.OnMouseDown(1, 0, px1, py1)
                             tool.OnMouseMove(1, 0, px2, py2)
                             tool.OnMouseUp(1, 0, px2, py2)
                         End Sub)
    End Function

    Private Shared Function Layer(app As MxApplication) As IFeatureClass
        Return CType(CType(app.Document, IMxDocument).FocusMap.Layer(0), IFeatureLayer).FeatureClass
    End Function

    <Fact>
    Public Sub ThreeCopiesAtFiveTenAndFifteenOnTheReleaseSide()
        Dim app As MxApplication = Nothing
        ' The two lines are 200 apart, so a drag at x 50 from y -10 to 10 crosses only the first.
        Dim tool = Setup(app, Line(0, 0, 100, 0), Line(0, 200, 100, 200))
        Assert.True(tool.Enabled)
        Assert.Empty(Drag(app, tool, 50, -10, 50, 10))
        Dim fc = Layer(app)
        ' Two originals plus three copies make 5, and the copies take OIDs 3 to 5, so copy k is
        ' OID 2 + k.
        Assert.Equal(5, fc.FeatureCount(Nothing))
        Dim original As IPolyline = CType(fc.GetFeature(1).Shape, IPolyline)
        Assert.Equal({0.0, 0.0, 100.0, 0.0}, {original.FromPoint.X, original.FromPoint.Y, original.ToPoint.X, original.ToPoint.Y})
        For k As Integer = 1 To 3
            Dim copy As IFeature = fc.GetFeature(2 + k)
            Dim shape As IPolyline = CType(copy.Shape, IPolyline)
            ' Each copy carries the source feature's value "f1" at field index 2.
            Assert.Equal("f1", copy.Value(2))
            ' The release lies above the line, so copy k sits at y 5k (5, 10, 15), and a straight
            ' segment keeps its length of 100 when offset.
            Assert.Equal(5.0 * k, shape.FromPoint.Y, 6)
            Assert.Equal(5.0 * k, shape.ToPoint.Y, 6)
            Assert.Equal(100.0, shape.Length, 6)
        Next
        ' All inserts form a single edit operation with this name.
        Assert.Equal("Offset Multi", app.Editor.LastOperation)
        app.Editor.StopEditing(True)
        Assert.False(tool.Enabled)
    End Sub

    <Fact>
    Public Sub ADragAcrossNoLineOrTwoLinesInsertsNothing()
        Dim app As MxApplication = Nothing
        Dim tool = Setup(app, Line(0, 0, 100, 0), Line(0, 20, 100, 20))
        ' The first drag crosses no line and the second crosses both y 0 and y 20; each is refused
        ' with one box and no edit.
        Assert.Equal({"MessageBoxForm"}, Drag(app, tool, 50, 40, 50, 60))
        Assert.Equal({"MessageBoxForm"}, Drag(app, tool, 50, -10, 50, 30))
        Assert.Equal(2, Layer(app).FeatureCount(Nothing))
        Assert.Equal(0, CType(CType(Layer(app), IDataset).Workspace, Workspace).OperationCount)
    End Sub

    <Fact>
    Public Sub WithNoStoredCountTheCountIsAskedForInTheDistanceDialog()
        Dim app As MxApplication = Nothing
        Dim tool = Setup(app, Line(0, 0, 100, 0))
        ' With no stored count, the release opens the distance dialog to ask for it; the answer
        ' "2" is stored back as a Short.
        SettingsModule.Settings.OffCopies = 0
        Dim px1, py1, px2, py2 As Integer
        ' The press is above and the release below, so two copies at 5 apart land at y -5 (OID 2)
        ' and y -10 (OID 3).
        ArcMapHost.HostLayers.ToPixels(app, 50, 10, px1, py1)
        ArcMapHost.HostLayers.ToPixels(app, 50, -10, px2, py2)
        tool.OnMouseDown(1, 0, px1, py1)
        Assert.Equal({"InputDialog3"}, Answering(Sub() tool.OnMouseUp(1, 0, px2, py2), "2"))
        Assert.Equal(2S, SettingsModule.Settings.OffCopies)
        Assert.Equal(3, Layer(app).FeatureCount(Nothing))
        Assert.Equal(-10.0, CType(Layer(app).GetFeature(3).Shape, IPolyline).FromPoint.Y, 6)
    End Sub

    ''' <summary>Unregistered, the function refuses a class of 100 features with a message and works on 99.</summary>
    <Fact>
    Public Sub TheTrialLimitRefusesAHundredFeaturesAndAllowsNinetyNine()
        ' With 100 features the call returns False, shows one box and adds nothing; with 99 it
        ' adds one copy as OID 100, so both runs end with 100 features.
        For Each count As Integer In {100, 99}
            Dim app = NewApp()
            Dim shapes = Enumerable.Range(0, count).Select(Function(i) CType(Line(0, 10 * i, 100, 10 * i), IGeometry)).ToArray()
            Dim fc As IFeatureClass = AddLayer(app, "lines", esriGeometryType.esriGeometryPolyline, shapes).FeatureClass
            Dim end1 As New ESRI.ArcGIS.Geometry.Point()
            end1.PutCoords(50, -1)
            Dim result As Boolean
            ' The cursor holds the features crossed by the short vertical line at x 50, which is
            ' only the line at y 0, and end1 lies below that line, so the expected copy lands at y
            ' -5.
            Dim boxes = Answering(Sub() result = EditTools.ET_OffsetPolylineMulti(fc, LayerTools.ET_GetFeatureCursor_Selected(Line(50, -1, 50, 1), fc, Nothing, "", "Features"),
                                                                                  end1, 2, 5, 1, New InvalidArea(), Nothing, Nothing, app))
            Assert.Equal(count = 99, result)
            Assert.Equal(If(count = 99, 0, 1), boxes.Count)
            If count = 99 Then Assert.Equal(-5.0, CType(fc.GetFeature(100).Shape, IPolyline).FromPoint.Y, 6)
            Assert.Equal(100, fc.FeatureCount(Nothing))
        Next
    End Sub
End Class
