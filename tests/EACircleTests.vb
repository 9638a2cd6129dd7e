Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools
Imports RenveTia

''' <summary>ETEACircleGraphics: an equal-area circle graphic for each polygon of the base layer under the dragged rectangle.</summary>
Public Class EACircleTests
    ''' <summary>Squares of 10 and 20 with their equal-area radii in EA_Radius, named by the base-map form as base layer and NAME as model field.</summary>
    Private Shared Function Setup(ByRef map As Map) As ETEACircleGraphics
        ' Squares of area 100 and 400 give equal-area radii of √(100/π) ≈ 5.64 and √(400/π) ≈
        ' 11.28.
        Dim app = NewApp()
        Dim layer = AddLayer(app, "base", esriGeometryType.esriGeometryPolygon, Square(0, 0, 10), Square(20, 0, 20))
        Dim fc As IFeatureClass = layer.FeatureClass
        fc.AddField(New Field With {.Name_2 = "EA_Radius", .Type_2 = esriFieldType.esriFieldTypeDouble})
        fc.AddField(New Field With {.Name_2 = "EA_TotalPoints", .Type_2 = esriFieldType.esriFieldTypeInteger})
        For Each oid As Integer In {1, 2}
            Dim f As IFeature = fc.GetFeature(oid)
            ' The radius is computed from the stored shape's area and written back with Store, so
            ' the tool reads it from the field.
            f.Value(fc.FindField("EA_Radius")) = Math.Sqrt(CType(f.Shape, IArea).Area / Math.PI)
            f.Value(fc.FindField("EA_TotalPoints")) = 36
            f.Store()
        Next
        map = CType(CType(app.Document, IMxDocument).FocusMap, Map)
        Dim tool As New ETEACircleGraphics()
        tool.OnCreate(app)
        ' Without the base-map form the tool is disabled. With the form and a base layer name set,
        ' it becomes enabled.
        AppState.m_frmBaseMap = Nothing
        Assert.False(tool.Enabled)
        AppState.m_frmBaseMap = New BaseMapForm()
        AppState.m_frmBaseMap.uciNavigationBaseLayer.Text = "base"
        AppState.m_frmBaseMap.uciNavigationModel.Text = "NAME"
        Assert.True(tool.Enabled)
        tool.OnClick()
        Return tool
    End Function

    Private Shared Function Drag(tool As ETEACircleGraphics, xmin As Double, ymin As Double, xmax As Double, ymax As Double) As List(Of String)
        Dim env As New Envelope()
        env.PutCoords(xmin, ymin, xmax, ymax)
        ' NextDrag is the envelope the next rubber-band drag yields, and the press starts that
        ' drag, so the pixel position passed is irrelevant.
        RubberEnvelope.NextDrag = env
        Return Answering(Sub() tool.OnMouseDown(1, 0, 0, 0))
    End Function

    <Fact>
    Public Sub RectangleOverTwoPolygonsAddsTheirCircles()
        Dim map As Map = Nothing
        Dim tool = Setup(map)
        Assert.Empty(Drag(tool, -5, -5, 50, 50))
        ' The names come from the NAME model field, giving one element per polygon in OID order.
        Assert.Equal({"f1", "f2"}, map.Elements.Select(Function(e) CType(e, IElementProperties).Name))
        Assert.All(map.Elements, Sub(e) Assert.IsType(Of PolygonElement)(e))
        ' Half of each circle's envelope width is its radius.
        Dim radii = map.Elements.Select(Function(e) e.Geometry.Envelope.Width / 2).ToArray()
        Assert.Equal(Math.Sqrt(100 / Math.PI), radii(0), 6)
        Assert.Equal(Math.Sqrt(400 / Math.PI), radii(1), 6)
    End Sub

    <Fact>
    Public Sub RectangleOverNothingAddsNone()
        Dim map As Map = Nothing
        Dim tool = Setup(map)
        ' The rectangle 100..200 misses both squares.
        Assert.Empty(Drag(tool, 100, 100, 200, 200))
        Assert.Empty(map.Elements)
        ' An empty cursor with a model field named draws nothing and reports no error.
        Dim empty As IFeatureCursor = CType(map.Layer(0), IFeatureLayer).FeatureClass.Search(New QueryFilter With {.WhereClause = "OBJECTID < 0"}, False)
        Dim result As Boolean
        Assert.Empty(Answering(Sub() result = GraphicsService.ET_EACircleGraphics(empty, "NAME", 36, CType(GeometryTools.AppState.hostApplication, ESRI.ArcGIS.Framework.IApplication))))
        Assert.True(result)
        Assert.Empty(map.Elements)
    End Sub
End Class
