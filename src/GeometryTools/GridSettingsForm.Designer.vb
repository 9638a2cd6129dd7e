Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class GridSettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.ThirdLabel = New System.Windows.Forms.Label
        Me.FourthLabel = New System.Windows.Forms.Label
        Me.FifthLabel = New System.Windows.Forms.Label
        Me.SixthLabel = New System.Windows.Forms.Label
        Me.RowsTextBox = New System.Windows.Forms.TextBox
        Me.ColsTextBox = New System.Windows.Forms.TextBox
        Me.RowOffsetTextBox = New System.Windows.Forms.TextBox
        Me.ColOffsetTextBox = New System.Windows.Forms.TextBox
        Me.PreviewPicture = New System.Windows.Forms.PictureBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.FirstLabel.SetBounds(8, 8, 120, 20)
        Me.RowsTextBox.SetBounds(136, 8, 80, 20)
        Me.SecondLabel.SetBounds(8, 32, 120, 20)
        Me.ColsTextBox.SetBounds(136, 32, 80, 20)
        Me.ThirdLabel.SetBounds(8, 56, 120, 20)
        Me.RowOffsetTextBox.SetBounds(136, 56, 80, 20)
        Me.FourthLabel.SetBounds(8, 80, 120, 20)
        Me.ColOffsetTextBox.SetBounds(136, 80, 80, 20)
        Me.FifthLabel.SetBounds(224, 8, 120, 20)
        Me.PreviewPicture.SetBounds(224, 32, 120, 68)
        Me.SixthLabel.SetBounds(8, 108, 336, 20)
        Me.OkButton.SetBounds(176, 136, 80, 24)
        Me.OkButton.Text = "OK"
        Me.CloseButton.SetBounds(264, 136, 80, 24)
        Me.CloseButton.Text = "Close"
        Me.AcceptButton = Me.OkButton
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(352, 168)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.FirstLabel, Me.RowsTextBox, Me.SecondLabel, Me.ColsTextBox, Me.ThirdLabel, Me.RowOffsetTextBox, Me.FourthLabel, Me.ColOffsetTextBox, Me.FifthLabel, Me.PreviewPicture, Me.SixthLabel, Me.OkButton, Me.CloseButton})
    End Sub

    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents FourthLabel As System.Windows.Forms.Label
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents FifthLabel As System.Windows.Forms.Label
    Friend WithEvents SixthLabel As System.Windows.Forms.Label
    Friend WithEvents RowsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ColsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RowOffsetTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ColOffsetTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PreviewPicture As System.Windows.Forms.PictureBox
End Class
End Namespace
