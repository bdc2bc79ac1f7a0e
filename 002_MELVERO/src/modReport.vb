Imports MELVEROConnection
Imports MySql.Data.MySqlClient
Module modReport
	''' <summary>
	''' Gets the List of reports from the database.
	''' </summary>
	''' <param name="db">The clsdb to use</param>
	''' <returns>A list of reports (key,display value) (reportid,reportname)</returns>
	Public Function GetReportsA(ByVal db As clsDB, ByVal SearchName As String, ByVal Seperator As String, ByVal Count As Integer, ByVal Start As Integer) As ArrayList
		Dim SQLText As String
        SQLText = "Select CONVERT(CONCAT(`ReportID`,'" & MySqlHelper.EscapeString(If(Seperator, "")) & "',`Name`) using UTF8) from reports "
		If SearchName <> "" Then
			SQLText &= "where name like '%" & MySqlHelper.EscapeString(SearchName) & "%' "
		End If
		SQLText &= " order by Name "
		SQLText &= db.Limit(Count, Start)
		Return db.GetValues(SQLText)
	End Function
	''' <summary>
	''' Sends a report to an email address via the quick script
	''' </summary>
	''' <param name="db">The APIDatabase class you would like to use</param>
	''' <param name="ReportName">The name of the report you would like to send</param>
	''' <param name="EmailTo">The email address you would like to the report sent to</param>
	Public Function SendReportToEmail(ByVal db As clsDB, ByVal ClientID As Integer, ByVal ReportName As String, ByVal EmailTo As String) As Boolean
		Dim RetVal As Boolean = False
		Try
			Dim ScriptID As String = db.GetValue("Select scriptid from lt_scripts where ScriptName = 'Run Report From Phone'", "-9999")
			If CType(ScriptID, Integer) < 1 Then
				Dim packScript As New clsPackedScript
				Dim ScriptGUID As String = db.GetValue("SELECT CONVERT(UUID() USING utf8)", "-9999")
				packScript.InitializeScriptDataSet()
                packScript.ScriptName = "Run Report From Phone"
                packScript.ScriptNotes = "This is a script meant for the phone application. A quick easy way to send a report to a select email address. Parameters will be reportname, emailTo."

                packScript.AddScriptStep(1, 1, "", "", "", "", "", 0, 0, 0, 0)
                packScript.AddScriptStep(2, 93, "@reportname@", "@emailto@", "", "Your Report Request", "Attached is the requested report produced by Evvalin.", 0, 0, 0, 0)
                packScript.AddScriptStep(2, 29, "Ran report", "", "", "", "", 1, 0, 0, 0)

				packScript.ModifyScriptGuid(ScriptGUID)
				Dim SQLText As String = packScript.BuildLtScriptsInsertStatement
				Dim newScriptID As Integer
				newScriptID = db.ExecuteL(SQLText)
				If newScriptID < 1 Then
					Return False
				End If
				ScriptID = db.GetValue("Select scriptid from lt_scripts where ScriptName = 'Run Report From Phone'", "-9999")
			End If
			If CType(ScriptID, Integer) > 0 Then
                RetVal = modScript.RunScript(db, ScriptID, Now(), 0, 0, ClientID, 0, True, "reportname=" & ReportName & "|emailto=" & EmailTo & "|")
			End If
		Catch ex As Exception

		End Try
		Return RetVal
	End Function
End Module
