Imports System.IO

Public Class TicketTests

    Private Shared Function Unique() As String
        Return Guid.NewGuid.ToString("N").Substring(0, 10)
    End Function

    Private Shared Function NewClient(ByVal name As String) As Integer
        Return CInt(TestDb.Query("INSERT INTO clients (Name, Company) VALUES (@p0, @p0); SELECT LAST_INSERT_ID()", name).Rows(0)(0))
    End Function

    Private Shared Function Row(ByVal sql As String, ParamArray args() As Object) As DataRow
        Return TestDb.Query(sql, args).Rows(0)
    End Function

    ''' <summary>Sets config text columns for the body of a test, then puts back what was there.</summary>
    Private Shared Sub WithConfig(ByVal footer As String, ByVal support As String, ByVal finish As String, ByVal body As Action)
        Dim old As DataRow = Row("SELECT MessageFooter, SupportMessage, FinishMessage FROM config")
        TestDb.Query("UPDATE config SET MessageFooter=@p0, SupportMessage=@p1, FinishMessage=@p2, SiteName='Site'", footer, support, finish)
        Try
            body()
        Finally
            TestDb.Query("UPDATE config SET MessageFooter=@p0, SupportMessage=@p1, FinishMessage=@p2", old(0), old(1), old(2))
        End Try
    End Sub

    <Fact>
    Public Sub TicketJob()
        Dim u As String = Unique(), api As clsAPI = TestDb.Login()
        Dim client As Integer = NewClient("c" & u), me_ As Integer = api.User.ID
        WithConfig("foot" & u, "About %subject% #%ticketid%", "Done %subject%",
            Sub()
                Dim id As Integer = api.Ticket.Create(client, 0, 0, u & "@req.example.com", "", "s" & u, clsTicket.TicketPriority.Normal, "asked" & u)
                Dim t As DataRow = Row("SELECT * FROM tickets WHERE TicketID=@p0", id)
                Assert.Equal("s" & u, t("Subject"))
                Assert.Equal(client, CInt(t("ClientID")))
                Assert.Contains("asked" & u, Row("SELECT Data FROM ticketdata WHERE TicketID=@p0 AND DataType=1", id)(0).ToString)

                Dim info As New clsTicketInfo With {.ClientID = client, .Subject = "i" & u, .RequestorEmail = "i" & u & "@req.example.com", .Priority = clsTicket.TicketPriority.Low}
                Dim id2 As Integer = api.Ticket.Create(info)
                Assert.Equal("i" & u, Row("SELECT Subject FROM tickets WHERE TicketID=@p0", id2)(0))

                Dim item As Integer = api.Ticket.CreateItem(id, clsTicket.TicketType.Response, "reply" & u, "", me_, client, 75, SendEmail:=True)
                Assert.Equal(2, CInt(Row("SELECT DataType FROM ticketdata WHERE TicketDataID=@p0", item)(0)))
                Dim slip As DataRow = Row("SELECT Hours, Mins FROM timeslips WHERE TicketID=@p0", id)
                Assert.Equal({1, 15}, {CInt(slip(0)), CInt(slip(1))})
                Dim mail As DataRow = Row("SELECT * FROM outgoingemails WHERE Subject LIKE @p0", "%#" & id & "] - s" & u)
                Assert.Equal(u & "@req.example.com", mail("To"))
                Assert.Contains("reply" & u, mail("Body").ToString)
                Assert.EndsWith("foot" & u, mail("Body").ToString)

                Dim data As New clsTicketData With {.TicketID = id, .DataType = "Ticket_Finish", .Data = "fin" & u, .FileName = "", .Address = "", .UserID = me_, .ClientID = client, .Category = clsTimeSlip.TimeSlipCategory.Internal}
                Assert.True(api.Ticket.CreateItem(data) > item)
                Assert.Equal(4, CInt(Row("SELECT Status FROM tickets WHERE TicketID=@p0", id)(0)))
                Assert.Contains("Done s" & u, Row("SELECT Body FROM outgoingemails WHERE Subject LIKE @p0", "%#" & id & "] Completed- s" & u)(0).ToString)

                Assert.True(api.Ticket.assignTicket(id2, me_, Now) > 0)
                Assert.Equal(me_, CInt(Row("SELECT UserID FROM tickets WHERE TicketID=@p0", id2)(0)))

                Dim file As String = Path.GetTempFileName()
                IO.File.WriteAllBytes(file, {1, 2, 3})
                api.Ticket.UpdateAttachment(file, item)
                IO.File.Delete(file)
                Assert.Equal(New Byte() {1, 2, 3}, api.Ticket.getTicketDataAttachment(item))

                Dim timer As Integer = api.Timer.Create(me_, #2020-01-02 03:04:05#, Now, 5, 0, id, "n" & u)
                Dim st As Integer = 100000 + New Random().Next(800000)
                TestDb.Query("INSERT INTO ticketstatus VALUES (@p0, @p1); UPDATE tickets SET Status=@p0 WHERE TicketID IN (@p2, @p3)", st, "st" & u, id, id2)
                Assert.Contains("s" & u & "|" & id & "|c" & u & "|", api.Ticket.getTicketsA("'|'", "where TicketID=" & id)(0).ToString)
                Assert.Equal("s" & u, api.Ticket.getTicketDR(id)("Subject"))
                Assert.Equal("s" & u, api.Ticket.getTicketHT(id)("Subject"))
                Assert.Contains(id2, From r As DataRow In api.Ticket.DataSet(UserID:=me_).Tables(0).Rows Select CInt(r("TicketID")))
                Assert.Equal(3, api.Ticket.getTicketDataA(id).Count)
                Assert.Equal(3, api.Ticket.getTicketDataDS(id).Tables(0).Rows.Count)
                Assert.Equal({"2020-01-02 03:04:05|" & timer}, api.Ticket.getTimersA(id, "'|'").ToArray)
                Assert.Equal(timer, CInt(api.Ticket.getTimersDS(id).Tables(0).Rows(0)("TimerID")))
                Assert.Equal({"s" & u & "|" & id & "|c" & u & "|st" & u & "|" & u & "@req.example.com"}, api.Ticket.getUnAssignedTicketsA(st.ToString, "'|'").ToArray)

                Assert.Contains("Subject: s" & u & vbCrLf & "body" & u, api.Ticket.CreateMSG(id, "body" & u))
                Assert.Equal("About s" & u & " #" & id, api.Ticket.GenerateSupportMessage("s" & u, id))
                Assert.Contains(">c" & u & "</a>", api.Ticket.GenerateUserTrailer(id))
                Assert.Equal("Done ", api.Ticket.FinishMessage)
                api.Ticket.SendEMail("b" & u, "m" & u, "to" & u & "@x.example.com", "cc" & u & "@x.example.com", "", "Me")
                Assert.Contains("b" & u, Row("SELECT Body FROM outgoingemails WHERE Subject=@p0", "m" & u)(0).ToString)
            End Sub)
    End Sub

    <Fact>
    Public Sub TicketFaults()
        Dim u As String = Unique(), api As clsAPI = TestDb.Login()
        Dim client As Integer = NewClient("c" & u), st As Integer = 100000 + New Random().Next(800000)
        ' A missing property is not "-9999": the general notice address and the reading view's default limit hold.
        TestDb.Query("INSERT INTO properties VALUES ('NewTicketNotification', @p0), ('SendReadingView', '1')", "n" & u & "@x.example.com")
        Dim id As Integer
        Try
            id = api.Ticket.Create(client, 0, 0, "", "", "s" & u, clsTicket.TicketPriority.Normal, "asked" & u)
        Finally
            TestDb.Query("DELETE FROM properties WHERE Name IN ('NewTicketNotification', 'SendReadingView')")
        End Try
        Assert.Contains("asked" & u, Row("SELECT Body FROM outgoingemails WHERE `To`=@p0", "n" & u & "@x.example.com")(0).ToString)
        ' Limit after order by; the default separator quoted.
        api.Ticket.CreateItem(id, clsTicket.TicketType.CommentAdded, "later" & u, "", 0, client, 0)
        Assert.Equal(1, api.Ticket.getTicketDataDS(id, 1).Tables(0).Rows.Count)
        TestDb.Query("INSERT INTO ticketstatus VALUES (@p0, 'x'); UPDATE tickets SET Status=@p0 WHERE TicketID=@p1", st, id)
        Assert.Equal({"s" & u & "|" & id & "|c" & u & "|x|"}, api.Ticket.getUnAssignedTicketsA(st.ToString).ToArray)
        ' SendEMail sends to ToEmail with ccEmail as copy; UpdateAttachment answers the stored size.
        api.Ticket.SendEMail("b", "m" & u, "to" & u & "@x.example.com", "cc" & u & "@x.example.com", "", "Me")
        Dim sent As DataRow = Row("SELECT * FROM outgoingemails WHERE Subject=@p0", "m" & u)
        Assert.Equal({"to" & u & "@x.example.com", "cc" & u & "@x.example.com;"}, {sent("To"), sent("CC")})
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, {7, 8})
        Assert.Equal(2, api.Ticket.UpdateAttachment(file, CInt(Row("SELECT MIN(TicketDataID) FROM ticketdata WHERE TicketID=@p0", id)(0))))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub TicketLookupLists()
        Dim u As String = Unique(), api As clsAPI = TestDb.Login()
        Dim n As Integer = 100000 + New Random().Next(800000)
        TestDb.Query("INSERT INTO ticketstatus VALUES (@p0, @p1); INSERT INTO ticketpriority VALUES (@p0, @p1); INSERT INTO ticketdatatypes VALUES (@p0, @p1)", n, "l" & u)
        Assert.Contains("l" & u & "|" & n, api.Ticket.getTicketStatusA("'|'").ToArray)
        Assert.Contains("l" & u & "|" & n, api.Ticket.getTicketPrioritiesA("'|'").ToArray)
        Assert.Contains("l" & u & "|" & n, api.Ticket.getTicketDataTypesA("'|'").ToArray)
        Assert.Equal({"l" & u, "l" & u, "l" & u}, {api.Ticket.getTicketStatusText(n), api.Ticket.getTicketPriorityText(n), api.Ticket.getTicketDataTypeText(n)})
    End Sub
End Class
