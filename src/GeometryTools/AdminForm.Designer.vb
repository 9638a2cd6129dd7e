Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdminForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Me.components IsNot Nothing Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.ListDomain = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ListSubtype = New System.Windows.Forms.ListBox
        Me.List1 = New System.Windows.Forms.ListBox
        Me._pFlexGridAtt = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Label3 = New System.Windows.Forms.Label
        Me.CmbSource = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CmbTarget = New System.Windows.Forms.ComboBox
        Me.LabVerSource = New System.Windows.Forms.Label
        Me.CmbVerSource = New System.Windows.Forms.ComboBox
        Me.LabVerTarget = New System.Windows.Forms.Label
        Me.CmbVerTarget = New System.Windows.Forms.ComboBox
        Me.CmdPasteToSelected = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.TxtPass = New System.Windows.Forms.TextBox
        Me.ChkAllow = New System.Windows.Forms.CheckBox
        Me.FraAdmin = New System.Windows.Forms.GroupBox
        Me.OpWhat0 = New System.Windows.Forms.RadioButton
        Me.OpWhat1 = New System.Windows.Forms.RadioButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.TxtOldPass = New System.Windows.Forms.TextBox
        Me.TxtNewPass = New System.Windows.Forms.TextBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.TabControl1.SetBounds(8, 8, 456, 320)
        Me.TabControl1.TabPages.AddRange(New System.Windows.Forms.TabPage() {Me.TabPage1, Me.TabPage2, Me.TabPage3})
        Me.Label1.SetBounds(8, 8, 200, 20)
        Me.ListDomain.SetBounds(8, 32, 200, 108)
        Me.Label2.SetBounds(224, 8, 200, 20)
        Me.ListSubtype.SetBounds(224, 32, 200, 108)
        Me.List1.SetBounds(8, 148, 416, 108)
        Me.TabPage1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.ListDomain, Me.Label2, Me.ListSubtype, Me.List1})
        Me._pFlexGridAtt.AllowUserToAddRows = False
        Me._pFlexGridAtt.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column4, Me.Column2, Me.Column3})
        Me._pFlexGridAtt.SetBounds(8, 8, 416, 140)
        Me.Label3.SetBounds(8, 156, 100, 20)
        Me.CmbSource.SetBounds(112, 156, 312, 21)
        Me.Label4.SetBounds(8, 182, 100, 20)
        Me.CmbTarget.SetBounds(112, 182, 312, 21)
        Me.LabVerSource.SetBounds(8, 208, 100, 20)
        Me.CmbVerSource.SetBounds(112, 208, 312, 21)
        Me.LabVerTarget.SetBounds(8, 234, 100, 20)
        Me.CmbVerTarget.SetBounds(112, 234, 312, 21)
        Me.CmdPasteToSelected.SetBounds(112, 262, 120, 24)
        Me.Button1.SetBounds(240, 262, 88, 24)
        Me.Button2.SetBounds(336, 262, 88, 24)
        Me.TabPage2.Controls.AddRange(New System.Windows.Forms.Control() {Me._pFlexGridAtt, Me.Label3, Me.CmbSource, Me.Label4, Me.CmbTarget, Me.LabVerSource, Me.CmbVerSource, Me.LabVerTarget, Me.CmbVerTarget, Me.CmdPasteToSelected, Me.Button1, Me.Button2})
        Me.Label5.SetBounds(8, 8, 100, 20)
        Me.TxtPass.SetBounds(112, 8, 200, 20)
        Me.TxtPass.UseSystemPasswordChar = True
        Me.ChkAllow.SetBounds(8, 36, 304, 22)
        Me.FraAdmin.SetBounds(8, 64, 304, 48)
        Me.OpWhat0.SetBounds(8, 18, 140, 22)
        Me.OpWhat1.SetBounds(156, 18, 140, 22)
        Me.FraAdmin.Controls.AddRange(New System.Windows.Forms.Control() {Me.OpWhat0, Me.OpWhat1})
        Me.Label6.SetBounds(8, 120, 100, 20)
        Me.TxtOldPass.SetBounds(112, 120, 200, 20)
        Me.TxtOldPass.UseSystemPasswordChar = True
        Me.TxtNewPass.SetBounds(112, 146, 200, 20)
        Me.TxtNewPass.UseSystemPasswordChar = True
        Me.Button4.SetBounds(112, 174, 96, 24)
        Me.Button5.SetBounds(216, 174, 96, 24)
        Me.TabPage3.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label5, Me.TxtPass, Me.ChkAllow, Me.FraAdmin, Me.Label6, Me.TxtOldPass, Me.TxtNewPass, Me.Button4, Me.Button5})
        Me.ClientSize = New System.Drawing.Size(472, 336)
        Me.Controls.Add(Me.TabControl1)
    End Sub

    Friend WithEvents ListDomain As System.Windows.Forms.ListBox
    Friend WithEvents ListSubtype As System.Windows.Forms.ListBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents _pFlexGridAtt As System.Windows.Forms.DataGridView
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CmdPasteToSelected As System.Windows.Forms.Button
    Friend WithEvents CmbSource As System.Windows.Forms.ComboBox
    Friend WithEvents CmbVerTarget As System.Windows.Forms.ComboBox
    Friend WithEvents CmbTarget As System.Windows.Forms.ComboBox
    Friend WithEvents CmbVerSource As System.Windows.Forms.ComboBox
    Friend WithEvents LabVerTarget As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabVerSource As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FraAdmin As System.Windows.Forms.GroupBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpWhat1 As System.Windows.Forms.RadioButton
    Friend WithEvents OpWhat0 As System.Windows.Forms.RadioButton
    Friend WithEvents ChkAllow As System.Windows.Forms.CheckBox
    Friend WithEvents TxtPass As System.Windows.Forms.TextBox
    Friend WithEvents TxtNewPass As System.Windows.Forms.TextBox
    Friend WithEvents TxtOldPass As System.Windows.Forms.TextBox
    Friend WithEvents List1 As System.Windows.Forms.ListBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
