Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class InputDialog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.InputText = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.PromptLabel.SetBounds(8, 8, 280, 20)
        Me.FirstLabel.SetBounds(8, 32, 280, 20)
        Me.SecondLabel.SetBounds(8, 56, 280, 20)
        Me.InputText.SetBounds(8, 80, 280, 20)
        Me.OkButton.SetBounds(208, 108, 80, 24)
        Me.OkButton.Text = "OK"
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(296, 140)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PromptLabel, Me.FirstLabel, Me.SecondLabel, Me.InputText, Me.OkButton})
    End Sub

    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents InputText As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
End Class
End Namespace
