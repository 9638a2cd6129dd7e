Namespace GeometryTools
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class InputDialog5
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

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents FirstInput As System.Windows.Forms.TextBox
        Friend WithEvents OkButton As System.Windows.Forms.Button
        Friend WithEvents FirstLabel As System.Windows.Forms.Label
        Friend WithEvents SecondLabel As System.Windows.Forms.Label
        Friend WithEvents SecondInput As System.Windows.Forms.TextBox
        Friend WithEvents ThirdLabel As System.Windows.Forms.Label
        Friend WithEvents ThirdInput As System.Windows.Forms.TextBox
        Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
        Friend WithEvents ThirdOption As System.Windows.Forms.RadioButton
        Friend WithEvents FifthOption As System.Windows.Forms.RadioButton
        Friend WithEvents FourthOption As System.Windows.Forms.RadioButton
        Friend WithEvents SecondOption As System.Windows.Forms.RadioButton
        Friend WithEvents FirstOption As System.Windows.Forms.RadioButton
    End Class
End Namespace
