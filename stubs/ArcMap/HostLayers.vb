' Host example: the layers of the map, one per shapefile, and the map-to-pixel conversion for mouse actions.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf
Imports NetTopologySuite.IO.Esri.Dbf.Fields

Namespace ArcMapHost
    Public Module HostLayers
        ''' <summary>Reads the shapefile into a feature class (its fields and shapes) and adds a layer of it to the map.</summary>
        Public Sub AddShapefile(app As MxApplication, path As String)
            Using reader = Shapefile.OpenRead(path)
                ' Any other shape type, MultiPatch and Null included, gives a polygon feature
                ' class in this stub, while ArcGIS reads a multipatch shapefile as multipatch
                ' features.
                Dim kind As esriGeometryType = esriGeometryType.esriGeometryPolygon
                Select Case reader.ShapeType
                    Case ShapeType.Point, ShapeType.PointM, ShapeType.PointZM : kind = esriGeometryType.esriGeometryPoint
                    Case ShapeType.MultiPoint, ShapeType.MultiPointM, ShapeType.MultiPointZM : kind = esriGeometryType.esriGeometryMultipoint
                    Case ShapeType.PolyLine, ShapeType.PolyLineM, ShapeType.PolyLineZM : kind = esriGeometryType.esriGeometryPolyline
                End Select
                Dim name As String = IO.Path.GetFileNameWithoutExtension(path)
                Dim fc As New FeatureClass(name, kind, Nothing)
                For Each f As DbfField In reader.Fields
                    Dim t As esriFieldType = esriFieldType.esriFieldTypeString
                    Select Case f.FieldType
                        Case DbfType.Numeric : t = If(f.NumericScale > 0, esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeInteger)
                        Case DbfType.Float : t = esriFieldType.esriFieldTypeDouble
                        Case DbfType.Date : t = esriFieldType.esriFieldTypeDate
                    End Select
                    fc.AddField(New Field With {.Name_2 = f.Name, .Type_2 = t, .Length_2 = Math.Max(f.Length, 1)})
                Next
                Dim deleted As Boolean
                While reader.Read(deleted)
                    If deleted Then Continue While
                    Dim feature As IFeature = fc.CreateFeature()
                    feature.Shape = GeometryNts.FromNts(reader.Geometry)
                    For i As Integer = 0 To reader.Fields.Count - 1
                        Dim v As Object = reader.Fields(i).Value
                        If v IsNot Nothing Then feature.Value(fc.FindField(reader.Fields(i).Name)) = v
                    Next
                    feature.Store()
                End While
                Dim layer As New FeatureLayer With {.Name = name}
                layer.FeatureClass = fc
                CType(app.Document, IMxDocument).FocusMap.AddLayer(layer)
            End Using
        End Sub

        ''' <summary>Map units to pixels through the active view's display transformation.</summary>
        Public Sub ToPixels(app As MxApplication, x As Double, y As Double, ByRef px As Integer, ByRef py As Integer)
            Dim p As New Point()
            p.PutCoords(x, y)
            CType(app.Document, IMxDocument).ActiveView.ScreenDisplay.DisplayTransformation.FromMapPoint(p, px, py)
        End Sub
    End Module
End Namespace
