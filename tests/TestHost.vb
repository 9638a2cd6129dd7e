Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>What the tests share: a host with layers, shapes, dialogs answered, fields set past the licence check.</summary>
Public Module TestHost
    ''' <summary>A new application behind the licence check: the code after the check would have stored it.</summary>
    Public Function NewApp() As MxApplication
        Dim app As New MxApplication()
        GeometryTools.AppState.hostApplication = app
        Return app
    End Function

    ''' <summary>Adds a layer of a new feature class holding the shapes (in one workspace per application).</summary>
    Public Function AddLayer(app As MxApplication, name As String, kind As esriGeometryType, ParamArray shapes As IGeometry()) As FeatureLayer
        Dim map As IMap = CType(app.Document, IMxDocument).FocusMap
        Dim workspace As Workspace = Nothing
        For i As Integer = 0 To map.LayerCount - 1
            workspace = CType(CType(CType(map.Layer(i), IFeatureLayer).FeatureClass, IDataset).Workspace, Workspace)
        Next
        Dim fc As New FeatureClass(name, kind, Nothing, workspace)
        fc.AddField(New Field With {.Name_2 = "NAME", .Type_2 = esriFieldType.esriFieldTypeString})
        For Each shape As IGeometry In shapes
            Dim f As IFeature = fc.CreateFeature()
            f.Shape = shape
            f.Value(2) = "f" & f.OID
            f.Store()
        Next
        Dim layer As New FeatureLayer With {.Name = name}
        layer.FeatureClass = fc
        map.AddLayer(layer)
        Return layer
    End Function

    Public Function Line(ParamArray xy As Double()) As IPolyline
        Return CType(Points(New Polyline(), xy), IPolyline)
    End Function

    Public Function Square(x As Double, y As Double, size As Double) As IPolygon
        Dim p As IGeometry = Points(New Polygon(), {x, y, x, y + size, x + size, y + size, x + size, y, x, y})
        Return CType(p, IPolygon)
    End Function

    Private Function Points(g As IGeometry, xy As Double()) As IGeometry
        Dim pc As IPointCollection = CType(g, IPointCollection)
        For i As Integer = 0 To xy.Length - 1 Step 2
            Dim p As New ESRI.ArcGIS.Geometry.Point()
            p.PutCoords(xy(i), xy(i + 1))
            pc.AddPoint(p)
        Next
        Return g
    End Function

    Public Function PointCount(layer As IFeatureLayer, oid As Integer) As Integer
        Return CType(layer.FeatureClass.GetFeature(oid).Shape, IPointCollection).PointCount
    End Function

    ''' <summary>Sets a private field or WithEvents member that the code after the licence check sets.</summary>
    Public Sub SetMember(target As Object, name As String, value As Object)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim prop As PropertyInfo = target.GetType().GetProperty(name, flags)
        If prop IsNot Nothing Then prop.SetValue(target, value) Else target.GetType().GetField(name, flags).SetValue(target, value)
    End Sub

    ''' <summary>Runs the action, answering each dialog it opens: the next reply typed into its input box where it has one, then OK. Returns the dialogs' types.</summary>
    Public Function Answering(action As Action, ParamArray replies As String()) As List(Of String)
        Dim seen As New List(Of String)
        Dim queue As New Queue(Of String)(replies)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not f.Visible OrElse f.Modal = False Then Continue For
                                       seen.Add(f.GetType().Name)
                                       Dim box As Control = {"InputText", "InputCombo"}.Select(Function(n) f.GetType().GetProperty(n, BindingFlags.Instance Or BindingFlags.NonPublic)).Where(Function(p) p IsNot Nothing).Select(Function(p) CType(p.GetValue(f), Control)).FirstOrDefault()
                                       If box IsNot Nothing AndAlso queue.Count > 0 Then box.Text = queue.Dequeue()
                                       f.DialogResult = DialogResult.OK
                                       f.Close()
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return seen
    End Function
End Module
