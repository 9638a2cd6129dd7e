' Stand-in for the host API (ESRI.ArcGIS.Geometry): the common base of the geometry classes (operators handed on to
' NetTopologySuite), points, envelopes, multipoints, geometry bags and the geometry environment. Segments, paths,
' rings, polylines and polygons are in GeometryParts.vb.
Imports ESRI.ArcGIS.esriSystem
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry
    ''' <summary>What every geometry class shares: spatial reference, Z/M awareness, clone, and the relational,
    ''' topological and proximity operators, computed by NetTopologySuite on the geometry with its arcs densified.</summary>
    Public MustInherit Class GeometryBase
        Implements IGeometry, IClone, IZAware, IMAware, IZ, ITopologicalOperator2, IRelationalOperator, IProximityOperator, ITransform2D
        Protected m_sr As ISpatialReference
        Private m_zAware As Boolean
        Private m_mAware As Boolean
        Private m_knownSimple As Boolean

        Public MustOverride ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public MustOverride ReadOnly Property Dimension As esriGeometryDimension Implements IGeometry.Dimension
        Public MustOverride ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
        Public MustOverride Sub SetEmpty() Implements IGeometry.SetEmpty
        ''' <summary>Applies t to every coordinate pair (vertices and arc centres).</summary>
        Friend MustOverride Sub Transform(t As XYTransform)
        ''' <summary>The vertices themselves (not copies).</summary>
        Friend MustOverride Function Vertices() As IEnumerable(Of Point)
        Friend MustOverride Sub AddBounds(b As Bounds)
        ''' <summary>Makes this geometry a deep copy of src's shape (not its spatial reference).</summary>
        Friend MustOverride Sub CopyFrom(src As GeometryBase)

        Public Overridable Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
            Get
                Return m_sr
            End Get
            Set(value As ISpatialReference)
                m_sr = value
            End Set
        End Property

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim env As New Envelope()
                QueryEnvelope(env)
                Return env
            End Get
        End Property

        Public Sub QueryEnvelope(outEnvelope As IEnvelope) Implements IGeometry.QueryEnvelope
            Dim b As New Bounds()
            AddBounds(b)
            If b.IsEmpty Then outEnvelope.SetEmpty() Else outEnvelope.PutCoords(b.XMin, b.YMin, b.XMax, b.YMax)
            outEnvelope.SpatialReference = m_sr
        End Sub

        ''' <summary>Changes the coordinates from the geometry's system to the new one (none where either is unknown or
        ''' missing, or both are the same) and tags the geometry with the new system.</summary>
        Public Overridable Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            Dim t As XYTransform = SpatialReferences.Transformer(m_sr, newReferenceSystem)
            If t IsNot Nothing AndAlso Not IsEmpty Then Transform(t)
            SpatialReference = newReferenceSystem
        End Sub

        ''' <summary>No resolution grid is modelled: coordinates stay as they are.</summary>
        Public Sub SnapToSpatialReference() Implements IGeometry.SnapToSpatialReference
        End Sub

        Public Function Clone() As IClone Implements IClone.Clone
            Dim c As GeometryBase = CType(Activator.CreateInstance(Me.GetType()), GeometryBase)
            c.Assign(Me)
            Return c
        End Function

        Public Sub Assign(src As IClone) Implements IClone.Assign
            Dim g As GeometryBase = CType(src, GeometryBase)
            CopyFrom(g)
            SpatialReference = g.m_sr
            m_zAware = g.m_zAware
            m_mAware = g.m_mAware
        End Sub

        Public Property ZAware As Boolean Implements IZAware.ZAware
            Get
                Return m_zAware
            End Get
            Set(value As Boolean)
                m_zAware = value
            End Set
        End Property

        Public Property MAware As Boolean Implements IMAware.MAware
            Get
                Return m_mAware
            End Get
            Set(value As Boolean)
                m_mAware = value
            End Set
        End Property

        Public Sub SetConstantZ(zLevel As Double) Implements IZ.SetConstantZ
            For Each p As Point In Vertices()
                p.Z = zLevel
            Next
        End Sub

        Public Sub Move(dx As Double, dy As Double) Implements ITransform2D.Move
            Transform(Sub(ByRef x As Double, ByRef y As Double)
                          x += dx
                          y += dy
                      End Sub)
        End Sub

        ' ---- topological operators -------------------------------------------------------------------------------

        Public Overridable ReadOnly Property Boundary As IGeometry Implements ITopologicalOperator.Boundary
            Get
                Return Tagged(GeometryNts.FromNts(GeometryNts.ToNts(Me).Boundary))
            End Get
        End Property

        Public Function Buffer(distance As Double) As IGeometry Implements ITopologicalOperator.Buffer
            Return Tagged(GeometryNts.FromNtsAs(GeometryNts.ToNts(Me).Buffer(distance), esriGeometryDimension.esriGeometry2Dimension))
        End Function

        Public Function ConvexHull() As IGeometry Implements ITopologicalOperator.ConvexHull
            Return Tagged(GeometryNts.FromNts(GeometryNts.ToNts(Me).ConvexHull()))
        End Function

        Public Function Intersect(other As IGeometry, resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Return Tagged(GeometryNts.FromNtsAs(GeometryNts.ToNts(Me).Intersection(GeometryNts.ToNts(other)), resultDimension))
        End Function

        Public Function Union(other As IGeometry) As IGeometry Implements ITopologicalOperator.Union
            Return Tagged(GeometryNts.FromNtsAs(GeometryNts.ToNts(Me).Union(GeometryNts.ToNts(other)), Dimension))
        End Function

        Public Function Difference(other As IGeometry) As IGeometry Implements ITopologicalOperator.Difference
            Return Tagged(GeometryNts.FromNtsAs(GeometryNts.ToNts(Me).Difference(GeometryNts.ToNts(other)), Dimension))
        End Function

        Public Sub Cut(cutter As IPolyline, ByRef leftGeom As IGeometry, ByRef rightGeom As IGeometry) Implements ITopologicalOperator.Cut
            PolygonCutter.Cut(Me, cutter, leftGeom, rightGeom)
        End Sub

        ''' <summary>Overridden where the host's simplify changes something: polygons, polylines and multipoints.</summary>
        Public Overridable Sub Simplify() Implements ITopologicalOperator.Simplify
            m_knownSimple = True
        End Sub

        Public Property IsKnownSimple As Boolean Implements ITopologicalOperator.IsKnownSimple
            Get
                Return m_knownSimple
            End Get
            Set(value As Boolean)
                m_knownSimple = value
            End Set
        End Property

        Protected Function Tagged(g As IGeometry) As IGeometry
            g.SpatialReference = m_sr
            Return g
        End Function

        ' ---- relational operators --------------------------------------------------------------------------------

        Public Function Contains(other As IGeometry) As Boolean Implements IRelationalOperator.Contains
            Return GeometryNts.ToNts(Me).Contains(GeometryNts.ToNts(other))
        End Function

        Public Function Within(other As IGeometry) As Boolean Implements IRelationalOperator.Within
            Return GeometryNts.ToNts(Me).Within(GeometryNts.ToNts(other))
        End Function

        Public Function Disjoint(other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Return GeometryNts.ToNts(Me).Disjoint(GeometryNts.ToNts(other))
        End Function

        Public Function Touches(other As IGeometry) As Boolean Implements IRelationalOperator.Touches
            Return GeometryNts.ToNts(Me).Touches(GeometryNts.ToNts(other))
        End Function

        Public Function Crosses(other As IGeometry) As Boolean Implements IRelationalOperator.Crosses
            Return GeometryNts.ToNts(Me).Crosses(GeometryNts.ToNts(other))
        End Function

        Public Function Overlaps(other As IGeometry) As Boolean Implements IRelationalOperator.Overlaps
            Return GeometryNts.ToNts(Me).Overlaps(GeometryNts.ToNts(other))
        End Function

        Public Overloads Function Equals(other As IGeometry) As Boolean Implements IRelationalOperator.Equals
            If IsEmpty OrElse other.IsEmpty Then Return IsEmpty AndAlso other.IsEmpty
            Return GeometryNts.ToNts(Me).EqualsTopologically(GeometryNts.ToNts(other))
        End Function

        Public Function Relation(other As IGeometry, relationDescription As String) As Boolean Implements IRelationalOperator.Relation
            Dim pattern As String = relationDescription
            ' Only a DE-9IM matrix is evaluated here. It is the text between the first two single
            ' quotes, or the whole string when there is no quote, trimmed. ArcObjects reads a full
            ' shape comparison language string, so any other clause in it is ignored by this stub.
            Dim q As Integer = pattern.IndexOf("'"c)
            If q >= 0 Then pattern = pattern.Substring(q + 1, pattern.IndexOf("'"c, q + 1) - q - 1)
            Return GeometryNts.ToNts(Me).Relate(GeometryNts.ToNts(other), pattern.Trim())
        End Function

        ' ---- proximity -------------------------------------------------------------------------------------------

        ''' <summary>Exact for a point against lines, arcs and polygons (0 inside a polygon); otherwise on densified arcs.</summary>
        Public Overridable Function ReturnDistance(other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Dim p As Point = TryCast(other, Point)
            If p IsNot Nothing AndAlso Not p.IsEmpty Then
                Dim q As IPoint = ReturnNearestPoint(p, esriSegmentExtension.esriNoExtension)
                Return Math.Sqrt((q.X - p.X) ^ 2 + (q.Y - p.Y) ^ 2)
            End If
            Return GeometryNts.ToNts(Me).Distance(GeometryNts.ToNts(other))
        End Function

        ''' <summary>
        ''' The extension argument is ignored in this stub, so segments are never extended;
        ''' ArcObjects uses it to let the nearest point fall on the extension of the first or last
        ''' segment.
        ''' </summary>
        Public Overridable Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint Implements IProximityOperator.ReturnNearestPoint
            Dim c As NG.Coordinate = NetTopologySuite.Operation.Distance.DistanceOp.NearestPoints(GeometryNts.ToNts(Me), GeometryNts.ToNts(p))(0)
            Return Geo.Pt(c.X, c.Y, m_sr)
        End Function
    End Class

    ''' <summary>An extent being accumulated.</summary>
    Friend Class Bounds
        Public XMin As Double = Double.PositiveInfinity, YMin As Double = Double.PositiveInfinity
        Public XMax As Double = Double.NegativeInfinity, YMax As Double = Double.NegativeInfinity

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return XMin > XMax
            End Get
        End Property

        Public Sub Add(x As Double, y As Double)
            If Double.IsNaN(x) OrElse Double.IsNaN(y) Then Return
            XMin = Math.Min(XMin, x) : XMax = Math.Max(XMax, x)
            YMin = Math.Min(YMin, y) : YMax = Math.Max(YMax, y)
        End Sub
    End Class

    ''' <summary>Small shared helpers of the geometry classes.</summary>
    Friend Module Geo
        Friend Const Tolerance As Double = 0.000000001

        Friend Function Pt(x As Double, y As Double, Optional sr As ISpatialReference = Nothing) As Point
            Dim p As New Point()
            p.PutCoords(x, y)
            p.SpatialReference = sr
            Return p
        End Function

        ''' <summary>A copy of any IPoint with its Z, M and ID.</summary>
        Friend Function CopyPoint(p As IPoint, Optional sr As ISpatialReference = Nothing) As Point
            Dim c As New Point()
            c.X = p.X : c.Y = p.Y : c.Z = p.Z : c.M = p.M : c.ID = p.ID
            c.SpatialReference = If(sr, p.SpatialReference)
            Return c
        End Function

        Friend Function Same(a As IPoint, b As IPoint) As Boolean
            Return Math.Abs(a.X - b.X) <= Tolerance * Math.Max(1, Math.Abs(a.X)) AndAlso Math.Abs(a.Y - b.Y) <= Tolerance * Math.Max(1, Math.Abs(a.Y))
        End Function

        ''' <summary>An optional before/after argument that was really given (not Nothing, not Type.Missing).</summary>
        Friend Function Given(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is Reflection.Missing
        End Function

        ''' <summary>The angle in [0, 2π).</summary>
        Friend Function Norm2Pi(a As Double) As Double
            a = a Mod (2 * Math.PI)
            Return If(a < 0, a + 2 * Math.PI, a)
        End Function

        ''' <summary>Copies of the stretch of the segments between two distances along them.</summary>
        Friend Function Piece(segs As List(Of SegmentBase), d1 As Double, d2 As Double) As List(Of SegmentBase)
            Dim result As New List(Of SegmentBase), start As Double = 0
            For Each s As SegmentBase In segs
                Dim len As Double = s.SegLength()
                Dim t1 As Double = Math.Max(0, (d1 - start) / len), t2 As Double = Math.Min(1, (d2 - start) / len)
                start += len
                If len = 0 OrElse t2 - t1 <= Tolerance Then Continue For
                Dim c As SegmentBase = s.CopySegment()
                If t2 < 1 Then c = c.SplitAt(t2)(0)
                If t1 > 0 Then c = c.SplitAt(t1 / t2)(1)
                result.Add(c)
            Next
            Return result
        End Function
    End Module

    Public Class Point
        Inherits GeometryBase
        Implements IPoint, IConstructPoint
        Private m_x As Double = Double.NaN, m_y As Double = Double.NaN, m_z As Double = Double.NaN, m_m As Double = Double.NaN
        Private m_id As Integer

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry0Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_x) OrElse Double.IsNaN(m_y)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_x = Double.NaN : m_y = Double.NaN
        End Sub

        Public Property X As Double Implements IPoint.X
            Get
                Return m_x
            End Get
            Set(value As Double)
                m_x = value
            End Set
        End Property

        Public Property Y As Double Implements IPoint.Y
            Get
                Return m_y
            End Get
            Set(value As Double)
                m_y = value
            End Set
        End Property

        Public Property Z As Double Implements IPoint.Z
            Get
                Return m_z
            End Get
            Set(value As Double)
                m_z = value
            End Set
        End Property

        Public Property M As Double Implements IPoint.M
            Get
                Return m_m
            End Get
            Set(value As Double)
                m_m = value
            End Set
        End Property

        Public Property ID As Integer Implements IPoint.ID
            Get
                Return m_id
            End Get
            Set(value As Integer)
                m_id = value
            End Set
        End Property

        Public Sub PutCoords(X As Double, Y As Double) Implements IPoint.PutCoords
            m_x = X : m_y = Y
        End Sub

        Public Sub QueryCoords(ByRef X As Double, ByRef Y As Double) Implements IPoint.QueryCoords
            X = m_x : Y = m_y
        End Sub

        Public Sub ConstructAngleDistance(p As IPoint, inAngle As Double, distance As Double) Implements IConstructPoint.ConstructAngleDistance
            PutCoords(p.X + distance * Math.Cos(inAngle), p.Y + distance * Math.Sin(inAngle))
        End Sub

        Friend Overrides Sub Transform(t As XYTransform)
            If Not IsEmpty Then t(m_x, m_y)
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return {Me}
        End Function

        Friend Overrides Sub AddBounds(b As Bounds)
            b.Add(m_x, m_y)
        End Sub

        Friend Overrides Sub CopyFrom(src As GeometryBase)
            Dim p As Point = CType(src, Point)
            m_x = p.m_x : m_y = p.m_y : m_z = p.m_z : m_m = p.m_m : m_id = p.m_id
        End Sub

        Public Overrides Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
            Return Geo.CopyPoint(Me)
        End Function
    End Class

    Public Class PointClass
        Inherits Point
    End Class

    Public Class Envelope
        Inherits GeometryBase
        Implements IEnvelope, IArea
        Private m_xmin As Double = Double.NaN, m_ymin As Double = Double.NaN, m_xmax As Double = Double.NaN, m_ymax As Double = Double.NaN

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry2Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_xmin) OrElse Double.IsNaN(m_ymin) OrElse Double.IsNaN(m_xmax) OrElse Double.IsNaN(m_ymax)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_xmin = Double.NaN : m_ymin = Double.NaN : m_xmax = Double.NaN : m_ymax = Double.NaN
        End Sub

        Public Property XMin As Double Implements IEnvelope.XMin
            Get
                Return m_xmin
            End Get
            Set(value As Double)
                m_xmin = value
            End Set
        End Property

        Public Property YMin As Double Implements IEnvelope.YMin
            Get
                Return m_ymin
            End Get
            Set(value As Double)
                m_ymin = value
            End Set
        End Property

        Public Property XMax As Double Implements IEnvelope.XMax
            Get
                Return m_xmax
            End Get
            Set(value As Double)
                m_xmax = value
            End Set
        End Property

        Public Property YMax As Double Implements IEnvelope.YMax
            Get
                Return m_ymax
            End Get
            Set(value As Double)
                m_ymax = value
            End Set
        End Property

        Public ReadOnly Property Width As Double Implements IEnvelope.Width
            Get
                Return If(IsEmpty, 0, m_xmax - m_xmin)
            End Get
        End Property

        Public ReadOnly Property Height As Double Implements IEnvelope.Height
            Get
                Return If(IsEmpty, 0, m_ymax - m_ymin)
            End Get
        End Property

        Public ReadOnly Property LowerLeft As IPoint Implements IEnvelope.LowerLeft
            Get
                Return Geo.Pt(m_xmin, m_ymin, m_sr)
            End Get
        End Property

        Public ReadOnly Property LowerRight As IPoint Implements IEnvelope.LowerRight
            Get
                Return Geo.Pt(m_xmax, m_ymin, m_sr)
            End Get
        End Property

        Public ReadOnly Property UpperLeft As IPoint Implements IEnvelope.UpperLeft
            Get
                Return Geo.Pt(m_xmin, m_ymax, m_sr)
            End Get
        End Property

        Public ReadOnly Property UpperRight As IPoint Implements IEnvelope.UpperRight
            Get
                Return Geo.Pt(m_xmax, m_ymax, m_sr)
            End Get
        End Property

        Public Sub PutCoords(XMin As Double, YMin As Double, XMax As Double, YMax As Double) Implements IEnvelope.PutCoords
            m_xmin = Math.Min(XMin, XMax) : m_xmax = Math.Max(XMin, XMax)
            m_ymin = Math.Min(YMin, YMax) : m_ymax = Math.Max(YMin, YMax)
        End Sub

        Public Sub Expand(dx As Double, dy As Double, asRatio As Boolean) Implements IEnvelope.Expand
            If IsEmpty Then Return
            If asRatio Then
                dx = Width * (dx - 1) / 2
                dy = Height * (dy - 1) / 2
            End If
            PutCoords(m_xmin - dx, m_ymin - dy, m_xmax + dx, m_ymax + dy)
        End Sub

        Public Overloads Sub Union(inEnvelope As IEnvelope) Implements IEnvelope.Union
            If inEnvelope.IsEmpty Then Return
            If IsEmpty Then
                PutCoords(inEnvelope.XMin, inEnvelope.YMin, inEnvelope.XMax, inEnvelope.YMax)
            Else
                PutCoords(Math.Min(m_xmin, inEnvelope.XMin), Math.Min(m_ymin, inEnvelope.YMin), Math.Max(m_xmax, inEnvelope.XMax), Math.Max(m_ymax, inEnvelope.YMax))
            End If
        End Sub

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return Width * Height
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return Geo.Pt((m_xmin + m_xmax) / 2, (m_ymin + m_ymax) / 2, m_sr)
            End Get
        End Property

        Public ReadOnly Property LabelPoint As IPoint Implements IArea.LabelPoint
            Get
                Return Centroid
            End Get
        End Property

        ''' <summary>The extent of the projected outline (each side taken at 9 points), so curved edges are covered.</summary>
        Public Overrides Sub Project(newReferenceSystem As ISpatialReference)
            Dim t As XYTransform = SpatialReferences.Transformer(m_sr, newReferenceSystem)
            If t IsNot Nothing AndAlso Not IsEmpty Then
                Dim b As New Bounds()
                For i As Integer = 0 To 8
                    Dim f As Double = i / 8
                    For Each xy As Double() In New Double()() {New Double() {m_xmin + (m_xmax - m_xmin) * f, m_ymin}, New Double() {m_xmin + (m_xmax - m_xmin) * f, m_ymax},
                                                               New Double() {m_xmin, m_ymin + (m_ymax - m_ymin) * f}, New Double() {m_xmax, m_ymin + (m_ymax - m_ymin) * f}}
                        t(xy(0), xy(1))
                        b.Add(xy(0), xy(1))
                    Next
                Next
                PutCoords(b.XMin, b.YMin, b.XMax, b.YMax)
            End If
            m_sr = newReferenceSystem
        End Sub

        Friend Overrides Sub Transform(t As XYTransform)
            t(m_xmin, m_ymin)
            t(m_xmax, m_ymax)
            PutCoords(m_xmin, m_ymin, m_xmax, m_ymax)
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return New Point() {}
        End Function

        Friend Overrides Sub AddBounds(b As Bounds)
            b.Add(m_xmin, m_ymin)
            b.Add(m_xmax, m_ymax)
        End Sub

        Friend Overrides Sub CopyFrom(src As GeometryBase)
            Dim e As Envelope = CType(src, Envelope)
            m_xmin = e.m_xmin : m_ymin = e.m_ymin : m_xmax = e.m_xmax : m_ymax = e.m_ymax
        End Sub
    End Class

    Public Class Multipoint
        Inherits GeometryBase
        Implements IMultipoint, IPointCollection4, IGeometryCollection
        Friend m_points As New List(Of Point)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryMultipoint
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry0Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_points.Count = 0
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_points.Clear()
        End Sub

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return m_points.Count
            End Get
        End Property

        Public ReadOnly Property Point(i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return Geo.CopyPoint(m_points(i), m_sr)
            End Get
        End Property

        Public Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            Dim index As Integer = m_points.Count
            If Geo.Given(before) Then index = CInt(before) Else If Geo.Given(after) Then index = CInt(after) + 1
            m_points.Insert(index, Geo.CopyPoint(inPoint))
        End Sub

        Public Sub AddPointCollection(newPoints As IPointCollection) Implements IPointCollection.AddPointCollection
            For i As Integer = 0 To newPoints.PointCount - 1
                AddPoint(newPoints.Point(i))
            Next
        End Sub

        Public Sub UpdatePoint(i As Integer, p As IPoint) Implements IPointCollection.UpdatePoint
            m_points(i) = Geo.CopyPoint(p)
        End Sub

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return m_points.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(i As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return m_points(i)
            End Get
        End Property

        Public Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            AddPoint(CType(inGeometry, IPoint), before, after)
        End Sub

        ''' <summary>
        ''' Only the one geometry passed is added and count is ignored in this stub; ArcObjects adds
        ''' count geometries from the array that begins at newGeometries.
        ''' </summary>
        Public Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            AddGeometry(newGeometries)
        End Sub

        Public Sub AddGeometryCollection(newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
            For i As Integer = 0 To newGeometries.GeometryCount - 1
                AddGeometry(newGeometries.Geometry(i))
            Next
        End Sub

        Public Sub GeometriesChanged() Implements IGeometryCollection.GeometriesChanged
        End Sub

        ''' <summary>Drops repeated points.</summary>
        Public Overrides Sub Simplify()
            For i As Integer = m_points.Count - 1 To 1 Step -1
                Dim p As Point = m_points(i)
                If m_points.Take(i).Any(Function(q) Geo.Same(p, q)) Then m_points.RemoveAt(i)
            Next
            MyBase.Simplify()
        End Sub

        Public Overrides Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
            If IsEmpty Then Return New Point()
            Return Geo.CopyPoint(m_points.OrderBy(Function(q) (q.X - p.X) ^ 2 + (q.Y - p.Y) ^ 2).First(), m_sr)
        End Function

        Friend Overrides Sub Transform(t As XYTransform)
            For Each p As Point In m_points
                p.Transform(t)
            Next
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return m_points
        End Function

        Friend Overrides Sub AddBounds(b As Bounds)
            For Each p As Point In m_points
                b.Add(p.X, p.Y)
            Next
        End Sub

        Friend Overrides Sub CopyFrom(src As GeometryBase)
            m_points = CType(src, Multipoint).m_points.Select(Function(p) Geo.CopyPoint(p)).ToList()
        End Sub
    End Class

    ''' <summary>A bag holds the geometries it is given themselves, not copies.</summary>
    Public Class GeometryBag
        Inherits GeometryBase
        Implements IGeometryBag, IGeometryCollection
        Friend m_items As New List(Of IGeometry)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryBag
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                If m_items.Count = 0 Then Return esriGeometryDimension.esriGeometry0Dimension
                Return m_items.Max(Function(g) g.Dimension)
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_items.Count = 0
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_items.Clear()
        End Sub

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return m_items.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(i As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return m_items(i)
            End Get
        End Property

        Public Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            Dim index As Integer = m_items.Count
            If Geo.Given(before) Then index = CInt(before) Else If Geo.Given(after) Then index = CInt(after) + 1
            m_items.Insert(index, inGeometry)
        End Sub

        ''' <summary>
        ''' As in Multipoint, only the first geometry is added and count is ignored, unlike
        ''' ArcObjects, which adds count geometries from the array.
        ''' </summary>
        Public Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            AddGeometry(newGeometries)
        End Sub

        Public Sub AddGeometryCollection(newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
            For i As Integer = 0 To newGeometries.GeometryCount - 1
                AddGeometry(newGeometries.Geometry(i))
            Next
        End Sub

        Public Sub GeometriesChanged() Implements IGeometryCollection.GeometriesChanged
        End Sub

        Public Overrides Sub Project(newReferenceSystem As ISpatialReference)
            For Each g As IGeometry In m_items
                g.Project(newReferenceSystem)
            Next
            m_sr = newReferenceSystem
        End Sub

        Friend Overrides Sub Transform(t As XYTransform)
            For Each g As GeometryBase In m_items
                g.Transform(t)
            Next
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return m_items.SelectMany(Function(g) CType(g, GeometryBase).Vertices())
        End Function

        Friend Overrides Sub AddBounds(b As Bounds)
            For Each g As GeometryBase In m_items
                g.AddBounds(b)
            Next
        End Sub

        Friend Overrides Sub CopyFrom(src As GeometryBase)
            m_items = CType(src, GeometryBag).m_items.Select(Function(g) CType(CType(g, IClone).Clone(), IGeometry)).ToList()
        End Sub
    End Class

    Public Class GeometryEnvironment
        Implements IGeometryBridge2

        Public Sub SetWKSPoints(pPointCollection As IPointCollection4, ByRef pointStructures As WKSPoint()) Implements IGeometryBridge2.SetWKSPoints
            CType(pPointCollection, IGeometry).SetEmpty()
            For Each w As WKSPoint In pointStructures
                pPointCollection.AddPoint(Geo.Pt(w.X, w.Y))
            Next
        End Sub
    End Class
End Namespace
