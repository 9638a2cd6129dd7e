' Plain data holders for vector geometry: points with x, y, elevation and a vertex type; polylines
' built from one point list; polygons built from an outer ring and zero or more inner rings; and
' edge records for a graph of segments between named nodes. None of the classes computes anything,
' and every value, including counts, lengths and angles, is set by the caller through a
' constructor or a property. The point-list constructors keep the caller's list object rather than
' a copy, so the caller and the shape share it. Edges refer to each other through next and twin
' references that callers link up after construction.
Namespace RenveTia
    Public Class clsET_Pline
        '
        ' Polyline defined by a list of points
        '
        Protected _featureOID As Integer = 0                            ' Feature Object ID (unique)
        ''' <summary>
        ''' Taken once from the list's Count at construction and never refreshed, so it must be
        ''' updated by hand whenever Points is replaced or the list grows or shrinks.
        ''' </summary>
        Protected _numPoints As Integer = 0                             ' Number of points
        Protected _name As String = String.Empty                        ' Polyline name (can be left empty)
        ''' <summary>
        ''' Only stored, never computed from the points; it stays 0.0 until the caller sets it.
        ''' </summary>
        Protected _length As Double = 0.0                               ' Polyline length (horizontal length)
        Protected _points As New List(Of clsET_Point)                   ' List of points defining Polyline
        Protected _label As String = String.Empty                       ' Polyline label

        ''' <summary>
        ''' Leaves an empty point list, numPoints of 0, and empty name and label.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' ByRef does not matter here because List is a reference type: the field points at the
        ''' caller's own list, so later Add or Remove calls on it show up in Points but not in
        ''' numPoints. A Nothing argument fails on points.Count.
        ''' </summary>
        Public Sub New(ByRef points As List(Of clsET_Point))
            _numPoints = points.Count
            _points = points
        End Sub
        ''' <summary>
        ''' Same sharing and count snapshot as the constructor above, with the feature ID also set.
        ''' </summary>
        Public Sub New(ByVal fOID As Integer, ByRef points As List(Of clsET_Point))
            _featureOID = fOID
            _numPoints = points.Count
            _points = points
        End Sub

        Public Property featureOID() As Integer
            Get
                Return _featureOID
            End Get
            Set(ByVal value As Integer)
                _featureOID = value
            End Set
        End Property
        Public Property numPoints() As Integer
            Get
                Return _numPoints
            End Get
            Set(ByVal value As Integer)
                _numPoints = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property Length() As Double
            Get
                Return _length
            End Get
            Set(ByVal value As Double)
                _length = value
            End Set
        End Property
        ''' <summary>
        ''' The getter hands out the live list, so edits through it change this polyline directly.
        ''' </summary>
        Public Property Points() As List(Of clsET_Point)
            Get
                Return _points
            End Get
            Set(ByVal value As List(Of clsET_Point))
                _points = value
            End Set
        End Property
        Public Property Label() As String
            Get
                Return _label
            End Get
            Set(ByVal value As String)
                _label = value
            End Set
        End Property
    End Class

    Public Class clsET_Point
        '
        ' Single point
        '
        Protected _x As Double           ' x location
        Protected _y As Double           ' y location
        ''' <summary>
        ''' Elevation is Single while x and y are Double, so z keeps fewer significant digits than
        ''' the plan coordinates.
        ''' </summary>
        Protected _z As Single           ' z elevation
        Protected _t As Short            ' Vertex type (interpretation:
        ' 0 - New Ring, 1 - Next ringPoint,
        ' 2 - integrated Curve vertex
        '                    - user defined points can have any value > 2

        Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double)
            _x = xCoor
            _y = yCoor
            _z = 0.0
            _t = 0
        End Sub
        Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal zCoor As Single)
            _x = xCoor
            _y = yCoor
            _z = zCoor
            _t = 0
        End Sub
        ''' <summary>
        ''' The only constructor that sets the vertex type; the other two leave it at 0.
        ''' </summary>
        Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal zCoor As Single, ByVal pType As Short)
            _x = xCoor
            _y = yCoor
            _z = zCoor
            _t = pType
        End Sub

        Public Property x() As Double
            Get
                Return _x
            End Get
            Set(ByVal value As Double)
                _x = value
            End Set
        End Property
        Public Property y() As Double
            Get
                Return _y
            End Get
            Set(ByVal value As Double)
                _y = value
            End Set
        End Property
        Public Property z() As Single
            Get
                Return _z
            End Get
            Set(ByVal value As Single)
                _z = value
            End Set
        End Property
        Public Property PointType() As Short
            Get
                Return _t
            End Get
            Set(ByVal value As Short)
                _t = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Polygon with one outer ring and a list of inner rings, each inner ring being its own point
    ''' list.
    ''' </summary>
    Public Class clsET_Polygon
        Protected _featureOID As Integer = 0                          ' Feature Object ID (unique)
        ''' <summary>
        ''' Like numPoints on the polyline, this is a stored count and is not kept in step with
        ''' innerRings.
        ''' </summary>
        Protected _numRings As Integer = 0                            ' Number of polyline rings
        Protected _name As String = String.Empty                      ' polygon name (could be an empty string)
        ''' <summary>
        ''' The clockwise and counter-clockwise orders noted for these rings are not checked or
        ''' enforced anywhere in this class.
        ''' </summary>
        Protected _outerRing As New List(Of clsET_Point)              ' List of points defining outerRing field (clockwise)
        Protected _innerRings As New List(Of List(Of clsET_Point))    ' List of points defining innerRing field(s) (counter-clockwise)
        Protected _label As String = String.Empty                     ' Polygon Label

        ''' <summary>
        ''' Leaves empty rings and numRings at 0.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByVal fOID As Integer, ByRef ringPoints As List(Of clsET_Point))
            _featureOID = fOID
            ' Counts only the outer ring, so adding lists to innerRings afterwards requires
            ' raising numRings by hand; for example, one outer ring plus two holes should give 3.
            _numRings = 1
            ' Keeps the caller's list itself, as the polyline constructors do.
            _outerRing = ringPoints
        End Sub

        Public Property featureOID() As Integer
            Get
                Return _featureOID
            End Get
            Set(ByVal value As Integer)
                _featureOID = value
            End Set
        End Property
        Public Property numRings() As Integer
            Get
                Return _numRings
            End Get
            Set(ByVal value As Integer)
                _numRings = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property outerRing() As List(Of clsET_Point)
            Get
                Return _outerRing
            End Get
            Set(ByVal value As List(Of clsET_Point))
                _outerRing = value
            End Set
        End Property
        Public Property innerRings() As List(Of List(Of clsET_Point))
            Get
                Return _innerRings
            End Get
            Set(ByVal value As List(Of List(Of clsET_Point)))
                _innerRings = value
            End Set
        End Property
        Public Property Label() As String
            Get
                Return _label
            End Get
            Set(ByVal value As String)
                _label = value
            End Set
        End Property
    End Class

    '===========================================================
    ' class support to build list of graph's top edges
    '===========================================================
    Public Class clsTopEdge
        ''' <summary>
        ''' Nodes are identified by string IDs, so two edges meet only where their ID strings are
        ''' equal.
        ''' </summary>
        Protected _startNode, _endNode As String   ' node ID of 1st and 2nd node defining segment
        Protected _segmentID As Integer         ' segment ID
        ''' <summary>
        ''' Only stored here; it is never computed from node positions and stays 0.0 until the
        ''' caller sets segAngle.
        ''' </summary>
        Protected _angle As Double = 0.0        ' segment orientation angle
        ''' <summary>
        ''' Nothing until the caller links it; following nextE references from edge to edge can
        ''' return to the starting edge, so a loop over them needs its own stop condition.
        ''' </summary>
        Protected _nextE As clsTopEdge = Nothing   ' following segment (counter-clockwise)
        ''' <summary>
        ''' Also Nothing until linked; neither setter updates the other edge, so a twin link made on
        ''' one edge must be set on both edges.
        ''' </summary>
        Protected _twinE As clsTopEdge = Nothing   ' twin edge
        ''' <summary>
        ''' Starts as True for every new edge and is changed only through the property.
        ''' </summary>
        Protected _edgeDirection As Boolean = True
        Protected _polyID As Integer = 0           ' polygonID

        ''' <summary>
        ''' Sets only the two node IDs and the segment ID; angle, links, direction and polygon ID
        ''' keep their defaults until assigned.
        ''' </summary>
        Public Sub New(ByVal ver1 As String, ByVal ver2 As String, ByVal segID As Integer)
            _startNode = ver1
            _endNode = ver2
            _segmentID = segID
        End Sub

        Public Property StartNode() As String
            Get
                Return _startNode
            End Get
            Set(ByVal value As String)
                _startNode = value
            End Set
        End Property
        Public Property EndNode() As String
            Get
                Return _endNode
            End Get
            Set(ByVal value As String)
                _endNode = value
            End Set
        End Property
        Public Property segmentID() As Integer
            Get
                Return _segmentID
            End Get
            Set(ByVal value As Integer)
                _segmentID = value
            End Set
        End Property
        Public Property segAngle() As Double
            Get
                Return _angle
            End Get
            Set(ByVal value As Double)
                _angle = value
            End Set
        End Property
        ''' <summary>
        ''' The setter stores whatever edge it is given without checking that it starts at this
        ''' edge's end node.
        ''' </summary>
        Public Property nextE() As clsTopEdge
            Get
                Return _nextE
            End Get
            Set(ByVal value As clsTopEdge)
                _nextE = value
            End Set
        End Property
        Public Property twinE() As clsTopEdge
            Get
                Return _twinE
            End Get
            Set(ByVal value As clsTopEdge)
                _twinE = value
            End Set
        End Property
        Public Property edgeDirection() As Boolean
            Get
                Return _edgeDirection
            End Get
            Set(ByVal value As Boolean)
                _edgeDirection = value
            End Set
        End Property
        ''' <summary>
        ''' Stays 0 until the caller assigns a polygon to the edge.
        ''' </summary>
        Public Property polyID() As Integer
            Get
                Return _polyID
            End Get
            Set(ByVal value As Integer)
                _polyID = value
            End Set
        End Property
    End Class

End Namespace
