''' <summary>
''' Clients through clsAPI.Client, modClient, clsClient and clsUser.
''' </summary>
Public Class ClientTests

    ''' <summary>
    ''' Follows one client through its whole lifecycle. The password and product-key calls need
    ''' rights on that client, so the test logs in a second time once the client exists.
    ''' </summary>
    <Fact>
    Public Sub CreateLoadSaveListRelatedListsPasswordsAndKeys()
        Dim cl As clsClient = LoginWithRights(0).Client
        ' Format N gives 32 hex digits without dashes. The "c" prefix puts the name where the
        ' ClientsAE check below expects it.
        Dim n As String = "c" & Guid.NewGuid.ToString("N")
        Dim id As Integer = cl.Create(New clsClientInfo With {.Name = n, .GUID = n, .Last_Date = Now})
        Dim c As clsClientInfo = cl.Load_byGUID(n)
        ' ExternalID is kept well away from the ClientID, so getClientID(id + 1000000) can only
        ' pass by a lookup on ExternalID.
        c.ExternalID = id + 1000000
        c.City = "B"
        cl.Save(c)
        Assert.Equal(n & "B", TestDb.Query("SELECT CONCAT(Name, City) FROM clients WHERE ClientID = @p0", id).Rows(0)(0))
        Assert.Equal(n, cl.Load_byExternalID(id + 1000000).Name)
        Assert.Equal(n, cl.Load_byID(id).Name)
        Assert.Equal(id, cl.getClientID(id + 1000000))
        Assert.Equal(n, cl.getName(id))
        Assert.Equal("B", cl.getClientDR(id)("City"))
        ' A list entry is the name, a NUL character and the ClientID.
        Assert.True(cl.getClientsA().Contains(n & vbNullChar & id))
        Assert.Single(cl.DataSet().Tables(0).Select("ClientID = " & id))
        ' The test expects a client whose name starts with "c" in the table named ClientsAE.
        Assert.Single(cl.getClientsByLettersDS().Tables("ClientsAE").Select("ClientID = " & id))

        ' Exactly one row goes into each related table for this client; the loop below counts
        ' them.
        TestDb.Query("INSERT INTO locations (ClientID, Name) VALUES (@p0, @p1); INSERT INTO computers (ClientID, LocationID, Name) VALUES (@p0, LAST_INSERT_ID(), @p1); " &
            "INSERT INTO agents (ClientID, Name) VALUES (@p0, @p1); INSERT INTO alerts (ClientID) VALUES (@p0); INSERT INTO contacts (ClientID, LastName) VALUES (@p0, @p1); " &
            "INSERT INTO documents (ClientID, Name) VALUES (@p0, @p1); INSERT INTO projects (ClientID, Name) VALUES (@p0, @p1); INSERT INTO tickets (ClientID, Subject) VALUES (@p0, @p1); " &
            "INSERT INTO timeslips (ClientID) VALUES (@p0); INSERT INTO users (ClientID, Name) VALUES (@p0, @p1); INSERT INTO mobiledevices (ClientID) VALUES (@p0)", id, n)
        Dim lists() As ArrayList = {cl.getAgentsA(id), cl.getAlertsA(id), cl.getComputersA(id), cl.getContactsA(id), cl.getDocumentsA(id), cl.getLocationsA(id), cl.getProjectsA(id), cl.getTicketsA(id), cl.getTimeSlipsA(id), cl.getUsersA(id)}
        Dim sets() As DataSet = {cl.getAgentsDS(id), cl.getAlertsDS(id), cl.getComputersDS(id), cl.getContactsDS(id), cl.getDocumentsDS(id), cl.getLocationsDS(id), cl.getProjectsDS(id), cl.getTicketsDS(id), cl.getTimeSlipsDS(id), cl.getUsersDS(id), cl.getMobileDevices(id), cl.getMobileDevicesDS(id)}
        ' The last two DataSets, the mobile-device ones, have no list counterpart, so for indexes
        ' 10 and 11 only the DataSet row count is checked.
        For i As Integer = 0 To sets.Length - 1
            Assert.True(sets(i).Tables(0).Rows.Count = 1 AndAlso (i >= lists.Length OrElse lists(i).Count = 1), "list " & i)
        Next

        cl = LoginWithRights(id).Client
        Try
            ' The password and the key are read back as the plain text given here, so the getters
            ' return what the add calls stored, decrypted.
            cl.addPassword(id, 0, "t", "u", "url", "secret", "")
            cl.addProductKey(id, "prod", "serial", "key", Now, "")
            Assert.StartsWith("secret" & vbNullChar, cl.getPasswordsA(id)(0))
            Assert.Equal("secret", cl.getPasswordsDS(id).Tables(0).Rows(0)("Password"))
            Assert.Equal("secret", cl.getPasswordsSearchDS(id, "url").Tables(0).Rows(0)("Password"))
            Assert.StartsWith("prod" & vbNullChar, cl.getProductKeysA(id)(0))
            Assert.Equal("key", cl.getProductKeysDS(id).Tables(0).Rows(0)("License"))
        Finally
            ' Detaches the shared test user from the class again, so later tests do not run with
            ' these rights.
            NoRights()
        End Try
    End Sub

    <Fact>
    Public Sub ClientIDByGuid()
        ' Default ToString keeps the dashes. A string argument to getClientID looks the client up
        ' by GUID, which NewClient sets to the name.
        Dim n As String = Guid.NewGuid.ToString
        Dim id As Integer = NewClient(n)
        Assert.Equal(id, TestDb.Login().Client.getClientID(n))
    End Sub

    <Fact>
    Public Sub ComputerAndUserListsJoinWithTheSeparatorExpression()
        Dim n As String = Guid.NewGuid.ToString
        Dim id As Integer = NewClient(n)
        ' A location no test makes, so no other test finds this computer beside its own.
        Dim comp As Object = TestDb.Query("INSERT INTO computers (ClientID, LocationID, Name, Username) VALUES (@p0, -7, @p1, 'u'); SELECT LAST_INSERT_ID()", id, n).Rows(0)(0)
        Dim user As Object = TestDb.Query("SELECT UserID FROM users WHERE Name = @p0", Setting("USER")).Rows(0)(0)
        Dim api As clsAPI = LoginWithRights(id)
        Try
            ' A computer entry is the name, ComputerID, Username and LocationID, joined by NUL
            ' characters.
            Assert.Equal(n & vbNullChar & comp & vbNullChar & "u" & vbNullChar & "-7", api.Client.getComputersA(id)(0))
            ' A user entry is the name, a NUL character and the UserID.
            Assert.True(api.User.getUsersA().Contains(Setting("USER") & vbNullChar & user))
        Finally
            NoRights()
        End Try
    End Sub

    <Fact>
    Public Sub LocationsOfAClientTakeALimit()
        Dim id As Integer = NewClient(Guid.NewGuid.ToString)
        ' Two locations, so that a limit of 1 has a row to leave out.
        TestDb.Query("INSERT INTO locations (ClientID, Name) VALUES (@p0, 'a'), (@p0, 'b')", id)
        Try
            Assert.Equal(1, LoginWithRights(id).Client.getLocationsDS(id, 1).Tables(0).Rows.Count)
        Finally
            NoRights()
        End Try
    End Sub

    <Fact>
    Public Sub ProductKeyIsStoredWithItsExpireDate()
        Dim id As Integer = NewClient(Guid.NewGuid.ToString)
        ' A time with seconds is used, so the check covers the time part and not just the date.
        TestDb.Login().Client.addProductKey(id, "p", "s", "k", New Date(2030, 1, 2, 3, 4, 5), "n")
        Assert.Equal(New Date(2030, 1, 2, 3, 4, 5), TestDb.Query("SELECT ExpireDate FROM productkeys WHERE ClientID = @p0", id).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PasswordSearchOverAllClientsDecryptsEachWithItsClientsKey()
        Dim api As clsAPI = TestDb.Login()
        Dim n As String = Guid.NewGuid.ToString
        ' Two clients share the name n, and each gets its own password text: "secret" followed by
        ' its ClientID.
        For Each id As Integer In {NewClient(n), NewClient(n)}
            api.Client.addPassword(id, 0, n, "u", "url", "secret" & id, "")
        Next
        ' ClientID 0 searches across all clients. Each row's Password must end in its own
        ' ClientID, so a row decrypted with the other client's key would fail.
        Dim rows As DataRowCollection = api.Client.getPasswordsSearchDS(0, n).Tables(0).Rows
        Assert.Equal(2, rows.Count)
        For Each r As DataRow In rows
            Assert.Equal("secret" & r("ClientID"), r("Password"))
        Next
    End Sub

    <Fact>
    Public Sub MobileDevicesAreSearchedSortedAndPagedByTheirInfoName()
        Dim n As String = Guid.NewGuid.ToString
        Dim id As Integer = NewClient(n)
        ' Inserted out of order, so the expected a, b, c shows the results are sorted by
        ' DeviceName.
        For Each name As String In {"c", "a", "b"}
            TestDb.Query("INSERT INTO mobiledevices (ClientID) VALUES (@p0); INSERT INTO mobiledeviceinfo (MobileID, DeviceName) VALUES (LAST_INSERT_ID(), @p1)", id, n & name)
        Next
        Dim cl As clsClient = TestDb.Login().Client
        Assert.Equal(n & "a," & n & "b," & n & "c", Names(cl.getMobileDevicesDS(0, n)))
        ' With a page size of 2, page 1 gives a and b, and page 2 gives the remaining c.
        Assert.Equal(n & "a," & n & "b", Names(cl.getMobileDevices(id, 1, 2)))
        Assert.Equal(n & "c", Names(cl.getMobileDevices(id, 2, 2)))
    End Sub

    Private Shared Function NewClient(ByVal name As String) As Integer
        Return TestDb.NewId("INSERT INTO clients (Name, GUID) VALUES (@p0, @p0)", name)
    End Function

    Private Shared Function Names(ByVal ds As DataSet) As String
        Dim items As New List(Of String)
        For Each r As DataRow In ds.Tables(0).Rows
            items.Add(r("DeviceName").ToString)
        Next
        Return String.Join(",", items)
    End Function

    ''' <summary>Logs in with a user class of ClassConfig, userread and every right on the client (made before Login).</summary>
    Private Shared Function LoginWithRights(ByVal clientID As Integer) As clsAPI
        ' Each call makes a new user class, so rights from earlier calls do not carry over.
        Dim userClass As Object = TestDb.Query("INSERT INTO userclasses (Permissions) VALUES (262148); SELECT LAST_INSERT_ID()").Rows(0)(0)
        ' The client's Permissions column is set to its own ID, which the new permissions row uses
        ' as PermID for the new class. The test user is tied to the class through its ClientID
        ' column.
        TestDb.Query("UPDATE clients SET Permissions = @p0 WHERE ClientID = @p0; INSERT INTO permissions (PermID, ClassID, Permission) VALUES (@p0, @p1, 4294967295); " &
            "UPDATE users SET ClientID = @p1 WHERE Name = @p2", clientID, userClass, Setting("USER"))
        Return TestDb.Login()
    End Function

    Private Shared Sub NoRights()
        ' Clearing ClientID detaches the test user from any class made by LoginWithRights.
        TestDb.Query("UPDATE users SET ClientID = '' WHERE Name = @p0", Setting("USER"))
    End Sub
End Class
