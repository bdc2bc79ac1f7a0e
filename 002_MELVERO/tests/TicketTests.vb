Imports System.IO

Public Class TicketTests

    ''' <summary>
    ''' Name and Company get the same text. The answer is the new ClientID from LAST_INSERT_ID.
    ''' </summary>
    Private Shared Function NewClient(ByVal name As String) As Integer
        Return TestDb.NewId("INSERT INTO clients (Name, Company) VALUES (@p0, @p0)", name)
    End Function

    ''' <summary>A status, priority and data type row numbered after the ticket, so no other test has it.</summary>
    Private Shared Function NewStatus(ByVal ticket As Integer, ByVal name As String) As Integer
        ' The same number goes into all three lookup tables, and the ticket's Status is set to it.
        ' For example, ticket 57 gets 1000057.
        TestDb.Query("INSERT INTO ticketstatus VALUES (@p0, @p1); INSERT INTO ticketpriority VALUES (@p0, @p1); INSERT INTO ticketdatatypes VALUES (@p0, @p1); UPDATE tickets SET Status=@p0 WHERE TicketID=@p2", 1000000 + ticket, name, ticket)
        Return 1000000 + ticket
    End Function

    <Fact>
    Public Sub TicketJob()
        Dim u As String = Guid.NewGuid.ToString("N").Substring(0, 10), api As clsAPI = TestDb.Login()
        Dim client As Integer = NewClient("c" & u), me_ As Integer = api.User.ID, req As String = u & "@req.example.com"
        ' The config texts are saved here and restored in the Finally below, even when an
        ' assertion fails, so the placeholder texts set next don't leak into other tests.
        Dim old As DataRow = Row("SELECT MessageFooter, SupportMessage, FinishMessage FROM config")
        TestDb.Query("UPDATE config SET MessageFooter=@p0, SupportMessage='About %subject% #%ticketid%', FinishMessage='Done %subject%'", "foot" & u)
        Try
            ' The positional arguments are client, two zeros, requestor, an empty CC, subject,
            ' priority and the first message. The answer is the new TicketID.
            Dim id As Integer = api.Ticket.Create(client, 0, 0, req, "", "s" & u, clsTicket.TicketPriority.Normal, "asked" & u)
            Assert.Equal({"s" & u, client.ToString}, {Row("SELECT Subject FROM tickets WHERE TicketID=@p0", id)(0).ToString, Row("SELECT ClientID FROM tickets WHERE TicketID=@p0", id)(0).ToString})
            ' The opening message is stored as the DataType 1 item. Only its start is checked.
            Assert.StartsWith("asked" & u, Row("SELECT Data FROM ticketdata WHERE TicketID=@p0 AND DataType=1", id)(0).ToString)
            Dim id2 As Integer = api.Ticket.Create(New clsTicketInfo With {.ClientID = client, .Subject = "i" & u, .RequestorEmail = "", .CCEmail = ""})
            Assert.Equal("i" & u, Row("SELECT Subject FROM tickets WHERE TicketID=@p0", id2)(0))

            ' A response with time: the item, a time slip of 1:15 and an e-mail queued with the footer.
            Dim item As Integer = api.Ticket.CreateItem(id, clsTicket.TicketType.Response, "reply" & u, "", me_, client, 75, SendEmail:=True)
            Assert.Equal("2", Row("SELECT DataType FROM ticketdata WHERE TicketDataID=@p0", item)(0).ToString)
            ' The 75 minutes are split into Hours 1 and Mins 15.
            Assert.Equal("1:15", Row("SELECT CONCAT(Hours, ':', Mins) FROM timeslips WHERE TicketID=@p0", id)(0).ToString)
            ' The queued mail's subject ends with "#<id>] - " and the subject, and LIKE matches on
            ' that tail.
            Dim mail As DataRow = Row("SELECT * FROM outgoingemails WHERE Subject LIKE @p0", "%#" & id & "] - s" & u)
            Assert.Equal(req, mail("To"))
            ' The body must end with "<BR>" and the footer from config.
            Assert.Matches("reply" & u & ".*<BR>foot" & u & "$", mail("Body").ToString)
            ' A finish given by name marks the ticket resolved and mails the finish message.
            Dim data As New clsTicketData With {.TicketID = id, .DataType = "Ticket_Finish", .Data = "", .FileName = "", .Address = "", .UserID = me_, .ClientID = client}
            ' Giving DataType as the text "Ticket_Finish" must add a later item, set Status to 4
            ' and queue a "Completed-" mail built from FinishMessage.
            Assert.True(api.Ticket.CreateItem(data) > item)
            Assert.Equal("4", Row("SELECT Status FROM tickets WHERE TicketID=@p0", id)(0).ToString)
            Assert.Contains("Done s" & u, Row("SELECT Body FROM outgoingemails WHERE Subject LIKE @p0", "%#" & id & "] Completed- s" & u)(0).ToString)
            Assert.True(api.Ticket.assignTicket(id2, me_, Now) > 0)
            Assert.Equal(me_, CInt(Row("SELECT UserID FROM tickets WHERE TicketID=@p0", id2)(0)))
            Dim file As String = Path.GetTempFileName()
            IO.File.WriteAllBytes(file, {1, 2, 3})
            ' The temp file is deleted before the read-back, so the three bytes can only come from
            ' the database.
            api.Ticket.UpdateAttachment(file, item)
            IO.File.Delete(file)
            Assert.Equal(New Byte() {1, 2, 3}, api.Ticket.getTicketDataAttachment(item))

            Dim timer As Integer = api.Timer.Create(me_, #2020-01-02 03:04:05#, Now, 5, 0, id, "")
            Dim st As Integer = NewStatus(id, "st" & u)
            ' Each getTicketsA row is subject, ID, client name, status text and requestor, joined
            ' by the given separator. The status text comes from NewStatus.
            Assert.Equal({"s" & u & "|" & id & "|c" & u & "|st" & u & "|" & req}, api.Ticket.getTicketsA("'|'", "where TicketID=" & id).ToArray)
            ' The filter is the status number passed as a string. The assigned ticket id2 has a
            ' different status, so only this ticket matches.
            Assert.Equal({"s" & u & "|" & id & "|c" & u & "|st" & u & "|" & req}, api.Ticket.getUnAssignedTicketsA(st.ToString, "'|'").ToArray)
            Assert.Equal({"s" & u, "s" & u}, {api.Ticket.getTicketDR(id)("Subject"), api.Ticket.getTicketHT(id)("Subject")})
            Assert.Single(api.Ticket.DataSet(UserID:=me_).Tables(0).Select("TicketID=" & id2))
            ' Three items are expected: the opening message, the response and the finish.
            Assert.Equal({3, 3}, {api.Ticket.getTicketDataA(id).Count, api.Ticket.getTicketDataDS(id).Tables(0).Rows.Count})
            ' A timer row is its start time as "yyyy-MM-dd HH:mm:ss", the separator and the
            ' TimerID.
            Assert.Equal({"2020-01-02 03:04:05|" & timer}, api.Ticket.getTimersA(id, "'|'").ToArray)
            Assert.Equal(timer, CInt(api.Ticket.getTimersDS(id).Tables(0).Rows(0)("TimerID")))
            For Each list As ArrayList In {api.Ticket.getTicketStatusA("'|'"), api.Ticket.getTicketPrioritiesA("'|'"), api.Ticket.getTicketDataTypesA("'|'")}
                Assert.Contains("st" & u & "|" & st, list.ToArray)
            Next
            Assert.Equal({"st" & u, "st" & u, "st" & u}, {api.Ticket.getTicketStatusText(st), api.Ticket.getTicketPriorityText(st), api.Ticket.getTicketDataTypeText(st)})

            Assert.Contains("Subject: s" & u & vbCrLf & "body" & u, api.Ticket.CreateMSG(id, "body" & u))
            ' %subject% and %ticketid% are replaced, so "About %subject% #%ticketid%" becomes
            ' "About s... #<id>".
            Assert.Equal("About s" & u & " #" & id, api.Ticket.GenerateSupportMessage("s" & u, id))
            Assert.Contains(">c" & u & "</a>", api.Ticket.GenerateUserTrailer(id))
            ' Without a subject to fill in, %subject% must vanish from "Done %subject%", leaving
            ' "Done ".
            Assert.Equal("Done ", api.Ticket.FinishMessage)
            api.Ticket.SendEMail("b" & u, "m" & u, "to@x.example.com", "", "", "Me")
            Assert.StartsWith("b" & u, Row("SELECT Body FROM outgoingemails WHERE Subject=@p0", "m" & u)(0).ToString)
        Finally
            TestDb.Query("UPDATE config SET MessageFooter=@p0, SupportMessage=@p1, FinishMessage=@p2", old(0), old(1), old(2))
        End Try
    End Sub

    <Fact>
    Public Sub TicketFaults()
        Dim u As String = Guid.NewGuid.ToString("N").Substring(0, 10), api As clsAPI = TestDb.Login()
        Dim client As Integer = NewClient("c" & u), id As Integer
        ' A missing property takes its default, not "-9999": the general new-ticket notice is sent,
        ' and the reading view it carries keeps its default item limit.
        TestDb.Query("INSERT INTO properties VALUES ('NewTicketNotification', @p0), ('SendReadingView', '1')", "n" & u & "@x.example.com")
        Try
            ' Create runs inside Try so the two property rows are deleted even if it throws.
            id = api.Ticket.Create(client, 0, 0, "", "", "s" & u, clsTicket.TicketPriority.Normal, "asked" & u)
        Finally
            TestDb.Query("DELETE FROM properties WHERE Name IN ('NewTicketNotification', 'SendReadingView')")
        End Try
        Assert.Contains("asked" & u, Row("SELECT Body FROM outgoingemails WHERE `To`=@p0", "n" & u & "@x.example.com")(0).ToString)
        ' A ticket for a computer that does not exist has no client, and so level 1.
        Dim lost As Integer = api.Ticket.Create(0, Integer.MaxValue, 0, "", "", "l" & u, clsTicket.TicketPriority.Normal, "")
        ' CONCAT of ClientID and Level must read "0 1".
        Assert.Equal("0 1", Row("SELECT CONCAT(ClientID, ' ', Level) FROM tickets WHERE TicketID=@p0", lost)(0).ToString)
        ' Limit comes after order by; the default separator is quoted.
        api.Ticket.CreateItem(id, clsTicket.TicketType.CommentAdded, "later", "", 0, client, 0)
        ' The ticket now has two items, and a limit of 1 must still return exactly one row.
        Assert.Equal(1, api.Ticket.getTicketDataDS(id, 1).Tables(0).Rows.Count)
        Dim st As Integer = NewStatus(id, "x")
        ' With no separator given the row still uses "|", and it ends with "|" because the
        ' requestor is empty.
        Assert.Equal({"s" & u & "|" & id & "|c" & u & "|x|"}, api.Ticket.getUnAssignedTicketsA(st.ToString).ToArray)
        ' SendEMail sends to ToEmail with ccEmail as copy; UpdateAttachment answers the stored size.
        api.Ticket.SendEMail("b", "m" & u, "to" & u & "@x.example.com", "cc" & u & "@x.example.com", "", "Me")
        Dim sent As DataRow = Row("SELECT * FROM outgoingemails WHERE Subject=@p0", "m" & u)
        ' The To column keeps the address as given, while CC is stored with a trailing ";".
        Assert.Equal({"to" & u & "@x.example.com", "cc" & u & "@x.example.com;"}, {sent("To"), sent("CC")})
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, {7, 8})
        ' The answer is the stored size, 2 for the two bytes written.
        Assert.Equal(2, api.Ticket.UpdateAttachment(file, CInt(Row("SELECT MIN(TicketDataID) FROM ticketdata WHERE TicketID=@p0", id)(0))))
        IO.File.Delete(file)
    End Sub
End Class
