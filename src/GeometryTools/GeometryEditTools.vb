' Editing routines that add, split, trim, move, delete and copy features in ArcObjects feature
' classes, and that add the shapes they touch to the caller's IInvalidArea so the caller can
' redraw them. Many functions first refuse to work when AccessValidator.IsRegistered is False and
' the class already holds 100 or more features, then match the input geometry's Z and M awareness
' to the class. Most functions catch errors, show them in a message box (often with the lQC step
' code) and return False. Each function releases any cursor it opens itself in its Finally block.
' ET_BuildPolygonRun feeds generated polygons to ET_AddPolygon, ET_AddPolylineA and ET_AddPointA
' store through ET_StoreFeature, and ET_InsertVertexRun wraps ET_InsertVertex.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Module GeometryEditTools
    ''' <summary>
    ''' Stores pNewPolygon in the layer's class and resolves overlap with the features found by
    ''' bounding-box search, according to iPriority. -2 stores the polygon unchanged, with no
    ''' overlap handling. -1 cuts the new polygon out of every candidate and never stores the new
    ''' polygon itself. 0 lets candidates keep the overlap and stores only what is left of the new
    ''' polygon. 1 cuts candidates, stores each overlap piece as its own feature and then stores the
    ''' remainder. 2 cuts candidates by the new polygon, grown by its overlaps, and stores that
    ''' polygon. Any other value leaves candidates untouched.
    ''' </summary>
    Public Function ET_AddPolygon(ByVal pFLayer As IFeatureLayer, ByVal pNewPolygon As IPolygon, ByVal iPriority As Integer, ByVal pRefresh As IInvalidArea) As Boolean
        Dim pFeat As IFeature
        Dim pTestFeatureCursor As IFeatureCursor = Nothing
        Dim lCount As Integer
        Dim pTestPolygon As IPolygon
        Dim pOutGeometry2 As IPolygon, pMAware As IMAware, pPoly2 As IPolygon, pTopoOp As ITopologicalOperator2, pTopoOp2 As ITopologicalOperator2
        Dim pZ As IZ, pZ2 As IZAware, bZ, bM As Boolean
        Dim lFeatureCount As Integer, pPoly3 As IPolygon
        Dim pClipBagDic As Dictionary(Of Integer, IPolygon)
        Dim pArea As IArea
        Dim pFclass As IFeatureClass
        ' lQC records the last step reached, and the Catch block appends it to the error message
        ' so a failure can be located; the values are only markers.
        Dim lQC As Integer = 0
        Dim pGeo As IGeoDataset

        Dim pSpatRef As ISpatialReference

        Dim pTopoOp22 As ITopologicalOperator2
        'Initialize error handler
        Try
            lQC = 100
            pFclass = pFLayer.FeatureClass
            lFeatureCount = pFclass.FeatureCount(Nothing)
            ' Stops before any edit when IsRegistered returns False and the class already holds
            ' 100 or more features; with 99 features the add still goes ahead.
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lFeatureCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(13713))
                    Return False
                End If
            End If
            bZ = LayerTools.featureClassHasZ(pFclass)
            bM = LayerTools.featureClassHasM(pFclass)
            pGeo = pFclass
            pSpatRef = pGeo.SpatialReference
            ' pTopoOp22 tracks the part of the new polygon that is still unclaimed. In cases 0 and
            ' 1 it is reassigned after every Difference, so each candidate trims the result left
            ' by the previous one rather than the original shape.
            pTopoOp22 = pNewPolygon
            pArea = pNewPolygon
            lQC = 1002

            ' When the class has Z and the polygon is not yet Z-aware, every vertex gets Z = 0. A
            ' polygon that is already Z-aware keeps its own Z values.
            If bZ Then
                pZ2 = pNewPolygon
                If Not pZ2.ZAware Then
                    pZ2.ZAware = True
                    pZ = pNewPolygon
                    pZ.SetConstantZ(0)
                End If
            End If

            ' M awareness is only switched on to match the class and is never switched off, so an
            ' M-aware polygon stays M-aware for a class without M.
            If bM Then
                pMAware = pNewPolygon
                pMAware.MAware = True
            End If
            'Find the search tolerance
            lQC = 1003
            Dim dArea As Double = ComHelper.getSearchTolerance(pFclass)

            'Add the new shape into the invalid area
            pRefresh.Add(pNewPolygon)

            lQC = 1004
            Dim pOutGeometry As IPolygon = Nothing
            pPoly3 = Nothing
            ' Priority -2 bypasses the overlap search entirely. The polygon is stored as given,
            ' even if it overlaps existing features.
            If iPriority = -2 Then
                pFeat = pFclass.CreateFeature
                pFeat.Shape = pNewPolygon
                pFeat.Store()
                Return True
            End If

            'Select those features which intersect the new polygon
            lQC = 1
            ' The count decides whether a cursor is opened at all. With zero candidates the ElseIf
            ' below runs instead of the Select Case.
            lCount = LayerTools.isFeatureBoundingBoxIn(pNewPolygon, pFclass, pSpatRef, EmbeddedResources.GetString(266))
            If lCount > 0 Then
                pTestFeatureCursor = LayerTools.geoFeatureBoundingBoxIn(pNewPolygon, pFclass, pSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
                Select Case iPriority
                    Case -1
                        'Cycle through each feature.  Cut each of the features to be edited with the new polygon
                        pFeat = pTestFeatureCursor.NextFeature
                        Do While Not pFeat Is Nothing
                            If Not pFeat.Shape Is Nothing Then
                                pTestPolygon = pFeat.Shape

                                'Skip if the geometry is empty
                                If pTestPolygon.IsEmpty Then GoTo SkipTestFeature
                                pRefresh.Add(pTestPolygon)

                                'Difference the testfeature polygon with the new polygon.  The left over shape goes back into the feature
                                pTopoOp = pTestPolygon
                                ' Setting IsKnownSimple to False forces Simplify to do real work.
                                ' The topological operators that follow need simple geometries,
                                ' and a stored shape cannot be assumed simple.
                                pTopoOp.IsKnownSimple = False
                                pTopoOp.Simplify()
                                lQC = 2
                                ' The candidate keeps only what lies outside the new polygon. For
                                ' example, if the candidate is a 10 by 10 square and the new
                                ' polygon covers its right half, the stored shape becomes the left
                                ' 5 by 10 half; full coverage gives an empty result and the
                                ' feature is deleted.
                                pOutGeometry = pTopoOp.Difference(pNewPolygon)

                                'If the new feature shape is empty, delete it.
                                If pOutGeometry.IsEmpty Then
                                    pFeat.Delete()
                                Else
                                    'If there is a leftover shape, copy it back into the feature.
                                    pFeat.Shape = pOutGeometry
                                    pFeat.Store()
                                End If
SkipTestFeature:
                            End If
                            pFeat = pTestFeatureCursor.NextFeature()
                        Loop

                    ' Replacement shapes for candidates are collected in pClipBagDic by OID. They
                    ' are written only after the loop, and only when a non-empty remainder of the
                    ' new polygon is created.
                    Case 0 'Existing features keep the overlap.  The new polygon is cut down to the remaining area
                        pClipBagDic = New Dictionary(Of Integer, IPolygon)

                        pFeat = pTestFeatureCursor.NextFeature
                        Do While Not pFeat Is Nothing
                            If Not pFeat.Shape Is Nothing Then
                                pTestPolygon = pFeat.Shape
                                If pTestPolygon.IsEmpty Then GoTo SkipFeatureClean1
                                lQC = 4
                                pTopoOp = pTestPolygon
                                lQC = 41
                                pTopoOp.IsKnownSimple = False
                                lQC = 42
                                pTopoOp.Simplify()
                                lQC = 43
                                pPoly2 = pTopoOp.Intersect(pNewPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                lQC = 44
                                pTopoOp2 = pPoly2
                                pTopoOp2.IsKnownSimple = False
                                pTopoOp2.Simplify()

                                If Not pPoly2.IsEmpty Then
                                    'Add testPolygon to the clip area
                                    lQC = 45
                                    pPoly3 = pTopoOp.Union(pPoly2)
                                    lQC = 46
                                    ' Dictionary.Add throws if the same OID is added twice; the
                                    ' Catch block would then report lQC 46.
                                    pClipBagDic.Add(pFeat.OID, pPoly3)
                                End If
                                'Difference the new polygon with the testfeature polygon.  The left over shape is kept for the new feature
                                lQC = 47
                                ' The remainder is cut from the previous remainder, not from the
                                ' original polygon. For example, if the new polygon spans x 0 to
                                ' 10, candidate A covers x 0 to 4 and candidate B covers x 6 to
                                ' 10, the remainder after A is x 4 to 10 and after B it is x 4 to
                                ' 6.
                                pOutGeometry = pTopoOp22.Difference(pTestPolygon)
                                lQC = 48

                                pTopoOp22 = pOutGeometry
                                pTopoOp22.IsKnownSimple = False
                                pTopoOp22.Simplify()

                            End If
SkipFeatureClean1:
                            pFeat = pTestFeatureCursor.NextFeature()
                        Loop
                        ' pOutGeometry stays Nothing when no candidate had a non-empty shape. In
                        ' that case neither the new polygon nor any replacement shape is stored.
                        If Not pOutGeometry Is Nothing Then
                            If Not pOutGeometry.IsEmpty Then
                                pFeat = pFclass.CreateFeature
                                pFeat.Shape = pOutGeometry
                                pFeat.Store()
                                If pClipBagDic.Count > 0 Then
                                    For Each lOID As Integer In pClipBagDic.Keys
                                        pFeat = pFclass.GetFeature(lOID)
                                        pFeat.Shape = pClipBagDic(lOID)
                                        pFeat.Store()
                                    Next
                                End If
                            End If
                        End If

                    ' Overlap pieces are gathered in a GeometryBag and become new features after
                    ' the loop. The candidates themselves lose the whole overlap straight away.
                    Case 1 'Store intersection geoms in a bag, from the new polygon
                        Dim pIGeoBag As IGeometryCollection = New GeometryBag

                        pFeat = pTestFeatureCursor.NextFeature
                        Do While Not pFeat Is Nothing
                            If Not pFeat.Shape Is Nothing Then
                                pTestPolygon = pFeat.Shape
                                If pTestPolygon.IsEmpty Then GoTo SkipFeatureClean2
                                pTopoOp = pTestPolygon
                                pTopoOp.IsKnownSimple = False
                                pTopoOp.Simplify()
                                lQC = 11
                                ' The overlap is taken against the remainder, not the original
                                ' polygon. An area shared by two candidates therefore goes into
                                ' the bag only once, with the first candidate that reaches it.
                                pPoly2 = pTopoOp22.Intersect(pTestPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                pTopoOp2 = pPoly2
                                pTopoOp2.IsKnownSimple = False
                                pTopoOp2.Simplify()

                                If Not pPoly2.IsEmpty Then pIGeoBag.AddGeometry(pPoly2)
                                'Difference the testfeature polygon with the new polygon.  The left over shape goes back into the feature
                                lQC = 12
                                ' The candidate is cut by the full new polygon. It is stored if
                                ' something remains and deleted if nothing does.
                                pOutGeometry = pTopoOp.Difference(pNewPolygon)
                                If Not pOutGeometry.IsEmpty Then
                                    pFeat.Shape = pOutGeometry
                                    pFeat.Store()
                                Else
                                    pFeat.Delete()
                                End If
                                'cut the new polygon down - this will trim the new shape for the bag
                                pPoly3 = pTopoOp22.Difference(pTestPolygon)
                                pTopoOp22 = pPoly3
                                pTopoOp22.IsKnownSimple = False
                                pTopoOp22.Simplify()
                            End If
SkipFeatureClean2:
                            pFeat = pTestFeatureCursor.NextFeature()
                        Loop
                        'The bag has been completed.  It is time to add em

                        For ll = 0 To pIGeoBag.GeometryCount - 1
                            pOutGeometry = pIGeoBag.Geometry(ll)
                            For ff = 0 To pIGeoBag.GeometryCount - 1
                                If ff <> ll Then
                                    pOutGeometry2 = pIGeoBag.Geometry(ff)
                                End If
                            Next
                            ' Each overlap piece in the bag is created as a separate feature, in
                            ' the order its candidate came from the cursor.
                            pFeat = pFclass.CreateFeature
                            pFeat.Shape = pOutGeometry
                            pFeat.Store()
                        Next
                        ' pPoly3 holds the remainder after the last processed candidate. It stays
                        ' Nothing if no candidate had a non-empty shape, and then no remainder is
                        ' stored.
                        If Not pPoly3 Is Nothing Then
                            If Not pPoly3.IsEmpty Then
                                pFeat = pFclass.CreateFeature
                                pFeat.Shape = pPoly3
                                pFeat.Store()
                            End If
                        End If

                    ' In case 2 the new polygon absorbs every overlap it meets, and each candidate
                    ' is then cut by that grown polygon. The stored feature is the final
                    ' pNewPolygon, after all unions.
                    Case 2 'Clip to the new polygon.  Do feature cleanup first
                        pFeat = pTestFeatureCursor.NextFeature
                        Do While Not pFeat Is Nothing
                            If Not pFeat.Shape Is Nothing Then
                                pTestPolygon = pFeat.Shape
                                If pTestPolygon.IsEmpty Then GoTo SkipFeatureCleanA
                                pTopoOp = pTestPolygon
                                pTopoOp.IsKnownSimple = False
                                pTopoOp.Simplify()
                                lQC = 2
                                pOutGeometry = pTopoOp.Intersect(pNewPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                lQC = 21
                                pTopoOp2 = pOutGeometry
                                pTopoOp2.IsKnownSimple = False
                                pTopoOp2.Simplify()

                                If Not pOutGeometry.IsEmpty Then
                                    'Create a new clip shape
                                    pTopoOp22 = pNewPolygon
                                    ' pNewPolygon itself is replaced here. Later candidates are
                                    ' therefore differenced against the enlarged shape, and the
                                    ' feature created after the loop receives it.
                                    pNewPolygon = pTopoOp22.Union(pOutGeometry)
                                End If
                                'Test polygon must be truncated or deleted
                                lQC = 22
                                pOutGeometry = pTopoOp.Difference(pNewPolygon)
                                If Not pOutGeometry.IsEmpty Then
                                    pFeat.Shape = pOutGeometry
                                    pFeat.Store()
                                Else
                                    pFeat.Delete()
                                End If
                            End If
SkipFeatureCleanA:
                            pFeat = pTestFeatureCursor.NextFeature()
                        Loop

                        'After the feature loop is complete, check that the clipshape still exists.  Copy if so
                        If pNewPolygon.IsEmpty = False Then
                            ' Reached only when the grown clip shape is not empty; an empty shape
                            ' creates no feature.
                            pFeat = pFclass.CreateFeature
                            pFeat.Shape = pNewPolygon
                            pFeat.Store()
                        End If
                End Select
            ElseIf iPriority <> -1 Then
                'No features intersect.  Add the new polygon as it is
                If pNewPolygon.IsEmpty = False Then
                    ' With no candidates, every priority except -1 stores the polygon as given; -2
                    ' has already returned earlier. Under -1 there is nothing to cut and nothing
                    ' is stored.
                    pFeat = pFclass.CreateFeature
                    pFeat.Shape = pNewPolygon
                    pFeat.Store()
                End If
            End If

            Return True
        Catch
            ' Any failing geometry or store call lands here. The message carries lQC, and earlier
            ' edits in the same call are not rolled back by this function.
            MsgBox(Err.Description & EmbeddedResources.GetString(13971) & CStr(lQC))
            Return False
        Finally
            ' The candidate cursor is released on every exit path, including the -2 early return,
            ' where it is still Nothing.
            ComHelper.ET_ReleaseObject(pTestFeatureCursor)
        End Try
    End Function
    ''' <summary>
    ''' Stores or uses a polyline in a line layer. With bAdd the line is stored first; if sAction
    ''' equals resource 2122 it is only refreshed, otherwise features crossing it are processed by
    ''' ET_SelectAndIntersect2. Without bAdd the line is never stored and, when fCount is positive,
    ''' acts as a splitter for PolylineSplitter.ET_SplitWithPolyline2. pApp is not used.
    ''' </summary>
    Public Function ET_AddPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea, ByVal fCount As Integer, ByVal bAdd As Boolean, ByVal sAction As String, ByVal bOver As Boolean, ByVal pApp As IApplication) As Boolean
        Dim lFeatureCount As Integer = Nothing
        Dim pNewFeature As IFeature
        Dim bTest As Boolean

        Dim pFCursor As IFeatureCursor = Nothing

        'Initialize error handler
        Dim lQC As Long = 0
        Try

            Dim pFclass As IFeatureClass = pFLayer.FeatureClass
            Dim pZ As IZ, pZA As IZAware, pMA As IMAware
            Dim bZ As Boolean, bM As Boolean
            Dim dSearchTol As Double
            lFeatureCount = pFclass.FeatureCount(Nothing)
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lFeatureCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(11147))
                    Return False
                End If
            End If
            bZ = LayerTools.featureClassHasZ(pFclass)
            bM = LayerTools.featureClassHasM(pFclass)

            Dim pGeo As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeo = pFclass
            pSpatRef = pGeo.SpatialReference

            Dim pTopoOp2 As ITopologicalOperator2
            ' The line is simplified before it is stored or used, so self-overlapping or
            ' degenerate parts are resolved first.
            pTopoOp2 = pPolyline
            pTopoOp2.IsKnownSimple = False
            pTopoOp2.Simplify()

            'Grab Search Tolerance 
            dSearchTol = ComHelper.getSearchTolerance(pFclass)

            pZA = pPolyline
            pMA = pPolyline
            ' M awareness always follows the class. Z awareness is turned on with Z = 0 only when
            ' it is missing, and it is turned off when the class has no Z.
            pMA.MAware = bM
            If bZ Then
                If Not pZA.ZAware Then
                    pZA.ZAware = True
                    pZ = pPolyline
                    pZ.SetConstantZ(0)
                End If
            Else
                pZA.ZAware = False
            End If
            lQC = 1
            If bAdd Then
                pNewFeature = pFclass.CreateFeature
                lQC = 11
                ' Snapping rounds the coordinates to the resolution of the line's spatial
                ' reference before the shape is stored.
                pPolyline.SnapToSpatialReference()
                pNewFeature.Shape = pPolyline
                lQC = 12
                pNewFeature.Store()
                Select Case sAction
                    Case EmbeddedResources.GetString(2122)
                        pRefresh.Add(pPolyline)
                        Return True
                    Case Else
                        'add the code for the intersect or polygon - with feature subdivide
                        If fCount = 0 Then fCount = 1
                        ' A zero count is raised to 1 just above, so this branch runs for fCount 0
                        ' or more. For example, 0 becomes 1 and the intersect runs; -3 leaves the
                        ' count negative and the line is only refreshed.
                        If fCount > 0 Then
                            'Select features intersecting this line
                            pFCursor = LayerTools.geoFeatureBoundingBoxIn(pPolyline, pFclass, pSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
                            ' The function returns True whatever bTest holds; only an exception
                            ' makes it return False.
                            bTest = EditTools.ET_SelectAndIntersect2(pFLayer, pFCursor, fCount, pRefresh, dSearchTol, bOver)
                        Else
                            pRefresh.Add(pPolyline)
                        End If
                End Select

            Else
                ' Without bAdd the line is not stored. With a positive fCount it is handed to the
                ' splitter together with the crossing features; otherwise it is only added to the
                ' redraw area.
                If fCount > 0 Then
                    pFCursor = LayerTools.geoFeatureBoundingBoxIn(pPolyline, pFclass, pSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
                    bTest = PolylineSplitter.ET_SplitWithPolyline2(pFLayer, pFCursor, pPolyline, fCount, pRefresh, dSearchTol, bOver)
                Else
                    pRefresh.Add(pPolyline)
                End If
            End If
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(13971) & CStr(lQC))
            Return False
        Finally
            ' Releases whichever cursor was opened. pFCursor stays Nothing on the path that only
            ' refreshes.
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function

    ''' <summary>
    ''' Applies the ET_AddPolyline flow to a polygon's boundary line. Unlike ET_AddPolyline, a zero
    ''' fCount is not raised to 1. When sAction equals resource 8924, a second pass then deletes
    ''' line features whose midpoint lies strictly inside the polygon.
    ''' </summary>
    Public Function ET_PolygonAsPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolygon As IPolygon, ByVal pRefresh As IInvalidArea, ByVal fCount As Integer, ByVal bAdd As Boolean, ByVal sAction As String, ByVal bOver As Boolean) As Boolean
        Dim pFCursor As IFeatureCursor = Nothing
        Dim pNewFeature As IFeature
        Dim pTempPolyline As IPolyline
        Dim lFeatureCount As Integer
        Dim bTest As Boolean
        Dim dSearchTol As Double
        'Initialize error handler
        Dim lQC As Long = 0
        Try
            Dim pTestFeature As IFeature
            Dim pFclass As IFeatureClass = pFLayer.FeatureClass

            lFeatureCount = pFclass.FeatureCount(Nothing)
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lFeatureCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(13713))
                    Return False
                End If
            End If
            Dim bZ As Boolean, bM As Boolean
            Dim pZ As IZ, pZA As IZAware, pMA As IMAware
            bZ = LayerTools.featureClassHasZ(pFclass)
            bM = LayerTools.featureClassHasM(pFclass)

            Dim pGeo As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeo = pFclass
            pSpatRef = pGeo.SpatialReference


            Dim pTopOp2 As ITopologicalOperator2
            Dim pLine As IPolyline
            Dim pRelOp As IRelationalOperator, pRelOp2 As IRelationalOperator
            Dim pPoint As IPoint

            pTopOp2 = pPolygon
            ' Boundary converts the polygon's rings into a polyline, so a polygon with a hole
            ' yields a line with two paths.
            pLine = pTopOp2.Boundary
            pZA = pLine
            pMA = pLine
            ' Z and M are set here the same way as in ET_AddPolyline: M follows the class, Z gets
            ' 0 when missing, and Z is stripped for classes without Z.
            pMA.MAware = bM

            lQC = 1
            If bZ Then
                If pZA.ZAware = False Then
                    pZA.ZAware = True
                    pZ = pLine
                    pZ.SetConstantZ(0)
                End If
            Else
                pZA.ZAware = False
            End If
            lQC = 11
            ' Simplify runs after the Z/M changes and before snapping and storing.
            pTopOp2 = pLine
            pTopOp2.IsKnownSimple = False
            pTopOp2.Simplify()

            'Grab Search Tolerance 
            dSearchTol = ComHelper.getSearchTolerance(pFclass)

            lQC = 12
            If bAdd Then
                pNewFeature = pFclass.CreateFeature
                pLine.SnapToSpatialReference()
                pNewFeature.Shape = pLine
                pNewFeature.Store()
                Select Case sAction
                    Case EmbeddedResources.GetString(2122)
                        pRefresh.Add(pLine)
                        Return True
                    Case Else
                        ' Here fCount 0 is not raised to 1, so a zero count only refreshes the
                        ' stored boundary.
                        If fCount > 0 Then
                            'Select features intersecting this line
                            pFCursor = LayerTools.geoFeatureBoundingBoxIn(pLine, pFclass, pSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
                            bTest = EditTools.ET_SelectAndIntersect2(pFLayer, pFCursor, fCount, pRefresh, dSearchTol, bOver)
                        Else
                            pRefresh.Add(pLine)
                        End If
                End Select
            Else
                If fCount > 0 Then
                    'Select features intersecting this line
                    pFCursor = LayerTools.geoFeatureBoundingBoxIn(pLine, pFclass, pSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
                    bTest = PolylineSplitter.ET_SplitWithPolyline2(pFLayer, pFCursor, pLine, fCount, pRefresh, dSearchTol, bOver)
                Else
                    pRefresh.Add(pLine)
                End If
            End If

            lQC = 3
            ' The post-pass runs after either branch, whether or not the boundary was stored.
            If sAction = EmbeddedResources.GetString(8924) Then
                ' The earlier cursor is released before a new one is opened, so only one cursor is
                ' held at a time and the Finally block releases the last one.
                ComHelper.ET_ReleaseObject(pFCursor)
                pFCursor = Nothing
                ' Candidates are now found with the polygon itself, not its boundary.
                pFCursor = LayerTools.geoFeatureBoundingBoxIn(pPolygon, pFclass, pSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
                pRelOp2 = pPolygon
                pRelOp = pLine
                pTestFeature = pFCursor.NextFeature
                Do While Not pTestFeature Is Nothing
                    If Not pTestFeature.Shape Is Nothing Then
                        ' ShapeCopy is cast to IPolyline, so the layer's class must hold polylines
                        ' for this pass to work.
                        pTempPolyline = pTestFeature.ShapeCopy
                        If pTempPolyline.IsEmpty Then
                            pTestFeature.Delete()
                        Else
                            pRefresh.Add(pTempPolyline)
                            pPoint = New ESRI.ArcGIS.Geometry.Point
                            ' With asRatio True, 0.5 is half of the line's length. For example, a
                            ' 20-unit line yields the point 10 units from its start.
                            pTempPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pPoint)
                            ' A midpoint on the boundary keeps the feature (empty branch). A
                            ' midpoint strictly inside the polygon deletes it, and one outside the
                            ' polygon leaves it alone.
                            If pRelOp.Contains(pPoint) Then
                            ElseIf pRelOp2.Contains(pPoint) Then
                                pTestFeature.Delete()
                            End If
                        End If
                    End If
                    pTestFeature = pFCursor.NextFeature
                Loop
            End If
            Return True
        Catch
            ' The message uses resource 14008 rather than 13971; like the other functions, it
            ' still appends lQC.
            MsgBox(Err.Description & EmbeddedResources.GetString(14008) & CStr(lQC))
            Return False
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function
    ''' <summary>
    ''' Fills an insert buffer with pGeometry and the original feature's attributes, then inserts
    ''' it. Numeric fields whose updateDic rule equals resource 14070 are scaled by the new shape's
    ''' share of the original length or area.
    ''' </summary>
    Public Function ET_InsertFeature(ByVal pInsertFeatureCursor As IFeatureCursor, ByVal pInsertFeatureBuffer As IFeatureBuffer, ByVal pOrigFeature As IFeature, ByVal pGeometry As IGeometry, ByVal updateDic As Dictionary(Of String, AppState.attRulesX)) As Boolean
        Try

            Dim pOrigPolyline As IPolyline, pInsertPolyline As IPolyline, pOrigArea As IArea, pInsertArea As IArea
            Dim dLengthProp As Double
            Dim pField As IField

            Dim pFields As IFields
            'Get the feature length as a proportion of the original
            If pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                pOrigPolyline = pOrigFeature.Shape
                pInsertPolyline = pGeometry
                ' A zero-length original gives a ratio of 1, so values are copied unscaled instead
                ' of dividing by zero.
                If pOrigPolyline.Length = 0 Then
                    dLengthProp = 1
                Else
                    dLengthProp = pInsertPolyline.Length / pOrigPolyline.Length
                End If
            ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Then
                pOrigArea = pOrigFeature.Shape
                pInsertArea = pGeometry
                If pOrigArea.Area = 0 Then
                    dLengthProp = 1
                Else
                    ' The same ratio is used for areas. A 30-unit piece of a 120-unit polygon
                    ' gives 0.25.
                    dLengthProp = pInsertArea.Area / pOrigArea.Area
                End If
            Else : dLengthProp = 1
            End If

            'Insert the new shape here
            pInsertFeatureBuffer.Shape = pGeometry

            'Copy attributes
            pFields = pOrigFeature.Fields
            ' The same index addresses the buffer and the original feature, so the buffer must
            ' come from a class with the same field order as the original.
            For lStartAttCopy As Integer = 0 To pFields.FieldCount - 1
                pField = pFields.Field(lStartAttCopy)
                ' Geometry, OID and non-editable fields are skipped, and so is the field named by
                ' resource 14059. The buffer keeps whatever those fields already held.
                If pField.Type <> esriFieldType.esriFieldTypeGeometry And pField.Type <> esriFieldType.esriFieldTypeOID And pField.Editable = True And pField.Name <> EmbeddedResources.GetString(14059) Then
                    ' Strings, dates, blobs and rasters cannot be divided, so they are copied
                    ' verbatim whatever the rule says.
                    If pField.Type = esriFieldType.esriFieldTypeString Or pField.Type = esriFieldType.esriFieldTypeDate Or pField.Type = esriFieldType.esriFieldTypeBlob Or pField.Type = esriFieldType.esriFieldTypeRaster Then
                        'Cannot be split change rule.  
                        pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                    Else
                        If updateDic Is Nothing = False Then
                            If updateDic.ContainsKey(pField.Name) = True Then
                                ' The value of split in the field's rule selects the behaviour.
                                ' Only resource 14070 scales; every other rule copies the value.
                                Select Case updateDic(pField.Name).split
                                    Case EmbeddedResources.GetString(14070)
                                        'Split the value in proportion to the new shape, if it is numeric
                                        If IsNumeric(pOrigFeature.Value(lStartAttCopy)) Then
                                            ' For example, a value of 80 with a ratio of 0.25
                                            ' stores 20. A non-numeric value in a numeric-typed
                                            ' field is copied unchanged.
                                            pInsertFeatureBuffer.Value(lStartAttCopy) = CDbl(pOrigFeature.Value(lStartAttCopy)) * dLengthProp
                                        Else
                                            pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                                        End If
                                    Case Else : pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                                End Select

                            Else : pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                            End If
                        Else : pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                        End If

                    End If
                End If
            Next lStartAttCopy

            'Insert the feature
            Dim oNewOID As Object = pInsertFeatureCursor.InsertFeature(pInsertFeatureBuffer)
            ' True only means that InsertFeature did not throw; the new OID is not returned to the
            ' caller.
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14091))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a vertex to pFeature where pPoint meets its outline, stores the change through the
    ''' update cursor and returns the chosen vertex in pInsertPoint. With bSame False the point is
    ''' projected onto the curve and pInsertPoint becomes the nearer end of the segment at the
    ''' split. With bSame True the point is used as given and returned as is. dSearchTol is not
    ''' used.
    ''' </summary>
    Public Function ET_InsertVertex(ByVal pFeatureCursor As IFeatureCursor, ByVal pFeature As IFeature, ByVal pPoint As IPoint, ByVal dSearchTol As Double, ByVal pRefresh As IInvalidArea, ByRef pInsertPoint As IPoint, ByVal bSame As Boolean) As Boolean
        Dim pPolyline As IPolyline
        Dim pGeometry As IGeometry
        Dim pTempDist As IProximityOperator
        Dim pTestPolycurve As IPolycurve, pFromPoint As IPoint, pToPoint As IPoint, pFromSegment As ISegment
        Dim pSegColl As ISegmentCollection
        Dim bTest As Boolean
        Dim lPart As Integer, lSeg As Integer, iIndicator As Integer

        'Initialize error handler
        Try
            ' Distances are measured from the input point, so pTempDist compares the two ends of
            ' the split segment.
            pTempDist = pPoint
            iIndicator = 0
            'Try to slot it onto a polygon edge first of all if one is there
            If pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                pGeometry = pFeature.Shape
                ' An empty polygon skips to the end of its branch, then reaches the Return True
                ' below without updating the feature.
                If pGeometry.IsEmpty = True Then GoTo SkipFeature3
                Dim pPolygon As IPolygon, pGeoColl As IGeometryCollection
                pPolygon = pFeature.Shape
                pRefresh.Add(pPolygon)
                pGeoColl = CType(pPolygon, IGeometryCollection)
                ' A zero-length outline cannot be split, so the feature is left as it is.
                If pPolygon.Length > 0 Then

                    pTestPolycurve = pPolygon
                    If bSame = False Then
                        ' The second argument is projectOnto, so bSame False moves the point onto
                        ' the curve first. In both calls createPart is False: the vertex is added
                        ' inside the existing part, and lSeg receives the index of the new
                        ' segment.
                        pTestPolycurve.SplitAtPoint(pPoint, True, False, bTest, lPart, lSeg)
                    Else
                        pTestPolycurve.SplitAtPoint(pPoint, False, False, bTest, lPart, lSeg)
                    End If

                    'If the split has occurred correctly, find the first vertex of the feature
                    If bTest = True Then
                        'Get the toPoint
                        pSegColl = pTestPolycurve
                        ' lSeg is the new segment index returned by SplitAtPoint. Its from and to
                        ' points are the two candidate vertices near the split.
                        pFromSegment = pSegColl.Segment(lSeg)
                        pFromPoint = pFromSegment.FromPoint
                        pToPoint = pFromSegment.ToPoint
                        If bSame = True Then
                            pInsertPoint = pPoint
                        Else
                            ' The nearer end wins, and a tie goes to the from point. For example,
                            ' with the from point 3 units away and the to point 1 unit away, the
                            ' to point is returned.
                            If pTempDist.ReturnDistance(pFromPoint) > pTempDist.ReturnDistance(pToPoint) Then
                                pInsertPoint = pToPoint
                            Else
                                pInsertPoint = pFromPoint
                            End If
                        End If


                        'update feature
                        pFeature.Shape = pTestPolycurve
                        ' UpdateFeature needs pFeatureCursor to be an update cursor positioned on
                        ' pFeature.
                        pFeatureCursor.UpdateFeature(pFeature)
                    End If

                End If
SkipFeature3:
            Else
                'Loop through the geometry.  For each part of the geometry, look for each segment
                If Not pFeature.Shape Is Nothing Then
                    ' Every non-polygon shape goes down this branch and is handled as a polyline.
                    pGeometry = pFeature.Shape
                    pPolyline = pFeature.ShapeCopy
                    ' Unlike the polygon branch, the shape is added to the redraw area before the
                    ' empty check.
                    pRefresh.Add(pPolyline)
                    If pGeometry.IsEmpty = True Then GoTo SkipFeature4
                    If pPolyline.Length > 0 Then
                        pTestPolycurve = pPolyline
                        If bSame = False Then
                            pTestPolycurve.SplitAtPoint(pPoint, True, False, bTest, lPart, lSeg)
                        Else
                            pTestPolycurve.SplitAtPoint(pPoint, False, False, bTest, lPart, lSeg)
                        End If
                        'If the split has occurred correctly, find the first vertex of the feature
                        If bTest = True Then
                            'Get the toPoint
                            pSegColl = pTestPolycurve
                            pFromSegment = pSegColl.Segment(lSeg)

                            pFromPoint = pFromSegment.FromPoint
                            pToPoint = pFromSegment.ToPoint
                            If bSame = True Then
                                pInsertPoint = pPoint
                            Else
                                If pTempDist.ReturnDistance(pFromPoint) > pTempDist.ReturnDistance(pToPoint) Then
                                    pInsertPoint = pToPoint
                                Else
                                    pInsertPoint = pFromPoint
                                End If
                            End If


                            'update feature
                            pFeature.Shape = pTestPolycurve
                            pFeatureCursor.UpdateFeature(pFeature)

                        End If

                    End If
                End If
            End If

SkipFeature4:
            ' True is returned even when no split happened. In that case pInsertPoint is left as
            ' the caller passed it.
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14122))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every non-empty shape in the class snapped to its spatial reference, through a
    ''' single update cursor, while driving the application's progress bar. An empty class returns
    ''' False without touching the progress bar.
    ''' </summary>
    Public Function ET_ValidateEdits(ByVal pFeatureClass As IFeatureClass, ByVal pApp As IApplication) As Boolean
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pGeometry As IGeometry
        Dim pFeature As IFeature
        Dim lCount, lStepValue As Integer
        Dim lEdited As Integer
        Dim bValid As Boolean
        'Initialize error handler
        Dim lQC As Integer = 1
        Try
            lCount = pFeatureClass.FeatureCount(Nothing)
            If lCount = 0 Then Return False
            Dim pStatBar As IStatusBar = pApp.StatusBar
            Dim pProg As IStepProgressor = pStatBar.ProgressBar
            ' CInt rounds half to even. For example, 250 features give a step of 2, and fewer than
            ' 50 features give a step of 0.
            lStepValue = CInt(lCount / 100)
            pProg.MinRange = 1
            ' The range runs from 1 to the feature count plus 1, while Position is set from a
            ' zero-based counter.
            pProg.MaxRange = lCount + 1
            pProg.StepValue = lStepValue

            ' A Nothing filter selects every row. False asks for a non-recycling cursor.
            pFeatureCursor = pFeatureClass.Update(Nothing, False)
            pFeature = pFeatureCursor.NextFeature()
            lEdited = 0
            bValid = True
            Do While Not pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.ShapeCopy
                    If pGeometry.IsEmpty = False Then
                        ' Snapping is done on ShapeCopy and the copy is written back, so the
                        ' feature's shape is replaced by the snapped version.
                        pGeometry.SnapToSpatialReference()
                        pFeature.Shape = pGeometry
                        pFeatureCursor.UpdateFeature(pFeature)
                    End If
                End If
                ' The counter starts at 0 and is below lCount for every feature, so the bar is
                ' updated on each pass.
                If lCount > lEdited Then
                    pProg.Position = lEdited
                    pProg.Message = EmbeddedResources.GetString(14151) & Str(lEdited)
                    pProg.Step()
                    pProg.Show()
                End If
                pFeature = pFeatureCursor.NextFeature()
                lEdited += 1
            Loop
            ' The bar is hidden only on success. After an error it is left as it was.
            pProg.Hide()
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14198))
            Return False
        Finally
            ComHelper.ET_ReleaseObject(pFeatureCursor)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same registration check as the other add functions, then delegates to
    ''' ET_InsertVertex. This wrapper has no Try block, so a failure in FeatureCount reaches the
    ''' caller. pApp is not used.
    ''' </summary>
    Public Function ET_InsertVertexRun(ByVal pFeatureCursor As IFeatureCursor, ByVal pFLayer As IFeatureLayer, ByVal pFeature As IFeature, ByVal pPoint As IPoint, ByVal dSearchTol As Double, ByVal pRefresh As IInvalidArea, ByRef pInsertPoint As IPoint, ByVal bSame As Boolean, ByVal pApp As IApplication) As Boolean
        Dim lFeatureCount As Integer

        Dim pFclass As IFeatureClass = pFLayer.FeatureClass

        lFeatureCount = pFclass.FeatureCount(Nothing)
        If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
            If lFeatureCount >= 100 Then
                MsgBox(EmbeddedResources.GetString(11147))
                Return False
            End If
        End If

        Return ET_InsertVertex(pFeatureCursor, pFeature, pPoint, dSearchTol, pRefresh, pInsertPoint, bSame)

    End Function
    ''' <summary>
    ''' Rebuilds each feature from the cursor with every part passed through
    ''' GeometryFunctions.ET_RemoveSegments and pEnv. Classes whose shape type is polygon are
    ''' handled as rings; every other shape type is handled as polyline paths. The cursor belongs to
    ''' the caller and is not released here.
    ''' </summary>
    Public Function ET_DeleteMultiVertices(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, ByVal pEnv As IEnvelope, ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
        'Setup error handler
        Try
            Dim pFclass As IFeatureClass = pFLayer.FeatureClass
            Dim bZ As Boolean, bM As Boolean
            Dim pFeature As IFeature
            Dim pGeometry As IGeometry
            Dim l As Integer
            Dim pTempPolylineCol, pTempPolygonCol, pNewPolylineCol, pNewPolygonCol As IGeometryCollection
            Dim pRing As IRing, pPath As IPath
            Dim pNewPolygon2, pTempPolygon2 As IPolygon2, pNewPolyline As IPolyline, pTempPolyline As IPolyline
            Dim pSegCol As ISegmentCollection, pNewSegements As ISegmentCollection
            Dim pNewZA As IZAware, pNewMA As IMAware
            bZ = LayerTools.featureClassHasZ(pFclass)
            bM = LayerTools.featureClassHasM(pFclass)

            ' The cursor is consumed here. The caller must supply one that returns the features to
            ' be trimmed.
            pFeature = pFeatureCursor.NextFeature
            l = 0
            'For each feature to be updated
            If pFclass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                Do While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        pGeometry = pFeature.Shape
                        If pGeometry.IsEmpty = False Then
                            pTempPolygon2 = pFeature.Shape
                            pRefresh.Add(pTempPolygon2)
                            pTempPolygonCol = CType(pTempPolygon2, IGeometryCollection)
                            If pTempPolygon2.Length > 0 Then

                                'Create a new polygon that will be constructed by the addition of multiple segment collection
                                pNewPolygon2 = New Polygon
                                pNewZA = pNewPolygon2
                                pNewMA = pNewPolygon2
                                ' The new geometry takes the class's Z and M awareness, not the
                                ' old shape's, so the segments that are added must be compatible
                                ' with it.
                                pNewZA.ZAware = bZ
                                pNewMA.MAware = bM
                                pNewPolygonCol = CType(pNewPolygon2, IGeometryCollection)

                                'For each part of the geometry, look for each segment to begin with
                                For lPath = 0 To pTempPolygonCol.GeometryCount - 1
                                    'Determine if the part qualifies.  If the path length is 0 continue to the next path
                                    pRing = CType(pTempPolygonCol.Geometry(lPath), IRing)
                                    ' A zero-length ring is left out of the rebuilt polygon
                                    ' entirely.
                                    If pRing.Length <= 0 Then GoTo SkipPath
                                    pSegCol = pRing

                                    ' The returned segments become the ring's new content. A
                                    ' Nothing result drops the ring from the polygon.
                                    pNewSegements = GeometryFunctions.ET_RemoveSegments(pSegCol, pEnv, EmbeddedResources.GetString(9068))
                                    If Not pNewSegements Is Nothing Then
                                        ' The segment collection returned for the ring is added as
                                        ' one new part.
                                        pNewPolygonCol.AddGeometries(1, pNewSegements)
                                    End If
SkipPath:
                                Next lPath
                                ' If every ring was dropped, an empty polygon is stored for the
                                ' feature.
                                pFeature.Shape = pNewPolygon2
                                pFeature.Store()
                            End If
                        End If
                    End If
                    pFeature = pFeatureCursor.NextFeature
                    l = l + 1
                Loop
            Else

                Do While Not pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        pGeometry = pFeature.Shape
                        ' The shape is added to the redraw area before the empty check, so empty
                        ' lines are still added to it.
                        pTempPolyline = pFeature.ShapeCopy
                        pRefresh.Add(pTempPolyline)
                        If pGeometry.IsEmpty = False Then
                            If pTempPolyline.Length > 0 Then
                                'Create a new line that will be constructed by the addition of multiple segment collection
                                pNewPolyline = New Polyline
                                pNewZA = pNewPolyline
                                pNewMA = pNewPolyline
                                pNewZA.ZAware = bZ
                                pNewMA.MAware = bM
                                ' Parts are read from pFeature.Shape, while the length test above
                                ' used ShapeCopy.
                                pTempPolylineCol = CType(pFeature.Shape, IGeometryCollection)
                                pNewPolylineCol = CType(pNewPolyline, IGeometryCollection)

                                'For each part of the geometry, look for each segment
                                For lPath = 0 To pTempPolylineCol.GeometryCount - 1
                                    'Determine if the part qualifies.  If the path length is 0 continue to the next path
                                    pPath = CType(pTempPolylineCol.Geometry(lPath), IPath)
                                    ' A zero-length path is left out of the rebuilt line.
                                    If pPath.Length <= 0 Then GoTo SkipLine
                                    pSegCol = pPath

                                    pNewSegements = GeometryFunctions.ET_RemoveSegments(pSegCol, pEnv, EmbeddedResources.GetString(9083))
                                    If Not pNewSegements Is Nothing Then
                                        pNewPolylineCol.AddGeometries(1, pNewSegements)
                                    End If
SkipLine:
                                Next lPath

                                ' Stored even when no path survived, which gives the feature an
                                ' empty polyline.
                                pFeature.Shape = pNewPolyline
                                pFeature.Store()
                            End If
                        End If
                    End If
                    pFeature = pFeatureCursor.NextFeature
                    l = l + 1
                Loop
            End If


            Return True
        Catch
            ' No step code is shown here, because this function keeps no lQC.
            MsgBox(Err.Description)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes every feature the cursor returns, adding non-empty shapes to the redraw area first.
    ''' fCount only sizes the progress bar. sSource is not used.
    ''' </summary>
    Public Function ET_QuickDelete(ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal sSource As String, ByVal pApp As IApplication) As Boolean
        'Initialize error handler
        Dim pOldPoly As IGeometry
        Dim lQC As Integer
        Try
            Dim pTestFeature As IFeature
            Dim lStepValue As Integer, lEdited As Integer
            Dim pStatBar As IStatusBar = pApp.StatusBar
            Dim pProg As IStepProgressor = pStatBar.ProgressBar
            ' fCount sets the range and step of the progress bar only. A count lower than the real
            ' number of features just stops the bar from updating once it is passed.
            lStepValue = CInt(fCount / 100)
            pProg.MinRange = 1
            pProg.MaxRange = fCount + 1
            pProg.StepValue = lStepValue

            pTestFeature = pFeatureCursor.NextFeature
            lEdited = 0
            lQC = 1
            Do While Not pTestFeature Is Nothing
                If Not pTestFeature.Shape Is Nothing Then
                    'Get the features old shape
                    pOldPoly = pTestFeature.ShapeCopy
                    'Skip the refresh if shape is empty
                    If pOldPoly.IsEmpty Then GoTo SkipFeature9
                    'Add feature boundary to be refreshed
                    pRefresh.Add(pOldPoly)
                End If
' Empty shapes jump here, so they are deleted without being added to the redraw area. Features
' with a Nothing shape are deleted as well.
SkipFeature9:
                lQC = 2
                ' Deleting through the feature while its cursor is still being walked is the only
                ' write this loop makes.
                pTestFeature.Delete()
                lQC = 3
                ' Updates the bar only while the counter is below fCount. With fCount 0 the bar
                ' never moves.
                If fCount > lEdited Then
                    pProg.Position = lEdited
                    pProg.Message = EmbeddedResources.GetString(14233) & Str(lEdited)
                    pProg.Step()
                    pProg.Show()
                End If
                pTestFeature = pFeatureCursor.NextFeature
                lEdited = lEdited + 1
            Loop
            pProg.Hide()
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14272) & CStr(lQC))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves endpoints of the polylines listed in fDic to pPoint. Each key is an OID, and each
    ''' value is a code that selects the start, the end or both. The moved end keeps its original Z
    ''' and M values. pApp is not used.
    ''' </summary>
    Public Function ET_UpdateShared(ByVal pFeatureClass As IFeatureClass, ByVal pPoint As IPoint, ByVal fDic As Dictionary(Of Integer, String), ByVal pApp As IApplication) As Boolean
        'Initialize error handler
        Dim dFromZ As Double
        ' These hold the current line's end Z and M values. When the class lacks Z or M they stay
        ' at 0 and are never applied.
        Dim dToZ As Double
        Dim dFromM As Double
        Dim dToM As Double
        Try

            Dim lCount As Integer = pFeatureClass.FeatureCount(Nothing)
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(11147))
                    Return False
                End If
            End If

            Dim bZ As Boolean = LayerTools.featureClassHasZ(pFeatureClass)
            Dim bM As Boolean = LayerTools.featureClassHasM(pFeatureClass)
            Dim sNet As String
            Dim lQF As Integer
            If Not fDic Is Nothing Then
                ' A Nothing dictionary skips the loop, and the function returns True without
                ' touching any feature.
                For Each lQF In fDic.Keys
                    'Get the shape, and end to join to
                    sNet = fDic(lQF)

                    'Get the feature
                    Dim pFeature As IFeature
                    Dim pPolyline As IPolyline
                    ' GetFeature throws for an OID that is no longer in the class, which ends the
                    ' whole run in the Catch block.
                    pFeature = pFeatureClass.GetFeature(lQF)
                    pPolyline = pFeature.Shape

                    If bZ = True Then
                        Dim pZa As IZAware
                        ' pPoint belongs to the caller and is changed in place: it is made Z- or
                        ' M-aware and its Z/M values are overwritten for each feature.
                        pZa = pPoint
                        pZa.ZAware = True
                        dFromZ = pPolyline.FromPoint.Z
                        dToZ = pPolyline.ToPoint.Z
                    End If
                    If bM = True Then
                        Dim pMA As IMAware
                        pMA = pPoint
                        pMA.MAware = True
                        dFromM = pPolyline.FromPoint.M
                        dToM = pPolyline.ToPoint.M
                    End If
                    Select Case sNet
                        ' Code 14309 replaces the start point and carries over the start's Z and M
                        ' values.
                        Case EmbeddedResources.GetString(14309)
                            If bZ = True Then
                                pPoint.Z = dFromZ
                            End If
                            If bM = True Then
                                pPoint.M = dFromM
                            End If
                            'replace the start point
                            pPolyline.FromPoint = pPoint
                            Exit Select

                        ' Code 14312 replaces the end point and carries over the end's Z and M
                        ' values.
                        Case EmbeddedResources.GetString(14312)
                            If bZ = True Then
                                pPoint.Z = dToZ
                            End If
                            If bM = True Then
                                pPoint.M = dToM
                            End If
                            pPolyline.ToPoint = pPoint
                            Exit Select

                        ' Code 14315 moves both ends onto pPoint, closing the line. Both ends take
                        ' the start's Z and M values.
                        Case EmbeddedResources.GetString(14315)
                            If bZ = True Then
                                pPoint.Z = dFromZ
                            End If
                            If bM = True Then
                                pPoint.M = dFromM
                            End If
                            pPolyline.FromPoint = pPoint
                            pPolyline.ToPoint = pPoint
                            Exit Select
                    End Select

                    ' An unrecognised code still stores the shape, unchanged.
                    pFeature.Shape = pPolyline
                    pFeature.Store()
                Next
            End If
            Return True
        Catch
            MsgBox(Err.Description)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Moves one vertex of a polygon ring to pPoint for each OID in fDic, rebuilding that ring from
    ''' its segments while copying the other rings unchanged. Each value holds a ring index and a
    ''' vertex index, separated by the string from resource 11997; both are parsed with CInt. pApp
    ''' is not used.
    ''' </summary>
    Public Function ET_UpdateSharedPolygon(ByVal pFeatureClass As IFeatureClass, ByVal pPoint As IPoint, ByVal fDic As Dictionary(Of Integer, String), ByVal pApp As IApplication) As Boolean
        'Initialize error handler
        Try
            Dim pNewGeometry As IGeometryCollection
            Dim lNetRing As Integer, lSC2 As Integer, lSN As Integer, lNetEnd As Integer
            Dim pFeature As IFeature
            Dim pNewPolyCol As IPointCollection
            Dim pGeoColl As IGeometryCollection
            Dim pMA As IMAware
            Dim pSegColl As ISegmentCollection
            Dim pNewPolygon As IPolygon
            Dim pRing As IRing
            Dim pFromSegment, pToSegment As ISegment
            Dim pSegCollection2 As ISegmentCollection
            Dim pZa As IZAware
            Dim sNet As String
            Dim bZ As Boolean, bM As Boolean

            Dim lCount As Integer = pFeatureClass.FeatureCount(Nothing)
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(11147))
                    Return False
                End If
            End If

            bZ = LayerTools.featureClassHasZ(pFeatureClass)
            bM = LayerTools.featureClassHasM(pFeatureClass)

            If Not fDic Is Nothing Then
                For Each lQF In fDic.Keys
                    'Get the shape, and end to join to
                    sNet = fDic(lQF)
                    'Work out the ring and end the net is applied to
                    lNetRing = CInt(Split(sNet, EmbeddedResources.GetString(11997))(0))
                    ' For example, a value made of 2, the separator and 5 targets vertex 5 of ring
                    ' 2. A non-numeric part throws in CInt, and the Catch block ends the run.
                    lNetEnd = CInt(Split(sNet, EmbeddedResources.GetString(11997))(1))

                    'Get the feature
                    pFeature = pFeatureClass.GetFeature(lQF)

                    pNewPolygon = CType(pFeature.Shape, IPolygon)

                    'Set the new geometry to be passed on
                    pNewGeometry = New Polygon

                    ' The rebuilt polygon takes the class's Z and M awareness, so the rings added
                    ' to it must match.
                    pZa = pNewGeometry
                    pZa.ZAware = bZ
                    pMA = pNewGeometry
                    pMA.MAware = bM

                    'Cycle through the rings
                    pGeoColl = CType(pFeature.Shape, IGeometryCollection)
                    For lSC = 0 To pGeoColl.GeometryCount - 1
                        pRing = CType(pGeoColl.Geometry(lSC), IRing)
                        'if the ring of interest, work out the end to apply the button push to the feature.  usually segment 0, but can be the last segment if an edit
                        If lSC = lNetRing Then
                            'from the last or first segment, work out where the rubber band should be sent
                            'Get the from segment

                            pSegCollection2 = CType(pRing, ISegmentCollection)

                            'Get the access to the points to move the end of interest
                            pNewPolyCol = CType(pRing, IPointCollection)

                            'Work out the segments to be updated - the ring of the subject
                            If lNetEnd = 0 Or lNetEnd = pNewPolyCol.PointCount - 1 Then
                                ' Vertex 0 and the last vertex are the same location in a closed
                                ' ring, so both the start of segment 0 and the end of the last
                                ' segment move. For example, a ring of 5 points has 4 segments,
                                ' and vertex 0 or 4 moves segments 0 and 3.
                                lSN = 0
                                lSC2 = pSegCollection2.SegmentCount - 1
                                pFromSegment = pSegCollection2.Segment(lSN)
                                If bZ = True Then
                                    pZa = pPoint
                                    pZa.ZAware = True
                                    ' The moved point takes the Z and M values of the vertex it
                                    ' replaces, so heights and measures are preserved.
                                    pPoint.Z = pFromSegment.FromPoint.Z
                                End If
                                If bM = True Then
                                    pMA = pPoint
                                    pMA.MAware = True
                                    pPoint.M = pFromSegment.FromPoint.M
                                End If
                                pFromSegment.FromPoint = pPoint

                                pToSegment = pSegCollection2.Segment(lSC2)
                                pToSegment.ToPoint = pPoint
                            Else
                                ' An interior vertex k joins segment k-1 (its end) and segment k
                                ' (its start). For example, vertex 2 moves the end of segment 1
                                ' and the start of segment 2; a vertex beyond the ring makes
                                ' Segment throw.
                                lSN = lNetEnd - 1
                                lSC2 = lNetEnd
                                pFromSegment = pSegCollection2.Segment(lSN)
                                If bZ = True Then
                                    pZa = pPoint
                                    pZa.ZAware = True
                                    pPoint.Z = pFromSegment.ToPoint.Z
                                End If
                                If bM = True Then
                                    pMA = pPoint
                                    pMA.MAware = True
                                    pPoint.M = pFromSegment.ToPoint.M
                                End If
                                pFromSegment.ToPoint = pPoint
                                pToSegment = pSegCollection2.Segment(lSC2)
                                pToSegment.FromPoint = pPoint
                            End If

                            'Rebuild the ring with the moved segments
                            pSegColl = New Ring
                            ' The new ring is built from the segments in their original order,
                            ' with the two edited segments put back at their indices.
                            pZa = pSegColl
                            pMA = pSegColl
                            pZa.ZAware = bZ
                            pMA.MAware = bM
                            For lCopySeg = 0 To pSegCollection2.SegmentCount - 1
                                If lCopySeg = lSN Then
                                    pSegColl.AddSegment(pFromSegment)
                                ElseIf lCopySeg = lSC2 Then
                                    pSegColl.AddSegment(pToSegment)
                                Else
                                    pSegColl.AddSegment(pSegCollection2.Segment(lCopySeg))
                                End If
                            Next

                            ' Only the targeted ring is replaced; the order of the rings in the
                            ' polygon is preserved.
                            pNewGeometry.AddGeometry(pSegColl)

                        Else : pNewGeometry.AddGeometry(pRing)
                        End If

                    Next

                    ' Every feature listed in fDic is stored, even when no ring index matched. In
                    ' that case the polygon is rebuilt from its original rings.
                    pFeature.Shape = pNewGeometry
                    pFeature.Store()
                Next
            End If
            Return True
        Catch
            MsgBox(Err.Description)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the selected features, or those within pEnv, from the layer named sSourceLayerName
    ''' into pFLayer. Each shape is projected into the target's spatial reference and handed to the
    ''' AttributeCopier or LineCopyHelper routine that fits the source and target geometry types.
    ''' The option strings choose the join behaviour: sPlPgA for polygon to line, sPlPlA for line to
    ''' line, sPgPgA as an integer for polygon targets, and sPgPlA for line to polygon.
    ''' </summary>
    Public Function ET_CopySelectedFromLayer(ByVal pFLayer As IFeatureLayer, ByVal sSourceLayerName As String, ByVal pRefresh As IInvalidArea, ByVal pEnv As IEnvelope, ByVal sPlPlA As String, ByVal sPlPgA As String, ByVal sPgPlA As String, ByVal sPgPgA As String, ByVal dBuf As Double, ByVal pApp As IApplication, ByVal bOver As Boolean, Optional ByVal fCount As Integer = 0) As Boolean
        'Initialize error handler
        Dim bOK As Boolean
        Dim lCount As Integer
        Dim lQC As Integer = 0
        Dim pFCursor As IFeatureCursor = Nothing
        Dim lTarget As Integer, dDistance As Double
        Dim pGeometry As IGeometry, pSourcePolygon As IPolygon, pLocalTopOp As ITopologicalOperator
        ' The join method defaults to resource 2122 and is only changed by the option mappings
        ' below.
        Dim sJoinMethod As String = EmbeddedResources.GetString(2122)
        Try
            Dim pSourceFeature As IFeature
            Dim pSourceLayer As IFeatureLayer = LayerTools.getLayerByName(sSourceLayerName)
            Dim pSourceFClass As IFeatureClass = pSourceLayer.FeatureClass
            Dim pSourceGeo As IGeoDataset = pSourceFClass
            Dim pSourceSpatRef As ISpatialReference = pSourceGeo.SpatialReference
            Dim pTarFClass As IFeatureClass = pFLayer.FeatureClass
            Dim pTarGeo As IGeoDataset = pTarFClass
            Dim pTarSpatRef As ISpatialReference = pTarGeo.SpatialReference

            lCount = pTarFClass.FeatureCount(Nothing)
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(11147))
                    Return False
                End If
            End If

            'Check source geometry type corresponds to target geometry type

            lQC = 1
            Dim bSourceIsArea As Boolean
            Dim bTargetIsArea As Boolean
            Dim bTar As Boolean
            Select Case pSourceFClass.ShapeType
                Case esriGeometryType.esriGeometryPolygon

                    bSourceIsArea = True
                    If pTarFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then

                        bTargetIsArea = False
                        ' Options 3040 and 8935 keep bTar True but reuse the join methods of 3029
                        ' and 8924; options 3029 and 8924 set bTar False. Unrecognised values fall
                        ' back to bTar True and join method 2122.
                        Select Case sPlPgA
                            Case EmbeddedResources.GetString(2122)
                                bTar = True
                                sJoinMethod = EmbeddedResources.GetString(2122)
                            Case EmbeddedResources.GetString(3029)
                                bTar = False
                                sJoinMethod = EmbeddedResources.GetString(3029)
                            Case EmbeddedResources.GetString(3040)
                                bTar = True
                                sJoinMethod = EmbeddedResources.GetString(3029)
                            Case EmbeddedResources.GetString(8924)
                                bTar = False
                                sJoinMethod = EmbeddedResources.GetString(8924)
                            Case EmbeddedResources.GetString(8935)
                                bTar = True
                                sJoinMethod = EmbeddedResources.GetString(8924)
                            Case Else
                                bTar = True
                                sJoinMethod = EmbeddedResources.GetString(2122)
                        End Select

                    ElseIf pTarFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        bTargetIsArea = True
                        ' sPgPgA must hold an integer. CInt throws otherwise, and the Catch block
                        ' reports step 1.
                        lTarget = CInt(sPgPgA)
                    Else
                        Return False
                    End If
                Case esriGeometryType.esriGeometryPolyline

                    bSourceIsArea = False
                    If pTarFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        bTargetIsArea = False

                        Select Case sPlPlA
                            Case EmbeddedResources.GetString(2122)
                                bTar = True
                                sJoinMethod = EmbeddedResources.GetString(2122)
                            Case EmbeddedResources.GetString(3029)
                                bTar = False
                                sJoinMethod = EmbeddedResources.GetString(3029)
                            Case EmbeddedResources.GetString(3040)
                                bTar = True
                                sJoinMethod = EmbeddedResources.GetString(3029)
                            Case Else
                                bTar = True
                                sJoinMethod = EmbeddedResources.GetString(2122)
                        End Select
                    ElseIf pTarFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then

                        bTargetIsArea = True
                        lTarget = CInt(sPgPgA)
                        ' dDistance is only set when sPgPlA equals resource 9014; it is left at 0
                        ' otherwise, and the buffer path below is only taken for that same value.
                        Select Case sPgPlA
                            Case EmbeddedResources.GetString(9014)
                                dDistance = dBuf
                        End Select

                    Else : Return False
                    End If
            End Select

            lQC = 3
            ' Without an envelope, the source layer's selection is used, and an empty result shows
            ' a message naming the layer. With an envelope, the source class is searched by
            ' bounding box instead.
            If pEnv Is Nothing Then
                pFCursor = LayerTools.getSelectedFeatureCursor(fCount, pSourceLayer, EmbeddedResources.GetString(287))
                If pFCursor Is Nothing Then
                    MsgBox(EmbeddedResources.GetString(14320) & pSourceLayer.Name)
                    Return False
                End If
            Else
                pFCursor = LayerTools.geoFeatureBoundingBoxIn(pEnv, pSourceFClass, pSourceSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
            End If

            If pFCursor Is Nothing Then Return False

            Dim pStatBar As IStatusBar = pApp.StatusBar
            Dim pProg As IStepProgressor = pStatBar.ProgressBar
            ' fCount may still be 0 here, which gives a one-step range and a progress bar that is
            ' never updated.
            Dim lStepValue As Integer = CInt(fCount / 100)
            Dim lFeatCount As Integer
            pProg.MinRange = 1
            pProg.MaxRange = fCount + 1
            pProg.StepValue = lStepValue


            pSourceFeature = pFCursor.NextFeature
            lFeatCount = 0
            lQC = 4
            Do While Not pSourceFeature Is Nothing
                If Not pSourceFeature.Shape Is Nothing Then
                    pGeometry = pSourceFeature.ShapeCopy

                    If pGeometry.IsEmpty = False Then
                        ' The source spatial reference is set before Project, because Project
                        ' needs to know the geometry's current system in order to convert it.
                        pGeometry.SpatialReference = pSourceSpatRef
                        pGeometry.Project(pTarSpatRef)
                        If bTargetIsArea = True Then
                            If bSourceIsArea = True Then
                                ' A polygon copied to a polygon target goes through
                                ' ET_CopyPolygonAttributes, with lTarget taken from sPgPgA.
                                bOK = AttributeCopier.ET_CopyPolygonAttributes(pFLayer, CType(pGeometry, IPolygon), pSourceFeature, lTarget, pRefresh)
                            Else
                                Select Case sPgPlA
                                    Case EmbeddedResources.GetString(9014)
                                        pLocalTopOp = pGeometry
                                        ' A line copied to a polygon target is buffered by
                                        ' dDistance, and the resulting polygon is copied with its
                                        ' attributes.
                                        pSourcePolygon = pLocalTopOp.Buffer(dDistance)
                                        bOK = AttributeCopier.ET_CopyPolygonAttributes(pFLayer, pSourcePolygon, pSourceFeature, lTarget, pRefresh)
                                    Case Else
                                        ' When geoToBeBuffered returns True on this path, nothing
                                        ' is copied for that feature.
                                        If ComHelper.geoToBeBuffered(CType(pGeometry, IPolyline)) = False Then
                                            bOK = LineCopyHelper.ET_AddPolyline(pFLayer, CType(pGeometry, IPolyline), pRefresh)
                                        End If
                                End Select
                            End If
                            'target type is polyline
                        Else
                            If bSourceIsArea = True Then
                                pSourcePolygon = pGeometry
                                ' A polygon copied to a line target goes through the boundary-line
                                ' routine, with bTar, the join method and bOver.
                                bOK = AttributeCopier.ET_PolygonAsPolylineCopyAttributes(pFLayer, pSourcePolygon, pSourceFeature, pRefresh, fCount, bTar, sJoinMethod, bOver)
                            Else
                                bOK = AttributeCopier.ET_AddPolylineCopyAttributes(pFLayer, CType(pGeometry, IPolyline), pSourceFeature, pRefresh, fCount, bTar, sJoinMethod, bOver)
                            End If
                        End If
                    End If
                End If
                ' Progress counts source features visited, including those skipped for a missing
                ' or empty shape.
                If fCount > lFeatCount Then
                    pProg.Position = lFeatCount
                    pProg.Message = EmbeddedResources.GetString(14369) & Str(lFeatCount)
                    pProg.Step()
                    pProg.Show()
                End If
                pSourceFeature = pFCursor.NextFeature
                lFeatCount = lFeatCount + 1
            Loop
            pProg.Hide()
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14402) & CStr(lQC))
            Return False
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as ET_AddPolyline, but the line is stored through ET_StoreFeature with field
    ''' values from fieldDic, inside an edit session when bEditing is False. A failed store returns
    ''' False straight away. pApp is not used.
    ''' </summary>
    Public Function ET_AddPolylineA(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea, ByVal fCount As Integer, ByVal bAdd As Boolean, ByVal sAction As String, ByVal bOver As Boolean, ByVal fieldDic As Dictionary(Of String, String), ByVal bEditing As Boolean, ByVal pApp As IApplication) As Boolean
        'Initialize error handler
        Dim lQC As Long = 0
        Dim lFeatureCount As Integer
        Dim bok As Boolean
        Dim pFCursor As IFeatureCursor = Nothing
        Dim dSearchTol As Double
        Try

            Dim pFclass As IFeatureClass = pFLayer.FeatureClass
            Dim pZA As IZAware, pMA As IMAware
            Dim bZ As Boolean, bM As Boolean

            lFeatureCount = pFclass.FeatureCount(Nothing)
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lFeatureCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(11147))
                    Return False
                End If
            End If

            Dim pGeo As IGeoDataset = pFclass
            Dim pSpatRef As ISpatialReference = pGeo.SpatialReference

            bZ = LayerTools.featureClassHasZ(pFclass)
            bM = LayerTools.featureClassHasM(pFclass)

            Dim pTopoOp2 As ITopologicalOperator2 = pPolyline
            pTopoOp2.IsKnownSimple = False
            pTopoOp2.Simplify()
            dSearchTol = ComHelper.getSearchTolerance(pFclass)

            ' Unlike ET_AddPolyline, every Z is reset to 0 whenever the class has Z, even for a
            ' line that already carried heights.
            If bZ Then
                pZA = pPolyline
                pZA.ZAware = True
                Dim pZ As IZ = pPolyline
                pZ.SetConstantZ(0)
            End If
            If bM Then
                pMA = pPolyline
                pMA.MAware = True
            End If

            If bAdd Then
                bok = ET_StoreFeature(pPolyline, pFclass, bEditing, fieldDic)
                If bok = False Then Return False
                Select Case sAction
                    Case EmbeddedResources.GetString(2122)
                        pRefresh.Add(pPolyline)
                        Return True
                    Case Else
                        'add the code for the intersect or polygon - with feature subdivide
                        If fCount = 0 Then fCount = 1
                        ' fCount is raised from 0 to 1 just above. A negative count does nothing
                        ' on this path, not even a refresh.
                        If fCount > 0 Then
                            'Select features intersecting this line
                            pFCursor = LayerTools.geoFeatureBoundingBoxIn(pPolyline, pFclass, pSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
                            bok = EditTools.ET_SelectAndIntersect2(pFLayer, pFCursor, fCount, pRefresh, dSearchTol, bOver)
                        End If

                End Select
            Else
                'add the code for the intersect or polygon - with feature subdivide
                If fCount > 0 Then
                    'Select features intersecting this line
                    pFCursor = LayerTools.geoFeatureBoundingBoxIn(pPolyline, pFclass, pSpatRef, EmbeddedResources.GetString(266), EmbeddedResources.GetString(474))
                    ' Without bAdd the line is not stored; it only splits the features it crosses.
                    bok = PolylineSplitter.ET_SplitWithPolyline2(pFLayer, pFCursor, pPolyline, fCount, pRefresh, dSearchTol, bOver)
                Else
                    pRefresh.Add(pPolyline)
                End If
            End If
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14459) & CStr(lQC))
            Return False
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function
    ''' <summary>
    ''' Stores one point through ET_StoreFeature with values from fieldDic and adds it to the redraw
    ''' area. The result of the store is returned. pApp is not used.
    ''' </summary>
    Public Function ET_AddPointA(ByVal pFLayer As IFeatureLayer, ByVal pPoint As IPoint, ByVal pRefresh As IInvalidArea, ByVal fieldDic As Dictionary(Of String, String), ByVal bEditing As Boolean, ByVal pApp As IApplication) As Boolean
        'Initialize error handler
        Dim lQC As Long = 0
        Dim lFeatureCount As Integer
        Dim bZ As Boolean, bM As Boolean
        Dim bok As Boolean
        Try

            Dim pFclass As IFeatureClass = pFLayer.FeatureClass

            lFeatureCount = pFclass.FeatureCount(Nothing)
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lFeatureCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(11147))
                    Return False
                End If
            End If
            Dim pGeo As IGeoDataset = pFclass
            Dim pSpatRef As ISpatialReference = pGeo.SpatialReference

            bZ = LayerTools.featureClassHasZ(pFclass)
            bM = LayerTools.featureClassHasM(pFclass)

            ' The point's Z is always set to 0 when the class has Z, overwriting any height it
            ' had.
            If bZ Then
                Dim pZA As IZAware = pPoint
                pZA.ZAware = bZ
                pPoint.Z = 0
            End If
            If bM Then
                Dim pMA As IMAware = pPoint
                pMA.MAware = bM
            End If

            'Add the new shape into the invalid area
            bok = ET_StoreFeature(pPoint, pFclass, bEditing, fieldDic)
            ' The point is added to the redraw area even when the store failed.
            pRefresh.Add(pPoint)
            Return bok
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14500) & CStr(lQC))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates a feature in pTargetFClass, fills any ID field found by the AttributeCopier helpers,
    ''' writes the values from fieldDic converted by field type, sets the geometry and stores it.
    ''' When bEditing is False and getWorkspaceFromFClass does not report resource 14638, the store
    ''' is wrapped in its own edit session and operation. That session is aborted on failure.
    ''' </summary>
    Public Function ET_StoreFeature(ByVal pGeom As IGeometry, ByVal pTargetFClass As IFeatureClass, ByVal bEditing As Boolean, ByVal fieldDic As Dictionary(Of String, String)) As Boolean
        'Initialize error handler
        Dim lQC As Integer
        Dim pFeature As IFeature
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pField As IField
        Dim sTarget As String
        Dim bAttEx As Boolean
        Dim bStripDic As Boolean, sOID As String = "", lOIDField As Integer
        Dim sValue As String
        Dim lTargetField As Integer, lField As Integer
        Dim sFieldValue As String
        Dim sKeyVal As Object
        Dim pOpenWSE As IWorkspaceEdit = Nothing
        Dim bOpOpen As Boolean = False

        Try

            'Check whether an ID value applies to the target feature class
            bAttEx = AttributeCopier.ET_CheckFieldExists(pTargetFClass, lTargetField)

            ' The ID step runs only when ET_CheckFieldExists succeeds, and ET_ExtractAttribute
            ' then decides whether a field named by sOID receives a value.
            If bAttEx Then
                Dim sTargetOID As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)

                'Extract the appropriate ID value
                bStripDic = AttributeCopier.ET_ExtractAttribute(pTargetFClass, sTargetOID, sOID)
                If bStripDic Then
                    lOIDField = pTargetFClass.FindField(sOID)
                End If

            End If

            pFeature = pTargetFClass.CreateFeature
            ' The ID field is written before the loop. A matching entry in fieldDic with the null
            ' keyword writes the same value again instead of clearing it.
            If bStripDic = True Then
                'Copy the ID value into its field
                pFeature.Value(lOIDField) = lTargetField
            End If
            lQC = 1
            ' fieldDic must not be Nothing, because For Each over Nothing throws and the failure
            ' is reported with lQC 0.
            For Each sTarget In fieldDic.Keys
                sValue = sTarget

                lQC = 11

                ' Keys that do not match a field in the target are skipped silently.
                lField = pTargetFClass.FindField(sValue)

                'Skip fields that cannot be found in the target
                If lField = -1 Then GoTo SkipFieldAssit
                pField = pTargetFClass.Fields.Field(lField)

                lQC = 12

                sFieldValue = fieldDic(sTarget)
                ' The comparison is done in upper case, so the null keyword from resource 14574
                ' matches in any letter case and becomes DBNull.
                Select Case UCase(sFieldValue)
                    Case EmbeddedResources.GetString(14574)
                        sKeyVal = DBNull.Value
                    Case Else
                        sKeyVal = sFieldValue
                End Select

                lQC = 13

                'Overwrite any existing value
                If IsDBNull(sKeyVal) Then
                    ' Null is written only to nullable fields. For a non-nullable field the
                    ' default value from CreateFeature stays.
                    If pField.IsNullable = True Then
                        If bStripDic Then
                            If lField = lOIDField Then
                                pFeature.Value(lOIDField) = lTargetField
                            Else
                                pFeature.Value(lField) = sKeyVal
                            End If
                        Else
                            pFeature.Value(lField) = sKeyVal
                        End If
                    End If
                Else

                    ' Non-null values are written only after ET_CheckTextField approves them. A
                    ' rejected value shows a message naming the field and the loop continues.
                    bAttEx = AttributeCopier.ET_CheckTextField(pTargetFClass, sValue, sKeyVal)
                    If bAttEx = True Then
                        Select Case pField.Type
                            ' esriFieldType numbers the four numeric types 0 to 3, below String at
                            ' 4, so this case covers small integer, integer, single and double.
                            ' Text that is not numeric is skipped without a message, as is any
                            ' field type not listed.
                            Case Is < esriFieldType.esriFieldTypeString
                                If IsNumeric(sFieldValue) Then
                                    pFeature.Value(lField) = sKeyVal
                                End If
                            Case esriFieldType.esriFieldTypeString
                                pFeature.Value(lField) = sKeyVal
                            Case esriFieldType.esriFieldTypeDate
                                If IsDate(sFieldValue) Then
                                    pFeature.Value(lField) = CDate(sKeyVal)
                                End If
                        End Select
                    Else
                        MsgBox(EmbeddedResources.GetString(14587) & sValue)
                    End If
                End If
                lQC = 19
SkipFieldAssit:
            Next

            ' The geometry is set after the attributes, just before the store.
            pFeature.Shape = pGeom

            Dim pFWS As IWorkspace
            Dim pWSE As IWorkspaceEdit
            Dim sEditing As String = ""
            lQC = 2
            ' sEditing is filled by the call and tells whether the workspace already reports the
            ' state in resource 14638. That state suppresses the local edit session below.
            pFWS = LayerTools.getWorkspaceFromFClass(pTargetFClass, sEditing)
            lQC = 21

            pWSE = pFWS
            lQC = 3
            ' With bEditing False, the function opens its own session. pOpenWSE and bOpOpen record
            ' what is open, so the Catch block can undo exactly that.
            If bEditing = False Then
                If Not sEditing = EmbeddedResources.GetString(14638) Then
                    pWSE.StartEditing(True)
                    pOpenWSE = pWSE
                    pWSE.StartEditOperation()
                    bOpOpen = True
                End If
            End If
            lQC = 4
            If sEditing = EmbeddedResources.GetString(14638) Then
                pFeature.Store()
            Else
                pFeature.Store()
            End If

            lQC = 5

            ' The operation is closed before editing stops, and StopEditing(True) saves the edits.
            ' pOpenWSE is cleared so a later failure does not abort a session that is already
            ' closed.
            If bEditing = False Then
                If Not sEditing = EmbeddedResources.GetString(14638) Then
                    pWSE.StopEditOperation()
                    bOpOpen = False
                    pWSE.StopEditing(True)
                    pOpenWSE = Nothing
                End If
            End If

            lQC = 6

            Return True
        Catch
            ' On failure the open operation is aborted first, then editing stops without saving.
            ' This discards the new feature when the session was opened here.
            If Not pOpenWSE Is Nothing Then
                If bOpOpen Then pOpenWSE.AbortEditOperation()
                pOpenWSE.StopEditing(False)
            End If
            MsgBox(Err.Description & EmbeddedResources.GetString(14645) & CStr(lQC))
            Return False
        Finally
            ComHelper.ET_ReleaseObject(pFeatureCursor)
        End Try
    End Function
    ''' <summary>
    ''' Stores one point in the layer's class without a registration check or attribute values,
    ''' after matching Z and M to the class.
    ''' </summary>
    Public Function ET_AddPoint(ByVal pFLayer As IFeatureLayer, ByVal pPoint As IPoint, ByVal pRefresh As IInvalidArea) As Boolean
        'Initialize error handler
        Dim pFCursor As IFeatureCursor = Nothing
        Dim lQC As Integer
        Try
            Dim pFeat As IFeature

            Dim pFclass As IFeatureClass = pFLayer.FeatureClass
            Dim bZ As Boolean, bM As Boolean


            Dim pGeo As IGeoDataset = pFclass
            Dim pSpatRef As ISpatialReference = pGeo.SpatialReference
            Dim pZA As IZAware = pPoint
            Dim pMA As IMAware = pPoint

            bZ = LayerTools.featureClassHasZ(pFclass)
            bM = LayerTools.featureClassHasM(pFclass)

            ' Z is set to 0 only when the point was not already Z-aware, and Z is removed for
            ' classes without Z. M always follows the class.
            If bZ Then
                If Not pZA.ZAware Then
                    pZA.ZAware = True
                    pPoint.Z = 0
                End If
            Else
                pZA.ZAware = False
            End If
            pMA.MAware = bM

            'Add the new shape into the invalid area
            pRefresh.Add(pPoint)
            ' The point is added to the redraw area before the feature is created, so it is
            ' included even if the store throws.
            pFeat = pFclass.CreateFeature
            lQC = 5
            pFeat.Shape = pPoint
            pFeat.Store()
            lQC = 6
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14684) & CStr(lQC))
            Return False
        Finally
            ComHelper.ET_ReleaseObject(pFCursor)
        End Try
    End Function
    ''' <summary>
    ''' Builds polygons from the selected lines of pSourceLayer and adds each one to pFLayer through
    ''' ET_AddPolygon with iPriority. The selected lines are combined by
    ''' GeometryHelpers.combineGeometriesCentreLine, and the areas they enclose are generated by
    ''' GeometryConverter.ET_GenerateIntersectArea. dFuzzy is not used.
    ''' </summary>
    Public Function ET_BuildPolygonRun(ByVal pFLayer As IFeatureLayer, ByVal pSourceLayer As IFeatureLayer, ByVal dFuzzy As Double, ByVal iPriority As Integer, ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
        'Initialize error handler
        Dim lSegCount As Integer
        Dim lMax As Integer
        Dim lSC As Integer
        Dim pNewPoly As IPolygon
        Dim bok As Boolean
        Dim pSourceFCursor As IFeatureCursor = Nothing
        Try
            Dim pFclass As IFeatureClass = pFLayer.FeatureClass
            Dim pGeo As IGeoDataset = pFclass
            Dim pSpatRef As ISpatialReference = pGeo.SpatialReference
            Dim lFeatureCount As Integer
            lFeatureCount = pFclass.FeatureCount(Nothing)

            ' Besides the usual check, lMax is set to 100 or 100000000 depending on IsRegistered.
            ' Here it only changes the warning and the progress range.
            If AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) = False Then
                If lFeatureCount >= 100 Then
                    MsgBox(EmbeddedResources.GetString(11147))
                    Return False
                End If
                lMax = 100
            Else : lMax = 100000000

            End If

            ' Only polyline source layers can enclose areas, so any other shape type stops the run
            ' with a message.
            If pSourceLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryPolyline Then
                MsgBox(EmbeddedResources.GetString(14717))
                Return False
            End If

            ' lSegCount is read after the call, and 0 stops the run with a message.
            pSourceFCursor = LayerTools.getSelectedFeatureCursor(lSegCount, pSourceLayer, EmbeddedResources.GetString(474))
            If lSegCount = 0 Then
                MsgBox(EmbeddedResources.GetString(14814))
                Return False
            End If
            Dim pCombined As IGeometryCollection = GeometryHelpers.combineGeometriesCentreLine(pSourceLayer, pSourceFCursor)

            'Create a collection of polygons from the combined lines
            Dim pExts As IGeometryCollection = GeometryConverter.ET_GenerateIntersectArea(pCombined, pApp, True)

            'Test for the number of polygons to be created
            If pExts Is Nothing Then
                ' A Nothing result and an empty collection both show the same message and return
                ' False.
                MsgBox(EmbeddedResources.GetString(14897))
                Return False
            End If
            If pExts.GeometryCount = 0 Then
                MsgBox(EmbeddedResources.GetString(14897))
                Return False
            End If

            ' A count above lMax only shows a warning. The loop below still runs over every
            ' generated polygon; otherwise lMax becomes the exact count for the progress bar.
            If pExts.GeometryCount > lMax Then
                MsgBox(EmbeddedResources.GetString(15022) & CStr(lMax) & EmbeddedResources.GetString(15097))
            Else
                lMax = pExts.GeometryCount
            End If

            'Initialise the status bar
            Dim pStatBar As IStatusBar = pApp.StatusBar
            Dim pProg As IStepProgressor = pStatBar.ProgressBar
            ' For example, 350 polygons give CInt(3.5) = 4 under half-to-even rounding, and fewer
            ' than 50 polygons give a step of 0.
            Dim lStepValue As Integer = CInt(lMax / 100)
            pProg.MinRange = 1
            pProg.MaxRange = lMax + 1
            pProg.StepValue = lStepValue


            'Iterate through each of the geometries.  Add them in the appropriate way.
            For lSC = 0 To pExts.GeometryCount - 1
                pNewPoly = pExts.Geometry(lSC)
                Dim pTopoOp2 As ITopologicalOperator2 = pNewPoly
                ' Each generated polygon is simplified before ET_AddPolygon, which clips it
                ' against the features already in pFLayer.
                pTopoOp2.IsKnownSimple = False
                pTopoOp2.Simplify()
                ' bok is not checked. ET_AddPolygon shows its own error message, and the loop goes
                ' on with the next polygon.
                bok = ET_AddPolygon(pFLayer, CType(pNewPoly, IPolygon), iPriority, pRefresh)

                If pExts.GeometryCount > lSC Then
                    pProg.Position = lSC
                    pProg.Message = (EmbeddedResources.GetString(15168) & Str(lSC))
                    pProg.Step()
                    pProg.Show()
                End If
            Next

            pProg.Hide()
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(15205))
            Return False
        Finally
            ComHelper.ET_ReleaseObject(pSourceFCursor)
        End Try
    End Function

End Module
End Namespace
