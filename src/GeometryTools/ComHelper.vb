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
End Module
End Namespace
