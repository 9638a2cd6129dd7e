Namespace GeometryTools
''' <summary>The registration pairs of the identify tools and of the graphics and analysis functions: each is the one licence pair.</summary>
Partial Module AccessValidator
    Friend Function getMD5() As String
        Return GetRegistrationKey()
    End Function

    Friend Function isLicensed(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function ET_SELPROT() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ETTestShapeModProter(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function GetGisName() As String
        Return GetRegistrationKey()
    End Function

    Friend Function IsPrivilegedNetwork(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function ET_Is_Registered_Network(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function ET_GetLicenseInfo() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_fCheckLicense(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function ET_GetRegCode() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_CheckRegCode(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function
End Module
End Namespace
