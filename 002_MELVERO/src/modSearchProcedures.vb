' Runs paged keyword searches for eight kinds of record, each through a stored procedure of
' matching name. Every function builds the same CALL text with four arguments: the search string,
' the page, the page size and the current user's ID, read from the shared G_Perm object. It then
' hands the text to the caller's clsDB and returns the resulting DataSet unchanged.
Imports System.Data
Imports MySql.Data.MySqlClient
Imports MySql.Data
Module modSearchProcedures

	Friend Function ClientSimpleSearch(ByVal Search As String, ByVal db As clsDB, ByVal Page As Integer, ByVal PageSize As Integer) As DataSet
		Dim sql As String
		' A Nothing search becomes an empty string before escaping, so the quoted literal is
		' always well formed. Page and PageSize are joined as bare integers, unchecked. For
		' example, "abc", page 2, size 50 and user 7 give call
		' sp_ClientSimpleSearch('abc',2,50,7).
		sql = "call sp_ClientSimpleSearch('" & MySqlHelper.EscapeString(If(Search, "")) & "'," & Page & "," & PageSize & "," & G_Perm.UserID & ")"
		Return db.ExecuteDataTable(sql)
	End Function

	Friend Function ComputerSimpleSearch(ByVal Search As String, ByVal db As clsDB, ByVal Page As Integer, ByVal PageSize As Integer) As DataSet
		Dim sql As String
		' Same argument order as the client search; any stored procedure must accept exactly these
		' four parameters.
		sql = "call sp_ComputerSimpleSearch('" & MySqlHelper.EscapeString(If(Search, "")) & "'," & Page & "," & PageSize & "," & G_Perm.UserID & ")"
		Return db.ExecuteDataTable(sql)
	End Function

	Friend Function ContactSimpleSearch(ByVal Search As String, ByVal db As clsDB, ByVal Page As Integer, ByVal PageSize As Integer) As DataSet
		Dim sql As String
		sql = "call sp_ContactSimpleSearch('" & MySqlHelper.EscapeString(If(Search, "")) & "'," & Page & "," & PageSize & "," & G_Perm.UserID & ")"
		Return db.ExecuteDataTable(sql)
	End Function

	Friend Function LocationSimpleSearch(ByVal Search As String, ByVal db As clsDB, ByVal Page As Integer, ByVal PageSize As Integer) As DataSet
		Dim sql As String
		sql = "call sp_LocationSimpleSearch('" & MySqlHelper.EscapeString(If(Search, "")) & "'," & Page & "," & PageSize & "," & G_Perm.UserID & ")"
		Return db.ExecuteDataTable(sql)
	End Function

	Friend Function NetworkDeviceSimpleSearch(ByVal Search As String, ByVal db As clsDB, ByVal Page As Integer, ByVal PageSize As Integer) As DataSet
		Dim sql As String
		' G_Perm.UserID is read at call time, so it must be set before any search runs.
		sql = "call sp_NetworkDeviceSimpleSearch('" & MySqlHelper.EscapeString(If(Search, "")) & "'," & Page & "," & PageSize & "," & G_Perm.UserID & ")"
		Return db.ExecuteDataTable(sql)
	End Function

	Friend Function PasswordSimpleSearch(ByVal Search As String, ByVal db As clsDB, ByVal Page As Integer, ByVal PageSize As Integer) As DataSet
		Dim sql As String
		sql = "call sp_PasswordSimpleSearch('" & MySqlHelper.EscapeString(If(Search, "")) & "'," & Page & "," & PageSize & "," & G_Perm.UserID & ")"
		Return db.ExecuteDataTable(sql)
	End Function

	Friend Function ProductkeySimpleSearch(ByVal Search As String, ByVal db As clsDB, ByVal Page As Integer, ByVal PageSize As Integer) As DataSet
		Dim sql As String
		sql = "call sp_ProductkeySimpleSearch('" & MySqlHelper.EscapeString(If(Search, "")) & "'," & Page & "," & PageSize & "," & G_Perm.UserID & ")"
		Return db.ExecuteDataTable(sql)
	End Function

	Friend Function TicketSimpleSearch(ByVal Search As String, ByVal db As clsDB, ByVal Page As Integer, ByVal PageSize As Integer) As DataSet
		Dim sql As String
		' Results come back in whatever shape the procedure selects.
		sql = "call sp_TicketSimpleSearch('" & MySqlHelper.EscapeString(If(Search, "")) & "'," & Page & "," & PageSize & "," & G_Perm.UserID & ")"
		Return db.ExecuteDataTable(sql)
	End Function

End Module
