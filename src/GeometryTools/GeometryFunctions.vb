' Holds geometry helpers that work on ArcObjects polygons, polylines, segments and points, and on
' arrays of RenveTia ETPoint values. The ArcObjects functions take a geometry, then build new
' point, segment or polygon collections from it: random sample points, rebuilt rings, arcs, lines
' and trimmed paths. ET_PolygonRandomPoints is an exception that gives back a new collection,
' while ET_InterpolateMs and ET_ReorderSegInsertVertex edit the geometry passed in. The curve
' routines (Bezier, B-spline, T-spline) fill an output array that the caller has sized, and pin
' its first and last entries to the input end points. ET_Angle3Points relies on ET_Dist1 and
' Gra2Deg. On error the functions return Nothing, 0, False, an empty string or the input, and some
' also show a message box.
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports RenveTia

Namespace GeometryTools
''' <summary>
''' The module has no fields, so each call depends only on its arguments, apart from the shared Rnd
''' generator that the random-point functions reseed with Randomize.
''' </summary>
Module GeometryFunctions


#Region "Collection of Geometry Based VBA Snippets"

    'Name: RandomPointsOnPolygon_Examples
    'Description: Functions to create random points on a polygon.


    'Example 1: RandomPointsOnPolygon
    'gets a random point collection for a given polygon
    'with a specified number of RandomPoints using Rnd
    Public Function ET_PolygonRandomPoints(pPolygon As IPolygon, lNumberPoints As Long) As IPointCollection

        Dim dX As Double
        Dim dY As Double

        Try
            Dim pRelOp As IRelationalOperator
            Dim pPointCollection As IPointCollection
            Dim pPoint As IPoint
            Dim pEnv As IEnvelope
            Dim XMin As Double
            Dim YMin As Double
            Dim dEnv As Double
            Dim dEnv2 As Double

            Dim lCount As Long
            Dim sT As String
            Dim sList As List(Of String)
            Randomize()

            pRelOp = pPolygon
            ' A polygon without area contains no point, so none is drawn.
            If CType(pPolygon, IArea).Area = 0 Then Return New Multipoint
            ' Candidates are drawn evenly over the bounding envelope and kept only if the polygon
            ' contains them. For example, an envelope with lower left (10,20), width 4, height 2
            ' and Rnd values 0.5 and 0.25 gives the point (12, 20.5).
            pEnv = pPolygon.Envelope
            XMin = pEnv.LowerLeft.X
            YMin = pEnv.LowerLeft.Y
            dEnv = pEnv.Width
            dEnv2 = pEnv.Height
            sList = New List(Of String)
            lCount = 0
            pPointCollection = New Multipoint

            ' A count of zero or less skips the loop and returns the empty multipoint. A polygon
            ' that fills little of its envelope needs many draws for each accepted point.
            Do Until lCount >= lNumberPoints
                dX = XMin + dEnv * Rnd()
                dY = YMin + dEnv2 * Rnd()

                ' The key rounds both coordinates to 7 decimals, so a candidate that matches an
                ' accepted point at that precision is skipped and the returned points stay
                ' distinct. FormatNumber follows regional settings, but the key is only compared
                ' within this call.
                sT = FormatNumber(dX, 7) & ";" & FormatNumber(dY, 7)
                If Not sList.Contains((sT)) Then
                    pPoint = New Point
                    pPoint.PutCoords(dX, dY)

                    If pRelOp.Contains(pPoint) = True Then
                        pPointCollection.AddPoint(pPoint)
                        lCount = lCount + 1
                        sList.Add(sT)
                    End If
                End If

            Loop

            Return pPointCollection

        Catch
            ' On failure a message box shows the error and Nothing is returned rather than an
            ' empty collection, so callers must test for Nothing.
            MsgBox(Err.Description & vbNewLine & "ET_PolygonRandomPoints")
            Return Nothing
        End Try

    End Function

    'Example 2: RandomPointsOnPolyline
    'gets a random point collection for a given polyline with a specified number of
    'RandomPoints using Rnd
    Public Function ET_RandomPointsOnPolyline(pPolyline As IPolyline, lNumberPoints As Long) As IPointCollection
        Try
            Dim lCount As Long
            Dim dRatio As Double
            Dim dLength As Double
            Dim pPoint As IPoint
            Dim sT As String
            Dim sList As List(Of String)
            sList = New List(Of String)


            Dim pPointCollection As IPointCollection
            pPointCollection = New Multipoint

            ' A zero or negative count, or an empty polyline, returns an empty multipoint.
            If Not (lNumberPoints <= 0 OrElse pPolyline.IsEmpty = True) Then


                Randomize()
                dLength = pPolyline.Length
                lCount = 0
                Do Until lCount >= lNumberPoints
                    ' The draw is used as a fraction of the total length, so 0.25 places the point
                    ' a quarter of the way from the start. Points are added in draw order, not in
                    ' order along the line.
                    dRatio = Rnd()
                    ' Ratios that match an earlier draw at 7 decimals are discarded, so no two
                    ' returned points share a rounded position.
                    sT = FormatNumber(dRatio, 7)
                    If Not sList.Contains((sT)) Then
                        pPoint = New Point
                        pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, dRatio, True, pPoint)
                        pPointCollection.AddPoint(pPoint)
                        lCount = lCount + 1
                        sList.Add(sT)
                    End If
                Loop


            End If
            ET_RandomPointsOnPolyline = pPointCollection
        Catch
            MsgBox(Err.Description & vbNewLine & "ET_RandomPointsOnPolyline")
            ET_RandomPointsOnPolyline = Nothing
        End Try
    End Function

    'Name: InterpolateMs_Examples
    'Description: Functions to interpolate M-Values for polylines or polygons

    'Example 1: ET_InterpolateMs
    'interpolates linear all M-Values for a Polyline inside a Polycurve on a path by path basis
    Public Function ET_InterpolateMs(pPoly As IPolycurve) As IPolycurve

        Dim pPath As IPath
        Dim pGeoColl As IGeometryCollection
        Dim pPointColl As IPointCollection
        Dim pPoint As IPoint
        Dim bIsNeg As Boolean
        Dim dRatio As Double
        Dim dM_1 As Double
        Dim dM_2 As Double
        Dim dMT As Double

        Dim LPathIndex As Integer
        Dim lPC As Integer

        Try


            ' Parts are handled one at a time. If either end M of a part is flagged by
            ' ET_IsNegative_M, the input is returned at once and the remaining parts are not
            ' processed.
            pGeoColl = pPoly
            For LPathIndex = 0 To pGeoColl.GeometryCount - 1
                pPath = pGeoColl.Geometry(LPathIndex)
                If ET_IsNegative_M(pPath.FromPoint, False) = False Then
                    dM_1 = pPath.FromPoint.M
                Else
                    Return pPoly
                End If
                If ET_IsNegative_M(pPath.ToPoint, False) = False Then
                    dM_2 = pPath.ToPoint.M
                Else
                    Return pPoly
                End If

                pPointColl = pPath
                ' Only vertices flagged by ET_IsNegative_M get a new M. It is interpolated between
                ' the two end Ms of the path, not between neighbouring vertices. With end Ms of 10
                ' and 30 and a ratio of 0.25, the result is 10 + 20 × 0.25 = 15.
                For lPC = 0 To pPointColl.PointCount - 1
                    pPoint = pPointColl.Point(lPC)
                    bIsNeg = ET_IsNegative_M(pPoint, False)
                    If bIsNeg = True Then
                        ' The ratio is taken along this path, between the end Ms read above.
                        dRatio = GeometryHelpers.ET_PointDNM_Ratio(pPath, pPoint, esriSegmentExtension.esriNoExtension, True, "Ratio")
                        dMT = dM_1 + ((dM_2 - dM_1) * dRatio)
                        pPoint.M = dMT
                        pPointColl.UpdatePoint(lPC, pPoint)
                    End If
                Next

            Next

            ' Vertices were edited in place through the path interfaces, so GeometriesChanged must
            ' be called to make the collection refresh its state before it is returned.
            pGeoColl.GeometriesChanged()
            ET_InterpolateMs = pGeoColl

        Catch
            ' Any error returns the input polycurve as it stands.
            ET_InterpolateMs = pPoly

        End Try

    End Function

    'Name: PointAtPosition_Examples
    'Description: Functions to find a point at a certain distance on a Polyline or at a ratio of a Polyline

    'Example 1: ET_PointAtPosition
    'returns a point at a distance or ratio along the polyline
    Public Function ET_PointAtPosition(pPolyline As IPolyline, dDistance As Double, bAsRatio As Boolean) As IPoint
        Try

            Dim pOCurve As ICurve
            Dim pPoint As IPoint

            pOCurve = pPolyline
            pPoint = New Point
            ' bAsRatio decides whether dDistance is read as a length along the line or as a
            ' fraction from 0 to 1. Errors return Nothing without a message.
            pOCurve.QueryPoint(esriSegmentExtension.esriNoExtension, dDistance, bAsRatio, pPoint)

            ET_PointAtPosition = pPoint

        Catch
            ET_PointAtPosition = Nothing

        End Try
    End Function

    'Name:GetAngle_Examples
    'Description: Functions to find the angle of a vector (Point to Point) on the normal Cartesian Coordinate System
    'Example 1: ET_GetAngle2
    'returns the angle in degrees of a vector defined with two points
    Public Function ET_GetAngle2(ByVal p0 As IPoint, ByVal P1 As IPoint) As Double

        ' The quadrant branches first find a clockwise bearing from north in the range 0 to 360.
        ' The final line turns that bearing into an angle measured counterclockwise from the
        ' positive X axis.
        Dim dTemp As Double

        Try
            Dim PI As Double = 4.0 * System.Math.Atan(1.0)
            Dim dx As Double = P1.X - p0.X
            Dim dy As Double = P1.Y - p0.Y


            ' dx and dy share a sign, so the vector points north-east or south-west. For dx=1 and
            ' dy=1, dTemp is 45 and the bearing is 45.
            If (dx * dy > 0) Then
                dTemp = System.Math.Atan(System.Math.Abs(dy / dx)) * (180.0 / PI)

                Select Case dy
                    Case Is > 0
                        ET_GetAngle2 = 90.0 - dTemp
                    Case Else
                        ET_GetAngle2 = (90.0 - dTemp) + 180.0
                End Select
            ElseIf (dx * dy < 0) Then
                ' dx and dy differ in sign. For dx=-1 and dy=1, dTemp is 45 and the bearing is
                ' 315, so the final result is 90 − 315 = −225.
                dTemp = System.Math.Atan(System.Math.Abs(dy / dx)) * (180.0 / PI)

                Select Case dy
                    Case Is > 0
                        ET_GetAngle2 = dTemp + 270.0
                    Case Else
                        ET_GetAngle2 = dTemp + 90.0
                End Select

            ElseIf (dx = 0) Then
                dTemp = 0.0

                Select Case dy
                    Case Is > 0
                        ET_GetAngle2 = dTemp
                    Case Else
                        ET_GetAngle2 = dTemp + 180.0
                End Select
            ElseIf (dy = 0) Then
                dTemp = 0.0

                Select Case dx
                    Case Is > 0
                        ET_GetAngle2 = dTemp + 90.0
                    Case Else
                        ET_GetAngle2 = dTemp + 270.0
                End Select
            End If

            ' The result is not wrapped, so values run from −270 up to 90 rather than 0 to 360.
            ET_GetAngle2 = 90.0 - ET_GetAngle2

        Catch
            ' An error returns 0, which cannot be told apart from a real angle of 0.
            ET_GetAngle2 = 0.0
        End Try
    End Function

    'Name: ET_ReorderSegInsertVertex
    'Description: For a given polygon this function will reorder the rings so each ring starts at the midpoint of its longest segment
    Public Function ET_ReorderSegInsertVertex(pPg As IPolygon) As IPolygon
        Try
            Dim edgeToSplit As Integer
            Dim i As Integer


            Dim pTopo As ITopologicalOperator2
            pTopo = pPg
            ' The input polygon itself is simplified here, so the caller's geometry is changed
            ' before its rings are read.
            pTopo.IsKnownSimple = False
            pTopo.Simplify()

            Dim pGeomColl As IGeometryCollection
            pGeomColl = pPg

            Dim nGeom As Integer
            Dim pGeomCollOut As IGeometryCollection
            pGeomCollOut = New Polygon

            For nGeom = 0 To pGeomColl.GeometryCount - 1
                Dim pRing As IRing

                Dim dMaxLength As Double
                Dim pPts As IPointCollection
                pPts = New Ring

                Dim pSeg As ISegment
                Dim dSegLength As Double

                Dim pSegColl As ISegmentCollection
                Dim pSegColl1 As ISegmentCollection
                pSegColl = pGeomColl.Geometry(nGeom)

                dMaxLength = 0.0

                ' The strict greater-than keeps the first longest segment when two segments tie.
                For i = 0 To pSegColl.SegmentCount - 1
                    pSeg = pSegColl.Segment(i)
                    dSegLength = pSeg.Length

                    If dSegLength > dMaxLength Then
                        dMaxLength = dSegLength
                        edgeToSplit = i
                    End If
                Next i

                pSegColl1 = New Ring

                Dim firstFound As Boolean
                firstFound = False

                ' Take a ring with segments 0 to 3 where segment 2 is the longest. The points
                ' become the midpoint of 2, the end of 2, then the end of 3. Segments 0 and 1 are
                ' held in pSegColl1 and appended afterwards as the end of 0 and the end of 1.
                ' Close then returns to the midpoint.
                For i = 0 To pSegColl.SegmentCount - 1
                    pSeg = pSegColl.Segment(i)

                    If i = edgeToSplit Then

                        firstFound = True
                        Dim pMidPt As IPoint
                        pMidPt = New Point

                        pSeg.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pMidPt)

                        pPts.AddPoint(pMidPt)
                        pPts.AddPoint(pSeg.ToPoint)
                    Else
                        If firstFound = True Then
                            pPts.AddPoint(pSeg.ToPoint)
                        Else
                            pSegColl1.AddSegment(pSeg)

                        End If

                    End If
                Next

                ' Only end points are copied, so the rebuilt ring is made of straight segments
                ' between the collected vertices.
                If pSegColl1.SegmentCount > 0 Then
                    For i = 0 To pSegColl1.SegmentCount - 1
                        pSeg = pSegColl1.Segment(i)
                        pPts.AddPoint(pSeg.ToPoint)
                    Next
                End If

                pRing = pPts
                pRing.Close()

                pGeomCollOut.AddGeometry(pRing)
            Next nGeom
            Dim pPgOut As IPolygon
            pPgOut = pGeomCollOut

            Dim pTopo2 As ITopologicalOperator2

            pTopo2 = pPgOut
            ' SimplifyPreserveFromTo is used rather than Simplify so that each ring keeps its new
            ' start at the midpoint.
            pPgOut.SimplifyPreserveFromTo()

            ET_ReorderSegInsertVertex = pPgOut

        Catch
            ' Any error returns Nothing.
            ET_ReorderSegInsertVertex = Nothing
        End Try
    End Function

    'Name: Bezier_Examples
    'Description: Functions to do Bezier interpolation

    'Example 1: ET_Bezier
    'creates a array of ET Points for a Bezier interpolation
    Public Sub ET_Bezier(Pi() As ETPoint, ByRef Pc() As ETPoint)


        Dim dC As Double
        Dim dB As Double
        Dim j As Integer
        Dim i As Integer

        Dim dU As Double
        Dim dUP As Double
        Dim dUPC As Double
        Dim dUPN As Double

        Dim n As Integer
        Dim nc As Integer

        Try

            ' The curve degree n comes from the control array and the output count from the
            ' caller's pre-sized Pc. Pc gets nc + 1 points, evenly spaced in the parameter, not in
            ' distance.
            n = UBound(Pi)
            nc = UBound(Pc)

            Pc(0) = New ETPoint(Pi(0).X, Pi(0).Y)

            For i = 1 To nc - 1

                ' u runs strictly between 0 and 1. At u = 1 the division by 1 − u in the loop
                ' would fail, which is why both end points are set directly.
                dU = i / nc

                dUPC = 1
                dUP = 1 - dU
                dUPN = dUP ^ n

                Pc(i) = New ETPoint(0, 0)
                dC = 1
                ' Each weight is a Bernstein term: dC holds the binomial coefficient, dUPC holds
                ' u^j and dUPN holds (1−u)^(n−j). For n=2 and u=0.5 the weights are 0.25, 0.5 and
                ' 0.25.
                For j = 0 To n
                    dB = dC * dUPC * dUPN
                    Pc(i) = New ETPoint(Pc(i).X + Pi(j).X * dB, Pc(i).Y + Pi(j).Y * dB)
                    dUPC = dUPC * dU
                    dUPN = dUPN / dUP
                    ' The coefficient is updated by multiplying by (n−j)/(j+1), so for n=2 it runs
                    ' 1, 2, 1 and then 0 after the last term.
                    dC = dC * (n - j) / (j + 1)
                    If j = n Then
                        dB = dC * dUPC * dUPN
                        Pc(i) = New ETPoint(Pc(i).X + Pi(j).X * dB, Pc(i).Y + Pi(j).Y * dB)
                        dUPC = dUPC * dU
                        dUPN = dUPN / dUP
                    End If
                Next
            Next

            Pc(nc) = New ETPoint(Pi(n).X, Pi(n).Y)

        Catch
        End Try


    End Sub

    'Name:B_Spline_Examples:
    'Description: Functions to do B Spline interpolation

    'Example 1: ET_B_Spline
    'returns a array of ET Points for a given array of ET Points with a given degree
    Public Sub ET_B_Spline(in1() As ETPoint, degF As Integer, ByRef out1() As ETPoint)

        Dim dValsC() As Double
        Dim dEpsilon As Double
        Dim dT As Double
        Dim dF As Double
        Dim dT10 As Double
        Dim n As Integer
        Dim ng As Integer
        Dim i As Integer
        Dim j As Integer


        Try
            ' in1 holds n+1 control points and out1 must already have ng+1 slots. The first and
            ' last outputs copy the first and last inputs.
            n = UBound(in1) ' number of source points
            ng = UBound(out1)  ' number of output points

            dEpsilon = 0.0000001
            ' The parameter dF spans 0 to n − degF + 2. For n=5, degF=3 and ng=8, output i=2 has
            ' t=0.25 and dF=1.
            dT10 = n - degF + 2

            out1(0) = in1(0) ' start point

            For i = 1 To ng - 1

                dT = i / ng

                dF = dT * dT10

                ' When dF falls within 1e-7 of n + degF − 2, the last input point is copied
                ' instead of evaluating the basis.
                If Math.Abs(dF - (n + degF - 2)) <= dEpsilon Then ' end point
                    out1(i) = in1(n)
                    Continue For
                End If

                ' ET_B_SplineArray supplies one weight per input point, indexed 0 to n, and each
                ' output point is the weighted sum of all inputs.
                dValsC = ET_B_SplineArray(n, dF, degF)

                out1(i) = New ETPoint(0, 0)

                For j = 0 To n
                    out1(i) = New ETPoint(out1(i).X + dValsC(j) * in1(j).X, out1(i).Y + dValsC(j) * in1(j).Y)
                Next

            Next
            out1(ng) = in1(n) 'End Point

        Catch
        End Try


    End Sub

    'Name:T_Splines
    'Description: Functions to do T Spline interpolation

    'Example 1: ET_T_Spline
    'returns a array of ET Points for a given array of ET Points with a given tension
    Public Sub ET_T_Spline(Pi() As RenveTia.ETPoint, VZ As Integer, ByRef Pc() As RenveTia.ETPoint)

        Dim Dk() As RenveTia.ETPoint
        Dim dTR As Double
        Dim dX As Double
        Dim sI As Integer
        Dim dAA As Double
        Dim dBB As Double
        Dim pP_S As RenveTia.ETPoint
        Dim dE As Double
        Dim dSH_B As Double
        Dim dSH_E As Double
        Dim dD As Double
        Dim n As Integer
        Dim nc As Integer
        Dim i As Integer
        Dim Vz_ As Double

        Try
            ' The n+1 input points sit at the evenly spaced nodes k/n. Dk comes from ET_ComputeDk
            ' using the point count and the tension, and Pc must be sized by the caller.
            n = UBound(Pi)
            nc = UBound(Pc)

            Vz_ = VZ
            Dk = ET_ComputeDk(Pi, n + 1, Vz_)

            Pc(0) = Pi(0)

            ' dTR is the node spacing h, dE is sinh(tension × h), and dD is 1/tension², all shared
            ' by every output point.
            dTR = 1 / n
            dE = Math.Sinh(Vz_ * dTR)
            dD = 1 / Vz_ / Vz_
            For i = 1 To nc - 1

                ' For n=4, nc=10 and i=3: dX=0.3 and sI=2, so the interval is 0.25 to 0.5, with
                ' dSH_B=0.2 and dSH_E=0.05.
                dX = i / nc
                ' sI is the node interval holding dX, capped at n so Dk(sI) and Pi(sI) stay in range.
                sI = Int(dX * n) + 1
                If sI > n Then
                    sI = n
                End If

                ' intermediate variables
                dAA = (sI - 1) / n
                dBB = sI / n
                dSH_B = dBB - dX
                dSH_E = dX - dAA

                pP_S = New RenveTia.ETPoint

                ' Each coordinate adds two sinh terms scaled by Dk at the interval ends and two
                ' linear terms. When dX is exactly a node, dSH_E is 0 and dSH_B is h, so the sum
                ' reduces to Pi(sI−1) and the curve passes through every input point.
                pP_S.X = Dk(sI - 1).X * dD * Math.Sinh(Vz_ * dSH_B) / dE + (Pi(sI - 1).X - Dk(sI - 1).X * dD) * dSH_B / dTR
                pP_S.X = pP_S.X + Dk(sI).X * dD * Math.Sinh(Vz_ * dSH_E) / dE + (Pi(sI).X - Dk(sI).X * dD) * dSH_E / dTR
                pP_S.Y = Dk(sI - 1).Y * dD * Math.Sinh(Vz_ * dSH_B) / dE + (Pi(sI - 1).Y - Dk(sI - 1).Y * dD) * dSH_B / dTR
                pP_S.Y = pP_S.Y + Dk(sI).Y * dD * Math.Sinh(Vz_ * dSH_E) / dE + (Pi(sI).Y - Dk(sI).Y * dD) * dSH_E / dTR

                Pc(i) = pP_S

            Next i

            ' The last output is pinned to the last input, just as the first was.
            Pc(nc) = Pi(n)

        Catch
        End Try


    End Sub

    'Name: TriDiag
    'Description: private use only. part of T Spline algorithm
    Public Sub ET_TriDiag(a() As Double, b() As Double, c() As Double, ff() As ETPoint, ByRef s() As ETPoint, NPI_2 As Integer)
        Dim fRAT As Double
        Dim SOLUT As ETPoint
        Dim i As Integer
        Dim temp() As Double
        ' Solves a tridiagonal system for X and Y together over rows 1 to NPI_2, with index 0
        ' unused. a holds the entries below the diagonal, b the diagonal, c the entries above it
        ' and ff the right-hand sides.
        ReDim temp(NPI_2)

        Try

            ' A zero first pivot exits with s left unfilled and no error raised, and a later zero
            ' pivot leaves s partly filled.
            If b(1) = 0 Then Exit Sub

            fRAT = b(1)
            SOLUT = New ETPoint(ff(1).X / fRAT, ff(1).Y / fRAT)
            s(1) = SOLUT

            ' Forward pass: temp(i) stores c(i−1) divided by the previous pivot. Take b=(2,2),
            ' a(2)=1, c(1)=1 and ff=(3,3): s1=1.5, temp2=0.5 and the pivot becomes 1.5, so
            ' s2=(3−1.5)/1.5=1.
            For i = 2 To NPI_2
                temp(i) = c(i - 1) / fRAT
                fRAT = b(i) - a(i) * temp(i)
                If fRAT = 0 Then Exit Sub

                SOLUT = New ETPoint((ff(i).X - a(i) * s(i - 1).X) / fRAT, (ff(i).Y - a(i) * s(i - 1).Y) / fRAT)
                s(i) = SOLUT
            Next

            ' Back substitution corrects each row using the row after it. In the example, s1
            ' becomes 1.5 − 0.5 × 1 = 1, and (1,1) satisfies both rows.
            For i = NPI_2 - 1 To 1 Step -1
                s(i).X = s(i).X - temp(i + 1) * s(i + 1).X
                s(i).Y = s(i).Y - temp(i + 1) * s(i + 1).Y
            Next

        Catch
        End Try

    End Sub

    'Name: IsPointHole
    'Description: For a given point within a given polygon determine if the point is within a hole
    Public Function ET_PointInHole(pPoint As IPoint, pPolygon As IPolygon2) As Boolean

        Try
            Dim iI As Integer

            Dim pGeoColl As IGeometryCollection
            Dim pPgnTM As IGeometryCollection

            Dim pRelOp As IRelationalOperator

            pGeoColl = pPolygon
            ' A polygon with a single ring has no hole, so False is returned without any test.
            If pGeoColl.GeometryCount = 1 Then
                Return False
            End If


            ' Returns True as soon as any single interior ring, taken alone as a polygon,
            ' contains the point.
            For iI = 0 To pGeoColl.GeometryCount - 1

                ' Each ring is wrapped alone in a new polygon so containment is tested against
                ' that ring's area. Only interior rings can produce True. A point outside the
                ' whole polygon and a point in solid area both give False.
                pPgnTM = New Polygon
                pPgnTM.AddGeometry(pGeoColl.Geometry(iI))

                pRelOp = pPgnTM
                If Not CType(pGeoColl.Geometry(iI), IRing).IsExterior AndAlso pRelOp.Contains(pPoint) Then
                    Return True
                End If

            Next

            Return False

        Catch

            ' Errors also return False, which cannot be told apart from "not in a hole".
            Return False

        End Try

    End Function

#Region "Arc Erstellen"

    'Name: LineDirDist_Examples
    'Description: Create a line given a direction and a distance
    Public Function ET_LineDirDist(pPoint As IPoint, dAngle As Double, dDist As Double) As ILine

        Try
            Dim dTemp As Double
            Dim PI As Double = 4.0 * System.Math.Atan(1.0)

            Dim pConstruct As IConstructPoint
            pConstruct = New Point

            ' The angle in degrees is converted to radians, so 90 becomes π/2.
            dTemp = ((dAngle * 2 * PI) / 360)

            ' The end point lies dDist from pPoint in that direction, and the returned line runs
            ' from pPoint to it.
            pConstruct.ConstructAngleDistance(pPoint, dTemp, dDist)

            Dim pLine As ILine
            pLine = New Line

            pLine.PutCoords(pPoint, pConstruct)

            ET_LineDirDist = pLine

            Exit Function

        Catch
            ' A failure shows the error and returns Nothing.
            MsgBox(Err.Description)
            ET_LineDirDist = Nothing

        End Try
    End Function

    'Name: ArcBetween2PointAndRadius_Examples
    'Description: Functions to generate arcs between two points and a radius

    'Example 1: ETArc2PR
    'returns a circular arc between two coordinates and a given radius
    Public Function ETArc2PR(pStart As IPoint, pEnd As IPoint, dR As Double, bMinor As Boolean) As ICircularArc
        Try
            Dim pA As IConstructCircularArc
            pA = New CircularArc

            Dim pC As ICircularArc
            pC = pA

            ' The True argument makes the arc run counterclockwise from pStart to pEnd, and bMinor
            ' picks the shorter or the longer of the two arcs with radius dR. A failed
            ' construction shows a message and returns Nothing.
            pA.ConstructEndPointsRadius(pStart, pEnd, True, dR, bMinor)

            ETArc2PR = pC
            Exit Function

        Catch
            MsgBox(Err.Description)
            ETArc2PR = Nothing

        End Try
    End Function

#End Region

    'Name: RemoveSegmentsOutsideEnvelope_Examples
    'Description: Functions to remove the segments of a Polyline or Polygon part that lie partly outside an envelope
    Public Function ET_RemoveSegments(pSegColl As ISegmentCollection, pEnv As IEnvelope, sType As String) As ISegmentCollection

        Dim pVer As IPoint
        Dim npt As Integer


        Dim oldPnt As IPoint
        oldPnt = Nothing

        Dim pLast As IPoint
        Dim missing As Boolean
        Dim pLine As ILine

        Try

            Dim pNewPnt As IPoint
            Dim pZ As IZAware
            Dim pM As IMAware
            Dim bIsZ As Boolean
            Dim bIsM As Boolean
            Dim pSegSearch As ISegment

            Dim pNewSegColl As ISegmentCollection

            Dim pSegCollTMP As ISegmentCollection
            Dim pRelOp As IRelationalOperator

            ' The Z and M awareness of the source is copied to the new collection so its segments
            ' can be added. The exact, case-sensitive string "Ring" builds a ring, and any other
            ' value builds a path.
            pZ = pSegColl
            pM = pSegColl

            bIsZ = pZ.ZAware
            bIsM = pM.MAware

            missing = False
            If sType = "Ring" Then
                pNewSegColl = New Ring
            Else
                pNewSegColl = New Path
            End If


            pZ = pNewSegColl
            pM = pNewSegColl

            pZ.ZAware = bIsZ
            pM.MAware = bIsM

            pRelOp = pEnv

            ' Runs of segments inside the envelope are replaced by one straight bridge. For the
            ' path A(out)→B(in)→C(in)→D(out), segment AB records A, BC is dropped, and CD adds the
            ' line A→D.
            For npt = 0 To pSegColl.SegmentCount - 1

                pSegSearch = pSegColl.Segment(npt)

                pSegCollTMP = New Polyline

                pSegCollTMP.AddSegment(pSegSearch)

                'Speed up Tests whether the line is completely inside
                If pRelOp.Contains(pSegCollTMP) = True Then
                    ' A segment lying entirely inside the envelope is dropped.
                    GoTo StepNPT

                ElseIf pRelOp.Disjoint(pSegCollTMP) = False Then
                    pVer = pSegSearch.FromPoint
                    pLast = pSegSearch.ToPoint

                    ' Both ends inside while the segment is not contained, such as a curve bulging
                    ' out, is still dropped.
                    If pRelOp.Contains(pVer) = True And pRelOp.Contains(pLast) = True Then
                        GoTo StepNPT

                    ElseIf pRelOp.Contains(pLast) = True Then

                        ' The segment enters the envelope. If a gap is already open, the bridge
                        ' runs from the stored point to this segment's outside start point.
                        ' Otherwise that start point is stored and a gap opens.
                        If missing = True Then

                            pNewPnt = pVer
                            pLine = New Line
                            pLine.PutCoords(oldPnt, pNewPnt)

                            ' When a ring starts inside the envelope, its gap is still open at the
                            ' last segment. The bridge is then reversed so it runs from the last
                            ' outside point back to the first kept point, which closes the ring in
                            ' order.
                            If sType = "Ring" AndAlso npt = pSegColl.SegmentCount - 1 Then
                                pLine.PutCoords(pNewPnt, oldPnt)
                            End If

                            ' Zero-length bridges are not added.
                            If pLine.Length > 0 Then
                                pNewSegColl.AddSegment(pLine)

                            End If
                            missing = False

                        Else
                            oldPnt = pVer
                            missing = True
                        End If
                        GoTo StepNPT
                    ElseIf pRelOp.Contains(pVer) = True Then

                        ' The segment leaves the envelope. Its outside end point either closes the
                        ' open gap with a bridge or is stored as the start of a new gap.
                        If missing = True Then
                            pNewPnt = pLast
                            pLine = New Line
                            pLine.PutCoords(oldPnt, pNewPnt)
                            If pLine.Length > 0 Then
                                pNewSegColl.AddSegment(pLine)
                            End If
                            missing = False
                        Else
                            oldPnt = pLast
                            missing = True

                        End If

                        GoTo StepNPT
                    Else
                        ' A segment that crosses the envelope with neither end point inside is
                        ' kept whole.
                        pNewSegColl.AddSegment(pSegSearch)
                        GoTo StepNPT
                    End If

                Else

                    ' Segments that do not touch the envelope are kept unchanged.
                    pNewSegColl.AddSegment(pSegSearch)
                    GoTo StepNPT

                End If

StepNPT:
            Next


            ' A gap still open when the loop ends gets no bridge.
            ET_RemoveSegments = pNewSegColl
            Exit Function

        Catch

            MsgBox(Err.Description)
            ET_RemoveSegments = Nothing

        End Try
    End Function

    'Name: Angle3Points_Examples
    'Description:Functions to get the angle between three points

    'Example 1: ET_Angle3Points
    'returns the angle defined between 3 points
    Public Function ET_Angle3Points(P1 As RenveTia.etVertex, P2 As RenveTia.etVertex, P3 As RenveTia.etVertex) As Double

        Dim dAngle As Double
        Dim dAngle1 As Double
        Dim dAngle2 As Double
        Dim dAngle3 As Double
        Dim dAnglex As Double

        Try
            Dim u As Double
            Dim d1 As Double
            Dim d2 As Double
            Dim d3 As Double

            Dim PI As Double = 4.0 * Math.Atan(1.0)
            Dim lgon As Double = 200.0 / PI

            ' d1 is the side opposite P1, so the half-angle formula further down yields the
            ' interior angle at P1.
            d2 = ET_Dist1(P1.X, P1.Y, P2.X, P2.Y)
            d3 = ET_Dist1(P1.X, P1.Y, P3.X, P3.Y)

            d1 = ET_Dist1(P2.X, P2.Y, P3.X, P3.Y)

            ' If any two points coincide, dAngle stays 0 and only P1's and P2's coordinates are
            ' passed to the direction block.
            If d1 = 0 Or d2 = 0 Or d3 = 0 Then

                dAngle1 = P1.X
                dAngle2 = P1.Y

                dAngle3 = P2.X
                dAnglex = P2.Y

                GoTo StepA10
            End If

            u = (d1 + d2 + d3) * 0.5


            ' u equals d1 when d2 + d3 = d1, meaning P1 lies on segment P2P3, so the angle is 180.
            ' u can only fall below a side through rounding, and that case returns 0.
            If u = d1 Then
                ET_Angle3Points = 180
                Exit Function
            ElseIf u < d3 Or u < d1 Or u < d2 Then
                ET_Angle3Points = 0
                Exit Function
            End If


            ' For P1(0,0), P2(1,0), P3(0,1): u ≈ 1.7071 and the root is 1, so 2·atan(1) = π/2.
            ' Times 200/π that is 100, and Gra2Deg turns it into 90.
            dAngle = 2 * System.Math.Atan(((u - d2) * (u - d3) / u / (u - d1)) ^ 0.5) * lgon


            dAngle = Gra2Deg(dAngle)
StepA10:


            'direction defined from P1 to P2
            If dAngle1 = dAngle3 Then

                If dAngle2 > dAnglex Then
                    dAngle = 270
                    GoTo StepA20


                ElseIf dAngle2 < dAnglex Then
                    dAngle = 90
                Else

                    GoTo StepA20
                End If

                GoTo StepA20

            ElseIf dAngle2 = dAnglex Then
                If dAngle1 > dAngle3 Then
                    dAngle = 180

                ElseIf dAngle1 < dAngle3 Then
                    dAngle = 0
                Else

                    GoTo StepA20
                End If

                GoTo StepA20
            ElseIf (dAngle1 > dAngle3) And (dAngle2 < dAnglex) Then
                dAngle = 90 - dAngle + 90
                GoTo StepA20
            ElseIf (dAngle1 > dAngle3) And (dAngle2 > dAnglex) Then
                dAngle = dAngle + 180
                GoTo StepA20
            ElseIf (dAngle1 < dAngle3) And (dAngle2 > dAnglex) Then
                dAngle = 90 - dAngle + 270
                GoTo StepA20
            Else

                GoTo StepA20
            End If


StepA20:

            ET_Angle3Points = dAngle

            Exit Function

        Catch

            ' An error shows a message and returns 0.
            MsgBox(Err.Description & "ET_Angle3Pts")
            ET_Angle3Points = 0
        End Try


    End Function

    ''' <summary>
    ''' Divides by 1.11111111111111, so an input of 100 gives about 90. Zero returns 0 at once.
    ''' </summary>
    Public Function Gra2Deg(dAng As Double) As Double


        Dim f As Double

        If dAng = 0 Then
            Gra2Deg = 0
            Exit Function
        End If

        f = dAng / 1.11111111111111

        Gra2Deg = f

    End Function

    ''' <summary>
    ''' Plain Euclidean distance, so (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Function ET_Dist1(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        ET_Dist1 = Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)
    End Function


    'Name:PolygonsFromPolygonRings:
    'Description: For a given Polygon get the rings as a geometry collection of Polygons

    'Example 1: ET_PolygonsFromPolygonRings
    'return a IGeometryCollection of Polygons
    Public Function ET_PolygonsFromPolygonRings(pPolygon As IPolygon) As IGeometryCollection

        Dim pGeomColl As IGeometryCollection = Nothing
        Dim n As Integer
        Dim pGeomColl_outer As IGeometryCollection
        Dim pPlg As IGeometryCollection
        Dim bM As Boolean

        Try
            bM = DirectCast(pPolygon, IZAware).ZAware()
            pGeomColl_outer = pPolygon
            ' A missing or partless polygon leaves the result unassigned, so Nothing is returned.
            If pGeomColl_outer Is Nothing Then Exit Function
            If pGeomColl_outer.GeometryCount <= 0 Then Exit Function
            pGeomColl = New GeometryBag

            ' Every ring, exterior or interior, becomes its own polygon in bag order, so holes are
            ' not kept with their outer ring. Parts that are not rings are skipped.
            For n = 0 To pGeomColl_outer.GeometryCount - 1
                If pGeomColl_outer.Geometry(n).GeometryType = esriGeometryType.esriGeometryRing Then
                    pPlg = New Polygon
                    pPlg.AddGeometry(pGeomColl_outer.Geometry(n))
                    pGeomColl.AddGeometry(pPlg)

                End If
            Next

            ET_PolygonsFromPolygonRings = pGeomColl
            Exit Function

        Catch
            ' Errors return Nothing.
            ET_PolygonsFromPolygonRings = Nothing

        End Try

    End Function

    'Name: GetPolygonCompString_Examples
    'Description: Functions to extract information about a Polygon to compare polygons (i.e. when you split a polygon and want to add the pieces up, or as a filename)
    'Example 1: ET_PgCompString
    'returns a string with the centroid, area and length of a polygon

    Public Function ET_PgCompString(pPolygon As IPolygon) As String

        Dim pPointT As IPoint
        Dim pArea As IArea
        Dim dL As Double
        Dim dA As Double
        Dim s1 As String
        Dim s2 As String
        Dim str As String
        Dim s3 As String

        Try
            pArea = pPolygon
            pPointT = pArea.Centroid

            s1 = FormatNumber(pArea.Area, 10)
            s2 = FormatNumber(pPolygon.Length, 10)

            ' The result is "X;Y;Area;Length" with 10 decimals each. FormatNumber uses the current
            ' regional separators and digit grouping, so strings to be compared must be made under
            ' the same culture. Under en-US, centroid (1,2), area 4 and perimeter 8 give
            ' "1.0000000000;2.0000000000;4.0000000000;8.0000000000".
            str = FormatNumber(pPointT.X, 10) & ";" & FormatNumber(pPointT.Y, 10) & ";" & s1 & ";" & s2

            ET_PgCompString = str
        Catch
            ' Any failure yields an empty string.
            ET_PgCompString = ""
        End Try

    End Function

#End Region

End Module

End Namespace
