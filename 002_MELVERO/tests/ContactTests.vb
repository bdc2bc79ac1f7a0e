''' <summary>
''' Contacts through clsAPI.Contact, and the NetBiosName column that modContact reads.
''' </summary>
Public Class ContactTests

    <Fact>
    Public Sub CreateLoadSaveAndLists()
        Dim api As clsAPI = TestDb.Login()
        Dim n As String = Guid.NewGuid.ToString
        ' One batch creates a client and a location under it, and answers both IDs for the new
        ' contact.
        Dim ids As DataRow = TestDb.Query("INSERT INTO clients (Name) VALUES (@p0); INSERT INTO locations (ClientID, Name) VALUES (LAST_INSERT_ID(), @p0); " &
            "SELECT ClientID, LocationID FROM locations WHERE LocationID = LAST_INSERT_ID()", n).Rows(0)
        Dim id As Integer = api.Contact.Create(New clsContactInfo With {.ClientID = ids(0), .LocationID = ids(1), .FirstName = "F", .LastName = n, .GUID = n, .Last_Date = Now})
        Assert.Equal(n, TestDb.Query("SELECT LastName FROM contacts WHERE ContactID = @p0", id).Rows(0)(0))
        Dim c As clsContactInfo = api.Contact.Load_byGUID(n)
        ' Kept apart from the ContactID, so the ExternalID lookups cannot succeed by matching the
        ' ContactID.
        c.ExternalID = id + 1000000
        c.City = "B"
        api.Contact.Save(c)
        Assert.Equal("B", api.Contact.Load_byExternalID(id + 1000000).City)
        Assert.Equal(id, api.Contact.getContactID(id + 1000000))
        ' The string overload of getContactID finds the contact by GUID.
        Assert.Equal(id, api.Contact.getContactID(n))
        Assert.Equal(ids(0), api.Contact.getClientID(id))
        Assert.Equal(ids(1), api.Contact.getLocationID(id))
        ' getName joins first and last name with a space; a list entry adds a NUL character and
        ' the ContactID.
        Assert.Equal("F " & n, api.Contact.getName(id))
        Assert.Equal("B", api.Contact.getContactDR(id)("City"))
        Assert.True(api.Contact.getContactsA().Contains("F " & n & vbNullChar & id))
        Assert.Single(api.Contact.DataSet().Tables(0).Select("ContactID = " & id))
    End Sub

    <Fact>
    Public Sub NetBiosNameIsWrittenToItsColumn()
        Dim api As clsAPI = TestDb.Login()
        Dim c As New clsContactInfo With {.FirstName = "", .LastName = "", .NetBiosName = "PC1", .Last_Date = Now}
        ' Create answers the new ID; storing it on the info makes Save update that same row.
        c.ContactID = api.Contact.Create(c)
        Assert.Equal("PC1", api.Contact.Load_byID(c.ContactID).NetBiosName)
        c.NetBiosName = "PC2"
        api.Contact.Save(c)
        ' Read straight from the table, so the column itself is checked rather than a value the
        ' API returns.
        Assert.Equal("PC2", TestDb.Query("SELECT NetBiosName FROM contacts WHERE ContactID = @p0", c.ContactID).Rows(0)(0))
    End Sub
End Class
