' Stand-in for the host API: what the split-by-area tool reaches. ITopologicalOperator.Cut on polygons
' (computed on NetTopologySuite), and the type of a workspace.
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geodatabase
    Public Enum esriWorkspaceType
        esriFileSystemWorkspace = 0
        esriLocalDatabaseWorkspace = 1
        esriRemoteDatabaseWorkspace = 2
    End Enum
End Namespace

Namespace ESRI.ArcGIS.Geometry
    Friend Module PolygonCutter
        ''' <summary>The pieces the cutter makes of a polygon, gathered by the side of the cutter's direction each lies on.
        ''' Pieces the cutter does not bound go right; a polygon that is not cut gives an empty left and itself right.</summary>
        Friend Sub Cut(shape As GeometryBase, cutter As IPolyline, ByRef leftGeom As IGeometry, ByRef rightGeom As IGeometry)
            If Not TypeOf shape Is Polygon Then Throw New NotSupportedException("Cut is modelled for polygons.")
            Dim target As NG.Geometry = GeometryNts.ToNts(shape)
            Dim knife As NG.Geometry = GeometryNts.ToNts(cutter)
            Dim faces As New NetTopologySuite.Operation.Polygonize.Polygonizer()
            faces.Add(target.Boundary.Union(knife))
            Dim left As New List(Of NG.Geometry), right As New List(Of NG.Geometry)
            For Each face As NG.Polygon In faces.GetPolygons()
                If Not target.Contains(face.InteriorPoint) Then Continue For
                If SideOf(face, knife) > 0 Then left.Add(face) Else right.Add(face)
            Next
            If left.Count = 0 OrElse right.Count = 0 Then
                leftGeom = New Polygon()
                rightGeom = CType(shape.Clone(), IGeometry)
            Else
                leftGeom = GeometryNts.FromNtsAs(GeometryNts.Factory.BuildGeometry(left).Union(), esriGeometryDimension.esriGeometry2Dimension)
                rightGeom = GeometryNts.FromNtsAs(GeometryNts.Factory.BuildGeometry(right).Union(), esriGeometryDimension.esriGeometry2Dimension)
            End If
            leftGeom.SpatialReference = shape.SpatialReference
            rightGeom.SpatialReference = shape.SpatialReference
        End Sub

        ''' <summary>1 when an edge of the face runs along the cutter with the face on the cutter's left, -1 on its right,
        ''' 0 when no edge does. Going round the face counter-clockwise, the face lies left of each edge.</summary>
        Private Function SideOf(face As NG.Polygon, knife As NG.Geometry) As Integer
            Dim ring As NG.Coordinate() = face.Shell.Coordinates
            If Not NetTopologySuite.Algorithm.Orientation.IsCCW(ring) Then ring = ring.Reverse().ToArray()
            For i As Integer = 0 To ring.Length - 2
                Dim a As NG.Coordinate = ring(i), b As NG.Coordinate = ring(i + 1)
                Dim m As New NG.Coordinate((a.X + b.X) / 2, (a.Y + b.Y) / 2)
                For k As Integer = 0 To knife.NumGeometries - 1
                    Dim c As NG.Coordinate() = knife.GetGeometryN(k).Coordinates
                    For j As Integer = 0 To c.Length - 2
                        If NetTopologySuite.Algorithm.DistanceComputer.PointToSegment(m, c(j), c(j + 1)) <= Geo.Tolerance * Math.Max(1, Math.Abs(m.X) + Math.Abs(m.Y)) Then
                            Return If((b.X - a.X) * (c(j + 1).X - c(j).X) + (b.Y - a.Y) * (c(j + 1).Y - c(j).Y) > 0, 1, -1)
                        End If
                    Next
                Next
            Next
            Return 0
        End Function
    End Module
End Namespace
