''' <summary>
''' Exercises the project API against the database. ProjectJob creates, loads and saves a project
''' and sets its leader, then reads back the tickets and time slips linked to it by project ID.
''' ProjectFaults checks the order in which tickets are listed and the second argument of
''' getTimeSlipsDS. Each test names its rows with a short GUID fragment so that runs do not collide.
''' </summary>
Public Class ProjectTests

    <Fact>
    Public Sub ProjectJob()
        Dim u As String = Guid.NewGuid.ToString("N").Substring(0, 10), api As clsAPI = TestDb.Login()
        ' Started carries a time of day, so the load below checks that the time survives the round
        ' trip and not just the date.
        Dim info As New clsProjectInfo With {.ClientID = 3, .Name = "p" & u, .Description = "d", .Started = #2021-02-03 04:05:06#, .Finished = #2021-03-01#, .DueDate = #2021-04-01#, .Last_User = "me", .Last_Date = #2021-02-03#}
        Dim id As Integer = api.Project.Create(info)
        Assert.Equal("p" & u, TestDb.Query("SELECT Name FROM projects WHERE ProjectID=@p0", id).Rows(0)(0))
        Dim loaded As clsProjectInfo = api.Project.Load_byID(id)
        Assert.Equal({"p" & u, "d"}, {loaded.Name, loaded.Description})
        Assert.Equal(#2021-02-03 04:05:06#, loaded.Started)
        loaded.Description = "e" & u
        ' Save and setLeader are each expected to return 1 for the one project touched.
        Assert.Equal(1, api.Project.Save(loaded))
        Assert.Equal(1, api.Project.setLeader(id, 42))
        Dim row As DataRow = TestDb.Query("SELECT Description, Leader FROM projects WHERE ProjectID=@p0", id).Rows(0)
        ' Both values are compared as strings so the check does not depend on the column types.
        Assert.Equal({"e" & u, "42"}, {row(0).ToString, row(1).ToString})

        Dim ticket As Integer = api.Ticket.Create(0, 0, id, "", "", "t" & u, clsTicket.TicketPriority.Low, "")
        ' The slip is given 1 and 30, which the listing below renders as "1:30", so these two
        ' arguments are hours and minutes.
        Dim slip As Integer = api.TimeSlip.Create(0, 0, id, ticket, 1, 30, 0, Now, "w" & u, 0, clsTimeSlip.TimeSlipCategory.Internal)
        Assert.Equal(ticket, CInt(api.Project.getTicketsDS(id).Tables(0).Rows(0)("TicketID")))
        ' "'|'" is a quoted SQL literal used as the separator between the fields of each entry.
        Assert.Equal({"1:30|" & slip}, api.Project.getTimeSlipsA(id, "'|'").ToArray)
        Assert.Equal(slip, CInt(api.Project.getTimeSlipsDS(id).Tables(0).Rows(0)("TimeSlipID")))
    End Sub

    <Fact>
    Public Sub ProjectFaults()
        Dim u As String = Guid.NewGuid.ToString("N").Substring(0, 10), api As clsAPI = TestDb.Login()
        Dim id As Integer = api.Project.Create(New clsProjectInfo With {.Name = "p" & u, .Description = "", .Last_User = ""})
        Dim b As Integer = api.Ticket.Create(0, 0, id, "", "", "b" & u, clsTicket.TicketPriority.Low, "")
        ' b is created before a, so the expected a-then-b order shows that the listing does not
        ' follow ticket ID.
        Dim a As Integer = api.Ticket.Create(0, 0, id, "", "", "a" & u, clsTicket.TicketPriority.Low, "")
        ' Tickets are listed by their Subject; time slips take Count.
        Assert.Equal({"a" & u & "|" & a, "b" & u & "|" & b}, api.Project.getTicketsA(id, "'|'").ToArray)
        api.TimeSlip.Create(0, 0, id, a, 0, 1, 0, Now, "", 0, clsTimeSlip.TimeSlipCategory.Other)
        api.TimeSlip.Create(0, 0, id, b, 0, 2, 0, Now, "", 0, clsTimeSlip.TimeSlipCategory.Other)
        Assert.Equal(1, api.Project.getTimeSlipsDS(id, 1).Tables(0).Rows.Count)
    End Sub
End Class
