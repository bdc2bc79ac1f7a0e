Option Strict On
Option Explicit On
Imports MySql.Data
Imports MySql.Data.MySqlClient
Module modGroups

#Region " GROUPS "
    ''' <summary>
    ''' A GroupID above zero selects that group alone, and SearchName is then ignored. Otherwise a
    ''' nonempty SearchName adds a LIKE match. The access-group clause always closes the WHERE,
    ''' which is why each earlier part ends in AND.
    ''' </summary>
    Friend Function GetGroups(ByVal db As clsDB, _
                        Optional ByVal GroupID As Integer = 0, _
                        Optional ByVal SearchName As String = "", _
                        Optional ByVal Start As Integer = 0, _
                        Optional ByVal Count As Integer = 0) As DataSet

        Dim sql As String = "Select GroupID, Name, FullName from MasterGroups WHERE "
        If GroupID > 0 Then
            sql &= " Groupid = " & GroupID & " AND "
        Else
            If SearchName <> "" Then
                sql &= " Name like '%" & CheckString(SearchName) & "%' AND"
            End If
        End If

        ' Trim drops leading and trailing commas, so an AccessGroups list of ,3,7, becomes 3,7.
        sql &= " GroupID in (" & G_Perm.AccessGroups.Trim(","c) & ") order by Name, fullname "
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function
#End Region

End Module
