Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class InputDialog2
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.InputCombo = New System.Windows.Forms.ComboBox
        Me.InstructionLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.PromptLabel.SetBounds(8, 8, 280, 20)
        Me.InputCombo.SetBounds(8, 32, 280, 21)
        Me.InstructionLabel.SetBounds(8, 60, 280, 20)
        Me.OkButton.SetBounds(120, 88, 80, 24)
        Me.OkButton.Text = "OK"
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CloseButton.SetBounds(208, 88, 80, 24)
        Me.CloseButton.Text = "Cancel"
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.OkButton
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(296, 120)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PromptLabel, Me.InputCombo, Me.InstructionLabel, Me.OkButton, Me.CloseButton})
    End Sub

    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents InputCombo As System.Windows.Forms.ComboBox
    Friend WithEvents InstructionLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
End Class
End Namespace
