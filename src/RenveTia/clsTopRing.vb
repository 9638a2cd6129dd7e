' Represents a closed ring built from a circular chain of topology edges, with an identifier, an
' orientation, a bounding extent, a list of nested inner rings and a label identifier. The ring
' starts at one edge and follows each edge's nextE until it comes back to that same edge object.
' Each edge's segmentID selects a point list in a dictionary the caller supplies, and
' edgeDirection decides whether that list is read forwards or backwards. contains assembles the
' ring's vertices this way, expanding arc-centre points through Algorithms.addArcPoints, and then
' runs an even-odd crossing test. The extent fields are set only through their properties, and
' extentArea reads them.
Option Strict Off
Option Explicit On
Namespace RenveTia
Public Class clsTopRing
    Protected _ringID As Int32
    Protected _startEdge As clsTopEdge
    Protected _orient As Int32
    ' 1 = clockwise
    '-1 = counter-clockwise

    Protected _xMin As Double
    Protected _xMax As Double
    Protected _yMin As Double
    Protected _yMax As Double

    Protected _innerRingList As List(Of clsTopRing)
    Protected _labelID As Int32

    Sub New(ByVal objID As Int32, _
            ByRef startE As clsTopEdge)
        _ringID = objID
        _startEdge = startE
        ' 0 is neither of the documented orientation values, so the orientation stays unset until
        ' a caller assigns it.
        _orient = 0
        _innerRingList = New List(Of clsTopRing)
        ' The label stays -1 until a caller assigns one.
        _labelID = -1
        Exit Sub

    End Sub

    Property ringID() As Int32
        Get
            Return _ringID
        End Get
        Set(ByVal Value As Int32)
            _ringID = Value

            Exit Property

        End Set
    End Property

    Property startEdge() As clsTopEdge
        Get
            Return _startEdge
        End Get
        Set(ByVal Value As clsTopEdge)
            _startEdge = Value

            Exit Property

        End Set
    End Property

    Property ringOrientation() As Int32
        Get
            Return _orient
        End Get
        Set(ByVal Value As Int32)
            _orient = Value

            Exit Property

        End Set
    End Property

    Property xMin() As Double
        Get
            Return _xMin
        End Get
        Set(ByVal Value As Double)
            _xMin = Value

            Exit Property

        End Set
    End Property

    Property xMax() As Double
        Get
            Return _xMax
        End Get
        Set(ByVal Value As Double)
            _xMax = Value

            Exit Property

        End Set
    End Property

    Property yMin() As Double
        Get
            Return _yMin
        End Get
        Set(ByVal Value As Double)
            _yMin = Value

            Exit Property

        End Set
    End Property

    Property yMax() As Double
        Get
            Return _yMax
        End Get
        Set(ByVal Value As Double)
            _yMax = Value

            Exit Property

        End Set
    End Property

    Property innerRingList() As List(Of clsTopRing)
        Get
            Return _innerRingList
        End Get
        Set(ByVal Value As List(Of clsTopRing))
            _innerRingList = Value

            Exit Property

        End Set
    End Property

    Property labelID() As Int32
        Get
            Return _labelID
        End Get
        Set(ByVal Value As Int32)
            _labelID = Value

            Exit Property

        End Set
    End Property

    ''' <summary>
    ''' Area of the bounding box: x from 2 to 5 and y from 1 to 3 give 3 * 2 = 6. Before the extent
    ''' properties are set, the Double fields are 0, so the area is 0.
    ''' </summary>
    ReadOnly Property extentArea() As Double
        Get
            Return (_xMax - _xMin) * (_yMax - _yMin)
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the ring's vertex list from segDict and then counts edge crossings. Any exception
    ''' returns False, such as a segmentID missing from segDict or a nextE of Nothing.
    ''' </summary>
    Function contains(ByVal testPnt As clsTopPnt, _
                      ByRef segDict As Dictionary(Of Int32, List(Of clsTopPnt))) As Boolean
        Dim ringGeom As New List(Of clsTopPnt)

        Dim startE As clsTopEdge = _startEdge
        Dim nextE As clsTopEdge = startE
        Dim keepGoing As Boolean = True
        Dim edgeGeom As List(Of clsTopPnt)
        Try
            ' Compares by reference, so the walk stops when the chain reaches the starting edge
            ' object again. A ring whose only edge links to itself reads one segment.
            Do While keepGoing = True
                edgeGeom = segDict(nextE.segmentID)
                If nextE.edgeDirection = True Then
                    For i = 0 To edgeGeom.Count - 1
                        If ringGeom.Count > 0 Then
                            ' Adjacent edges share an endpoint, so a point that exactly equals the
                            ' last vertex added is skipped rather than stored twice.
                            If edgeGeom(i).x = ringGeom(ringGeom.Count - 1).x And edgeGeom(i).y = ringGeom(ringGeom.Count - 1).y Then
                                'do nothing - point was already added
                            Else
                                Select Case edgeGeom(i).pType
                                    Case 0
                                        ringGeom.Add(edgeGeom(i))
                                    Case Else
                                        ' An arc centre must sit between two points in its list.
                                        ' At index 0 or at the last index, the neighbour index
                                        ' falls outside the list, and the whole test returns False
                                        ' through the Catch.
                                        Algorithms.addArcPoints(ringGeom, edgeGeom(i), edgeGeom(i - 1), edgeGeom(i + 1), nextE.edgeDirection)
                                End Select
                            End If
                        Else
                            Select Case edgeGeom(i).pType
                                Case 0
                                    ringGeom.Add(edgeGeom(i))
                                Case Else
                                    Algorithms.addArcPoints(ringGeom, edgeGeom(i), edgeGeom(i - 1), edgeGeom(i + 1), nextE.edgeDirection)
                            End Select
                        End If
                    Next
                Else
                    ' A reversed edge is read from its last point to its first. The neighbours
                    ' still come from list order, k-1 and k+1, and edgeDirection tells
                    ' addArcPoints which way to run.
                    For k = edgeGeom.Count - 1 To 0 Step -1
                        If ringGeom.Count > 0 Then
                            If edgeGeom(k).x = ringGeom(ringGeom.Count - 1).x And edgeGeom(k).y = ringGeom(ringGeom.Count - 1).y Then
                                'do nothing - point was already added
                            Else
                                Select Case edgeGeom(k).pType
                                    Case 0
                                        ringGeom.Add(edgeGeom(k))
                                    Case Else
                                        Algorithms.addArcPoints(ringGeom, edgeGeom(k), edgeGeom(k - 1), edgeGeom(k + 1), nextE.edgeDirection)
                                End Select
                            End If
                        Else
                            If edgeGeom(k).pType = 0 Then
                                ringGeom.Add(edgeGeom(k))
                            Else
                                Algorithms.addArcPoints(ringGeom, edgeGeom(k), edgeGeom(k - 1), edgeGeom(k + 1), nextE.edgeDirection)
                            End If
                        End If
                    Next
                End If

                nextE = nextE.nextE
                If nextE Is startE Then keepGoing = False
            Loop

            ' j starts at the last vertex, so the closing edge from last back to first is tested
            ' on the first pass. An empty vertex list gives -1 here, the loop never runs and the
            ' result is False.
            Dim j As Int32 = ringGeom.Count - 1
            Dim c As Boolean = False
            For i = 0 To ringGeom.Count - 1
                ' The edge counts only when one end is strictly below the test point's y and the
                ' other is at or above it. This half-open rule keeps a vertex lying on that
                ' horizontal line from being counted for both of its edges, and it ensures the two
                ' y values differ before the division.
                If ringGeom(i).y < testPnt.y And ringGeom(j).y >= testPnt.y Or _
                   ringGeom(j).y < testPnt.y And ringGeom(i).y >= testPnt.y Then
                    ' This is the edge's x at the test point's y, and each crossing to the left of
                    ' the point flips c. Example: square (0,0),(2,0),(2,2),(0,2) with test point
                    ' (1,1). Edge (0,2)-(0,0) crosses at x 0 < 1, so c becomes True. Edge
                    ' (2,0)-(2,2) crosses at x 2, which does not count. The two horizontal edges
                    ' never straddle y 1, so the result is True.
                    If ringGeom(i).x + (testPnt.y - ringGeom(i).y) / (ringGeom(j).y - ringGeom(i).y) * (ringGeom(j).x - ringGeom(i).x) < testPnt.x Then
                        c = Not c
                    End If
                End If
                j = i
            Next

            Return c
        Catch ex As Exception
            Return False
        End Try

    End Function
End Class
End Namespace
