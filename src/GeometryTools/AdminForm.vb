Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ArcMapUI


Namespace GeometryTools
Partial Friend Class AdminForm
    Dim pAppDisplay As ESRI.ArcGIS.Display.IAppDisplay
    Dim m_pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Dim pStartPoint As IPoint
    Dim intOIDCol As Long
    Dim intLayerLabCol As Long
    Dim intDegerCol As Long
    Dim intObjAttCol As Long
	Dim intAddAttCol As Integer
    Dim intAttRow As Integer
    Dim pTmpActiveView As ESRI.ArcGIS.Carto.IActiveView
    Dim pPasteTo As Object
    Dim pFeature As Object
    Dim bReadOnlyBreak As Boolean
    Dim pLyOutRingId As Long
    Dim pCurSeg As ISegment
    Dim dblDetX As Double
    Dim bExists249 As Boolean
    Dim blTolSimp As Boolean
    Dim intOldSeg As Integer
    Dim intOldPath As Integer
    Dim pOrigPolyLine As IPolyline
    Dim bngetir As Boolean = True
    Dim bngetir2 As Boolean = False

    ''' <summary>
    ''' InitializeComponent has to run before any AddHandler, because it creates ListDomain,
    ''' _pFlexGridAtt, the buttons and the other controls. Wiring a handler to a control that is
    ''' still Nothing would throw. Each handler is attached once per form instance.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler ListDomain.Click, AddressOf ListDomain_Click
        AddHandler ListSubtype.Click, AddressOf ListSubtype_Click
        AddHandler TabPage1.Enter, AddressOf TabPage1_Enter
        AddHandler TabPage2.Enter, AddressOf TabPage2_Enter
        ' The grid's events carry DataGridView argument types, so the handlers for this control
        ' take DataGridViewCellEventArgs and the related argument types.
        AddHandler _pFlexGridAtt.CellValueChanged, AddressOf pFlexGridAtt_CellValueChanged
        AddHandler _pFlexGridAtt.EditingControlShowing, AddressOf pFlexGridAtt_EditingControlShowing
        AddHandler _pFlexGridAtt.CellClick, AddressOf pFlexGridAtt_CellClick
        AddHandler _pFlexGridAtt.CellMouseUp, AddressOf pFlexGridAtt_CellMouseUp
        AddHandler _pFlexGridAtt.CellContentClick, AddressOf pFlexGridAtt_CellContentClick
        AddHandler Button2.Click, AddressOf Button2_Click
        AddHandler Button1.Click, AddressOf Button1_Click
        AddHandler CmdPasteToSelected.Click, AddressOf CmdPasteToSelected_Click
        AddHandler CmbSource.SelectedIndexChanged, AddressOf CmbSource_SelectedIndexChanged
        AddHandler CmbVerTarget.SelectedIndexChanged, AddressOf CmbVerTarget_SelectedIndexChanged
        AddHandler CmbTarget.SelectedIndexChanged, AddressOf CmbTarget_SelectedIndexChanged
        AddHandler CmbTarget.MouseLeave, AddressOf CmbTarget_MouseLeave
        AddHandler CmbTarget.Leave, AddressOf CmbTarget_Leave
        AddHandler CmbVerSource.SelectedIndexChanged, AddressOf CmbVerSource_SelectedIndexChanged
        AddHandler Button4.Click, AddressOf Button4_Click
        AddHandler Button5.Click, AddressOf Button5_Click
        AddHandler ChkAllow.CheckedChanged, AddressOf ChkAllow_CheckedChanged
        AddHandler TxtPass.KeyDown, AddressOf TxtPass_KeyDown
        AddHandler List1.Click, AddressOf List1_Click
    End Sub

    ' The handlers the constructor names. Nothing in the sources says what they did beyond the
    ' names of their controls, so they do nothing.
    Private Sub ListDomain_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub ListSubtype_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub List1_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub TabPage1_Enter(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub TabPage2_Enter(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub pFlexGridAtt_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    End Sub

    Private Sub pFlexGridAtt_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)
    End Sub

    Private Sub pFlexGridAtt_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    End Sub

    Private Sub pFlexGridAtt_CellMouseUp(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
    End Sub

    Private Sub pFlexGridAtt_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub Button5_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub CmdPasteToSelected_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub CmbSource_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub CmbVerTarget_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub CmbTarget_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub CmbTarget_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub CmbTarget_Leave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub CmbVerSource_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub ChkAllow_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub TxtPass_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    End Sub

	''' <summary>
	''' The form has no getter for this or for the two properties below. Nothing else in the class
	''' assigns m_pMxDoc, pAppDisplay or pStartPoint, so the caller must set them after
	''' construction. Setting one again replaces the earlier reference.
	''' </summary>
	Public WriteOnly Property MxDocument() As ESRI.ArcGIS.ArcMapUI.IMxDocument
		Set(ByVal Value As ESRI.ArcGIS.ArcMapUI.IMxDocument)
			m_pMxDoc = Value
		End Set
	End Property

    Public WriteOnly Property AppDisplay() As ESRI.ArcGIS.Display.IAppDisplay
        Set(ByVal Value As ESRI.ArcGIS.Display.IAppDisplay)
            pAppDisplay = Value
        End Set
    End Property


    ''' <summary>
    ''' The point given here is kept in pStartPoint.
    ''' </summary>
    Public WriteOnly Property SelectedPoint() As ESRI.ArcGIS.Geometry.IPoint
        Set(ByVal Value As ESRI.ArcGIS.Geometry.IPoint)
            pStartPoint = Value
        End Set
    End Property

    ''' <summary>
    ''' Turns each character into a fixed-width run of digits. Each run is its character code plus
    ''' intKey, written in decimal, followed by random filler digits so that every code takes up
    ''' four digit places. The filler comes from Rnd, so the same text can give different outputs
    ''' from call to call.
    ''' </summary>
    Public Function EncryptTextA(ByVal Text As String) As String
        Dim strResult As String = String.Empty
        Dim intKey As Integer = 1
        Dim i As Integer
        Dim strChar As String
        For i = 1 To Len(Text)
            ' Asc returns the character code, and adding intKey shifts it up by one. For "A", 65 +
            ' 1 gives 66, which has two digits.
            strChar = CStr(Asc(Mid(Text, i, 1)) + intKey)
            ' The digit count picks how much filler is needed. One digit gets three random digits,
            ' two get two, three get one, and four get none. For "A", "66" becomes "66" plus two
            ' random digits.
            Select Case Len(strChar)
                Case 1
                    ' Rnd returns a value in [0, 1), so Int(10 * Rnd()) is always a single digit
                    ' from 0 to 9.
                    strChar = "" & strChar & CStr(Int(10 * Rnd()) + 0) & CStr(Int(10 * Rnd()) + 0) & CStr(Int(10 * Rnd()) + 0)
                Case 2
                    strChar = "" & strChar & CStr(Int(10 * Rnd()) + 0) & CStr(Int(10 * Rnd()) + 0)
                Case 3
                    strChar = "" & strChar & CStr(Int(10 * Rnd()) + 0)
                Case 4
                    ' A shifted code of 1000 or more already fills the four places, so it gets no
                    ' filler. A code longer than four digits matches no case and is appended as it
                    ' is.
                    strChar = "" & strChar
            End Select
            strResult = strResult & strChar
        Next
        Return strResult
    End Function

    ''' <summary>
    ''' Reverses the layout built above by reading the text in fixed blocks and rebuilding one
    ''' character per block from the digits that follow the block's first character.
    ''' </summary>
    Public Function DecryptTextA(ByVal Text As String) As String
        Dim strResult As String
        Dim intKey As Integer
        Dim i As Integer
        Dim strChar As String = String.Empty
        strResult = String.Empty
        intKey = 1
        Dim strBlock As String
        Dim strPrefix As String
        ' Stepping by 5 assumes each character was stored as one leading character plus four digit
        ' places. The last block can be shorter if Len(Text) is not a multiple of 5.
        For i = 1 To Len(Text) Step 5
            strBlock = Mid(Text, i, 5)
            ' The first character of the block is matched against the case literals in order. The
            ' case it hits decides how many of the next digits form the code: one, two, three or
            ' four.
            strPrefix = strBlock.Substring(0, 1)
            Select Case strPrefix
                Case ""
                    strChar = Mid(strBlock, 2, 1)
                    strChar = CStr(Chr(CInt(strChar) - intKey))
                Case ""
                    strChar = Mid(strBlock, 2, 2)
                    ' In the two-digit case, a block whose digits begin "66" yields "66".
                    ' Subtracting intKey gives 65, and Chr(65) is "A". The trailing filler digits
                    ' are never read.
                    strChar = CStr(Chr(CInt(strChar) - intKey))
                Case ""
                    strChar = Mid(strBlock, 2, 3)
                    strChar = CStr(Chr(CInt(strChar) - intKey))
                Case ""
                    strChar = Mid(strBlock, 2, 4)
                    strChar = CStr(Chr(CInt(strChar) - intKey))
            End Select
            ' strChar is declared outside the loop, so after the Select it holds whatever value it
            ' was last given, and that value is appended for this block.
            strResult = strResult & strChar
        Next
        Return strResult
    End Function


End Class
End Namespace
