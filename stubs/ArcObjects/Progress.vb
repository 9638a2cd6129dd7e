' Stand-in for the host API (ESRI.ArcGIS.esriSystem and Framework): progress, cancel tracking and extensions.
' The progress dialog keeps what it is told and draws nothing.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.esriSystem
    Public Interface IStepProgressor
        Property MinRange As Integer
        Property MaxRange As Integer
        Property StepValue As Integer
        Property Position As Integer
        Property Message As String
        Sub [Step]()
        Sub Show()
        Sub Hide()
    End Interface

    Public Interface ITrackCancel
        Function [Continue]() As Boolean
        Sub Cancel()
    End Interface

    ''' <summary>Continue is True until Cancel is called.</summary>
    Public Class CancelTracker
        Implements ITrackCancel
        Private m_cancelled As Boolean

        Public Function [Continue]() As Boolean Implements ITrackCancel.Continue
            Return Not m_cancelled
        End Function

        Public Sub Cancel() Implements ITrackCancel.Cancel
            m_cancelled = True
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Framework
    Public Interface IExtension
    End Interface

    Public Interface IProgressDialog2
        Property CancelEnabled As Boolean
        Property Title As String
        Property Description As String
        Sub ShowDialog()
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(trackCancel As ITrackCancel, hWnd As Integer) As IStepProgressor
    End Interface

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory

        Public Function Create(trackCancel As ITrackCancel, hWnd As Integer) As IStepProgressor Implements IProgressDialogFactory.Create
            ' Both arguments are ignored here, so the dialog is never tied to the tracker and
            ' nothing in it calls Cancel, whereas the host's dialog cancels the given tracker when
            ' its cancel button is pressed.
            Return New ProgressDialog()
        End Function
    End Class

    ''' <summary>A progress dialog that keeps its settings and position and shows nothing.</summary>
    Public Class ProgressDialog
        Implements IProgressDialog2, IStepProgressor
        Public Property CancelEnabled As Boolean Implements IProgressDialog2.CancelEnabled
        Public Property Title As String Implements IProgressDialog2.Title
        Public Property Description As String Implements IProgressDialog2.Description
        Public Property Visible As Boolean
        Public Property MinRange As Integer Implements IStepProgressor.MinRange
        Public Property MaxRange As Integer Implements IStepProgressor.MaxRange
        Public Property StepValue As Integer Implements IStepProgressor.StepValue
        Public Property Position As Integer Implements IStepProgressor.Position
        Public Property Message As String Implements IStepProgressor.Message

        Public Sub [Step]() Implements IStepProgressor.Step
            Position += StepValue
        End Sub

        Public Sub Show() Implements IStepProgressor.Show
            Visible = True
        End Sub

        Public Sub Hide() Implements IStepProgressor.Hide
            Visible = False
        End Sub

        Public Sub ShowDialog() Implements IProgressDialog2.ShowDialog
            Visible = True
        End Sub

        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            Visible = False
        End Sub
    End Class
End Namespace

