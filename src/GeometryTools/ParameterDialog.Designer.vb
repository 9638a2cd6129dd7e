Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParameterDialog
    Inherits System.Windows.Forms.Form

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
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.MethodComboBox = New System.Windows.Forms.ComboBox
        Me.ParamSubLabel = New System.Windows.Forms.Label
        Me.ParamLabel1 = New System.Windows.Forms.Label
        Me.DefaultBox1 = New System.Windows.Forms.TextBox
        Me.ParamLabel2 = New System.Windows.Forms.Label
        Me.DefaultBox2 = New System.Windows.Forms.TextBox
        Me.ParamLabel3 = New System.Windows.Forms.Label
        Me.DefaultBox3 = New System.Windows.Forms.TextBox
        Me.TypeLabel = New System.Windows.Forms.Label
        Me.OptionGroup = New System.Windows.Forms.GroupBox
        Me.LeftOption = New System.Windows.Forms.RadioButton
        Me.RightOption = New System.Windows.Forms.RadioButton
        Me.OkButton = New System.Windows.Forms.Button
        Me.MethodComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MethodComboBox.SetBounds(8, 8, 280, 21)
        Me.ParamSubLabel.SetBounds(8, 34, 280, 20)
        Me.ParamLabel1.SetBounds(8, 58, 136, 20)
        Me.DefaultBox1.SetBounds(152, 58, 136, 20)
        Me.ParamLabel2.SetBounds(8, 82, 136, 20)
        Me.DefaultBox2.SetBounds(152, 82, 136, 20)
        Me.ParamLabel3.SetBounds(8, 106, 136, 20)
        Me.DefaultBox3.SetBounds(152, 106, 136, 20)
        Me.TypeLabel.SetBounds(8, 130, 280, 20)
        Me.OptionGroup.SetBounds(8, 152, 280, 44)
        Me.LeftOption.SetBounds(8, 16, 120, 22)
        Me.RightOption.SetBounds(144, 16, 120, 22)
        Me.LeftOption.Text = "Left"
        Me.RightOption.Text = "Right"
        Me.OptionGroup.Controls.AddRange(New System.Windows.Forms.Control() {Me.LeftOption, Me.RightOption})
        Me.OkButton.SetBounds(208, 204, 80, 24)
        Me.OkButton.Text = "OK"
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(296, 236)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.MethodComboBox, Me.ParamSubLabel, Me.ParamLabel1, Me.DefaultBox1, Me.ParamLabel2, Me.DefaultBox2, Me.ParamLabel3, Me.DefaultBox3, Me.TypeLabel, Me.OptionGroup, Me.OkButton})
    End Sub
    Public HintToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MethodComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DefaultBox1 As System.Windows.Forms.TextBox
    Friend WithEvents DefaultBox2 As System.Windows.Forms.TextBox
    Friend WithEvents DefaultBox3 As System.Windows.Forms.TextBox
    Friend WithEvents ParamLabel1 As System.Windows.Forms.Label
    Friend WithEvents ParamLabel2 As System.Windows.Forms.Label
    Friend WithEvents ParamLabel3 As System.Windows.Forms.Label
    Friend WithEvents ParamSubLabel As System.Windows.Forms.Label
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents RightOption As System.Windows.Forms.RadioButton
    Friend WithEvents LeftOption As System.Windows.Forms.RadioButton
    Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
End Class
End Namespace
