Imports MySql.Data.MySqlClient

Public Class LoginTests

    <Fact>
    Public Sub LoginWithServerDetailsSetsEverySection()
        Dim api As clsAPI = TestDb.Login()
        ' Reflection over every public property of clsAPI checks that a login with server details
        ' sets each section.
        For Each prop In GetType(clsAPI).GetProperties()
            Assert.True(prop.GetValue(api) IsNot Nothing, prop.Name & " is not set")
        Next
        ' A wrong password gives False rather than an exception.
        Assert.False(New clsAPI().Login(Setting("USER"), "wrong password", Setting("SERVER"), CInt(Setting("PORT")), Setting("NAME")))
    End Sub

    <Fact>
    Public Sub LoginWithAnOpenConnectionReopensIt()
        ' Makes sure the test user exists before a connection is opened with its settings.
        TestDb.EnsureUser()
        Dim conn As New MySqlConnection(TestDb.ConnectionString())
        conn.Open()
        Dim api As New clsAPI
        Assert.True(api.Login(conn))
        Assert.Equal(Setting("USER").ToLower, api.User.Name.ToLower)
        Assert.Equal("1", api.SQL.ExecuteDataRow("select 1")(0).ToString)
        ' When the server drops the session, it reopens with the caller's settings, password included.
        TestDb.Query("KILL " & api.SQL.ExecuteDataRow("SELECT CONNECTION_ID()")(0).ToString)
        ' This query runs on the reopened session.
        Assert.Equal("2", api.SQL.ExecuteDataRow("select 2")(0).ToString)
    End Sub

    <Fact>
    Public Sub LoginFromAHostAgentAsRoot()
        Dim api As New clsAPI
        ' The cast selects the Login overload for an IDatabaseAgent; the host agent logs in as
        ' root.
        Assert.True(api.Login(CType(New LTClient.Host, EvvaLin.Interfaces.IDatabaseAgent)))
        Assert.Equal("root", api.User.Name)
    End Sub
End Class
