''' <summary>
''' Clients (J4) through clsAPI.Client, and the faults mended in modClient, clsClient and clsUser.
''' </summary>
Public Class ClientTests

    <Fact>
    Public Sub CreateLoadSaveListRelatedListsPasswordsAndKeys()
        Dim api As clsAPI = TestDb.Login()
        Dim n As String = "c" & Guid.NewGuid.ToString("N")
        Dim id As Integer = api.Client.Create(New clsClientInfo With {.Name = n, .GUID = n, .City = "A", .Last_Date = Now})
        Assert.Equal(n, TestDb.Query("SELECT Name FROM clients WHERE ClientID = @p0", id).Rows(0)(0))
        Dim c As clsClientInfo = api.Client.Load_byGUID(n)
        c.ExternalID = id + 1000000
        c.City = "B"
        api.Client.Save(c)
        Assert.Equal("B", api.Client.Load_byExternalID(id + 1000000).City)
        Assert.Equal(n, api.Client.Load_byID(id).Name)
        Assert.Equal(id, api.Client.getClientID(id + 1000000))
        Assert.Equal(n, api.Client.getName(id))
        Assert.Equal("B", api.Client.getClientDR(id)("City"))
        Assert.True(api.Client.getClientsA().Contains(n & vbNullChar & id))
        Assert.Single(api.Client.DataSet().Tables(0).Select("ClientID = " & id))
        Assert.Single(api.Client.getClientsByLettersDS().Tables("ClientsAE").Select("ClientID = " & id))

        TestDb.Query("INSERT INTO locations (ClientID, Name) VALUES (@p0, @p1); INSERT INTO computers (ClientID, LocationID, Name) VALUES (@p0, LAST_INSERT_ID(), @p1); " &
            "INSERT INTO agents (ClientID, Name) VALUES (@p0, @p1); INSERT INTO alerts (ClientID) VALUES (@p0); INSERT INTO contacts (ClientID, LastName) VALUES (@p0, @p1); " &
            "INSERT INTO documents (ClientID, Name) VALUES (@p0, @p1); INSERT INTO projects (ClientID, Name) VALUES (@p0, @p1); INSERT INTO tickets (ClientID, Subject) VALUES (@p0, @p1); " &
            "INSERT INTO timeslips (ClientID) VALUES (@p0); INSERT INTO users (ClientID, Name) VALUES (@p0, @p1); INSERT INTO mobiledevices (ClientID) VALUES (@p0)", id, n)
        Dim cl As clsClient = api.Client
        Dim lists() As ArrayList = {cl.getAgentsA(id), cl.getAlertsA(id), cl.getComputersA(id), cl.getContactsA(id), cl.getDocumentsA(id), cl.getLocationsA(id), cl.getProjectsA(id), cl.getTicketsA(id), cl.getTimeSlipsA(id), cl.getUsersA(id)}
        Dim sets() As DataSet = {cl.getAgentsDS(id), cl.getAlertsDS(id), cl.getComputersDS(id), cl.getContactsDS(id), cl.getDocumentsDS(id), cl.getLocationsDS(id), cl.getProjectsDS(id), cl.getTicketsDS(id), cl.getTimeSlipsDS(id), cl.getUsersDS(id), cl.getMobileDevices(id), cl.getMobileDevicesDS(id)}
        For i As Integer = 0 To lists.Length - 1
            Assert.True(lists(i).Count = 1, "list " & i)
        Next
        For i As Integer = 0 To sets.Length - 1
            Assert.True(sets(i).Tables(0).Rows.Count = 1, "data set " & i)
        Next

        api = LoginWithRights(id)
        Try
            api.Client.addPassword(id, 0, "t", "u", "url", "secret", "notes")
            api.Client.addProductKey(id, "prod", "serial", "key", Now, "notes")
            Assert.StartsWith("secret" & vbNullChar, api.Client.getPasswordsA(id)(0))
            Assert.Equal("secret", api.Client.getPasswordsDS(id).Tables(0).Rows(0)("Password"))
            Assert.Equal("secret", api.Client.getPasswordsSearchDS(id, "url").Tables(0).Rows(0)("Password"))
            Assert.StartsWith("prod" & vbNullChar, api.Client.getProductKeysA(id)(0))
            Assert.Equal("key", api.Client.getProductKeysDS(id).Tables(0).Rows(0)("License"))
        Finally
            NoRights()
        End Try
    End Sub

    <Fact>
    Public Sub ClientIDByGuid()
        Dim n As String = Guid.NewGuid.ToString
        Dim id As Integer = NewClient(n)
        Assert.Equal(id, TestDb.Login().Client.getClientID(n))
    End Sub

    <Fact>
    Public Sub ComputerAndUserListsJoinWithTheSeparatorExpression()
        Dim n As String = Guid.NewGuid.ToString
        Dim id As Integer = NewClient(n)
        Dim comp As Object = TestDb.Query("INSERT INTO computers (ClientID, LocationID, Name, Username) VALUES (@p0, 7, @p1, 'u'); SELECT LAST_INSERT_ID()", id, n).Rows(0)(0)
        Dim user As Object = TestDb.Query("SELECT UserID FROM users WHERE Name = @p0", Setting("USER")).Rows(0)(0)
        Dim api As clsAPI = LoginWithRights(id)
        Try
            Assert.Equal(n & vbNullChar & comp & vbNullChar & "u" & vbNullChar & "7", api.Client.getComputersA(id)(0))
            Assert.True(api.User.getUsersA().Contains(Setting("USER") & vbNullChar & user))
        Finally
            NoRights()
        End Try
    End Sub

    <Fact>
    Public Sub LocationsOfAClientTakeALimit()
        Dim id As Integer = NewClient(Guid.NewGuid.ToString)
        TestDb.Query("INSERT INTO locations (ClientID, Name) VALUES (@p0, 'a'), (@p0, 'b')", id)
        Assert.Equal(1, TestDb.Login().Client.getLocationsDS(id, 1).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ProductKeyIsStoredWithItsExpireDate()
        Dim id As Integer = NewClient(Guid.NewGuid.ToString)
        TestDb.Login().Client.addProductKey(id, "p", "s", "k", New Date(2030, 1, 2, 3, 4, 5), "n")
        Assert.Equal(New Date(2030, 1, 2, 3, 4, 5), TestDb.Query("SELECT ExpireDate FROM productkeys WHERE ClientID = @p0", id).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PasswordSearchOverAllClientsDecryptsEachWithItsClientsKey()
        Dim api As clsAPI = TestDb.Login()
        Dim n As String = Guid.NewGuid.ToString
        For Each id As Integer In {NewClient(n), NewClient(n)}
            api.Client.addPassword(id, 0, n, "u", "url", "secret" & id, "")
        Next
        Dim rows As DataRowCollection = api.Client.getPasswordsSearchDS(0, n).Tables(0).Rows
        Assert.Equal(2, rows.Count)
        For Each r As DataRow In rows
            Assert.Equal("secret" & r("ClientID"), r("Password"))
        Next
    End Sub

    <Fact>
    Public Sub MobileDevicesAreSearchedAndSortedByTheirInfoName()
        Dim n As String = Guid.NewGuid.ToString
        NewDevices(NewClient(n), n & "b", n & "a")
        Assert.Equal(n & "a," & n & "b", Names(TestDb.Login().Client.getMobileDevicesDS(0, n)))
    End Sub

    <Fact>
    Public Sub MobileDevicesOfAClientComeInPages()
        Dim id As Integer = NewClient(Guid.NewGuid.ToString)
        NewDevices(id, "c", "a", "b")
        Dim api As clsAPI = TestDb.Login()
        Assert.Equal("a,b", Names(api.Client.getMobileDevices(id, 1, 2)))
        Assert.Equal("c", Names(api.Client.getMobileDevices(id, 2, 2)))
    End Sub

    Private Shared Function NewClient(ByVal name As String) As Integer
        Return CInt(TestDb.Query("INSERT INTO clients (Name, GUID) VALUES (@p0, @p0); SELECT LAST_INSERT_ID()", name).Rows(0)(0))
    End Function

    Private Shared Sub NewDevices(ByVal clientID As Integer, ByVal ParamArray names() As String)
        For Each name As String In names
            TestDb.Query("INSERT INTO mobiledevices (ClientID) VALUES (@p0); INSERT INTO mobiledeviceinfo (MobileID, DeviceName) VALUES (LAST_INSERT_ID(), @p1)", clientID, name)
        Next
    End Sub

    Private Shared Function Names(ByVal ds As DataSet) As String
        Dim items As New List(Of String)
        For Each r As DataRow In ds.Tables(0).Rows
            items.Add(r("DeviceName").ToString)
        Next
        Return String.Join(",", items)
    End Function

    ''' <summary>
    ''' Logs in again with a user class of ClassConfig and userread that has every right on the
    ''' client. Rights are built at Login, so the client must exist first. NoRights undoes it.
    ''' </summary>
    Private Shared Function LoginWithRights(ByVal clientID As Integer) As clsAPI
        Dim userClass As Object = TestDb.Query("INSERT INTO userclasses (Permissions) VALUES (262148); SELECT LAST_INSERT_ID()").Rows(0)(0)
        TestDb.Query("UPDATE clients SET Permissions = @p0 WHERE ClientID = @p0; INSERT INTO permissions (PermID, ClassID, Permission) VALUES (@p0, @p1, 4294967295); " &
            "UPDATE users SET ClientID = @p1 WHERE Name = @p2", clientID, userClass, Setting("USER"))
        Return TestDb.Login()
    End Function

    Private Shared Sub NoRights()
        TestDb.Query("UPDATE users SET ClientID = '' WHERE Name = @p0", Setting("USER"))
    End Sub
End Class
