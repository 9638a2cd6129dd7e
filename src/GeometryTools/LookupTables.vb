Namespace GeometryTools
Module LookupTables
    Friend DefaultText As String = "请先选择一个要素，然后重试！"
    ''' <summary>
    ''' Upper bound 20, so 21 elements (0 to 20). This matches the 21 entries in NameTable and
    ''' AliasTable.
    ''' </summary>
    Friend SymbolIndexes(20) As Integer
    ''' <summary>
    ''' Upper bound 10, so 11 elements.
    ''' </summary>
    Friend ColorIndexes(10) As Integer
    Friend NameTable As String() = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
    Friend AliasTable As String() = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
End Module
End Namespace
