Imports System.Text
Imports System.Security.Cryptography

Friend Class cSecurity
	''' <summary>
	''' This eight-byte IV matches the TripleDES block size and is used unchanged by all four
	''' methods; any change makes data encrypted earlier fail to decrypt.
	''' </summary>
	Private lbtVector() As Byte = New Byte() {&HF0, &H3, &H2D, &H1D, &H0, &H4C, &HAD, &H3B}
	''' <summary>
	''' The passphrase is kept for the life of the instance, and each call hashes it afresh with
	''' clsEvvaLinHash to derive the cipher key.
	''' </summary>
	Private lscryptoKey As String

    Public Sub New(ByVal key As String)
        lscryptoKey = key
    End Sub

	''' <summary>
	''' Reverses the string PSEncrypt: it Base64-decodes the input, decrypts with the same derived
	''' key and IV, and reads the plaintext bytes back as ASCII.
	''' </summary>
	Public Function PSDecrypt(ByVal sQueryString As String) As String
		Dim buffer() As Byte
		Dim tripleDES As New TripleDESCryptoServiceProvider
		Dim MD5 As clsEvvaLinHash
        MD5 = New clsEvvaLinHash

		Try
			If String.IsNullOrEmpty(sQueryString) Then Throw New Exception("Unable to decrypt empty string")
			' Throws FormatException if the text is not valid Base64. Text from PSEncrypt decodes
			' to a multiple of 8 bytes, for example 24 characters give 16 bytes.
			buffer = System.Convert.FromBase64String(sQueryString)
			If buffer.Length < 1 Then Throw New Exception("Unable to decrypt empty buffer")
            MD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(lscryptoKey))
            ' TripleDES accepts only 16- or 24-byte keys, so this assignment throws unless the
            ' digest has one of those lengths.
            tripleDES.Key = MD5.GetDigestBytes
			tripleDES.IV = lbtVector
			' Under the provider's default CBC mode and PKCS7 padding, this strips the padding. It
			' throws CryptographicException when the length is not a multiple of 8 or the padding
			' does not check out.
			return System.Text.Encoding.ASCII.GetString( _
				tripleDES.CreateDecryptor().TransformFinalBlock( _
				buffer, 0, buffer.Length()))
		Catch ex As Exception
            Throw ex
        Finally
            ' Clear releases the provider and its key material on both success and failure, after
            ' the return value has been computed.
            tripleDES.Clear()
            tripleDES = Nothing
		End Try
    End Function

    '*************************************************************************************
    ' Summary		:	Encrypts using triple DES algoritm. 
    ' Returns		:	Returns the encrypted string
    ' Arguments		:	sInputVal - of string type [Input value to be encrypted]
    '*************************************************************************************
    Public Function PSEncrypt(ByVal sInputVal As String) As String
        Dim buffer() As Byte
        Dim tripleDES As New TripleDESCryptoServiceProvider
        Dim MD5 As clsEvvaLinHash
        MD5 = New clsEvvaLinHash

        Try
            ' Encoding.ASCII turns each non-ASCII character into '?', so only ASCII text survives
            ' the round trip; a Nothing input throws here.
            buffer = Encoding.ASCII.GetBytes(sInputVal)
            MD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(lscryptoKey))
            tripleDES.Key = MD5.GetDigestBytes
            tripleDES.IV = lbtVector
            ' PKCS7 pads to the next 8-byte boundary: 5 input bytes give 8 cipher bytes and 8 give
            ' 16. An empty string still gives 8 bytes, which is 12 Base64 characters.
            sInputVal = System.Convert.ToBase64String(tripleDES.CreateEncryptor().TransformFinalBlock(buffer, 0, buffer.Length()))
            Return (sInputVal)
        Catch ex As System.Security.Cryptography.CryptographicException
            Throw ex
        Catch ex As System.FormatException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            tripleDES.Clear()
            tripleDES = Nothing
        End Try
    End Function

    Public Function PSDecrypt(ByVal buffer() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As Byte()
        Dim tripleDES As New TripleDESCryptoServiceProvider
        Dim MD5 As clsEvvaLinHash
        MD5 = New clsEvvaLinHash

        Try
            ' Only a Nothing buffer or zero Length is rejected here; an Offset or Length outside
            ' the array makes TransformFinalBlock throw instead.
            If Length = 0 OrElse buffer Is Nothing Then Throw New Exception("Unable to decrypt empty buffer")
            MD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(lscryptoKey))
            tripleDES.Key = MD5.GetDigestBytes
            tripleDES.IV = lbtVector
            Return tripleDES.CreateDecryptor.TransformFinalBlock(buffer, Offset, Length)
        Catch ex As Exception
            Throw ex
        Finally
            tripleDES.Clear()
            tripleDES = Nothing
        End Try
    End Function


    ' Encrypts the binary data
    Public Function PSEncrypt(ByVal lbtBuffer() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As Byte()
        Dim tripleDES As New TripleDESCryptoServiceProvider
        Dim MD5 As clsEvvaLinHash
        MD5 = New clsEvvaLinHash
        Try
            MD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(lscryptoKey))
            tripleDES.Key = MD5.GetDigestBytes
            tripleDES.IV = lbtVector
            ' Unlike the byte decrypt, this has no empty-input guard, so a Length of 0 still
            ' yields one 8-byte block of padding.
            Return (tripleDES.CreateEncryptor.TransformFinalBlock(lbtBuffer, Offset, Length))
        Catch ex As System.Security.Cryptography.CryptographicException
            Throw ex
        Catch ex As System.FormatException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            tripleDES.Clear()
            tripleDES = Nothing
        End Try
    End Function
End Class
