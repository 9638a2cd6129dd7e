' Builds polygon rings from a network of line segments. Each segment's points are stored by ID,
' and its two end points become graph nodes keyed by their coordinate text, with a pair of
' opposite half-edges per segment. The expected order is: a load step (createTopology from a
' binary file, or createTopologyM from an in-memory list), then removeDangles to strip chains that
' end at a node with one edge, then constructPolygons, then createPolygons or createPolygonsM to
' emit the results. constructPolygons sorts the edges at each node by bearing, links each incoming
' edge to the next outgoing edge, walks the linked cycles into rings, classifies each ring by
' orientation, and attaches rings of orientation 1 to an enclosing ring of orientation -1. All
' steps share _nDict, _segDict and _pList, and each long step can show a frmRun progress form and
' stop when its cancel flag is set.
Imports System.Windows.Forms
Imports System.IO

Namespace RenveTia
''' <summary>
''' Nothing here clears the three collections. Loading twice into the same instance adds to the
''' existing graph, and a repeated segment ID then makes the load fail.
''' </summary>
Public Class clsTopology
    ''' <summary>
    ''' Maps a node key (x text, separator, y text) to the half-edges that leave that node. A
    ''' segment's forward edge sits under its first point's key and its twin under its last point's
    ''' key.
    ''' </summary>
    Protected _nDict As New Dictionary(Of String, List(Of clsTopEdge))
    ''' <summary>
    ''' Maps a segment ID to that segment's points in stored order. Edges refer back here through
    ''' segmentID, and every later step reads geometry only from this table.
    ''' </summary>
    Protected _segDict As New Dictionary(Of Integer, List(Of clsTopPnt))
    ''' <summary>
    ''' Holds the rings found by constructPolygons, in the order they were created; ring IDs start
    ''' at 1 and follow this order.
    ''' </summary>
    Protected _pList As New List(Of clsTopRing)

    ''' <summary>
    ''' Used as the z value of every point that createPolygonsM builds; nothing in this class
    ''' assigns it.
    ''' </summary>
    Protected _zNAN As Single

    ''' <summary>
    ''' Atan(1) is a quarter of pi, so this evaluates to pi; it converts radian bearings to degrees.
    ''' </summary>
    Protected Pi As Double = 4.0 * System.Math.Atan(1.0)
    ''' <summary>
    ''' Together with iMinusOne, forms the point (0, 0, -1) that createPolygons writes after each
    ''' ring, which is the same pattern the loaders drop as filler.
    ''' </summary>
    Protected dZero As Double = 0.0
    Protected iMinusOne As Short = -1

    '####################################################################################################################
    '####################################################################################################################
    Public Property nDict() As Dictionary(Of String, List(Of clsTopEdge))
        Get
            Return Me._nDict
        End Get
        Set(ByVal value As Dictionary(Of String, List(Of clsTopEdge)))
            ' Assigning replaces the dictionary that every method reads, so a graph built
            ' elsewhere must follow the same key and twin-edge layout.
            Me._nDict = value
        End Set
    End Property

    ''' <summary>
    ''' Edges look up their points here by segmentID, so a replacement must contain every ID still
    ''' referenced from nDict.
    ''' </summary>
    Public Property segDict() As Dictionary(Of Integer, List(Of clsTopPnt))
        Get
            Return Me._segDict
        End Get
        Set(ByVal value As Dictionary(Of Integer, List(Of clsTopPnt)))
            Me._segDict = value
        End Set
    End Property

    ''' <summary>
    ''' After constructPolygons, the ringOrientation, extents and innerRingList of these rings drive
    ''' both output methods.
    ''' </summary>
    Public Property pList() As List(Of clsTopRing)
        Get
            Return Me._pList
        End Get
        Set(ByVal value As List(Of clsTopRing))
            Me._pList = value
        End Set

    End Property
    '####################################################################################################################
    '####################################################################################################################

    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function createTopology(ByVal binFileName As String, _
                                    ByRef frmProg As frmRun) As Integer    ' Integer

        ' Reads a binary segment file into the graph. It returns minus the node count on success,
        ' 1000098 when the file is missing, 1000099 after any exception (shown in a message box),
        ' and uCANCEL if the user cancels. Each record is an Int32 segment ID, an Int32 point
        ' count, and that many points of Double x, Double y and Int16 type.
        Dim tStep As Integer
        Dim tmpInt As Integer
        Dim progVisible As Boolean = False

        ' Declared outside the Try so the Finally block can close whatever was opened before a
        ' failure.
        Dim oFileStream As FileStream = Nothing
        Dim oFile As System.IO.BinaryReader = Nothing
        Try           'read in the binary file

            Dim FI As System.IO.FileInfo
            Dim nTotal As Long
            Dim i As Long = 0
            Dim oID As Integer
            Dim rID As Integer
            Dim row As Integer
            Dim nMod As Integer
            Dim kPercent As Integer
            Dim nPnts As Integer
            Dim x As Double
            Dim y As Double
            Dim t As Short
            Dim key As String
            Dim tmpEdge As clsTopEdge
            Dim twinEdge As clsTopEdge
            Dim tpList As List(Of clsTopPnt)


            tmpInt = 0
            If File.Exists(binFileName) Then              '///read file
                FI = My.Computer.FileSystem.GetFileInfo(binFileName)      'Get the length of the file.
                ' The file length in bytes is the loop bound: records are read until the byte
                ' counter reaches it. A file whose last record is cut short ends in an
                ' end-of-stream exception and returns 1000099.
                nTotal = FI.Length                            'Set up file stream and binary reader.
                oFileStream = New FileStream(binFileName, FileMode.Open, FileAccess.Read)
                oFile = New BinaryReader(oFileStream)
                i = 0

                ' A progress form is used only when one is passed, and every later form call is
                ' guarded by this flag.
                If Not frmProg Is Nothing Then progVisible = True

                'read each polyline feature's long FID integer assigned when each line feature is parsed from the line shape file.
                'this FID is written with the original list of features from the line shape file to ensure that no feature is lost
                'if the file is subsequently split up for parallel processing, or if any failures in the process disconnect 
                'attribute data from geometry.
                While progVisible
                    'APPLY focus to program to update form index object - necessary through interop calls
                    ComputeProgressStep(100, tStep, nMod)
                    ' Progress for this step is counted in whole percent, so the total is 100.
                    ' ComputeProgressStep then gives step 100 and nMod 10, so the bar moves in 10
                    ' percent jumps.
                    frmProg.initStep(VelriVan.pub.mn_Parser & "...", "", 0, tStep, nMod)
                    frmProg.Show()

                    ' Lets the newly shown form paint before the tight read loop starts.
                    Application.DoEvents()
                    ' The While runs at most once and acts as an If; Exit While prevents any
                    ' second pass.
                    Exit While
                End While

                While i < nTotal
                    If progVisible Then
                        ' Integer percent of bytes consumed: 2,500 of 10,000 bytes gives 25.
                        kPercent = (i * 100) \ nTotal

                        'update the progress bar form on percentage points
                        If kPercent >= (row + nMod) Then
                            ' Reached only when the percent has moved at least nMod past the last
                            ' reported value, which keeps form calls rare. Returning on cancel
                            ' still runs Finally, so the reader is closed and the form hidden.
                            If frmProg.cancelPressed = True Then
                                createTopology = frmRun.enumReturn.uCANCEL
                                Exit Function
                            End If
                            ' Snaps the reported value down to a multiple of nMod. With nMod 10
                            ' and kPercent 37, row becomes 30 and the next report waits for 40.
                            row = (kPercent \ nMod) * nMod
                            frmProg.progressMessage = row.ToString & VelriVan.pub.msg_percentParsed
                            '///////////////////////////////////////////////////////////
                            '//REQUIRED////////////////////////////////////////////////
                            frmProg.updateProgress("", "", row)
                            '//REQUIRED///////////////////////////////////////////////
                        End If
                    End If

                    ' Start of one record: segment ID, then point count.
                    oID = oFile.ReadInt32
                    nPnts = oFile.ReadInt32
                    ' i counts bytes consumed so it can be compared with the file length; the two
                    ' Int32 header fields take 8.
                    i += 8

                    tpList = New List(Of clsTopPnt)
                    ' A point count of zero, or a record made only of filler points, leaves tpList
                    ' empty. The Item(0) below then throws and the load ends with 1000099.
                    For rID = 0 To nPnts - 1
                        x = oFile.ReadDouble
                        y = oFile.ReadDouble
                        t = oFile.ReadInt16
                        i += 18 '8 + 8 + 2 = 18

                        ' Points equal to (0, 0, -1) are filler and are read but not stored, so
                        ' tpList may be shorter than nPnts. The byte count still advances for
                        ' them.
                        If Not (x = 0.0 And y = 0.0 And t = -1) Then
                            tpList.Add(New clsTopPnt(x, y, t))
                        End If
                    Next rID

                    ' The node key is the text form of the first point's x and y joined by
                    ' pt_Separator. Segments meet at a node only if these strings match exactly,
                    ' so coordinates that differ in any printed digit give separate nodes.
                    key = (tpList.Item(0)).x.ToString & VelriVan.pub.pt_Separator _
                            & (tpList.Item(0)).y.ToString

                    Dim key2 As String = tpList.Item(tpList.Count - 1).x.ToString _
                            & VelriVan.pub.pt_Separator & tpList.Item(tpList.Count - 1).y.ToString

                    ' Add throws on a segment ID that is already present, which ends the load
                    ' through the Catch.
                    _segDict.Add(oID, tpList)

                    Dim nList As List(Of clsTopEdge)

                    ' Each segment yields two half-edges that point at each other. tmpEdge runs
                    ' from first point to last, twinEdge runs back, and both carry the segment ID
                    ' so either can find the points.
                    tmpEdge = New clsTopEdge(key, key2, oID)
                    twinEdge = New clsTopEdge(key2, key, oID)
                    tmpEdge.twinE = twinEdge
                    twinEdge.twinE = tmpEdge
                    ' edgeDirection True means the segment's points are read in stored order when
                    ' walking this edge; False means they are read last to first.
                    tmpEdge.edgeDirection = True
                    twinEdge.edgeDirection = False


                    ' The forward edge leaves the first point, so it joins that node's outgoing
                    ' list; the list is created on the node's first use.
                    If _nDict.ContainsKey(key) = True Then
                        nList = _nDict.Item(key)
                        nList.Add(tmpEdge)
                    Else
                        nList = New List(Of clsTopEdge)
                        nList.Add(tmpEdge)
                        _nDict.Add(key, nList)
                    End If


                    ' The twin leaves the last point. If the segment is closed (key equals key2),
                    ' both half-edges end up in the same list.
                    If _nDict.ContainsKey(key2) = True Then
                        nList = _nDict.Item(key2)
                        nList.Add(twinEdge)
                    Else
                        nList = New List(Of clsTopEdge)
                        nList.Add(twinEdge)
                        _nDict.Add(key2, nList)
                    End If
                End While
                ' Success is signalled by a non-positive value. Three segments meeting at one node
                ' and ending at three others give four nodes and a result of -4.
                tmpInt = -_nDict.Count
            Else
                ' Returned when no file exists at the given path.
                tmpInt = 1000098    'Cannot find file, check on path or make sure file is unzipped
            End If
            createTopology = tmpInt

        Catch oErr As Exception
            MsgBox(oErr.Message & VelriVan.pub.msg_TopologyError)
            ' Any exception, including a cut-short file, an empty point list or a duplicate ID, is
            ' shown in a message box and returns this code. Whatever was added to the dictionaries
            ' before the failure remains.
            createTopology = 1000099
        Finally
            ' The reader and stream are closed on every path, including cancel and error, and the
            ' form is hidden if it was shown.
            If oFile IsNot Nothing Then oFile.Close()
            If oFileStream IsNot Nothing Then oFileStream.Close()
            If progVisible Then frmProg.Hide()
        End Try

    End Function
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '///////////////////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function createTopologyM(ByRef plineList As List(Of clsET_Pline), _
                ByRef frmProg As frmRun) As Integer    ' Integer

        ' Builds the same graph as createTopology from an in-memory list of polylines, using each
        ' one's featureOID as the segment ID. It returns minus the node count, 1000098 for an
        ' empty list, or 1000099 after an exception. No cancel check is made inside its loop.
        Dim tStep As Integer
        Dim tmpInt As Integer
        Dim progVisible As Boolean = False

        Try

            Dim oID As Integer
            Dim rID As Integer
            Dim nMod As Integer
            Dim nPnts As Integer
            Dim x As Double
            Dim y As Double
            Dim t As Short
            Dim key As String
            Dim tmpEdge As clsTopEdge
            Dim twinEdge As clsTopEdge
            Dim tpList As List(Of clsTopPnt)
            Dim pl As clsET_Pline
            Dim nTotal As System.Int64

            tmpInt = 0

            If plineList.Count() > 0 Then

                nTotal = plineList.Count()
                If Not frmProg Is Nothing Then progVisible = True
                If progVisible Then
                    ' The step size comes from the polyline count. The loop below does not report
                    ' progress, so the form only shows that work has started.
                    ComputeProgressStep(CInt(nTotal), tStep, nMod)
                    frmProg.initStep(VelriVan.pub.mn_Parser & "...", "", 0, tStep, nMod)
                    frmProg.Show()
                    Application.DoEvents()
                End If
                'read each polyline feature's long FID integer assigned when each line feature is parsed from the line shape file.
                'this FID is written with the original list of features from the line shape file to ensure that no feature is lost
                'if the file is subsequently split up for parallel processing, or if any failures in the process disconnect 
                'attribute data from geometry.
                For Each pl In plineList
                    ' The polyline's featureOID becomes the segment ID, so IDs must be unique
                    ' across the list or the Add below throws.
                    oID = pl.featureOID
                    ' numPoints sets how many entries of Points are read, so it must not exceed
                    ' the real number of points or Item throws.
                    nPnts = pl.numPoints
                    tpList = New List(Of clsTopPnt)

                    For rID = 0 To nPnts - 1
                        x = pl.Points.Item(rID).x
                        y = pl.Points.Item(rID).y
                        t = pl.Points.Item(rID).PointType

                        ' Uses the same filler filter as the file loader, so both sources produce
                        ' identical point lists.
                        If Not (x = 0.0 And y = 0.0 And t = -1) Then
                            tpList.Add(New clsTopPnt(x, y, t))
                        End If
                    Next rID

                    key = (tpList.Item(0)).x.ToString & VelriVan.pub.pt_Separator _
                            & (tpList.Item(0)).y.ToString

                    Dim key2 As String = tpList.Item(tpList.Count - 1).x.ToString _
                            & VelriVan.pub.pt_Separator & tpList.Item(tpList.Count - 1).y.ToString

                    _segDict.Add(oID, tpList)

                    Dim nList As List(Of clsTopEdge)

                    tmpEdge = New clsTopEdge(key, key2, oID)
                    twinEdge = New clsTopEdge(key2, key, oID)
                    tmpEdge.twinE = twinEdge
                    twinEdge.twinE = tmpEdge
                    tmpEdge.edgeDirection = True
                    twinEdge.edgeDirection = False


                    If _nDict.ContainsKey(key) = True Then
                        nList = _nDict.Item(key)
                        nList.Add(tmpEdge)
                    Else
                        nList = New List(Of clsTopEdge)
                        nList.Add(tmpEdge)
                        _nDict.Add(key, nList)
                    End If

                    If _nDict.ContainsKey(key2) = True Then
                        nList = _nDict.Item(key2)
                        nList.Add(twinEdge)
                    Else
                        nList = New List(Of clsTopEdge)
                        nList.Add(twinEdge)
                        _nDict.Add(key2, nList)
                    End If
                Next pl

                ' Same result convention as createTopology: minus the number of distinct nodes.
                tmpInt = -_nDict.Count
            Else
                tmpInt = 1000098
            End If
            createTopologyM = tmpInt

        Catch oErr As Exception
            MsgBox(oErr.Message & VelriVan.pub.msg_TopologyError)
            createTopologyM = 1000099
        Finally
            If progVisible Then frmProg.Hide()
        End Try

    End Function

    ''' <summary>
    ''' Deletes every segment that ends at a node with only one edge, and keeps deleting along the
    ''' chain while a removal leaves another single-edge node. It must run before constructPolygons,
    ''' which links only nodes with more than one edge. Returns uSUCCESS, uCANCEL, or 1000099 after
    ''' an exception.
    ''' </summary>
    Public Function removeDangles(ByRef frmProg As frmRun) As Integer
        Dim tStep As Integer
        Dim progVisible As Boolean = False
        Dim nMod As Integer
        Dim col As Integer

        ' Keys of emptied nodes are collected here and removed after the loop, because removing
        ' entries from _nDict while For Each walks it would make the enumerator throw.
        Dim keyList As New List(Of String)

        Try

            If Not frmProg Is Nothing Then progVisible = True

            If progVisible Then
                ComputeProgressStep(_nDict.Count, tStep, nMod)
                frmProg.initStep(VelriVan.pub.mn_deleteDangles & "...", "", 0, tStep, nMod)
                frmProg.Show()
                Application.DoEvents()
            End If

            Dim success As Boolean
            col = 0
            Dim dictRecord As KeyValuePair(Of String, List(Of clsTopEdge))
            ' Only the edge lists change during this walk, never the dictionary's set of keys, so
            ' the enumeration stays valid.
            For Each dictRecord In _nDict
                If progVisible Then
                    ' Progress and cancel are checked once every nMod nodes; with 5,000 nodes nMod
                    ' is 100.
                    If (col Mod nMod = 0) Then
                        If frmProg.cancelPressed = True Then
                            removeDangles = frmRun.enumReturn.uCANCEL
                            Exit Function
                        End If
                        frmProg.updateProgress("", "", col)
                    End If
                End If
                ' One outgoing edge means the node is the free end of a chain. A node already
                ' emptied by an earlier removal has Count 0 and is passed over, so it stays in the
                ' dictionary with an empty list.
                If dictRecord.Value.Count = 1 Then
                    success = removeDangle(dictRecord.Key, keyList)
                End If
                col += 1
            Next dictRecord

            ' Remove returns False for a key listed twice or already gone, so repeats in keyList
            ' only cost a lookup.
            For i As Integer = 0 To keyList.Count - 1
                Dim removed As Boolean = _nDict.Remove(keyList(i))
            Next i

            If progVisible Then frmProg.Hide()
            ' Success is returned whatever removeDangle reported for each node.
            removeDangles = frmRun.enumReturn.uSUCCESS

        Catch oErr As Exception
            MsgBox(oErr.Message & VelriVan.pub.msg_TopologyError)
            removeDangles = 1000099
        End Try
    End Function

    ''' <summary>
    ''' Turns the cleaned graph into rings in four passes over shared state. First it links edges
    ''' around each node by bearing. Next it walks the linked cycles and splits them into rings
    ''' stored in _pList. Then it rebuilds each ring's points to get its extent and orientation.
    ''' Finally it attaches orientation 1 rings to an enclosing orientation -1 ring. Returns
    ''' uSUCCESS, uCANCEL or 1000099; a cancel or error leaves finished passes in place.
    ''' </summary>
    Public Function constructPolygons(ByRef frmProg As frmRun) As Integer
        Dim tStep As Integer
        Dim progVisible As Boolean = False
        Dim nMod As Integer

        Try

            If Not frmProg Is Nothing Then progVisible = True

            If progVisible Then
                ComputeProgressStep(_nDict.Count, tStep, nMod)
                frmProg.initStep(VelriVan.pub.mn_createPolygons & "...", "", 0, tStep, nMod)
                frmProg.Show()
                Application.DoEvents()
            End If

            Dim col As Integer = 0
            Dim dAzi As Double
            Dim edgeList As List(Of clsTopEdge)

            For Each dictRecord As KeyValuePair(Of String, List(Of clsTopEdge)) In _nDict
                If progVisible Then
                    If (col Mod nMod = 0) Then
                        If frmProg.cancelPressed = True Then
                            constructPolygons = frmRun.enumReturn.uCANCEL
                            Exit Function
                        End If
                        frmProg.updateProgress("", "", col)
                    End If
                End If
                ' Nodes with one edge are skipped, so the edge arriving there never receives
                ' nextE. removeDangles must have removed such nodes, or the cycle walk below meets
                ' Nothing and throws.
                If dictRecord.Value.Count > 1 Then
                    edgeList = dictRecord.Value
                    For Each e As clsTopEdge In edgeList
                        Dim oID As Integer = e.segmentID
                        ' The bearing is taken from the edge's own segment points, so a segment
                        ' needs at least two stored points here.
                        Dim pList As List(Of clsTopPnt) = _segDict(oID)
                        '/// get the compass bearing along the segment
                        If e.edgeDirection = True Then
                            '/// get the initial segment bearing as the first directional point to allow snapping of all lines
                            Select Case (pList.Item(1).pType)
                                ' Point 1 is the segment's second point. For type 0 the bearing is
                                ' the direction from point 0 to point 1, in degrees
                                ' counter-clockwise from the +x axis, in (-180, 180]: from (0,0)
                                ' to (0,2) it is 90.
                                Case 0
                                    dAzi = Math.Atan2(pList.Item(1).y - pList.Item(0).y, pList.Item(1).x - pList.Item(0).x)
                                    e.segAngle = 180 * dAzi / Pi
                                ' For type 1 the bearing is the direction from point 1 back to
                                ' point 0, turned a quarter turn counter-clockwise. With point 0
                                ' at (0,0) and point 1 at (1,0) the raw angle is 180, turned it is
                                ' 270, and wrapped it is -90. A point 1 of any type other than 0,
                                ' 1 or 2 leaves segAngle unchanged.
                                Case 1
                                    dAzi = Math.Atan2(pList.Item(0).y - pList.Item(1).y, pList.Item(0).x - pList.Item(1).x)
                                    ' Keeps the turned angle inside (-pi, pi]: adding half pi and
                                    ' then subtracting two pi is the same as subtracting one and a
                                    ' half pi.
                                    If dAzi + (0.5 * Pi) > Pi Then
                                        dAzi = dAzi - (1.5 * Pi)
                                    Else
                                        dAzi = dAzi + (0.5 * Pi)
                                    End If
                                    e.segAngle = 180 * dAzi / Pi
                                ' Type 2 turns the same vector a quarter turn clockwise, so the
                                ' example above gives 90; this test wraps values that fall below
                                ' -pi.
                                Case 2
                                    dAzi = Math.Atan2(pList.Item(0).y - pList.Item(1).y, pList.Item(0).x - pList.Item(1).x)
                                    If dAzi - (0.5 * Pi) < -Pi Then
                                        dAzi = dAzi + (1.5 * Pi)
                                    Else
                                        dAzi = dAzi - (0.5 * Pi)
                                    End If
                                    e.segAngle = 180 * dAzi / Pi
                            End Select
                        Else
                            '/// get the terminating segment bearing as the last directional point to allow snapping of all lines
                            If pList.Item(pList.Count - 2).pType = 0 Then

                                ' A reverse edge leaves from the segment's last point. When the
                                ' second-last point has type 0, the bearing runs from the last
                                ' point toward the second-last.
                                dAzi = Math.Atan2(pList.Item(pList.Count - 2).y - pList.Item(pList.Count - 1).y, _
                                    pList.Item(pList.Count - 2).x - pList.Item(pList.Count - 1).x)
                                e.segAngle = 180 * dAzi / Pi
                            Else
                                Select Case (pList.Item(pList.Count - 2).pType)
                                    ' Here the vector runs from the second-last point to the last,
                                    ' the reverse of the forward case. So the quarter turn is
                                    ' clockwise for type 1 and counter-clockwise for type 2, and
                                    ' both branches wrap into (-pi, pi] as above.
                                    Case 1  'right turn
                                        dAzi = Math.Atan2(pList.Item(pList.Count - 1).y - pList.Item(pList.Count - 2).y, _
                                            pList.Item(pList.Count - 1).x - pList.Item(pList.Count - 2).x)
                                        If dAzi - (0.5 * Pi) < -Pi Then
                                            dAzi = dAzi + (1.5 * Pi)
                                        Else
                                            dAzi = dAzi - (0.5 * Pi)
                                        End If
                                        e.segAngle = 180 * dAzi / Pi

                                    Case 2  'left turn
                                        dAzi = Math.Atan2(pList.Item(pList.Count - 1).y - pList.Item(pList.Count - 2).y, _
                                            pList.Item(pList.Count - 1).x - pList.Item(pList.Count - 2).x)
                                        If dAzi + (0.5 * Pi) > Pi Then
                                            dAzi = dAzi - (1.5 * Pi)
                                        Else
                                            dAzi = dAzi + (0.5 * Pi)
                                        End If
                                        e.segAngle = 180 * dAzi / Pi
                                End Select
                            End If
                        End If
                    Next e
                    ' Sorts the node's outgoing edges by ascending bearing, which is
                    ' counter-clockwise order starting from -180 degrees. Equal bearings compare
                    ' as 0, and List.Sort does not fix their order.
                    Dim comparer As IComparer(Of clsTopEdge) = New EdgeAngleComparer()
                    edgeList.Sort(comparer)
                    '///assign incoming edge to start polygonization
                    For j As Integer = 0 To edgeList.Count - 1
                        ' Arriving at this node along e.twinE, the walk continues on the next edge
                        ' counter-clockwise. With sorted bearings -90, 0 and 90, the edge arriving
                        ' opposite -90 goes next to 0, the one opposite 0 goes to 90, and the last
                        ' wraps around.
                        Dim e As clsTopEdge = edgeList.Item(j)
                        If j < edgeList.Count() - 1 Then
                            e.twinE.nextE = edgeList.Item(j + 1)
                        Else
                            ' The last sorted edge wraps to the first, closing the fan so every
                            ' edge entering the node has a successor.
                            e.twinE.nextE = edgeList.Item(0)
                        End If
                    Next j
                End If
                col += 1
            Next dictRecord

            If progVisible Then frmProg.Hide()

            '------------------------------------- reset progress form step and total
            Dim inToPoly As Boolean = False
            Dim bLoop As Boolean
            ' Ring IDs are handed out from 1 in creation order, so they never clash with the 0 and
            ' -1 markers on edges.
            Dim polyID As Integer = 0

            '///////////////////////////////////////////////////////////////////////////////
            'new enclosure building
            If progVisible Then
                ComputeProgressStep(_nDict.Count, tStep, nMod)
                frmProg.initStep(VelriVan.pub.mn_encloseList & "...", "", 0, tStep, nMod)
                frmProg.Show()
                Application.DoEvents()
            End If

            Dim edgeList2 As List(Of clsTopEdge)
            Dim orphanOuterRings As List(Of clsTopEdge)
            Dim orphanInnerRings As Dictionary(Of String, List(Of clsTopEdge))
            Dim loop1e1 As clsTopEdge
            Dim i As Integer = 0

            ' Second pass: every still-unvisited edge starts a walk along nextE that collects one
            ' closed cycle. Its edges are marked -1 while the cycle is split into rings.
            For Each dictRecord As KeyValuePair(Of String, List(Of clsTopEdge)) In _nDict
                If progVisible Then
                    If (i Mod nMod = 0) Then
                        If frmProg.cancelPressed = True Then
                            constructPolygons = frmRun.enumReturn.uCANCEL
                            Exit Function
                        End If
                        frmProg.updateProgress("", "", i)
                    End If
                End If
                edgeList = dictRecord.Value
                For Each e As clsTopEdge In edgeList
                    ' polyID 0 means unvisited, -1 means walked but not put in a ring, and a
                    ' positive value is the ring the edge belongs to. Only 0 starts a walk.
                    If e.polyID = 0 Then
                        loop1e1 = e
                        inToPoly = True
                        edgeList2 = New List(Of clsTopEdge)
                        ' The walk ends only on returning to e, so it relies on nextE forming a
                        ' closed cycle through e.
                        Do While inToPoly
                            loop1e1.polyID = -1
                            edgeList2.Add(loop1e1)
                            loop1e1 = loop1e1.nextE
                            If loop1e1 Is e Then
                                inToPoly = False
                            End If
                        Loop
                        ' The two collections hold pieces of the cycle. orphanOuterRings is the
                        ' run of kept edges being built; orphanInnerRings stores finished runs
                        ' keyed by the end node of their last edge.
                        orphanOuterRings = New List(Of clsTopEdge)
                        orphanInnerRings = New Dictionary(Of String, List(Of clsTopEdge))
                        bLoop = False

                        If edgeList2.Count() > 0 Then

                            While edgeList2.Count() > 0
                                loop1e1 = edgeList2(0)
                                ' An edge is kept only if its twin is not -1, meaning the twin was
                                ' neither walked in this cycle nor dropped earlier. An edge whose
                                ' twin lies on the same cycle is dropped. For example, two squares
                                ' joined by one bridge give a cycle round both squares: the two
                                ' bridge half-edges are dropped and the square sides form two
                                ' separate runs.
                                If loop1e1.twinE.polyID <> -1 Then
                                    If bLoop = True Then
                                        orphanOuterRings.Add(loop1e1)
                                    Else
                                        ' twinE.EndNode is the node this edge starts from. If a
                                        ' stored run ends there, this edge continues it, so a run
                                        ' broken by an out-and-back detour through dropped edges
                                        ' resumes where it stopped.
                                        If orphanInnerRings.ContainsKey(loop1e1.twinE.EndNode) = True Then
                                            orphanOuterRings = orphanInnerRings(loop1e1.twinE.EndNode)
                                            orphanInnerRings.Remove(loop1e1.twinE.EndNode)
                                            orphanOuterRings.Add(loop1e1)
                                            bLoop = True
                                        Else
                                            orphanOuterRings = New List(Of clsTopEdge)
                                            orphanOuterRings.Add(loop1e1)
                                            bLoop = True
                                        End If
                                    End If
                                    ' Each branch removes the head edge, so the While consumes
                                    ' edgeList2 in cycle order.
                                    edgeList2.RemoveAt(0)
                                Else
                                    ' A dropped edge ends the current run. The run is stored under
                                    ' the end node of its last edge, and a fresh run begins.
                                    If bLoop = True Then
                                        orphanInnerRings.Add(orphanOuterRings(orphanOuterRings.Count - 1).EndNode, orphanOuterRings)
                                        orphanOuterRings = New List(Of clsTopEdge)
                                        bLoop = False
                                    End If
                                    edgeList2.RemoveAt(0)
                                End If
                            End While

                            ' The run still open when the cycle ends is stored, unless a stored
                            ' run already ends at the same node.
                            If orphanOuterRings.Count > 0 Then
                                If orphanInnerRings.ContainsKey(orphanOuterRings.Item(orphanOuterRings.Count - 1).EndNode) = False Then
                                    orphanInnerRings.Add(orphanOuterRings.Item(orphanOuterRings.Count - 1).EndNode, orphanOuterRings)
                                End If
                            End If
                        End If

                        ' Each stored run becomes a new ring with the next ID, and its first edge
                        ' becomes the ring's start edge.
                        For Each orphanRingPair As KeyValuePair(Of String, List(Of clsTopEdge)) In orphanInnerRings
                            orphanOuterRings = orphanRingPair.Value
                            polyID += 1
                            _pList.Add(New clsTopRing(polyID, orphanOuterRings(0)))

                            ' The run's edges get the ring ID, which marks them as visited. nextE
                            ' is rewritten to chain through the run and back to its first edge, so
                            ' later walks of the ring skip the dropped edges.
                            For k As Integer = 0 To orphanOuterRings.Count - 1
                                Dim rE As clsTopEdge = orphanOuterRings(k)
                                rE.polyID = polyID
                                If k < orphanOuterRings.Count - 1 Then
                                    rE.nextE = orphanOuterRings(k + 1)
                                Else
                                    rE.nextE = orphanOuterRings(0)
                                End If
                            Next k
                        Next orphanRingPair
                    End If
                Next e
                i += 1
            Next dictRecord

            If progVisible Then frmProg.Hide()

            '////////////////////////////////////////////////////////////////////////////////////////////////////////////////
            '////////////////////////////////////////////////////////////////////////////////////////////////////////////////
            '////////////////////////////////////////////////////////////////////////////////////////////////////////////////
            '////////////////////////////////////////////////////////////////////////////////////////////////////////////////

            If progVisible Then
                ComputeProgressStep(_pList.Count, tStep, nMod)
                frmProg.initStep(VelriVan.pub.mn_reconstruct_each_ring & "...", "", 0, tStep, nMod)
                frmProg.Show()
                Application.DoEvents()
            End If

            Dim pts As New List(Of clsTopPnt)
            Dim i2 As Integer
            Dim ringIdx As Integer
            Dim revCt As Integer
            Dim arcCt As Integer

            i = 0
            revCt = 0
            ringIdx = 0
            i2 = 0

            ' Third pass: rebuilds each ring's points by walking its edges, then records the
            ' ring's extent and orientation.
            For Each pRing As clsTopRing In _pList
                If progVisible Then
                    If i Mod nMod = 0 Then
                        If frmProg.cancelPressed = True Then
                            constructPolygons = frmRun.enumReturn.uCANCEL
                            Exit Function
                        End If
                        frmProg.updateProgress("", "", i)
                    End If
                End If

                Dim e As clsTopEdge = pRing.startEdge
                Dim e1 As clsTopEdge = e
                pts = New List(Of clsTopPnt)
                Dim inToPoly1 As Boolean = True

                Do While inToPoly1

                    ' A forward edge lists its segment's points first to last and a reverse edge
                    ' last to first, so consecutive segments join end to start.
                    Dim pL1 As List(Of clsTopPnt) = _segDict(e1.segmentID)
                    If e1.edgeDirection Then

                        For j As Integer = 0 To pL1.Count - 1

                            If (pts.Count > 0) Then

                                ' A point equal to the last one kept is skipped; this drops the
                                ' shared node where one segment meets the next.
                                If pL1.Item(j).x = pts.Item(pts.Count - 1).x And pL1.Item(j).y = pts.Item(pts.Count - 1).y Then
                                ElseIf pL1.Item(j).pType = 0 Then
                                    pts.Add(pL1.Item(j))
                                Else
                                    ' Points with a non-zero type are handed to addArcPoints with
                                    ' their neighbours j-1 and j+1. Such a point must therefore
                                    ' not be a segment's first or last point, or Item throws.
                                    Algorithms.addArcPoints(pts, pL1.Item(j), pL1.Item(j - 1), pL1.Item(j + 1), e1.edgeDirection)
                                End If
                            Else
                                If pL1.Item(j).pType = 0 Then
                                    pts.Add(pL1.Item(j))
                                Else
                                    arcCt = Algorithms.addArcPoints(pts, pL1.Item(j), pL1.Item(j - 1), pL1.Item(j + 1), e1.edgeDirection)
                                End If
                            End If
                        Next j
                    Else
                        For j As Integer = pL1.Count - 1 To 0 Step -1
                            If (pts.Count > 0) Then

                                If pL1.Item(j).x = pts.Item(pts.Count - 1).x And pL1.Item(j).y = pts.Item(pts.Count - 1).y Then
                                ElseIf pL1.Item(j).pType = 0 Then
                                    pts.Add(pL1.Item(j))
                                Else
                                    Algorithms.addArcPoints(pts, pL1.Item(j), pL1.Item(j - 1), pL1.Item(j + 1), e1.edgeDirection)
                                End If
                            Else
                                If pL1.Item(j).pType = 0 Then
                                    pts.Add(pL1.Item(j))
                                Else
                                    arcCt = Algorithms.addArcPoints(pts, pL1.Item(j), pL1.Item(j - 1), pL1.Item(j + 1), e1.edgeDirection)
                                End If
                            End If
                        Next j
                    End If

                    ' Moves to the next edge of the ring; the walk stops on returning to the start
                    ' edge.
                    e1 = e1.nextE
                    If e1 Is e Then
                        inToPoly1 = False
                    End If
                Loop
                ' The last segment ends where the first began, so the repeated closing point is
                ' removed and each corner is listed once.
                If pts.Item(0).x = pts.Item(pts.Count - 1).x And pts.Item(0).y = pts.Item(pts.Count - 1).y Then
                    pts.RemoveAt(pts.Count - 1)
                End If

                Dim xMin As Double = pts.Item(0).x
                Dim xMax As Double = pts.Item(0).x
                Dim yMin As Double = pts.Item(0).y
                Dim yMax As Double = pts.Item(0).y
                Dim iXMin As Integer = 0
                Dim p As clsTopPnt

                For j As Integer = 0 To pts.Count - 1
                    p = pts.Item(j)
                    ' The test uses yMax before it is raised, so iXMin ends at the first point
                    ' with the largest y: for y values 3, 7, 5, 7 it is index 1.
                    If p.y > yMax Then iXMin = j
                    xMin = Math.Min(xMin, p.x)
                    xMax = Math.Max(xMax, p.x)
                    yMin = Math.Min(yMin, p.y)
                    yMax = Math.Max(yMax, p.y)
                Next j
                Dim iBefore As Integer = iXMin
                ' Steps back, wrapping to the end, until a point with a different y is found. The
                ' loop also stops after a full lap when all points share one y.
                Do
                    iBefore -= 1
                    If iBefore < 0 Then iBefore = pts.Count - 1
                Loop Until pts(iXMin).y <> pts(iBefore).y Or iBefore = iXMin ' exits if wraps around
                Dim iAfter As Integer = iXMin
                ' Does the same search forward, with Mod handling the wrap.
                Do
                    iAfter = (iAfter + 1) Mod pts.Count
                Loop Until pts(iXMin).y <> pts(iAfter).y Or iAfter = iXMin ' exits if wraps around


                ' accreteRings uses this extent to pick candidate enclosing rings.
                pRing.xMin = xMin
                pRing.xMax = xMax
                pRing.yMin = yMin
                pRing.yMax = yMax

                ' When both searches stop on the same point, the after index is moved back one
                ' step, wrapping to the end.
                If iBefore = iAfter Then
                    iAfter -= 1
                    If iAfter < 0 Then iAfter = pts.Count - 1
                End If
                ' The topmost point is a corner on the ring's outer boundary, so the turn through
                ' its neighbours gives the direction of the whole ring. The sign convention is
                ' that of Algorithms.orientation.
                Dim iOrientation As Integer = Algorithms.orientation(pts.Item(iBefore), pts.Item(iXMin), pts.Item(iAfter))
                pRing.ringOrientation = iOrientation

                Select Case iOrientation
                    Case 1
                        revCt += 1
                    Case -1
                        ringIdx += 1
                    Case Else
                        i2 += 1
                End Select
                i += 1
            Next pRing

            If progVisible Then frmProg.Hide()

            If progVisible Then
                ComputeProgressStep(_pList.Count, tStep, nMod)
                frmProg.initStep(VelriVan.pub.mn_findInnerRings & "...", "", 0, tStep, nMod)
                frmProg.Show()
                Application.DoEvents()
            End If

            '/// add collection of inner rings to clockwise polygons
            Dim outerRing As clsTopRing
            Dim outerCt As Integer = 0
            Dim innerCt As Integer = 0

            i = 0
            ' Fourth pass: each ring of orientation 1 is given to accreteRings, which adds it to
            ' the innerRingList of an enclosing ring of orientation -1. Rings of other
            ' orientations are left as they are.
            For Each pRing As clsTopRing In _pList

                If progVisible Then
                    If i Mod nMod = 0 Then
                        If frmProg.cancelPressed = True Then
                            constructPolygons = frmRun.enumReturn.uCANCEL
                            Exit Function
                        End If
                        frmProg.updateProgress("", "", i)
                    End If
                End If


                Select Case pRing.ringOrientation
                    Case 1
                        ' A ring with no enclosing match gets Nothing back and is attached
                        ' nowhere, so neither output method writes it.
                        outerRing = accreteRings(pRing)
                        outerCt += 1
                        If outerRing Is Nothing = False Then
                            innerCt += 1
                        End If
                End Select
                i += 1
            Next pRing

            If progVisible Then frmProg.Hide()
            constructPolygons = frmRun.enumReturn.uSUCCESS

        Catch oErr As Exception  'Error message and return failure value
            MsgBox(oErr.Message & VelriVan.pub.msg_TopologyError)
            constructPolygons = 1000099
        End Try
    End Function

    ''' <summary>
    ''' Writes every ring of orientation -1, with its attached inner rings, to a new binary file.
    ''' The file holds an Int32 polygon count, then per polygon an Int32 point count and each
    ''' point's x, y and type. A (0, 0, -1) point follows every ring, plus one more after the last
    ''' inner ring. Returns uSUCCESS or 1000099 after an exception.
    ''' </summary>
    Public Function createPolygons( _
                            ByVal outFileName As String, _
                            ByRef frmProg As frmRun) As Integer
        ' The file is opened before the Try, so a failure to create it propagates to the caller
        ' instead of returning 1000099. An existing file is overwritten.
        Dim bwOut As New System.IO.BinaryWriter(System.IO.File.Open(outFileName, IO.FileMode.Create))
        Dim tStep As Integer
        Dim nMod As Integer

        Dim pts As New List(Of clsTopPnt)
        Dim ringPts As New List(Of clsTopPnt)
        Dim startedWithLastCW As Boolean
        Dim inToPoly1 As Boolean = False
        Dim ringCt As Integer = 0
        Dim progVisible As Boolean = False

        Try
            ' The header count must equal the number of polygons written below, so it uses the
            ' same orientation test.
            For Each pRing As clsTopRing In _pList
                Select Case pRing.ringOrientation
                    Case -1
                        ringCt += 1
                End Select
            Next pRing

            bwOut.Write(ringCt)

            If progVisible = True Then
                ComputeProgressStep(_pList.Count, tStep, nMod)
                frmProg.initStep(VelriVan.pub.mn_createPolygons & "...", "", 0, tStep, nMod)
                frmProg.Show()
                Application.DoEvents()
            End If

            Dim i As Integer = 0
            Dim kPercent As Integer = 0

            For Each pRing As clsTopRing In _pList
                If progVisible = True Then
                    If i Mod nMod = 0 Then
                        If frmProg.cancelPressed = True Then
                            createPolygons = frmRun.enumReturn.uCANCEL
                            Exit Function
                        End If
                        frmProg.updateProgress("", "", i)
                    End If
                End If

                ' The buffers are reused across rings and emptied each time.
                pts.Clear()
                ringPts.Clear()

                If pRing.ringOrientation = -1 Then
                    Dim e As clsTopEdge
                    Dim e1 As clsTopEdge
                    Dim j As Integer
                    Dim p1 As clsTopPnt
                    Dim p2 As clsTopPnt
                    Dim pL1 As List(Of clsTopPnt)

                    'ADD RING START POINTS####################################################################################
                    e1 = pRing.startEdge
                    e = e1
                    inToPoly1 = True
                    startedWithLastCW = False

                    Do While inToPoly1
                        pL1 = _segDict(e.segmentID)

                        ' Forward edges copy points unchanged, skipping a point equal to the
                        ' previous one.
                        If e.edgeDirection Then
                            For j = 0 To pL1.Count - 1
                                If (ringPts.Count > 0) Then
                                    If pL1.Item(j).x = ringPts.Item(ringPts.Count - 1).x _
                                        And pL1.Item(j).y = ringPts.Item(ringPts.Count - 1).y Then
                                    Else
                                        ringPts.Add(pL1.Item(j))
                                        If pL1.Item(j).pType <> 0 Then startedWithLastCW = True
                                    End If
                                Else
                                    ringPts.Add(pL1.Item(j))
                                    If pL1.Item(j).pType <> 0 Then startedWithLastCW = True
                                End If
                            Next j
                        Else
                            ' Walking a segment backwards mirrors its turns, so type 1 is written
                            ' as 2 and type 2 as 1, on new point objects. A non-zero type other
                            ' than 1 or 2 is not written at all on this path.
                            For j = pL1.Count - 1 To 0 Step -1
                                If (ringPts.Count > 0) Then
                                    If pL1.Item(j).x = ringPts.Item(ringPts.Count - 1).x _
                                        And pL1.Item(j).y = ringPts.Item(ringPts.Count - 1).y Then
                                    ElseIf pL1.Item(j).pType <> 0 Then
                                        startedWithLastCW = True
                                        If pL1.Item(j).pType = 1 Then
                                            p1 = New clsTopPnt(pL1.Item(j).x, pL1.Item(j).y, 2)
                                            ringPts.Add(p1)
                                        ElseIf pL1.Item(j).pType = 2 Then
                                            p2 = New clsTopPnt(pL1.Item(j).x, pL1.Item(j).y, 1)
                                            ringPts.Add(p2)
                                        End If
                                    Else
                                        ringPts.Add(pL1.Item(j))
                                    End If
                                Else
                                    If pL1.Item(j).pType <> 0 Then
                                        startedWithLastCW = True
                                        If pL1.Item(j).pType = 1 Then
                                            p1 = New clsTopPnt(pL1.Item(j).x, pL1.Item(j).y, 2)
                                            ringPts.Add(p1)
                                        ElseIf pL1.Item(j).pType = 2 Then
                                            p2 = New clsTopPnt(pL1.Item(j).x, pL1.Item(j).y, 1)
                                            ringPts.Add(p2)
                                        End If
                                    Else
                                        ringPts.Add(pL1.Item(j))
                                    End If
                                End If
                            Next j
                        End If

                        e = e.nextE
                        If e Is e1 Then inToPoly1 = False
                    Loop

                    ' Unlike constructPolygons, this keeps the closing point, and it writes points
                    ' with a non-zero type as they are rather than expanding them with
                    ' addArcPoints.
                    For j = 0 To ringPts.Count - 1
                        pts.Add(ringPts(j))
                    Next j
                    ' Separator after the outer ring.
                    pts.Add(New clsTopPnt(dZero, dZero, iMinusOne))

                    'ADD INNER RING START POINTS//////////////////////////////////////////////////////////////////////////
                    If pRing.innerRingList.Count > 0 Then
                        ' Holes are written with the same walk, each followed by its own
                        ' separator.
                        For Each pIRing As clsTopRing In pRing.innerRingList
                            ringPts.Clear()
                            startedWithLastCW = False
                            e1 = pIRing.startEdge
                            e = e1
                            inToPoly1 = True

                            Do While inToPoly1
                                pL1 = _segDict(e.segmentID)

                                If e.edgeDirection Then
                                    For j = 0 To pL1.Count - 1
                                        If (ringPts.Count > 0) Then
                                            If pL1.Item(j).x = ringPts.Item(ringPts.Count - 1).x _
                                                And pL1.Item(j).y = ringPts.Item(ringPts.Count - 1).y Then
                                            Else
                                                ringPts.Add(pL1.Item(j))
                                                If pL1.Item(j).pType <> 0 Then startedWithLastCW = True
                                            End If
                                        Else
                                            ringPts.Add(pL1.Item(j))
                                            If pL1.Item(j).pType <> 0 Then startedWithLastCW = True
                                        End If
                                    Next j
                                Else
                                    For j = pL1.Count - 1 To 0 Step -1
                                        If (ringPts.Count > 0) Then
                                            If pL1.Item(j).x = ringPts.Item(ringPts.Count - 1).x _
                                                And pL1.Item(j).y = ringPts.Item(ringPts.Count - 1).y Then
                                            ElseIf pL1.Item(j).pType <> 0 Then
                                                startedWithLastCW = True
                                                If pL1.Item(j).pType = 1 Then
                                                    p1 = New clsTopPnt(pL1.Item(j).x, pL1.Item(j).y, 2)
                                                    ringPts.Add(p1)
                                                ElseIf pL1.Item(j).pType = 2 Then
                                                    p2 = New clsTopPnt(pL1.Item(j).x, pL1.Item(j).y, 1)
                                                    ringPts.Add(p2)
                                                End If
                                            Else
                                                ringPts.Add(pL1.Item(j))
                                            End If
                                        Else
                                            If pL1.Item(j).pType <> 0 Then
                                                startedWithLastCW = True
                                                If pL1.Item(j).pType = 1 Then
                                                    p1 = New clsTopPnt(pL1.Item(j).x, pL1.Item(j).y, 2)
                                                    ringPts.Add(p1)
                                                ElseIf pL1.Item(j).pType = 2 Then
                                                    p2 = New clsTopPnt(pL1.Item(j).x, pL1.Item(j).y, 1)
                                                    ringPts.Add(p2)
                                                End If
                                            Else
                                                ringPts.Add(pL1.Item(j))
                                            End If
                                        End If
                                    Next j
                                End If

                                e = e.nextE
                                If e Is e1 Then inToPoly1 = False
                            Loop

                            For j = 0 To ringPts.Count - 1
                                pts.Add(ringPts(j))
                            Next j
                            pts.Add(New clsTopPnt(dZero, dZero, iMinusOne))
                        Next pIRing
                    End If
                    ' A second separator after the last ring marks the end of the polygon, so a
                    ' polygon without holes ends with two separators in a row.
                    pts.Add(New clsTopPnt(dZero, dZero, iMinusOne))

                    ' The count includes the separators: an outer ring of 4 points and one hole of
                    ' 3 gives 4 + 1 + 3 + 1 + 1 = 10.
                    bwOut.Write(pts.Count)
                    For j = 0 To pts.Count - 1
                        bwOut.Write(pts(j).x)
                        bwOut.Write(pts(j).y)
                        bwOut.Write(pts(j).pType)
                    Next j
                    kPercent += 1
                End If

                i += 1
            Next pRing

            If progVisible Then frmProg.Hide()
            createPolygons = frmRun.enumReturn.uSUCCESS

        Catch oErr As Exception  'Error message and return failure value
            MsgBox(oErr.Message & VelriVan.pub.msg_TopologyError)
            createPolygons = 1000099
        Finally
            bwOut.Close()
        End Try
    End Function

    ''' <summary>
    ''' Builds clsET_Polygon objects in memory from every ring of orientation -1. The outer ring's
    ''' points become the polygon, with one point list per attached inner ring. Points take _zNAN as
    ''' z and get the same type swap for reversed segments; no separators are added. Returns Nothing
    ''' on cancel or after an exception.
    ''' </summary>
    Public Function createPolygonsM(ByRef frmProg As frmRun) As List(Of clsET_Polygon)
        Dim tStep As Integer
        Dim nMod As Integer
        Dim orphanRing As Boolean
        Dim inToPoly1 As Boolean = False
        Dim pts As List(Of clsET_Point)
        Dim ptsList As List(Of List(Of clsET_Point))
        Dim plyList As New List(Of clsET_Polygon)
        Dim pPly As clsET_Polygon
        Dim ringCt As Integer = 0
        Dim progVisible As Boolean = False

        Try
            If progVisible Then
                ComputeProgressStep(_pList.Count, tStep, nMod)
                frmProg.initStep(VelriVan.pub.mn_createPolygons & "...", "", 0, tStep, nMod)
                frmProg.Show()
                Application.DoEvents()
            End If

            Dim i As Integer = 0

            For Each pRing As clsTopRing In _pList
                If progVisible Then
                    If i Mod nMod = 0 Then
                        If frmProg.cancelPressed = True Then
                            createPolygonsM = Nothing
                            Exit Function
                        End If
                        frmProg.updateProgress("", "", i)
                    End If
                End If

                pts = New List(Of clsET_Point)
                ptsList = New List(Of List(Of clsET_Point))

                ' Only orientation -1 rings become polygons; the others appear only as inner rings
                ' of their parent.
                If pRing.ringOrientation = -1 Then

                    'ADD RING START POINTS####################################################################################
                    Dim e1 As clsTopEdge = pRing.startEdge
                    Dim e As clsTopEdge = e1
                    inToPoly1 = True
                    orphanRing = False

                    Dim tTrgPointList As List(Of clsTopPnt)
                    Dim p1 As clsET_Point
                    Dim p2 As clsET_Point

                    Do While inToPoly1
                        tTrgPointList = _segDict(e.segmentID)
                        If e.edgeDirection Then
                            '///add ring start points
                            For j As Integer = 0 To tTrgPointList.Count - 1
                                If (pts.Count > 0) Then
                                    If tTrgPointList.Item(j).x = pts.Item(pts.Count - 1).x _
                                      And tTrgPointList.Item(j).y = pts.Item(pts.Count - 1).y Then
                                    Else
                                        ' Forward edges copy each point's x, y and type, skipping
                                        ' a point equal to the previous one.
                                        pts.Add(New clsET_Point( _
                                                    tTrgPointList.Item(j).x, _
                                                    tTrgPointList.Item(j).y, _
                                                    _zNAN, _
                                                    tTrgPointList.Item(j).pType))
                                        If tTrgPointList.Item(j).pType <> 0 Then
                                            orphanRing = True
                                        End If
                                    End If
                                Else
                                    pts.Add(New clsET_Point( _
                                                tTrgPointList.Item(j).x, _
                                                tTrgPointList.Item(j).y, _
                                                _zNAN, _
                                                tTrgPointList.Item(j).pType))
                                    If tTrgPointList.Item(j).pType <> 0 Then
                                        orphanRing = True
                                    End If
                                End If
                            Next j
                        Else
                            For j As Integer = tTrgPointList.Count - 1 To 0 Step -1
                                If (pts.Count > 0) Then
                                    If tTrgPointList.Item(j).x = pts.Item(pts.Count - 1).x _
                                        And tTrgPointList.Item(j).y = pts.Item(pts.Count - 1).y Then
                                    ElseIf tTrgPointList.Item(j).pType <> 0 Then
                                        orphanRing = True
                                        ' Same mirror as in createPolygons: a reversed segment's
                                        ' type 1 becomes 2 and type 2 becomes 1.
                                        If tTrgPointList.Item(j).pType = 1 Then
                                            p1 = New clsET_Point( _
                                                            tTrgPointList.Item(j).x, _
                                                            tTrgPointList.Item(j).y, _
                                                            _zNAN, _
                                                            2)
                                            pts.Add(p1)
                                        ElseIf tTrgPointList.Item(j).pType = 2 Then
                                            p2 = New clsET_Point( _
                                                            tTrgPointList.Item(j).x, _
                                                            tTrgPointList.Item(j).y, _
                                                            _zNAN, _
                                                            1)
                                            pts.Add(p2)
                                        End If
                                    Else
                                        pts.Add(New clsET_Point( _
                                                    tTrgPointList.Item(j).x, _
                                                    tTrgPointList.Item(j).y, _
                                                    _zNAN, _
                                                    tTrgPointList.Item(j).pType))
                                    End If
                                Else
                                    If tTrgPointList.Item(j).pType <> 0 Then
                                        orphanRing = True
                                        If tTrgPointList.Item(j).pType = 1 Then
                                            p1 = New clsET_Point( _
                                                            tTrgPointList.Item(j).x, _
                                                            tTrgPointList.Item(j).y, _
                                                            _zNAN, _
                                                            2)
                                            pts.Add(p1)
                                        ElseIf tTrgPointList.Item(j).pType = 2 Then
                                            p2 = New clsET_Point( _
                                                            tTrgPointList.Item(j).x, _
                                                            tTrgPointList.Item(j).y, _
                                                            _zNAN, _
                                                            1)
                                            pts.Add(p2)
                                        End If
                                    Else
                                        pts.Add(New clsET_Point( _
                                                    tTrgPointList.Item(j).x, _
                                                    tTrgPointList.Item(j).y, _
                                                    _zNAN, _
                                                    tTrgPointList.Item(j).pType))
                                    End If
                                End If
                            Next j
                        End If

                        e = e.nextE
                        If e Is e1 Then inToPoly1 = False
                    Loop

                    ' Polygons are numbered from 0 in output order.
                    pPly = New clsET_Polygon(ringCt, pts)
                    ringCt += 1

                    'ADD INNER RING START POINTS//////////////////////////////////////////////////////////////////////////
                    If pRing.innerRingList.Count > 0 Then

                        For Each pIRing As clsTopRing In pRing.innerRingList
                            ' Each inner ring gets its own new list, so the outer ring's list held
                            ' by pPly is not touched.
                            pts = New List(Of clsET_Point)
                            orphanRing = False
                            e1 = pIRing.startEdge
                            e = e1
                            inToPoly1 = True
                            Do While inToPoly1
                                tTrgPointList = _segDict(e.segmentID)
                                If e.edgeDirection Then
                                    For j As Integer = 0 To tTrgPointList.Count - 1
                                        If (pts.Count > 0) Then
                                            If tTrgPointList.Item(j).x = pts.Item(pts.Count - 1).x _
                                                And tTrgPointList.Item(j).y = pts.Item(pts.Count - 1).y Then
                                            Else
                                                pts.Add(New clsET_Point( _
                                                    tTrgPointList.Item(j).x, _
                                                    tTrgPointList.Item(j).y, _
                                                    _zNAN, _
                                                    tTrgPointList.Item(j).pType))
                                                If tTrgPointList.Item(j).pType <> 0 Then
                                                    orphanRing = True
                                                End If
                                            End If
                                        Else
                                            pts.Add(New clsET_Point( _
                                                    tTrgPointList.Item(j).x, _
                                                    tTrgPointList.Item(j).y, _
                                                    _zNAN, _
                                                    tTrgPointList.Item(j).pType))
                                            If tTrgPointList.Item(j).pType <> 0 Then
                                                orphanRing = True
                                            End If
                                        End If
                                    Next j
                                Else
                                    For j As Integer = tTrgPointList.Count - 1 To 0 Step -1
                                        If (pts.Count > 0) Then
                                            If tTrgPointList.Item(j).x = pts.Item(pts.Count - 1).x _
                                                And tTrgPointList.Item(j).y = pts.Item(pts.Count - 1).y Then
                                            ElseIf tTrgPointList.Item(j).pType <> 0 Then
                                                orphanRing = True
                                                If tTrgPointList.Item(j).pType = 1 Then
                                                    p1 = New clsET_Point( _
                                                        tTrgPointList.Item(j).x, _
                                                        tTrgPointList.Item(j).y, _
                                                        _zNAN, _
                                                        2)
                                                    pts.Add(p1)
                                                ElseIf tTrgPointList.Item(j).pType = 2 Then
                                                    p2 = New clsET_Point( _
                                                        tTrgPointList.Item(j).x, _
                                                        tTrgPointList.Item(j).y, _
                                                        _zNAN, _
                                                        1)
                                                    pts.Add(p2)
                                                End If
                                            Else
                                                pts.Add(New clsET_Point( _
                                                    tTrgPointList.Item(j).x, _
                                                    tTrgPointList.Item(j).y, _
                                                    _zNAN, _
                                                    tTrgPointList.Item(j).pType))
                                            End If
                                        Else
                                            If tTrgPointList.Item(j).pType <> 0 Then
                                                orphanRing = True
                                                If tTrgPointList.Item(j).pType = 1 Then
                                                    p1 = New clsET_Point( _
                                                            tTrgPointList.Item(j).x, _
                                                            tTrgPointList.Item(j).y, _
                                                            _zNAN, _
                                                            2)
                                                    pts.Add(p1)
                                                ElseIf tTrgPointList.Item(j).pType = 2 Then
                                                    p2 = New clsET_Point( _
                                                            tTrgPointList.Item(j).x, _
                                                            tTrgPointList.Item(j).y, _
                                                            _zNAN, _
                                                            1)
                                                    pts.Add(p2)
                                                End If
                                            Else
                                                pts.Add(New clsET_Point( _
                                                    tTrgPointList.Item(j).x, _
                                                    tTrgPointList.Item(j).y, _
                                                    _zNAN, _
                                                    tTrgPointList.Item(j).pType))
                                            End If
                                        End If
                                    Next j
                                End If

                                e = e.nextE
                                If e Is e1 Then inToPoly1 = False
                            Loop
                            ptsList.Add(pts)
                        Next pIRing
                    End If

                    ' ptsList is recreated for each ring, so each polygon receives only its own
                    ' holes.
                    pPly.innerRings = ptsList
                    plyList.Add(pPly)
                End If

                i += 1
            Next pRing

            If progVisible Then frmProg.Hide()
            createPolygonsM = plyList

        Catch oErr As Exception  'Error message and return failure value
            MsgBox(oErr.Message & VelriVan.pub.msg_TopologyError)
            ' Failures return Nothing, so callers must check for it before using the list.
            createPolygonsM = Nothing
        End Try
    End Function

    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Function removeDangle(ByRef key As String, ByRef keyList As List(Of String)) As Boolean
        ' Removes the single edge at node key, together with its twin and segment, records key for
        ' deletion, and recurses into the far node if it is left with one edge. Returns True, or
        ' False if any lookup throws. Example: for a chain A-B-C hanging off a junction C that has
        ' three other edges, removing at A leaves B with one edge, so B is removed too; C keeps
        ' three and the recursion stops.
        Dim oID As Integer
        Dim k As String
        Try
            Dim edgeList As List(Of clsTopEdge)
            Dim edge As clsTopEdge
            Dim twinEdge As clsTopEdge

            edgeList = _nDict.Item(key)
            edge = edgeList.Item(0)
            twinEdge = edge.twinE

            oID = edge.segmentID
            ' The twin starts at the far end of the segment, so its StartNode is the other node's
            ' key.
            k = twinEdge.StartNode

            Dim otherList As List(Of clsTopEdge)
            otherList = _nDict.Item(k)
            edgeList.Remove(edge)
            Dim removedEdge As Boolean = otherList.Remove(twinEdge)
            ' The segment's points are discarded too, so no later step can reach them.
            Dim removedSegment As Boolean = _segDict.Remove(oID)
            keyList.Add(key)

            ' Recursion depth grows with chain length, one call per removed segment.
            If otherList.Count = 1 Then
                Dim success As Boolean = removeDangle(k, keyList)
            End If

            removeDangle = True
        Catch ex As Exception
            ' The caller ignores this result.
            removeDangle = False
        End Try
    End Function

    '///////////////////////////////////////////////////////////////////////////////////

    Private Function accreteRings(ByRef oPRing As clsTopRing) As clsTopRing
        ' Finds a ring of orientation -1 that holds oPRing, adds oPRing to that ring's
        ' innerRingList, and returns the parent. Returns Nothing when no candidate contains it or
        ' a lookup throws.
        Dim parentRing As clsTopRing = Nothing   'must initialize ring to null so that no structure contains empty ring when passed
        Dim rList As New List(Of clsTopRing)
        Dim bAddedAsChild As Boolean = False
        Dim startPoint As clsTopPnt

        Try
            'find all rings that contain this ring
            'and put them into a ranked order by hierarchy
            For Each pRing As clsTopRing In _pList
                ' Only orientation -1 rings can be parents.
                If pRing.ringOrientation = -1 Then
                    ' A candidate's extent must strictly enclose this ring's extent on all four
                    ' sides; a ring touching a side of the candidate's extent is not a candidate.
                    If pRing.xMin < oPRing.xMin And pRing.xMax > oPRing.xMax _
                      And pRing.yMin < oPRing.yMin And pRing.yMax > oPRing.yMax Then

                        bAddedAsChild = False
                        For i As Integer = 0 To rList.Count - 1
                            ' Candidates are placed by comparing extentArea. The first one in
                            ' rList that passes contains below becomes the parent, so this order
                            ' decides which enclosing ring wins when rings are nested.
                            If pRing.extentArea < rList(i).extentArea Then
                                rList.Insert(i, pRing)
                                bAddedAsChild = True
                            End If
                        Next i
                        If bAddedAsChild = False Then
                            rList.Add(pRing)
                        End If
                        '/////////////////
                    End If
                End If
            Next pRing

            ' The test point is the first stored point of the start edge's segment, which lies on
            ' the ring whichever way the edge runs.
            startPoint = _segDict.Item(oPRing.startEdge.segmentID).Item(0)
            For Each pRing As clsTopRing In rList   'find tightest encompassing outer ring
                ' contains is given _segDict so it can read the candidate's geometry; the first
                ' match ends the search.
                If pRing.contains(startPoint, _segDict) Then
                    parentRing = pRing
                    parentRing.innerRingList.Add(oPRing)
                    Exit For
                End If
            Next pRing

            accreteRings = parentRing

        Catch ex As Exception
            accreteRings = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Sets nStep to the total and nMod to a tenth of the largest power of ten not above it, so
    ''' progress is reported every tenth to hundredth of the work: 5,000 gives nMod 100, and 100
    ''' gives 10.
    ''' </summary>
    Friend Sub ComputeProgressStep(ByRef nTotal As Integer, ByRef nStep As Integer, ByRef nMod As Integer)
        nStep = nTotal

        ' The floor of log10 is the digit count minus one: 5,000 gives 3.
        Dim dExp As Double = Math.Floor(Math.Log10(nTotal))

        ' Totals under 100, and 0 (whose log is minus infinity), get nMod 1, so the cancel check
        ' and update run on every item.
        If dExp > 1 Then
            nMod = CInt(Math.Pow(10, dExp - 1))
            Exit Sub
        End If
        nMod = 1

    End Sub

    ''' <summary>
    ''' Orders edges by segAngle in ascending degrees for the Sort in constructPolygons.
    ''' </summary>
    Friend Class EdgeAngleComparer
        Implements System.Collections.Generic.IComparer(Of clsTopEdge)

        Public Function Compare(ByVal e1 As clsTopEdge, ByVal e2 As clsTopEdge) As Integer _
                                Implements System.Collections.Generic.IComparer(Of clsTopEdge).Compare

            Dim R As Integer
            ' Compares e1's bearing with e2's: equal gives 0, smaller gives -1, otherwise 1.
            Select Case e1.segAngle
                Case e2.segAngle
                    R = 0
                Case Is < e2.segAngle
                    R = -1
                Case Else
                    R = 1
            End Select

            Return R
        End Function
    End Class

End Class
End Namespace
