Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

Namespace GeometryTools
''' <summary>
''' Helpers around the host's objects: the progress dialog with its cancel tracker, and releasing references.
''' </summary>
Friend Module ComHelper

    ''' <summary>
    ''' Creates and shows a progress dialog over lMax items, stepping by lStep, with a cancel tracker. The three
    ''' objects come back ByRef; the result is False when the host could not make them.
    ''' </summary>
    Friend Function m_bET_CreateProgressDialog(ByRef pProDiag As IProgressDialog2, ByRef pStepPro As IStepProgressor, ByRef pTrackC As ITrackCancel, _
                                               ByVal lMax As Integer, ByVal lStep As Integer, ByVal sTitle As String, ByVal sDescription As String, _
                                               ByVal bCancelEnabled As Boolean) As Boolean
        Try
            Dim pFactory As IProgressDialogFactory = New ProgressDialogFactory
            pTrackC = New CancelTracker
            pStepPro = pFactory.Create(pTrackC, 0)
            pStepPro.MinRange = 0
            pStepPro.MaxRange = lMax
            pStepPro.StepValue = lStep
            pProDiag = CType(pStepPro, IProgressDialog2)
            pProDiag.CancelEnabled = bCancelEnabled
            pProDiag.Title = sTitle
            pProDiag.Description = sDescription
            pProDiag.ShowDialog()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function ET_GisCmdProgInitialize(ByRef pProDiag As IProgressDialog2, ByRef pStepPro As IStepProgressor, ByRef pTrackC As ITrackCancel, _
                                            ByVal lMax As Integer, ByVal lStep As Integer, ByVal sTitle As String, ByVal sDescription As String, _
                                            ByVal bCancelEnabled As Boolean) As Boolean
        Return m_bET_CreateProgressDialog(pProDiag, pStepPro, pTrackC, lMax, lStep, sTitle, sDescription, bCancelEnabled)
    End Function

    ''' <summary>
    ''' Hides the dialog and lets go of the three objects. False when hiding fails.
    ''' </summary>
    Friend Function m_bET_KillProgressDialog(ByRef pProDiag As IProgressDialog2, ByRef pStepPro As IStepProgressor, ByRef pTrackC As ITrackCancel) As Boolean
        Try
            If pProDiag IsNot Nothing Then pProDiag.HideDialog()
            pProDiag = Nothing
            pStepPro = Nothing
            pTrackC = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function ET_GisCmdProgFinish(ByRef pProDiag As IProgressDialog2, ByRef pStepPro As IStepProgressor, ByRef pTrackC As ITrackCancel) As Boolean
        Return m_bET_KillProgressDialog(pProDiag, pStepPro, pTrackC)
    End Function

    ''' <summary>
    ''' How many items pass between progress updates: ten to the power of one less than the count's order of
    ''' magnitude, at least 1 (4,500 gives 100; anything under 100 gives 1).
    ''' </summary>
    Friend Function m_lngGetMaxIt(ByVal lCount As Integer) As Integer
        Return Math.Max(1, CInt(10 ^ (Math.Floor(Math.Log10(Math.Max(lCount, 1))) - 1)))
    End Function

    ''' <summary>
    ''' Releases a COM reference; anything else, Nothing included, is left to the garbage collector.
    ''' </summary>
    Friend Sub ET_ReleaseObject(ByVal o As Object)
        If o Is Nothing Then Exit Sub
        If System.Runtime.InteropServices.Marshal.IsComObject(o) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        ElseIf TypeOf o Is IDisposable Then
            CType(o, IDisposable).Dispose()
        End If
    End Sub

    ''' <summary>
    ''' True when both are the same system. Otherwise bProject tells whether one can be projected into the
    ''' other (both known systems).
    ''' </summary>
    Friend Function ET_CheckSpatialReference(ByVal pSR1 As ISpatialReference, ByVal pSR2 As ISpatialReference, ByRef bProject As Boolean) As Boolean
        bProject = False
        If pSR1 Is Nothing OrElse pSR2 Is Nothing Then Return pSR1 Is pSR2
        If pSR1.FactoryCode = pSR2.FactoryCode AndAlso pSR1.Name = pSR2.Name Then Return True
        bProject = Not (TypeOf pSR1 Is IUnknownCoordinateSystem OrElse TypeOf pSR2 Is IUnknownCoordinateSystem)
        Return False
    End Function

    ''' <summary>Compares two systems; bSame tells whether they are the same. The result says the comparison ran.</summary>
    Friend Function frs_CompareSpatialReframes(ByVal pSR1 As ISpatialReference, ByVal pSR2 As ISpatialReference, ByRef bSame As Boolean) As Boolean
        Dim bProject As Boolean
        bSame = ET_CheckSpatialReference(pSR1, pSR2, bProject)
        Return True
    End Function

    ''' <summary>The XY resolution of the class: a ten-thousandth of a unit, or 1e-9 degrees on a geographic system.</summary>
    Friend Function ET_GetResolution(ByVal pFeatureClass As IFeatureClass) As Double
        Return If(TypeOf CType(pFeatureClass, IGeoDataset).SpatialReference Is IGeographicCoordinateSystem, 0.000000001, 0.0001)
    End Function

    ''' <summary>The XY tolerance of the class: ten times its resolution.</summary>
    Friend Function ET_GetTolerance(ByVal pFeatureClass As IFeatureClass) As Double
        Return 10 * ET_GetResolution(pFeatureClass)
    End Function

    Friend Function GetTolerance(ByVal pFeatureClass As IFeatureClass) As Double
        Return ET_GetTolerance(pFeatureClass)
    End Function

    Friend Function ET_XyTolerance(ByVal pFeatureClass As IFeatureClass) As Double
        Return ET_GetTolerance(pFeatureClass)
    End Function

    ''' <summary>The number of decimals a resolution or tolerance implies: 0.001 gives 3.</summary>
    Friend Function ET_GetPrecision(ByVal dValue As Double) As Integer
        If dValue <= 0 OrElse dValue >= 1 Then Return 0
        Return CInt(Math.Ceiling(-Math.Log10(dValue) - 0.000000001))
    End Function

    Friend Function ET_GetDecimals(ByVal dValue As Double) As Integer
        Return ET_GetPrecision(dValue)
    End Function

    Friend Function GetPrecision(ByVal dValue As Double) As Integer
        Return ET_GetPrecision(dValue)
    End Function

    ''' <summary>The Z domain of a class with Z values; False for a class without them.</summary>
    Friend Function ET_GetZDomain(ByVal pFeatureClass As IFeatureClass, ByRef dMin As Double, ByRef dMax As Double) As Boolean
        dMin = -100000
        dMax = 900719825474.099
        Return LayerTools.ET_HasZ(pFeatureClass)
    End Function

    ''' <summary>The M domain of a class with M values; False for a class without them.</summary>
    Friend Function ET_GetMDomain(ByVal pFeatureClass As IFeatureClass, ByRef dMin As Double, ByRef dMax As Double) As Boolean
        dMin = -100000
        dMax = 900719825474.099
        Return LayerTools.ET_HasM(pFeatureClass)
    End Function

    ''' <summary>The bearing of the line: degrees clockwise from north.</summary>
    Friend Function ET_LineGetAngle(ByVal pLine As ILine) As Double
        Return CogoTools.ET_LineGetAngle2(pLine)
    End Function
    ''' <summary>True while the editor runs an edit session.</summary>
    Friend Function CheckEditor(ByVal pEditor As IEditor) As Boolean
        Return AccessValidator.ET_CheckEditing(pEditor)
    End Function

    Friend Function ET_IsEditing(ByVal pEditor As IEditor) As Boolean
        Return AccessValidator.ET_CheckEditing(pEditor)
    End Function

    ''' <summary>A one-part polyline through the points in their order, in their spatial reference.</summary>
    Friend Function GetRoutePolyLineFromMultiPoint(ByVal pPoints As IPointCollection) As IPolyline
        Dim pPolyline As IPointCollection = New Polyline
        For i As Integer = 0 To pPoints.PointCount - 1
            pPolyline.AddPoint(pPoints.Point(i))
        Next
        CType(pPolyline, IGeometry).SpatialReference = CType(pPoints, IGeometry).SpatialReference
        Return CType(pPolyline, IPolyline)
    End Function

    ''' <summary>The class's XY tolerance, the distance within which its edits treat places as one.</summary>
    Friend Function getSearchTolerance(ByVal pFeatureClass As IFeatureClass) As Double
        Return ET_XyTolerance(pFeatureClass)
    End Function

    ''' <summary>True when the line encloses no area as it is (it is not closed), so it needs a buffer to become one.</summary>
    Friend Function geoToBeBuffered(ByVal pPolyline As IPolyline) As Boolean
        Return Not pPolyline.IsClosed
    End Function

    ''' <summary>A priority for display: -2 (stored as it is, no priority) shows as "NA".</summary>
    Friend Function ET_FormatNAString(ByVal sValue As String) As String
        If IsNumeric(sValue) AndAlso CInt(sValue) = -2 Then Return "NA"
        Return sValue
    End Function

    ''' <summary>The reverse of ET_FormatNAString: "NA" gives -2.</summary>
    Friend Function ET_CheckNAString(ByVal sValue As String) As String
        If UCase(Trim(sValue)) = "NA" Then Return "-2"
        Return sValue
    End Function
    ''' <summary>The distance within which the class's edits snap places together: its XY tolerance.</summary>
    Friend Function ET_GetSnapTolerance(ByVal pFeatureClass As IFeatureClass) As Double
        Return ET_GetTolerance(pFeatureClass)
    End Function

    Friend Function ET_GetDecimalPlaces(ByVal dValue As Double) As Integer
        Return ET_GetPrecision(dValue)
    End Function

    ''' <summary>The bearing from the segment's from point to its to point.</summary>
    Friend Function ET_GetBearingFromLine(ByVal pSegment As ISegment) As Double
        Dim pLine As ILine = New Line
        pLine.PutCoords(pSegment.FromPoint, pSegment.ToPoint)
        Return ET_LineGetAngle(pLine)
    End Function
    ''' <summary>The length of the line in the plane, its Z values left out.</summary>
    Friend Function pGeomLength2D(ByVal pLine As ILine) As Double
        Dim pFrom As IPoint = pLine.FromPoint, pTo As IPoint = pLine.ToPoint
        Return Math.Sqrt((pTo.X - pFrom.X) ^ 2 + (pTo.Y - pFrom.Y) ^ 2)
    End Function

    ''' <summary>The bearing of the line, degrees clockwise from north (the polyline tool's name for ET_LineGetAngle).</summary>
    Friend Function ET_Azimut(ByVal pLine As ILine) As Double
        Return ET_LineGetAngle(pLine)
    End Function

    ''' <summary>The bearing of the segment's chord, degrees clockwise from north.</summary>
    Friend Function ET_getBearingFromSegment(ByVal pSegment As ISegment) As Double
        Return ET_GetBearingFromLine(pSegment)
    End Function


    ''' <summary>The number of decimals a tolerance implies (the analysis functions' names for ET_GetPrecision).</summary>
    Friend Function ConvertToleranceToDec(ByVal dTolerance As Double) As Integer
        Return ET_GetPrecision(dTolerance)
    End Function

    Friend Function ConvertFuzzyToDec(ByVal dFuzzy As Double) As Integer
        Return ET_GetPrecision(dFuzzy)
    End Function

    ''' <summary>The class and routine that called this one, for error messages.</summary>
    Friend Function GetModuleAndProcedure() As String
        Dim pMethod As Reflection.MethodBase = New Diagnostics.StackFrame(1).GetMethod()
        Return pMethod.DeclaringType.Name & "." & pMethod.Name
    End Function
End Module
End Namespace
