Option Strict On
Option Explicit On
Imports MySql.Data
Imports MySql.Data.MySqlClient
Module modContact

    ''' <summary>
    ''' Builds one INSERT statement by concatenation and returns whatever db.ExecuteL yields for it.
    ''' The value list must stay in the same order as the 22 column names above it, and ContactID is
    ''' not among them. Numeric fields go in bare. Each text field goes through CheckString with an
    ''' endchar, which escapes the text, wraps it in single quotes and appends that endchar; for
    ''' example a FirstName of O'Neil becomes 'O\'Neil', with the comma after it.
    ''' </summary>
    Friend Function Create(ByVal Contact As clsContactInfo, ByVal db As clsDB) As Integer
        Dim SQL As String
        With Contact
            SQL = "insert into contacts (`LocationID`, `ClientID`, `Firstname`, `LastName`, `Address1`, `Address2`, "
            SQL &= "`City`, `State`, `Zip`, `Phone`, `Cell`, `Fax`, `Pager`, `Email`, `MSN`, `AIM`, `ICQ`, `NetBiosName`, `Last_Date`, `Last_User`, `ExternalID`, `GUID`) "
            SQL &= "Values("
            SQL &= .LocationID & ","
            SQL &= .ClientID & ","
            SQL &= CheckString(.FirstName, ",")
            SQL &= CheckString(.LastName, ",")
            SQL &= CheckString(.Address1, ",")
            SQL &= CheckString(.Address2, ",")
            SQL &= CheckString(.City, ",")
            SQL &= CheckString(.State, ",")
            SQL &= CheckString(.Zipcode, ",")
            SQL &= CheckString(.Phone, ",")
            SQL &= CheckString(.Cell, ",")
            SQL &= CheckString(.Fax, ",")
            SQL &= CheckString(.Pager, ",")
            SQL &= CheckString(.Email, ",")
            SQL &= CheckString(.MSN, ",")
            SQL &= CheckString(.AIM, ",")
            SQL &= CheckString(.ICQ, ",")
            SQL &= CheckString(.NetBiosName, ",")
            ' The date goes through db.TimeFormat instead of CheckString, so the separating comma
            ' is added by hand here, as it is for the numeric fields.
            SQL &= db.TimeFormat(.Last_Date) & ","
            SQL &= CheckString(.Last_User, ",")
            SQL &= .ExternalID & ","
            ' The last value uses ") " as its endchar, which closes the Values( list instead of
            ' adding another comma.
            SQL &= CheckString(.GUID, ") ")
        End With
        Return db.ExecuteL(SQL)
    End Function

    ''' <summary>
    ''' Selects which column Load matches its ID argument against.
    ''' </summary>
    Friend Enum Loadby
        ID
        ExternalID
        GUID
    End Enum

    ''' <summary>
    ''' Reads one contact row into a new clsContactInfo. ID arrives as a string for all three
    ''' lookups. For ID and ExternalID it is converted with CInt, so non-numeric text throws before
    ''' any query runs; for GUID it is escaped and quoted instead. The numeric columns use CInt and
    ''' Last_Date uses CDate, so a NULL in any of them makes the conversion throw. Text columns turn
    ''' NULL into an empty string through ToString.
    ''' </summary>
    Friend Function Load(ByVal ID As String, ByVal Type As Loadby, ByVal db As clsDB) As clsContactInfo
        Dim SQL As String = ""
        Select Case Type
            Case Loadby.ID
                SQL = "select * from contacts where ContactID = " & CInt(ID)
            Case Loadby.ExternalID
                SQL = "select * from contacts where ExternalID = " & CInt(ID)
            Case Loadby.GUID
                ' A single space as endchar makes CheckString return the GUID quoted with a
                ' trailing space, which ends the statement.
                SQL = "select * from contacts where GUID = " & CheckString(ID, " ")
        End Select
        Dim contact As New clsContactInfo
        Dim dr As DataRow = db.ExecuteDataRow(SQL)
        With contact
            .ContactID = CInt(dr.Item("ContactID"))
            .LocationID = CInt(dr.Item("LocationID"))
            .ClientID = CInt(dr.Item("ClientID"))
            .ExternalID = CInt(dr.Item("ExternalID"))
            .GUID = dr.Item("GUID").ToString
            .FirstName = dr.Item("Firstname").ToString
            .LastName = dr.Item("LastName").ToString
            .Address1 = dr.Item("Address1").ToString
            .Address2 = dr.Item("Address2").ToString
            .City = dr.Item("City").ToString
            .State = dr.Item("State").ToString
            ' The database column is Zip while the property is Zipcode, and Create and Save map
            ' them the same way.
            .Zipcode = dr.Item("Zip").ToString
            .Phone = dr.Item("Phone").ToString
            .Cell = dr.Item("Cell").ToString
            .Fax = dr.Item("Fax").ToString
            .Pager = dr.Item("Pager").ToString
            .Email = dr.Item("Email").ToString
            .MSN = dr.Item("MSN").ToString
            .AIM = dr.Item("AIM").ToString
            .ICQ = dr.Item("ICQ").ToString
            .NetBiosName = dr.Item("NetBiosName").ToString
            .Last_User = dr.Item("Last_User").ToString
            .Last_Date = CDate(dr.Item("Last_Date"))

        End With
        Return contact
    End Function
    ''' <summary>
    ''' Writes every column back with one UPDATE and returns whatever db.Execute yields. ContactID
    ''' only selects the row and is never written. The assignments follow the same order and
    ''' escaping as Create, so a column added to one should also be added to the other and to Load.
    ''' </summary>
    Friend Function Save(ByVal Contact As clsContactInfo, ByVal db As clsDB) As Integer
        Dim SQL As String
        With Contact
            SQL = "update contacts SET "
            SQL &= "`LocationID`=" & .LocationID & ","
            SQL &= "`ClientID`=" & .ClientID & ","
            SQL &= "`Firstname`=" & CheckString(.FirstName, ",")
            SQL &= "`LastName`=" & CheckString(.LastName, ",")
            SQL &= "`Address1`=" & CheckString(.Address1, ",")
            SQL &= "`Address2`=" & CheckString(.Address2, ",")
            SQL &= "`City`=" & CheckString(.City, ",")
            SQL &= "`State`=" & CheckString(.State, ",")
            SQL &= "`Zip`=" & CheckString(.Zipcode, ",")
            SQL &= "`Phone`=" & CheckString(.Phone, ",")
            SQL &= "`Cell`=" & CheckString(.Cell, ",")
            SQL &= "`Fax`=" & CheckString(.Fax, ",")
            SQL &= "`Pager`=" & CheckString(.Pager, ",")
            SQL &= "`Email`=" & CheckString(.Email, ",")
            SQL &= "`MSN`=" & CheckString(.MSN, ",")
            SQL &= "`AIM`=" & CheckString(.AIM, ",")
            SQL &= "`ICQ`=" & CheckString(.ICQ, ",")
            SQL &= "`NetBiosName`=" & CheckString(.NetBiosName, ",")
            SQL &= "`Last_Date`=" & db.TimeFormat(.Last_Date) & ","
            SQL &= "`Last_User`=" & CheckString(.Last_User, ",")
            SQL &= "`ExternalID`=" & .ExternalID & ","
            ' A space rather than a comma follows the last assignment, so the where clause that
            ' comes next stays separate.
            SQL &= "`GUID`=" & CheckString(.GUID, " ")

            SQL &= " where ContactID=" & .ContactID

        End With
        Return db.Execute(SQL)
    End Function

    ''' <summary>
    ''' Returns one latin1 string per contact, ordered by last name: the full name, then the
    ''' separator, then the ContactID. Seperator is pasted into the SQL as an expression, not as
    ''' quoted text. With the default CHAR(0), MySQL puts a NUL character between the name and the
    ''' ID, and splitting on Chr(0) recovers the ID. Plain text passed as Seperator needs its own
    ''' SQL quotes.
    ''' </summary>
    Friend Function getContactsA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Firstname`,' ',`LastName`, " & Seperator & ", `ContactID`) using latin1)" & _
            " from contacts order by `LastName`"
        Return db.GetValues(sql)
    End Function

    ''' <summary>
    ''' Returns the contacts table as a DataSet, with db.Limit appending the paging clause for Count
    ''' rows from Start. Both default to 0.
    ''' </summary>
    Friend Function getContactsDS(ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from contacts"
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    Friend Function getContactDR(ByVal ContactID As Integer, ByVal db As clsDB) As DataRow
        Dim sql As String = "select * from `contacts` where `ContactID` = " & ContactID
        Return db.ExecuteDataRow(sql)
    End Function

    ''' <summary>
    ''' Looks up a ContactID by ExternalID. The GetValue result goes through CInt, so it must be
    ''' numeric text.
    ''' </summary>
    Friend Function getContactID(ByVal ExternalID As Integer, ByVal db As clsDB) As Integer
        Dim sql As String = "select `ContactID` from contacts where `ExternalID` = " & ExternalID
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

    ''' <summary>
    ''' The same lookup keyed by GUID, which CheckString escapes and quotes with a trailing space.
    ''' </summary>
    Friend Function getContactID(ByVal GUID As String, ByVal db As clsDB) As Integer
        Dim sql As String = "select `ContactID` from contacts where `GUID` = " & CheckString(GUID, " ")
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

    Friend Function getClientID(ByVal ContactID As Integer, ByVal db As clsDB) As Integer
        Dim sql As String = "select `ClientID` from contacts where `ContactID`=" & ContactID
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

    Friend Function getLocationID(ByVal ContactID As Integer, ByVal db As clsDB) As Integer
        Dim sql As String = "select `LocationID` from contacts where `ContactID`=" & ContactID
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

    ''' <summary>
    ''' Lists a contact's agents as name, separator and AgentID strings, built the same way as
    ''' getContactsA. getComputersA, getLocationsA and getNetworkDevicesA repeat this pattern for
    ''' their own tables and ID columns.
    ''' </summary>
    Friend Function getMonitorsA(ByVal ContactID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ", `AgentID`) using latin1) from agents where `ContactID`=" & ContactID & " order by `Name`"
        Return db.GetValues(sql)
    End Function

    ''' <summary>
    ''' Returns one contact's agent rows, paged through db.Limit as in getContactsDS. The three DS
    ''' functions below have the same shape.
    ''' </summary>
    Friend Function getMonitorsDS(ByVal ContactID As Integer, _
                                ByVal db As clsDB, _
                                Optional ByVal Count As Integer = 0, _
                                Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from agents where `ContactID`=" & ContactID
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    Friend Function getComputersA(ByVal ContactID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ", `ComputerID`) using latin1) from computers where `ContactID`=" & ContactID & " order by `Name`"
        Return db.GetValues(sql)
    End Function

    Friend Function getComputersDS(ByVal ContactID As Integer, _
                                ByVal db As clsDB, _
                                Optional ByVal Count As Integer = 0, _
                                Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from computers where `ContactID`=" & ContactID
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    Friend Function getLocationsA(ByVal ContactID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ",`LocationID`) using latin1) from locations where `ContactID`=" & ContactID & " order by `Name`"
        Return db.GetValues(sql)
    End Function

    Friend Function getLocationsDS(ByVal ContactID As Integer, _
                                ByVal db As clsDB, _
                                Optional ByVal Count As Integer = 0, _
                                Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from locations where `ContactID`=" & ContactID
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    Friend Function getNetworkDevicesA(ByVal ContactID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ",`DeviceID`) using latin1) from networkdevices where `ContactID`=" & ContactID & " order by `Name`"
        Return db.GetValues(sql)
    End Function

    Friend Function getNetworkDevicesDS(ByVal ContactID As Integer, _
                              ByVal db As clsDB, _
                              Optional ByVal Count As Integer = 0, _
                              Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from networkdevices where `ContactID`=" & ContactID
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    ''' <summary>
    ''' Joins first and last name with a space, and Limit 1 keeps the result to one row. Unlike the
    ''' ID lookups, the value is returned as a string without CInt.
    ''' </summary>
    Friend Function getName(ByVal ContactID As Integer, ByVal db As clsDB) As String
        Return db.GetValue("select convert(CONCAT(`Firstname`,' ',`LastName`) using latin1) from contacts where `ContactID`=" & ContactID & " Limit 1", "-9999")
    End Function

    ''' <summary>
    ''' Counts all contact rows; CInt expects GetValue to return numeric text.
    ''' </summary>
    Friend Function Count(ByVal db As clsDB) As Integer
        Return CInt(db.GetValue("select COUNT(*) from contacts", "-9999"))
    End Function

End Module
