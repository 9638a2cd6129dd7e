Namespace GeometryTools
''' <summary>Hidden captions, messages and keys of the densify and arrows commands (placeholders).</summary>
Friend Module ETGlobal
    ''' <summary>
    ''' Placeholder wraps each key in square brackets, so c_sCAT reads "[ETGlobal.c_sCAT]". Because
    ''' the keys carry the module name, they stay apart from unprefixed keys such as "divider" in
    ''' EmbeddedResources.
    ''' </summary>
    Friend ReadOnly c_sCAT As String = Placeholder("ETGlobal.c_sCAT")
    ''' <summary>
    ''' These three densify strings, and the three arrows strings below, are set when the module is
    ''' first used. Being ReadOnly, they cannot be reassigned afterwards.
    ''' </summary>
    Friend ReadOnly c_sETDENSIFY_COMMAND_CAPTION As String = Placeholder("ETGlobal.c_sETDENSIFY_COMMAND_CAPTION")
    Friend ReadOnly c_sETDENSIFY_COMMAND_MESSAGE As String = Placeholder("ETGlobal.c_sETDENSIFY_COMMAND_MESSAGE")
    Friend ReadOnly c_sETDENSIFY_COMMAND_NAME As String = Placeholder("ETGlobal.c_sETDENSIFY_COMMAND_NAME")
    Friend ReadOnly c_sETDRAWARROWS_COMMAND_CAPTION As String = Placeholder("ETGlobal.c_sETDRAWARROWS_COMMAND_CAPTION")
    Friend ReadOnly c_sETDRAWARROWS_COMMAND_MESSAGE As String = Placeholder("ETGlobal.c_sETDRAWARROWS_COMMAND_MESSAGE")
    Friend ReadOnly c_sETDRAWARROWS_COMMAND_NAME As String = Placeholder("ETGlobal.c_sETDRAWARROWS_COMMAND_NAME")
    ''' <summary>
    ''' Like every value here, the layer strings are non-empty text that starts with "[" and ends
    ''' with "]", so an emptiness test on them never succeeds.
    ''' </summary>
    Friend ReadOnly c_sLAYER_WRITABLE As String = Placeholder("ETGlobal.c_sLAYER_WRITABLE")
    Friend ReadOnly c_sLAYER_ANNOTATIONEDITSESSION As String = Placeholder("ETGlobal.c_sLAYER_ANNOTATIONEDITSESSION")
    Friend ReadOnly c_sVERTICES As String = Placeholder("ETGlobal.c_sVERTICES")
    Friend ReadOnly c_sID As String = Placeholder("ETGlobal.c_sID")
    Friend ReadOnly c_sDLG_SELECT_BUFFID As String = Placeholder("ETGlobal.c_sDLG_SELECT_BUFFID")
    Friend ReadOnly c_sLBL_KPBUFFATTRIBUTES As String = Placeholder("ETGlobal.c_sLBL_KPBUFFATTRIBUTES")
    Friend ReadOnly c_sLBL_OUTPUTOPTION As String = Placeholder("ETGlobal.c_sLBL_OUTPUTOPTION")
    Friend ReadOnly c_sCMB_ITEM_INPUT_FEAT As String = Placeholder("ETGlobal.c_sCMB_ITEM_INPUT_FEAT")
    Friend ReadOnly c_sERR_INPUT_TOL As String = Placeholder("ETGlobal.c_sERR_INPUT_TOL")
    Friend ReadOnly c_sERR_WRONG_DEN_TOL As String = Placeholder("ETGlobal.c_sERR_WRONG_DEN_TOL")
End Module
End Namespace
