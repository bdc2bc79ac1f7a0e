''' <summary>
''' The API over the web control-center service, here the stand-in that .ci/webservice starts
''' at MELVERO_WEB_URL.
''' </summary>
Public Class WebModeTests

    ''' <summary>
    ''' The web URL is passed where Login otherwise takes the database server. SQL.Conn staying
    ''' Nothing shows that this mode opens no direct MySQL connection.
    ''' </summary>
    Private Shared Function WebLogin() As clsAPI
        TestDb.EnsureUser()
        Dim url As String = Environment.GetEnvironmentVariable("MELVERO_WEB_URL")
        Assert.False(String.IsNullOrEmpty(url), "MELVERO_WEB_URL is not set")
        Dim api As New clsAPI
        Assert.True(api.Login(Setting("USER"), Setting("PASSWORD"), url, CInt(Setting("PORT")), Setting("NAME")))
        Assert.Null(api.SQL.Conn)
        Return api
    End Function

    <Fact>
    Public Sub ClientAndRawSqlGoOverTheWebService()
        Dim api As clsAPI = WebLogin()
        Dim name As String = "Web client " & Guid.NewGuid.ToString("N")
        Dim id As Integer = api.Client.Create(New clsClientInfo With {.Name = name, .City = "Köln + Bonn", .Comment = ""})
        Assert.True(id > 0)
        ' The non-ASCII letter and the "+" must reach the table unchanged.
        Assert.Equal("Köln + Bonn", TestDb.Query("SELECT City FROM clients WHERE ClientID=@p0 AND Name=@p1", id, name).Rows(0)(0))
        Assert.Equal(name, api.Client.Load_byID(id).Name)

        ' Over the web service, Execute still answers the affected row count.
        Assert.Equal(1, api.SQL.Execute("UPDATE clients SET Zip='50 667' WHERE ClientID=" & id))
        api.SQL.CommandExecute("UPDATE clients SET Comment=?data WHERE ClientID=" & id, "?data", System.Text.Encoding.UTF8.GetBytes("blob ok"))
        Dim row As DataRow = api.SQL.ExecuteDataRow("SELECT Zip, Comment FROM clients WHERE ClientID=" & id)
        Assert.Equal("50 667", row("Zip"))
        ' The bytes passed to CommandExecute must read back from the text column as "blob ok".
        Assert.Equal("blob ok", TestDb.Query("SELECT Comment FROM clients WHERE ClientID=@p0", id).Rows(0)(0))
    End Sub

    ''' <summary>
    ''' getRowSet (a link's row) and GetRowsTable (a user's client and group rights, built over
    ''' several calls in temporary tables of the web session), with NUL sent as "%00".
    ''' </summary>
    <Fact>
    Public Sub RowSetAndKeyValueAnswersAreUnpacked()
        Dim api As clsAPI = WebLogin()
        Dim tag As String = Guid.NewGuid.ToString("N")
        Dim linkID As Integer = api.Link.Create("Web link" & vbNullChar & tag, "http://127.0.0.1/" & tag, "web")
        Dim link As Hashtable = api.Link.getLinkHT(linkID)
        ' The embedded NUL must survive, and every value comes back as a string, so LinkID is
        ' compared as text.
        Assert.Equal("Web link" & vbNullChar & tag, link("Name"))
        Assert.Equal(linkID.ToString, link("LinkID"))

        ' The next free PermID is MAX + 1, or 1 when the table is empty.
        Dim permID As Integer = CInt(TestDb.Query("SELECT IFNULL(MAX(PermID), 0) + 1 FROM permissions").Rows(0)(0))
        TestDb.Query("INSERT INTO userclasses (Permissions) VALUES (4)")
        Dim classID As Integer = CInt(TestDb.Query("SELECT MAX(ClassID) FROM userclasses").Rows(0)(0))
        ' The permission row ties the new class to PermID with Permission 2. The group and the
        ' client both carry that PermID.
        TestDb.Query("INSERT INTO permissions (PermID, ClassID, Permission) VALUES (@p0, @p1, 2)", permID, classID)
        TestDb.Query("INSERT INTO mastergroups (Name, Permissions) VALUES (@p0, @p1)", tag, permID)
        Dim groupID As Integer = CInt(TestDb.Query("SELECT GroupID FROM mastergroups WHERE Name=@p0", tag).Rows(0)(0))
        TestDb.Query("INSERT INTO clients (Name, Permissions) VALUES (@p0, @p1)", tag, permID)
        Dim clientID As Integer = CInt(TestDb.Query("SELECT ClientID FROM clients WHERE Name=@p0", tag).Rows(0)(0))
        ' The user's class goes in ClientID and its group in Secondary, both as text.
        TestDb.Query("INSERT INTO users (Name, ClientID, Secondary) VALUES (@p0, @p1, @p2)", tag, classID.ToString, groupID.ToString)
        Dim userID As Integer = CInt(TestDb.Query("SELECT UserID FROM users WHERE Name=@p0", tag).Rows(0)(0))

        Dim perm As New clsPermissions(userID, api.SQL)
        Assert.True(perm.ClientAccess(clsPermissions.ClientPermissions.EditInfo, clientID))
        ' The same setup must grant EditInfo on the client but refuse SendCommands.
        Assert.False(perm.ClientAccess(clsPermissions.ClientPermissions.SendCommands, clientID))
        Assert.True(perm.GroupAccess(clsPermissions.ComputerPermissions.EditInfo, groupID))
        ' The group is removed, as TestDb requires of tests that add groups. The link, class,
        ' permission, client and user rows stay.
        TestDb.Query("DELETE FROM mastergroups WHERE Name LIKE @p0", tag)
    End Sub
End Class
