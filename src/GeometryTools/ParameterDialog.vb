Namespace GeometryTools
Partial Friend Class ParameterDialog
    ''' <summary>
    ''' Type and minus flag for DefaultBox1 to DefaultBox3, in that order, as passed to
    ''' getModalResult.
    ''' </summary>
    Dim bAllOK As Boolean
    Dim bDone As Boolean
    Dim bMinus As Boolean
    Dim sType As String
    Dim bMinus2 As Boolean
    Dim sType2 As String
    Dim bMinus3 As Boolean
    Dim sType3 As String

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Handlers are wired only here, so adding Handles clauses too would make them fire twice.
        ' DefaultBox2 gets no focus handlers.
        AddHandler MethodComboBox.SelectedIndexChanged, AddressOf MethodComboBox_SelectedIndexChanged
        AddHandler DefaultBox1.TextChanged, AddressOf DefaultBox1_TextChanged
        AddHandler DefaultBox1.LostFocus, AddressOf DefaultBox1_LostFocus
        AddHandler DefaultBox1.GotFocus, AddressOf DefaultBox1_GotFocus
        AddHandler DefaultBox1.KeyPress, AddressOf DefaultBox1_KeyPress
        AddHandler DefaultBox2.TextChanged, AddressOf DefaultBox2_TextChanged
        AddHandler DefaultBox2.KeyPress, AddressOf DefaultBox2_KeyPress
        AddHandler DefaultBox3.TextChanged, AddressOf DefaultBox3_TextChanged
        AddHandler DefaultBox3.LostFocus, AddressOf DefaultBox3_LostFocus
        AddHandler DefaultBox3.KeyPress, AddressOf DefaultBox3_KeyPress
        AddHandler DefaultBox3.GotFocus, AddressOf DefaultBox3_GotFocus
        AddHandler OkButton.Click, AddressOf OkButton_Click
    End Sub

    ''' <summary>
    ''' Fills the controls from the arguments, shows the form modally, and returns checkResult for
    ''' sMethod once the dialog is dismissed.
    ''' </summary>
    Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sDefault2 As String, ByVal sPar As String, ByVal sPar2 As String, ByVal sType As String, ByVal sType2 As String, ByVal bMinus As Boolean, ByVal bMinus2 As Boolean, ByVal sMethod As String, ByVal sSubMethod As String, ByVal bLeft As Boolean, ByVal sDefault3 As String, ByVal sPar3 As String, ByVal sType3 As String, ByVal bMinus3 As Boolean) As String
        Dim iW As Double
        Dim iH As Double
        iW = Me.Width
        iH = Me.Height

        ' Cleared on every call so that a reused dialog doesn't pile up entries from earlier
        ' calls.
        MethodComboBox.Items.Clear()
        Select Case sMethod
            ' This method has no side choice and no third parameter.
            Case EmbeddedResources.azf(5611)
                LeftOption.Visible = False
                RightOption.Visible = False
                ParamLabel3.Visible = False
                DefaultBox3.Visible = False
                Dim n As Integer
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(82852))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84216))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84245))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84256))
                If sPar = EmbeddedResources.azf(84113) Then
                    ParamSubLabel.Visible = True
                Else
                    ParamSubLabel.Visible = False
                End If
                TypeLabel.Visible = False
            Case EmbeddedResources.azf(15415)
                TypeLabel.Visible = True
                ParamSubLabel.Visible = False
                LeftOption.Visible = True
                RightOption.Visible = True
                ParamLabel3.Visible = True
                DefaultBox3.Visible = True
                Dim n As Integer
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84263))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84286))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84305))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84330))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84349))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84370))

            ' Same six entries as the case above, but without the type label or a third parameter.
            Case EmbeddedResources.azf(83286)
                TypeLabel.Visible = False
                ParamSubLabel.Visible = False
                LeftOption.Visible = True
                RightOption.Visible = True
                ParamLabel3.Visible = False
                DefaultBox3.Visible = False
                Dim n As Integer
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84263))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84286))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84305))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84330))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84349))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84370))
            Case Else : Close()

        End Select
        ' Exactly one side is always checked, and a False bLeft means right.
        If Not bLeft Then
            Me.RightOption.Checked = True
            Me.LeftOption.Checked = False
        Else
            Me.LeftOption.Checked = True
            Me.RightOption.Checked = False
        End If

        ' Set after the list is filled so the text can match an entry. This can raise
        ' SelectedIndexChanged, and the TextChanged events below also fire before the type and
        ' minus fields are stored.
        Me.MethodComboBox.Text = sSubMethod
        Me.Text = sTitle
        DefaultBox1.Text = sDefault
        DefaultBox2.Text = sDefault2
        DefaultBox3.Text = sDefault3
        ParamLabel1.Text = sPar
        ParamLabel2.Text = sPar2
        ParamLabel3.Text = sPar3
        Me.sType = sType
        Me.sType2 = sType2
        Me.sType3 = sType3
        Me.bMinus = bMinus
        Me.bMinus2 = bMinus2
        Me.bMinus3 = bMinus3
        Dim lRetval As Long
        ' Makes the dialog owned by AppHost.il's window, so it stays with the main window.
        lRetval = AppHost.SetWindowLong(Me.Handle.ToInt32, -8, AppHost.il.Handle.ToInt32)
        Me.Top = AppHost.il.Top
        Me.Left = AppHost.il.Left
        Me.ShowDialog()
        ' Read from the control state after ShowDialog returns.
        getModalResult = checkResult(sMethod)
        Me.Close()
    End Function

End Class
End Namespace
