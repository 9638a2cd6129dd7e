Namespace GeometryTools
''' <summary>
''' The registration checks of the module functions: each pair tests the licence sum of the commands,
''' which nothing fills here, so every pair answers "not registered" and the functions refuse feature
''' classes of 100 or more features.
''' </summary>
Friend Module AccessValidator
    ''' <summary>Hidden message texts looked up by key.</summary>
    Friend ReadOnly etResources As New HiddenStrings("etResources")

    Friend Function GetRegistrationKey() As String
        Return Nothing
    End Function

    Friend Function IsRegistered(ByVal sKey As Object) As Boolean
        Return LookupTables.IsValidRegistration(TryCast(sKey, String))
    End Function

    Friend Function GetLicenseInfo() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_OnlyPerEdit() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_Basic(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    ''' <summary>The editor of the host application.</summary>
    Friend Function ET_GetEditor() As ESRI.ArcGIS.Editor.IEditor
        Return EditorAccess.ETGetEditor()
    End Function

    ''' <summary>True while the editor runs an edit session.</summary>
    Friend Function ET_CheckEditing(ByVal pEditor As ESRI.ArcGIS.Editor.IEditor) As Boolean
        Return pEditor IsNot Nothing AndAlso pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing
    End Function

    Friend Function ET_GetLicenseKey() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_GetLicenseInfo() As String
        Return GetRegistrationKey()
    End Function

    Friend Function jz() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_GetRegCode() As String
        Return GetRegistrationKey()
    End Function

    Friend Function getMD5() As String
        Return GetRegistrationKey()
    End Function

    Friend Function GetGisName() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_SELPROT() As String
        Return GetRegistrationKey()
    End Function

    Friend Function ET_ControlLicenseBasic(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function ET_fCheckLicense(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function kr(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function ET_CheckRegCode(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function isLicensed(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function ET_Is_Registered_Network(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function IsPrivilegedNetwork(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function

    Friend Function ETTestShapeModProter(ByVal sKey As Object) As Boolean
        Return IsRegistered(sKey)
    End Function
End Module

''' <summary>A table of hidden strings looked up by key: each key gives its placeholder.</summary>
Friend Class HiddenStrings
    Private ReadOnly m_name As String

    Friend Sub New(ByVal sName As String)
        m_name = sName
    End Sub

    Friend Function GetString(ByVal sKey As String) As String
        Return Placeholder(m_name & "." & sKey)
    End Function
End Class
End Namespace
