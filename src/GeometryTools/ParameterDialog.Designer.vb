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
