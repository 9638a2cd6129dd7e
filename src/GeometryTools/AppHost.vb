Imports ESRI.ArcGIS.Framework

Namespace GeometryTools
''' <summary>
''' The host's main window as the dialogs see it: the window they are owned by and placed at.
''' </summary>
Friend Module AppHost
    Private m_pOwnerForm As Form

    ''' <summary>The same as AppState.SetWindowLong.</summary>
    Friend Function SetWindowLong(ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        Return AppState.SetWindowLong(hWnd, nIndex, dwNewLong)
    End Function

    ''' <summary>
    ''' The host's main window: the form whose handle is the application's hWnd; where the host window
    ''' is no form of this process, one hidden form made once stands for it.
    ''' </summary>
    Friend ReadOnly Property il As Form
        Get
            Dim pApp As IApplication = TryCast(AppState.hostApplication, IApplication)
            Dim pForm As Form = Nothing
            If pApp IsNot Nothing Then pForm = TryCast(Control.FromHandle(New IntPtr(pApp.hWnd)), Form)
            If pForm IsNot Nothing Then Return pForm
            If m_pOwnerForm Is Nothing OrElse m_pOwnerForm.IsDisposed Then m_pOwnerForm = New Form
            Return m_pOwnerForm
        End Get
    End Property
End Module
End Namespace
