Imports System.Reflection

Public Class TimeTests

    Private Shared Function Unique() As String
        Return Guid.NewGuid.ToString("N").Substring(0, 10)
    End Function

    ''' <summary>
    ''' Every column of the first row is turned into text, so numbers, dates and strings compare
    ''' alike.
    ''' </summary>
    Private Shared Function Texts(ByVal sql As String, ParamArray args() As Object) As String()
        Return Array.ConvertAll(Row(sql, args).ItemArray, Function(c) c.ToString)
    End Function

    <Fact>
    Public Sub TimeSlipJob()
        Dim u As String = Unique(), api As clsAPI = TestDb.Login()
        ' "Internal" is stored as Category 7, as the Texts check below and the timer finish both
        ' show.
        Dim info As New clsTimeSlipInfo With {.UserID = api.User.ID, .TicketID = 77, .Hours = 2, .Minutes = 5, .Date = #2022-05-06 07:08:09#, .Description = "d" & u, .Category = "Internal"}
        Dim id As Integer = api.TimeSlip.Create(info)
        ' The fourth argument is the TicketID, so both slips belong to ticket 77 and both show up
        ' in DataSet(77) below.
        Dim id2 As Integer = api.TimeSlip.Create(0, 0, 0, 77, 0, 9, 1, Now, "e" & u, 1, clsTimeSlip.TimeSlipCategory.Billable)
        Assert.Equal({"2", "5", "7", "d" & u}, Texts("SELECT Hours, Mins, Category, Description FROM timeslips WHERE TimeSlipID=@p0", id))
        Assert.Equal("e" & u, Row("SELECT Description FROM timeslips WHERE TimeSlipID=@p0", id2)(0))

        Dim loaded As clsTimeSlipInfo = api.TimeSlip.Load_byID(id)
        ' Load_byID hands Category back as the text "7", and the date must survive unchanged.
        Assert.Equal({"d" & u, "7"}, {loaded.Description, loaded.Category})
        Assert.Equal(#2022-05-06 07:08:09#, loaded.Date)
        loaded.Minutes = 45
        loaded.Billed = 1
        ' Save answers the number of rows it changed, here 1.
        Assert.Equal(1, api.TimeSlip.Save(loaded))
        Assert.Equal({"45", "1"}, Texts("SELECT Mins, Billed FROM timeslips WHERE TimeSlipID=@p0", id))

        Dim cat As Integer = CInt(Row("INSERT INTO timecategory (Name, Extra1, Extra2) VALUES (@p0, 'x', 'y'); SELECT LAST_INSERT_ID()", "c" & u)(0))
        ' A category row lists Name, ID, Extra1 and Extra2, joined by the separator.
        Assert.Contains("c" & u & "|" & cat & "|x|y", api.TimeSlip.getTimeCategoriesA("'|'").ToArray)
        TestDb.Query("UPDATE timeslips SET Category=@p0 WHERE TimeSlipID=@p1", cat, id)
        Dim ds As DataTable = api.TimeSlip.DataSet(77).Tables(0)
        ' Once the slip's Category holds the new category's ID, DataSet shows that category's Name
        ' in its place.
        Assert.Equal("c" & u, ds.Select("TimeSlipID=" & id)(0)("Category"))
        Assert.Single(ds.Select("TimeSlipID=" & id2))
    End Sub

    <Fact>
    Public Sub TimeSlipDoneOfMissingSlip()
        Dim api As clsAPI = TestDb.Login()
        ' Done is a non-public Shared method of modTimeSlip, reached by reflection. A slip ID of
        ' -1 matches no row, so the answer must be False.
        Dim done As MethodInfo = GetType(clsAPI).Assembly.GetType("MELVERO.modTimeSlip").GetMethod("Done", BindingFlags.NonPublic Or BindingFlags.Static)
        Assert.False(CBool(done.Invoke(Nothing, New Object() {-1, api.SQL})))
    End Sub

    <Fact>
    Public Sub TimerJob()
        Dim u As String = Unique(), api As clsAPI = TestDb.Login(), me_ As Integer = api.User.ID
        Dim client As Integer = CInt(Row("INSERT INTO clients (Name) VALUES (@p0); SELECT LAST_INSERT_ID()", "c" & u)(0))
        Dim ticket As Integer = api.Ticket.Create(client, 0, 0, "", "", "t" & u, clsTicket.TicketPriority.Low, "")
        ' The timer starts out with 10 minutes.
        Dim id As Integer = api.Timer.Create(me_, Now, Now, 10, 0, ticket, "n" & u)
        Assert.Equal("n" & u, Row("SELECT Notes FROM timers WHERE TimerID=@p0", id)(0))
        Assert.Equal(1, api.Timer.Start(id, "2020-01-01 10:00:00"))
        Assert.Contains(id, From r As DataRow In api.Timer.DataSet(True).Tables(0).Rows Select CInt(r("TimerID")))
        Assert.Equal(1, api.Timer.Stop(id, "2020-01-01 10:30:00"))
        ' Start at 10:00 and Stop at 10:30 add 30 minutes to the first 10, giving Minutes 40, and
        ' Stop clears Running.
        Assert.Equal({"40", "0"}, Texts("SELECT Minutes, Running FROM timers WHERE TimerID=@p0", id))

        ' Finish must delete the timer, add a DataType 6 ticket item that starts with the notes,
        ' and write a slip. The slip takes the given minutes, Category 7, the given date and the
        ' ticket's ClientID.
        Dim item As Integer = api.Timer.Finish(id, me_, clsTimeSlip.TimeSlipCategory.Internal, 40, "2020-01-01 11:00:00", 0, "f" & u)
        Assert.Empty(TestDb.Query("SELECT * FROM timers WHERE TimerID=@p0", id).Rows)
        Dim d As String() = Texts("SELECT TicketID, DataType, Data FROM ticketdata WHERE TicketDataID=@p0", item)
        Assert.Equal({ticket.ToString, "6"}, d.Take(2))
        Assert.StartsWith("f" & u, d(2))
        Dim s As DataRow = Row("SELECT Mins, Category, Date, ClientID FROM timeslips WHERE TicketID=@p0", ticket)
        Assert.Equal({"40", "7", client.ToString}, {s(0).ToString, s(1).ToString, s(3).ToString})
        Assert.Equal(#2020-01-01 11:00:00#, CDate(s(2)))

        ' The timer is already gone, so a second Finish answers 0.
        Assert.Equal(0, api.Timer.Finish(id, me_, clsTimeSlip.TimeSlipCategory.Internal, 40, "2020-01-01 11:00:00", 0, "again"))

        Dim id2 As Integer = api.Timer.Create(me_, Now, Now, 0, 0, ticket, "")
        Assert.Equal(1, api.Timer.Delete(id2))
        Assert.Empty(TestDb.Query("SELECT * FROM timers WHERE TimerID=@p0", id2).Rows)
    End Sub

    <Fact>
    Public Sub TimerSetLocationAnswersTheUpdate()
        Dim u As String = Unique(), api As clsAPI = TestDb.Login()
        Dim client As Integer = CInt(Row("INSERT INTO clients (Name) VALUES (@p0); SELECT LAST_INSERT_ID()", "c" & u)(0))
        Dim ticket As Integer = api.Ticket.Create(client, 0, 0, "", "", "t" & u, clsTicket.TicketPriority.Low, "")
        Dim user As Integer = CInt(Row("INSERT INTO users (Name) VALUES (@p0); SELECT LAST_INSERT_ID()", "u" & u)(0))
        TestDb.Query("INSERT INTO users_extend (UserID, Status) VALUES (@p0, 1)", user)
        ' setLocation answers 1 updated row and sets the user's Status to 3 and ClientID to the
        ' ticket's client.
        Assert.Equal(1, api.Timer.setLocation(user, ticket))
        Assert.Equal({"3", client.ToString}, Texts("SELECT Status, ClientID FROM users_extend WHERE UserID=@p0", user))
    End Sub
End Class
