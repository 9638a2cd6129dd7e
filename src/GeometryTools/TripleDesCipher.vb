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

    ''' <summary>length bytes from the key: its SHA1 hash, cut or padded with zeros.</summary>
    Private Function HashKey(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider
        Dim hash() As Byte = sha1.ComputeHash(System.Text.Encoding.Unicode.GetBytes(key))
        ReDim Preserve hash(length - 1)
        Return hash
    End Function
End Class
End Namespace
