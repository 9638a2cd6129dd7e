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
    ''' <summary>The same table as SymbolIndexes, under the name some classes test.</summary>
    Friend checkDigits As Integer() = SymbolIndexes
    Friend ReadOnly item_menu_et As String = Placeholder("LookupTables.item_menu_et")
    Friend ReadOnly item_sptyp As String = Placeholder("LookupTables.item_sptyp")
    Friend ReadOnly item_spadd As String = Placeholder("LookupTables.item_spadd")
    Friend ReadOnly item_spmid As String = Placeholder("LookupTables.item_spmid")
    Friend ReadOnly item_spdel As String = Placeholder("LookupTables.item_spdel")
    Friend ReadOnly item_sppnt As String = Placeholder("LookupTables.item_sppnt")
    Friend ReadOnly item_spver As String = Placeholder("LookupTables.item_spver")
    Friend ReadOnly msg_to_code As String = Placeholder("LookupTables.msg_to_code")

    ''' <summary>The licence sum the classes test over the table: 2*d(5)+d(2)+d(9)+2*d(8) = 28.</summary>
    Friend Function IsValidRegistration(ByVal registration As String) As Boolean
        Return 2 * SymbolIndexes(5) + SymbolIndexes(2) + SymbolIndexes(9) + 2 * SymbolIndexes(8) = 28
    End Function

    ''' <summary>
    ''' The registration scheme that fills the table is not part of these sources: nothing is read
    ''' into it, so it stays at zero and the licence sum is 0.
    ''' </summary>
    Friend Sub Initialize()
    End Sub

    Friend Sub check_license()
        Initialize()
    End Sub
    Friend Sub startCheck()
        Initialize()
    End Sub
    Friend Sub CheckAppState()
        Initialize()
    End Sub
    Friend Sub MachineCode()
        Initialize()
    End Sub
    Friend Sub mGetAVersion()
        Initialize()
    End Sub
    Friend Sub ET_CheckCust()
        Initialize()
    End Sub
    Friend Sub ET_SupportModuleInitialise()
        Initialize()
    End Sub
    Friend Sub ET_InitVariables()
        Initialize()
    End Sub
    Friend Sub RegisterKeys_Version()
        Initialize()
    End Sub
    Friend Sub LoadLicenseInfo()
        Initialize()
    End Sub
    Friend Sub RegVerInt()
        Initialize()
    End Sub
    Friend Sub checkAuthorizationCode()
        Initialize()
    End Sub
    Friend Sub InitErrorHandler()
        Initialize()
    End Sub
    Friend Sub InitTables()
        Initialize()
    End Sub
    Friend Sub CheckCOMRegistration()
        Initialize()
    End Sub
End Module
End Namespace
