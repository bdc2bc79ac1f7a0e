''' <summary>
''' Checks what clsUser loads at login and the per-user lists it gives of users, tickets, timers,
''' time slips and projects. UserJob briefly rewrites the test user's row so Login loads a class
''' with read rights, a fresh Email and a MapiProfile, then restores the row right after Login.
''' UserListsOfNumbersAreText checks that the default lists join numbers as text with a NUL
''' separator.
''' </summary>
Public Class UserTests

    <Fact>
    Public Sub UserJob()
        Dim u As String = Guid.NewGuid.ToString("N").Substring(0, 10)
        TestDb.EnsureUser()
        Dim name As String = Setting("USER")
        Dim old As DataRow = TestDb.Query("SELECT ClientID, Email, MapiProfile FROM users WHERE Name=@p0", name).Rows(0)
        ' userread (bit 18) through a class of the test's own, for getUsersA.
        Dim cls As Integer = CInt(TestDb.Query("INSERT INTO userclasses (Permissions) VALUES (262144); SELECT LAST_INSERT_ID()").Rows(0)(0))
        ' The class number goes into the ClientID column of the user's row.
        TestDb.Query("UPDATE users SET ClientID=@p1, Email=@p2, MapiProfile=@p3 WHERE Name=@p0", name, cls.ToString, u & "@x.example.com", "m" & u)
        Dim api As clsAPI
        Try
            api = TestDb.Login()
        Finally
            ' The row is restored straight after Login, so the Email and MapiProfile checked below
            ' can only be what Login loaded.
            TestDb.Query("UPDATE users SET ClientID=@p1, Email=@p2, MapiProfile=@p3 WHERE Name=@p0", name, old(0), old(1), old(2))
        End Try
        Dim me_ As Integer = api.User.ID
        Assert.Equal(me_, CInt(TestDb.Query("SELECT UserID FROM users WHERE Name=@p0", name).Rows(0)(0)))
        Assert.Equal({u & "@x.example.com", "m" & u}, {api.User.Email, api.User.MapiProfile})
        Assert.Equal(me_, api.User.getUserID(name))
        ' Each getUsersA entry starts with the user name and ends with the UserID.
        Assert.Contains(api.User.getUsersA().Cast(Of String), Function(s) s.StartsWith(name) AndAlso s.EndsWith(me_.ToString))

        Dim client As Integer = CInt(TestDb.Query("INSERT INTO clients (Name) VALUES (@p0); SELECT LAST_INSERT_ID()", "c" & u).Rows(0)(0))
        Dim ticket As Integer = api.Ticket.Create(client, 0, 0, "r" & u, "", "s" & u, clsTicket.TicketPriority.Low, "", UserID:=me_)
        Dim st As Integer = 1000000 + ticket
        TestDb.Query("INSERT INTO ticketstatus VALUES (@p0, @p1); UPDATE tickets SET Status=@p0 WHERE TicketID=@p2", st, "st" & u, ticket)
        ' TicketsA takes the separator, then the status number as a string, and gives rows shaped
        ' like getTicketsA.
        Assert.Equal({"s" & u & "|" & ticket & "|c" & u & "|st" & u & "|r" & u}, api.User.TicketsA("'|'", st.ToString).ToArray)
        Assert.Equal("s" & u, api.User.TicketsDS(ticket).Tables(0).Rows(0)("Subject"))
        Dim timer As Integer = api.Timer.Create(me_, Now, Now, 0, 0, ticket, "")
        Assert.Equal("c" & u, api.User.TimersDS(timer).Tables(0).Rows(0)("ClientName"))
        Dim slip As Integer = api.TimeSlip.Create(me_, client, 0, ticket, 0, 5, 0, Now, "", 0, clsTimeSlip.TimeSlipCategory.Other)
        Assert.Single(api.User.TimeSlipsDS.Tables(0).Select("TimeSlipID=" & slip))
        Dim project As Integer = api.Project.Create(New clsProjectInfo With {.Name = "p" & u, .Description = "", .Last_User = "", .Leader = me_})
        Assert.Single(api.User.ProjectsDS.Tables(0).Select("ProjectID=" & project))
    End Sub

    <Fact>
    Public Sub UserListsOfNumbersAreText()
        Dim api As clsAPI = TestDb.Login(), me_ As Integer = api.User.ID
        Dim ticket As Integer = api.Ticket.Create(0, 0, 0, "", "", "t", clsTicket.TicketPriority.Low, "")
        Dim item As Integer = api.Ticket.CreateItem(ticket, clsTicket.TicketType.CommentAdded, "c", "", me_, 0, 0)
        Dim slip As Integer = api.TimeSlip.Create(me_, 0, 0, ticket, 3, 4, 0, Now, "", 0, clsTimeSlip.TimeSlipCategory.Other)
        Assert.Contains(ticket & vbNullChar & item, api.User.TicketDataA().ToArray)
        ' TimeSlipsA gives hours and minutes as "3:4", then NUL and the TimeSlipID.
        Assert.Contains("3:4" & vbNullChar & slip, api.User.TimeSlipsA().ToArray)
    End Sub
End Class
