''' <summary>
''' Reads and writes rows of the projects table and lists the tickets and time slips linked to a
''' project, each call taking the clsDB it runs on. Create and Save turn a clsProjectInfo into an
''' INSERT or UPDATE and Load rebuilds one from a row, with the DateDue column mapped to the DueDate
''' property in all three. Single-column getters fetch one value by ProjectID, setLeader updates
''' only the leader, and the A and DS functions return name-and-ID lists or row sets windowed
''' through db.Limit. Every query is SQL text with the IDs and values concatenated into it.
''' </summary>
Module modProject
	Friend Function Create(ByVal Project As clsProjectInfo, ByVal db As clsDB) As Integer
		With Project
			' Started, Finished, DueDate and Last_Date all go through db.TimeFormat, while
			' ClientID, TicketID and Leader are inserted as bare numbers; the Values order must
			' follow this column list.
			Dim SQLText As String = "insert into projects (`ClientID`, `TicketID`, `Name`, `Description`, `Started`, "
			SQLText &= "`Finished`, `Leader`, `DateDue`, `Last_User`, `Last_date`)"
			SQLText &= "Values(" & .ClientID & "," _
		 & .TicketID & "," _
		 & modDBHelper.CheckString(.Name, ",") _
		 & modDBHelper.CheckString(.Description, ",") _
		 & db.TimeFormat(.Started) & "," _
		 & db.TimeFormat(.Finished) & "," _
		 & .Leader & "," _
		 & db.TimeFormat(.DueDate) & "," _
		 & modDBHelper.CheckString(.Last_User, ",") _
		 & db.TimeFormat(.Last_Date) _
		 & ")"
            Create = db.ExecuteL(SQLText)
		End With
	End Function
	Friend Function Load(ByVal ID As Integer, ByVal db As clsDB) As clsProjectInfo
		' Follows the same pattern as the location Load: text columns use ToString, and the ID,
		' number and date columns are assigned directly from the row.
		Load = New clsProjectInfo
		With Load
			Dim SQLText As String = "select * from projects where ProjectID = " & ID
			Dim dr As System.Data.DataRow = db.ExecuteDataRow(SQLText)
			.ProjectID = dr("ProjectID")
			.ClientID = dr("ClientID")
			.TicketID = dr("TicketID")
			.Name = dr("Name").ToString
			.Description = dr("Description").ToString
			.Started = dr("Started")
			.Finished = dr("Finished")
			.Leader = dr("Leader")
			' The column is DateDue while the property is DueDate, matching Create and Save.
			.DueDate = dr("DateDue")
			.Last_User = dr("Last_User").ToString
			.Last_Date = dr("Last_Date")
		End With
	End Function
	''' <summary>
	''' Rewrites every column except ProjectID from the object, with ProjectID choosing the row.
	''' </summary>
	Friend Function Save(ByVal Project As clsProjectInfo, ByVal db As clsDB) As Integer
		With Project
			Dim SQLText As String = "update projects SET "
			SQLText &= "`ClientID`=" & .ClientID & ","
			SQLText &= "`TicketID`=" & .TicketID & ","
			SQLText &= "`Name`=" & modDBHelper.CheckString(.Name, ",")
			SQLText &= "`Description`=" & modDBHelper.CheckString(.Description, ",")
			SQLText &= "`Started`=" & db.TimeFormat(.Started) & ","
			SQLText &= "`Finished`=" & db.TimeFormat(.Finished) & ","
			SQLText &= "`Leader`=" & .Leader & ","
			SQLText &= "`DateDue`=" & db.TimeFormat(.DueDate) & ","
			SQLText &= "`Last_Date`=" & db.TimeFormat(.Last_Date) & ","
			' CheckString gets a space instead of a comma as the text after the value, since this
			' is the last assignment and the where clause appended next has no leading space of
			' its own.
			SQLText &= "`Last_User`=" & modDBHelper.CheckString(.Last_User, " ")
			SQLText &= "where `ProjectID` = " & .ProjectID
            Save = db.Execute(SQLText)
		End With
	End Function
	Friend Function getProjectsA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
		' Seperator is inserted as a SQL expression between Name and ProjectID, with entries
		' sorted by Name.
		Dim SqlText As String = "select convert(CONCAT(`Name`," & Seperator & ",`ProjectID`) using latin1) from projects order by `Name`"
		Return db.GetValues(SqlText)
	End Function
	Friend Function getProjectDR(ByVal ProjectID As Integer, ByVal db As clsDB) As System.Data.DataRow
		Dim SQLText As String = "select * from projects where `ProjectID` = " & ProjectID
		Return db.ExecuteDataRow(SQLText)
	End Function
	Friend Function getClientID(ByVal ProjectID As Integer, ByVal db As clsDB) As Integer
		Dim SQLText As String = "select `ClientID` from projects where `ProjectID` = " & ProjectID
		Return CType(db.GetValue(SQLText, "-9999"), Integer)
	End Function
	Friend Function getTicketID(ByVal ProjectID As Integer, ByVal db As clsDB) As Integer
		Dim SQLText As String = "select `TicketID` from projects where `ProjectID` = " & ProjectID
		Return CType(db.GetValue(SQLText, "-9999"), Integer)
	End Function
	Friend Function getLeader(ByVal ProjectID As Integer, ByVal db As clsDB) As Integer
		Dim SqlText As String = "select `Leader` from projects where `ProjectID` = " & ProjectID
		Return CType(db.GetValue(SqlText, "-9999"), Integer)
	End Function
	''' <summary>
	''' Changes only the Leader column, unlike Save, which rewrites them all.
	''' </summary>
	Friend Function setLeader(ByVal ProjectID As Integer, ByVal UserID As Integer, ByVal db As clsDB) As Integer
		Dim SQLText As String = "update projects SET `Leader` = " & UserID & " where `ProjectID` = " & ProjectID
		Return db.Execute(SQLText)
	End Function
	Friend Function getTicketsA(ByVal ProjectID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
		' Tickets are listed by Subject rather than Name, joined to TicketID by the separator and
		' sorted by Subject.
		Dim SqlText As String = "select convert(CONCAT(`Subject`," & Seperator & ",`TicketID`) using latin1) from tickets where `ProjectID` = " & ProjectID & " order by `Subject`"
		Return db.GetValues(SqlText)
	End Function
	Friend Function getTicketsDS(ByVal ProjectID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As System.Data.DataSet
		Dim SqlText As String = "select * from tickets where `ProjectID` = " & ProjectID
		SqlText &= db.Limit(Count, Start)
		Return db.ExecuteDataTable(SqlText)
	End Function
	Friend Function getTimeSlipsA(ByVal ProjectID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
		' Each entry puts Hours and Mins around a colon before the separator and TimeSlipID, e.g.
		' Hours 2, Mins 30 and ID 15 give 2:30, then the separator, then 15; with no ORDER BY, the
		' order is whatever the server returns.
		Dim SQLText As String = "select convert(CONCAT(`Hours`,':',`Mins`," & Seperator & ",`TimeSlipID`) using latin1) from timeslips where `ProjectID` = " & ProjectID
		Return db.GetValues(SQLText)
	End Function
	Friend Function getTimeSlipsDS(ByVal ProjectID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As System.Data.DataSet
		Dim SqlText As String = "select * from timeslips where `ProjectID` = " & ProjectID
		SqlText &= db.Limit(Count, Start)
		Return db.ExecuteDataTable(SqlText)
	End Function
	Friend Function getProjectsDS(ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As System.Data.DataSet
		Dim SqlText As String = "select * from projects"
		SqlText &= db.Limit(Count, Start)
		Return db.ExecuteDataTable(SqlText)
	End Function
	Friend Function getName(ByVal ProjectID As Integer, ByVal db As clsDB) As String
		' Limit 1 keeps the lookup to a single row, and the value from db.GetValue is returned as
		' a String.
		Return db.GetValue("select `Name` from projects where `ProjectID`=" & ProjectID & " Limit 1", "-9999")
	End Function
	Friend Function Count(ByVal db As clsDB) As Integer
		Dim SqlText As String = "select COUNT(*) from projects"
		' The value from db.GetValue is converted to Integer implicitly on return, while the
		' location Count uses an explicit CType.
		Return db.GetValue(SqlText, "-9999")
	End Function
End Module
