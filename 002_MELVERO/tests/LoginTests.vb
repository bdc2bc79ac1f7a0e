Imports MySql.Data.MySqlClient

Public Class LoginTests

    <Fact>
    Public Sub LoginWithServerDetailsSetsEverySection()
        Dim api As clsAPI = TestDb.Login()
        For Each prop In GetType(clsAPI).GetProperties()
            Assert.True(prop.GetValue(api) IsNot Nothing, prop.Name & " is not set")
        Next
        Assert.False(New clsAPI().Login(Setting("USER"), "wrong password", Setting("SERVER"), CInt(Setting("PORT")), Setting("NAME")))
    End Sub

    <Fact>
    Public Sub LoginWithAnOpenConnectionReopensIt()
        TestDb.EnsureUser()
        Dim conn As New MySqlConnection(TestDb.ConnectionString())
        conn.Open()
        Dim api As New clsAPI
        Assert.True(api.Login(conn))
        Assert.Equal(Setting("USER").ToLower, api.User.Name.ToLower)
        Assert.Equal("1", api.SQL.ExecuteDataRow("select 1")(0).ToString)
    End Sub
End Class
