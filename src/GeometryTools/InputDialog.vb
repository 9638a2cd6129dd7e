Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' Asks for two values: the labels show what each is and its current value; the user types the reply
''' in the form the caller reads back (for example "5:0.5", or "x,y").
''' </summary>
Partial Friend Class InputDialog

    Public Function getModalResult(ByVal sTitle As String, ByVal sDefault1 As String, ByVal sDefault2 As String, ByVal sLabel1 As String, ByVal sLabel2 As String, ByVal sType1 As String, ByVal sType2 As String, ByVal bMinus1 As Boolean, ByVal bMinus2 As Boolean, ByVal pEnv As IEnvelope) As String
        Me.Text = sTitle
        Me.PromptLabel.Text = sTitle
        Me.FirstLabel.Text = sLabel1 & " " & sType1 & ": " & sDefault1
        Me.SecondLabel.Text = sLabel2 & " " & sType2 & ": " & sDefault2
        Me.InputText.Text = ""
        If Me.ShowDialog() <> DialogResult.OK Then Return ""
        Return Me.InputText.Text
    End Function
End Class
End Namespace
