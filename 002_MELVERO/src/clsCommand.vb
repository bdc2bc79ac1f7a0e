' Returns the RemoteCommandIDs enumeration member names, ordered by value, each followed by a
' separator that defaults to the null character Chr(0).
Imports System.Collections

Public Class clsCommand

    Private m_objDB As clsDB

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    Function getCommandsA(Optional ByVal seperator As String = Chr(0)) As ArrayList

        Dim ArList As New ArrayList
        Dim name As String
        For Each name In [Enum].GetNames(GetType(modEnums.RemoteCommandIDs))
            ArList.Add(name + seperator)
        Next
        Return ArList

    End Function

End Class
