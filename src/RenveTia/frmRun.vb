Namespace RenveTia
''' <summary>
''' The progress form of the topology builder: a caption, a message, a bar and a Cancel button. Each step of
''' clsTopology calls initStep, then updateProgress every few items (which lets the form see a Cancel click) and
''' reads cancelPressed.
''' </summary>
Partial Public Class frmRun
    ''' <summary>
    ''' Return codes of the clsTopology steps, apart from 1000098, 1000099 and the negated node counts.
    ''' </summary>
    Public Enum enumReturn
        uSUCCESS = 1000001
        uCANCEL = 1000002
    End Enum

    Private m_bCancel As Boolean

    Public ReadOnly Property cancelPressed() As Boolean
        Get
            Return m_bCancel
        End Get
    End Property

    Public Property progressMessage() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal value As String)
            lblMessage.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Starts a step: caption, message and the bar's range; clears an earlier cancel. The callers report progress
    ''' every iInterval items.
    ''' </summary>
    Public Sub initStep(ByVal sCaption As String, ByVal sMessage As String, ByVal iMin As Integer, ByVal iMax As Integer, ByVal iInterval As Integer)
        Me.Text = sCaption
        lblMessage.Text = sMessage
        pbProgress.Minimum = iMin
        pbProgress.Maximum = Math.Max(iMin, iMax)
        pbProgress.Value = iMin
        m_bCancel = False
    End Sub

    ''' <summary>
    ''' Moves the bar (kept within its range), takes a non-empty caption or message, and handles the window
    ''' messages waiting, so a Cancel click is seen.
    ''' </summary>
    Public Sub updateProgress(ByVal sCaption As String, ByVal sMessage As String, ByVal iValue As Integer)
        If sCaption <> "" Then Me.Text = sCaption
        If sMessage <> "" Then lblMessage.Text = sMessage
        pbProgress.Value = Math.Max(pbProgress.Minimum, Math.Min(pbProgress.Maximum, iValue))
        Application.DoEvents()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        m_bCancel = True
    End Sub
End Class
End Namespace
