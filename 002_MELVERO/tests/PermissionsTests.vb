''' <summary>
''' Checks how clsPermissions combines a user's rights from the user class named in users.ClientID,
''' the groups named in users.Secondary, and the permissions rows that a client or group points to.
''' It also checks the SQL filters built from those rights. The first test builds a small set of
''' rows under one unique name: a class, two clients, and a computer inside a group. It then checks
''' each kind of access query against that set. The other tests cover a name with no users row and
''' the special name "root". Groups made by a test are deleted at its end.
''' </summary>
Public Class PermissionsTests

    <Fact>
    Public Sub NamedUserGetsTheRightsOfItsClassesGroupsAndClients()
        Dim api As clsAPI = TestDb.Login()
        ' The GUID in "N" form makes every row name unique to this run, so the LIKE delete at the
        ' end reaches only these rows.
        Dim name As String = "perm" & Guid.NewGuid.ToString("N")
        ' 2 ^ n sets bit n only, so n = 3 gives 8. CLng is needed because ^ yields a Double. The
        ' class grants clientread alone, which is why scriptread is expected to be refused.
        Dim classId As Integer = NewId("INSERT INTO userclasses (Permissions) VALUES (@p0)", CLng(2 ^ clsPermissions.UserPermissions.clientread))
        ' PermID is chosen here rather than generated, so the next free value is MAX + 1. IFNULL
        ' makes it 1 on an empty table. Two consecutive IDs are reserved: this one for the client
        ' and the next one for the group.
        Dim clientPermId As Integer = CInt(TestDb.Query("SELECT IFNULL(MAX(PermID),0)+1 FROM permissions").Rows(0)(0))
        Dim groupPermId As Integer = clientPermId + 1
        Dim clientId As Integer = NewId("INSERT INTO clients (Name, Permissions) VALUES (@p0, @p1)", name, clientPermId)
        ' This client has no Permissions value, which gives ClientAccess its negative case.
        Dim otherClientId As Integer = NewId("INSERT INTO clients (Name) VALUES (@p0)", name & "-other")
        Dim computerId As Integer = NewId("INSERT INTO computers (ClientID, Name) VALUES (@p0, @p1)", clientId, name)
        Dim groupId As Integer = NewId("INSERT INTO mastergroups (Name, Permissions, Control, ControlID) VALUES (@p0, @p1, 1, @p2)", name, groupPermId, clientId)
        ' Putting the computer into the group is what lets ComputerAccess on it follow from the
        ' group's permission row.
        TestDb.Query("INSERT INTO subgroups (GroupID, ComputerID) VALUES (@p0, @p1)", groupId, computerId)
        ' Both permission rows are tied to the same user class, so they apply only through that
        ' class. The client row grants EditInfo and the group row grants AllowVNC.
        TestDb.Query("INSERT INTO permissions (PermID, ClassID, Permission) VALUES (@p0, @p2, @p3), (@p1, @p2, @p4)", clientPermId, groupPermId, classId,
                     CLng(2 ^ clsPermissions.ClientPermissions.EditInfo), CLng(2 ^ clsPermissions.ComputerPermissions.AllowVNC))
        ' Both columns hold lists as text, so the single IDs are written as strings.
        TestDb.Query("INSERT INTO users (Name, ClientID, Secondary) VALUES (@p0, @p1, @p2)", name, classId.ToString, groupId.ToString)

        Dim perm As New clsPermissions(name, api.SQL)

        Assert.True(perm.SystemAccess(clsPermissions.UserPermissions.clientread))
        Assert.False(perm.SystemAccess(clsPermissions.UserPermissions.scriptread))
        Assert.True(perm.ClientAccess(clsPermissions.ClientPermissions.EditInfo, clientId))
        Assert.False(perm.ClientAccess(clsPermissions.ClientPermissions.EditInfo, otherClientId))
        Assert.True(perm.ComputerAccess(clsPermissions.ComputerPermissions.AllowVNC, computerId))
        ' Install is never granted in any row, so being in the group yields only AllowVNC.
        Assert.False(perm.ComputerAccess(clsPermissions.ComputerPermissions.Install, computerId))
        Assert.True(perm.GroupAccess(clsPermissions.ComputerPermissions.AllowVNC, groupId))
        Assert.Contains("UserSec Where UserID=" & perm.UserID, perm.ClientWhere("AND"))
        ' Both code paths must produce the same SQL text for the same user and table alias.
        Assert.Equal(perm.ClientWhere("AND", False, "Clients"), api.User.getUserPermissions(perm.UserID, "Clients"))

        perm.GetAccessGroups = "0"
        Assert.Equal("0", perm.AccessGroups)
        TestDb.Query("DELETE FROM mastergroups WHERE Name LIKE @p0", name)
    End Sub

    <Fact>
    Public Sub UnknownUserReachesNoClient()
        Dim api As clsAPI = TestDb.Login()
        TestDb.NewId("INSERT INTO clients (Name) VALUES (@p0)", "unknown" & Guid.NewGuid.ToString("N"))
        Dim nobody As New clsPermissions("nobody" & Guid.NewGuid.ToString("N"), api.SQL)
        ' "WHERE TRUE" lets the fragment, which begins with the joiner "AND", be appended
        ' directly. A client was just inserted, so an empty result shows the filter excludes rows
        ' rather than the table being empty.
        Assert.Empty(api.SQL.ExecuteDataTable("SELECT ClientID FROM clients WHERE TRUE" & nobody.ClientWhere("AND", False, "Clients")).Tables(0).Rows)
    End Sub

    <Fact>
    Public Sub RootReachesEverythingAndEveryGroup()
        Dim api As clsAPI = TestDb.Login()
        Dim groupId As Integer = NewId("INSERT INTO mastergroups (Name) VALUES (@p0)", "root" & Guid.NewGuid.ToString("N"))
        Dim root As New clsPermissions("root", api.SQL)
        Assert.True(root.SystemAccess(clsPermissions.UserPermissions.SuperAdmin))
        ' 12345 is an arbitrary client ID, so root's access does not depend on any row existing.
        Assert.True(root.ClientAccess(clsPermissions.ClientPermissions.PasswordDel, 12345))
        ' An empty fragment means no restriction at all when appended to a query.
        Assert.Equal("", root.ClientWhere("AND"))
        Assert.Equal("", root.GetAccessGroups)
        ' Commas at either end of AccessGroups are trimmed so the IN list parses. The newly made
        ' group must be inside that list.
        Dim groups As DataSet = api.SQL.ExecuteDataTable("Select GroupID From MasterGroups Where GroupID in (" & root.AccessGroups.Trim(","c) & ")")
        Assert.Contains(groups.Tables(0).Rows.Cast(Of DataRow), Function(r) CInt(r(0)) = groupId)
        TestDb.Query("DELETE FROM mastergroups WHERE GroupID = @p0", groupId)
    End Sub
End Class
