Namespace GeometryTools
Partial Module AccessValidator
    Friend Function ET_GetLicenseKey() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_ControlLicenseBasic(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function
End Module
End Namespace
