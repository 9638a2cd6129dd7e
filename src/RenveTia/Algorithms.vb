' Plane geometry helpers over clsTopPnt points. orientation turns three points into two difference
' vectors and hands them to detSign, which finds the sign of their 2x2 determinant by case
' analysis and Euclid-style reduction instead of multiplying the coordinates out. addArcPoints
' stands apart: it appends points spaced 0.02 radians along a circle arc to a caller's list. The
' centre point's type picks the sweep direction, and the edge-direction flag picks the output
' order.
Namespace RenveTia
    Public Module Algorithms

        ' The orientation of an ordered triplet of points in the plane can be ’counterclockwise’, ’clockwise’ or ’collinear’.
        Function orientation(ByRef p1 As clsTopPnt, ByRef p2 As clsTopPnt, ByRef q As clsTopPnt) As Integer
            ' Returns detSign of the vectors p1->p2 and p2->q, so +1 is a counterclockwise turn,
            ' -1 clockwise and 0 collinear. For p1 (0,0), p2 (1,0), q (1,1) the vectors are (1,0)
            ' and (0,1), whose determinant is 1, giving +1. Any exception, such as from a Nothing
            ' point, is swallowed and 0 is returned, the same as collinear.
            Try
                Dim dx1 As Double, dy1 As Double, dx2 As Double, dy2 As Double
                dx1 = p2.x - p1.x : dy1 = p2.y - p1.y
                dx2 = q.x - p2.x : dy2 = q.y - p2.y
                orientation = detSign(dx1, dy1, dx2, dy2)
            Catch ex As System.Exception
            End Try
        End Function

        ' Fast-reject integral sign test.
        ' 
        ' This function determines the sign of the determinant:
        '  det | x1 y1 |
        '      | x2 y2 |
        ' 
        ' It handles even ill-conditioned cases (such as floating-point
        ' underflow) correctly.
        '
        ' x1, y1, x2, y2: input parameters, define the determinant order ([(x1,y1),(x2,y2)]).
        '
        'Returns: +1 if the determinant > 0, -1 if < 0 and 0 if = 0.

        Function detSign(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Integer
            ' The determinant is x1*y2 - y1*x2. s is a sign factor that each row swap or one-sided
            ' negation below flips, so every nonzero result comes back as s or -s. l only counts
            ' loop passes.
            Dim l As Long = 0, s As Integer = 1, tmp As Double

            ' One of the products x1*y2 or x2*y1 is zero.
            If x1 = 0 OrElse y2 = 0 Then
                If y1 = 0 OrElse x2 = 0 Then
                    detSign = 0 : Exit Function
                ElseIf y1 > 0 Then
                    If x2 > 0 Then detSign = -s : Exit Function Else detSign = s : Exit Function
                Else
                    If x2 > 0 Then detSign = s : Exit Function Else detSign = -s : Exit Function
                End If
            End If
            ' x1 and y2 are nonzero here, so a zero y1*x2 leaves the determinant equal to x1*y2.
            If y1 = 0 OrElse x2 = 0 Then
                If y2 > 0 Then
                    If x1 > 0 Then detSign = s : Exit Function Else detSign = -s : Exit Function
                Else
                    If x1 > 0 Then detSign = -s : Exit Function Else detSign = s : Exit Function
                End If
            End If

            ' Make the y-coordinates positive and order the vectors so that y1 <= y2.
            If 0 < y1 Then
                If 0 < y2 Then
                    If Not (y1 <= y2) Then
                        ' Swap vectors
                        ' (multiply the result by -1).
                        s = -s
                        tmp = x1 : x1 = x2 : x2 = tmp
                        tmp = y1 : y1 = y2 : y2 = tmp
                    End If
                Else
                    If y1 <= -y2 Then
                        s = -s : x2 = -x2 : y2 = -y2
                    Else
                        tmp = x1 : x1 = -x2 : x2 = tmp
                        tmp = y1 : y1 = -y2 : y2 = tmp
                    End If
                End If
            Else
                If 0 < y2 Then
                    If -y1 <= y2 Then
                        s = -s : x1 = -x1 : y1 = -y1
                    Else
                        tmp = -x1 : x1 = x2 : x2 = tmp
                        tmp = -y1 : y1 = y2 : y2 = tmp
                    End If
                Else
                    If y1 >= y2 Then
                        x1 = -x1 : y1 = -y1 : x2 = -x2 : y2 = -y2
                    Else
                        s = -s
                        tmp = -x1 : x1 = -x2 : x2 = tmp
                        tmp = -y1 : y1 = -y2 : y2 = tmp
                    End If
                End If
            End If

            ' Make the x-coordinates positive; if the signs differ, the result is known.
            If 0 < x1 Then
                If 0 < x2 Then
                    If Not (x1 <= x2) Then detSign = s : Exit Function
                Else
                    detSign = s : Exit Function
                End If
            Else
                If 0 < x2 Then
                    detSign = -s : Exit Function
                ElseIf x1 >= x2 Then
                    s = -s : x1 = -x1 : x2 = -x2
                Else
                    detSign = -s : Exit Function
                End If
            End If

            ' Each pass subtracts whole multiples of one vector from the other, which keeps the
            ' determinant, then tests whether the remainder decides the sign. Example (2,3) and
            ' (5,7), determinant 14-15 = -1: floor(5/2) = 2 gives x2 = 1 and y2 = 1. x1 > 2*x2
            ' fails, and y1 = 3 > 2*y2 = 2, so -s = -1 is returned.
            While True
                l = l + 1
                tmp = Math.Floor(x2 / x1)
                x2 = x2 - tmp * x1
                y2 = y2 - tmp * y1
                If y2 < 0 Then
                    detSign = -s : Exit Function
                ElseIf y2 > y1 Then
                    detSign = s : Exit Function
                ElseIf x1 > x2 + x2 Then
                    If y1 < y2 + y2 Then
                        detSign = s : Exit Function
                    End If
                ElseIf y1 > y2 + y2 Then
                    detSign = -s : Exit Function
                Else
                    ' Replacing v2 by v1 - v2 negates the determinant, hence the flip of s.
                    x2 = x1 - x2
                    y2 = y1 - y2
                    s = -s
                End If
                If y2 = 0 Then
                    If x2 = 0 Then
                        detSign = 0 : Exit Function
                    End If
                    detSign = -s : Exit Function
                End If
                If x2 = 0 Then
                    detSign = s : Exit Function
                End If
                ' This mirrors the first half with the two vectors' roles exchanged, so each
                ' returned sign is the opposite of its counterpart above.
                tmp = Math.Floor(x1 / x2)
                x1 = x1 - tmp * x2
                y1 = y1 - tmp * y2
                If y1 < 0 Then
                    detSign = s : Exit Function
                ElseIf y1 > y2 Then
                    detSign = -s : Exit Function
                ElseIf x2 > x1 + x1 Then
                    If y2 < y1 + y1 Then
                        detSign = -s : Exit Function
                    End If
                ElseIf y2 > y1 + y1 Then
                    detSign = s : Exit Function
                Else
                    x1 = x2 - x1
                    y1 = y2 - y1
                    s = -s
                End If
                If y1 = 0 Then
                    If x1 = 0 Then
                        detSign = 0 : Exit Function
                    End If
                    detSign = s : Exit Function
                End If
                If x1 = 0 Then
                    detSign = -s : Exit Function
                End If
            End While
        End Function

        ''' <summary>
        ''' Appends the points strictly between startPnt and endPnt on the circle about cenPnt and
        ''' returns how many it added. Only the centre types ptdArc and ptCircle add points, and any
        ''' other type returns 0. The radius comes from startPnt alone, so endPnt supplies only its
        ''' angle.
        ''' </summary>
        Function addArcPoints(ByRef ringPointList As List(Of clsTopPnt), _
                              ByRef cenPnt As clsTopPnt, _
                              ByRef startPnt As clsTopPnt, _
                              ByRef endPnt As clsTopPnt, _
                              bEdgeDirection As Boolean) As Integer
            Dim i As Integer
            Dim PI As Double = 4 * Math.Atan(1) '// 3.14159...
            Dim nc As Integer
            Dim stepRadian As Double
            Dim npoints As Integer
            Dim xLength As Double
            Dim yLength As Double
            Dim radius As Double
            Dim tmpX As Double
            Dim tmpY As Double
            Dim startAngle As Double
            Dim endAngle As Double
            Dim rad As Double
            Dim angle As Double
            Dim x As Double
            Dim y As Double
            nc = 0
            Try
                xLength = startPnt.x - cenPnt.x
                yLength = startPnt.y - cenPnt.y
                radius = Math.Sqrt(xLength * xLength + yLength * yLength)
                ' set angle step
                stepRadian = 0.02
                ' get angle of start point
                If bEdgeDirection Then
                    ' ptdArc sweeps counterclockwise: endAngle gains 2*PI when not above
                    ' startAngle, so equal angles give a full turn. For start 0 and end PI/2,
                    ' 1.5708/0.02 floors to 78, and the loop adds 76 points, the last at 1.52
                    ' radians.
                    If cenPnt.pType = TopPntType.ptdArc Then
                        startAngle = Math.Atan2(startPnt.y - cenPnt.y, startPnt.x - cenPnt.x)
                        endAngle = Math.Atan2(endPnt.y - cenPnt.y, endPnt.x - cenPnt.x)

                        If endAngle <= startAngle Then
                            endAngle = endAngle + 2 * PI
                        End If
                        npoints = Math.Floor((endAngle - startAngle) / stepRadian)
                        ' Stopping at npoints - 2 leaves a gap of two to three steps before the
                        ' end angle. Sweeps shorter than 0.06 radians add nothing.
                        For i = 1 To npoints - 2
                            rad = startAngle + i * stepRadian
                            tmpX = cenPnt.x + radius * Math.Cos(rad)
                            tmpY = cenPnt.y + radius * Math.Sin(rad)
                            ringPointList.Add(New clsTopPnt(tmpX, tmpY, 0))
                            nc += 1
                        Next

                    ElseIf cenPnt.pType = TopPntType.ptCircle Then
                        ' ptCircle sweeps clockwise instead: startAngle gains 2*PI when not above
                        ' endAngle, and the angles decrease from it.
                        startAngle = Math.Atan2(startPnt.y - cenPnt.y, startPnt.x - cenPnt.x)
                        endAngle = Math.Atan2(endPnt.y - cenPnt.y, endPnt.x - cenPnt.x)
                        If startAngle <= endAngle Then
                            startAngle = startAngle + 2 * PI
                        End If
                        npoints = Math.Floor((startAngle - endAngle) / stepRadian)

                        For i = 1 To npoints - 2
                            rad = startAngle - i * stepRadian
                            tmpX = cenPnt.x + radius * Math.Cos(rad)
                            tmpY = cenPnt.y + radius * Math.Sin(rad)
                            ringPointList.Add(New clsTopPnt(tmpX, tmpY, 0))
                            nc = nc + 1
                        Next
                    End If
                Else
                    '----------- not bEdgeDirection
                    If cenPnt.pType = TopPntType.ptdArc Then
                        startAngle = Math.Atan2(startPnt.y - cenPnt.y, startPnt.x - cenPnt.x)
                        endAngle = Math.Atan2(endPnt.y - cenPnt.y, endPnt.x - cenPnt.x)
                        If endAngle <= startAngle Then
                            endAngle = endAngle + 2 * PI
                        End If
                        npoints = Math.Floor((endAngle - startAngle) / stepRadian)

                        ' With bEdgeDirection False the same arcs are walked from the end angle
                        ' back toward the start, so the points come out in reverse order.
                        For i = 1 To npoints - 2
                            angle = endAngle - i * stepRadian
                            x = cenPnt.x + radius * Math.Cos(angle)
                            y = cenPnt.y + radius * Math.Sin(angle)

                            ringPointList.Add(New clsTopPnt(x, y, 0))
                            nc += 1
                        Next
                    ElseIf cenPnt.pType = TopPntType.ptCircle Then
                        startAngle = Math.Atan2(startPnt.y - cenPnt.y, startPnt.x - cenPnt.x)
                        endAngle = Math.Atan2(endPnt.y - cenPnt.y, endPnt.x - cenPnt.x)
                        If startAngle <= endAngle Then
                            startAngle = startAngle + 2 * PI
                        End If
                        npoints = Math.Floor((startAngle - endAngle) / stepRadian)
                        For i = 1 To npoints - 2
                            angle = endAngle + i * stepRadian
                            x = cenPnt.x + radius * Math.Cos(angle)
                            y = cenPnt.y + radius * Math.Sin(angle)

                            ringPointList.Add(New clsTopPnt(x, y, 0))
                            nc += 1
                        Next
                    End If
                End If
                Return nc
            Catch ex As System.Exception
                ' Points added before an exception stay in ringPointList even though 0 is
                ' returned.
                Return 0
            End Try
        End Function
    End Module
End Namespace
