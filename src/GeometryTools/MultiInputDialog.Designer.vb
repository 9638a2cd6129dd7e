Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiInputDialog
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
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.FirstInput = New System.Windows.Forms.TextBox
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.SecondInput = New System.Windows.Forms.TextBox
        Me.ThirdLabel = New System.Windows.Forms.Label
        Me.ThirdInput = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.FirstLabel.SetBounds(8, 8, 136, 20)
        Me.FirstInput.SetBounds(152, 8, 136, 20)
        Me.SecondLabel.SetBounds(8, 32, 136, 20)
        Me.SecondInput.SetBounds(152, 32, 136, 20)
        Me.ThirdLabel.SetBounds(8, 56, 136, 20)
        Me.ThirdInput.SetBounds(152, 56, 136, 20)
        Me.OkButton.SetBounds(208, 84, 80, 24)
        Me.OkButton.Text = "OK"
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(296, 116)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.FirstLabel, Me.FirstInput, Me.SecondLabel, Me.SecondInput, Me.ThirdLabel, Me.ThirdInput, Me.OkButton})
    End Sub

    Friend WithEvents FirstInput As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents SecondInput As System.Windows.Forms.TextBox
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdInput As System.Windows.Forms.TextBox
End Class
End Namespace
