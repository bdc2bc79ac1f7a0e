''' <summary>
''' Reads and writes rows of the locations table and lists the computers, network devices, passwords
''' and scheduled commands tied to one location, each function running on the clsDB passed to it.
''' Create and Save build an INSERT or UPDATE from a clsLocationInfo, and Load fills a new
''' clsLocationInfo from one row, so all three must agree on how columns map to properties, such as
''' Zip to Zipcode. The functions ending in A return text entries that join a name and an ID with a
''' SQL separator expression, while those ending in DS return whole rows with an optional window
''' from db.Limit. Most queries are SQL text with IDs and values concatenated in, and no state is
''' kept between calls.
''' </summary>
Module modLocation
	Friend Function Create(ByVal Location As clsLocationInfo, ByVal db As clsDB) As Integer
		With Location
			' The column list and the Values list below are matched by position, so a new column
			' needs its value at the same place; integer fields go in bare, text goes through
			' CheckString with a trailing comma, and the date goes through db.TimeFormat.
			Dim SQLText As String = "insert into locations (`ClientID`, `Name`, `Address`, "
			SQLText &= "`City`, `State`, `Zip`, `Phone`, `Fax`, `ContactID`, `Comments`, `Schedule`, `Router`, `RouterPort`, `Last_Date`, `Last_User`, `Data1`, `Data2`, `Country`, `PasswordID`) "
            ' PasswordID comes last with no separator after it, because the closing parenthesis
            ' follows directly.
            SQLText &= "Values(" & .ClientID & "," _
             & modDBHelper.CheckString(.Name, ",") _
             & modDBHelper.CheckString(.Address, ",") _
             & modDBHelper.CheckString(.City, ",") _
             & modDBHelper.CheckString(.State, ",") _
             & modDBHelper.CheckString(.Zipcode, ",") _
             & modDBHelper.CheckString(.Phone, ",") _
             & modDBHelper.CheckString(.Fax, ",") _
             & .ContactID & "," _
             & modDBHelper.CheckString(.Comments, ",") _
             & .Schedule & "," _
             & modDBHelper.CheckString(.Router, ",") _
             & .RouterPort & "," _
             & db.TimeFormat(.Last_Date) & "," _
             & modDBHelper.CheckString(.Last_User, ",") _
             & .Data1 & "," _
             & .Data2 & "," _
             & modDBHelper.CheckString(.Country, ",") _
             & .PasswordID _
             & ")"
			Create = db.ExecuteL(SQLText)
		End With
	End Function
	''' <summary>
	''' Looks up the row by LocationID and copies each column onto a new clsLocationInfo; text
	''' columns use ToString, so a NULL there becomes an empty string, while the ID, number and date
	''' columns are assigned straight from the row value through implicit conversion.
	''' </summary>
	Friend Function Load(ByVal ID As Integer, ByVal db As clsDB) As clsLocationInfo
		Dim SQLText As String = "select * from locations where LocationID = " & ID
		Load = New clsLocationInfo
		Dim dr As System.Data.DataRow = db.ExecuteDataRow(SQLText)
		With Load
			.LocationID = dr("LocationID")
            .ContactID = dr("ContactID")
            .ClientID = dr("ClientID")
            .Data1 = dr("Data1")
            .Data2 = dr("Data2")
            .Schedule = dr("Schedule")
            .PasswordID = dr("PasswordID")
            .RouterPort = dr("RouterPort")
			.Router = dr("Router").ToString
			.Name = dr("Name").ToString
			.Address = dr("Address").ToString
			.City = dr("City").ToString
			.State = dr("State").ToString
            ' The column is Zip while the property is Zipcode, the same mapping that Create and
            ' Save use.
            .Zipcode = dr("Zip").ToString
            .Country = dr("Country").ToString
			.Phone = dr("Phone").ToString
			.Fax = dr("Fax").ToString
			.Comments = dr("Comments").ToString
			.Last_User = dr("Last_User").ToString
			.Last_Date = dr("Last_Date")
		End With
	End Function
	''' <summary>
	''' Overwrites every column except LocationID from the object, and LocationID selects the row,
	''' so any field left stale in the clsLocationInfo is written back as it is.
	''' </summary>
	Friend Function Save(ByVal Location As clsLocationInfo, ByVal db As clsDB) As Integer
		With Location
			Dim SqlText As String = "update locations SET "
			SqlText &= "`ClientID`=" & .ClientID & ","
            SqlText &= "`Name`=" & modDBHelper.CheckString(.Name, ",")
			SqlText &= "`Address`=" & modDBHelper.CheckString(.Address, ",")
			SqlText &= "`City`=" & modDBHelper.CheckString(.City, ",")
			SqlText &= "`State`=" & modDBHelper.CheckString(.State, ",")
			SqlText &= "`Zip`=" & modDBHelper.CheckString(.Zipcode, ",")
			SqlText &= "`Phone`=" & modDBHelper.CheckString(.Phone, ",")
			SqlText &= "`Fax`=" & modDBHelper.CheckString(.Fax, ",")
            SqlText &= "`Country`=" & modDBHelper.CheckString(.Country, ",")
			SqlText &= "`ContactID`=" & .ContactID & ","
			SqlText &= "`Comments`=" & modDBHelper.CheckString(.Comments, ",")
			SqlText &= "`Schedule`=" & .Schedule & ","
			SqlText &= "`Router`=" & modDBHelper.CheckString(.Router, ",")
			SqlText &= "`RouterPort`=" & .RouterPort & ","
			SqlText &= "`Last_Date`=" & db.TimeFormat(.Last_Date) & ","
			SqlText &= "`Last_User`=" & modDBHelper.CheckString(.Last_User, ",")
			SqlText &= "`Data1`=" & .Data1 & ","
            SqlText &= "`Data2`=" & .Data2 & ","
            ' PasswordID is the last assignment and has no comma, so the where clause appended
            ' next begins with its own space.
            SqlText &= "`PasswordID`=" & .PasswordID
			SqlText &= " where LocationID=" & .LocationID
			Save = db.Execute(SqlText)
		End With
	End Function
	''' <summary>
	''' Seperator is pasted into the SQL as an expression, not as quoted text; the default CHAR(0)
	''' puts a zero character between name and ID, so a caller wanting a visible mark must quote it,
	''' e.g. passing '|' gives entries like Main Office|12, sorted by Name.
	''' </summary>
	Friend Function getLocationsA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
		Dim SqlText As String = "select convert(CONCAT(`Name`," & Seperator & ", `LocationID`) using latin1) from locations  order by `Name`"
		Return db.GetValues(SqlText)
	End Function
	''' <summary>
	''' Count and Start are handed to db.Limit, and its text is appended after the whole-table
	''' select.
	''' </summary>
	Friend Function getLocationsDS(ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As System.Data.DataSet
		Dim SqlText As String = "select * from locations"
		SqlText &= db.Limit(Count, Start)
		Return db.ExecuteDataTable(SqlText)
	End Function
	Friend Function getLocationDR(ByVal LocationID As Integer, ByVal db As clsDB) As System.Data.DataRow
		Dim SqlText As String = "select * from `locations` where `LocationID` = " & LocationID
		Return db.ExecuteDataRow(SqlText)
	End Function
	Friend Function getClientID(ByVal LocationID As Integer, ByVal db As clsDB) As Integer
		Dim SqlText As String = "select `ClientID` from locations where `LocationID` =" & LocationID
		Return CType(db.GetValue(SqlText, "-9999"), Integer)
	End Function
	Friend Function getContactID(ByVal LocationID As Integer, ByVal db As clsDB) As Integer
		Dim SQLText As String = "select `ContactID` from locations where `LocationID`=" & LocationID
		Return CType(db.GetValue(SQLText, "-9999"), Integer)
	End Function
	''' <summary>
	''' Uses the same name, separator and ID format as getLocationsA, restricted to computers whose
	''' LocationID matches and sorted by Name.
	''' </summary>
	Friend Function getComputersA(ByVal LocationID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
		Dim SQLText As String = "select convert(CONCAT(`Name`," & Seperator & ",`ComputerID`) using latin1) from computers where `LocationID`=" & LocationID & " order by `Name`"
		Return db.GetValues(SQLText)
	End Function
	Friend Function getComputersDS(ByVal LocationID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As System.Data.DataSet
		Dim SQLText As String = "select * from computers where `LocationID` = " & LocationID
		SQLText &= db.Limit(Count, Start)
		Return db.ExecuteDataTable(SQLText)
	End Function
	''' <summary>
	''' Delegates to modAPI.getLocationValue with the column name Name instead of building its own
	''' query.
	''' </summary>
	Friend Function getName(ByVal LocationID As Integer, ByVal db As clsDB) As String
		Return modAPI.getLocationValue(db, "Name", LocationID)
	End Function
	''' <summary>
	''' Uses the same name, separator and ID format, here for network devices of one location keyed
	''' by DeviceID.
	''' </summary>
	Friend Function getNetworkDevicesA(ByVal LocationID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
		Dim SQLText As String = "select convert(CONCAT(`Name`," & Seperator & ",`DeviceID`) using latin1) from networkdevices where `LocationID`=" & LocationID & " order by `Name`"
		Return db.GetValues(SQLText)
	End Function
	Friend Function getNetworkDevicesDS(ByVal LocationID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As System.Data.DataSet
		Dim SQLText As String = "SELECT * FROM networkdevices WHERE `LocationID` = " & LocationID
		SQLText &= db.Limit(Count, Start)
		Return db.ExecuteDataTable(SQLText)
	End Function
    Friend Function getPasswordsA(ByVal LocationID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
        ' The AES_DECRYPT key is the SHA of text built from the location's client ID, which a
        ' separate getClientID query fetches first; in VB + binds tighter than &, so the ID is
        ' raised by one as a number before it is joined after the leading space inside the quotes.
        Dim SQLText As String = "select convert(CONCAT(AES_DECRYPT(Password, SHA(' " & getClientID(LocationID, db) + 1 & "')),"
        ' Each decrypted password is joined to its PasswordID by the separator and converted to
        ' latin1, so entries follow the same two-part format as the other list functions.
        SQLText &= Seperator & ",`PasswordID`) using latin1) as 'Password' from passwords "
        SQLText &= "where `LocationID`=" & LocationID
        Return db.GetValues(SQLText)
    End Function
    Friend Function getPasswordsDS(ByVal LocationID As Integer, ByVal db As clsDB) As System.Data.DataSet
        Dim SQLText As String
        ' Uses the same key expression as getPasswordsA but converts the decrypted value with UTF8
        ' and returns named columns instead of select *.
        SQLText = "select PasswordID, Title, UserName, URL, CONVERT(AES_DECRYPT(Password, SHA(' " & getClientID(LocationID, db) + 1 & "')) USING UTF8) as 'Password', Notes, ExpireDate, Last_User, Last_Date, LocationID From Passwords where LocationID= " & LocationID
        Return db.ExecuteDataTable(SQLText)
    End Function
	Friend Function getScheduledCommandsA(ByVal LocationID As Integer, ByVal db As clsDB) As System.Collections.ArrayList
		' Returns only the scheduleID values, with no name or separator.
		Dim SQLText As String = "select `scheduleID` from scheduledcommands where `LocationID`=" & LocationID
		Return db.GetValues(SQLText)
	End Function
	Friend Function getScheduledCommandsDS(ByVal LocationID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As System.Data.DataSet
		Dim SqlText As String = "select * from scheduledcommands where `LocationID` = " & LocationID
		SqlText &= db.Limit(Count, Start)
		Return db.ExecuteDataTable(SqlText)
	End Function
	''' <summary>
	''' The COUNT(*) result from db.GetValue is cast to Integer with CType, and "-9999" is passed as
	''' GetValue's second argument.
	''' </summary>
	Friend Function Count(ByVal db As clsDB) As Integer
		Return CType(db.GetValue("select COUNT(*) from locations", "-9999"), Integer)
	End Function
    ''' <summary>
    ''' Reads from the view v_ExtraDataLocations rather than a table, filtered on its LocationId
    ''' column.
    ''' </summary>
    Friend Function getLocationExtraData(ByVal LocationId As Integer, ByVal db As clsDB) As System.Data.DataSet
        Dim SQLText As String = "select * From v_ExtraDataLocations where `LocationId` = " & LocationId.ToString
        Return db.ExecuteDataTable(SQLText)
    End Function
End Module
