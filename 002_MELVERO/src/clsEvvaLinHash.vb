Imports System.Security.Cryptography

''' <summary>
''' MD5 digest of a byte buffer: ComputeHash takes the data, GetDigestBytes gives the 16-byte digest
''' (the plugin file hash and the TripleDES key of cSecurity).
''' </summary>
Friend Class clsEvvaLinHash
    Private m_Digest() As Byte

    Public Sub ComputeHash(ByVal Data() As Byte)
        Using hasher As MD5 = MD5.Create()
            m_Digest = hasher.ComputeHash(Data)
        End Using
    End Sub

    Public Function GetDigestBytes() As Byte()
        Return m_Digest
    End Function
End Class
