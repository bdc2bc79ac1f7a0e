''' <summary>Audit entries, configuration values, application lists and remote command names.</summary>
Public Class SystemTests

    <Fact>
    Public Sub AuditActionIsStored()
        Dim message As String = "it's " & Guid.NewGuid.ToString("N")
        ' The arguments land as UserID 7, AuditAction 3 and ID 42. The select below orders the
        ' columns as UserID, ID, AuditAction, Undo, which gives "7,42,3,...". The single quotes in
        ' the message and the undo text must reach the table unchanged.
        TestDb.Login().Audit.LogAuditAction(7, 3, message, 42, "set 'x' back")
        Dim row As DataRow = TestDb.Query("select UserID, ID, AuditAction, `Undo` from h_users where Message=@p0", message).Rows(0)
        Assert.Equal("7,42,3,set 'x' back", String.Join(",", row.ItemArray))
    End Sub

    <Fact>
    Public Sub ConfigValuesAreRead()
        Dim site As String = "site " & Guid.NewGuid.ToString("N")
        ' This changes every config row before Login. VNCParams is expected to be RedirHostName
        ' and RedirPort joined by ":", then "|" and RedirPasscode.
        TestDb.Query("update config set SiteName=@p0, RedirHostName='redir.example.invalid', RedirPort=5900, RedirPasscode=77, LastUpdate='2021-03-04 05:06:07'", site)
        Dim config = TestDb.Login().Config
        Assert.Equal(site, config.SiteName)
        Assert.Equal(5900, config.RedirPort)
        Assert.Equal("redir.example.invalid:5900|77", config.VNCParams)
        Assert.Equal(New Date(2021, 3, 4, 5, 6, 7), config.LastUpdate)
    End Sub

    <Fact>
    Public Sub ApplicationsAreAddedListedAndRemoved()
        Dim app As String = "app" & Guid.NewGuid.ToString("N")
        Dim lists = TestDb.Login().AppList
        Dim white = lists.WhiteList_Add(app)
        Dim black = lists.BlackList_Add(app)
        ' WhiteListA separates name and ID with Chr(0) when no separator is given. BlackListA uses
        ' the quoted '|' it is passed.
        Assert.Contains(app & Chr(0) & white, lists.WhiteListA().Cast(Of String))
        Assert.Contains(app & "|" & black, lists.BlackListA("'|'").Cast(Of String))
        Assert.Equal(1, lists.WhiteList_Remove(white))
        Assert.Equal(1, lists.BlackList_Remove(black))
        Assert.Equal(0, TestDb.Query("select ID from applicationwhitelist where Name=@p0 union all select ID from applicationblacklist where Name=@p0", app).Rows.Count)
    End Sub

    <Fact>
    Public Sub RemoteCommandNamesAreListed()
        Dim names = New clsCommand(TestDb.Login().SQL).getCommandsA("|")
        Assert.Equal("Update|", names(0))
        ' getServices must be directly followed by FastTalk in the list.
        Assert.Equal(names.IndexOf("getServices|") + 1, names.IndexOf("FastTalk|"))
        ' With no clsDB the names still come back, and the default separator is Chr(0).
        Assert.Equal("Execute" & Chr(0), New clsCommand(Nothing).getCommandsA()(1))
    End Sub
End Class
