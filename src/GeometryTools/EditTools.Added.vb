Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module EditTools
    ''' <summary>
    ''' Smooths one path or ring by cutting its corners iPar0 times (at least once): each leg keeps its
    ''' quarter and three-quarter points. A path keeps its ends. pRun gets the smoothed path or ring;
    ''' False when the part has too few vertices to smooth.
    ''' </summary>
    Friend Function ET_SmoothPart(ByVal sCurType As String, ByVal iPar0 As Integer, ByVal iPar1 As Integer, ByVal pPart As IPointCollection, _
                                  ByRef pRun As IGeometry, ByVal pEnv As IEnvelope, ByVal bRing As Boolean) As Boolean
        Dim bClosed As Boolean = TypeOf pPart Is IRing
        Dim pts As New List(Of Double())
        For i As Integer = 0 To pPart.PointCount - If(bClosed, 2, 1)
            pts.Add(New Double() {pPart.Point(i).X, pPart.Point(i).Y})
        Next
        If pts.Count < If(bClosed, 3, 2) Then Return False
        For n As Integer = 1 To Math.Max(1, iPar0)
            Dim smoothed As New List(Of Double())
            If Not bClosed Then smoothed.Add(pts(0))
            Dim iLegs As Integer = If(bClosed, pts.Count, pts.Count - 1)
            For i As Integer = 0 To iLegs - 1
                Dim a As Double() = pts(i), b As Double() = pts((i + 1) Mod pts.Count)
                smoothed.Add(New Double() {0.75 * a(0) + 0.25 * b(0), 0.75 * a(1) + 0.25 * b(1)})
                smoothed.Add(New Double() {0.25 * a(0) + 0.75 * b(0), 0.25 * a(1) + 0.75 * b(1)})
            Next
            If Not bClosed Then smoothed.Add(pts(pts.Count - 1))
            pts = smoothed
        Next
        Dim pResult As IPointCollection
        If bClosed Then pResult = New Ring Else pResult = New Path
        For Each xy As Double() In pts
            Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords(xy(0), xy(1))
            pResult.AddPoint(pPoint)
        Next
        If bClosed Then CType(pResult, IRing).Close()
        pRun = CType(pResult, IGeometry)
        Return True
    End Function
End Module
End Namespace
