' Breaks line and polygon feature classes into their shared topology edges and rewrites the
' features from those pieces. ET_GetTopoGraph builds the host editor's topology graph over one or
' two feature classes. For lines, ET_GetTopoDics turns that graph into edge dictionaries, and
' ET_TopoGetCleanPl uses them to rewrite the lines. For polygons, ET_GetPolygonEdges gathers edge
' bags per FID, ET_PolygonsFromEdges turns them into polygons, and ET_TopoGetCleanPg writes those
' back. Dictionaries are keyed by parent FID or by a 1-based edge number in enumeration order.
' Each long step shows a cancellable progress dialog, reports errors in a message box and signals
' failure or cancellation with False or Nothing.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Framework

Namespace GeometryTools
Module TopologyTools

    ''' <summary>
    ''' Returns the host topology extension's graph built over pEnv with cluster tolerance dFuzzy,
    ''' holding pFC1 and, when given, pFC2; returns Nothing if the extension is not found or any
    ''' call throws, after showing a message box.
    ''' </summary>
    Public Function ET_GetTopoGraph(ByVal pFC1 As IFeatureClass, _
                                          ByVal pFC2 As IFeatureClass, _
                                          ByVal pEnv As IEnvelope, _
                                          ByVal dFuzzy As Double) As ITopologyGraph
        Try
            Dim pApp As IApplication
            Dim pUID As UID
            Dim pTopoExt As ITopologyExtension
            Dim pMapTopo2 As IMapTopology2
            Dim pFLyr1 As IFeatureLayer, pFLyr2 As IFeatureLayer
            Dim pTopoGraph As ITopologyGraph

            pApp = AppState.hostApplication
            pUID = New UID
            pUID.Value = "esriEditorExt.TopologyExtension"

            pTopoExt = pApp.FindExtensionByCLSID(pUID)
            If pTopoExt Is Nothing Then Return Nothing

            pMapTopo2 = pTopoExt.MapTopology
            ' Clears classes left from an earlier call, so only the classes added below take part
            ' in the graph.
            pMapTopo2.ClearClasses()

            ' The map topology is fed through AddLayer, so each feature class is wrapped in a new
            ' feature layer first.
            pFLyr1 = New FeatureLayer
            pFLyr2 = New FeatureLayer

            pFLyr1.FeatureClass = pFC1
            pMapTopo2.AddLayer(pFLyr1)

            ' Runs at most once: the Exit Do makes this loop a conditional that adds the second
            ' class only when pFC2 is not Nothing.
            Do While Not (pFC2 Is Nothing)
                pFLyr2.FeatureClass = pFC2
                pMapTopo2.AddLayer(pFLyr2)
                Exit Do
            Loop

            ' The tolerance is set before the cache is read and built, so the Build below clusters
            ' with dFuzzy.
            pMapTopo2.ClusterTolerance = dFuzzy

            pTopoGraph = pMapTopo2.Cache
            ' Only the extent pEnv is built; features outside it contribute no edges.
            pTopoGraph.Build(pEnv, False)

            Return pTopoGraph
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(11796), MsgBoxStyle.OkOnly)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Walks the edges of pTopoGraph and fills three caller-owned dictionaries: plDic maps edge
    ''' number to edge polyline, idDic maps the FID of each edge's first parent to the delimited
    ''' list of its edge numbers, and dupDic does the same for second and later parents. idDic and
    ''' plDic must already exist; dupDic may be Nothing. Returns False on an empty graph, cancel or
    ''' error.
    ''' </summary>
    Public Function ET_GetTopoDics(ByVal pTopoGraph As ITopologyGraph, _
                                          ByRef idDic As Dictionary(Of Integer, String), _
                                          ByRef plDic As Dictionary(Of Integer, IPolyline), _
                                          ByRef dupDic As Dictionary(Of Integer, String)) As Boolean
        Dim b As Boolean
        Dim pProgressDlg As IProgressDialog2 = Nothing, pStepProg As IStepProgressor = Nothing, pTrackCancel As ITrackCancel = Nothing
        Try
            Dim pTopoEdge As ITopologyEdge
            Dim pEnumTopoEdge As IEnumTopologyEdge
            Dim pPolyline As IPolyline

            Dim pETopoParent As IEnumTopologyParent, ptopoParent As esriTopologyParent
            Dim pFcNew As IFeatureClass, nFidNew As Integer

            Dim nEdgeID As Integer, nPolygons As Integer
            Dim i As Integer

            pEnumTopoEdge = pTopoGraph.Edges
            ' The count is of edges; it drives both the empty-graph exit and the progress range.
            nPolygons = pEnumTopoEdge.Count
            pTopoEdge = pEnumTopoEdge.Next

            If nPolygons = 0 Then
                MsgBox("没有要处理的多边形。", MsgBoxStyle.OkOnly)
                Return False
            End If

            b = ComHelper.ET_GisCmdProgInitialize(pProgressDlg, pStepProg, pTrackCancel, nPolygons, 1, _
            EmbeddedResources.GetString(11389), "初始化边与多边形联系表...", True)

            ' Edge numbers start at 1 and advance for every edge, skipped empty ones included, so
            ' plDic keys can have gaps; e.g. if edge 2 is empty, plDic holds keys 1 and 3 only.
            nEdgeID = 1
            Do While Not pTopoEdge Is Nothing
                pStepProg.Message = nEdgeID & "/" & nPolygons & "..."

                ' Cancellation is checked before the current edge is handled; b stays False, so
                ' the function returns False after the loop.
                b = pTrackCancel.Continue
                pStepProg.Step()

                If b <> True Then
                    Exit Do
                End If

                pPolyline = pTopoEdge.Geometry
                pETopoParent = pTopoEdge.Parents
                ' Empty or zero-length edges go into no dictionary, so ET_TopoGetCleanPl never
                ' inserts them.
                If pPolyline.IsEmpty Or pPolyline.Length = 0 Then
                Else
                    plDic.Add(nEdgeID, pPolyline)
                    ' Only the first parent counts as the edge's owner in idDic; for an edge
                    ' shared by FIDs 5 and 9, idDic(5) and dupDic(9) both get its number.
                    For i = 1 To pETopoParent.Count
                        ptopoParent = pETopoParent.Next
                        pFcNew = ptopoParent.m_pFC
                        nFidNew = ptopoParent.m_FID
                        If i = 1 Then
                            If idDic.ContainsKey(nFidNew) = True Then
                                ' Appends with the resource 11997 separator; ET_TopoGetCleanPl
                                ' splits on the same resource, so the two must stay equal.
                                idDic.Item(nFidNew) = idDic.Item(nFidNew) & EmbeddedResources.GetString(11997) & nEdgeID.ToString
                            Else
                                idDic.Add(nFidNew, nEdgeID.ToString)
                            End If
                        Else
                            ' When dupDic is Nothing the second and later parents are not recorded
                            ' anywhere.
                            If IsNothing(dupDic) = True Then
                            Else
                                If dupDic.ContainsKey(nFidNew) = True Then
                                    dupDic.Item(nFidNew) = dupDic.Item(nFidNew) & EmbeddedResources.GetString(11997) & nEdgeID.ToString
                                Else
                                    dupDic.Add(nFidNew, nEdgeID.ToString)
                                End If
                            End If
                        End If
                    Next i
                End If
                nEdgeID = nEdgeID + 1
                pTopoEdge = pEnumTopoEdge.Next
            Loop

            If b = False Then
                Return False
            Else

                Return True
            End If

        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(12000))
            Return False
        Finally
            ' Runs on every exit, including the early empty-graph return, where the progress
            ' objects are still Nothing.
            b = ComHelper.ET_GisCmdProgFinish(pProgressDlg, pStepProg, pTrackCancel)
        End Try
    End Function


    ''' <summary>
    ''' Replaces each feature whose OID is in idDic by one new feature per listed edge found in
    ''' plDic, passing the original feature and updateDic to ET_InsertFeature with each edge, then
    ''' deletes the original. Returns True when the pass completes; False on an empty class, cancel
    ''' or error.
    ''' </summary>
    Public Function ET_TopoGetCleanPl(ByVal pInFeatureClass As IFeatureClass, _
                                      ByVal idDic As Dictionary(Of Integer, String), _
                                      ByVal plDic As Dictionary(Of Integer, IPolyline), _
                                      ByVal updateDic As Dictionary(Of String, AppState.attRulesX)) As Boolean

        ET_TopoGetCleanPl = False

        Dim bFound As Boolean, pStringArray As String(), idString As String, pPolyline As IPolyline
        Dim bOK As Boolean, nFieldID As Integer, nFeatures As Integer, nID As Integer, nIndex As Integer, nItem As Integer
        Dim pGeoDataset As IGeoDataset, pSpatialReference As ISpatialReference
        Dim pProgDialog2 As IProgressDialog2 = Nothing, pStepProgressor As IStepProgressor = Nothing, pTrackCancel As ITrackCancel = Nothing

        Dim pCursor As IFeatureCursor = Nothing, pBuff As IFeatureBuffer = Nothing
        Dim pinCursor As IFeatureCursor = Nothing

        Try
            Dim pFeature As IFeature

            pGeoDataset = pInFeatureClass
            pSpatialReference = pGeoDataset.SpatialReference

            nFeatures = pInFeatureClass.FeatureCount(Nothing)
            If nFeatures = 0 Then
                MsgBox("没有要处理的线。", MsgBoxStyle.OkOnly)
                Exit Function
            End If

            bOK = ComHelper.ET_GisCmdProgInitialize(pProgDialog2, pStepProgressor, pTrackCancel, nFeatures, 1, _
                                   EmbeddedResources.GetString(11389), "清理拓扑多边形...Polyline", True)

            ' Non-recycling search cursor, so each NextFeature yields its own feature object.
            pCursor = pInFeatureClass.Search(Nothing, False)
            pFeature = pCursor.NextFeature

            ' One buffered insert cursor and one feature buffer are shared by every
            ' ET_InsertFeature call and released in Finally.
            pinCursor = pInFeatureClass.Insert(True)
            pBuff = pInFeatureClass.CreateFeatureBuffer

            nIndex = 0
            nID = 1
            Do While Not pFeature Is Nothing
                pStepProgressor.Message = nIndex & "/" & nFeatures & "..."

                bOK = pTrackCancel.Continue
                pStepProgressor.Step()
                If bOK <> True Then
                    Exit Do
                End If

                ' Features with no shape, an empty shape or an OID absent from idDic are left
                ' unchanged.
                If Not (pFeature.Shape Is Nothing) Then
                    pPolyline = pFeature.Shape
                    If pPolyline.IsEmpty Then
                    Else
                        nFieldID = pFeature.OID
                        ' Single-pass loop used as a block that Exit Do can leave early; nID only
                        ' marks the step reached and is never reported.
                        Do While True
                            nID = 11
                            If idDic.ContainsKey(nFieldID) <> True Then Exit Do

                            nID = 12
                            idString = idDic.Item(nFieldID)
                            ' Splits the list built by ET_GetTopoDics; e.g. edges 3 and 7 joined
                            ' by the separator give two items, 3 and 7.
                            pStringArray = Split(idString, EmbeddedResources.GetString(11997))

                            nID = 13
                            For nItem = 0 To UBound(pStringArray)
                                Do While True
                                    nID = 14
                                    ' Edge numbers not in plDic are skipped; CInt throws on a
                                    ' non-numeric item, which ends the whole run through the
                                    ' Catch.
                                    If plDic.ContainsKey(CInt(pStringArray(nItem))) <> True Then Exit Do

                                    nID = 15
                                    pPolyline = plDic.Item(CInt(pStringArray(nItem)))

                                    nID = 16
                                    bFound = GeometryEditTools.ET_InsertFeature(pinCursor, pBuff, pFeature, pPolyline, updateDic)

                                    Exit Do
                                Loop
                            Next nItem

                            ' The original is deleted even when none of its edges was in plDic, so
                            ' such a feature is removed with nothing inserted.
                            pFeature.Delete()

                            Exit Do
                        Loop
                    End If
                End If
                pFeature = pCursor.NextFeature
                nIndex = nIndex + 1
            Loop

            If bOK <> True Then
                ET_TopoGetCleanPl = False
                Exit Function
            End If

            ET_TopoGetCleanPl = True

        Catch
            MsgBox(Err.Description & "清理拓扑多边形错误...", MsgBoxStyle.OkOnly)
            ET_TopoGetCleanPl = False
        Finally
            ' Releases the COM buffer and cursors on every exit path, including the Exit Function
            ' branches.
            ComHelper.ET_ReleaseObject(pBuff)
            ComHelper.ET_ReleaseObject(pinCursor)
            ComHelper.ET_ReleaseObject(pCursor)

            bOK = ComHelper.ET_GisCmdProgFinish(pProgDialog2, pStepProgressor, pTrackCancel)
        End Try
    End Function


    ''' <summary>
    ''' Builds, for each parent FID beside at least one edge, a GeometryBag of the edge polylines on
    ''' its left or right side; ET_PolygonsFromEdges rebuilds polygons from the result. Returns
    ''' Nothing on an empty graph, cancel or error.
    ''' </summary>
    Public Function ET_GetPolygonEdges(ByVal pTopoGraph As ITopologyGraph) As Dictionary(Of Integer, IGeometryCollection)
        Dim b As Boolean
        Dim pProgressDlg As IProgressDialog2 = Nothing, pStepProg As IStepProgressor = Nothing, pTrackCancel As ITrackCancel = Nothing
        Try
            Dim pGeometryBag As IGeometryCollection
            Dim pFeatureClass As IFeatureClass

            Dim dicPgEdge As New Dictionary(Of Integer, IGeometryCollection)
            Dim pTopoEdge As ITopologyEdge
            Dim pEnumTopoEdge As IEnumTopologyEdge
            Dim pPolyline As IPolyline

            Dim pETopoParent As IEnumTopologyParent, triRight As IEnumTopologyParent
            Dim ptopoParent As esriTopologyParent

            Dim lstInternal As List(Of Integer)
            Dim nEdgeID As Integer, nItem As Integer, nPolygons As Integer
            Dim nMaxParents As Integer, nRightParents As Integer

            ' Edge numbers already added per FID; it keeps a polygon lying on both sides of an
            ' edge from getting that polyline twice, e.g. edge 4 with FID 2 on the left and right
            ' enters FID 2's bag once.
            Dim dEdgePgs As New Dictionary(Of Integer, List(Of Integer))

            pEnumTopoEdge = pTopoGraph.Edges
            nPolygons = pEnumTopoEdge.Count
            pTopoEdge = pEnumTopoEdge.Next
            If nPolygons = 0 Then
                MsgBox("没有要处理的多边形。", MsgBoxStyle.OkOnly)
                Return Nothing
            End If

            b = ComHelper.ET_GisCmdProgInitialize(pProgressDlg, pStepProg, pTrackCancel, nPolygons, 1, _
            EmbeddedResources.GetString(11499), "提取多边形的边...", True)

            nEdgeID = 1
            Do While Not pTopoEdge Is Nothing
                pStepProg.Message = nEdgeID & "/" & nPolygons & "..."

                b = pTrackCancel.Continue
                pStepProg.Step()

                If b <> True Then
                    Exit Do
                End If

                pPolyline = pTopoEdge.Geometry
                pETopoParent = pTopoEdge.LeftParents(False)

                nMaxParents = pETopoParent.Count
                ' The multi-parent and single-parent branches do the same work; the single branch
                ' reads just one parent with Next.
                If nMaxParents > 1 Then
                    pETopoParent.Reset()
                    For nItem = 1 To pETopoParent.Count
                        ptopoParent = pETopoParent.Next
                        pFeatureClass = ptopoParent.m_pFC
                        ' Parents without a feature class are skipped; keys are FIDs alone, so
                        ' equal FIDs from two input classes share one entry.
                        If Not (pFeatureClass Is Nothing) Then
                            If dicPgEdge.ContainsKey(ptopoParent.m_FID) <> True Then
                                lstInternal = New List(Of Integer)
                                lstInternal.Add(nEdgeID)
                                dEdgePgs.Add(ptopoParent.m_FID, lstInternal)

                                pGeometryBag = New GeometryBag
                                pGeometryBag.AddGeometry(pPolyline)
                                dicPgEdge.Add(ptopoParent.m_FID, pGeometryBag)
                            Else
                                lstInternal = dEdgePgs.Item(ptopoParent.m_FID)
                                ' The edge enters the bag only the first time this FID meets it,
                                ' keeping dEdgePgs and the bag in step.
                                If lstInternal.Contains(nEdgeID) = False Then
                                    lstInternal.Add(nEdgeID)
                                    dEdgePgs.Item(ptopoParent.m_FID) = lstInternal

                                    pGeometryBag = dicPgEdge.Item(ptopoParent.m_FID)
                                    pGeometryBag.AddGeometry(pPolyline)
                                    dicPgEdge.Item(ptopoParent.m_FID) = pGeometryBag
                                End If
                            End If
                        End If
                    Next nItem
                Else
                    ptopoParent = pETopoParent.Next
                    pFeatureClass = ptopoParent.m_pFC
                    If Not (pFeatureClass Is Nothing) Then
                        If dicPgEdge.ContainsKey(ptopoParent.m_FID) <> True Then
                            lstInternal = New List(Of Integer)
                            lstInternal.Add(nEdgeID)
                            dEdgePgs.Add(ptopoParent.m_FID, lstInternal)

                            pGeometryBag = New GeometryBag
                            pGeometryBag.AddGeometry(pPolyline)
                            dicPgEdge.Add(ptopoParent.m_FID, pGeometryBag)
                        Else
                            lstInternal = dEdgePgs.Item(ptopoParent.m_FID)
                            If lstInternal.Contains(nEdgeID) = False Then
                                lstInternal.Add(nEdgeID)
                                dEdgePgs.Item(ptopoParent.m_FID) = lstInternal

                                pGeometryBag = dicPgEdge.Item(ptopoParent.m_FID)
                                pGeometryBag.AddGeometry(pPolyline)
                                dicPgEdge.Item(ptopoParent.m_FID) = pGeometryBag
                            End If
                        End If
                    End If
                End If

                ' The right side is handled the same way, so a FID left of one edge and right of
                ' another collects both.
                triRight = pTopoEdge.RightParents(False)
                nRightParents = triRight.Count
                If nRightParents > 1 Then
                    triRight.Reset()
                    For nItem = 1 To nRightParents
                        ptopoParent = triRight.Next
                        pFeatureClass = ptopoParent.m_pFC
                        If Not (pFeatureClass Is Nothing) Then
                            If dicPgEdge.ContainsKey(ptopoParent.m_FID) <> True Then
                                lstInternal = New List(Of Integer)
                                lstInternal.Add(nEdgeID)
                                dEdgePgs.Add(ptopoParent.m_FID, lstInternal)

                                pGeometryBag = New GeometryBag
                                pGeometryBag.AddGeometry(pPolyline)
                                dicPgEdge.Add(ptopoParent.m_FID, pGeometryBag)
                            Else
                                lstInternal = dEdgePgs.Item(ptopoParent.m_FID)
                                If lstInternal.Contains(nEdgeID) = False Then
                                    lstInternal.Add(nEdgeID)
                                    dEdgePgs.Item(ptopoParent.m_FID) = lstInternal

                                    pGeometryBag = dicPgEdge.Item(ptopoParent.m_FID)
                                    pGeometryBag.AddGeometry(pPolyline)
                                    dicPgEdge.Item(ptopoParent.m_FID) = pGeometryBag
                                End If
                            End If
                        End If
                    Next nItem
                Else
                    ptopoParent = triRight.Next
                    pFeatureClass = ptopoParent.m_pFC
                    If Not (pFeatureClass Is Nothing) Then
                        If dicPgEdge.ContainsKey(ptopoParent.m_FID) <> True Then
                            lstInternal = New List(Of Integer)
                            lstInternal.Add(nEdgeID)
                            dEdgePgs.Add(ptopoParent.m_FID, lstInternal)

                            pGeometryBag = New GeometryBag
                            pGeometryBag.AddGeometry(pPolyline)
                            dicPgEdge.Add(ptopoParent.m_FID, pGeometryBag)
                        Else
                            lstInternal = dEdgePgs.Item(ptopoParent.m_FID)
                            If lstInternal.Contains(nEdgeID) = False Then
                                lstInternal.Add(nEdgeID)
                                dEdgePgs.Item(ptopoParent.m_FID) = lstInternal

                                pGeometryBag = dicPgEdge.Item(ptopoParent.m_FID)
                                pGeometryBag.AddGeometry(pPolyline)
                                dicPgEdge.Item(ptopoParent.m_FID) = pGeometryBag
                            End If
                        End If
                    End If
                End If

                ' The edge number advances for every edge and serves the progress text and the
                ' duplicate check in dEdgePgs.
                nEdgeID = nEdgeID + 1
                pTopoEdge = pEnumTopoEdge.Next
            Loop

            ' b holds the last Continue result, so a cancel returns Nothing rather than a partial
            ' dictionary.
            If b = False Then
                Return Nothing
            Else

                Return dicPgEdge
            End If

        Catch
            MsgBox(Err.Description & "提取多边形边的过程出错...")
            Return Nothing
        Finally
            b = ComHelper.ET_GisCmdProgFinish(pProgressDlg, pStepProg, pTrackCancel)

        End Try
    End Function


    ''' <summary>
    ''' Turns each FID's bag of edge polylines into polygons and returns them keyed by the same FID,
    ''' with pFeatureClass queried at candidate centroids when a bag yields several polygons.
    ''' Returns Nothing on cancel or error.
    ''' </summary>
    Public Function ET_PolygonsFromEdges(ByVal plDic As Dictionary(Of Integer, IGeometryCollection), _
                                        ByVal pFeatureClass As IFeatureClass) As Dictionary(Of Integer, IGeometryCollection)

        Dim bOK As Boolean, nPgs As Integer, nPl As Integer, nIndex As Integer, nPg As Integer
        Dim pID As Integer, nPolygon As Integer, pGeoDataset As IGeoDataset, pSpatialReference As ISpatialReference
        Dim pGeometryBag As IGeometryCollection, pSearchBag As IGeometryCollection, pGeometryBagNew As IGeometryCollection
        Dim pApp As IApplication
        Dim pPolygon As IPolygon, pPoint As IPoint
        Dim pProgDialog2 As IProgressDialog2 = Nothing, pStepProgressor As IStepProgressor = Nothing, pTrackCancel As ITrackCancel = Nothing

        Try
            Dim strPolygon As String

            pGeoDataset = pFeatureClass
            pSpatialReference = pGeoDataset.SpatialReference
            pApp = AppState.hostApplication

            Dim dicPolygons As New Dictionary(Of Integer, IGeometryCollection)
            ' Comparison strings of kept polygons, shared across all FIDs, so a polygon rebuilt
            ' for two FIDs from several candidates stays only under the first FID processed.
            Dim lstPolygons As New List(Of String)

            nPl = plDic.Count

            bOK = ComHelper.ET_GisCmdProgInitialize(pProgDialog2, pStepProgressor, pTrackCancel, nPl, 1, _
                        EmbeddedResources.GetString(11499), "重建多边形...Polygon", True)

            nIndex = 0
            For Each nPolygon In plDic.Keys

                pStepProgressor.Message = nIndex & "/" & nPl & "..."
                bOK = pTrackCancel.Continue
                pStepProgressor.Step()

                If bOK <> True Then
                    Exit For
                End If

                pGeometryBagNew = New GeometryBag
                pSearchBag = plDic.Item(nPolygon)

                ' The conversion may yield zero, one or several polygons for one bag.
                pGeometryBag = GeometryConverter.GetPolygomsGeometryBagFromPolylines(pSearchBag, pApp, False)

                nPgs = pGeometryBag.GeometryCount
                ' A single result is kept directly, without the centroid test and without being
                ' added to lstPolygons.
                If nPgs = 1 Then
                    pGeometryBagNew.AddGeometry(pGeometryBag.Geometry(0))
                    dicPolygons.Add(nPolygon, pGeometryBagNew)
                Else
                    For nPg = 0 To pGeometryBag.GeometryCount - 1
                        pPolygon = pGeometryBag.Geometry(nPg)

                        ' With several results, each candidate's centroid is looked up in
                        ' pFeatureClass, and only candidates with a returned ID above 0 whose
                        ' comparison string is not yet in lstPolygons are kept.
                        pPoint = GeometryHelpers.ET_GetGeometryCentroid(pPolygon, False)
                        pID = LayerTools.GetPolygonGeometryPoint(pPoint, pFeatureClass, pSpatialReference, EmbeddedResources.GetString(266))

                        If pID > 0 Then
                            strPolygon = GeometryFunctions.ET_PgCompString(pPolygon)
                            If lstPolygons.Contains(strPolygon) = False Then
                                pGeometryBagNew.AddGeometry(pPolygon)
                                lstPolygons.Add(strPolygon)
                            End If
                        End If
                    Next nPg

                    ' The FID is added even when no candidate passed, so its collection can be
                    ' empty; ET_TopoGetCleanPg then deletes that feature without inserting any.
                    dicPolygons.Add(nPolygon, pGeometryBagNew)
                End If
                nIndex = nIndex + 1
            Next

            If bOK <> True Then
                ET_PolygonsFromEdges = Nothing
                Exit Function
            Else
                ET_PolygonsFromEdges = dicPolygons
            End If

        Catch
            MsgBox(Err.Description & "重建多边形过程出错...")
            ET_PolygonsFromEdges = Nothing
        Finally
            bOK = ComHelper.ET_GisCmdProgFinish(pProgDialog2, pStepProgressor, pTrackCancel)
        End Try
    End Function


    ''' <summary>
    ''' Replaces each feature whose OID is a key of pgDic by one new feature per polygon in its
    ''' collection, passing the original feature and updateDic to ET_InsertFeature, then deletes the
    ''' original. Returns True when the pass completes; False on an empty class, cancel or error.
    ''' </summary>
    Public Function ET_TopoGetCleanPg(ByVal pFeatureClass As IFeatureClass, _
                                            ByVal pgDic As Dictionary(Of Integer, IGeometryCollection), _
                                            ByVal updateDic As Dictionary(Of String, AppState.attRulesX)) As Boolean

        ET_TopoGetCleanPg = False

        Dim bFound As Boolean, bOK As Boolean, nFeatures As Integer, nPolygon As Integer
        Dim pGeoDataset As IGeoDataset, pSpatialReference As ISpatialReference
        Dim pProgDialog2 As IProgressDialog2 = Nothing, pStepProgressor As IStepProgressor = Nothing, pTrackCancel As ITrackCancel = Nothing
        Dim pgGeometry As IPolygon, pGeoCollection As IGeometryCollection

        Dim pCursor As IFeatureCursor = Nothing, pBuff As IFeatureBuffer = Nothing
        Dim pinCursor As IFeatureCursor = Nothing

        Dim nCount As Integer
        Try
            Dim pFeature As IFeature, nPg As Integer, nIndex As Integer

            pGeoDataset = pFeatureClass
            pSpatialReference = pGeoDataset.SpatialReference

            ' nCount marks the stage reached (10 while counting, 101 while opening cursors, 1 in
            ' the loop) and is appended to the error message.
            nCount = 10
            nFeatures = pFeatureClass.FeatureCount(Nothing)
            If nFeatures = 0 Then
                MsgBox("没有要处理的线。", MsgBoxStyle.OkOnly)
                Return False
            End If

            bOK = ComHelper.ET_GisCmdProgInitialize(pProgDialog2, pStepProgressor, pTrackCancel, nFeatures, 1, _
                                   EmbeddedResources.GetString(11499), "清理拓扑多边形...Polyline", True)

            nCount = 101
            ' Non-recycling read cursor plus buffered insert cursor, as in ET_TopoGetCleanPl; all
            ' three COM objects are released in Finally.
            pCursor = pFeatureClass.Search(Nothing, False)
            pFeature = pCursor.NextFeature()

            pinCursor = pFeatureClass.Insert(True)
            pBuff = pFeatureClass.CreateFeatureBuffer

            nIndex = 0
            nCount = 1
            Do While Not pFeature Is Nothing
                pStepProgressor.Message = nIndex & "/" & nFeatures & "..."
                bOK = pTrackCancel.Continue
                pStepProgressor.Step()
                If bOK <> True Then
                    Exit Do
                End If

                ' Features with no shape or an OID not in pgDic are kept as they are.
                If Not (pFeature.Shape Is Nothing) Then
                    nPolygon = pFeature.OID
                    Do While True
                        If pgDic.ContainsKey(nPolygon) <> True Then Exit Do
                        pGeoCollection = pgDic.Item(nPolygon)
                        For nPg = 0 To pGeoCollection.GeometryCount - 1
                            pgGeometry = pGeoCollection.Geometry(nPg)
                            bFound = GeometryEditTools.ET_InsertFeature(pinCursor, pBuff, pFeature, pgGeometry, updateDic)
                        Next nPg

                        ' Deleted after all replacements are inserted; with an empty collection
                        ' the feature is only deleted.
                        pFeature.Delete()

                        Exit Do
                    Loop
                End If
                pFeature = pCursor.NextFeature
                nIndex = nIndex + 1
            Loop

            If bOK <> True Then
                ET_TopoGetCleanPg = False
                Exit Function
            End If

            ET_TopoGetCleanPg = True

        Catch
            MsgBox(Err.Description & "清理拓扑多边形错误..." & CStr(nCount))
            ET_TopoGetCleanPg = False
        Finally
            bOK = ComHelper.ET_GisCmdProgFinish(pProgDialog2, pStepProgressor, pTrackCancel)

            ComHelper.ET_ReleaseObject(pBuff)
            ComHelper.ET_ReleaseObject(pinCursor)
            ComHelper.ET_ReleaseObject(pCursor)
        End Try
    End Function

End Module
End Namespace
