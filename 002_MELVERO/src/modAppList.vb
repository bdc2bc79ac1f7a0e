Option Explicit On
Option Strict On
Imports System.Data
Imports System.Collections
Imports Microsoft.VisualBasic
Module modAppList

#Region "WhiteList"
    Friend Function WhiteList_Add(ByVal Value As String, ByVal db As clsDB) As Integer
        ' The closing parenthesis is handed to CheckString as its trailing text, so the quoted
        ' value and the end of the VALUES list come back as one piece. The Integer result is
        ' whatever db.ExecuteL returns.
        Dim sql As String = "insert into applicationwhitelist (`Name`) Values(" & modDBHelper.CheckString(Value, ")")
        Return db.ExecuteL(sql)
    End Function
    Friend Function WhiteList_Remove(ByVal ID As Integer, ByVal db As clsDB) As Integer
        ' Deletes by numeric ID; an ID with no matching row deletes nothing.
        Dim sql As String = "delete from applicationwhitelist where `ID` = " & CStr(ID)
        Return db.Execute(sql)
    End Function
    Public Function WhiteList_Save(ByVal ID As Integer, ByVal Value As String, ByVal db As clsDB) As Integer
        ' CheckString's trailing space separates the quoted name from the where keyword that
        ' follows; without it the two would run together in the statement.
        Dim sql As String = "update applicationwhitelist " & _
                 "SET " & _
                 "`Name` = " & CheckString(Value, " ") & _
                 "where `ID` = " & CStr(ID)
        Return db.Execute(sql)
    End Function
#End Region
#Region "BlackList"
    Friend Function BlackList_Add(ByVal Value As String, ByVal db As clsDB) As Integer
        ' Same construction as WhiteList_Add, aimed at applicationblacklist.
        Dim sql As String = "insert into applicationblacklist (`Name`) Values(" & modDBHelper.CheckString(Value, ")")
        Return db.ExecuteL(sql)
    End Function
    Friend Function BlackList_Remove(ByVal ID As Integer, ByVal db As clsDB) As Integer
        Dim sql As String = "delete from applicationblacklist where `ID` = " & CStr(ID)
        Return db.Execute(sql)
    End Function
    Public Function BlackList_Save(ByVal ID As Integer, ByVal Value As String, ByVal db As clsDB) As Integer
        Dim sql As String = "update applicationblacklist " & _
                 "SET " & _
                 "`Name` = " & CheckString(Value, " ") & _
                 "where `ID` = " & CStr(ID)
        Return db.Execute(sql)
    End Function
#End Region
#Region "Getting White/BlackLists & counts"
    Friend Function WhiteListA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' Each element is Name, separator, ID, converted to latin1. Seperator is an SQL
        ' expression, so the default CHAR(0) inserts a NUL byte. BlackListA builds the same shape
        ' from the black list.
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ",`ID`) using latin1) from applicationwhitelist"
        Return db.GetValues(sql)
    End Function
    Friend Function BlackListA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ",`ID`) using latin1) from applicationblacklist"
        Return db.GetValues(sql)
    End Function
    Friend Function WhiteListDS(ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from applicationwhitelist"
        ' Paging comes from db.Limit(Count, Start). The query has no order clause, so row order is
        ' left to the database.
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function
    Friend Function BlackListDS(ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from applicationblacklist"
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function
    Friend Function WhiteList_Count(ByVal db As clsDB) As Integer
        Dim sql As String = "select COUNT(*) from applicationwhitelist"
        ' CInt converts the GetValue result, so COUNT(*) text such as "14" becomes 14. "-9999" is
        ' passed to GetValue along with the query.
        Return CInt(db.GetValue(sql, "-9999"))
    End Function
    Friend Function BlackList_Count(ByVal db As clsDB) As Integer
        Dim sql As String = "select COUNT(*) from applicationblacklist"
        Return CInt(db.GetValue(sql, "-9999"))
    End Function
#End Region
End Module
