Imports System.Data.Odbc
Imports MySql.Data.MySqlClient
Module modClient
    ''' <summary>
    ''' Chooses which column Load matches its ID argument against: ID and ExternalID are compared as
    ''' integers, and GUID is compared as a quoted string.
    ''' </summary>
    Enum Loadby
        ID
        ExternalID
        GUID
    End Enum
    ''' <summary>
    ''' Builds one INSERT for the clients table from the fields of Client and runs it through
    ''' db.ExecuteL. The column list and the VALUES list are two separate strings, so any column
    ''' added to one must be added at the same position in the other. ClientID is not inserted, so
    ''' the database assigns it.
    ''' </summary>
    Friend Function Create(ByVal Client As clsClientInfo, ByVal db As clsDB) As Integer
        Dim sSQL As String
        With Client
            sSQL = "insert into clients (`Name`, `Firstname`, `LastName`, `Company`, `Address1`, `Address2`, "
            sSQL &= "`City`, `State`, `Zip`, `Phone`, `Fax`, `Comment`, `Country`, `Last_Date`, `Last_User`, `Flags`, `SupportMins`, `ExternalID`, `GUID`) "
            sSQL &= "Values("
            ' The second argument to CheckString is the text that follows each value. A comma
            ' separates the columns, and the final call passes ")" to close the VALUES list.
            sSQL &= modDBHelper.CheckString(.Name, ",")
            sSQL &= modDBHelper.CheckString(.FirstName, ",")
            sSQL &= modDBHelper.CheckString(.LastName, ",")
            sSQL &= modDBHelper.CheckString(.Company, ",")
            sSQL &= modDBHelper.CheckString(.Address1, ",")
            sSQL &= modDBHelper.CheckString(.Address2, ",")
            sSQL &= modDBHelper.CheckString(.City, ",")
            sSQL &= modDBHelper.CheckString(.State, ",")
            sSQL &= modDBHelper.CheckString(.Zipcode, ",")
            sSQL &= modDBHelper.CheckString(.Phone, ",")
            sSQL &= modDBHelper.CheckString(.Fax, ",")
            sSQL &= modDBHelper.CheckString(.Comment, ",")
            sSQL &= modDBHelper.CheckString(.Country, ",")
            ' Last_Date goes through db.TimeFormat rather than CheckString, so the database object
            ' decides how the date literal is written.
            sSQL &= db.TimeFormat(.Last_Date) & ","
            sSQL &= modDBHelper.CheckString(.Last_User, ",")
            ' Flags, SupportMins and ExternalID are numeric and are appended without quoting. Each
            ' needs its own trailing comma.
            sSQL &= .Flags & ","
            sSQL &= .SupportMins & ","
            sSQL &= .ExternalID & ","
            sSQL &= modDBHelper.CheckString(.GUID, ")")

        End With

        Return db.ExecuteL(sSQL)
    End Function

    ''' <summary>
    ''' Loads one client row and copies each column into a new clsClientInfo. A non-numeric ID with
    ''' Loadby.ID or Loadby.ExternalID makes CInt throw before any query runs. If Type matches none
    ''' of the cases, sSQL stays empty and that empty string is sent to ExecuteDataRow.
    ''' </summary>
    Friend Function Load(ByVal ID As String, ByVal Type As Loadby, ByVal db As clsDB) As clsClientInfo
        Dim sSQL As String = ""
        Select Case Type
            Case Loadby.ID
                sSQL = "select * from clients where ClientID = " & CInt(ID)
            Case Loadby.ExternalID
                sSQL = "select * from clients where ExternalID = " & CInt(ID)
            Case Loadby.GUID
                ' Passing " " as the suffix leaves a trailing space after the quoted GUID, which
                ' is harmless at the end of the statement.
                sSQL = "select * from clients where GUID = " & modDBHelper.CheckString(ID, " ")
        End Select

        Dim Client As New clsClientInfo
        Dim DR As DataRow = db.ExecuteDataRow(sSQL)
        With Client
            ' Numeric and date columns are assigned directly from the row. Text columns go through
            ' ToString, so a NULL text column becomes an empty string instead of DBNull.
            .ClientID = DR("ClientID")
            .ExternalID = DR("ExternalID")
            .SupportMins = DR("SupportMins")
            .Flags = DR("Flags")
            .GUID = DR("GUID").ToString
            .Name = DR("Name").ToString
            .FirstName = DR("Firstname").ToString
            .LastName = DR("LastName").ToString
            .Company = DR("Company").ToString
            .Address1 = DR("Address1").ToString
            .Address2 = DR("Address2").ToString
            .City = DR("City").ToString
            .State = DR("State").ToString
            .Country = DR("Country").ToString
            ' The database column is Zip, while the property is Zipcode. Save and Create use the
            ' same mapping.
            .Zipcode = DR("Zip").ToString
            .Phone = DR("Phone").ToString
            .Fax = DR("Fax").ToString
            .Comment = DR("Comment").ToString
            .Last_User = DR("Last_User").ToString
            .Last_Date = DR("Last_Date")
        End With
        Return Client
    End Function

    ''' <summary>
    ''' Writes every editable field of Client back to the row whose ClientID matches, and returns
    ''' whatever db.Execute returns. All columns are overwritten, so a partly filled clsClientInfo
    ''' blanks the fields it leaves empty.
    ''' </summary>
    Friend Function Save(ByVal Client As clsClientInfo, ByVal db As clsDB) As Integer
        Dim sSQL As String
        With Client
            sSQL = "update clients SET "
            sSQL &= "`Name`=" & modDBHelper.CheckString(.Name, ",")
            sSQL &= "`Firstname`=" & modDBHelper.CheckString(.FirstName, ",")
            sSQL &= "`LastName`=" & modDBHelper.CheckString(.LastName, ",")
            sSQL &= "`Company`=" & modDBHelper.CheckString(.Company, ",")
            sSQL &= "`Address1`=" & modDBHelper.CheckString(.Address1, ",")
            sSQL &= "`Address2`=" & modDBHelper.CheckString(.Address2, ",")
            sSQL &= "`City`=" & modDBHelper.CheckString(.City, ",")
            sSQL &= "`State`=" & modDBHelper.CheckString(.State, ",")
            sSQL &= "`Zip`=" & modDBHelper.CheckString(.Zipcode, ",")
            sSQL &= "`Phone`=" & modDBHelper.CheckString(.Phone, ",")
            sSQL &= "`Fax`=" & modDBHelper.CheckString(.Fax, ",")
            sSQL &= "`Comment`=" & modDBHelper.CheckString(.Comment, ",")
            sSQL &= "`Last_Date`=" & db.TimeFormat(.Last_Date) & ","
            sSQL &= "`Last_User`=" & modDBHelper.CheckString(.Last_User, ",")
            sSQL &= "`Country`=" & modDBHelper.CheckString(.Country, ",")
            sSQL &= "`SupportMins`=" & .SupportMins & ","
            sSQL &= "`ExternalID`=" & .ExternalID & ","
            sSQL &= "`Flags`=" & .Flags & ","
            ' GUID is the last SET item, so it takes " " instead of a comma. That space is what
            ' separates the value from the following "where".
            sSQL &= "`GUID`=" & modDBHelper.CheckString(.GUID, " ")
            ' ClientID is only used to pick the row and is never changed by Save.
            sSQL &= "where ClientID=" & .ClientID
        End With

        Return db.Execute(sSQL)
    End Function

    ''' <summary>
    ''' Returns one string per visible client, ordered by Name. Each string is Name, then the
    ''' separator, then ClientID. Separator is SQL text placed inside CONCAT, not a literal value.
    ''' The default CHAR(0) puts a NUL character between the two parts, and a caller wanting a comma
    ''' would pass "','".
    ''' </summary>
    Friend Function getClientsA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' (`Flags` & 2) = 0 keeps only rows with that bit clear, which are the same rows
        ' getClientsDS returns for Enabled = 1. G_Perm.ClientWhere adds the caller's permission
        ' filter joined with AND.
        Dim sSQL As String = "select convert(CONCAT(`Name`, " & Seperator & ", `ClientID`) using latin1) from clients where (`Flags` & 2) = 0 " & G_Perm.ClientWhere("AND", False, "Clients", False, "") & " order by `Name`"

        Return db.GetValues(sSQL)
    End Function

    ''' <summary>
    ''' Returns a DataSet of five tables named ClientsAE, ClientsFJ, ClientsKO, ClientsPT and
    ''' ClientsUZ. They split the visible clients by the first letter of Name: five letters per
    ''' table, with the last table covering u to z. A name that starts with a digit or any other
    ''' character appears in none of the tables.
    ''' </summary>
    Friend Function getClientsByLettersDS(ByVal db As clsDB) As DataSet
        Dim DS, DSTotal As New DataSet
        Dim DT As New DataTable

        DS = db.ExecuteDataTable("SELECT clientid, NAME FROM clients WHERE (NAME LIKE 'a%' OR NAME LIKE 'b%' OR NAME LIKE 'c%' OR NAME LIKE 'd%' OR NAME LIKE 'e%') and (`Flags` & 2) = 0 " & G_Perm.ClientWhere("AND", False, "Clients", False, "") & "ORDER BY NAME")
        ' Copy is needed because a DataTable can belong to only one DataSet. Adding DS.Tables(0)
        ' itself to DSTotal would throw, since it already belongs to DS.
        DT = DS.Tables(0).Copy
        DT.TableName = "ClientsAE"
        DSTotal.Tables.Add(DT)

        DS = New DataSet
        DT = New DataTable
        ' Same query as above for f to j; only the LIKE prefixes and the table name change between
        ' the five blocks.
        DS = db.ExecuteDataTable("SELECT clientid, NAME FROM clients WHERE (NAME LIKE 'f%' OR NAME LIKE 'g%' OR NAME LIKE 'h%' OR NAME LIKE 'i%' OR NAME LIKE 'j%') and (`Flags` & 2) = 0 " & G_Perm.ClientWhere("AND", False, "Clients", False, "") & "ORDER BY NAME")
        DT = DS.Tables(0).Copy
        DT.TableName = "ClientsFJ"
        DSTotal.Tables.Add(DT)

        DS = New DataSet
        DT = New DataTable
        DS = db.ExecuteDataTable("SELECT clientid, NAME FROM clients WHERE (NAME LIKE 'k%' OR NAME LIKE 'l%' OR NAME LIKE 'm%' OR NAME LIKE 'n%' OR NAME LIKE 'o%') and (`Flags` & 2) = 0 " & G_Perm.ClientWhere("AND", False, "Clients", False, "") & "ORDER BY NAME")
        DT = DS.Tables(0).Copy
        DT.TableName = "ClientsKO"
        DSTotal.Tables.Add(DT)

        DS = New DataSet
        DT = New DataTable
        DS = db.ExecuteDataTable("SELECT clientid, NAME FROM clients WHERE (NAME LIKE 'p%' OR NAME LIKE 'q%' OR NAME LIKE 'r%' OR NAME LIKE 's%' OR NAME LIKE 't%') and (`Flags` & 2) = 0 " & G_Perm.ClientWhere("AND", False, "Clients", False, "") & "ORDER BY NAME")
        DT = DS.Tables(0).Copy
        DT.TableName = "ClientsPT"
        DSTotal.Tables.Add(DT)

        DS = New DataSet
        DT = New DataTable
        ' This last group has six prefixes, so z is included.
        DS = db.ExecuteDataTable("SELECT clientid, NAME FROM clients WHERE (NAME LIKE 'u%' OR NAME LIKE 'v%' OR NAME LIKE 'w%' OR NAME LIKE 'x%' OR NAME LIKE 'y%' OR NAME LIKE 'z%') and (`Flags` & 2) = 0 " & G_Perm.ClientWhere("AND", False, "Clients", False, "") & "ORDER BY NAME")
        DT = DS.Tables(0).Copy
        DT.TableName = "ClientsUZ"
        DSTotal.Tables.Add(DT)

        DT = Nothing
        DS = Nothing

        Return DSTotal
    End Function

    ''' <summary>
    ''' Enabled selects rows by bit 2 of Flags. A value of 0 returns rows with the bit set, 1 (the
    ''' default) returns rows with it clear, and any other value returns rows regardless of the bit.
    ''' OrderBy is inserted after "Order By" as raw SQL, and db.Limit applies Count and Start.
    ''' </summary>
    Friend Function getClientsDS(ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0, Optional ByVal Enabled As Integer = 1, Optional ByVal OrderBy As String = "") As DataSet
        Dim WHERE As String
        Select Case Enabled
            Case 0
                WHERE = " where (`Flags` & 2) = 2" & G_Perm.ClientWhere("AND", False, "Clients", False, "")
            Case 1
                WHERE = " where (`Flags` & 2) = 0" & G_Perm.ClientWhere("AND", False, "Clients", False, "")
            Case Else
                ' With no Flags condition, the permission filter must open the clause itself, so
                ' it is given "WHERE" as its connector instead of "AND".
                WHERE = "" & G_Perm.ClientWhere("WHERE", False, "Clients", False, "")
        End Select
        Dim WhatToOrderBy As String = ""
        If OrderBy.Length > 0 Then WhatToOrderBy = " Order By " & OrderBy

        Dim sSQL As String = "select * from clients" & WHERE & WhatToOrderBy
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    ''' <summary>
    ''' Returns the raw clients row for one ClientID, without mapping it into clsClientInfo the way
    ''' Load does.
    ''' </summary>
    Friend Function getClientDR(ByVal ClientID As Integer, ByVal db As clsDB) As DataRow
        Dim sSQL As String = "select * from clients where `ClientID` =" & ClientID
        Return db.ExecuteDataRow(sSQL)
    End Function

    ''' <summary>
    ''' Looks up ClientID by ExternalID, passing "-9999" as the second argument to GetValue, as
    ''' Count does.
    ''' </summary>
    Friend Function getClientID(ByVal ExternalID As Integer, ByVal db As clsDB) As Integer
        Dim sSQL As String = "select `ClientID` from clients where `ExternalID` = " & ExternalID
        Return db.GetValue(sSQL, "-9999")
    End Function

    ''' <summary>
    ''' Overload of the lookup above that matches on GUID instead; the GUID is quoted through
    ''' CheckString.
    ''' </summary>
    Friend Function getClientID(ByVal GUID As String, ByVal db As clsDB) As Integer
        Dim sSQL As String = "select `ClientID` from clients where `GUID` = " & modDBHelper.CheckString(GUID, " ")
        Return db.GetValue(sSQL, "-9999")
    End Function

    ''' <summary>
    ''' Returns "Name&lt;separator&gt;AgentID" strings for the client's agents, ordered by Name. No
    ''' permission filter is added here.
    ''' </summary>
    Friend Function getAgentsA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sSQL As String = "select convert(CONCAT(`Name`," & Seperator & ",`AgentID`) using latin1) from agents where `ClientID` = " & ClientID & " order by `Name`"
        Return db.GetValues(sSQL)
    End Function

    Friend Function getAgentsDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "select * from agents where `ClientID` = " & ClientID
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    ''' <summary>
    ''' Returns only the AlertID values for the client, with no separator or ordering.
    ''' </summary>
    Friend Function getAlertsA(ByVal ClientID As Integer, ByVal db As clsDB) As ArrayList
        Dim sSQL As String = "select `AlertID` from alerts where `ClientID` = " & ClientID
        Return db.GetValues(sSQL)
    End Function

    ''' <summary>
    ''' All alert columns for the client, paged by db.Limit with Count and Start.
    ''' </summary>
    Friend Function getAlertsDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "select * from alerts where `ClientID` = " & ClientID
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    ''' <summary>
    ''' Each string packs four fields: Name, ComputerID, UserName and LocationID, with Separator
    ''' between each pair. It is converted using UTF8, while the other list functions here use
    ''' latin1.
    ''' </summary>
    Friend Function getComputersA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sSQL As String = "select convert(CONCAT(`Name`," & Seperator & ", `ComputerID`," & Seperator & ",`UserName`," & Seperator & ",`LocationID`) using UTF8) from computers where `ClientID` = " & ClientID & G_Perm.ClientWhere("AND", False, "Computers", False, "") & " order by `Name`"
        Return db.GetValues(sSQL)
    End Function

    ''' <summary>
    ''' The three-way join drops any computer whose ClientID or LocationID has no matching clients
    ''' or locations row. A ComputerID above zero selects that computer alone, and SearchName and
    ''' ClientID are then ignored. Otherwise SearchName matches anywhere in the computer name, and
    ''' ClientID above zero limits the rows to one client.
    ''' </summary>
    Friend Function getComputersDS(ByVal db As clsDB, Optional ByVal ClientID As Integer = 0, Optional ByVal SearchName As String = "", Optional ByVal ComputerID As Integer = 0, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "Select a.ComputerID, a.Name as ComputerName, a.ClientID,  b.Name as ClientName, a.LocationID, c.Name as LocationName, a.Domain, a.UserName, a.OS, a.Version, a.BiosName, a.BiosVer, a.BiosMFG, a.BiosFlash, a.ServiceVersion, a.LastContact, a.TotalMemory, a.LocalAddress, a.RouterAddress, a.UpTime, a.MAC, a.DateAdded, a.AssetTag, a.Comment from computers a, clients b, locations c where a.clientid = b.clientid and a.locationid = c.locationid "
        If ComputerID > 0 Then
            sSQL &= "and a.ComputerID = " & ComputerID & " "
        Else
            If SearchName <> "" Then
                ' EscapeString handles the search text before it is wrapped in '%...%'. For
                ' example, "srv" becomes like '%srv%' and matches "WEBSRV01" under a
                ' case-insensitive collation.
                sSQL = sSQL & "and a.Name like '%" & MySqlHelper.EscapeString(SearchName) & "%' "
            End If
            If ClientID > 0 Then
                sSQL = sSQL & "and a.clientid = " & ClientID & " "
            End If
        End If
        ' The alias "a" lets the permission filter refer to the computers table inside this join.
        sSQL &= G_Perm.ClientWhere("AND", False, "Computers", False, "a")
        sSQL = sSQL & "Order by a.Name"
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    ''' <summary>
    ''' Each string is Firstname, a space, LastName, then the separator and ContactID. Rows are
    ''' sorted by Lastname even though the first name comes first in the string.
    ''' </summary>
    Friend Function getContactsA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sSQL As String = "select convert(CONCAT(`Firstname`,' ', `LastName`, " & Seperator & ", `ContactID`) using latin1) from `contacts` where `ClientID` = " & ClientID & " order by `Lastname`"
        Return db.GetValues(sSQL)
    End Function

    Friend Function getContactsDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "select * from contacts where `ClientID` = " & ClientID
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    ''' <summary>
    ''' Returns "Name&lt;separator&gt;DocumentID" strings for the client's documents, ordered by
    ''' Name.
    ''' </summary>
    Friend Function getDocumentsA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sSQL As String = "select convert(CONCAT(`Name`," & Seperator & ", `DocumentID`) using latin1) from documents where `ClientID` = " & ClientID & " order by `Name`"
        Return db.GetValues(sSQL)
    End Function

    Friend Function getDocumentsDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "select * from documents where `ClientID` = " & ClientID
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    ''' <summary>
    ''' Unlike getLocationsDS, this list is not limited to G_Perm.LocationList, so it can include
    ''' locations the detailed query would leave out.
    ''' </summary>
    Friend Function getLocationsA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sSQL As String = "select convert(CONCAT(`Name`, " & Seperator & ", `LocationID`) using latin1) from `locations` where `ClientID` = " & ClientID & " order by `Name`"
        Return db.GetValues(sSQL)
    End Function

    Friend Function getLocationsDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        ' G_Perm.LocationList is placed directly inside IN (...), so it must be a comma-separated
        ' list of location ids that is valid SQL.
        Dim sSQL As String = "select * from locations where `ClientID` = " & ClientID & " and locationid in (" & G_Perm.LocationList & ")"
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    ''' <summary>
    ''' Returns the client's Name, or "" passed as GetValue's second argument. Limit 1 keeps the
    ''' result to a single value.
    ''' </summary>
    Friend Function getName(ByVal ClientID As Integer, ByVal db As clsDB) As String
        Dim sSQL As String = "select `Name` from clients where `ClientID` = " & ClientID & " Limit 1"
        Return db.GetValue(sSQL, "")
    End Function

    Friend Function getPasswordsA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' The AES key is SHA of a space followed by ClientID + 1, and VB adds the 1 before
        ' concatenating. For ClientID 41, the key expression is SHA(' 42'). It must stay identical
        ' to the key used in addPassword, or decryption returns NULL and CONCAT yields NULL for
        ' that row.
        Dim sSQL As String = "Select convert(CONCAT(AES_DECRYPT(`Password`,SHA(' " & ClientID + 1 & "'))," & Seperator & ",`PasswordID`) using latin1) from passwords where `ClientID`=" & ClientID
        Return db.GetValues(sSQL)
    End Function


    ''' <summary>
    ''' Inserts a password row with every text field escaped and single-quoted. The password is
    ''' encrypted by the database with AES_ENCRYPT, keyed by SHA(' ' &amp; ClientId + 1), which is
    ''' the same expression the read functions use. Because the key comes from ClientId, a row whose
    ''' ClientID is later changed can no longer be decrypted with the key built from its new
    ''' ClientID.
    ''' </summary>
    Friend Function addPassword(ByVal db As clsDB, ByVal ClientId As Integer, ByVal LocationID As Integer, ByVal sTitle As String, ByVal sUserName As String, ByVal sURL As String, ByVal sPassword As String, ByVal sNotes As String) As Integer
        Dim sSQL As String = "insert into Passwords(ClientID, LocationID, Title, UserName, URL, Password, Notes) Values(" & ClientId & "," & LocationID & ",'" & MySqlHelper.EscapeString(sTitle) & "','" & MySqlHelper.EscapeString(sUserName) & "','" & MySqlHelper.EscapeString(sURL) & "',AES_ENCRYPT('" & MySqlHelper.EscapeString(sPassword) & "', SHA(' " & ClientId + 1 & "')),'" & MySqlHelper.EscapeString(sNotes) & "')"
        Return db.Execute(sSQL)
    End Function
    ''' <summary>
    ''' Inserts a product key row. ExpireDate is written through db.TimeFormat, and all text values
    ''' are escaped and quoted. The product key is stored in the License column.
    ''' </summary>
    Friend Function addProductKey(ByVal db As clsDB, ByVal ClientId As Integer, ByVal sProductName As String, ByVal sSerial As String, ByVal sProductKey As String, ByVal dExpireDate As Date, ByVal sComments As String) As Integer
        Dim sSQL As String = "Insert into ProductKeys(ClientID, ProductName, Serial, License, ExpireDate, Notes) Values(" & ClientId & ",'" & MySqlHelper.EscapeString(sProductName) & "','" & MySqlHelper.EscapeString(sSerial) & "','" & MySqlHelper.EscapeString(sProductKey) & "'," & db.TimeFormat(dExpireDate) & ",'" & MySqlHelper.EscapeString(sComments) & "')"
        Return db.Execute(sSQL)
    End Function
    ''' <summary>
    ''' Decrypts each row with a key built in SQL from that row's own ClientID: CONCAT(' ', ClientID
    ''' + 1) produces the same text as the VB expression in addPassword. This lets the query span
    ''' all clients when ClientID is 0. SearchName is matched against Title, UserName, URL and
    ''' Notes, but not the password.
    ''' </summary>
    Friend Function getPasswordsSearchDS(ByVal db As clsDB, Optional ByVal ClientID As Integer = 0, Optional ByVal SearchName As String = "", Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = ("select PasswordID,Title,UserName,URL,CONVERT(AES_DECRYPT(`Password`,SHA(CONCAT(' ', `ClientID` + 1))) USING UTF8) as Password,Notes,ExpireDate,Last_User,Last_Date,LocationID,ClientID From passwords ")
        Dim sSearch As String = MySqlHelper.EscapeString(SearchName)
        ' ClientID above zero starts the WHERE clause, and the search terms are then added with
        ' "and". Without a ClientID, the search terms start the WHERE clause themselves. With
        ' neither set, every password row is returned.
        If ClientID > 0 Then
            sSQL &= "where `ClientID`=" & ClientID
            If SearchName <> "" Then
                sSQL &= (" and (title like '%" & sSearch & "%' or username like '%" & sSearch & "%' or URL like '%" & sSearch & "%' or notes like '%" & sSearch & "%')")
            End If
        Else
            If SearchName <> "" Then
                sSQL &= ("where (title like '%" & sSearch & "%' or username like '%" & sSearch & "%' or URL like '%" & sSearch & "%' or notes like '%" & sSearch & "%')")
            End If
        End If
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function
    ''' <summary>
    ''' The default query uses LIMIT 0, so a caller without Passwordread permission gets an empty
    ''' table with the Passwords columns instead of Nothing.
    ''' </summary>
    Friend Function getPasswordsDS(ByVal ClientID As Integer, ByVal db As clsDB) As DataSet
        Dim sSQL As String = "SELECT * FROM Passwords LIMIT 0"
        If G_Perm.ClientAccess(clsPermissions.ClientPermissions.Passwordread, ClientID) Then
            ' Same key expression as getPasswordsA, with the decrypted bytes converted to UTF8
            ' text as a column named Password.
            sSQL = "select PasswordID,Title,UserName,URL,CONVERT(AES_DECRYPT(`Password`,SHA(' " & ClientID + 1 & "')) USING UTF8) as Password,Notes,ExpireDate,Last_User,Last_Date,LocationID,ClientID From passwords where `ClientID`=" & ClientID
        End If
        Return db.ExecuteDataTable(sSQL)
    End Function

    Friend Function getProductKeysA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sSQL As String = "select convert(CONCAT(`ProductName`," & Seperator & ", `ID`) using latin1) from productkeys where `ClientID` = " & ClientID & " order by `ProductName`"
        Return db.GetValues(sSQL)
    End Function

    Friend Function getProductKeysDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        ' When Productread is not granted, the result is an empty productkeys table, as in
        ' getPasswordsDS.
        Dim sSQL As String = "SELECT * FROM productkeys LIMIT 0"
        If G_Perm.ClientAccess(clsPermissions.ClientPermissions.Productread, ClientID) Then
            ' GROUP BY License collapses rows that share a license value into one row. The other
            ' selected columns then come from one of those rows.
            sSQL = "SELECT DISTINCT ProductName, License, Notes, Serial, ID FROM productkeys WHERE `ClientID` = " & ClientID & " GROUP BY License "
            sSQL &= db.Limit(Count, Start)
        End If
        Return db.ExecuteDataTable(sSQL)
    End Function

    Friend Function getProjectsA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' Returns "Name<separator>ProjectID" strings for the client's projects, ordered by Name.
        Dim sSQL As String = "select convert(CONCAT(`Name`," & Seperator & ", `ProjectID`) using latin1) from projects where `ClientID` = " & ClientID & " order by `Name`"
        Return db.GetValues(sSQL)
    End Function

    Friend Function getProjectsDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "select * from projects where `ClientID` = " & ClientID
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    Friend Function getTicketsA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' No ORDER BY is added, so tickets come back in whatever order the database returns them.
        Dim sSQL As String = "select convert(CONCAT(`Subject`," & Seperator & ", `TicketID`) using latin1) from tickets where `ClientID` = " & ClientID
        Return db.GetValues(sSQL)
    End Function

    Friend Function getTicketsDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "select * from tickets where `ClientID` = " & ClientID
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    Friend Function getTimeSlipsA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' Each string is Hours, a colon, Mins, then the separator and TimeSlipID. For example, 2
        ' hours and 30 minutes gives "2:30". There is no ORDER BY.
        Dim sSQL As String = "select convert(CONCAT(`Hours`,':',`Mins`," & Seperator & ", `TimeSlipID`) using latin1) from timeslips where `ClientID` = " & ClientID
        Return db.GetValues(sSQL)
    End Function

    Friend Function getTimeSlipsDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "select * from timeslips where `ClientID` = " & ClientID
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    Friend Function getUsersA(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' Returns "Name<separator>UserID" strings for the client's users, ordered by Name.
        Dim sSQL As String = "select convert(CONCAT(`Name`," & Seperator & ", `UserID`) using latin1) from users where `ClientID` = " & ClientID & " order by `Name`"
        Return db.GetValues(sSQL)
    End Function

    Friend Function getUsersDS(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "select * from users where `ClientID` = " & ClientID
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)
    End Function

    Friend Function Count(ByVal db As clsDB) As Integer
        ' Counts every clients row, ignoring the Flags bit and the permission filter that the list
        ' functions apply.
        Return db.GetValue("select COUNT(*) from clients", "-9999")
    End Function

    Friend Function getClientExtraData(ByVal ClientID As Integer, ByVal db As clsDB) As DataSet
        'Returns a static view of extra ExtraDataFields
        Dim sSQL As String = "select * From v_ExtraDataClients where `ClientId` = " & ClientID.ToString
        ' ClientID is an Integer, so ToString yields only digits in the query.
        Return db.ExecuteDataTable(sSQL)
    End Function

    ''' <summary>
    ''' LEFT JOIN keeps a device that has no MobileDeviceInfo row, and its DeviceName is then NULL.
    ''' The paging clause from db.Limit is appended after ORDER BY.
    ''' </summary>
    Friend Function getMobileDevices(ByVal ClientID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sSQL As String = "SELECT  Mi.`DeviceName`, M.`MobileID`, M.`LocationId`, M.`OsType`from `mobiledevices` M  LEFT JOIN MobileDeviceInfo Mi ON M.MobileId=Mi.MobileId where(M.ClientID = " & ClientID & ") order by `DeviceName`"
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)

    End Function

    ''' <summary>
    ''' All joins are LEFT JOINs, so a device is kept even when its client, location, info or
    ''' position row is missing. MobileID above zero selects that single device, and SearchName and
    ''' ClientID are then ignored, as in getComputersDS.
    ''' </summary>
    Friend Function getMobileDevicesDS(ByVal db As clsDB, Optional ByVal ClientID As Integer = 0, Optional ByVal SearchName As String = "", Optional ByVal MobileID As Integer = 0, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        ' WHERE TRUE lets every optional filter below begin with "and", whichever of them are
        ' added.
        Dim sSQL As String = "SELECT a.MobileID, d.DeviceName, a.ClientID, b.Name as ClientName, a.LocationID, c.Name as LocationName, d.LastContact, d.Assetdate, d.DateAdded, d.TotalMemory, d.MemoryAvail, d.MAC, d.OSVersion, d.BuildVersion, d.ModelName, d.Model, d.ProductName, d.SerialNumber, d.IMEI, d.MEID, d.ModemFirmwareVersion, d.ICCID, d.BluetoothMAC, d.SIMOperatorName, d.SubscriberOperatorName, d.CarrierSettingsVersion, d.PhoneNumber, e.Latitude, e.Longitude, e.Altitude, e.HorAcc, e.VerAcc, e.Speed, e.Course, e.LastUpdate FROM mobiledevices a LEFT JOIN clients b ON b.ClientID=a.ClientId LEFT JOIN locations c ON c.LocationID=a.LocationID LEFT JOIN mobiledeviceinfo d ON d.MobileID=a.MobileID LEFT JOIN mobilelocation e ON e.MobileID=a.MobileID WHERE TRUE "
        If MobileID > 0 Then
            sSQL &= "and a.MobileID = " & MobileID & " "
        Else
            If SearchName <> "" Then
                ' CheckString is given "" as its suffix here, so nothing follows the value before
                ' the closing %'.
                sSQL &= "and d.DeviceName like '%" & modDBHelper.CheckString(SearchName, "") & "%' "
            End If
            If ClientID > 0 Then
                sSQL &= "and a.clientid = " & ClientID & " "
            End If
        End If
        sSQL &= "Order by d.DeviceName"
        sSQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sSQL)

    End Function

    'Device Config Classes
    Friend Function getMobileConfigClasses(ByVal db As clsDB) As DataSet
        ' Returns every config class, ordered by Name, with no client or permission filter.
        Dim sSQL As String = "SELECT  A.`Name`, A.`Description`, A.`ClientID`, A.`LocationId`, A.`LastUpdate` FROM `mobileconfigclass` A ORDER by `Name`"
        Return db.ExecuteDataTable(sSQL)

    End Function

    Friend Function getiOSDeviceProfiles(ByVal db As clsDB, ByVal MobileID As Integer) As DataSet
        ' Lists the profile rows stored for one MobileID, ordered by Name.
        Dim sSQL As String = "SELECT  A.`ProfileId`, A.`Name`, A.`Description` FROM `mobileiosinstalledprofiles` A WHERE A.`MobileID` = " & MobileID & " ORDER by `Name`"
        Return db.ExecuteDataTable(sSQL)


    End Function

    ''' <summary>
    ''' OsType 2 reads the mobileios installed-app and lookup tables. Any other value reads the
    ''' mobileandroid tables. The two result sets share AppId, AppName and AppVersion, and otherwise
    ''' have different columns: BundleID, ShortVersion and AppSize for the first, ProcessName for
    ''' the second.
    ''' </summary>
    Friend Function getMobileDeviceApps(ByVal db As clsDB, ByVal MobileID As Integer, ByVal OsType As Integer) As DataSet
        Dim sSQL As String
        If OsType = 2 Then
            sSQL = "SELECT  A.`AppId`, B.`AppName`, B.`AppVersion`, B.`BundleID`, B.`ShortVersion`, B.`AppSize` FROM `mobileiosinstalledapps` A JOIN `mobileiosapplookup` B ON B.`AppId` = A.`AppId` WHERE A.`MobileId` = " & MobileID & " ORDER by B.`AppName`"
        Else
            sSQL = "SELECT  A.`AppId`, B.`AppName`, B.`AppVersion`, B.`ProcessName` FROM `mobileandroidinstalledapps` A JOIN `mobileandroidapplookup` B ON B.`AppId` = A.`AppId` WHERE A.`MobileID` = " & MobileID & " ORDER by B.`AppName`"
        End If

        ' Both branches assign sSQL, so the query is always set before it runs.
        Return db.ExecuteDataTable(sSQL)
    End Function
End Module
