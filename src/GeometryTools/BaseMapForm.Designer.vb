Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class BaseMapForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.uciNavigationBaseLayer = New System.Windows.Forms.TextBox
        Me.uciNavigationModel = New System.Windows.Forms.TextBox
        Me.uciNavigationBaseLayer.SetBounds(8, 8, 280, 20)
        Me.uciNavigationModel.SetBounds(8, 32, 280, 20)
        Me.ClientSize = New System.Drawing.Size(296, 60)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.uciNavigationBaseLayer, Me.uciNavigationModel})
    End Sub

    Friend WithEvents uciNavigationBaseLayer As System.Windows.Forms.TextBox
    Friend WithEvents uciNavigationModel As System.Windows.Forms.TextBox
End Class
End Namespace
