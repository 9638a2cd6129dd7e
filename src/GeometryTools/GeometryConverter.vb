Option Explicit On
Option Strict On

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports RenveTia

Namespace GeometryTools
Module GeometryConverter

    ''' <summary>
    ''' Every point built by ETE_CreateMemPlines gets this Z; the source Z values are never read.
    ''' </summary>
    Private Const m_sglDeletedVertexZValue As Single = 2147483648.0F

    ''' <summary>
    ''' Empty polylines are skipped, so ids count kept lines only: for geometries A, empty, B, line
    ''' B gets id 1. On cancel iCancel becomes -1 and the lines read so far are returned; any other
    ''' outcome leaves iCancel unchanged. Returns Nothing on an error or when the dialog cannot be
    ''' closed.
    ''' </summary>
    Public Function ETE_CreateMemPlines(ByRef pGeomCollection As IGeometryCollection, sMessage As String, ByRef iCancel As Integer) As List(Of clsET_Pline)
        'Purpose: Creates a list of in-memory polylines from geodatabase polylines
        'NOTE: Requires Message string as input (for example "Please wait while data loads")
        'NOTE: Requires variable iCancel to track cancellation
        Dim pPtColl As IPointCollection
        Dim pCircArc As ICircularArc
        Dim pPt As IPoint
        Dim pCenter As IPoint
        Dim pSeg As ISegment
        Dim pSegColl As ISegmentCollection
        Dim pLine As IPolyline4
        Dim etPt As clsET_Point
        Dim etPline As clsET_Pline
        Dim etPlineList As List(Of clsET_Pline)
        Dim etPtList As List(Of clsET_Point)
        Dim lngVertCount As Integer
        Dim lngPLineCount As Integer
        Dim lngIterate As Integer
        Dim lngGeomCount As Integer
        Dim lngMaxIt As Integer
        Dim iArcDir As Short
        Dim pTrackC As ITrackCancel
        Dim pStepPro As IStepProgressor
        Dim pProDiag As IProgressDialog2
        Dim bReturn As Boolean
        Dim bCenter As Boolean

        pTrackC = Nothing
        pStepPro = Nothing
        pProDiag = Nothing
        lngPLineCount = 0

        'The following code creates a list of ETPline objects that allows you to delete/add vertices, and 
        'change the Z values of the vertex without affecting the original data
        etPlineList = New List(Of clsET_Pline)
        Try
            'This code creates a progress bar that indicates what proportion of the polylines have been read in
            lngGeomCount = pGeomCollection.GeometryCount
            lngMaxIt = ComHelper.m_lngGetMaxIt(lngGeomCount)
            bReturn = ComHelper.m_bET_CreateProgressDialog(pProDiag, pStepPro, pTrackC, lngGeomCount, lngMaxIt, _
                    sMessage, "Creating In-Memory Editable Polylines", True)

            'This code creates the polyline items and adds them to the list, item by item
            lngIterate = 0
            For i As Integer = 0 To (pGeomCollection.GeometryCount - 1)
                ' Progress and cancel are checked on the first geometry and every lngMaxIt-th one
                ' after; an lngMaxIt of 0 makes Mod raise, ending in the Catch.
                If lngIterate Mod lngMaxIt = 0 Then
                    'Progress Dialog Stuff
                    pStepPro.Message = CStr(lngIterate) & "/" & CStr(lngGeomCount) & " Polylines loaded"
                    bReturn = pTrackC.Continue()
                    pStepPro.Position = lngIterate
                    If bReturn = False Then
                        iCancel = -1
                        ' Jumping to exit_sub instead of returning still closes the progress
                        ' dialog and hands back the partial list.
                        GoTo exit_sub
                    End If
                End If
                pLine = CType(pGeomCollection.Geometry(i), IPolyline4)
                If pLine.IsEmpty = False Then
                    etPtList = New List(Of clsET_Point)
                    ' Arc lines are read segment by segment so each arc can add its center. Point
                    ' type 0 is a vertex, 1 a counterclockwise center, 2 a clockwise one. Example:
                    ' a straight segment then a counterclockwise arc give start(0), end(0),
                    ' center(1), end(0).
                    bCenter = GeometryFunctions.m_bET_IsGeometryCircularArc(pLine)
                    If bCenter = True Then
                        pSegColl = CType(pLine, ISegmentCollection)
                        lngVertCount = pSegColl.SegmentCount * 2
                        pPt = pLine.FromPoint
                        'Create an Initial Point for the start point
                        etPt = New clsET_Point(pPt.X, pPt.Y, m_sglDeletedVertexZValue, 0)
                        etPtList.Add(etPt)

                        'Iterate through all of the segments of the polyline
                        For j As Integer = 0 To (pSegColl.SegmentCount - 1)
                            pSeg = pSegColl.Segment(j)
                            If TypeOf pSeg Is ICircularArc Then
                                'For a circular arc the center point is added first, then the end point
                                pCircArc = CType(pSeg, ICircularArc)
                                pCenter = pCircArc.CenterPoint
                                If pCircArc.IsCounterClockwise = True Then
                                    'Used to create a special point type for the arc center to show direction
                                    '1 draws counterclockwise, 2 draws clockwise
                                    iArcDir = 1
                                Else
                                    iArcDir = 2
                                End If
                                pPt = pCircArc.ToPoint
                                ' Without a center the arc's end point is still added, so the list
                                ' holds no sign that this segment was an arc.
                                If pCenter Is Nothing = False Then
                                    'If the center is nothing you will get an error message with the code
                                    etPt = New clsET_Point(pCenter.X, pCenter.Y, m_sglDeletedVertexZValue, iArcDir)
                                    etPtList.Add(etPt)
                                End If
                                etPt = New clsET_Point(pPt.X, pPt.Y, m_sglDeletedVertexZValue, 0)
                                etPtList.Add(etPt)
                            Else
                                'For each other segment of a polyline get the ToPoint. Then move to the next segment
                                pPt = pSeg.ToPoint
                                etPt = New clsET_Point(pPt.X, pPt.Y, m_sglDeletedVertexZValue, 0)
                                etPtList.Add(etPt)
                            End If
                        Next
                        lngVertCount = etPtList.Count
                    Else
                        ' The point collection holds the vertices of every part, so a multipart
                        ' line is flattened into one list.
                        pPtColl = CType(pLine, IPointCollection)
                        lngVertCount = pPtColl.PointCount
                        For j As Integer = 0 To (lngVertCount - 1)
                            'Create the list by taking the Points from the Point Collection
                            'And add the ETPts to the list
                            pPt = pPtColl.Point(j)
                            etPt = New clsET_Point(pPt.X, pPt.Y, m_sglDeletedVertexZValue, 0)
                            etPtList.Add(etPt)
                        Next
                    End If
                    etPline = New clsET_Pline(lngPLineCount, etPtList)
                    etPlineList.Add(etPline)
                    lngPLineCount += 1
                End If
                lngIterate = lngIterate + 1
            Next

exit_sub:
            bReturn = ComHelper.m_bET_KillProgressDialog(pProDiag, pStepPro, pTrackC)
            If bReturn = False Then
                Dim mResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox("There was a problem deleting the progress dialog. Please check all current open dialogs. An error in code has occured delete the dialog")
                Return Nothing
            Else
                Return etPlineList
            End If
        Catch ex As Exception
            Dim mResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(Err.Description & "Function Module: modETCommonPLine, Function Name: ETE_CreateMemPlines")
            bReturn = ComHelper.m_bET_KillProgressDialog(pProDiag, pStepPro, pTrackC)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Point type 0 is a vertex; 1 or 2 marks an arc center, which is left out of the vertex array.
    ''' Each center is read with its neighbours on both sides, so it can never be first or last in a
    ''' ring, or indexing fails and the Catch returns Nothing. The bag holds one polygon per list
    ''' item, in list order.
    ''' </summary>
    Public Function ETE_CreateArcPolygons(ByRef polygonList As List(Of clsET_Polygon), _
                                          ByRef iCancel As Integer) As IGeometryCollection
        'Purpose: Creates a geometry collection of ArcObjects polygons from clsET_Polygon items
        'IMPORTANT: No inner and outer traversal, assumes that the inner and outer rings are correctly encoded
        Dim pGeomColl As IGeometryCollection   'The polygon being built
        Dim pPolygon As IPolygon4
        Dim temPoly As IGeometryCollection

        Dim etPt As clsET_Point

        Dim clsPolygonI As clsET_Polygon       'A given Polygon being processed

        Dim pGeomBridge As IGeometryBridge2    'Used to set the ring vertices from the point array
        Dim clsPoints As List(Of clsET_Point)  'An inner ring
        Dim clsRings As List(Of clsET_Point)   'The outer ring

        Dim pWKSPoints() As WKSPoint

        Dim bReturn As Boolean
        Dim bCranked As Boolean

        'Progress Dialog Stuff
        Dim pSProg As IStepProgressor = Nothing
        Dim pPDia As IProgressDialog2 = Nothing

        Dim pTrkCan As ITrackCancel = Nothing

        pGeomBridge = New GeometryEnvironment
        Try
            'This code creates a progress bar that indicates what proportion of the polygons have been read in
            Dim iMaxProgress As Integer
            Dim iMax As Integer
            Dim sState As String

            'Progress Dialog Stuff
            iMaxProgress = polygonList.Count
            Dim sText As String = "Loading Polygons..."
            iMax = ComHelper.m_lngGetMaxIt(iMaxProgress)
            sState = "Creating In-Memory Polygons"
            bReturn = ComHelper.m_bET_CreateProgressDialog(pPDia, pSProg, pTrkCan, iMaxProgress, iMax, sText, sState, True)

            Dim bFlag As Boolean
            Dim lNumPcts As Integer
            Dim icounter As Integer
            Dim lPolygonCount As Integer

            bFlag = True
            icounter = 0
            lPolygonCount = 0

            'temPoly is the geometry bag to which the polygons are added
            temPoly = New GeometryBag

            For Each clsPolygonI In polygonList
                'Progress Dialog Stuff
                If icounter Mod iMax = 0 Then
                    pSProg.Message = CStr(icounter) & "/" & CStr(iMaxProgress) & " Polygons loaded"
                    bReturn = pTrkCan.Continue()
                    pSProg.Position = icounter
                    If bReturn = False Then
                        iCancel = -1
                        Exit For
                    End If
                End If

                clsRings = clsPolygonI.outerRing
                pGeomColl = New Polygon
                ' Starts from all entries; each arc center found below is subtracted. Example: v0,
                ' v1, c, v2, v3 gives 4 array points.
                lNumPcts = clsRings.Count

                'get size of array, arc center points are left out
                For i As Integer = 0 To clsRings.Count - 1
                    etPt = clsRings(i)
                    If etPt.PointType <> 0 Then
                        lNumPcts = lNumPcts - 1
                        bCranked = True
                    End If
                Next

                'then enter the outer ring
                ' The point array only contains the vertices for which the point type is 0
                Dim pRing As IRing = New Ring
                ' With no type-0 points lNumPcts is 0 and this makes an empty array.
                ReDim pWKSPoints(lNumPcts - 1)

                ' RingLoopNum counts the points that were left out of the array
                Dim RingLoopNum As Integer = 0

                For vertex As Integer = 0 To clsRings.Count - 1

                    ' Note: WKSPoints (the input points array) lacks the left out points as far
                    ' as indices go, thus the vertex - ringloopnum
                    If clsRings(vertex).PointType = 0 Then
                        ' Subtracting the skipped count packs the vertices together: in v0, v1, c,
                        ' v2, v3, v2 lands at index 2 and v3 at index 3.
                        pWKSPoints(vertex - RingLoopNum).X = clsRings(vertex).x
                        pWKSPoints(vertex - RingLoopNum).Y = clsRings(vertex).y
                    Else
                        RingLoopNum += 1
                    End If

                Next

                ' After this, segment k of the ring joins array points k and k+1, which the arc
                ' replacement below relies on.
                pGeomBridge.SetWKSPoints(CType(pRing, IPointCollection4), pWKSPoints)

                ' bCranked is never reset, so once any ring had a center this loop also runs for
                ' later rings; it then finds no centers and changes nothing.
                If bCranked = True Then 'there ARE arcs
                    Dim SegCol As ISegmentCollection = CType(pRing, ISegmentCollection)
                    Dim SegIndexOffset As Integer = 0
                    For i As Integer = 0 To clsRings.Count - 1
                        If clsRings(i).PointType <> 0 Then
                            'find what type of arc it is
                            Dim pArcPrev As IPoint = New Point
                            ' The points before and after the center are the ends of the straight
                            ' segment, so the arc joins the same two vertices and the ring stays
                            ' connected.
                            pArcPrev.PutCoords(clsRings(i - 1).x, clsRings(i - 1).y)
                            Dim pArcThis As IPoint = New Point
                            pArcThis.PutCoords(clsRings(i).x, clsRings(i).y)
                            Dim pArcNext As IPoint = New Point
                            pArcNext.PutCoords(clsRings(i + 1).x, clsRings(i + 1).y)
                            Dim pArcOrientation As esriArcOrientation 'the type of arc
                            If clsRings(i).PointType = 1 Then
                                pArcOrientation = esriArcOrientation.esriArcCounterClockwise
                            Else
                                pArcOrientation = esriArcOrientation.esriArcClockwise
                            End If
                            Dim pCircularArc As ICircularArc = New CircularArc
                            pCircularArc.PutCoords(pArcThis, pArcPrev, pArcNext, pArcOrientation)
                            Dim pArcSeg As ISegment = CType(pCircularArc, ISegment)
                            Dim pArcSegCol As ISegmentCollection = New Polyline
                            pArcSegCol.AddSegment(pArcSeg)
                            ' The offset is raised before use because the segment to replace
                            ' starts at the vertex before the center, whose array index is i - 1
                            ' minus the centers already skipped. In v0, v1, c, v2, v3 the center
                            ' at i = 2 replaces segment 1, from v1 to v2.
                            SegIndexOffset = SegIndexOffset + 1
                            SegCol.RemoveSegments(i - SegIndexOffset, 1, False)
                            ' Inserting at the removed index keeps the remaining segments in
                            ' order.
                            SegCol.InsertSegmentCollection(i - SegIndexOffset, pArcSegCol)

                        End If
                    Next
                    pRing = CType(SegCol, IRing)
                End If

                ' ADDS AN OUTER RING 
                pGeomColl.AddGeometry(pRing) 'adds the outerring
                If clsPolygonI.innerRings.Count > 0 Then
                    For Each clsPoints In clsPolygonI.innerRings  'loops through the inner rings

                        ' Recounted for every inner ring; the same compaction rules as for the
                        ' outer ring apply.
                        lNumPcts = clsPoints.Count
                        For i As Integer = 0 To clsPoints.Count - 1 'for each point in the ring
                            Dim etpt2 As clsET_Point

                            etpt2 = clsPoints(i)
                            If etpt2.PointType <> 0 Then
                                lNumPcts = lNumPcts - 1 'the number of vertices in the array
                                bCranked = True
                            End If
                        Next
                        ' The array of point structures is dimensioned as lNumPCts - 1

                        pRing = New Ring
                        ReDim pWKSPoints(lNumPcts - 1)

                        Dim arrayLoopNum As Integer = 0

                        For vertex As Integer = 0 To clsPoints.Count - 1

                            If clsPoints(vertex).PointType = 0 Then 'If the vertex is not an arc center,
                                pWKSPoints(vertex - arrayLoopNum).X = clsPoints(vertex).x
                                pWKSPoints(vertex - arrayLoopNum).Y = clsPoints(vertex).y
                            Else
                                arrayLoopNum += 1
                            End If

                        Next

                        pGeomBridge.SetWKSPoints(CType(pRing, IPointCollection4), pWKSPoints)

                        ' Segment replacement uses the same index offset as the outer ring,
                        ' counted afresh for each ring.
                        If bCranked = True Then ' Curves Go Here

                            Dim SegCol As ISegmentCollection = CType(pRing, ISegmentCollection)
                            Dim SegIndexOffset As Integer = 0

                            For i As Integer = 0 To clsPoints.Count - 1

                                If clsPoints(i).PointType <> 0 Then
                                    'find what type of arc it is

                                    Dim pArcCenter As IPoint = New Point
                                    pArcCenter.PutCoords(clsPoints(i - 1).x, clsPoints(i - 1).y)

                                    Dim pArcPrev As IPoint = New Point
                                    pArcPrev.PutCoords(clsPoints(i).x, clsPoints(i).y)


                                    Dim pArcNext As IPoint = New Point

                                    pArcNext.PutCoords(clsPoints(i + 1).x, clsPoints(i + 1).y)

                                    Dim pArcOrientation As esriArcOrientation 'the type of arc
                                    If clsPoints(i).PointType = 1 Then
                                        pArcOrientation = esriArcOrientation.esriArcCounterClockwise
                                    Else
                                        pArcOrientation = esriArcOrientation.esriArcClockwise
                                    End If

                                    Dim pCircularArc As ICircularArc = New CircularArc
                                    pCircularArc.PutCoords(pArcPrev, pArcCenter, pArcNext, pArcOrientation)


                                    Dim pArcSeg As ISegment = CType(pCircularArc, ISegment)
                                    Dim pArcSegCol As ISegmentCollection = New Polyline

                                    pArcSegCol.AddSegment(pArcSeg)


                                    SegIndexOffset = SegIndexOffset + 1
                                    SegCol.RemoveSegments(i - SegIndexOffset, 1, False)
                                    SegCol.InsertSegmentCollection(i - SegIndexOffset, pArcSegCol)

                                End If
                            Next

                            pRing = CType(SegCol, IRing)
                        End If

                        ' Inner rings follow the outer ring in the polygon, in list order.
                        pGeomColl.AddGeometry(pRing)

                    Next
                End If

                pPolygon = CType(pGeomColl, IPolygon4)
                temPoly.AddGeometry(pPolygon)
                icounter = icounter + 1
            Next

            ' bReturn holds the last Continue result, or the dialog-creation result if no check
            ' ran. A cancel therefore also takes the Nothing branch, with iCancel already set to
            ' -1.
            If bReturn = False Then
                Dim mResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox("There was a problem deleting the progress dialog. Please check all current open dialogs. An error in code has occured delete the dialog")
                Return Nothing
            Else
                Return temPoly
            End If
        Catch ex As Exception
            Dim mResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(Err.Description & "Function Module: modETCommonPline, Function Name: ETE_CreateArcPolygons")
            Return Nothing
        Finally
            ' Runs on every exit, including the Catch and the cancel path, so the dialog is closed
            ' even when Nothing is returned; its result is not checked.
            bReturn = ComHelper.m_bET_KillProgressDialog(pPDia, pSProg, pTrkCan)
        End Try
    End Function

    ''' <summary>
    ''' The polygons a bag of polylines encloses, as a geometry bag. The lines, which must meet only at their ends, go
    ''' through ETE_CreateMemPlines, clsTopology (dangles removed, rings built, holes attached to the rings around
    ''' them) and ETE_CreateArcPolygons, so circular arcs come back as arcs. bShowProgress shows clsTopology's
    ''' progress form. Returns Nothing when a step fails or is cancelled.
    ''' </summary>
    Public Function GetPolygomsGeometryBagFromPolylines(ByVal pPolylines As IGeometryCollection, ByVal pApp As IApplication, ByVal bShowProgress As Boolean) As IGeometryCollection
        Dim iCancel As Integer = 0
        Dim frmProg As frmRun = Nothing
        Try
            Dim plineList As List(Of clsET_Pline) = ETE_CreateMemPlines(pPolylines, "", iCancel)
            If plineList Is Nothing OrElse iCancel = -1 Then Return Nothing
            If bShowProgress Then frmProg = New frmRun
            Dim pTopology As New clsTopology
            ' A successful read returns minus the node count; every positive value is an error or a cancel.
            If pTopology.createTopologyM(plineList, frmProg) > 0 Then Return Nothing
            If pTopology.removeDangles(frmProg) <> frmRun.enumReturn.uSUCCESS Then Return Nothing
            If pTopology.constructPolygons(frmProg) <> frmRun.enumReturn.uSUCCESS Then Return Nothing
            Dim polygonList As List(Of clsET_Polygon) = pTopology.createPolygonsM(frmProg)
            If polygonList Is Nothing Then Return Nothing
            Return ETE_CreateArcPolygons(polygonList, iCancel)
        Finally
            If frmProg IsNot Nothing Then frmProg.Dispose()
        End Try
    End Function

    Public Function ET_GenerateIntersectArea(ByVal pPolylines As IGeometryCollection, ByVal pApp As IApplication, ByVal bShowProgress As Boolean) As IGeometryCollection
        Return GetPolygomsGeometryBagFromPolylines(pPolylines, pApp, bShowProgress)
    End Function

End Module
End Namespace
