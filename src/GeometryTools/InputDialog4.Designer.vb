Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputDialog4
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.InputText = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.PromptLabel.SetBounds(8, 8, 232, 20)
        Me.InputText.SetBounds(8, 32, 232, 20)
        Me.OkButton.SetBounds(160, 60, 80, 24)
        Me.OkButton.Text = "OK"
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(248, 92)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PromptLabel, Me.InputText, Me.OkButton})
    End Sub

    Friend WithEvents InputText As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents PromptLabel As System.Windows.Forms.Label

End Class
End Namespace
