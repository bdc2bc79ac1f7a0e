''' <summary>Scripts, reports, simple searches and groups: reads bound to the user's rights.</summary>
Public Class ScriptSearchGroupTests

    ''' <summary>Logs in with the test user in a new user class of the given rights and in the given
    ''' groups (users.ClientID holds the classes, users.Secondary the groups), then puts them back.</summary>
    Private Shared Sub AsUserWith(ByVal rights As Long, ByVal groups As String, ByVal body As Action(Of clsAPI))
        ' The user row must exist before its current values are read for restoring.
        TestDb.EnsureUser()
        Dim user As DataRow = TestDb.Query("select UserID, ClientID, Secondary from users where Name=@p0", Setting("USER")).Rows(0)
        ' Both statements run in one call, so last_insert_id returns the new class ID on the same
        ' connection.
        Dim classID = TestDb.Query("insert into userclasses (Permissions) values (@p0); select last_insert_id()", rights).Rows(0)(0)
        TestDb.Query("update users set ClientID=@p0, Secondary=@p1 where UserID=@p2", classID.ToString, groups, user("UserID"))
        ' The Finally block restores the user's original class and groups even when an assertion
        ' in the body fails, so later tests see the original rights.
        Try
            body(TestDb.Login())
        Finally
            TestDb.Query("update users set ClientID=@p0, Secondary=@p1 where UserID=@p2", user("ClientID"), user("Secondary"), user("UserID"))
        End Try
    End Sub

    Private Shared Function Scheduled(ByVal scriptID As Integer) As DataTable
        ' The descending order puts computer rows first, then location rows, then client rows,
        ' which gives the expected list a fixed order.
        Return TestDb.Query("select ComputerID, LocationID, ClientID, GroupID, Parameters, Priority from scheduledscripts where ScriptID=@p0 order by ComputerID desc, LocationID desc, ClientID desc", scriptID)
    End Function

    <Fact>
    Public Sub ScriptsAreListedAndScheduled()
        Dim name As String = "script " & Guid.NewGuid.ToString("N")
        Dim agentScript = NewID("insert into lt_scripts (ScriptName, ComputerScript) values (@p0, 1)", name & " a")
        NewID("insert into lt_scripts (ScriptName) values (@p0)", name & " b")
        AsUserWith(CLng(2 ^ clsPermissions.UserPermissions.scriptread), "", Sub(api)
            ' Both scripts match the name, but the True argument keeps only the one flagged
            ' ComputerScript.
            Assert.Equal(2, api.Script.getScripts(name).Tables(0).Rows.Count)
            Dim rows = api.Script.getScripts(name, True).Tables(0).Rows
            Assert.Equal(name & " a", Assert.Single(rows.Cast(Of DataRow))("Name"))
            Assert.Contains(name & " b", api.Script.getScripts().Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("Name").ToString))
            ' The arguments after the date are computer, location, client and group, and omitted
            ' ones are stored as 0.
            Assert.True(api.Script.runScript(agentScript, Now, 11, 12, 13, 14))
            Assert.True(api.Script.runScript(agentScript, Now, , 12, 13, 14))
            Assert.True(api.Script.runScript(agentScript, Now, , , 13))
            Assert.True(api.Script.runScript(agentScript, Now, GroupID:=14, HighPriority:=True))
        End Sub)
        Dim targets = Scheduled(agentScript).Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray))
        ' When a computer is given, only the computer is stored, as in "11,0,0,0". Without one,
        ' location, client and group are kept as passed. Priority is 6, or 10 with HighPriority.
        Assert.Equal({"11,0,0,0,,6", "0,12,13,14,,6", "0,0,13,0,,6", "0,0,0,14,,10"}, targets)
    End Sub

    <Fact>
    Public Sub ReportIsListedAndSentByEmailThroughThePackedScript()
        Dim name As String = "report " & Guid.NewGuid.ToString("N")
        Dim reportID = NewID("insert into reports (Name) values (@p0)", name)
        ' The script is deleted so that SendReportToEmail has to recreate it from the packed copy.
        TestDb.Query("delete from lt_scripts where ScriptName='Run Report From Phone'")
        Dim api = TestDb.Login()
        Assert.Equal({reportID & "|" & name}, api.Reports.getReportsA(name).ToArray)
        Assert.True(api.Reports.SendReportToEmail(31, name, "boss@example.invalid"))
        Dim script As DataRow = TestDb.Query("select ScriptID, ScriptData from lt_scripts where ScriptName='Run Report From Phone'").Rows(0)
        Assert.Contains("<Param1>@reportname@</Param1>", script("ScriptData").ToString)
        Dim run As DataRow = Scheduled(CInt(script("ScriptID"))).Rows(0)
        ' 31 lands in the ClientID column. Parameters are name=value pairs, each ending in "|",
        ' and the run gets priority 10.
        Assert.Equal("0,0,31,0,reportname=" & name & "|emailto=boss@example.invalid|,10", String.Join(",", run.ItemArray))
    End Sub

    <Fact>
    Public Sub PackedReportScriptGetsAGuid()
        TestDb.Query("delete from lt_scripts where ScriptName='Run Report From Phone'")
        Assert.True(TestDb.Login().Reports.SendReportToEmail(32, "any", "boss@example.invalid"))
        Dim stored = TestDb.Query("select ScriptGuid from lt_scripts where ScriptName='Run Report From Phone'").Rows(0)(0)
        ' The stored value is passed as the failure message, so a bad Guid is shown when the check
        ' fails.
        Assert.True(Guid.TryParse(stored.ToString, Nothing), stored.ToString)
    End Sub

    <Fact>
    Public Sub SimpleSearchesFindTheRecordsMade()
        Dim tag As String = "srch" & Guid.NewGuid.ToString("N").Substring(0, 12)
        Dim client = NewID("insert into clients (Name) values (@p0)", tag)
        Dim location = NewID("insert into locations (ClientID, Name) values (@p0, @p1)", client, tag)
        ' The IDs are listed in the same order as the searches below, so the two sequences are
        ' compared item by item.
        Dim ids As Integer() = {client,
            NewID("insert into contacts (ClientID, LocationID, LastName) values (@p0, @p1, @p2)", client, location, tag),
            NewID("insert into computers (ClientID, LocationID, Name) values (@p0, @p1, @p2)", client, location, tag),
            location,
            NewID("insert into networkdevices (LocationID, Name) values (@p0, @p1)", location, tag),
            NewID("insert into passwords (ClientID, Title) values (@p0, @p1)", client, tag),
            NewID("insert into productkeys (ClientID, ProductName) values (@p0, @p1)", client, tag),
            NewID("insert into tickets (ClientID, Subject) values (@p0, @p1)", client, tag)}
        ' A second client whose name starts with the tag makes the client search match twice.
        NewID("insert into clients (Name) values (@p0)", tag & "b")
        AsUserWith(CLng(2 ^ clsPermissions.UserPermissions.ClassConfig), "", Sub(api)
            Dim s = api.SearchProcedure
            Dim found = {s.ClientSimpleSearch(tag, 1, 1), s.ContactSimpleSearch(tag), s.ComputerSimpleSearch(tag), s.LocationSimpleSearch(tag),
                         s.NetworkDevicesimpleSearch(tag), s.PasswordSimpleSearch(tag), s.ProductkeySimpleSearch(tag), s.TicketSimpleSearch(tag)}
            ' Assert.Single fails unless each search returns exactly one row. Column 0 is taken as
            ' that record's ID.
            Assert.Equal(ids, found.Select(Function(ds) CInt(Assert.Single(ds.Tables(0).Rows.Cast(Of DataRow))(0))))
            ' With 2, 1 the client search returns the second match, the client whose name ends in
            ' "b".
            Assert.Equal(tag & "b", s.ClientSimpleSearch(tag, 2, 1).Tables(0).Rows(0)("Name"))
        End Sub)
    End Sub

    <Fact>
    Public Sub GroupsOfTheUserAreListed()
        Dim tag As String = "grp" & Guid.NewGuid.ToString("N")
        Dim a = NewID("insert into mastergroups (Name, FullName) values (@p0, @p0)", tag & "a")
        Dim b = NewID("insert into mastergroups (Name, FullName) values (@p0, @p0)", tag & "b")
        NewID("insert into mastergroups (Name, FullName) values (@p0, @p0)", tag & "c")
        ' The user belongs to groups a and b only, so group c must never be listed.
        AsUserWith(0, a & "," & b, Sub(api)
            Dim names = Function(ds As DataSet) ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("Name").ToString)
            Assert.Equal({tag & "b"}, names(api.Groups.getGroups(b)))
            Assert.Equal({tag & "a", tag & "b"}, names(api.Groups.getGroups(, tag)))
            ' With the extra arguments 1, 1, only the second of the two matches comes back.
            Assert.Equal({tag & "b"}, names(api.Groups.getGroups(, tag, 1, 1)))
        End Sub)
        ' The LIKE pattern removes all three groups, including c, which the user could not see.
        TestDb.Query("DELETE FROM mastergroups WHERE Name LIKE @p0", tag & "%")
    End Sub
End Class
