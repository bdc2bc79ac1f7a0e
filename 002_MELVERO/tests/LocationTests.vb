''' <summary>
''' Locations through clsAPI.Location.
''' </summary>
Public Class LocationTests

    <Fact>
    Public Sub CreateLoadSaveListsAndPasswords()
        Dim api As clsAPI = TestDb.Login()
        Dim n As String = Guid.NewGuid.ToString
        ' The client is inserted directly, so the location has a real ClientID to refer to.
        Dim client As Integer = CInt(TestDb.Query("INSERT INTO clients (Name) VALUES (@p0); SELECT LAST_INSERT_ID()", n).Rows(0)(0))
        ' ContactID 5 is only stored and read back through getContactID; no contact row is made
        ' for it.
        Dim id As Integer = api.Location.Create(New clsLocationInfo With {.ClientID = client, .ContactID = 5, .Name = n, .City = "A", .Last_Date = Now})
        Assert.Equal(n, TestDb.Query("SELECT Name FROM locations WHERE LocationID = @p0", id).Rows(0)(0))
        Dim l As clsLocationInfo = api.Location.Load_byID(id)
        l.City = "B"
        api.Location.Save(l)
        Assert.Equal("B", TestDb.Query("SELECT City FROM locations WHERE LocationID = @p0", id).Rows(0)(0))
        Assert.Equal(client, api.Location.getClientID(id))
        Assert.Equal(5, api.Location.getContactID(id))
        Assert.Equal(n, api.Location.getName(id))
        Assert.Equal("B", api.Location.getLocationDR(id)("City"))
        Assert.True(api.Location.getLocationsA().Contains(n & vbNullChar & id))
        Assert.Single(api.Location.DataSet().Tables(0).Select("LocationID = " & id))

        ' The password is added through Client with this location's ID. The Location getters find
        ' it by location and return the same plain secret, both in the list entry and in the
        ' DataSet.
        api.Client.addPassword(client, id, "t", "u", "url", "secret", "")
        Assert.StartsWith("secret" & vbNullChar, api.Location.getPasswordsA(id)(0))
        Assert.Equal("secret", api.Location.getPasswordsDS(id).Tables(0).Rows(0)("Password"))
    End Sub
End Class
