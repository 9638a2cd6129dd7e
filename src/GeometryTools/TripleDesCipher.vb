Imports System.Security.Cryptography

Namespace GeometryTools
Partial Friend NotInheritable Class TripleDesCipher
    ' define the triple des provider
    Private m_des As New TripleDESCryptoServiceProvider
    Friend Sub New(ByVal key As String)
        ' initialize the services
        Me.m_des.Key = Me.HashKey(key, Me.m_des.KeySize \ 8)
        Me.m_des.IV = Me.HashKey("", Me.m_des.BlockSize \ 8)
    End Sub
End Class
End Namespace
