Imports System.IO
Imports MELVERO.modAPI
Imports MELVERO.modDBHelper
Imports EvvaLin.Interfaces
Imports System.Text
''' <summary>
''' Module-level ticket service. It creates tickets and their history entries, queues notification
''' emails into OutGoingEmails, renders ticket history as HTML or plain text, and wraps clsDB with
''' thin query helpers. Everything runs on the clsDB handle the caller passes in. Almost every
''' method swallows exceptions and answers with 0, Nothing, "" or a default instead of throwing, so
''' callers must check return values rather than rely on exceptions.
''' </summary>
Public Module modTicket
    ''' <summary>
    ''' Plugin host read by CreateTicketItem after each entry is written; its TicketPlugin list is
    ''' notified through ITicket.UpdateTicket. It must be assigned before entries are created for
    ''' plugins to hear about them. When it is Nothing, the resulting exception is swallowed and the
    ''' entry id is still returned.
    ''' </summary>
    Public objPlugin As clsPlugin

#Region "Create A Ticket"
    ''' <summary>
    ''' Inserts a ticket row and returns its new TicketID, or 0 when the insert fails or any later
    ''' step throws. The client and support level are settled first, then the row is written, then
    ''' an optional first history entry is added through CreateTicketItem. Text arguments go through
    ''' CheckString; the numeric arguments are concatenated straight into the SQL.
    ''' </summary>
    Public Function CreateTicket(ByVal clientid As Integer, _
                                 ByVal ComputerID As Integer, _
                                 ByVal ProjectID As Integer, _
                                 ByVal Email As String, _
                                 ByVal CCEmails As String, _
                                 ByVal Subject As String, _
                                 ByVal Priority As Integer, _
                                 ByRef sqlconn As clsDB, _
                                 Optional ByVal level As Integer = 0, _
                                 Optional ByVal UserID As Integer = 0, _
                                 Optional ByVal Category As Integer = 0, _
                                 Optional ByVal argMonitorId As Integer = 0, _
                                 Optional ByVal argGroupId As Integer = 0, _
                                 Optional ByVal TicketRequestData As String = "") As Integer
        Dim clientFlag As Object
        Dim retVal As Object
        Try
            ' A ticket opened for a known computer but no client inherits the computer's ClientID.
            ' "0" is the not-found value, so a missing computer keeps the client at 0, and a
            ' failed lookup also resets it to 0, which forces level 1 below.
            If clientid = 0 And ComputerID > 0 Then
                Try
                    clientid = CInt(MySqlHelperExecuteScalar(sqlconn, "Select ClientID from Computers where ComputerID=" & ComputerID, "0"))
                Catch
                    clientid = 0
                End Try
            End If
            ' Level stays 0 only when the caller passed 0 and the client's Flags has bit 1 set.
            ' Flags 5 gives 5 & 1 = 1 and keeps level 0; Flags 4 gives 0 and raises it to 1. A
            ' missing client row, a non-numeric result or no client at all also lands on level 1.
            ' A nonzero level from the caller skips all of this.
            If clientid > 0 And level = 0 Then
                clientFlag = MySqlHelperExecuteScalar(sqlconn, "Select CAST(Flags & 1 AS SIGNED) from Clients Where ClientID=" & clientid)
                If clientFlag Is Nothing OrElse CInt(clientFlag) <> 1 Then
                    level = 1
                End If
            ElseIf clientid = 0 And level = 0 Then
                level = 1
            End If
        Catch
            ' Any failure while checking the client falls back to level 1 rather than stopping the
            ' ticket from being created.
            level = 1
        End Try
        Try
            ' DueDate is stamped one day before now, so it starts earlier than StartedDate.
            ' ReadingViewRev prints a due date only when it is later than StartedDate, so a fresh
            ' ticket shows none until someone moves it forward. The started, contact and update
            ' stamps all take the database's NOW().
            If ESQL(sqlconn, "Insert Into tickets (ClientID,ComputerID,ProjectID,DueDate,StartedDate,ContactDate,UpdateDate,RequestorEmail,CCEmail,Subject,Priority,Level,UserID,Category,MonitorId,GroupId) Values(" & clientid & "," & ComputerID & "," & ProjectID & ",Date_ADD(Now(),Interval -1 DAY),Now(),Now(),Now()," & CheckString(Email, ",") & CheckString(CCEmails, ",") & CheckString(Subject, ",") & Priority & "," & level & "," & UserID & "," & Category & "," & argMonitorId.ToString() & "," & argGroupId.ToString() & ");") > 0 Then
                ' LAST_INSERT_ID is tracked per connection, so this must run on the same sqlconn
                ' straight after the insert to get this ticket's id.
                retVal = MySqlHelperExecuteScalar(sqlconn, "Select LAST_INSERT_ID();")
                If retVal Is Nothing Then Return 0
                ' Request text, when given, becomes the first history entry of type Create with no
                ' minutes logged. CreateTicketItem's result is not checked. That call is also what
                ' queues the new-ticket notification and the requester email.
                If TicketRequestData <> "" Then
                    CreateTicketItem(CInt(retVal), clsTicket.TicketType.Create, TicketRequestData, "", UserID, clientid, 0, sqlconn)
                End If

                Return CInt(retVal)
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try

    End Function
#End Region
#Region "Save Attachment to ticketData"
    ''' <summary>
    ''' Loads a file and stores its bytes in TicketData.Attachment for one entry through the ?alfa
    ''' byte parameter, returning the byte count. For a missing file GetFileasByte yields Nothing,
    ''' the Length access throws, and the function ends with the Integer default 0. A result of 0
    ''' therefore means either an empty file or a failure.
    ''' </summary>
    Public Function UpdateAttachment(ByVal Filename As String, ByVal TicketDataID As Integer, ByRef sqlconn As clsDB) As Integer
        Try
            Dim attach As Byte() = GetFileasByte(Filename)
            MySqlHelperCommandExecute(sqlconn, "Update TicketData Set Attachment=?alfa Where TicketDataID=" & TicketDataID, "?alfa", attach)
            Return attach.Length
        Catch ex As Exception
        End Try
    End Function
#End Region

#Region "Create Ticket Item"
    ''' <summary>
    ''' Adds one history entry (a TicketData row) to a ticket and runs every side effect of that
    ''' entry type: optional time slip, ticket date and owner updates, notification emails, status
    ''' changes, order or quote rows, and plugin callbacks. Returns the new TicketDataID, or 0 when
    ''' the row cannot be found afterwards or an unguarded step throws. m_Filename must not be
    ''' Nothing, because Trim is called on it; "" means no file. SENDEMAIL False suppresses the
    ''' requester and staff emails, but not the new-ticket notification to configured addresses.
    ''' </summary>
    Public Function CreateTicketItem(ByVal mTicketID As Integer, ByVal mType As Integer, ByVal mData As String, ByVal m_Filename As String, ByVal UserID As Integer, ByVal mClientID As Integer, ByVal mMins As Integer, ByRef sqlconn As clsDB, _
    Optional ByVal attach As Byte() = Nothing, Optional ByVal Address As String = "", Optional ByVal Headers As String = "", Optional ByVal TimeCategory As Integer = 1, _
        Optional ByVal TimeWhen As String = "NOW()", Optional ByVal SENDEMAIL As Boolean = True) As Integer
        Try
            ' Some entry types get a canned lead-in stamped with the local time before being
            ' stored, with the incoming mData filling the slot at the end. For example,
            ' Ticket_Assigned with mData "X" stores "Ticket Assigned on <now> to X". Types not
            ' listed here are stored as given.
            Select Case mType
                Case clsTicket.TicketType.Ticket_Assigned
                    mData = "Ticket Assigned on " & Now() & " to " & mData
                Case clsTicket.TicketType.Ticket_Opened
                    mData = "Ticket Opened on " & Now() & " by " & mData & "." & vbCrLf & vbCrLf & "Work has started on your ticket."
                Case clsTicket.TicketType.Appointment
                    mData = "Appointment Scheduled for " & mData
                Case clsTicket.TicketType.Ticket_Elevate
                    mData = "Ticket Elevated  on " & Now() & vbCrLf & vbCrLf & mData
            End Select
            Dim Subject As String
            Dim CCemail As String
            Dim FromName As String
            Dim sqlcmd As String
            Dim ticketDataID As Integer
            ' Data is stored as the text, "<-Message Headers->", the headers, "<-Attachment->",
            ' and, when there is an attachment, CRLF, file name, CRLF and byte count;
            ' ReadingViewRev parses the name back out of that tail. Example: mData "Hi", no
            ' headers, file C:\tmp\log.txt of 120 bytes gives "Hi<-Message
            ' Headers-><-Attachment->" CRLF "log.txt" CRLF "120". This branch reads the bytes from
            ' disk and keeps only the part after the last backslash.
            If attach Is Nothing And m_Filename.Trim() <> "" And File.Exists(m_Filename) Then
                attach = GetFileasByte(m_Filename)
                sqlcmd = "INSERT INTO ticketdata (TicketID,DataType,Data,Address,UserID) Values (" & mTicketID & "," & mType & "," & CheckString(mData & "<-Message Headers->" & Headers & "<-Attachment->" & vbCrLf & m_Filename.Substring(m_Filename.LastIndexOf("\") + 1) & vbCrLf & attach.Length, ",") & CheckString(Address, ",") & UserID & ");"
            ElseIf m_Filename.Trim() <> "" And Not attach Is Nothing Then
                sqlcmd = "INSERT INTO ticketdata (TicketID,DataType,Data,Address,UserID) Values (" & mTicketID & "," & mType & "," & CheckString(mData & "<-Message Headers->" & Headers & "<-Attachment->" & vbCrLf & m_Filename & vbCrLf & attach.Length, ",") & CheckString(Address, ",") & UserID & ");"
                m_Filename = ""
            Else
                sqlcmd = "INSERT INTO ticketdata (TicketID,DataType,Data,Address,UserID) Values (" & mTicketID & "," & mType & "," & CheckString(mData & "<-Message Headers->" & Headers & "<-Attachment->", ",") & CheckString(Address, ",") & UserID & ");"
            End If

            ESQL(sqlconn, sqlcmd)
            ' The new id is found as the highest TicketDataID for this ticket and entry type, not
            ' through LAST_INSERT_ID. A result below 1, including the -9999 not-found value, stops
            ' here with 0. That happens before any attachment, time slip, email or plugin step
            ' runs.
            ticketDataID = CInt(MySqlHelperExecuteScalar(sqlconn, "SELECT MAX(TicketDataID) FROM TicketData WHERE TicketID=" & mTicketID & " AND DataType=" & mType & ";"))
            If ticketDataID < 1 Then
                Return 0
            End If
            ' Snapshot of the entry text before signatures or history views are added below;
            ' plugins receive this plain version.
            Dim attachData As String = mData
            'Update attachment if present.
            If Not attach Is Nothing Then
                ' Bytes are written in a second statement against the id just found, passed as a
                ' binary parameter rather than inside the SQL text.
                MySqlHelperCommandExecute(sqlconn, "Update TicketData Set Attachment=?alfa Where TicketDataID=" & ticketDataID, "?alfa", attach)
            End If
            ' Minutes split into whole hours and the remainder: 135 minutes gives Hours 2 and Mins
            ' 15. The description is mData cut one character before any "<-Message Headers->"
            ' marker. TimeWhen is spliced in unquoted, so it has to be a SQL expression such as
            ' the default NOW() or a quoted date literal.
            If mMins > 0 Then
                Dim desc As String = mData
                If mData.IndexOf("<-Message Headers->") > -1 Then desc = mData.Substring(0, mData.IndexOf("<-Message Headers->") - 1)
                ESQL(sqlconn, "Insert Into TimeSlips (UserID,ClientID,TicketID,Hours,Mins,Date,Description,Category) Values(" & UserID & "," & mClientID & "," & mTicketID & "," & mMins \ 60 & "," & mMins Mod 60 & "," & TimeWhen & "," & modDBHelper.CheckString(desc, ",") & TimeCategory & ");")
            End If
            Dim AlertUser As String = ""
            CCemail = ""
            Subject = ""
            FromName = ""

            ' Every entry bumps UpdateDate. An assignment also makes UserID the ticket's owner,
            ' and the recipient query below reads that owner back as its Email.
            If mType <> clsTicket.TicketType.Ticket_Assigned Then
                ESQL(sqlconn, "Update Tickets set UpdateDate=now() where TicketID=" & mTicketID)
            Else
                ESQL(sqlconn, "Update Tickets Set UpdateDate=now(),UserID=" & UserID & " where TicketID=" & mTicketID)
            End If

            Try
                ' Returns one row joining the new entry to its ticket, the ticket owner (first
                ' Email column, Usersname) and the entry author (alias u, whose Name is the only
                ' plain "Name" column). The second Email column, from u, gets a renamed column in
                ' the DataTable, so dr("Email") here is the owner's address. A failed query leaves
                ' recipients, subject and sender as the empty strings set above.
                Using tds As DataSet = MySqlHelperExecuteDataset(sqlconn, "Select Tickets.RequestorEmail,Tickets.CCEmail,Tickets.Subject,Users.Email,Users.Name as Usersname,u.Email,u.Name,TicketData.Address From ((TicketData  join Tickets on TicketData.TicketID=Tickets.TicketID) left join Users on Tickets.UserID=Users.UserID) left join Users u on Ticketdata.UserID=u.UserID WHERE TicketDataID=" & ticketDataID)
                    If Not tds Is Nothing AndAlso tds.Tables(0).Rows.Count > 0 Then
                        For Each dr As DataRow In tds.Tables(0).Rows
                            ' Chooses recipients by entry type: AlertUser is the To address and
                            ' CCemail the copy list. Assignments alert only the owner.
                            ' Appointments alert the owner and copy the requestor. Anything not
                            ' matched by these or by the incoming-response branch alerts the
                            ' requestor and copies the ticket's CC list.
                            If mType = clsTicket.TicketType.Ticket_Assigned Then
                                If dr.IsNull("Email") Then
                                    AlertUser = ""
                                Else
                                    AlertUser = dr.Item("Email").ToString
                                End If
                                CCemail = ""
                            ElseIf mType = clsTicket.TicketType.Appointment Then
                                If dr.IsNull("Email") Then
                                    AlertUser = ""
                                Else
                                    AlertUser = dr.Item("Email").ToString
                                End If
                                If dr.IsNull("RequestorEmail") Then
                                    CCemail = ""
                                Else
                                    CCemail = dr.Item("RequestorEmail").ToString
                                End If
                            ElseIf Address.Length > 0 And mType = clsTicket.TicketType.Response Then
                                If dr.IsNull("Email") Then
                                    AlertUser = ""
                                Else
                                    AlertUser = dr.Item("Email").ToString
                                End If
                                If dr.IsNull("RequestorEmail") And dr.IsNull("CCEmail") Then
                                    CCemail = ""
                                ElseIf dr.IsNull("RequestorEmail") Then
                                    CCemail = dr.Item("CCEmail").ToString
                                ElseIf dr.IsNull("CCEmail") Then
                                    CCemail = dr.Item("RequestorEmail").ToString
                                ElseIf dr.Item(0).ToString.ToLower.Trim = Address.ToLower.Trim Then
                                    CCemail = dr.Item("CCEmail").ToString
                                ElseIf dr.Item("CCEmail").ToString.ToLower.IndexOf(Address.ToLower.Trim) > -1 Then
                                    CCemail = dr.Item("RequestorEmail").ToString
                                Else
                                    CCemail = dr.Item("RequestorEmail").ToString & ";" & dr.Item("CCEmail").ToString
                                End If
                            Else
                                If dr.IsNull("RequestorEmail") Then
                                    AlertUser = ""
                                Else
                                    AlertUser = dr.Item("RequestorEmail").ToString
                                End If
                                If dr.IsNull("CCEmail") Then
                                    CCemail = ""
                                Else
                                    CCemail = dr.Item("CCEmail").ToString
                                End If
                            End If
                            If dr.IsNull("Subject") = True Then
                                Subject = ""
                            Else
                                Subject = dr.Item("Subject").ToString
                            End If
                            ' The sender name is the entry author's name, else the entry's Address
                            ' with "@" turned into "#", else "Support". Create entries always use
                            ' "Support". FromName also selects the signature property below and
                            ' becomes the From of queued emails.
                            If dr.IsNull("Name") Then
                                If dr.IsNull("Address") Then
                                    FromName = "Support"
                                Else
                                    FromName = dr.Item("Address").ToString.Replace("@", "#")
                                End If
                            Else
                                FromName = dr.Item("Name").ToString
                            End If
                            If mType = clsTicket.TicketType.Create Then
                                FromName = "Support"
                            End If
                            ' Leaves after the first row; the query is keyed on a single
                            ' TicketDataID.
                            Exit For
                        Next
                    End If
                End Using
            Catch
            End Try
            Dim mBody As String
            mBody = ""
            Try
                ' Opening a ticket assigns it to UserID, sets Status 2 and appends the Data of a
                ' DataType 1 entry of this ticket. That text is cut before "Subject:" and before
                ' the header marker, then indented after three blank lines.
                If mType = clsTicket.TicketType.Ticket_Opened Then
                    ESQL(sqlconn, "Update Tickets Set UserID=" & UserID & ",Status=2,UpdateDate=Now() where TicketID=" & mTicketID)
                    Dim tempBody As String = MySqlHelperExecuteScalar(sqlconn, "Select Data From TicketData Where DataType=1 and TicketID=" & mTicketID, "").ToString
                    If tempBody.IndexOf("Subject:") > -1 Then
                        tempBody = tempBody.Substring(0, tempBody.IndexOf("Subject:"))
                    End If
                    If tempBody.IndexOf("<-Message Headers->") > -1 Then
                        tempBody = tempBody.Substring(0, tempBody.IndexOf("<-Message Headers->"))
                    End If
                    tempBody = vbCrLf & vbCrLf & vbCrLf & "  " & tempBody
                    mData &= tempBody
                End If
                If mType = clsTicket.TicketType.Ticket_Finish Then
                    ' Finish text is wrapped with a timestamp line and the configured finish
                    ' message, filled in with this ticket's id and the Subject read above.
                    mData = "Ticket Finished on " & Now() & vbCrLf & mData & "<BR>" & GenerateFinishMessage(sqlconn, mTicketID, Subject)
                End If
                ' Signature lookup nests two properties. "<FromName>Signature" is tried first,
                ' then the "TicketSignature" property, then "". For FromName "Support" the key is
                ' "SupportSignature"; an empty FromName gives just "Signature".
                mData &= vbCrLf & vbCrLf & Prop(FromName & "Signature", Prop("TicketSignature", "", sqlconn), sqlconn).ToString & vbCrLf
                ' SendReadingView is a string property converted to Boolean. "0" (the default)
                ' keeps the composed message; "1" or "True" swaps it for a rendered history.
                ' Assignments get the full history, and other types except Create get the
                ' customer-filtered one. Either replaces the composed text, signature included.
                ' The new entry is already stored, so its text still appears inside the history.
                If Prop("SendReadingView", "0", sqlconn) Then
                    If mType = clsTicket.TicketType.Ticket_Assigned Then
                        mData = ReadingViewRev(mTicketID, sqlconn, True, Nothing)
                    ElseIf mType <> clsTicket.TicketType.Create Then
                        mData = ReadingViewRev(mTicketID, sqlconn, True, Nothing, True)
                    End If
                End If
                ' mBody and mData start out equal; they diverge only when the To address is a
                ' staff user and the CC address is not. Each Count matches the address against
                ' Users.Email with LIKE, after doubling backslashes and quotes. A staff To address
                ' gets the full unfiltered history.
                mBody = mData
                If CInt(MySqlHelperExecuteScalar(sqlconn, "Select Count(*) From Users Where Email like '" & AlertUser.Trim.Replace("\", "\\").Replace("'", "''") & "'")) > 0 Then
                    mData = ReadingViewRev(mTicketID, sqlconn, True, Nothing)
                End If
                ' A staff CC address receives the same text as the To address, keeping the two
                ' strings equal so one email can cover both.
                If CInt(MySqlHelperExecuteScalar(sqlconn, "Select Count(*) From Users Where Email like '" & CCemail.Trim.Replace("\", "\\").Replace("'", "''") & "'")) > 0 Then
                    mBody = mData
                End If
            Catch
            End Try

            ' When mBody equals mData, each branch below sends one email To AlertUser with CCemail
            ' copied; otherwise it sends two. Example: an incoming response with SendReadingView
            ' on. AlertUser is an owner with an email, so mData becomes the full history. The
            ' customers in CCemail are not users, so mBody keeps the customer view. The owner and
            ' the customers then receive separate emails.
            Select Case mType
                Case clsTicket.TicketType.Create
                    'Send New Rickets EMails to Default and Client EMail addresses
                    Try
                        ' The new-ticket notification goes to property
                        ' "NewTicketNotification<ClientID>" when it holds more than one character,
                        ' else to the global "NewTicketNotification". Both copy
                        ' "NewTicketNotificationCC" and carry the full history under a fixed
                        ' sender name. %SITENAME% stays as a token in the queued subject. This
                        ' step ignores SENDEMAIL.
                        If Prop("NewTicketNotification" & mClientID, "", sqlconn).Length > 1 Then
                            SendTicketEMail("New Ticket received on " & Now() & " From " & AlertUser & vbCrLf & vbCrLf & ReadingViewRev(mTicketID, sqlconn, True, Nothing), "[%SITENAME% #" & mTicketID & "] - " & Subject, Prop("NewTicketNotificationCC", "", sqlconn), Prop("NewTicketNotification" & mClientID, "", sqlconn), "", sqlconn, "EvvaLin")
                        ElseIf Prop("NewTicketNotification", "", sqlconn).Length > 1 Then
                            SendTicketEMail("New Ticket received on " & Now() & " From " & AlertUser & vbCrLf & vbCrLf & ReadingViewRev(mTicketID, sqlconn, True, Nothing), "[%SITENAME% #" & mTicketID & "] - " & Subject, Prop("NewTicketNotificationCC", "", sqlconn), Prop("NewTicketNotification", "", sqlconn), "", sqlconn, "EvvaLin")
                        End If
                    Catch
                    End Try

                    'Send New Ticket Reply to Requester, If Enabled
                    If SENDEMAIL AndAlso Prop("TicketNewEmail", "True", sqlconn) Then
                        ' The requester reply for a new ticket is gated by TicketNewEmail (default
                        ' "True"). In the single-send case the configured support message is
                        ' prepended and CCemail is copied. When split, only the CC copy gets the
                        ' support message.
                        If mBody <> mData Then
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] New- " & Subject, "", AlertUser, "", sqlconn, FromName)
                            SendTicketEMail(GenerateSupportMessage(Subject, mTicketID, sqlconn) & "<br>" & mBody, "[%SITENAME% #" & mTicketID & "] New- " & Subject, "", CCemail, "", sqlconn, FromName)
                        Else
                            SendTicketEMail(GenerateSupportMessage(Subject, mTicketID, sqlconn) & "<br>" & mData, "[%SITENAME% #" & mTicketID & "] New- " & Subject, CCemail, AlertUser, "", sqlconn, FromName)
                        End If
                    End If
                ' Response, opened, finished and appointment sends attach m_Filename when it still
                ' names a file. It was cleared earlier when the caller supplied raw bytes, so only
                ' disk files are attached again.
                Case clsTicket.TicketType.Response
                    'Send Ticket Response
                    If SENDEMAIL AndAlso Prop("TicketResponseEmail", "True", sqlconn) Then
                        If mBody <> mData Then
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] - " & Subject, "", AlertUser, m_Filename, sqlconn, FromName)
                            SendTicketEMail(mBody, "[%SITENAME% #" & mTicketID & "] - " & Subject, "", CCemail, m_Filename, sqlconn, FromName)
                        Else
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] - " & Subject, CCemail, AlertUser, m_Filename, sqlconn, FromName)
                        End If
                    End If
                Case clsTicket.TicketType.Ticket_Assigned
                    ' Assignment sends are gated by TicketStealEmail and never attach a file;
                    ' UpdateDate is touched a second time here.
                    ESQL(sqlconn, "Update Tickets Set UpdateDate=Now() where TicketID=" & mTicketID)
                    'Send ticket Steal Response
                    If SENDEMAIL AndAlso Prop("TicketStealEmail", "True", sqlconn) Then
                        If mBody <> mData Then
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] - New Ticket - " & Subject, "", AlertUser, "", sqlconn, FromName)
                            SendTicketEMail(mBody, "[%SITENAME% #" & mTicketID & "] - New Ticket - " & Subject, "", CCemail, "", sqlconn, FromName)
                        Else
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] - New Ticket - " & Subject, CCemail, AlertUser, "", sqlconn, FromName)
                        End If
                    End If
                Case clsTicket.TicketType.Ticket_Opened
                    'Send Ticket Opened Response
                    If SENDEMAIL AndAlso Prop("TicketOpenEmail", "True", sqlconn) Then
                        If mBody <> mData Then
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] Opened - " & Subject, "", AlertUser, m_Filename, sqlconn, FromName)
                            SendTicketEMail(mBody, "[%SITENAME% #" & mTicketID & "] Opened - " & Subject, "", CCemail, m_Filename, sqlconn, FromName)
                        Else
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] Opened - " & Subject, CCemail, AlertUser, m_Filename, sqlconn, FromName)
                        End If
                    End If
                Case clsTicket.TicketType.Ticket_Finish
                    ' Finishing sets Status 4, in addition to the finish text built above.
                    ESQL(sqlconn, "Update Tickets set UpdateDate=now(),status=4 where TicketID=" & mTicketID)
                    'Send Ticket Finished response.
                    If SENDEMAIL AndAlso Prop("TicketFinishEmail", "True", sqlconn) Then
                        If mBody <> mData Then
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] Completed- " & Subject, "", AlertUser, m_Filename, sqlconn, FromName)
                            SendTicketEMail(mBody, "[%SITENAME% #" & mTicketID & "] Completed- " & Subject, "", CCemail, m_Filename, sqlconn, FromName)
                        Else
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] Completed- " & Subject, CCemail, AlertUser, m_Filename, sqlconn, FromName)
                        End If
                    End If

                Case clsTicket.TicketType.Appointment
                    'Send Appointment.
                    If SENDEMAIL AndAlso Prop("TicketApptEmail", "True", sqlconn) Then
                        If mBody <> mData Then
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] Appointment - " & Subject, "", AlertUser, m_Filename, sqlconn, FromName)
                            SendTicketEMail(mBody, "[%SITENAME% #" & mTicketID & "] Appointment - " & Subject, "", CCemail, m_Filename, sqlconn, FromName)
                        Else
                            SendTicketEMail(mData, "[%SITENAME% #" & mTicketID & "] Appointment - " & Subject, CCemail, AlertUser, m_Filename, sqlconn, FromName)
                        End If
                    End If
                Case clsTicket.TicketType.Ticket_Elevate

                    ' Elevation clears the owner, sets Status 1 and raises the level by one,
                    ' holding it at 5: level 3 becomes 4, and 5 stays 5. No email is queued for
                    ' this type, though recipients and body were still computed above.
                    ESQL(sqlconn, "Update Tickets Set UserID=0,LEVEL=IF(LEVEL=5,5,LEVEL+1),Status=1,UpdateDate=Now() where TicketID=" & mTicketID)
                Case clsTicket.TicketType.Parts_Ordered 'Order 
                    ' Order and quote entries create a companion row whose id is the new
                    ' TicketDataID, starting at status 1, so that row shares its id with this
                    ' history entry.
                    ESQL(sqlconn, "Insert Into orderparts (OrderPartID,Status) Values(" & ticketDataID & ",1);")
                Case clsTicket.TicketType.Quote_Request
                    ESQL(sqlconn, "Insert Into quotes (quoteID,Status) Values(" & ticketDataID & ",1);")
            End Select
            Try
                ' Each plugin is given the ticket info, the entry type, the pre-signature text,
                ' the sender Address and UserID. An exception from one plugin ends the loop for
                ' the rest, but it is swallowed and the entry id is still returned.
                For Each TP As ITicket In objPlugin.TicketPlugin
                    TP.UpdateTicket(objPlugin.GetTicketInfo(mTicketID), mType, attachData, Address, UserID)
                Next
            Catch ex As Exception

            End Try
            Return ticketDataID
        Catch
            Return 0
        End Try

    End Function
#End Region
#Region "Get A Property"
    ''' <summary>
    ''' Reads one Properties value by name, escaping the name for a MySQL string literal by doubling
    ''' backslashes and quotes. The helper's "-9999" not-found value, a Nothing result or an
    ''' exception all yield DefaultValue, so a stored "-9999" cannot be told apart from a missing
    ''' property. A failed query comes back from MySqlHelperExecuteScalar as "", which is returned
    ''' as the value.
    ''' </summary>
    Friend Function Prop(ByVal Name As String, ByVal DefaultValue As String, ByVal Conn As clsDB) As String
        Try
            Dim DBValue As String = MySqlHelperExecuteScalar(Conn, "Select Value From Properties Where Name='" & Name.Replace("\", "\\").Replace("'", "''") & "';")
            If DBValue Is Nothing OrElse DBValue = "-9999" Then
                Return DefaultValue
            Else
                Return DBValue
            End If

        Catch
        End Try
        Return DefaultValue
    End Function
#End Region
#Region "SendTicketEMail"
    ''' <summary>
    ''' Queues an email by inserting it into OutGoingEmails rather than sending it. Returns True
    ''' once the insert has been attempted, and False when mTo has no "@" or a step throws. Username
    ''' is stored as the From value. Body CRLFs become "&lt;BR&gt;" and the site footer is appended.
    ''' </summary>
    Friend Function SendTicketEMail(ByVal mBody As String, ByVal mSubject As String, ByVal mCC As String, ByVal mTo As String, ByVal mAttach As String, ByRef sqlconn As clsDB, ByVal Username As String) As Boolean
        Dim hasAttachName As Integer = 1
        Dim sqlcmd As String
        Dim ReturnBool As Boolean = False
        Dim attachment As Byte()
        Dim email As System.Text.RegularExpressions.Match
        Dim newCCs As String
        Try
            If mTo IsNot Nothing AndAlso mTo.IndexOf("@") <> -1 Then
                If mTo.Contains(";") Then
                    Dim parts As String() = mTo.Split(New Char() {";"c}, 2)
                    mTo = parts(0)
                    mCC.TrimEnd(";"c)
                    mCC = String.Format("{0};{1}", mCC, parts(1))
                End If
                mTo = Text.RegularExpressions.Regex.Match(mTo, "[a-zA-Z0-9_\-\.\&\^\~\$\#\*]+@[a-zA-Z0-9_\-\.]+\.[a-zA-Z]{2,5}").Groups(0).Value.ToString
                newCCs = ""
                If Not mCC Is Nothing Then
                    For Each email In Text.RegularExpressions.Regex.Matches(mCC, "[a-zA-Z0-9_\-\.\&\^\~\$\#\*]+@[a-zA-Z0-9_\-\.]+\.[a-zA-Z]{2,5}")
                        If email.Groups(0).ToString.ToLower.IndexOf(mTo.ToLower.Trim) = -1 Then
                            newCCs &= email.Groups(0).ToString & ";"
                        End If
                    Next
                End If
                ' The footer comes from Config with %supportemail% and %sitename% filled from the
                ' same row, and literal backslash-n sequences turned into CRLF. It is appended
                ' after the body's CRLFs were converted, so the footer's own line breaks stay CRLF
                ' rather than "<BR>".
                Dim strFooter As String = MySqlHelperExecuteScalar(sqlconn, "Select REPLACE(REPLACE(REPLACE(MessageFooter,'%supportemail%',SupportEmail),'%sitename%',SiteName),'\\n',Convert(CONCAT(CHAR(13),CHAR(10)) Using UTF8)) From Config")
                If strFooter <> "" Then
                    mBody = mBody.Replace(vbCrLf, "<BR>") & "<BR>" & strFooter
                Else
                    mBody = mBody.Replace(vbCrLf, "<BR>")
                End If
                sqlcmd = "Insert Into OutGoingEmails (`From`,`To`,`CC`,`Subject`,`Body`,`AttachName`,`Attachment`) " & _
                "Values(" & CheckString(Username, ",") & _
                CheckString(mTo, ",") & CheckString(newCCs, ",") & CheckString(mSubject, ",") & CheckString(mBody, ",")
                ' hasAttachName is 1 or 0 and is And-ed with a Boolean whose True is -1. 1 And -1
                ' is 1, and 0 And anything is 0, so the bytes branch runs only for an existing
                ' path longer than one character. That path is stored whole as AttachName with the
                ' bytes as ?alfa; otherwise both columns get empty strings.
                If Not mAttach Is Nothing AndAlso mAttach.Length > 1 Then hasAttachName = 1 Else hasAttachName = 0
                If hasAttachName And (File.Exists(mAttach)) Then
                    attachment = GetFileasByte(mAttach)
                    sqlcmd = sqlcmd & CheckString(mAttach, ",") & "?alfa)"
                    MySqlHelperCommandExecute(sqlconn, sqlcmd, "?alfa", attachment)
                Else
                    sqlcmd = sqlcmd & "'','')"
                    MySqlHelperExecuteNonQuery(sqlconn, sqlcmd)
                End If
                ReturnBool = True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
        Return ReturnBool
    End Function
#End Region
    ''' <summary>
    ''' Builds a plain-text summary of a ticket's computer, client or location, contact and subject,
    ''' followed by BodyData. Columns are read by position because several share a name: 0 subject,
    ''' 1–3 computer, 4–9 client, 10–15 location, 16–19 the computer's contact, 20–23 the contact
    ''' whose Email equals the requestor. On an error it returns the text built so far, without
    ''' BodyData.
    ''' </summary>
    Friend Function CreateMSG(ByVal ticketid As Integer, ByVal BodyData As String, ByRef objdb As clsDB) As String
        Dim message As String = ""
        Try
            Dim mTicketDS As DataSet = objdb.ExecuteDataTable("Select Tickets.Subject,Computers.ComputerID,Computers.Name,Computers.Username,Clients.ClientID,Clients.Company,Clients.Address1,Clients.City,Clients.State,Clients.Phone,Locations.LocationID,Locations.Name,Locations.Address,Locations.City,Locations.State,Locations.Phone,Contacts.ContactID,Contacts.Firstname,Contacts.Lastname,Contacts.Phone,Contacts2.ContactID,Contacts2.Firstname,Contacts2.Lastname,Contacts2.Phone From ((((Tickets Left Join Clients on Tickets.ClientID=Clients.ClientID) Left Join Computers on Tickets.ComputerID=Computers.ComputerID) Left Join Locations on Computers.LocationID=Locations.LocationID) Left Join Contacts on Computers.ContactID=Contacts.ContactID) Left Join Contacts Contacts2 on Tickets.RequestorEmail=Contacts2.Email Where Tickets.TicketID=" & ticketid)
            If Not mTicketDS Is Nothing AndAlso mTicketDS.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In mTicketDS.Tables(0).Rows
                    If dr.IsNull(1) = False And dr.IsNull(1) = False And dr.IsNull(2) = False And dr.IsNull(3) = False Then
                        ' The computer line is "Name\Username", written only when the computer id,
                        ' name and user name are all present.
                        message &= dr.Item(2).ToString & "\" & dr.Item(3).ToString + vbCrLf
                    End If
                    If dr.IsNull(4) = False And dr.IsNull(5) = False Then
                        message &= dr.Item(5).ToString & vbCrLf
                    End If
                    ' A location with an id and a name supplies its name, "Address, City State"
                    ' and phone; otherwise the client's own address and phone are used. Phones of
                    ' one character or less are skipped.
                    If dr.IsNull(10) = False And dr.IsNull(11) = False Then
                        message &= dr.Item(11).ToString & vbCrLf
                        If dr.IsNull(12) = False And dr.IsNull(13) = False And dr.IsNull(14) = False Then
                            message &= dr.Item(12).ToString & ", " & dr.Item(13).ToString & " " & dr.Item(14).ToString & vbCrLf
                        End If
                        If dr.IsNull(15) = False AndAlso dr.Item(15).ToString.Length > 1 Then
                            message &= dr.Item(15).ToString & vbCrLf
                        End If
                    Else
                        If dr.IsNull(6) = False And dr.IsNull(7) = False And dr.IsNull(8) = False Then
                            message &= dr.Item(6).ToString & ", " & dr.Item(7).ToString & " " & dr.Item(8).ToString & vbCrLf
                        End If
                        If dr.IsNull(9) = False AndAlso dr.Item(9).ToString.Length > 1 Then
                            message &= dr.Item(9).ToString & vbCrLf
                        End If
                    End If
                    ' The computer's contact is used first; the contact matched by requestor email
                    ' is used only when it is absent. Either prints "First Last - Phone", with the
                    ' phone part optional.
                    If dr.IsNull(16) = False And dr.IsNull(17) = False And dr.IsNull(18) = False Then
                        message &= dr.Item(17).ToString & " " & dr.Item(18).ToString
                        If dr.IsNull(19) = False Then message &= " - " & dr.Item(19).ToString
                        message &= vbCrLf
                    ElseIf dr.IsNull(20) = False And dr.IsNull(21) = False And dr.IsNull(22) = False Then
                        message &= dr.Item(21).ToString & " " & dr.Item(22).ToString
                        If dr.IsNull(23) = False Then message &= " - " & dr.Item(23).ToString
                        message &= vbCrLf
                    End If
                    If dr.IsNull(0) = False Then
                        message &= "Subject: " & dr.Item(0).ToString & vbCrLf
                    End If
                Next
            End If
            mTicketDS = Nothing
            message &= BodyData & vbCrLf
        Catch

        End Try
        Return message
    End Function
    ''' <summary>
    ''' Returns a file's whole contents, or Nothing when the path does not exist; callers treat
    ''' Nothing as no attachment. The buffer is sized from the stream length, so a zero-length file
    ''' gives an empty array (upper bound -1).
    ''' </summary>
    Friend Function GetFileasByte(ByVal Filename As String) As Byte()
        If File.Exists(Filename) Then
            Dim fs As FileStream = New FileStream(Filename, FileMode.Open)
            Dim fileData(CInt(fs.Length) - 1) As Byte
            fs.Read(fileData, 0, fs.Length)
            fs.Close()
            Return fileData
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' HTML-encodes any value for output. Convert.ToString turns DBNull and Nothing into "", so
    ''' null columns render as empty text.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(value))
    End Function

#Region "Generate Finish Message"
    ''' <summary>
    ''' Fills the Config finish-message template. %supportemail% and %sitename% are filled by SQL
    ''' REPLACE, which matches only that exact lowercase spelling. Then %subject% (HTML-encoded) and
    ''' %ticketid% are swapped case-insensitively by regex. Example: "Ticket %TicketID% done" for
    ''' ticket 42 gives "Ticket 42 done". Any error returns "".
    ''' </summary>
    Friend Function GenerateFinishMessage(ByRef sqlconn As clsDB, ByVal TicketID As Integer, ByVal Subject As String) As String
        Try
            Dim strFinish As String = MySqlHelperExecuteScalar(sqlconn, "Select REPLACE(REPLACE(FinishMessage,'%supportemail%',SupportEmail),'%sitename%',SiteName)  From Config")
            strFinish = System.Text.RegularExpressions.Regex.Replace(strFinish, "\%subject\%", HtmlText(Subject), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strFinish = System.Text.RegularExpressions.Regex.Replace(strFinish, "\%ticketid\%", TicketID.ToString, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Return strFinish
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region
#Region "Generate Support Message"
    ''' <summary>
    ''' Applies the same template filling as GenerateFinishMessage to Config.SupportMessage.
    ''' CreateTicketItem prepends the result to new-ticket requester emails.
    ''' </summary>
    Friend Function GenerateSupportMessage(ByVal Subject As String, ByVal TicketID As Integer, ByRef sqlconn As clsDB) As String
        Try
            Dim strSupport As String = MySqlHelperExecuteScalar(sqlconn, "Select REPLACE(REPLACE(SupportMessage,'%supportemail%',SupportEmail),'%sitename%',SiteName)  From Config")
            strSupport = System.Text.RegularExpressions.Regex.Replace(strSupport, "\%subject\%", HtmlText(Subject), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strSupport = System.Text.RegularExpressions.Regex.Replace(strSupport, "\%ticketid\%", TicketID.ToString, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Return strSupport
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Renders a ticket's history newest entry first, then a summary block of ticket, client,
    ''' contact and computer details, as HTML or plain text. The whole result is "" if anything
    ''' outside the guarded spots throws. ForCustomer keeps only a fixed list of entry types. A
    ''' Tempfiles collection enables inline images from files already in %Temp% and collects their
    ''' paths; with Nothing, attachments always show as links.
    ''' </summary>
    Friend Function ReadingViewRev(ByVal TicketID As Integer, ByRef sqlconn As clsDB, Optional ByVal HTML As Boolean = True, Optional ByRef Tempfiles As Collection = Nothing, Optional ByVal ForCustomer As Boolean = False) As String
        Dim BodyString As String = "<Font Color=white>___</font><br>"
        Dim ds As DataSet = Nothing
        Try
            'Get Ticket Notes for Ticket
            Dim inAttachmentTable As Boolean = False
            ' Data is cut to its first 1000 characters in SQL, so an attachment tail beyond that
            ' point cannot be parsed and the name shows empty. AttachLen is the stored byte length
            ' and is NULL when there are no bytes. TicketDataType supplies the type's display
            ' name, and Users the author.
            Dim sqlcmd As String = "Select ticketdata.TicketDataID,ticketdata.Datatype,Left(ticketdata.Data,1000) AS Data,Length(ticketdata.Attachment) as AttachLen,ticketdata.Address,ticketdata.ticketdataDate, TicketDataTypes.TicketDataType,Users.Email,Users.Name as Usersname From TicketData left join Users on TicketData.UserID=Users.UserID " & _
                     " left join ticketdatatypes  on TicketData.DataType=ticketdatatypes.TicketDataID WHERE TicketData.TicketID=" & TicketID
            Dim AttachName As String
            If ForCustomer Then
                sqlcmd = sqlcmd & " AND TicketData.DataType IN (1,2,5,6,11,12,13) "
            End If
            ' The entry count comes from property TicketItemAlertMax, 300 by default; a
            ' non-numeric value makes CInt throw and the method return "".
            ds = MySqlHelperExecuteDataset(sqlconn, sqlcmd & " Order By ticketdata.TicketDataID DESC Limit " & CInt(Prop("TicketItemAlertMax", "300", sqlconn)))
            If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In ds.Tables(0).Rows
                    If HTML Then
                        AttachName = ""
                        Try
                            ' Recovers the name from the stored tail. Starting at "<-Attachment->"
                            ' plus 16 skips the 14-character marker and its CRLF, then reading to
                            ' the next CRLF gives the name. For "...<-Attachment->" CRLF "log.txt"
                            ' CRLF "120" this yields "log.txt". Any failure leaves the name empty.
                            If CInt(dr("AttachLen")) > 0 Then
                                AttachName = dr("Data").ToString.Trim.Substring(dr("Data").ToString.Trim.LastIndexOf("<-Attachment->") + 16)
                                AttachName = AttachName.Substring(0, AttachName.IndexOf(vbCrLf)).Trim

                            End If
                        Catch
                            AttachName = ""
                        End Try
                        ' Attachment-type entries that follow an entry with an attachment become
                        ' extra rows in that entry's still-open attachment table instead of
                        ' getting their own block. The first entry of another type closes the
                        ' table and then renders normally.
                        If inAttachmentTable Then
                            If CInt(dr.Item("DataType")) = clsTicket.TicketType.Attachment Then
                                Try
                                    ' Inlining needs a Tempfiles collection, a .gif, .jpg or .png
                                    ' extension (exact lowercase match) and an existing %Temp%
                                    ' file named "<TicketDataID><name>". The path is added once,
                                    ' keyed by itself, so the caller can clean those files up
                                    ' later. Anything else gets a link carrying the documentid.
                                    If Not Tempfiles Is Nothing AndAlso _
                                    (System.IO.Path.GetExtension(AttachName) = ".gif" Or _
                                    System.IO.Path.GetExtension(AttachName) = ".jpg" Or _
                                    System.IO.Path.GetExtension(AttachName) = ".png") Then
                                        AttachName = dr("TicketDataID").ToString & AttachName
                                        If Not File.Exists(System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName) Then Exit Try

                                        If Not Tempfiles.Contains(System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName) Then
                                            Tempfiles.Add(System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName, System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName)
                                        End If
                                        BodyString &= "<tr><td><img src='" & HtmlText(System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName) & "'></td></tr>"
                                        GoTo SkipNormal
                                    End If
                                    BodyString &= "<tr><td>Attachment: <a  target='_top' href='evvalin:open?documentid=" & dr("TicketDataID").ToString & "'>" & HtmlText(AttachName) & "</a></td></tr>"
                                Catch ex As Exception
                                    BodyString &= "<tr><td>Attachment: <a  target='_top' href='evvalin:open?documentid=" & dr("TicketDataID").ToString & "'>" & HtmlText(AttachName) & "</a></td></tr>"
                                End Try
                            Else
                                BodyString &= "</table>"
                                inAttachmentTable = False
                            End If
                        End If
' Rows added to an open attachment table arrive here with inAttachmentTable still True and skip
' the normal block.
SkipNormal:
                        If inAttachmentTable = False Then
                            BodyString &= "<Table Width=100% Cellpadding=0 cellspacing=0 border=0>"
                            ' Writes the heading line "Type by sender on date". AndAlso binds
                            ' tighter than OrElse, so the test reads: (not Ticket_Assigned, not
                            ' 199, not Attachment) OrElse (a CommentAdded entry not starting with
                            ' "Stalled").
                            If CInt(dr("DataType")) <> clsTicket.TicketType.Ticket_Assigned AndAlso CInt(dr("DataType")) <> 199 AndAlso CInt(dr("DataType")) <> clsTicket.TicketType.Attachment OrElse
                            (CInt(dr("DataType")) = clsTicket.TicketType.CommentAdded And dr.Item("Data").ToString.StartsWith("Stalled") = False) Then
                                BodyString &= "<tr><td Valign=top align=left colspan=2 ><nobr>" & HtmlText(dr("TicketDataType")) & " by "
                                ' Entries with no user author show the first address found in
                                ' their Address field; staff entries show the user's name linked
                                ' to their email.
                                If dr.IsNull("Usersname") Then
                                    Dim matchres As String = System.Text.RegularExpressions.Regex.Match(dr("Address").ToString, "[a-zA-Z0-9_\-\.\&\^\~\$\#\*]+@[a-zA-Z0-9_\-\.]+\.[a-zA-Z]{2,5}").Groups(0).Value.ToString
                                    BodyString &= "<a class=External  href=""mailto:" & matchres & """>" & matchres & "</a> on "
                                Else
                                    Dim matchres As String = System.Text.RegularExpressions.Regex.Match(dr("Email").ToString, "[a-zA-Z0-9_\-\.\&\^\~\$\#\*]+@[a-zA-Z0-9_\-\.]+\.[a-zA-Z]{2,5}").Groups(0).Value.ToString
                                    BodyString &= "<a class=External  href=""mailto:" & matchres & """>" & HtmlText(dr.Item("Usersname")) & "</a> on "
                                End If
                                BodyString &= ""
                                BodyString &= dr("ticketdataDate").ToString & "</nobr></td></tr>"
                            End If

                            ' A body cell is written for all entries except Ticket_Opened and
                            ' Attachment. Create gets a green right arrow, and assignments and
                            ' "Stalled" comments get "*". Any other entry gets a green right arrow
                            ' when no user wrote it, or a blue left arrow when a staff user did.
                            If CInt(dr("DataType")) <> clsTicket.TicketType.Ticket_Opened AndAlso CInt(dr("DataType")) <> clsTicket.TicketType.Attachment Then
                                BodyString &= "<tr>"
                                If CInt(dr("DataType")) = clsTicket.TicketType.Create Then
                                    BodyString &= "<td colspan=2 Align=left Style='Color:DarkGreen;'><font><font size=+3><b>→</b></font>&nbsp;"
                                ElseIf CInt(dr("DataType")) = clsTicket.TicketType.Ticket_Assigned OrElse CInt(dr("DataType")) = clsTicket.TicketType.Create OrElse CInt(dr("DataType")) = clsTicket.TicketType.Ticket_Opened OrElse (CInt(dr("DataType")) = clsTicket.TicketType.CommentAdded And dr.Item("Data").ToString.StartsWith("Stalled")) Then
                                    BodyString &= "<td colspan=2 Align=left><font>*&nbsp;"
                                Else
                                    If dr.IsNull("Usersname") Then
                                        BodyString &= "<td colspan=2 Align=left Style='Color:DarkGreen;'><font><font size=+3><b>→</b></font>&nbsp;"
                                    Else
                                        BodyString &= "<td colspan=2 Align=left Style='Color:Blue;'><font><font size=+3><b>←</b></font>&nbsp;"
                                    End If

                                End If
                                Dim Body As String = dr("Data").ToString.Trim

                                Dim bodyText As String = ""
                                'Here we strip all of the blank lines that follow the From: line.
                                Try
                                    ' Cleans up before display: cuts at the last header marker,
                                    ' drops one leading CRLF, removes style and script blocks
                                    ' whole, then strips every remaining tag, leaving plain text.
                                    If Body.LastIndexOf("<-Message Headers->") > -1 Then
                                        Body = Body.Substring(0, Body.LastIndexOf("<-Message Headers->"))
                                    End If

                                    If Body.StartsWith(vbCrLf) Then Body = Body.Substring(2).Trim
                                    'This should strip out all of the HTML...
                                    Body = Text.RegularExpressions.Regex.Replace(Body, "<style[^>]*>.*?<\/style>", "", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
                                    Body = Text.RegularExpressions.Regex.Replace(Body, "<script[^>]*>.*?<\/script>", "", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)

                                    Body = Text.RegularExpressions.Regex.Replace(Body, "<[^>]*>", "")

                                    ' Quoted history is folded. The first line starting, after
                                    ' spaces, with "From:", "____", "-----", "&gt;", ">" or "->"
                                    ' splits the body. Text before it stays visible, and the rest
                                    ' goes into a hidden anchor "t<TicketDataID>" whose content
                                    ' replaces the "...quoted message..." span when clicked.
                                    ' Without such a line, "you wrote:" marks the split and stays
                                    ' on the visible side. A body with neither is shown whole.
                                    Dim Match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Body, "^ *(From\:|____|-----|\&gt\;|>|->)", System.Text.RegularExpressions.RegexOptions.Multiline)
                                    If Match.Success Then
                                        bodyText &= Body.Substring(0, Match.Groups(1).Index)
                                        If bodyText.EndsWith(vbCrLf) Then bodyText = bodyText.Substring(0, bodyText.Length - 2)
                                        bodyText &= "<span onclick=""this.innerHTML=t" & dr("TicketDataID").ToString & ".innerHTML; """ & "><font color1=blue style='cursor:hand;'>...<u>quoted message</u>...</font></span><a id='t" & dr("TicketDataID").ToString & "' style='text-decoration:none;display:none;'>"
                                        bodyText &= Body.Substring(Match.Groups(1).Index)
                                        bodyText &= "</a>"
                                    Else
                                        If Body.IndexOf("you wrote:") > -1 Then
                                            bodyText &= Body.Substring(0, Body.IndexOf("you wrote:") + 10)
                                            If bodyText.EndsWith(vbCrLf) Then bodyText = bodyText.Substring(0, bodyText.Length - 2)
                                            bodyText &= "<span onclick=""this.innerHTML=t" & dr("TicketDataID").ToString & ".innerHTML; """ & "><font color1=blue style='cursor:hand;'>...<u><b>quoted message</b></u>...</font></span><a id='t" & dr("TicketDataID").ToString & "' style='text-decoration:none;display:none;'>"
                                            bodyText &= Body.Substring(Body.IndexOf("you wrote:") + 10)
                                            bodyText &= "</a>"
                                        Else
                                            bodyText = Body
                                        End If
                                    End If
                                Catch
                                    bodyText = ""
                                End Try
                                ' Squeezes whitespace: runs of spaces shrink, empty paragraphs go,
                                ' CRLFs are tidied, turned into <br>, and repeated <br> collapsed.
                                ' Example: "a" CRLF CRLF CRLF "b" becomes "a" CRLF CRLF "b" after
                                ' the first pair pass, "a" CRLF "b" after the second, then
                                ' "a<br>b".
                                bodyText = bodyText.Replace("   ", " ").Replace("  ", " ").Replace("  ", " ").Replace("<p><br></p>", "").Replace(vbCrLf & " ", vbCrLf).Replace(";" & vbCrLf, ";").Replace(">" & vbCrLf, ">").Replace(" " & vbCrLf, vbCrLf).Replace(vbCrLf & vbCrLf, vbCrLf).Replace(vbCrLf & vbCrLf, vbCrLf).Replace(vbCrLf, "<br>").Replace("<br><br><br>", "<br>").Replace("<br><br>", "<br>").Replace("<br><br>", "<br>").Replace("<br><br>", "<br>")

                                BodyString &= bodyText & "</font></td></tr>"
                            End If
                            BodyString &= "<tr><td colspan=2 >&nbsp;</td></tr>"
                            BodyString &= "<tr><td colspan=2>&nbsp;</td></tr>"
                            BodyString &= "</table>"

                            ' An entry with stored bytes opens a small attachment table holding
                            ' its image or link. The table is left open and inAttachmentTable is
                            ' set, so following Attachment-type entries join it.
                            If CInt(dr("AttachLen")) > 0 Then
                                Try
                                    If Not Tempfiles Is Nothing AndAlso _
                                    (System.IO.Path.GetExtension(AttachName) = ".gif" Or _
                                    System.IO.Path.GetExtension(AttachName) = ".jpg" Or _
                                    System.IO.Path.GetExtension(AttachName) = ".png") Then
                                        AttachName = dr("TicketDataID").ToString & AttachName
                                        If Not File.Exists(System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName) Then Exit Try

                                        If Not Tempfiles.Contains(System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName) Then
                                            Tempfiles.Add(System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName, System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName)
                                        End If
                                        BodyString &= "<table ><tr><td><img style='max-width:600px;' src='" & HtmlText(System.Environment.ExpandEnvironmentVariables("%Temp%\") & AttachName) & "'></td></tr>"
                                        GoTo SkipNormal2
                                    End If
                                    BodyString &= "<table ><tr><td>Attachment: <a target='_top' href='evvalin:open?documentid=" & dr("TicketDataID").ToString & "'>" & HtmlText(AttachName) & "</a></td><tr>"

                                Catch ex As Exception
                                    BodyString &= "<table ><tr><td>Attachment: <a target='_top' href='evvalin:open?documentid=" & dr("TicketDataID").ToString & "'>" & HtmlText(AttachName) & "</a></td><tr>"
                                End Try
SkipNormal2:
                                inAttachmentTable = True
                            End If
                        End If
                    Else
                        ' The plain-text form writes "Type by name on date", then the body cut at
                        ' the first header marker and stripped of tags. Everything from the first
                        ' quoted line onward is dropped; there is no "-----" or "you wrote:" split
                        ' here, and line breaks stay CRLF.
                        BodyString &= dr("TicketDataType").ToString & " by "
                        If dr.IsNull("Usersname") Then
                            BodyString &= "" & dr("Address").ToString & " on "
                        Else
                            BodyString &= "" & dr.Item("Usersname").ToString & " on "
                        End If
                        BodyString &= dr("ticketdataDate").ToString & vbCrLf & vbCrLf
                        Dim Body As String = dr("Data").ToString.Trim

                        Dim bodyText As String = ""
                        'Here we strip all of the blank lines that follow the From: line.
                        Try
                            If Body.IndexOf("<-Message Headers->") > -1 Then
                                Body = Body.Substring(0, Body.IndexOf("<-Message Headers->"))
                            End If

                            If Body.StartsWith(vbCrLf) Then Body = Body.Substring(2).Trim
                            'This should strip out all of the HTML...
                            Body = Text.RegularExpressions.Regex.Replace(Body, "<style[^>]*>.*?<\/style>", "", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
                            Body = Text.RegularExpressions.Regex.Replace(Body, "<script[^>]*>.*?<\/script>", "", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)

                            Body = Text.RegularExpressions.Regex.Replace(Body, "<[^>]*>", "")

                            Dim Match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Body, "^ *(From\:|____|\&gt\;|>|->)", System.Text.RegularExpressions.RegexOptions.Multiline)
                            If Match.Success Then
                                bodyText &= Body.Substring(0, Match.Groups(1).Index)
                                If bodyText.EndsWith(vbCrLf) Then bodyText = bodyText.Substring(0, bodyText.Length - 2)
                                Exit Try
                            End If
                            bodyText = Body
                        Catch
                            bodyText = ""
                        End Try
                        bodyText = bodyText.Replace("   ", " ").Replace("  ", " ").Replace("  ", " ").Replace("<p><br></p>", "").Replace(vbCrLf & " ", vbCrLf).Replace(";" & vbCrLf, ";").Replace(">" & vbCrLf, ">").Replace(" " & vbCrLf, vbCrLf).Replace(vbCrLf & vbCrLf, vbCrLf).Replace(vbCrLf & vbCrLf, vbCrLf)
                        BodyString &= bodyText & vbCrLf & vbCrLf
                    End If

                Next
            End If
            ds.Dispose()
            ds = Nothing

            ' The summary query uses fallbacks. Address, city, state and location phone come from
            ' the location, else the client. The contact comes from the computer's contact, else
            ' the location's contact, else the client's own name fields. Phone and fax fall
            ' further back to location and client, and Category shows "Unassigned" when none is
            ' set. This block is appended after the history, at the end of the output.
            ds = MySqlHelperExecuteDataset(sqlconn, "Select Tickets.ClientID,Locations.LocationID,CONCAT(Computers.Name,'.',Computers.Domain) as ComputerName,Computers.LocalAddress,Computers.ComputerID,Computers.RouterAddress,Computers.MAC,Computers.OS,Tickets.TicketID,Tickets.Subject,Tickets.DueDate ,Tickets.StartedDate,Tickets.ContactDate,Tickets.UpdateDate,Tickets.RequestorEmail,Tickets.CCEmail,Tickets.Level, " & _
                                                 "ticketstatus.ticketstatus,ticketpriority.name as ticketpriority," & _
                                                 "Clients.Company,IFNULL(Locations.Address,Clients.Address1) as Address,IFNULL(Locations.City,Clients.City) as City,IFNULL(Locations.State,Clients.State) as State," & _
                                                 "Locations.Name as Location,IFNULL(Locations.Phone,Clients.Phone) as LocPhone, " & _
                                                 "IFNULL(c1.firstname,IFNULL(c2.firstname,clients.firstname)) as FirstName, " & _
                                                 "IFNULL(c1.lastname,IFNULL(c2.lastname,clients.lastname)) as LastName, " & _
                                                 "IFNULL(c1.Phone,IFNULL(c2.Phone,IFNULL(Locations.Phone,Clients.Phone))) as Phone, " & _
                                                 "IFNULL(c1.ContactID,IFNULL(c2.ContactID,0)) as ContactID, " & _
                                                 "IFNULL(c1.Fax,IFNULL(c2.Fax,IFNULL(Locations.Fax,Clients.Fax))) as Fax,IFNULL(c1.cell,IFNULL(c2.cell,'')) as Cell," & _
                                                 "Users.Name as Owner,IFNULL(InfoCategory.CategoryName,'Unassigned') as Category " & _
                                                 "From Tickets left join Users on Tickets.UserID=Users.UserID left join ticketpriority on ticketpriority.Priority=Tickets.Priority left join Computers on Computers.ComputerID=Tickets.ComputerID " & _
                                                 " left join Clients on Clients.ClientID=Tickets.ClientID " & _
                                                 "left join ticketstatus on ticketstatus.ticketstatusID=Tickets.status " & _
                                                 " left join Locations on Locations.LocationID=Computers.LocationID " & _
                                                 "Left join Contacts c1 on c1.ContactID=Computers.ContactID " & _
                                                 "Left join Contacts c2 on c2.ContactID=Locations.ContactID " & _
                                                 "Left Join InfoCategory on InfoCategory.ID=Tickets.Category " & _
                                                 " WHERE TicketID=" & TicketID)
            'Now Append the Ticket Information header to the front of the ticket data.
            If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In ds.Tables(0).Rows
                    If HTML = True Then
                        BodyString &= "<div style='border:1 solid black;Padding:5;Width:100%'>"
                        BodyString &= "<Table Width=100%>"
                        BodyString &= "<tr><td Valign=top >"
                        BodyString &= "<nobr>Ticket ID:&nbsp;<a target='_top' href='evvalin:open?ticketid=" & dr("TicketID").ToString() & "'>" & dr("TicketID").ToString() & "</a></nobr><BR>"
                        BodyString &= "<nobr>Status:&nbsp;" & HtmlText(dr("ticketstatus")) & "</nobr><BR>"
                        If dr.IsNull("Owner") = False Then BodyString &= "<nobr>Owner:&nbsp;" & HtmlText(dr("Owner")) & "</nobr><BR>"
                        BodyString &= "</td><td></td><td Valign=top >"
                        If dr.IsNull("ticketpriority") = False Then BodyString &= "<nobr>Priority:&nbsp;" & HtmlText(dr("ticketpriority")) & "</nobr><BR>"
                        BodyString &= "<nobr>Level:&nbsp;" & HtmlText(dr("Level")) & "</nobr><BR>"
                        BodyString &= "<nobr>Category:&nbsp;" & HtmlText(dr("Category")) & "</nobr><BR>"
                        BodyString &= "</td><td></td><td Align=Right Valign=top >"
                        If dr.IsNull("StartedDate") = False Then BodyString &= "<nobr>Started Date:&nbsp;" & dr("StartedDate").ToString() & "</nobr><BR>"
                        If dr.IsNull("ContactDate") = False Then BodyString &= "<nobr>Last Contact:&nbsp;" & dr("ContactDate").ToString() & "</nobr><BR>"

                        ' CDate on a null StartedDate throws and is swallowed, so in that case the
                        ' due-date line is simply left out.
                        Try
                            If dr.IsNull("DueDate") = False Then
                                If CDate(dr("DueDate")) > CDate(dr("StartedDate")) Then
                                    BodyString &= "<nobr>Due Date:&nbsp;" & CDate(dr("DueDate")).ToString("yyyy-MM-dd") & "</nobr><BR>"
                                End If
                            End If
                        Catch
                        End Try
                        BodyString &= "</td></tr>"
                        BodyString &= "<tr><td colspan=5 height=2px style='padding:2'></td></tr>"
                        'Client Information
                        BodyString &= "<tr><td valign=top "
                        ' Each of the three boxes gets a bordered inner table when any of its
                        ' fields is present; otherwise the open <td tag is just closed.
                        If dr.IsNull("Company") = False Or dr.IsNull("Location") = False Or dr.IsNull("Address") = False Or dr.IsNull("LocPhone") = False Then
                            BodyString &= " Style='border-top:1 solid #000000;border-bottom:1 solid #000000;border-left:1 solid #000000;border-right:1 solid #000000;padding:5;'><table>"
                            If dr.IsNull("Company") = False Then
                                BodyString &= "<tr><td>Company:&nbsp;</td><td><nobr><a target='_top' href='evvalin:open?clientid=" & HtmlText(dr("ClientID")) & "'>" & HtmlText(dr("Company")) & "</a></nobr></td></tr>"
                            End If
                            If dr.IsNull("Location") = False Then
                                BodyString &= "<tr><td>Location:&nbsp;</td><td><nobr><a target='_top' href='evvalin:open?locationid=" & HtmlText(dr("LocationID")) & "'>" & HtmlText(dr("Location")) & "</a></nobr></td></tr>"
                            End If
                            If dr.IsNull("Address") = False AndAlso dr.IsNull("City") = False AndAlso dr.IsNull("State") = False Then
                                BodyString &= "<tr><td>Address:&nbsp;</td><td><nobr>" & HtmlText(dr("Address").ToString.TrimEnd(".")) & ".  " & HtmlText(dr("City")) & ", " & HtmlText(dr("State")) & "</nobr></td></tr>"
                            End If
                            If dr.IsNull("LocPhone") = False AndAlso dr.Item("LocPhone").ToString <> "" Then
                                BodyString &= "<tr><td>Phone:&nbsp;</td><td><nobr>" & HtmlText(dr("LocPhone")) & "</nobr> </td></tr>"
                            End If
                            BodyString &= "</table>"
                        Else
                            BodyString &= ">"
                        End If
                        BodyString &= "</td>"
                        BodyString &= "<td>&nbsp;</td>"
                        'Contact Information
                        BodyString &= "<td valign=top "
                        If dr.IsNull("LastName") = False Or dr.IsNull("ContactID") = False Or dr.IsNull("Phone") = False Or dr.IsNull("Fax") = False Or dr.IsNull("Cell") = False Or dr.IsNull("LastName") = False Or dr.IsNull("FirstName") = False Then
                            ' The contact box needs non-blank first and last names. The contact
                            ' line links to the contact only when ContactID is above 0, and the
                            ' SQL sets it to 0 when neither contact row matched.
                            If dr.Item("LastName").ToString.Trim <> "" AndAlso dr.Item("FirstName").ToString.Trim <> "" Then
                                BodyString &= " Style='border-top:1 solid #000000;border-bottom:1 solid #000000;border-left:1 solid #000000;border-right:1 solid #000000;padding:5;'><table>"
                                If dr.IsNull("LastName") = False AndAlso dr.IsNull("ContactID") = False AndAlso dr.IsNull("FirstName") = False AndAlso dr("LastName").ToString <> "" AndAlso dr("FirstName").ToString <> "" Then
                                    BodyString &= "<tr><td>Contact:&nbsp;</td><td><nobr><b>" & IIf(CInt(dr("ContactID")) > 0, "<a  target='_top' href='evvalin:open?contactid=" & HtmlText(dr("ContactID")) & "'>" & HtmlText(dr("FirstName")) & " " & HtmlText(dr.Item("LastName")) & "</a>", HtmlText(dr("FirstName")) & " " & HtmlText(dr.Item("LastName"))).ToString & "</b></nobr></td></tr>"
                                End If
                                If dr.IsNull("Phone") = False AndAlso dr("Phone").ToString <> "" Then
                                    BodyString &= "<tr><td>Phone:&nbsp;</td><td><nobr>" & HtmlText(dr("Phone")) & "</nobr></td></tr>"
                                End If
                                If dr.IsNull("Fax") = False AndAlso dr("Fax").ToString <> "" Then
                                    BodyString &= "<tr><td>Fax:&nbsp;</td><td><nobr>" & HtmlText(dr("Fax")) & "</nobr></td></tr>"
                                End If

                                If dr.IsNull("Cell") = False AndAlso dr("Cell").ToString <> "" Then
                                    BodyString &= "<tr><td>Cell:&nbsp;</td><td><nobr>" & HtmlText(dr("Cell")) & "</nobr></td></tr>"
                                End If
                                BodyString &= "</table>"
                                BodyString &= "</td>"
                            Else
                                BodyString &= ">"
                            End If

                        Else
                            BodyString &= ">"
                        End If
                        BodyString &= "<td >&nbsp;</td>"

                        'Computer information
                        BodyString &= "<td valign=top "
                        If dr.IsNull("ComputerName") = False Or dr.IsNull("MAC") = False Or dr.IsNull("LocalAddress") = False Or dr.IsNull("RouterAddress") = False Or dr.IsNull("OS") = False Then
                            BodyString &= " Style='border-top:1 solid #000000;border-bottom:1 solid #000000;border-left:1 solid #000000;border-right:1 solid #000000;padding:5;'><table>"

                            If dr.IsNull("ComputerName") = False AndAlso dr("ComputerName").ToString <> "" Then
                                BodyString &= "<tr><td>Computer:&nbsp;</td><td><nobr><b><a target='_top' href='evvalin:open?computerid=" & HtmlText(dr("ComputerID")) & "'>" & HtmlText(dr("ComputerName")) & "</a></b></nobr></td></tr>"
                            End If
                            If dr.IsNull("MAC") = False AndAlso dr("MAC").ToString <> "" Then
                                ' MAC and router address link to external lookup pages, with the
                                ' value URL-escaped first and then HTML-encoded.
                                BodyString &= "<tr><td>MAC:&nbsp;</td><td><nobr><a class=External href='http://www.coffer.com/mac_find/?string=" & HtmlText(Uri.EscapeDataString(dr("MAC").ToString())) & "'>" & HtmlText(dr("MAC")) & "</a></nobr></td></tr>"
                            End If
                            If dr.IsNull("LocalAddress") = False AndAlso dr("LocalAddress").ToString <> "" Then
                                BodyString &= "<tr><td>LocalAddress:&nbsp;</td><td><nobr>" & HtmlText(dr("LocalAddress")) & "</nobr></td></tr>"
                            End If
                            If dr.IsNull("RouterAddress") = False AndAlso dr("RouterAddress").ToString <> "" Then
                                BodyString &= "<tr><td>RouterAddress:&nbsp;</td><td><nobr><a class=External  href='http://cqcounter.com/whois/?query=" & HtmlText(Uri.EscapeDataString(dr("RouterAddress").ToString())) & "'>" & HtmlText(dr("RouterAddress")) & "</nobr></td></tr>"
                            End If
                            If dr.IsNull("OS") = False AndAlso dr("OS").ToString <> "" Then
                                BodyString &= "<tr><td>OS:&nbsp;</td><td><nobr>" & HtmlText(dr("OS")) & "</nobr></td></tr>"
                            End If
                            BodyString &= "</table>"
                        Else
                            BodyString &= ">"
                        End If
                        BodyString &= "</td></tr>"

                        BodyString &= "<tr><td colspan=5 >&nbsp;</td></tr>"
                        BodyString &= "<tr><td colspan=5><table>"

                        BodyString &= "<tr><td><font size=+1>Requestor:&nbsp;</td><td><font size=+1><b>" & HtmlText(dr("RequestorEmail")) & "</b>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
                        If dr.IsNull("CCEmail") = False AndAlso dr("CCEmail").ToString <> "" Then
                            BodyString &= "CC: " & HtmlText(dr("CCEmail"))
                        End If
                        BodyString &= "</font></td></tr>"

                        BodyString &= "<tr><td><font size=+1>Subject:</td><td><font size=+1>" & HtmlText(dr("Subject")) & "</font></td></tr>"

                        BodyString &= "</table></td></tr>"
                        BodyString &= "<tr><td colspan=5 >&nbsp;</td></tr>"
                        BodyString &= "</table><BR>"
                    Else
                        ' The plain-text summary carries the same fields without links or boxes,
                        ' each section followed by blank lines.
                        BodyString &= "Ticket ID: " & dr("TicketID").ToString() & vbCrLf
                        BodyString &= " Status: " & dr("ticketstatus").ToString() & vbCrLf
                        If dr.IsNull("Owner") = False Then BodyString &= " Owner: " & dr("Owner").ToString() & vbCrLf
                        If dr.IsNull("ticketpriority") = False Then BodyString &= " Priority: " & dr("ticketpriority").ToString() & vbCrLf
                        BodyString &= " Level: " & dr("Level").ToString() & vbCrLf
                        BodyString &= " Category: " & dr("Category").ToString() & vbCrLf
                        If dr.IsNull("StartedDate") = False Then BodyString &= " Started Date: " & dr("StartedDate").ToString() & vbCrLf
                        If dr.IsNull("ContactDate") = False Then BodyString &= " Last Contact: " & dr("ContactDate").ToString() & vbCrLf

                        Try
                            If dr.IsNull("DueDate") = False Then
                                If CDate(dr("DueDate")) > CDate(dr("StartedDate")) Then
                                    BodyString &= " Due Date: " & CDate(dr("DueDate")).ToString("yyyy-MM-dd") & vbCrLf
                                End If
                            End If
                        Catch
                        End Try
                        BodyString &= vbCrLf
                        BodyString &= vbCrLf
                        'Client Information
                        If dr.IsNull("Company") = False Or dr.IsNull("Location") = False Or dr.IsNull("Address") = False Or dr.IsNull("LocPhone") = False Then
                            If dr.IsNull("Company") = False Then
                                BodyString &= "Company: " & dr("Company").ToString() & vbCrLf
                            End If
                            If dr.IsNull("Location") = False Then
                                BodyString &= "Location: " & dr("Location").ToString() & vbCrLf
                            End If
                            If dr.IsNull("Address") = False AndAlso dr.IsNull("City") = False AndAlso dr.IsNull("State") = False Then
                                BodyString &= "Address: " & dr("Address").ToString.TrimEnd(".") & ".  " & dr("City").ToString() & ", " & dr("State").ToString() & vbCrLf
                            End If
                            If dr.IsNull("LocPhone") = False AndAlso dr("LocPhone").ToString <> "" Then
                                BodyString &= "Phone: " & dr("LocPhone").ToString() & vbCrLf
                            End If
                        End If
                        BodyString &= vbCrLf
                        BodyString &= vbCrLf
                        'Contact Information
                        If dr.IsNull("LastName") = False Or dr.IsNull("ContactID") = False Or dr.IsNull("Phone") = False Or dr.IsNull("Fax") = False Or dr.IsNull("Cell") = False Or dr.IsNull("LastName") = False Or dr.IsNull("FirstName") = False Or dr("LastName").ToString <> "" Or dr("FirstName").ToString <> "" Then
                            If dr.IsNull("LastName") = False AndAlso dr.IsNull("ContactID") = False AndAlso dr.IsNull("FirstName") = False AndAlso dr("LastName").ToString <> "" AndAlso dr("FirstName").ToString <> "" Then
                                BodyString &= "Contact: " & dr("FirstName").ToString & " " & dr("LastName").ToString & vbCrLf
                            End If
                            If dr.IsNull("Phone") = False AndAlso dr("Phone").ToString <> "" Then
                                BodyString &= "Phone: " & dr("Phone").ToString() & vbCrLf
                            End If
                            If dr.IsNull("Fax") = False AndAlso dr("Fax").ToString <> "" Then
                                BodyString &= "Fax: " & dr("Fax").ToString() & vbCrLf
                            End If

                            If dr.IsNull("Cell") = False AndAlso dr("Cell").ToString <> "" Then
                                BodyString &= "Cell: " & dr("Cell").ToString() & vbCrLf
                            End If
                        End If
                        BodyString &= vbCrLf
                        BodyString &= vbCrLf
                        'Computer information
                        If dr.IsNull("ComputerName") = False Or dr.IsNull("MAC") = False Or dr.IsNull("LocalAddress") = False Or dr.IsNull("RouterAddress") = False Or dr.IsNull("OS") = False Then
                            If dr.IsNull("ComputerName") = False AndAlso dr("ComputerName").ToString <> "" Then
                                BodyString &= "Computer: " & dr("ComputerName").ToString() & vbCrLf
                            End If
                            If dr.IsNull("MAC") = False AndAlso dr("MAC").ToString <> "" Then
                                BodyString &= "MAC: " & dr("MAC").ToString() & vbCrLf
                            End If
                            If dr.IsNull("LocalAddress") = False AndAlso dr("LocalAddress").ToString <> "" Then
                                BodyString &= "LocalAddress: " & dr("LocalAddress").ToString() & vbCrLf
                            End If
                            If dr.IsNull("RouterAddress") = False AndAlso dr("RouterAddress").ToString <> "" Then
                                BodyString &= "RouterAddress: " & dr("RouterAddress").ToString() & vbCrLf
                            End If
                            If dr.IsNull("OS") = False AndAlso dr("OS").ToString <> "" Then
                                BodyString &= "OS: " & dr("OS").ToString() & vbCrLf
                            End If
                        End If
                        BodyString &= vbCrLf
                        BodyString &= vbCrLf

                        BodyString &= "Requestor: " & dr("RequestorEmail").ToString() & "      "
                        If dr.IsNull("CCEmail") = False AndAlso dr("CCEmail").ToString <> "" Then
                            BodyString &= "CC: " & dr("CCEmail").ToString()
                        End If
                        BodyString &= vbCrLf
                        BodyString &= "Subject:" & dr("Subject").ToString() & vbCrLf
                        BodyString &= vbCrLf
                    End If
                Next
            End If
            ds.Dispose()
            ds = Nothing
            If HTML Then
                BodyString &= "</div>"
            End If

        Catch
            ' On any error the dataset is disposed when one exists, and "" is returned, discarding
            ' partial output.
            Try
                ds.Dispose()
                ds = Nothing

            Catch
            End Try
            Return ""
        End Try
        Return BodyString
    End Function
#Region "Generate User Signature"
    ''' <summary>
    ''' Builds an HTML trailer of links for a ticket: the ticket itself, its computer as
    ''' "Name\Username", the client, and the location with address and phone (or the client's
    ''' address when there is no location). It also adds the contact, preferring the computer's
    ''' contact over the one matched by requestor email. Column positions match CreateMSG's join.
    ''' %SITENAME% stays as a token, and on failure the opening ticket link is still returned.
    ''' </summary>
    Friend Function GenerateUserTrailer(ByVal TicketID As Integer, ByRef sqlconn As clsDB) As String
        Dim ClientInfo As New Text.StringBuilder("<BR><BR>%SITENAME% Information<BR>Ticket <A HREF=evvalin:open?ticketid=" & TicketID.ToString & ">#" & TicketID.ToString & "</a><BR>")
        Try
            Using mTicketDS As DataSet = MySqlHelperExecuteDataset(sqlconn, "Select Tickets.TicketID,Computers.ComputerID,Computers.Name as computername,Computers.Username,Clients.ClientID,Clients.Company,Clients.Address1,Clients.City,Clients.State,Clients.Phone,Locations.LocationID,locations.name as locationname,Locations.Address,Locations.City,Locations.State,Locations.Phone,Contacts.ContactID,Contacts.Firstname,Contacts.Lastname,Contacts.Phone,Contacts2.ContactID,Contacts2.Firstname,Contacts2.Lastname,Contacts2.Phone From ((((Tickets Left Join Clients on Tickets.ClientID=Clients.ClientID) Left Join Computers on Tickets.ComputerID=Computers.ComputerID) Left Join Locations on Computers.LocationID=Locations.LocationID) Left Join Contacts on Computers.ContactID=Contacts.ContactID) Left Join Contacts Contacts2 on Tickets.RequestorEmail=Contacts2.Email Where Tickets.TicketID=" & TicketID)

                If Not mTicketDS Is Nothing AndAlso mTicketDS.Tables(0).Rows.Count > 0 Then
                    For Each dr As DataRow In mTicketDS.Tables(0).Rows
                        If dr.IsNull(1) = False And dr.IsNull(1) = False And dr.IsNull(2) = False And dr.IsNull(3) = False Then
                            ClientInfo.Append("<A href=evvalin:open?computerid=" & dr(1).ToString & ">" & HtmlText(dr.Item(2)) & "\" & HtmlText(dr.Item(3)) + "</a><br>")
                        End If
                        If dr.IsNull(4) = False And dr.IsNull(5) = False Then
                            ClientInfo.Append("<A href=evvalin:open?clientid=" & dr(4).ToString & ">" & HtmlText(dr.Item(5)) & "</a><br>")
                        End If
                        If dr.IsNull(10) = False And dr.IsNull(11) = False Then
                            ClientInfo.Append("<A href=evvalin:open?locationid=" & dr(10).ToString & ">" & HtmlText(dr.Item(11)) & "</a><br>")
                            If dr.IsNull(12) = False And dr.IsNull(13) = False And dr.IsNull(14) = False Then
                                ClientInfo.Append(HtmlText(dr.Item(12)) & " " & HtmlText(dr.Item(13)) & " " & HtmlText(dr.Item(14)) & "<BR>")
                            End If
                            If dr.IsNull(15) = False AndAlso dr.Item(15).ToString.Length > 1 Then
                                ClientInfo.Append(HtmlText(dr.Item(15)) & "<br>")
                            End If
                        Else
                            If dr.IsNull(6) = False And dr.IsNull(7) = False And dr.IsNull(8) = False Then
                                ClientInfo.Append(HtmlText(dr.Item(6)) & " " & HtmlText(dr.Item(7)) & " " & HtmlText(dr.Item(8)) & "<BR>")
                            End If
                            If dr.IsNull(9) = False AndAlso dr.Item(9).ToString.Length > 1 Then
                                ClientInfo.Append(HtmlText(dr.Item(9)) & "<br>")
                            End If
                        End If
                        If dr.IsNull(16) = False And dr.IsNull(17) = False And dr.IsNull(18) = False Then
                            ClientInfo.Append("<A href=evvalin:open?contactid=" & dr(16).ToString & ">" & HtmlText(dr.Item(17)) & " " & HtmlText(dr.Item(18)) & "</a>")
                            If dr.IsNull(19) = False Then ClientInfo.Append(" - " & HtmlText(dr.Item(19)))
                            ClientInfo.Append("<br>")
                        ElseIf dr.IsNull(20) = False And dr.IsNull(21) = False And dr.IsNull(22) = False Then
                            ClientInfo.Append("<A href=evvalin:open?contactid=" & dr(20).ToString & ">" & HtmlText(dr.Item(21)) & " " & HtmlText(dr.Item(22)) & "</a>")
                            If dr.IsNull(23) = False Then ClientInfo.Append(" - " & HtmlText(dr.Item(23)))
                            ClientInfo.Append("<br>")
                        End If
                        Exit For
                    Next
                End If
            End Using
        Catch ex As Exception
        End Try
        Return ClientInfo.ToString
    End Function
#End Region
#Region "Executing SQL"
    ''' <summary>
    ''' Runs a statement through MySqlHelperExecuteNonQuery and returns its affected-row count, 0 on
    ''' failure. CreateTicket treats a count above 0 as a successful insert.
    ''' </summary>
    Friend Function ESQL(ByRef sqlconn As clsDB, ByVal sql As String) As Integer
        Try
            Return MySqlHelperExecuteNonQuery(sqlconn, sql)
        Catch ex As Exception
            If ex.Message.StartsWith("Deadlock") Then
                Try
                    Return MySqlHelperExecuteNonQuery(sqlconn, sql)
                Catch ex2 As Exception
                    Exit Try
                End Try
            End If
        End Try
        Return 0
    End Function
#End Region

    ''' <summary>
    ''' Single-column lookups on one ticket. A missing ticket yields the "-9999" not-found value, so
    ''' callers get -9999 rather than 0.
    ''' </summary>
    Friend Function getClientID(ByVal TicketID As Integer, ByVal db As clsDB) As Integer
        Dim sql As String = "select `ClientID` from tickets where `TicketID`=" & TicketID
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

    Friend Function getProjectID(ByVal TicketID As Integer, ByVal db As clsDB) As Integer
        Dim sql As String = "select `ProjectID` from tickets where `TicketID`=" & TicketID
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

    Friend Function getComputerID(ByVal TicketID As Integer, ByVal db As clsDB) As Integer
        Dim sql As String = "select `ComputerID` from tickets where `TicketID`=" & TicketID
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

    Friend Function getUserID(ByVal TicketID As Integer, ByVal db As clsDB) As Integer
        Dim sql As String = "select `UserID` from tickets where `TicketID`= " & TicketID
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

    ''' <summary>
    ''' Each result string packs Subject, TicketID, client name ("" if none), status text and
    ''' RequestorEmail joined by Seperator. Seperator is a SQL expression, not literal text; the
    ''' default CHAR(0) puts a NUL between fields. Extra is appended after "from tickets" and can
    ''' carry a WHERE or ORDER BY.
    ''' </summary>
    Friend Function getTicketsA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)", Optional ByVal Extra As String = "") As ArrayList
        Return db.GetValues(String.Format("SELECT convert(CONCAT(`Subject`,{0},`TicketID`,{0},{2},{0},{3},{0},`RequestorEmail`) using latin1) from tickets {1}", Seperator, Extra, "IFNULL((select `Name` from clients where `ClientID` = tickets.ClientID),'')", "(select `TicketStatus` from ticketstatus where tickets.Status = `TicketStatusID`)"))
    End Function

    ''' <summary>
    ''' Returns unowned tickets (Userid 0), newest start first, narrowed by the clause from
    ''' G_Perm.ClientWhere. TicketStatus, when non-empty, is a comma list of status ids placed into
    ''' IN (...). page counts from 1: page 3 with PageSize 20 gives offset 40.
    ''' </summary>
    Friend Function getUnAssignedTicketsA(ByVal db As clsDB, ByVal TicketStatus As String, ByVal Seperator As String, Optional ByVal page As Integer = 0, Optional ByVal PageSize As Integer = 0) As ArrayList
        If TicketStatus.Length > 0 Then TicketStatus = "and `Status` in (" & TicketStatus & ") "
        Dim sql As String = "select CONVERT(CONCAT(`Subject`," & Seperator & _
                            ",`TicketID`," & Seperator & _
                            ",IFNULL((select `Name` from clients where `ClientID` = tickets.ClientID),'')," & Seperator & _
                            ",(select `TicketStatus` from ticketstatus where tickets.Status = `TicketStatusID`)," & Seperator & _
                            ",`RequestorEmail`) USING UTF8) from tickets Where Userid = 0 " & TicketStatus & G_Perm.ClientWhere("AND", False, "Tickets", False, "") & "Order By StartedDate DESC"
        sql &= db.Limit(PageSize, PageSize * (page - 1))
        Return db.GetValues(sql)
    End Function

    ''' <summary>
    ''' Returns a single ticket row with the status text and owner name resolved by subqueries; the
    ''' column list matches getTicketsDS.
    ''' </summary>
    Friend Function getTicketDR(ByVal TicketID As Integer, ByVal db As clsDB) As DataRow
        Dim sql As String = "select TicketID,ClientID,ProjectID,ComputerID,(select TicketStatus from ticketstatus where TicketStatusID = Status) as 'Status',"
        sql &= "Subject,Time,Priority,UserID,(select Name from users where users.UserID = tickets.UserID) as 'UserName',DueDate,StartedDate,ContactDate,UpdateDate,RequestorEmail,CCEmail,Level from tickets where `TicketID` =" & TicketID
        Return db.ExecuteDataRow(sql)
    End Function

    ''' <summary>
    ''' Each positive argument adds one equality filter, the first with "where" and later ones with
    ''' "and"; 0 means no filter. Example: Priority 2 and Status 3 give " where `Priority`=2 and
    ''' `Status`=3". Count and Start are passed to db.Limit.
    ''' </summary>
    Friend Function getTicketsDS(ByVal db As clsDB, Optional ByVal UserID As Integer = 0, Optional ByVal Priority As Integer = 0, Optional ByVal Status As Integer = 0, Optional ByVal Level As Integer = 0, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim ParamCount As Integer = 0
        Dim sql As String = "select TicketID,ClientID,ProjectID,ComputerID,(select TicketStatus from ticketstatus where TicketStatusID = Status) as 'Status',"
        sql &= "Subject,Time,Priority,UserID,(select Name from users where users.UserID = tickets.UserID) as 'UserName',DueDate,StartedDate,ContactDate,UpdateDate,RequestorEmail,CCEmail,Level from tickets"
        If UserID > 0 Then
            sql &= " where `UserID`=" & UserID
            ParamCount += 1
        End If
        If Priority > 0 Then
            If ParamCount = 0 Then
                sql &= " where `Priority`=" & Priority
            Else
                sql &= " and `Priority`=" & Priority
            End If
            ParamCount += 1
        End If
        If Status > 0 Then
            If ParamCount = 0 Then
                sql &= " where `Status`=" & Status
            Else
                sql &= " and `Status`=" & Status
            End If
            ParamCount += 1
        End If
        If Level > 0 Then
            If ParamCount = 0 Then
                sql &= " where `Level`=" & Level
            Else
                sql &= " and `Level`=" & Level
            End If
            ParamCount += 1
        End If
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    Friend Function getTicketHT(ByVal TicketID As Integer, ByVal db As clsDB) As Hashtable
        Dim sql As String = "select * from tickets where `TicketID`=" & TicketID
        Return db.getRowSet(sql)
    End Function

    ''' <summary>
    ''' The list functions return "text&lt;Seperator&gt;id" strings in id order. The matching Text
    ''' functions return the single text, or "-9999" when the id is unknown.
    ''' </summary>
    Friend Function getTicketDataTypesA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`TicketDataType`," & Seperator & ",`TicketDataID`) using latin1) from ticketdatatypes order by `TicketDataID`"
        Return db.GetValues(sql)
    End Function

    Friend Function getTicketDataTypeText(ByVal TicketDataTypeID As Integer, ByVal db As clsDB) As String
        Dim sql As String = "select `TicketDataType` from ticketdatatypes where `TicketDataID` = " & TicketDataTypeID
        Return db.GetValue(sql, "-9999")
    End Function

    Friend Function getTicketStatusA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`TicketStatus`," & Seperator & ",`TicketStatusID`) using latin1) from ticketstatus order by TicketStatusID"
        Return db.GetValues(sql)
    End Function

    Friend Function getTicketStatusText(ByVal StatusID As Integer, ByVal db As clsDB) As String
        Dim sql As String = "select `TicketStatus` from ticketstatus where `TicketStatusID` = " & StatusID
        Return db.GetValue(sql, "-9999")
    End Function

    Friend Function getTicketPrioritiesA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ",`Priority`) using latin1) from ticketpriority order by `Priority`"
        Return db.GetValues(sql)
    End Function

    Friend Function getTicketPriorityText(ByVal PriorityID As Integer, ByVal db As clsDB) As String
        Dim sql As String = "select `Name` from ticketpriority where `Priority` = " & PriorityID
        Return db.GetValue(sql, "-9999")
    End Function

    Friend Function getTicketDataA(ByVal TicketID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`TicketDataDate`," & Seperator & ",`TicketDataID`) using latin1) from ticketdata where `TicketID` = " & TicketID
        Return db.GetValues(sql)
    End Function

    ''' <summary>
    ''' Returns the stored attachment bytes of one entry. A missing row, a NULL attachment
    ''' (converting DBNull throws) or a query error yields Nothing.
    ''' </summary>
    Friend Function getTicketDataAttachment(ByVal TicketDataID As Integer, ByVal db As clsDB) As Byte()
        Dim sql As String = "Select Attachment,LENGTH(Attachment) from TicketData where TicketDataID=" & TicketDataID
        Try
            Using ds As DataSet = db.ExecuteDataTable(sql)
                If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                    For Each dr As DataRow In ds.Tables(0).Rows
                        Dim data(CInt(dr(1)) - 1) As Byte
                        data = DirectCast(dr(0), Byte())
                        Return data
                    Next
                End If
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns history entries newest first, with type and author names resolved. Unlike
    ''' ReadingViewRev, it returns the full Data and the Attachment bytes.
    ''' </summary>
    Friend Function getTicketDataDS(ByVal TicketID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select TicketDataID,TicketID,(select TicketDataType from ticketdatatypes where TicketDataID = DataType) as 'DataType',"
        sql &= "Data,Attachment,Address,UserID,(select Name from users where users.UserID = ticketdata.UserID) as 'UserName',TicketDataDate from ticketdata where TicketID = " & TicketID
        sql &= " order by TicketDataDate desc" & db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    ''' <summary>
    ''' Returns timer start times paired with TimerID in the same separator format. getTimersDS
    ''' returns whole timer rows paged through db.Limit.
    ''' </summary>
    Friend Function getTimersA(ByVal TicketID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`StartTime`," & Seperator & ",`TimerID`) using latin1) from timers where `TicketID` = " & TicketID
        Return db.GetValues(sql)
    End Function

    Friend Function getTimersDS(ByVal TicketID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from timers where `TicketID`=" & TicketID
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    Friend Function getProjectsA(ByVal TicketID As Integer, ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ", `ProjectID`) using latin1) from projects where `TicketID`=" & TicketID & " order by `Name`"
        Return db.GetValues(sql)
    End Function

    Friend Function getProjectsDS(ByVal TicketID As Integer, ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from projects where `TicketID`=" & TicketID
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    ''' <summary>
    ''' Returns the total number of tickets in the table, or -9999 if no value comes back.
    ''' </summary>
    Friend Function Count(ByVal db As clsDB) As Integer
        Return CInt(db.GetValue("select COUNT(*) from tickets", "-9999"))
    End Function

#Region "New MySqlDatabaseHelper Methods"
    ''' <summary>
    ''' These wrappers turn clsDB exceptions into plain results: Nothing for datasets, "" for
    ''' scalars, 0 for non-queries, and no effect for byte writes.
    ''' </summary>
    Public Function MySqlHelperExecuteDataset(ByVal sqlconn As clsDB, ByVal sql As String) As DataSet
        Try
            Return sqlconn.ExecuteDataTable(sql)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' NotFoundValue ("-9999" by default) is returned when no value is found, while an exception
    ''' returns "". Callers such as Prop rely on telling those two apart.
    ''' </summary>
    Public Function MySqlHelperExecuteScalar(ByVal sqlconn As clsDB, ByVal sql As String, Optional ByVal NotFoundValue As String = "-9999") As String
        Try
            Return sqlconn.GetValue(sql, NotFoundValue)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function MySqlHelperExecuteNonQuery(ByVal sqlconn As clsDB, ByVal sql As String) As Integer
        Try
            Return sqlconn.Execute(sql)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Runs a statement with one binary parameter, used for attachment columns. Errors are dropped
    ''' silently, so callers cannot tell whether the bytes were stored.
    ''' </summary>
    Public Sub MySqlHelperCommandExecute(ByVal sqlconn As clsDB, ByVal SQL As String, ByVal Param As String, ByVal bdata() As Byte)
        Try
            sqlconn.CommandExecute(SQL, Param, bdata)
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Module
