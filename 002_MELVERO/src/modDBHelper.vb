Option Strict Off
Option Explicit On
Module modDBHelper
    '   0       The NUL (null) byte (ASCII code 0, also represented as “\0” (a zero-valued byte))
    '   \       An ASCII backslash (“\”)
    '   '       The ASCII single quotation mark (“'”).
    '   \n      The ASCII linefeed (“\n”)
    '   \r      The ASCII carriage return (“\r”)
    '   \t      The ASCII horizontal tab (“\t”)
    '   \Z      ASCII 26 (Control+Z)

    Friend Function CheckBytes(ByVal bytes() As Byte, Optional ByVal endchar As String = "") As String
        ' Decodes with code page 437, which maps each byte to one character, then escapes
        ' backslash, NUL and both quote marks. Unlike CheckString, it leaves control characters
        ' such as line feeds as they are.
        Dim temp As String = System.Text.Encoding.GetEncoding(437).GetString(bytes)
        ' Backslashes must be doubled first. Done later, the step would also double the
        ' backslashes that the other replacements add, turning O'Neil into O\\'Neil instead of
        ' O\'Neil.
        temp = temp.Replace("\", "\\")
        temp = temp.Replace(Chr(0), "\0")
        temp = temp.Replace("'", "\'")
        temp = temp.Replace("""", "\""")

        If endchar = "" Then
            Return temp
        Else
            Return "'" & temp & "'" & endchar
        End If
    End Function
    Friend Function CheckString(ByVal data As String, Optional ByVal endchar As String = "") As String
        ' A Nothing input becomes the text ERR instead of throwing on the Replace calls below.
        If IsNothing(data) Then data = "ERR"

        data = data.Replace("\", "\\")
        data = data.Replace(Chr(0), "\0")
        data = data.Replace("'", "\'")
        data = data.Replace("""", "\""")
        data = data.Replace(Chr(26), "\Z")
        data = data.Replace(Chr(8), "\b")
        data = data.Replace(Chr(10), "\n")
        data = data.Replace(Chr(13), "\r")
        data = data.Replace(Chr(9), "\t")
        ' Curly quotes, backticks and the character codes listed below are all stored as an
        ' escaped straight single quote.
        data = data.Replace("’", "\'")
        data = data.Replace("`", "\'")
        data = data.Replace(Chr(150), "\'")
        data = data.Replace(Chr(147), "\'")
        data = data.Replace(Chr(148), "\'")
        data = data.Replace(Chr(146), "\'")
        data = data.Replace(Chr(145), "\'")
        ' With no endchar the escaped text comes back bare, for use inside a quoted pattern as in
        ' GetGroups. Otherwise it is quoted and the endchar is appended.
        If endchar = "" Then
            Return data
        Else
            Return "'" & data & "'" & endchar
        End If

    End Function

    Friend Function TimeFormat(ByVal Time As String) As String
        Try
            Return "'" & Format(CType(Time, DateTime), "yyyy-MM-dd HH:mm:ss") & "'"
        Catch ex As Exception
            Return TimeFormat(Now)

        End Try
    End Function
    Friend Function TimeFormat(ByVal Time As DateTime) As String
        Return "'" & Format(Time, "yyyy-MM-dd HH:mm:ss") & "'"
    End Function

End Module
