Option Explicit On
Option Strict On
Imports System
Imports System.Data
Module modAPI
    ''' <summary>
    ''' clsUser.getUsersA checks this before listing users, so it has to be assigned before that
    ''' method is called.
    ''' </summary>
    Public G_Perm As clsPermissions 'The current session permissions
#Region "Data"
    ''' <summary>
    ''' Builds select Fields from Table, adds Extra after a space when given, and always ends with
    ''' limit 1. For example, getDR(db, "Name", "clients", "where ClientID = 5") runs select Name
    ''' from clients where ClientID = 5 limit 1.
    ''' </summary>
    Friend Function getDR(ByVal db As clsDB, ByVal Fields As String, ByVal Table As String, Optional ByVal Extra As String = "") As DataRow
        Dim sql As String = "select " & Fields & " from " & Table
        If Extra.Length > 0 Then sql &= " " & Extra
        sql &= " limit 1"
        Return db.ExecuteDataRow(sql)
    End Function
    ''' <summary>
    ''' Assembled the same way as getDR, but the row cap is whatever db.Limit returns for Count and
    ''' Start, and the result is a DataSet rather than one row.
    ''' </summary>
    Friend Function getDS(ByVal db As clsDB, ByVal Fields As String, ByVal Table As String, Optional ByVal Extra As String = "", Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select " & Fields & " from " & Table
        If Extra.Length > 0 Then sql &= " " & Extra
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function
    Friend Function getComputerValue(ByVal db As clsDB, ByVal Field As String, ByVal ID As Integer) As String
        ' The ID goes in as a quoted literal, so ID 12 gives `ComputerID` = '12', and an empty
        ' string is passed to GetValue with the query. The client, location, contact and project
        ' lookups below follow this pattern with their own table and key column.
        Dim sql As String = "select " & Field & " from computers where `ComputerID` = '" & CStr(ID) & "' limit 1"
        Return db.GetValue(sql, "")
    End Function
    Friend Function getComputerValues(ByVal db As clsDB, ByVal Field As String, Optional ByVal Extra As String = "") As ArrayList
        ' Extra follows the literal's trailing space directly, so it must carry its own where or
        ' order keyword; left empty, Field is read from every computer row. The other Values
        ' functions in this module work the same way.
        Dim sql As String = "select " & Field & " from computers " & Extra
        Return db.GetValues(sql)
    End Function
    Friend Function getClientValue(ByVal db As clsDB, ByVal Field As String, ByVal ID As Integer) As String
        Dim sql As String = "select " & Field & " from clients where `ClientID` = '" & CStr(ID) & "' limit 1"
        Return db.GetValue(sql, "")
    End Function
    Friend Function getClientValues(ByVal db As clsDB, ByVal Field As String, Optional ByVal Extra As String = "") As ArrayList
        Dim sql As String = "select " & Field & " from clients " & Extra
        Return db.GetValues(sql)
    End Function
    Friend Function getLocationValue(ByVal db As clsDB, ByVal Field As String, ByVal ID As Integer) As String
        Dim sql As String = "select " & Field & " from locations where `LocationID` = '" & CStr(ID) & "' limit 1"
        Return db.GetValue(sql, "")
    End Function
    Friend Function getLocationValues(ByVal db As clsDB, ByVal Field As String, Optional ByVal Extra As String = "") As ArrayList
        Dim sql As String = "select " & Field & " from locations " & Extra
        Return db.GetValues(sql)
    End Function
    Friend Function getContactValue(ByVal db As clsDB, ByVal Field As String, ByVal ID As Integer) As String
        Dim sql As String = "select " & Field & " from contacts where `ContactID` = '" & CStr(ID) & "' limit 1"
        Return db.GetValue(sql, "")
    End Function
    Friend Function getContactValues(ByVal db As clsDB, ByVal Field As String, Optional ByVal Extra As String = "") As ArrayList
        Dim sql As String = "select " & Field & " from contacts " & Extra
        Return db.GetValues(sql)
    End Function
    Friend Function getProjectValue(ByVal db As clsDB, ByVal Field As String, ByVal ID As Integer) As String
        Dim sql As String = "select " & Field & " from projects where `ProjectID` = '" & CStr(ID) & "' limit 1"
        Return db.GetValue(sql, "")
    End Function
    Friend Function getProjectValues(ByVal db As clsDB, ByVal Field As String, Optional ByVal Extra As String = "") As ArrayList
        Dim sql As String = "select " & Field & " from projects " & Extra
        Return db.GetValues(sql)
    End Function
#End Region
End Module
