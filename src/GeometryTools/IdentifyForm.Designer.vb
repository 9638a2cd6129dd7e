Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class IdentifyForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.dataGrid = New System.Windows.Forms.DataGridView
        Me.dataGrid.ColumnCount = 2
        Me.dataGrid.AllowUserToAddRows = False
        Me.dataGrid.RowHeadersVisible = False
        Me.dataGrid.ReadOnly = True
        Me.dataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGrid.Rows.Add(22)
        Me.ClientSize = New System.Drawing.Size(296, 420)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Controls.Add(Me.dataGrid)
    End Sub

    Friend WithEvents dataGrid As System.Windows.Forms.DataGridView
End Class
End Namespace
