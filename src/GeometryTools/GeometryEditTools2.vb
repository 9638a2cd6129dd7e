' Edits map feature geometry in several ways: it cuts back or rounds polygon and polyline corners,
' collects non-finite vertices, deletes duplicate points, splits a polygon by a line or by a
' target area, and squares polygon corners. The entry routines compare the class's feature count
' with the AccessValidator check, take features from a cursor the caller supplies, and work on
' shape copies. They add old and new shapes to the caller's IInvalidArea so both get redrawn, then
' write back through the cursor. The chamfer runs depend on ET_ChamferPg or ET_Chamfer, which use
' ET_GetFromToSegs to find and shorten the two segments at a vertex. The squaring run reorders
' each ring and then rebuilds it from corner angles that ET_GetInternalAnglePgSegments measures.
' Every routine catches its own errors, shows a message box, and returns False, Nothing or 0, so
' callers learn of a failure only through the return value.
Option Explicit On
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ValvaNor
Imports System.Math


Namespace GeometryTools
Module GeometryEditTools2

#Region "Chamfer"
    ''' <summary>
    ''' Cuts back every vertex of one feature by dR, or rounds it when bFillet is set, then stores
    ''' the result with pFeatureCursor.UpdateFeature, so the cursor must accept UpdateFeature for
    ''' pF. Polygons go through ET_ChamferPg. Every other shape is treated as a single-part polyline
    ''' and goes through ET_Chamfer. Each call works on the result of the previous one, so later
    ''' corners are cut on the shape that earlier cuts have already changed.
    ''' </summary>
    Public Function ET_ChamferAllRun(ByVal pFeatureCursor As IFeatureCursor, ByVal pFeatureClass As IFeatureClass, ByVal pF As IFeature, ByVal pRefresh As IInvalidArea,
                                     ByVal dR As Double, ByVal bFillet As Boolean, ByVal pApp As IApplication) As Boolean
        Dim bChecked As Boolean

        Try
            Dim i As Integer
            Dim j As Integer
            Dim pPC As IPointCollection
            Dim pGeometrynew As IPolygon
            Dim pPL As IPolyline
            Dim pPolyline As IPolyline
            Dim pGeoColl As IGeometryCollection
            Dim pNewP As IPolygon
            Dim pNewPoint As IPoint
            Dim pNewPolygon As IPolygon
            Dim pNewPolyline As IPolyline
            Dim pNewZAware As IZAware
            Dim pNewMAware As IMAware
            Dim bZAware As Boolean
            Dim bMAware As Boolean
            Dim iCount As Integer

            ' This whole-class count is used only by the gate below. When the access check does
            ' not return True, a class of 100 or more features is refused before any geometry is
            ' touched.
            iCount = pFeatureClass.FeatureCount(Nothing)

            If AccessValidator.ET_ControlLicenseBasic(AccessValidator.ET_GetLicenseKey()) <> True Then
                If iCount >= 100 Then
                    Dim mt As MsgBoxResult
                    mt = MsgBox(ValvaNor.MsgsApp.ntx(11147))
                    Return False
                End If
            End If

            'List of Geometry Types for Assisted Editing Functions
            'esriGeometryPoint = 1
            'esriGeometryMultipoint = 2
            'esriGeometryPolyline = 3
            'esriGeometryPolygon = 4

            Select Case pF.Shape.GeometryType
                Case esriGeometryType.esriGeometryPolygon
                    ' ShapeCopy gives a separate copy, so the feature's stored shape stays
                    ' unchanged until pF.Shape is assigned. The copy goes into pRefresh first so
                    ' that the old outline is redrawn along with the new one.
                    pNewPolygon = pF.ShapeCopy
                    pRefresh.Add(pNewPolygon)
                    pNewZAware = pNewPolygon
                    pNewMAware = pNewPolygon
                    ' Z and M awareness are read from the copy here. ET_ChamferPg builds a new
                    ' polygon object on each call, so these flags are set again on every
                    ' intermediate result and on the final one to match the source.
                    bZAware = pNewZAware.ZAware
                    bMAware = pNewMAware.MAware
                    ' pPC stays on the copy that is never modified, so the loop walks the starting
                    ' vertex list even though pGeometrynew is replaced on each pass. pNewP holds
                    ' the last result that was not Nothing.
                    pPC = pNewPolygon
                    pGeometrynew = pNewPolygon
                    pNewP = pGeometrynew

                    ' Index 0 is skipped. Each ring's start point also appears as that ring's
                    ' closing point, so the start corner is still reached.
                    For i = 1 To pPC.PointCount - 1
                        pNewPoint = pPC.Point(i)
                        pGeometrynew = ET_ChamferPg(pGeometrynew, pNewPoint, dR, bChecked, bFillet)
                        ' ET_ChamferPg returns Nothing only from its Catch. In that case the shape
                        ' falls back to the last good result and the loop moves on to the next
                        ' vertex.
                        If pGeometrynew Is Nothing Then
                            pGeometrynew = pNewP
                        Else
                            pNewP = pGeometrynew
                        End If
                        pNewZAware = pGeometrynew
                        pNewMAware = pGeometrynew
                        pNewZAware.ZAware = bZAware
                        pNewMAware.MAware = bMAware
                    Next i

                    If Not pNewP Is Nothing Then
                        pNewZAware = pNewP
                        pNewMAware = pNewP
                        ' The flags are set once more on the final shape before it is stored,
                        ' using the values read before the loop.
                        If bZAware = True Then pNewZAware.ZAware = True Else pNewZAware.ZAware = False
                        If bMAware = True Then pNewMAware.MAware = True Else pNewMAware.MAware = False
                        pRefresh.Add(pNewP)
                        ' UpdateFeature writes the changed row back through the caller's cursor.
                        ' Assigning Shape alone changes only the in-memory feature.
                        pF.Shape = pNewP
                        pFeatureCursor.UpdateFeature(pF)
                        ET_ChamferAllRun = True
                    Else
                        ET_ChamferAllRun = False
                    End If

                Case Else
                    ' Any type other than polygon is cast to IPolyline here, so a point or
                    ' multipoint shape fails the cast and ends in the Catch.
                    pNewPolyline = pF.ShapeCopy
                    pRefresh.Add(pNewPolyline)
                    pNewZAware = pNewPolyline
                    pNewMAware = pNewPolyline
                    bZAware = pNewZAware.ZAware
                    bMAware = pNewMAware.MAware
                    pGeoColl = pNewPolyline
                    ' A multipart line is refused with a message before anything is changed.
                    If pGeoColl.GeometryCount > 1 Then
                        MsgBox(ValvaNor.MsgsApp.ntx(18794))
                        Return False
                    End If
                    pPC = pNewPolyline
                    pPolyline = pNewPolyline
                    pPL = pPolyline
                    ' Same cumulative pattern as the polygon branch: pPC walks the copy's
                    ' vertices, pPolyline carries the growing result, and pPL keeps the last
                    ' result that was not Nothing. ET_Chamfer returns Nothing for the first or
                    ' last vertex of an open line, so those vertices leave the shape as it was.
                    For j = 1 To pPC.PointCount - 1
                        pNewPoint = pPC.Point(j)
                        pPolyline = ET_Chamfer(pPolyline, pNewPoint, dR, bChecked, bFillet)
                        If pPolyline Is Nothing Then
                            pPolyline = pPL
                        Else
                            pPL = pPolyline
                        End If
                        pNewZAware = pPolyline
                        pNewMAware = pPolyline
                        pNewZAware.ZAware = bZAware
                        pNewMAware.MAware = bMAware
                    Next j

                    If Not pPL Is Nothing Then
                        pNewZAware = pPL
                        pNewMAware = pPL
                        If bZAware = True Then pNewZAware.ZAware = True Else pNewZAware.ZAware = False
                        If bMAware = True Then pNewMAware.MAware = True Else pNewMAware.MAware = False
                        pRefresh.Add(pPL)
                        pF.Shape = pPL
                        pFeatureCursor.UpdateFeature(pF)
                        ET_ChamferAllRun = True
                    Else
                        ET_ChamferAllRun = False
                    End If

            End Select

            Return True

        Catch ex As Exception
            MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(18895))
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Cuts back or rounds only the corner nearest pP. The edit is written only when the helper
    ''' reports success through bChecked. Otherwise nothing is updated and False is returned, so the
    ''' caller can tell a pick that found no usable corner from a finished edit.
    ''' </summary>
    Public Function ET_ChamferSingleRun(ByVal pFeatureCursor As IFeatureCursor, ByVal pFeatureClass As IFeatureClass, ByVal pF As IFeature,
                      ByVal pP As IPoint, ByVal pRefresh As IInvalidArea, ByVal dR As Double, ByVal bFillet As Boolean, ByVal pApp As IApplication) As Boolean
        Dim bChecked As Boolean

        Try
            Dim pGeoColl As IGeometryCollection
            Dim pNewZAware As IZAware
            Dim pNewMAware As IMAware
            Dim bZAware As Boolean
            Dim bMAware As Boolean
            Dim iCount As Integer
            Dim pNewPolygon As IPolygon
            Dim pNewPolyline As IPolyline
            Dim pNewPl As IPolyline
            Dim pNewP As IPolygon

            iCount = pFeatureClass.FeatureCount(Nothing)
            If AccessValidator.ET_ControlLicenseBasic(AccessValidator.ET_GetLicenseKey()) <> True Then
                If iCount >= 100 Then
                    MsgBox(ValvaNor.MsgsApp.ntx(11147))
                    Return False
                End If
            End If

            'List of Geometry Types for Assisted Editing Functions
            'esriGeometryPoint = 1
            'esriGeometryMultipoint = 2
            'esriGeometryPolyline = 3
            'esriGeometryPolygon = 4

            If pF.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                ' Same copy, refresh and Z/M steps as in ET_ChamferAllRun, followed by a single
                ' call to ET_ChamferPg for the picked point.
                pNewPolygon = pF.ShapeCopy
                pRefresh.Add(pNewPolygon)
                pNewZAware = pNewPolygon
                pNewMAware = pNewPolygon
                bZAware = pNewZAware.ZAware
                bMAware = pNewMAware.MAware

                pNewP = ET_ChamferPg(pNewPolygon, pP, dR, bChecked, bFillet)
                ' Success is decided by bChecked, not by the returned polygon. ET_ChamferPg
                ' returns a polygon even when the corner could not be cut, with the untouched ring
                ' copied into it.
                If bChecked Then
                    pNewZAware = pNewP
                    pNewMAware = pNewP
                    If bZAware = True Then
                        pNewZAware.ZAware = True
                    Else
                        pNewZAware.ZAware = False
                    End If
                    If bMAware = True Then
                        pNewMAware.MAware = True
                    Else
                        pNewMAware.MAware = False
                    End If
                    pRefresh.Add(pNewP)
                    pF.Shape = pNewP
                    pFeatureCursor.UpdateFeature(pF)
                    Return True
                Else
                    Return False
                End If
            Else    'polylines
                pNewPolyline = pF.ShapeCopy
                pRefresh.Add(pNewPolyline)
                pNewZAware = pNewPolyline
                pNewMAware = pNewPolyline
                bZAware = pNewZAware.ZAware
                bMAware = pNewMAware.MAware
                pGeoColl = pNewPolyline
                ' A multipart line is refused before any change, as in ET_ChamferAllRun.
                If pGeoColl.GeometryCount > 1 Then
                    MsgBox(ValvaNor.MsgsApp.ntx(18794))
                    Return False
                End If

                pNewPl = ET_Chamfer(pNewPolyline, pP, dR, bChecked, bFillet)
                ' ET_Chamfer sets bFinish to False and returns Nothing for line ends, for segments
                ' not longer than dR, and for arcs. Only a True flag leads to the update.
                If bChecked Then
                    pNewZAware = pNewPl
                    pNewMAware = pNewPl
                    If bZAware = True Then
                        pNewZAware.ZAware = True
                    Else
                        pNewZAware.ZAware = False
                    End If
                    If bMAware = True Then
                        pNewMAware.MAware = True
                    Else
                        pNewMAware.MAware = False
                    End If

                    pRefresh.Add(pNewPl)
                    pF.Shape = pNewPl
                    pFeatureCursor.UpdateFeature(pF)
                    Return True
                Else
                    Return False
                End If
            End If

        Catch myerror As Exception
            Dim msgResult As MsgBoxResult
            msgResult = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(18930))
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds a new polygon in which the vertex nearest pP, on the ring nearest pP, is replaced by
    ''' a straight cut, or by an arc when bFillet is set. The cut's ends lie dR back along each
    ''' adjoining segment. Every other ring is copied across in its existing order. bFinish is set
    ''' True when the corner was cut and False when ET_GetFromToSegs refuses it. The return is
    ''' Nothing only after an error.
    ''' </summary>
    Public Function ET_ChamferPg(ByVal pPg As IPolygon, ByVal pP As IPoint, ByVal dR As Double, ByRef bFinish As Boolean, Optional ByVal bFillet As Boolean = False) As IPolygon
        Try
            Dim pGeoColl As IGeometryCollection
            Dim pProximityOp As IProximityOperator
            Dim pNearestOne As Integer
            Dim pRingPC As IPointCollection
            Dim pMultiPoint As IPointCollection
            Dim pPolylinePC As IPointCollection
            Dim pPolyline2 As IPolyline
            Dim dPolyDistance As Double
            Dim bOnEnds As Boolean
            Dim pNearestPoint As IPoint
            Dim i As Integer
            Dim w As Integer
            Dim pC01 As IPoint
            Dim dPolygonDistance As Double
            Dim pRing0 As IRing
            Dim pSeg0 As ILine
            Dim pSeg1 As ILine
            Dim pSegCol As ISegmentCollection
            Dim ipfrom As Integer
            Dim ipto As Integer
            Dim pPt As IPoint
            Dim pGeoColl1 As IGeometryCollection
            Dim pSegmentColl As ISegmentCollection
            Dim pSeg As ISegment
            Dim pArc As ICircularArc
            Dim pLine As ILine
            Dim oSegColl As ISegmentCollection

            ' Both lines are created here because ET_GetFromToSegs replaces them through ByRef.
            ' pC01 carries the new corner point from the from-side step of the rebuild loop to the
            ' to-side step.
            pSeg0 = New Line
            pSeg1 = New Line
            pC01 = Nothing

            'FIND NEAREST PART TO SNAPPING POINT, AND PART ID
            pGeoColl = pPg
            pNearestOne = 0
            pProximityOp = pP
            ' The large start value lets the first ring's distance win. Each ring is copied into a
            ' polyline so that ReturnDistance measures to the ring's outline. Strict < keeps the
            ' first ring when two are equally near.
            dPolygonDistance = 999999999999.0#
            For i = 0 To pGeoColl.GeometryCount - 1
                pRing0 = pGeoColl.Geometry(i)
                pPolyline2 = New Polyline
                oSegColl = pPolyline2
                oSegColl.AddSegmentCollection(pRing0)
                dPolyDistance = pProximityOp.ReturnDistance(pPolyline2)
                If dPolyDistance < dPolygonDistance Then
                    dPolygonDistance = dPolyDistance
                    pNearestOne = i
                End If
            Next i

            pGeoColl1 = New Polygon
            For i = 0 To pGeoColl.GeometryCount - 1
                pRing0 = pGeoColl.Geometry(i)
                If i = pNearestOne Then
                    'CONVERT TO MULTIPOINT AND FIND NEAREST POINT
                    pMultiPoint = New Multipoint
                    pRingPC = pRing0
                    pMultiPoint.AddPointCollection(pRingPC)
                    pProximityOp = pMultiPoint
                    ' The ring's vertices are placed in a multipoint, so ReturnNearestPoint snaps
                    ' pP to an existing vertex rather than to a point partway along a segment.
                    pNearestPoint = pProximityOp.ReturnNearestPoint(pP, esriSegmentExtension.esriNoExtension)

                    'FIND WHICH SEGMENT IS NEAREST POINT LIES ON
                    pPolylinePC = New Polyline
                    pPolylinePC.AddPointCollection(pRingPC)
                    'QUERYDISTANCE FROM START OF POLYLINE
                    dPolyDistance = GeometryHelpers.ET_DistanceAlongCurve(pPolylinePC, pNearestPoint, esriSegmentExtension.esriNoExtension, True, "ET_ChamferPg")
                    If dPolyDistance = 0.0# Or dPolyDistance = 1.0# Then
                        bOnEnds = True
                    Else
                        bOnEnds = False
                    End If

                    'FIND POINTS ON RING EITHER SIDE OF NEAREST POINT, AT SPECIFIED DISTANCE dR

                    If ET_GetFromToSegs(pRing0, pNearestPoint, dR, pSeg0, pSeg1, ipfrom, ipto) = True Then

                        'ESTABLISH SEGMENT COLLECTION FOR CONDENSED PART
                        pSegCol = New Ring
                        ' ipfrom is the index of the segment that ends at the vertex, and pSeg0 is
                        ' its shortened copy. ipto is the segment that starts there, and pSeg1 is
                        ' its shortened copy. Example: a vertex at (10,0) between (0,0)-(10,0) and
                        ' (10,0)-(10,10), with dR 2, gives pSeg0 (0,0)-(8,0) and pSeg1
                        ' (10,2)-(10,10), joined by a cut from (8,0) to (10,2).
                        pSegmentColl = pRing0

                        'ROLL THROUGH SEGMENTS ADDING TO NEW SEGMENT COLLECTION
                        For w = 0 To pSegmentColl.SegmentCount - 1
                            pSeg = pSegmentColl.Segment(w)
                            ' At the ring start, the to-side segment is index 0 and the from-side
                            ' segment is the last one, so the loop meets ipto first. It stores
                            ' pSeg1's start in pPt, and the connector is added after pSeg0 at the
                            ' end, which closes the ring. For a four-segment ring picked at its
                            ' start, ipto is 0 and ipfrom is 3.
                            If bOnEnds = True Then
                                If w = ipto Then
                                    pPt = pSeg1.FromPoint
                                    pSegCol.AddSegment(pSeg1)
                                ElseIf w = ipfrom Then
                                    pSegCol.AddSegment(pSeg0)     'add new part of exserered from segment
                                    pC01 = pSeg0.ToPoint     'set new corner
                                    If bFillet = True Then
                                        ' The arc runs from the new corner pC01 back to the stored
                                        ' start of pSeg1 and is built by ETArc2PTangent from dR
                                        ' and pSeg0. Without fillet, a straight line joins the
                                        ' same two points.
                                        pArc = CogoTools.ETArc2PTangent(pC01, pPt, dR, pSeg0)     'make arc between from point and corner
                                        pSegCol.AddSegment(pArc)
                                    Else
                                        pLine = New Line
                                        pLine.PutCoords(pC01, pPt)
                                        pSegCol.AddSegment(pLine)
                                    End If
                                Else
                                    pSegCol.AddSegment(pSeg)
                                End If
                            ElseIf w = ipfrom Then
                                pC01 = pSeg0.ToPoint     'set new corner
                                pSegCol.AddSegment(pSeg0)     'add new part of exserered from segment
                            ElseIf w = ipto Then
                                pPt = pSeg1.FromPoint
                                If bFillet = True Then
                                    ' Same connector as in the ring-start case: an arc when
                                    ' bFillet is set, otherwise a straight line from pC01 to the
                                    ' start of pSeg1.
                                    pArc = CogoTools.ETArc2PTangent(pC01, pPt, dR, pSeg0)     'make arc between from point and corner
                                    pSegCol.AddSegment(pArc)
                                Else
                                    pLine = New Line
                                    pLine.PutCoords(pC01, pPt)
                                    pSegCol.AddSegment(pLine)
                                End If
                                pSegCol.AddSegment(pSeg1)
                            Else
                                ' Every other segment is added unchanged, so arcs elsewhere in the
                                ' ring keep their shape.
                                pSegCol.AddSegment(pSeg)
                            End If
                        Next w

                        'ADD EXSERESED SHAPE TO THE NEW POLYGON
                        pGeoColl1.AddGeometries(1, pSegCol)
                        ' The nearest ring was rebuilt with the cut in place.
                        bFinish = True
                    Else
                        ' ET_GetFromToSegs refused the corner, because a segment at the vertex is
                        ' not longer than dR or is an arc. The ring is kept as it was and bFinish
                        ' is False.
                        pGeoColl1.AddGeometries(1, pRing0)
                        bFinish = False
                    End If

                Else
                    'reassemble the rest of the geometry
                    pGeoColl1.AddGeometries(1, pRing0)
                End If
            Next i

            Return pGeoColl1

        Catch ex As Exception
            bFinish = False
            MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(18971))
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Polyline counterpart of ET_ChamferPg. It snaps pP to the nearest vertex of pPl and replaces
    ''' that vertex with a cut or arc that starts dR back along both adjoining segments. Unlike the
    ''' polygon version, it returns Nothing with bFinish False whenever the corner cannot be cut.
    ''' This includes the first and last vertex of an open line, which have only one adjoining
    ''' segment.
    ''' </summary>
    Public Function ET_Chamfer(ByVal pPl As IPolyline, ByVal pP As IPoint, ByVal dR As Double, ByRef bFinish As Boolean, Optional ByVal bFillet As Boolean = False) As IPolyline
        Try
            'GET VERTICES FROM POLYLINE
            Dim pMultiPoint As IPointCollection
            Dim pPointCollectionGeo As IPointCollection
            Dim pProximityOp As IProximityOperator
            Dim pNearestPoint As IPoint
            Dim dPolyDistance As Double
            Dim bOnEnds As Boolean
            Dim i As Integer
            Dim pC01 As IPoint
            Dim ipfrom As Integer
            Dim ipto As Integer
            Dim pPt As IPoint
            Dim pSegmentColl As ISegmentCollection
            Dim pSeg As ISegment
            Dim pArc As ICircularArc
            Dim pLine As ILine
            Dim pSeg0 As ILine
            Dim pSeg1 As ILine
            Dim pSegColl As ISegmentCollection

            pSeg0 = New Line
            pSeg1 = New Line
            pC01 = Nothing

            'FIND NEAREST VERTEX TO SNAPPING POINT
            pMultiPoint = New Multipoint
            pPointCollectionGeo = pPl
            ' The vertices of every path go into the multipoint, so the nearest vertex may lie on
            ' any part. Both callers refuse multipart lines before calling.
            pMultiPoint.AddPointCollection(pPointCollectionGeo)

            pProximityOp = pMultiPoint
            pNearestPoint = pProximityOp.ReturnNearestPoint(pP, esriSegmentExtension.esriNoExtension)
            dPolyDistance = GeometryHelpers.ET_DistanceAlongCurve(pPl, pNearestPoint, esriSegmentExtension.esriNoExtension, True, "ET_Chamfer")
            ' A result of exactly 0 or 1 means an end vertex. On a closed line that vertex joins
            ' the last and first segments and is handled like a ring start. On an open line there
            ' is no corner, so the routine stops there.
            If dPolyDistance = 0.0# Or dPolyDistance = 1.0# Then
                If pPl.IsClosed = True Then
                    bOnEnds = True
                Else
                    bFinish = False
                    pPl = Nothing
                    Return pPl
                End If
            Else
                bOnEnds = False
            End If

            'FIND POINTS ON LINE EITHER SIDE OF NEAREST POINT, AT SPECIFIED DISTANCE dR

            If ET_GetFromToSegs(pPl, pNearestPoint, dR, pSeg0, pSeg1, ipfrom, ipto) = True Then
                'ESTABLISH SEGMENT COLLECTION FOR CONDENSED PART
                pSegColl = New Polyline
                ' Same rebuild as in ET_ChamferPg, but into a new polyline. The connector is
                ' placed the same way for an end vertex and for an inner vertex.
                pSegmentColl = pPl
                'ROLL THROUGH SEGMENTS ADDING TO NEW SEGMENT COLLECTION
                For i = 0 To pSegmentColl.SegmentCount - 1
                    pSeg = pSegmentColl.Segment(i)
                    If bOnEnds = True Then
                        If i = ipto Then
                            pPt = pSeg1.FromPoint
                            pSegColl.AddSegment(pSeg1)
                        ElseIf i = ipfrom Then
                            pSegColl.AddSegment(pSeg0)    'add new part of exserered from segment
                            pC01 = pSeg0.ToPoint    'set new corner
                            If bFillet = True Then
                                pArc = CogoTools.ETArc2PTangent(pC01, pPt, dR, pSeg0)  'make arc between from point and corner
                                pSegColl.AddSegment(pArc)
                            Else
                                pLine = New Line
                                pLine.PutCoords(pC01, pPt)
                                pSegColl.AddSegment(pLine)
                            End If
                        Else
                            pSegColl.AddSegment(pSeg)
                        End If
                    ElseIf i = ipfrom Then
                        pC01 = pSeg0.ToPoint    'set new corner
                        pSegColl.AddSegment(pSeg0)    'add new part of exserered from segment
                    ElseIf i = ipto Then
                        pPt = pSeg1.FromPoint
                        If bFillet = True Then
                            pArc = CogoTools.ETArc2PTangent(pC01, pPt, dR, pSeg0)  'make arc between from point and corner
                            pSegColl.AddSegment(pArc)
                        Else
                            pLine = New Line
                            pLine.PutCoords(pC01, pPt)
                            pSegColl.AddSegment(pLine)
                        End If
                        pSegColl.AddSegment(pSeg1)
                    Else
                        pSegColl.AddSegment(pSeg)
                    End If
                Next

                'ADD EXSERESED SHAPE TO THE BUFFER
                bFinish = True
                ' The rebuilt collection replaces only the local pPl. The caller's line object
                ' keeps its segments and receives the new line through the return value.
                pPl = pSegColl
            Else
                ' When ET_GetFromToSegs refuses, this routine returns Nothing. The polygon version
                ' hands back an unchanged copy instead.
                bFinish = False
                pPl = Nothing
            End If

            Return pPl

        Catch ex As Exception
            bFinish = False
            Dim msgResult As MsgBoxResult
            msgResult = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(18998))
            pPl = Nothing
            Return pPl
        End Try

    End Function

    ''' <summary>
    ''' Finds the segment that ends at pP, returned shortened as pSeg1 with index i1, and the
    ''' segment that starts there, returned as pSeg2 with index i2. Each is cut back by dR from pP.
    ''' The result is False if a matching segment is not longer than dR or is a circular arc, so a
    ''' cut never takes a whole segment and arcs are not straightened. Points are matched by X and Y
    ''' text, so pP must sit on a vertex; the callers' nearest-vertex snap ensures this.
    ''' </summary>
    Public Function ET_GetFromToSegs(ByVal pGeom As IGeometry, ByVal pP As IPoint, ByVal dR As Double, ByRef pSeg1 As ILine, ByRef pSeg2 As ILine,
                                     ByRef i1 As Integer, ByRef i2 As Integer) As Boolean
        Try
            Dim i As Integer
            Dim pPl As IPolyline
            Dim pFromPoint As IPoint
            Dim pNewPoint As IPoint
            Dim pSeg As ISegment
            Dim pToPoint As IPoint
            Dim sFrom As String
            Dim sTo As String
            Dim bMAware As Boolean
            Dim bZAware As Boolean
            Dim pMAware As IMAware
            Dim pSegColl As ISegmentCollection
            Dim pZAware As IZAware = pGeom

            pMAware = pGeom
            bZAware = pZAware.ZAware
            bMAware = pMAware.MAware
            ' The key is X and Y formatted to 5 decimals and joined with the shared separator
            ' MsgsApp.nty. Two points match when both coordinates agree after that rounding:
            ' 10.000001 and 10.000004 both give 10.00000.
            Dim sPoint As String = FormatNumber(pP.X, 5) & ValvaNor.MsgsApp.nty & FormatNumber(pP.Y, 5)

            'find the segments that start and end at the picked vertex
            pSegColl = pGeom
            ' Every segment is checked, and a later match overwrites an earlier one. If no segment
            ' touches pP, the loop ends and True is returned with the ByRef values as the caller
            ' passed them.
            For i = 0 To pSegColl.SegmentCount - 1
                pSeg = pSegColl.Segment(i)
                pFromPoint = pSeg.FromPoint
                pToPoint = pSeg.ToPoint
                sFrom = FormatNumber(pFromPoint.X, 5) & ValvaNor.MsgsApp.nty & FormatNumber(pFromPoint.Y, 5)
                sTo = FormatNumber(pToPoint.X, 5) & ValvaNor.MsgsApp.nty & FormatNumber(pToPoint.Y, 5)

                If sFrom = sPoint Then
                    If pSeg.Length > dR Then
                        If TypeOf pSeg Is ICircularArc Then Return False
                        pPl = New Polyline
                        pPl.FromPoint = pFromPoint
                        pPl.ToPoint = pToPoint
                        ' This is the point dR along the segment from the vertex. For a 10-unit
                        ' segment and dR 2, pSeg2 runs from 2 units past the vertex to the far
                        ' end.
                        pNewPoint = GeometryFunctions.ET_PointAtPosition(pPl, dR, False)
                        pSeg2 = New Line
                        ' The new point takes the picked vertex's Z and M.
                        If bZAware Then pNewPoint.Z = pFromPoint.Z
                        If bMAware Then pNewPoint.M = pFromPoint.M
                        pSeg2.PutCoords(pNewPoint, pToPoint)
                        i2 = i
                    Else
                        Return False
                    End If
                End If

                If sTo = sPoint Then
                    If pSeg.Length > dR Then
                        If TypeOf pSeg Is ICircularArc Then Return False
                        pPl = New Polyline
                        pPl.FromPoint = pFromPoint
                        pPl.ToPoint = pToPoint
                        ' Measuring Length - dR from the segment's far start places the point dR
                        ' short of the vertex. For a 10-unit segment and dR 2 that is 8 units
                        ' along, so pSeg1 keeps the first 8 units.
                        pNewPoint = GeometryFunctions.ET_PointAtPosition(pPl, pPl.Length - dR, False)
                        pSeg1 = New Line
                        If bZAware Then pNewPoint.Z = pToPoint.Z
                        If bMAware Then pNewPoint.M = pToPoint.M
                        pSeg1.PutCoords(pFromPoint, pNewPoint)
                        i1 = i
                    Else
                        Return False
                    End If
                End If
            Next i

            Return True

        Catch ex As Exception
            MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(19021))
            Return False
        End Try

    End Function
#End Region

#Region "Remove Dup Points"

    ''' <summary>
    ''' Collects into one multipoint every vertex with a non-finite coordinate, taken from the layer
    ''' features that intersect the current view extent and returned in the inSref spatial
    ''' reference. It returns Nothing when no feature falls in the view or after an error. When more
    ''' than 10000 features fall in the view, it also returns Nothing and sets bChecked to False
    ''' after a message.
    ''' </summary>
    Public Function ET_AnalyseNaNs(ByVal pActiveView As IActiveView, ByVal pFLayer As IFeatureLayer, ByVal inSref As ISpatialReference, ByRef bChecked As Boolean) As IPointCollection
        Dim pGeom As IGeometry
        Dim pPoly As IPolycurve
        Dim pFC As IFeatureClass
        Dim iCount As Integer
        Dim iFCount As Integer
        Dim i As Integer
        Dim pPointcollGeo As IPointCollection
        Dim pEnv As IEnvelope
        Dim pMap As IMap
        Dim pP2DXY As IPointCollection
        Dim pF As IFeature
        Dim pSpatialFilter As ISpatialFilter
        Dim pFCursor As IFeatureCursor = Nothing
        Dim lTot As Integer

        Try

            ' lTot records how far the routine got. The Catch appends its value to the message.
            lTot = 1
            pFC = pFLayer.FeatureClass
            iFCount = pFC.FeatureCount(Nothing)
            If AccessValidator.ET_ControlLicenseBasic(AccessValidator.ET_GetLicenseKey()) <> True Then
                If iFCount >= 100 Then
                    Dim mt As MsgBoxResult
                    mt = MsgBox(ValvaNor.MsgsApp.ntx(11147))
                    Return Nothing
                End If
            End If

            lTot = 2
            pSpatialFilter = New SpatialFilter
            With pSpatialFilter
                .GeometryField = pFC.ShapeFieldName
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
            End With

            pMap = pActiveView.FocusMap
            pEnv = pActiveView.Extent

            lTot = 3
            ' The view extent is tagged with the map's spatial reference and then projected into
            ' inSref. inSref is also the filter's output reference, so the query shape and the
            ' returned shapes share one system.
            pGeom = pEnv
            pGeom.SpatialReference = pMap.SpatialReference
            pGeom.Project(inSref)
            pSpatialFilter.OutputSpatialReference(pSpatialFilter.GeometryField) = inSref
            pSpatialFilter.Geometry = pGeom

            lTot = 4
            ' Recycling is off, so each NextFeature call gives a separate feature object.
            pFCursor = pFLayer.Search(pSpatialFilter, False)
            pF = pFCursor.NextFeature()
            ' The count uses the same filter as the cursor. Above 10000, the routine stops before
            ' any vertex is checked.
            iCount = pFC.FeatureCount(pSpatialFilter)
            lTot = 5
            If iCount = 0 Then
                Return Nothing
            ElseIf iCount > 10000 Then
                'stop here, analysing this many features is too slow
                Dim mt As MsgBoxResult
                mt = MsgBox(ValvaNor.MsgsApp.ntx(19056))
                bChecked = False
                ET_AnalyseNaNs = Nothing
                Exit Function
            End If

            lTot = 6
            pP2DXY = New Multipoint
            Do While Not pF Is Nothing
                ' Empty shapes are skipped. The rest are cast to IPolycurve, so only line or
                ' polygon layers get through; points end in the Catch.
                If Not pF.Shape.IsEmpty Then
                    pPoly = pF.ShapeCopy
                    pPointcollGeo = ET_GetNaNs(pPoly)
                    ' ET_GetNaNs returns Nothing after its own error, so that feature adds nothing
                    ' to the result.
                    If Not pPointcollGeo Is Nothing Then
                        If pPointcollGeo.PointCount > 0 Then
                            pP2DXY.AddPointCollection(pPointcollGeo)
                        End If
                    End If
                End If
                pF = pFCursor.NextFeature
                i = i + 1
            Loop

            lTot = 7
            ET_AnalyseNaNs = pP2DXY


        Catch ex As Exception
            Dim mt As MsgBoxResult
            mt = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(19198) & lTot)
            ET_AnalyseNaNs = Nothing
        Finally
            ' Releasing the cursor in Finally frees it on the early returns as well as after
            ' errors.
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function

    ''' <summary>
    ''' Returns a multipoint holding every vertex of pPoly, across all parts, for which
    ''' ET_CheckPointIsFinite reports False. A shape with no such vertex gives an empty multipoint,
    ''' not Nothing. k records the step reached and is shown if an error occurs.
    ''' </summary>
    Public Function ET_GetNaNs(ByVal pPoly As IPolycurve) As IPointCollection
        Dim pGeoColl As IGeometryCollection
        Dim pPointColl As IPointCollection
        Dim pMultiPoint As IPointCollection
        Dim i As Integer
        Dim j As Integer
        Dim pPoint As IPoint
        Dim bIsFin As Boolean
        Dim k As Long

        Try
            k = 0

            pGeoColl = pPoly
            pMultiPoint = New Multipoint
            For i = 0 To pGeoColl.GeometryCount - 1
                'roll through all vertices of each part
                pPointColl = pGeoColl.Geometry(i)
                For j = 0 To pPointColl.PointCount - 1
                    k = 4
                    pPoint = pPointColl.Point(j)
                    k = 41
                    bIsFin = GeometryFunctions.ET_CheckPointIsFinite(pPoint, False)
                    k = 5
                    If bIsFin = False Then pMultiPoint.AddPoint(pPoint)
                    k = 6
                Next j

            Next i

            k = 7
            Return pMultiPoint

        Catch ex As Exception
            Dim mt As MsgBoxResult
            mt = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(19235) & k)
            ET_GetNaNs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks every feature in pFeatureCursor and deletes each point whose X and Y, rounded to the
    ''' decimal places of dFuzzy, match a point already seen. The first feature at each location is
    ''' kept. fCount only scales the progress bar.
    ''' </summary>
    Public Function ET_RemoveDupPoints(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor,
                                       ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal dFuzzy As Double,
                                       ByVal pApp As IApplication) As Boolean
        Dim lTot As Long
        Dim spointLastX As String
        Dim spointLastY As String
        Dim sPntCheck As String
        Dim pPoint As IPoint
        Dim i As Integer
        Dim pG As IGeometry
        Dim pF As IFeature
        Dim iCount As Integer
        Dim pCol As List(Of String)
        Dim iFuzz As Integer
        Dim pStepProgressor As IStepProgressor
        Dim dStep As Integer
        Dim pStatusBar As IStatusBar

        Try
            iCount = pFeatureClass.FeatureCount(Nothing)
            If AccessValidator.ET_ControlLicenseBasic(AccessValidator.ET_GetLicenseKey()) <> True Then
                If iCount >= 100 Then
                    MsgBox(ValvaNor.MsgsApp.ntx(11147))
                    Return False
                End If
            End If

            ' add message to the Editor Status Bar
            iFuzz = ComHelper.ET_GetDecimalPlaces(dFuzzy)
            pStatusBar = pApp.StatusBar
            pStepProgressor = pStatusBar.ProgressBar
            ' The step is fCount / 100 converted with CInt, which rounds halves to even. So 250
            ' features give a step of 2, and 50 or fewer give a step of 0.
            dStep = CInt(fCount / 100)
            With pStepProgressor
                .MinRange = 1
                .MaxRange = fCount + 1
                .StepValue = dStep
            End With

            'prepare list of point coordinates already found
            pCol = New List(Of String)
            pF = pFeatureCursor.NextFeature
            i = 0
            Do While Not pF Is Nothing
                pG = pF.Shape
                If Not pG Is Nothing Then
                    ' The shape is assigned to IPoint, so only point feature classes pass. Any
                    ' other shape ends in the Catch.
                    pPoint = pF.Shape
                    If Not pF.Shape.IsEmpty Then
                        pRefresh.Add(pPoint)
                        lTot = 2
                        ' Example with iFuzz 2 and equal Y: X values 1.004 and 1.001 both round to
                        ' 1 and give the same key, so the second feature is deleted. 1.006 rounds
                        ' to 1.01 and is kept. Math.Round rounds halves to even.
                        spointLastX = Math.Round(pPoint.X, iFuzz).ToString
                        spointLastY = Math.Round(pPoint.Y, iFuzz).ToString
                        sPntCheck = spointLastX & ValvaNor.MsgsApp.nty & spointLastY
                        lTot = 3
                        If pCol.Contains(sPntCheck) Then
                            lTot = 31
                            pF.Delete()
                            lTot = 32
                        Else 'not already added so add
                            pCol.Add(sPntCheck)
                        End If
                        lTot = 4
                    End If

                End If
                'add message to the Editor Status Bar
                If fCount > i Then
                    ' The bar moves only while i is below fCount. If the cursor returns more rows
                    ' than fCount, the bar stays at its last position.
                    pStepProgressor.Position = i
                    pStepProgressor.Message = ValvaNor.MsgsApp.ntx(19264) & Str(i)
                    pStepProgressor.Step()
                    pStepProgressor.Show()
                End If

                pF = pFeatureCursor.NextFeature()
                i = i + 1
            Loop
            pStepProgressor.Hide()

            Return True

        Catch ex As Exception
            Dim mt As MsgBoxResult
            mt = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(19303) & lTot)
            Return False
        End Try

    End Function
#End Region

#Region "Split Polygon Functions"

    ''' <summary>
    ''' Moves a straight line, parallel to one side of the polygon's enlarged envelope, inward step
    ''' by step. At each step it measures the area of the piece that ET_GetSplitPolyFromPoly2
    ''' returns as pPgTo. If a step overshoots the target by dDeltaA or more, the search returns to
    ''' the last good line and cuts the step to a fifth. Once i passes 30, the current line is
    ''' returned as it stands, with a message if the target was missed.
    ''' </summary>
    Public Function ET_FindSplitAreaLine(ByVal pPg As IPolygon, ByVal sStart As String, ByVal bArea As Boolean, ByVal dRequired As Double,
                                         ByVal dDeltaA As Double, ByVal sUin As String, ByVal sUout As String, ByVal pApp As IApplication) As IPolyline
        'returns a polyline across a shape that cuts off the required area (or the required percentage of the area)

        Dim pNewEnv As IEnvelope
        Dim pFromPl As IPolyline
        Dim pCopyPl As IPolyline
        Dim pRefPl As IPolyline
        Dim pFromArea As IArea
        Dim dPldistance As Double
        Dim bCan As Boolean
        Dim pPgFrom As IPolygon
        Dim pPgTo As IPolygon
        Dim dLowestA As Double
        Dim i As Integer
        Dim pTrans2D As ITransform2D
        Dim dMove As Double
        Dim u As Integer
        Dim dArea As Double

        pPgFrom = Nothing
        pPgTo = Nothing

        Try
            pFromArea = pPg
            dArea = pFromArea.Area
            If bArea = True Then
                ' In area mode, the target and the tolerance go through the same sUin to sUout
                ' conversion, so both are in one unit. In percent mode both stay as percentages.
                dRequired = GeometryHelpers.ET_ConvertUnits(dRequired, sUin, sUout)
                dDeltaA = GeometryHelpers.ET_ConvertUnits(dDeltaA, sUin, sUout)
            End If

            pNewEnv = pPg.Envelope
            ' The envelope is expanded by a factor of 1.1 as a ratio about its centre, so the
            ' starting line lies outside the polygon. A 100 by 50 envelope becomes 110 by 55.
            pNewEnv.Expand(1.1, 1.1, True)

            'set up the line along the chosen side of the envelope
            pRefPl = New Polyline
            Select Case sStart
                ' Left starts on the bottom edge and moves up (u = 1). Right starts on the top
                ' edge and moves down. Top starts on the left edge and moves right. Bottom starts
                ' on the right edge and moves left. The first step is a fifth of the envelope's
                ' height or width, which is 11 for an envelope 55 units high.
                Case "Left"
                    dMove = pNewEnv.Height / 5
                    pRefPl.FromPoint = pNewEnv.LowerLeft
                    pRefPl.ToPoint = pNewEnv.LowerRight
                    u = 1
                Case "Right"
                    dMove = pNewEnv.Height / 5
                    pRefPl.FromPoint = pNewEnv.UpperRight
                    pRefPl.ToPoint = pNewEnv.UpperLeft
                    u = -1
                Case "Top"
                    dMove = pNewEnv.Width / 5
                    pRefPl.FromPoint = pNewEnv.UpperLeft
                    pRefPl.ToPoint = pNewEnv.LowerLeft
                    u = 1
                Case "Bottom"
                    dMove = pNewEnv.Width / 5
                    pRefPl.FromPoint = pNewEnv.LowerRight
                    pRefPl.ToPoint = pNewEnv.UpperRight
                    u = -1
            End Select

            'starting cut line
            pFromPl = New Polyline
            pFromPl.FromPoint = pRefPl.FromPoint
            pFromPl.ToPoint = pRefPl.ToPoint
            ' pCopyPl is the last line that did not overshoot. The search falls back to it
            ' whenever a step overshoots by the tolerance or more.
            pCopyPl = New Polyline
            pCopyPl.FromPoint = pFromPl.FromPoint
            pCopyPl.ToPoint = pFromPl.ToPoint

            i = 0
            If bArea = True Then
                ' A target equal to or larger than the whole area cannot be cut off, so the search
                ' does not start.
                If dRequired >= dArea Then
                    MsgBox(ValvaNor.MsgsApp.ntx(19378))
                    Return Nothing
                End If

                ' The large starting gap makes the loop body run at least once.
                dLowestA = 999999999.0#

                Do Until Abs(dLowestA) < dDeltaA
                    ' The first pass tests the line where it stands, and later passes move it by
                    ' dMove in direction u. Move shifts only pFromPl, because pCopyPl is a
                    ' separate polyline built from copied end points.
                    If i > 0 Then
                        pTrans2D = pFromPl
                        dPldistance = dMove * u
                        If sStart = "Left" Or sStart = "Right" Then
                            pTrans2D.Move(0, dPldistance)
                        Else
                            pTrans2D.Move(dPldistance, 0)
                        End If
                    End If

                    ' When the line does not cross the polygon, bCan is False. The line then keeps
                    ' moving and the saved line stays as it was.
                    bCan = LineCopyHelper.ET_GetSplitPolyFromPoly2(pFromPl, pPg, pPgFrom, pPgTo)
                    If bCan = True Then
                        pFromArea = pPgTo

                        ' The gap is the target minus the cut-off area, and a positive gap means
                        ' the line has not gone far enough. Example with target 200 and tolerance
                        ' 1: a cut-off of 230 gives -30, an overshoot, so the line goes back and
                        ' the step falls from 11 to 2.2. A cut-off of 199.5 gives 0.5 and ends the
                        ' loop.
                        dLowestA = dRequired - pFromArea.Area
                        'if gone too far then go back and move in smaller steps

                        If dLowestA < 0 And Abs(dLowestA) >= dDeltaA Then
                            pFromPl = New Polyline
                            pFromPl.FromPoint = pCopyPl.FromPoint
                            pFromPl.ToPoint = pCopyPl.ToPoint

                            dMove = dMove / 5

                        Else
                            pCopyPl = New Polyline
                            pCopyPl.FromPoint = pFromPl.FromPoint
                            pCopyPl.ToPoint = pFromPl.ToPoint
                        End If
                    End If

                    'prevent it getting stuck
                    If i > 30 Then
                        ' Once i passes 30, the current line is returned even if the gap is still
                        ' above the tolerance. The message then reports the target and the area
                        ' actually reached.
                        If Abs(dRequired - pFromArea.Area) > dDeltaA Then
                            MsgBox(ValvaNor.MsgsApp.ntx(19526) & dRequired & ValvaNor.MsgsApp.ntx(19710) & pFromArea.Area)
                        End If
                        Return pFromPl
                    End If

                    i = i + 1
                Loop
            Else
                'AREA IS A %
                If dRequired >= 100.0# Then
                    ' A share of 100 percent or more would take the whole polygon, so the search
                    ' does not start.
                    MsgBox(ValvaNor.MsgsApp.ntx(19735))
                    Return Nothing
                End If
                dLowestA = 999999999.0#
                ' Same search as the area branch, except that the gap and the tolerance are in
                ' percent.
                Do Until Abs(dLowestA) < dDeltaA
                    If i > 0 Then
                        pTrans2D = pFromPl
                        dPldistance = dMove * u
                        If sStart = "Left" Or sStart = "Right" Then
                            pTrans2D.Move(0, dPldistance)
                        Else
                            pTrans2D.Move(dPldistance, 0)
                        End If
                    End If

                    bCan = LineCopyHelper.ET_GetSplitPolyFromPoly2(pFromPl, pPg, pPgFrom, pPgTo)
                    If bCan = True Then
                        pFromArea = pPgTo

                        ' The target is dRequired percent of the whole area; 25 % of 800 gives
                        ' 200. The gap is kept in percent, like the tolerance.
                        dLowestA = dRequired - (pFromArea.Area / dArea * 100)
                        'if gone too far then go back and move in smaller steps

                        If dLowestA < 0 And Abs(dLowestA) >= dDeltaA Then
                            pFromPl = New Polyline
                            pFromPl.FromPoint = pCopyPl.FromPoint
                            pFromPl.ToPoint = pCopyPl.ToPoint

                            ' The step shrinks to a fifth after each overshoot, so three
                            ' overshoots take an 11-unit step down to 0.088.
                            dMove /= 5
                        Else
                            pCopyPl = New Polyline
                            pCopyPl.FromPoint = pFromPl.FromPoint
                            pCopyPl.ToPoint = pFromPl.ToPoint
                        End If
                    End If

                    'prevent it getting stuck
                    If i > 30 Then
                        If Abs(dRequired - (pFromArea.Area / dArea * 100)) > dDeltaA Then
                            MsgBox(ValvaNor.MsgsApp.ntx(19526) & dRequired & ValvaNor.MsgsApp.ntx(19710) & pFromArea.Area / dArea * 100)
                        End If
                        Return pFromPl
                    End If

                    i = i + 1
                Loop

            End If

            Return pFromPl


        Catch ex As Exception
            Dim msgResult As MsgBoxResult
            msgResult = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(19883))
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The feature whose OID equals lFID is replaced by its two halves, sent through a buffered
    ''' insert cursor. The feature is deleted only when both inserts succeed. Every other polygon
    ''' the line crosses is remembered and handled after the loop, so the neighbour pass runs on the
    ''' state left by the split.
    ''' </summary>
    Public Function ET_SplitPolygon2(ByVal pFLayer As IFeatureLayer, ByVal lFID As Double, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
        'the input polyline must cross the target polygon through and through.
        'the vertices made by the cut are then inserted into the neighbouring polygons within the snapping distance.

        Dim pFC As IFeatureClass
        Dim pFeatureCursor92 As IFeatureCursor = Nothing
        Dim pFeatureCursor92b As IFeatureCursor = Nothing
        Dim pFBuffer As IFeatureBuffer = Nothing
        Dim pGeometrynew0 As IPolygon = Nothing
        Dim pGeometrynew1 As IPolygon = Nothing
        Dim pFeature3 As IFeature
        Dim pPoly As IPolygon
        Dim pOtherPartPoly As IPolygon
        Dim pProx As IProximityOperator
        Dim pMultiPoint2 As IPointCollection
        Dim pSnapPoint As IPoint
        Dim pInPoint As IPoint
        Dim pGeoDS As IGeoDataset
        Dim pInSpRef As ISpatialReference
        Dim dict As Dictionary(Of String, AppState.attRulesX)
        Dim dictInsertPoint As Dictionary(Of Integer, IPoint)
        Dim pIns As Integer
        Dim j As Integer
        Dim dSnapTol As Double
        Dim bCan As Boolean
        Dim bInsert As Boolean
        Dim bSnap As Boolean
        Dim bFound As Boolean
        Dim lTot As Long
        Dim iCount As Integer

        Try
            pFC = pFLayer.FeatureClass
            iCount = pFC.FeatureCount(Nothing)

            If AccessValidator.ET_ControlLicenseBasic(AccessValidator.ET_GetLicenseKey()) <> True Then
                If iCount < 100 Then
                Else
                    Dim mt As MsgBoxResult
                    mt = MsgBox(ValvaNor.MsgsApp.ntx(11147))
                    Return False
                End If
            End If
            dictInsertPoint = New Dictionary(Of Integer, IPoint)
            lTot = 1
            ' The class's snap tolerance is used both to collect the cut points and to decide
            ' which neighbours receive them.
            dSnapTol = ComHelper.ET_GetSnapTolerance(pFC)
            ' The attribute rules for the layer are looked up by the layer's name. They are passed
            ' with the split feature to ET_InsertFeature for each new half.
            dict = AttributeCopier.ET_GetAttDic(pFLayer.Name)
            pGeoDS = pFC
            pInSpRef = pGeoDS.SpatialReference
            lTot = 11

            'select the polygons crossed by the cut line
            pFeatureCursor92 = LayerTools.ET_SelectByGeometry(pPolyline, pFC, pInSpRef, ValvaNor.MsgsApp.ntx(266), ValvaNor.MsgsApp.ntx(287))

            lTot = 12
            ' The insert cursor is opened with buffering on. It is released in Finally along with
            ' the search cursor and the buffer.
            pFeatureCursor92b = pFC.Insert(True)
            lTot = 121
            pFBuffer = pFLayer.FeatureClass.CreateFeatureBuffer()

            lTot = 122
            pFeature3 = pFeatureCursor92.NextFeature
            pMultiPoint2 = New Multipoint
            lTot = 13
            Do While Not pFeature3 Is Nothing
                ' lFID is a Double compared with the Integer OID, so only a whole-number value can
                ' match.
                If pFeature3.OID = lFID Then
                    'split the target polygon and add both sides
                    bFound = True
                    pPoly = pFeature3.ShapeCopy
                    lTot = 2
                    pRefresh.Add(pPoly)
                    If Not pPoly.IsEmpty Then
                        bCan = LineCopyHelper.ET_GetSplitPolyFromPoly2(pPolyline, pPoly, pGeometrynew0, pGeometrynew1)
                        If bCan = True Then
                            bInsert = GeometryEditTools.ET_InsertFeature(pFeatureCursor92b, pFBuffer, pFeature3, pGeometrynew0, dict)
                            If bInsert = False Then bFound = False
                            ' Cut points are taken from the first half only, within dSnapTol, and
                            ' gathered into pMultiPoint2 for the neighbour pass.
                            bSnap = LineCopyHelper.ET_GetIntersectPoints(pGeometrynew0, pPolyline, pMultiPoint2, dSnapTol)
                            bInsert = GeometryEditTools.ET_InsertFeature(pFeatureCursor92b, pFBuffer, pFeature3, pGeometrynew1, dict)
                            If bInsert = False Then bFound = False
                        Else
                            bFound = False
                        End If

                        If bFound = True Then
                            ' The way the row is deleted depends on the workspace type that
                            ' ET_GetWorkspaceType reports. One type deletes the feature object
                            ' directly; every other type deletes through the search cursor.
                            If LayerTools.ET_GetWorkspaceType(pFLayer.FeatureClass) = ValvaNor.MsgsApp.ntx(19926) Then
                                pFeature3.Delete()
                            Else
                                pFeatureCursor92.DeleteFeature()
                            End If
                        End If
                    End If
                ElseIf Not dictInsertPoint.ContainsKey(pFeature3.OID) Then
                    'remember the other polygons to snap to
                    pPoly = pFeature3.ShapeCopy
                    ' Other crossed polygons are stored by OID with a point inside them, rather
                    ' than as feature objects, so each can be fetched again after the target has
                    ' been replaced. ContainsKey skips an OID that is met twice.
                    If Not pPoly.IsEmpty Then
                        pInPoint = GeometryHelpers.ET_GetInsidePoint(pPoly, False)
                        dictInsertPoint.Add(pFeature3.OID, pInPoint)
                    End If
                End If
                lTot = 4
                pFeature3 = pFeatureCursor92.NextFeature
            Loop

            'now snap the other polygons to the new vertices
            For Each pIns In dictInsertPoint.Keys
                ' Each neighbour is fetched again with a fresh selection at its inside point,
                ' after the previous cursor is released. The first feature found there receives
                ' every cut point that lies within dSnapTol of it.
                pInPoint = dictInsertPoint(pIns)
                ComHelper.ET_ReleaseObject(pFeatureCursor92)
                pFeatureCursor92 = LayerTools.ET_SelectByGeometry(pInPoint, pFLayer.FeatureClass, pInSpRef, ValvaNor.MsgsApp.ntx(266), ValvaNor.MsgsApp.ntx(287))
                pFeature3 = pFeatureCursor92.NextFeature
                If Not pFeature3 Is Nothing Then
                    pOtherPartPoly = pFeature3.ShapeCopy
                    pProx = pOtherPartPoly
                    For j = 0 To pMultiPoint2.PointCount - 1
                        pSnapPoint = pMultiPoint2.Point(j)
                        If pProx.ReturnDistance(pSnapPoint) < dSnapTol Then
                            ' The result of ET_InsertVertex is not checked, so a failed insert for
                            ' one point does not stop the remaining points.
                            bInsert = GeometryEditTools.ET_InsertVertex(pFeatureCursor92, pFeature3, pSnapPoint, dSnapTol, pRefresh, Nothing, True)
                        End If
                    Next j
                End If
            Next

            lTot = 6

            Return True

        Catch ex As Exception
            Dim mt As MsgBoxResult
            mt = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(19933) & lTot)
            Return False
        Finally
            ' All three COM objects are released here on every path, including the early return
            ' after the access check.
            ComHelper.ET_ReleaseObject(pFeatureCursor92)
            ComHelper.ET_ReleaseObject(pFBuffer)
            ComHelper.ET_ReleaseObject(pFeatureCursor92b)
        End Try

    End Function
#End Region

#Region "SquareshapeGeometry"
    ''' <summary>
    ''' Squares the corners of the first feature in pFeatureCursor and writes the result back with
    ''' UpdateFeature. Each ring is handled as its own polygon. It is simplified and then reordered
    ''' to start at the segment nearest pPoint (when bTool is set) or at the longest segment. It is
    ''' then rebuilt by ET_SquarePolygonAnglesAll when dAngTol is 0 or less or above 45, and by
    ''' ET_SquarePolygonAngles otherwise. A ring that returns Nothing is dropped. A failed reorder
    ''' ends the run with False and no update.
    ''' </summary>
    Public Function ET_SquarePolygonAnglesRun(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, ByVal pPoint As IPoint, ByVal pRefresh As IInvalidArea, ByVal bTool As Boolean, ByVal dAngTol As Double, ByVal pApp As IApplication) As Boolean

        Dim pFeature As IFeature
        Dim pNewPolygon As IPolygon
        Dim pNewRing As IRing
        Dim pTopoOp2 As ITopologicalOperator2
        Dim pNewPolygonSnap As IPolygon
        Dim pNewPolygonCollection As IGeometryCollection
        Dim pNewPolyCollPoly As IGeometryCollection
        Dim pSegmentColl As ISegmentCollection
        Dim i As Integer
        Dim iCount As Integer
        Dim lTot As Long

        Try
            lTot = 0

            iCount = pFeatureClass.FeatureCount(Nothing)
            If AccessValidator.ET_ControlLicenseBasic(AccessValidator.ET_GetLicenseKey()) <> True Then
                If iCount < 100 Then
                Else
                    MsgBox(ValvaNor.MsgsApp.ntx(11147))
                    Return False
                End If
            End If

            pFeature = pFeatureCursor.NextFeature()
            If pFeature Is Nothing Then Return False

            pNewPolygon = pFeature.ShapeCopy
            ' The copy goes into the refresh area before any change, so the old outline is redrawn
            ' too.
            pRefresh.Add(pNewPolygon)
            lTot = 1
            If pNewPolygon Is Nothing Then
                Return False
            ElseIf pNewPolygon.IsEmpty Then
                Return False
            End If

            ' Splitting into one polygon per ring lets the squaring routines, which refuse more
            ' than one ring, handle holes and multipart shapes one ring at a time.
            pNewPolygonCollection = GeometryFunctions.ET_PolygonsFromPolygonRings(pNewPolygon)
            lTot = 2
            pNewPolyCollPoly = New Polygon
            For i = 0 To pNewPolygonCollection.GeometryCount - 1
                lTot = 3
                pNewPolygonSnap = pNewPolygonCollection.Geometry(i)

                pTopoOp2 = pNewPolygonSnap
                ' Simplify sets ring orientation, which ET_GetInternalAnglePgSegments depends on
                ' when it tests which side of the boundary a point lies.
                pTopoOp2.IsKnownSimple = False
                pTopoOp2.Simplify()

                lTot = 39
                If bTool = True Then
                    pNewPolygonSnap = ET_ReorderSegmentsClosest(pNewPolygonSnap, pPoint)
                Else
                    pNewPolygonSnap = ET_ReorderSegmentsLongest(pNewPolygonSnap)
                End If
                If pNewPolygonSnap Is Nothing Then Return False
                pSegmentColl = pNewPolygonSnap

                If dAngTol <= 0 Or dAngTol > 45 Then
                    pNewRing = ET_SquarePolygonAnglesAll(pNewPolygonSnap)
                Else
                    pNewRing = ET_SquarePolygonAngles(pNewPolygonSnap, dAngTol)
                End If

                If Not pNewRing Is Nothing Then pNewPolyCollPoly.AddGeometry(pNewRing)
            Next i

            ' All squared rings are combined into one polygon, so a feature's outer rings and
            ' holes end up together again.
            If pNewPolyCollPoly.GeometryCount > 0 Then
                pRefresh.Add(pNewPolyCollPoly)
                pFeature.Shape = pNewPolyCollPoly
                pFeatureCursor.UpdateFeature(pFeature)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Dim mt As MsgBoxResult
            mt = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(19974) & lTot)
            Return False
        End Try

    End Function

    'reorders the segments to start at the one closest to the picked point
    Public Function ET_ReorderSegmentsClosest(ByVal pPg As IPolygon, ByVal pPoint As IPoint) As IPolygon
        Dim pSegColl02 As ISegmentCollection
        Dim pSeg04 As ISegment
        Dim i As Integer
        Dim dmove As Double
        Dim dDist As Integer
        Dim pRingPC4 As IPointCollection
        Dim bg As Boolean
        Dim pSegColl002 As ISegmentCollection
        Dim pRing5 As IRing
        Dim pGeo5 As IGeometryCollection

        Try

            'Geometry check
            'Topological correct polygon

            Dim pTopoOp2 As ITopologicalOperator2
            ' Simplify runs on the polygon passed in, so pPg is changed in place before the
            ' search.
            pTopoOp2 = pPg
            pTopoOp2.IsKnownSimple = False
            pTopoOp2.Simplify()

            'FIND NEAREST SEGMENT TO SELECTED POINT
            pSegColl02 = pPg
            ' This is the distance from the pick to each segment, across all rings of pPg. Strict
            ' < keeps the first of equally near segments. dDist holds the winning index, not a
            ' distance.
            Dim pMinDist As Double = 1.0E+16
            Dim pProx As IProximityOperator = pPoint
            For i = 0 To pSegColl02.SegmentCount - 1
                pSeg04 = pSegColl02.Segment(i)
                dmove = pProx.ReturnDistance(pSeg04)
                If dmove < pMinDist Then
                    pMinDist = dmove
                    dDist = i
                End If
            Next i
            'REORDER SEGMENTS TO START AT NEAREST SEGMENT
            pRingPC4 = New Ring
            pSegColl002 = New Ring
            bg = False

            'segments before the nearest one are put at the end
            For i = 0 To pSegColl02.SegmentCount - 1
                pSeg04 = pSegColl02.Segment(i)
                ' Only each segment's from point is added, so the new ring is made of straight
                ' lines even where the source had arcs. With 5 segments and nearest index 3, the
                ' points come from segments 3, 4, 0, 1, 2.
                If i = dDist Then bg = True

                If bg = True Then
                    pRingPC4.AddPoint(pSeg04.FromPoint)
                Else
                    pSegColl002.AddSegment(pSeg04)
                End If
            Next i
            ' Segments before the nearest one were held back in pSegColl002 and are appended now,
            ' after the later ones.
            If pSegColl002.SegmentCount > 0 Then
                For i = 0 To pSegColl002.SegmentCount - 1
                    pSeg04 = pSegColl002.Segment(i)
                    pRingPC4.AddPoint(pSeg04.FromPoint)
                Next i
            End If

            pRing5 = pRingPC4
            pRing5.Close()

            pGeo5 = New Polygon
            pGeo5.AddGeometry(pRing5)
            ' SimplifyPreserveFromTo corrects the ring while keeping its start point, so the
            ' nearest segment stays first.
            pPg = pGeo5

            'Test for simplicity
            pPg.SimplifyPreserveFromTo()

            Return pPg

        Catch ex As Exception
            Dim mt As MsgBoxResult
            mt = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(20035))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The new ring starts at the start point of the longest segment, so the longest segment becomes
    ''' the first segment. With segments 0 to 4 and longest 2, the start points used are those of 2,
    ''' 3, 4, 0, 1. Only the last ring is kept, which suits the one-ring polygons passed by
    ''' ET_SquarePolygonAnglesRun.
    ''' </summary>
    Public Function ET_ReorderSegmentsLongest(ByVal pPg As IPolygon) As IPolygon
        Dim pTopoOp2 As ITopologicalOperator2
        Dim pGeoColl As IGeometryCollection
        Dim pSegColl01 As ISegmentCollection
        Dim pSeg02 As ISegment
        Dim i As Integer
        Dim k As Integer
        Dim dLength As Double
        Dim dLongest As Double
        Dim dLongestN As Integer
        Dim pPoly As IPolygon
        Dim pSegColl002 As ISegmentCollection
        Dim pRing2 As IRing
        Dim pRingPC2 As IPointCollection
        Dim bg As Boolean
        Dim pGeoColl4 As IGeometryCollection = Nothing

        Try

            'Geometry check
            'Topological correct polygon

            pTopoOp2 = pPg
            pTopoOp2.IsKnownSimple = False
            ' The polygon passed in is simplified in place before any length is measured.
            pTopoOp2.Simplify()

            pGeoColl = pPg

            For k = 0 To pGeoColl.GeometryCount - 1
                pGeoColl4 = New Polygon

                'FIND LONGEST SEGMENT OF THE RING
                pSegColl01 = pGeoColl.Geometry(k)
                ' Reset for each ring. Strict > keeps the earliest of equally long segments, so a
                ' square with 10-unit sides starts at segment 0.
                dLongest = 0.0#

                For i = 0 To pSegColl01.SegmentCount - 1
                    pSeg02 = pSegColl01.Segment(i)
                    dLength = pSeg02.Length
                    If dLength > dLongest Then
                        dLongest = dLength
                        dLongestN = i
                    End If
                Next i

                'REORDER SEGMENTS TO START AT LONGEST SEGMENT
                pRingPC2 = New Ring
                pSegColl002 = New Ring

                bg = False
                For i = 0 To pSegColl01.SegmentCount - 1
                    pSeg02 = pSegColl01.Segment(i)
                    If i = dLongestN Then bg = True

                    If bg = True Then
                        pRingPC2.AddPoint(pSeg02.FromPoint)
                    Else
                        pSegColl002.AddSegment(pSeg02)
                    End If

                Next i
                If pSegColl002.SegmentCount > 0 Then
                    For i = 0 To pSegColl002.SegmentCount - 1
                        pSeg02 = pSegColl002.Segment(i)
                        pRingPC2.AddPoint(pSeg02.FromPoint)
                    Next i
                End If
                pRing2 = pRingPC2
                ' Only from points were added, so arcs become straight lines. Close supplies the
                ' segment back to the first point.
                pRing2.Close()

                pGeoColl4.AddGeometry(pRing2)

            Next k

            pPoly = pGeoColl4
            pPoly.SimplifyPreserveFromTo()
            Return pPoly

        Catch ex As Exception
            Dim mt As MsgBoxResult
            mt = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(20088))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a single-ring polygon so that every kept corner becomes 90 or 270 degrees while the
    ''' segment lengths are kept. It first drops vertices within 45 degrees of straight. It then
    ''' records, for each remaining corner, the squared angle and the length and bearing of the
    ''' following segment. It lays the outline out again from the first segment, passes the chain
    ''' through ET_CorrectCrandall, and turns it into a ring. The ring is rejected if simplifying it
    ''' yields more than one ring.
    ''' </summary>
    Public Function ET_SquarePolygonAnglesAll(ByVal pPolygon As IPolygon) As IRing
        Dim pSegmentColl As ISegmentCollection
        Dim pNewRing As IRing
        Dim pPolygoncheck As IPolygon
        Dim pSegment As ISegment = Nothing
        Dim pSegment2 As ISegment = Nothing
        Dim pFirstSegment As ISegment = Nothing
        Dim pPreviousSegment As ISegment
        Dim pSegmentColl2 As ISegmentCollection
        Dim pPolyline2 As IPolyline
        Dim pRing2 As ISegmentCollection
        Dim pGeoColl8 As IGeometryCollection
        Dim pTopo As ITopologicalOperator2
        Dim pLine As ILine
        Dim pAtt As AppState.etAngle()
        Dim i As Integer
        Dim j As Integer
        Dim Isegct As Integer
        Dim d2last As Integer
        Dim ch As Integer
        Dim n As Integer
        Dim n1 As Integer
        Dim dAngle As Double
        Dim dAng As Double
        Dim dSum As Double
        Dim dSumAng As Double
        Dim dDelta As Double
        Dim dAngleTo As Double
        Dim dBearingTo As Double
        Dim dBear As Double
        Dim dDist As Double
        Dim pX As Double
        Dim pY As Double
        Dim c1 As Double
        Dim dAngleRotate As Double
        Dim lTot As Integer

        Try
            lTot = 1

            Dim pGeoCol As IGeometryCollection = pPolygon
            ' Only one ring is accepted. ET_SquarePolygonAnglesRun splits multi-ring polygons
            ' before calling.
            If pGeoCol.GeometryCount > 1 Then
                Dim mt As MsgBoxResult
                mt = MsgBox(ValvaNor.MsgsApp.ntx(15247))
                Return Nothing
            End If

            lTot = 2
            dSum = 0.0#
            n1 = 0
            n = 0

            If pPolygon.Length > 0.0# Then

                Dim p1 As IPoint = pPolygon.FromPoint
                pX = p1.X
                pY = p1.Y

                'keep only the vertices that make a real corner
                Dim pPhisicalPoints As IPointCollection = New Multipoint

                pSegmentColl = pPolygon
                For i = 0 To pSegmentColl.SegmentCount - 2
                    pSegment = pSegmentColl.Segment(i)
                    pSegment2 = pSegmentColl.Segment(i + 1)

                    dAngle = ET_GetInternalAnglePgSegments(pSegment, pSegment2, pPolygon)
                    If i = 0 Then
                        pPhisicalPoints.AddPoint(pSegment.FromPoint)
                    End If

                    ' A vertex is kept when its inner angle is 45 degrees or more away from 180,
                    ' that is, at or below 135 or at or above 225: 150 is dropped, while 120 and
                    ' 240 are kept. The loop ends at the second-to-last segment, so the corner at
                    ' the ring start is never tested; its point is always kept by the i = 0 case.
                    If Abs(dAngle - 180) >= 45 Then pPhisicalPoints.AddPoint(pSegment.ToPoint)
                Next i

                ' The kept points become a new ring, which is wrapped in a polygon because the
                ' angle function needs a polygon for its side test.
                pNewRing = GeometryHelpers.ET_PolygonsFromPointCollection(pPhisicalPoints)

                pGeoCol = New Polygon
                pGeoCol.AddGeometry(pNewRing)

                pPolygoncheck = pGeoCol

                pSegmentColl = pPolygoncheck
                Isegct = pSegmentColl.SegmentCount
                dSumAng = 0.0#
                d2last = 0
                ' There is one entry per corner between segment i and i + 1, so a ring with Isegct
                ' segments gets Isegct - 1 entries. The corner back to the first segment is
                ' handled after the loop.
                ReDim pAtt(Isegct - 2)
                lTot = 3

                For i = 0 To pSegmentColl.SegmentCount - 2
                    pSegment = pSegmentColl.Segment(i)
                    ' Arcs are replaced by their chords, so bearings and angles are taken along
                    ' straight lines.
                    If TypeOf pSegment Is ICircularArc Then
                        pLine = New Line
                        pLine.PutCoords(pSegment.FromPoint, pSegment.ToPoint)
                        pSegment = pLine
                    End If

                    lTot = 31
                    pSegment2 = pSegmentColl.Segment(i + 1)
                    If TypeOf pSegment2 Is ICircularArc Then
                        pLine = New Line
                        pLine.PutCoords(pSegment2.FromPoint, pSegment2.ToPoint)
                        pSegment2 = pLine
                    End If

                    If i = 0 Then
                        lTot = 34
                        dBear = ComHelper.ET_GetBearingFromLine(pSegment)
                        lTot = 35
                        dDist = pSegment.Length
                        ' The first segment keeps its position and direction and becomes the fixed
                        ' start of the rebuilt outline.
                        pFirstSegment = pSegment
                    End If

                    lTot = 4
                    dAngle = ET_GetInternalAnglePgSegments(pSegment, pSegment2, pPolygoncheck)
                    If dAngle = 360 Then
                        ' A full 360 counts as 0 and so falls in the first branch.
                        dAngle = 0
                    End If

                    lTot = 41
                    ' Every corner is forced to 90 or 270: angles from 0 to 180 inclusive become
                    ' 90, and larger ones become 270. For example, 100 gives 90 and 200 gives 270.
                    If dAngle <= 180 Then
                        dAng = 90
                        ch = 1
                        n1 = n1 + 1
                    ElseIf dAngle > 180 And dAngle < 360 Then
                        dAng = 270
                        ch = 1
                        n1 = n1 + 1
                    End If

                    dBearingTo = ComHelper.ET_GetBearingFromLine(pSegment2)
                    dSum = dSum + dAng
                    dSumAng = dSumAng + dAngle

                    pAtt(d2last).ang = dAng
                    pAtt(d2last).dist = pSegment2.Length
                    pAtt(d2last).ch = ch
                    ' acum is the running total of squared minus measured angles up to this
                    ' corner. After measured corners of 88 and 95 it is (90 + 90) - (88 + 95) =
                    ' -3.
                    pAtt(d2last).acum = dSum - dSumAng
                    ' dir keeps the measured bearing of the following segment. It is used later to
                    ' catch a rebuilt segment that turns the wrong way.
                    pAtt(d2last).dir = dBearingTo
                    d2last = d2last + 1
                Next i

                'closing corner between the last and the first segment
                dAngle = ET_GetInternalAnglePgSegments(pSegment2, pFirstSegment, pPolygoncheck)
                dSumAng = dSumAng + dAngle
                If dAngle <= 135 Then
                    dAng = 90
                    ch = 1
                    n1 = n1 + 1
                ElseIf dAngle > 215 And dAngle < 360 Then
                    dAng = 270
                    ch = 1
                    n1 = n1 + 1
                End If
                dSum = dSum + dAng

            Else
                Dim mt As MsgBoxResult
                mt = MsgBox(ValvaNor.MsgsApp.ntx(20141))
                Return Nothing
            End If

            lTot = 5
            If n = 0 Then
                c1 = 0
            Else
                c1 = (dSum - dSumAng) / n
            End If

            dAngleRotate = c1
            lTot = 6
            dSum = 0.0#

            'rebuild the shape from the first segment with the squared angles
            pSegmentColl2 = New Polyline
            ' The rebuild starts from the first segment as it is. Each next segment is laid from
            ' the previous segment's end, using the stored angle and the measured length.
            pSegmentColl2.AddSegment(pFirstSegment)
            pPreviousSegment = pFirstSegment
            dDelta = 0.0#

            lTot = 61
            For j = 0 To UBound(pAtt)
                lTot = 62
                ch = pAtt(j).ch
                dAngleTo = pAtt(j).acum
                dBearingTo = pAtt(j).dir

                lTot = 63
                If ch = 0 Then
                    dAngle = pAtt(j).ang
                    If dAngle > dAngleTo - dDelta Then
                        dAngle = dAngle - (dAngleTo - dDelta)
                        dDelta = dDelta + (dAngleTo - dDelta)
                    End If
                    dAngleRotate = c1 - dDelta
                Else
                    dAngle = pAtt(j).ang
                End If

                lTot = 68
                ' ET_SegmentFromAngleDistance receives 360 minus the stored angle, so an entry of
                ' 90 is passed as 270.
                pSegment2 = CogoTools.ET_SegmentFromAngleDistance(pPreviousSegment, 360 - dAngle, pAtt(j).dist)
                ' IEEERemainder brings the bearing difference into the range -180 to 180, so
                ' bearings 350 and 10 differ by 20, not 340. A rebuilt segment more than 80
                ' degrees off the measured bearing is replaced by one along that bearing with the
                ' same length.
                If Abs(IEEERemainder(dBearingTo - ComHelper.ET_GetBearingFromLine(pSegment2), 360)) > 80 Then
                    pSegment2 = CogoTools.GetSegmentFromBearingAndDistance(pPreviousSegment.ToPoint.X, pPreviousSegment.ToPoint.Y, dBearingTo, pAtt(j).dist)
                End If

                lTot = 69
                pSegmentColl2.AddSegment(pSegment2)
                pPreviousSegment = pSegment2
                dSum = dSum + dAngle
            Next j

            lTot = 7
            If pSegmentColl2 Is Nothing Then
                Return Nothing
            End If

            ' The open chain of segments goes through ET_CorrectCrandall before it is copied into
            ' a ring.
            pPolyline2 = CogoTools.ET_CorrectCrandall(pSegmentColl2)

            'ADD SEGMENTS TO THE NEW RING
            pSegmentColl = pPolyline2
            pRing2 = New Ring
            For j = 0 To pSegmentColl.SegmentCount - 1
                pSegment = pSegmentColl.Segment(j)
                pRing2.AddSegment(pSegment)
            Next j

            'SIMPLIFY GEOMETRY
            pGeoColl8 = New Polygon
            pGeoColl8.AddGeometry(pRing2)
            pTopo = pGeoColl8
            pTopo.IsKnownSimple = False
            pTopo.Simplify()

            'test if successful
            If pGeoColl8.GeometryCount > 1 Then
                ' More than one ring after Simplify means the rebuilt outline crosses itself, so
                ' the result is rejected with a message.
                Dim mt As MsgBoxResult
                mt = MsgBox(ValvaNor.MsgsApp.ntx(20168))
                Return Nothing
            End If

            Return pRing2

        Catch ex As Exception
            MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(20358) & lTot)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works like ET_SquarePolygonAnglesAll, except that only corners within dAngTol of 0, 90, 180
    ''' or 270 are snapped to that value. Corners already at one of those values, corners near 360,
    ''' and corners outside every band keep their measured angle. Vertices within dAngTol of
    ''' straight are dropped first. When no corner needs snapping, the unchanged clone of the input
    ''' ring is returned. Otherwise the drift from snapping is taken up at the irregular corners
    ''' during the rebuild.
    ''' </summary>
    Public Function ET_SquarePolygonAngles(ByVal pPolygon As IPolygon, ByVal dAngTol As Double) As IRing
        Dim pSegmentColl As ISegmentCollection
        Dim pNewRing As IRing
        Dim pPolygoncheck As IPolygon
        Dim pSegment As ISegment = Nothing
        Dim pSegment2 As ISegment = Nothing
        Dim pFirstSegment As ISegment = Nothing
        Dim pPreviousSegment As ISegment
        Dim pSegmentColl2 As ISegmentCollection
        Dim pPolyline2 As IPolyline
        Dim pRing2 As ISegmentCollection
        Dim pGeoColl8 As IGeometryCollection
        Dim pTopo As ITopologicalOperator2
        Dim pLine As ILine
        Dim pAtt As AppState.etAngle()
        Dim i As Integer
        Dim j As Integer
        Dim Isegct As Integer
        Dim d2last As Integer
        Dim ch As Integer
        Dim n1 As Integer
        Dim nKept As Integer
        Dim Rlast As Integer
        Dim dAngle As Double
        Dim dAngRound As Double
        Dim dAng As Double
        Dim dSum As Double
        Dim dSumAng As Double
        Dim dDelta As Double
        Dim dAngleTo As Double
        Dim dBearingTo As Double
        Dim dBear As Double
        Dim dDist As Double
        Dim pX As Double
        Dim pY As Double
        Dim dAngleRotate As Double
        Dim lTot As Integer

        Try
            lTot = 1

            Dim pGeoCol As IGeometryCollection = pPolygon
            'keep a copy of the original ring
            Dim pC As IClone = pGeoCol.Geometry(0)
            ' The clone is taken before the ring check, so an unchanged ring can be returned when
            ' nothing needs squaring.
            Dim pOriginalRing As IRing = pC.Clone
            If pGeoCol.GeometryCount > 1 Then
                MsgBox(ValvaNor.MsgsApp.ntx(15247))
                Return Nothing
            End If

            lTot = 2

            If pPolygon.Length > 0.0# Then

                Dim p1 As IPoint = pPolygon.FromPoint
                pX = p1.X
                pY = p1.Y

                'keep only the vertices that make a real corner
                Dim pPhisicalPoints As IPointCollection = New Multipoint

                pSegmentColl = pPolygon
                For i = 0 To pSegmentColl.SegmentCount - 2
                    pSegment = pSegmentColl.Segment(i)
                    pSegment2 = pSegmentColl.Segment(i + 1)

                    dAngle = ET_GetInternalAnglePgSegments(pSegment, pSegment2, pPolygon)
                    If i = 0 Then
                        pPhisicalPoints.AddPoint(pSegment.FromPoint)
                    End If

                    ' Vertices within dAngTol of straight are dropped. With dAngTol 10, a corner
                    ' of 175 is dropped and one of 165 is kept.
                    If Abs(dAngle - 180) < dAngTol Then
                    Else
                        pPhisicalPoints.AddPoint(pSegment.ToPoint)
                    End If
                Next i

                pNewRing = GeometryHelpers.ET_PolygonsFromPointCollection(pPhisicalPoints)

                pGeoCol = New Polygon
                pGeoCol.AddGeometry(pNewRing)

                pPolygoncheck = pGeoCol

                pSegmentColl = pPolygoncheck
                Isegct = pSegmentColl.SegmentCount
                dSumAng = 0
                dSum = 0
                n1 = 0
                nKept = 0
                d2last = 0
                ReDim pAtt(Isegct - 2)
                lTot = 3

                For i = 0 To pSegmentColl.SegmentCount - 2
                    pSegment = pSegmentColl.Segment(i)
                    If TypeOf pSegment Is ICircularArc Then
                        pLine = New Line
                        pLine.PutCoords(pSegment.FromPoint, pSegment.ToPoint)
                        pSegment = pLine
                    End If

                    lTot = 31
                    pSegment2 = pSegmentColl.Segment(i + 1)
                    If TypeOf pSegment2 Is ICircularArc Then
                        pLine = New Line
                        pLine.PutCoords(pSegment2.FromPoint, pSegment2.ToPoint)
                        pSegment2 = pLine
                    End If

                    If i = 0 Then
                        lTot = 34
                        dBear = ComHelper.ET_GetBearingFromLine(pSegment)
                        lTot = 35
                        dDist = pSegment.Length
                        pFirstSegment = pSegment
                    End If

                    lTot = 4
                    dAngle = ET_GetInternalAnglePgSegments(pSegment, pSegment2, pPolygoncheck)
                    ' Rounding to whole degrees lets corners within half a degree of 0, 90, 180 or
                    ' 270 be kept as they are without counting as a change.
                    dAngRound = Math.Round(dAngle, 0)
                    If dAngRound = 360 Then
                        dAngRound = 0
                    End If

                    lTot = 41
                    ' The order of tests matters: exact values first, then near 0, then near 360
                    ' (kept as is), then near 90, 180 and 270, and anything left stays irregular.
                    ' With dAngTol 5, 88 becomes 90 (ch 1, counted in n1), 358 stays 358 (ch 0),
                    ' and 120 stays 120 (ch 0).
                    If dAngRound = 0 Or dAngRound = 90 Or dAngRound = 180 Or dAngRound = 270 Then
                        dAng = dAngRound
                        ch = 1
                        nKept = nKept + 1
                        Rlast = d2last
                    ElseIf dAngle < dAngTol Then
                        dAng = 0
                        ch = 1
                        n1 = n1 + 1
                    ElseIf dAngle + dAngTol > 360 Then
                        dAng = dAngle
                        ch = 0
                        nKept = nKept + 1
                        Rlast = d2last
                    ElseIf Abs(dAngle - 90) < dAngTol Then
                        dAng = 90
                        ch = 1
                        n1 = n1 + 1
                    ElseIf Abs(dAngle - 180) < dAngTol Then
                        dAng = 180
                        ch = 1
                        n1 = n1 + 1
                    ElseIf Abs(dAngle - 270) < dAngTol Then
                        dAng = 270
                        ch = 1
                        n1 = n1 + 1
                    Else
                        'irregular angle, kept as it is
                        dAng = dAngle
                        ch = 0
                        nKept = nKept + 1
                        Rlast = d2last
                    End If

                    dBearingTo = ComHelper.ET_GetBearingFromLine(pSegment2)
                    dSum = dSum + dAng
                    dSumAng = dSumAng + dAngle

                    pAtt(d2last).ang = dAng
                    pAtt(d2last).dist = pSegment2.Length
                    pAtt(d2last).ch = ch
                    ' acum is the running squared-minus-measured difference. After 88 is snapped
                    ' to 90 and followed by an irregular 120, it is 2.
                    pAtt(d2last).acum = dSum - dSumAng
                    pAtt(d2last).dir = dBearingTo
                    d2last = d2last + 1
                Next i

                'closing corner between the last and the first segment
                dAngle = ET_GetInternalAnglePgSegments(pSegment2, pFirstSegment, pPolygoncheck)
                dAngRound = Math.Round(dAngle, 0)
                dSumAng = dSumAng + dAngle
                If dAngRound = 0 Or dAngRound = 90 Or dAngRound = 180 Or dAngRound = 270 Then
                    dAng = dAngRound
                    ch = 1
                    nKept = nKept + 1
                    Rlast = d2last
                ElseIf dAngle < dAngTol Then
                    dAng = 0
                    ch = 1
                    n1 = n1 + 1
                ElseIf Abs(dAngle - 90) < dAngTol Then
                    dAng = 90
                    ch = 1
                    n1 = n1 + 1
                ElseIf Abs(dAngle - 180) < dAngTol Then
                    dAng = 180
                    ch = 1
                    n1 = n1 + 1
                ElseIf Abs(dAngle - 270) < dAngTol Then
                    dAng = 270
                    ch = 1
                    n1 = n1 + 1
                Else
                    nKept = nKept + 1
                    dAng = dAngle
                    ch = 0
                End If
                dSum = dSum + dAng

            Else
                Dim mt As MsgBoxResult
                mt = MsgBox(ValvaNor.MsgsApp.ntx(20141))
                Return Nothing
            End If

            'nothing to square
            If n1 = 0 Then
                ' n1 counts snapped corners. With none, the clone of the input ring is returned,
                ' so its arcs and the near-straight vertices dropped above are kept.
                Return pOriginalRing
            End If

            lTot = 5
            dAngleRotate = dSum - dSumAng

            'rebuild the shape from the first segment with the squared angles
            pSegmentColl2 = New Polyline
            pSegmentColl2.AddSegment(pFirstSegment)
            pPreviousSegment = pFirstSegment
            dDelta = 0.0#

            For j = 0 To UBound(pAtt)
                ch = pAtt(j).ch
                dAngleTo = pAtt(j).acum
                dBearingTo = pAtt(j).dir

                If ch = 0 Then
                    dAngle = pAtt(j).ang
                    ' At an irregular corner, the drift not yet taken up (acum - dDelta) is
                    ' subtracted from its angle when the angle is larger than that drift. Example:
                    ' 88 snapped to 90 and then an irregular 120 with acum 2 gives a corner laid
                    ' out at 118, and dDelta becomes 2. Later irregular corners then take up only
                    ' drift added after this point.
                    If dAngle > dAngleTo - dDelta Then
                        dAngle = dAngle - (dAngleTo - dDelta)
                        dDelta = dDelta + (dAngleTo - dDelta)
                    End If
                Else
                    dAngle = pAtt(j).ang
                End If

                pSegment2 = CogoTools.ET_SegmentFromAngleDistance(pPreviousSegment, 360 - dAngle, pAtt(j).dist)
                ' Same wrong-turn guard as in ET_SquarePolygonAnglesAll, but the limit is dAngTol
                ' instead of 80 degrees.
                If Abs(IEEERemainder(dBearingTo - ComHelper.ET_GetBearingFromLine(pSegment2), 360)) > dAngTol Then
                    pSegment2 = CogoTools.GetSegmentFromBearingAndDistance(pPreviousSegment.ToPoint.X, pPreviousSegment.ToPoint.Y, dBearingTo, pAtt(j).dist)
                End If

                pSegmentColl2.AddSegment(pSegment2)
                pPreviousSegment = pSegment2
                dSum = dSum + dAngle
            Next j

            If pSegmentColl2 Is Nothing Then
                Return Nothing
            End If

            ' The chain goes through ET_CorrectCrandall and is then copied segment by segment into
            ' a ring.
            pPolyline2 = CogoTools.ET_CorrectCrandall(pSegmentColl2)

            'ADD SEGMENTS TO THE NEW RING
            pSegmentColl = pPolyline2
            pRing2 = New Ring
            For j = 0 To pSegmentColl.SegmentCount - 1
                pSegment = pSegmentColl.Segment(j)
                pRing2.AddSegment(pSegment)
            Next j

            'SIMPLIFY GEOMETRY
            pGeoColl8 = New Polygon
            pGeoColl8.AddGeometry(pRing2)
            pTopo = pGeoColl8
            pTopo.IsKnownSimple = False
            pTopo.Simplify()

            'test if successful
            If pGeoColl8.GeometryCount > 1 Then
                ' More than one ring after Simplify means the outline crosses itself, so Nothing
                ' is returned and the caller drops this ring.
                Dim mt As MsgBoxResult
                mt = MsgBox(ValvaNor.MsgsApp.ntx(20168))
                Return Nothing
            Else
                Return pRing2
            End If

        Catch ex As Exception
            Dim mt As MsgBoxResult
            mt = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(20419) & lTot)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the corner angle at the vertex shared by pS0's end and pS1's start, measured on the
    ''' polygon's inside. p1x lies 95 % along pS0, next to the shared vertex. p2x lies 5 % along
    ''' pS1, next to the shared vertex. The midpoint of the line p1x-p2x is tested against the boundary.
    ''' </summary>
    Public Function ET_GetInternalAnglePgSegments(ByVal pS0 As ILine, ByVal pS1 As ILine, ByVal pPg As IPolygon) As Double
        'returns the inside angle between two connected segments
        'a line is drawn between points near the common vertex on both segments
        'the side of the polygon boundary on which its midpoint lies decides
        'whether the angle or its complement to a full circle is returned
        Dim dAng As Double

        Try
            Dim pPl As IPolyline
            Dim lTot2 As Long

            pPl = New Polyline
            pPl.FromPoint = pS0.FromPoint
            pPl.ToPoint = pS0.ToPoint

            Dim pPl180 As IPolyline = New Polyline
            pPl180.FromPoint = pS1.FromPoint
            pPl180.ToPoint = pS1.ToPoint

            Dim pMidPl As IPolyline

            Dim p1x As IPoint = New Point
            Dim p2x As IPoint = New Point
            ' With True, 0.95 and 0.05 are fractions of each segment's length, so both points sit
            ' near the shared vertex. For 20-unit segments they are 1 unit from it.
            pPl.QueryPoint(esriSegmentExtension.esriNoExtension, 0.95, True, p1x)
            pPl180.QueryPoint(esriSegmentExtension.esriNoExtension, 0.05, True, p2x)

            pMidPl = New Polyline
            pMidPl.FromPoint = p1x
            pMidPl.ToPoint = p2x

            'get midpoint of midpoint line
            Dim pMPult As IPoint = New Point
            pMidPl.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pMPult)

            'get result from midpoint and polygon boundary
            Dim pTopoOpEx As ITopologicalOperator2 = pPg
            ' The boundary is the polygon's outline as a polyline, and the midpoint is located
            ' against it.
            Dim pMPTopL As IPolyline = pTopoOpEx.Boundary
            Dim pPointM As IPoint = New Point
            Dim distance0 As Double
            Dim distance1 As Double
            Dim bOnPoint As Boolean       'True:- point on the right side of the boundary

            ' distance1 is the midpoint's distance from the boundary, and bOnPoint is its
            ' right-side flag. A simplified polygon keeps its inside on the right of its boundary,
            ' so True means the midpoint is inside.
            pMPTopL.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pMPult, True, pPointM, distance0, distance1, bOnPoint)

            'convert points to vertices so the angle finding functions can be used
            Dim e0 As New RenveTia.etVertex
            Dim e1 As New RenveTia.etVertex
            Dim e2 As New RenveTia.etVertex
            ' e0 holds the shared vertex, e1 the far end of pS0, and e2 the far end of pS1.
            ' ET_Angle3Points measures the angle between them.
            e0.X = pS0.ToPoint.X : e0.Y = pS0.ToPoint.Y
            e1.X = pS0.FromPoint.X : e1.Y = pS0.FromPoint.Y
            e2.X = pS1.ToPoint.X : e2.Y = pS1.ToPoint.Y
            lTot2 = 5
            dAng = GeometryFunctions.ET_Angle3Points(e0, e1, e2)

            'midpoint lying on the boundary
            If distance1 = 0 Then
                ' A midpoint on the boundary means the segments run straight on, so 180 is used.
                ' It survives the flip below because 360 - 180 is 180.
                dAng = 180
            End If

            If Not bOnPoint Then
                ' A midpoint outside the polygon marks a reflex corner, so the complement is
                ' returned: 90 from ET_Angle3Points becomes 270.
                dAng = 360 - dAng
            End If

            ET_GetInternalAnglePgSegments = dAng

        Catch ex As Exception
            Dim msgResult As MsgBoxResult
            msgResult = MsgBox(Err.Description & ValvaNor.MsgsApp.ntx(20474))
            Return 0
        End Try
    End Function

#End Region

End Module
End Namespace
