Module modTimer

#Region "TimerFunctions"
    ''' <summary>
    ''' Create a timer
    ''' </summary>
    Friend Function Create(ByVal UserID As Integer, ByVal StartTime As DateTime, ByVal TimerStart As DateTime, ByVal Minutes As Integer, ByVal Running As Integer, ByVal TicketID As Integer, ByVal Notes As String, ByVal db As clsDB, Optional ByVal setLocation As Boolean = False) As Integer
        Dim SQL As String = "insert into timers (`UserID`,`StartTime`,`TimerStart`,`Minutes`,`Running`,`TicketID`,`Notes`) "
        SQL &= "VALUES("
        SQL &= UserID & ","
        SQL &= db.TimeFormat(StartTime) & ","
        SQL &= db.TimeFormat(TimerStart) & ","
        SQL &= Minutes & ","
        SQL &= Running & ","
        SQL &= TicketID & ","
        SQL &= CheckString(Notes, ");")

        If setLocation Then
            modTimer.setLocation(UserID, TicketID, db)
        End If

        Return db.ExecuteL(SQL)
    End Function
    Friend Function Load_byID(ByVal TimerID As Integer, ByVal db As clsDB) As clsTimerInfo
        Dim SQL As String = "select * from timers where `TimerID` = " & TimerID
        Dim Timer As New clsTimerInfo
        Dim dr As DataRow = db.ExecuteDataRow(SQL)
        With Timer
            .TimerID = dr("TimerID")
            .UserID = dr("UserID")
            .StartTime = dr("StartTime")
            .TimerStart = dr("TimerStart")
            .Minutes = dr("Minutes")
            .Running = dr("Running")
            .TicketID = dr("TicketID")
            .Notes = dr("Notes").ToString
        End With
        Return Timer
    End Function
    ''' <summary>
    ''' Saves/Updates the timer in the database
    ''' </summary>
    ''' <returns>Returns Zero if an error happens</returns>
    Friend Function Save(ByVal TimerID As Integer, ByVal UserID As Integer, ByVal StartTime As DateTime, ByVal TimerStart As DateTime, ByVal Minutes As Integer, ByVal Running As Integer, ByVal TicketID As Integer, ByVal Notes As String, ByVal db As clsDB) As Integer
        Dim SQL As String = "update timers SET "
        SQL &= "`UserID`=" & UserID & ","
        SQL &= "`StartTime`=" & db.TimeFormat(StartTime) & ","
        SQL &= "`TimerStart`=" & db.TimeFormat(TimerStart) & ","
        SQL &= "`Minutes`=" & Minutes & ","
        SQL &= "`Running`=" & Running & ","
        SQL &= "`TicketID`=" & TicketID & ","
        SQL &= "`Notes`=" & CheckString(Notes, " ")
        SQL &= "where `TimerID`=" & TimerID
        Return db.Execute(SQL)
    End Function

    ''' <summary>
    ''' Starts a timer that isn't running.
    ''' </summary>
    ''' <returns>Returns Zero if an error happens</returns>
    Friend Function Start(ByVal TimerID As Integer, ByVal db As clsDB, Optional ByVal Time As String = "") As Integer
        Dim SQL As String

        Dim dTime As DateTime
        If Time.Length > 0 Then
            If IsDate(Time) Then dTime = Time Else Return 0
        Else
            dTime = Now
        End If

        SQL = "Update timers Set `TimerStart`= " & db.TimeFormat(dTime) & ",`Running`=1 where `Running`=0 and `TimerID`=" & TimerID
        Return db.Execute(SQL)
    End Function

    ''' <summary>
    ''' Stops a timer that is running
    ''' </summary>
    ''' <returns>Returns Zero if an error happens</returns>
    Friend Function [Stop](ByVal TimerID As Integer, ByVal db As clsDB, Optional ByVal Time As String = "") As Integer
        Dim dTime As DateTime
        If Time.Length > 0 Then
            If IsDate(Time) Then dTime = Time Else Return 0
        Else
            dTime = Now
        End If
        Dim SQL As String = "Update timers Set `Minutes`=`Minutes`+(TIME_TO_SEC(TIMEDIFF(" & db.TimeFormat(dTime) & ",`TimerStart`))/60),`Running`=0,`TimerStart`= " & db.TimeFormat(dTime) & " where `Running`=1 and `TimerID`=" & TimerID
        Return db.Execute(SQL)
    End Function

    ''' <summary>
    ''' Deletes a timer
    ''' </summary>
    Friend Function Delete(ByVal TimerID As Integer, ByVal db As clsDB) As Integer
        Dim SQL As String = "Delete From timers Where `TimerID`=" & TimerID & " Limit 1"
        Return db.Execute(SQL)
    End Function

    ''' <summary>
    ''' Deletes the Timer and creates a timeslip
    ''' </summary>
    ''' <param name="TimerID">TimerID of the timer to finish</param>
    ''' <param name="Minutes">The total minutes of the timer being finished</param>
    ''' <param name="TimerDate">Date to assign to the timer</param>
    ''' <param name="Running">If the timer is running. This will add the difference of now to the timer started time. It will not set the timer's minutes</param>
    ''' <param name="Notes">Notes to add to the time slip and ticket notes</param>
    ''' <param name="SendResponse">Sends a Response.</param>
    Friend Function Finish(ByVal TimerID As Integer, ByVal UserID As Integer, ByVal TimeCategory As clsTimeSlip.TimeSlipCategory, ByVal Minutes As Integer, ByVal TimerDate As String, ByVal Running As Integer, ByVal Notes As String, ByVal db As clsDB, Optional ByVal SendResponse As Boolean = False, Optional ByVal FinishTicket As Boolean = False, Optional ByVal signature() As Byte = Nothing) As Integer
        Dim ticketInfo As DataSet = db.ExecuteDataTable("select tickets.ticketid, tickets.clientid, timerstart from timers join tickets on timers.ticketid=tickets.ticketid where timers.timerid=" & TimerID)
        If ticketInfo IsNot Nothing AndAlso ticketInfo.Tables.Count > 0 AndAlso ticketInfo.Tables(0).Rows.Count > 0 Then
            Dim ticket As DataRow = ticketInfo.Tables(0).Rows(0)

            Dim minutesTotal As Integer = Minutes
            If Running Then
                minutesTotal += Convert.ToInt32(DateDiff("n", ticket("timerstart"), Date.Now))
            End If

            Dim ticketid As Integer = ticket("ticketid")
            Dim clientid As Integer = ticket("clientid")
            If ticketid > 0 AndAlso clientid <= 0 Then
                db.Execute("Update timers Set `Running`=0, `Notes`=" & CheckString(Notes, ",") & " `Minutes`=" & minutesTotal & ", TicketID=" & ticketid & " Where TimerID=" & TimerID)
                Return Nothing
            End If

            If ticketid > 0 AndAlso clientid > 0 Then
                'Delete the timer
                db.Execute("Delete From Timers Where TimerID=" & TimerID)

                Dim sig As String = ""
                If signature IsNot Nothing Then
                    sig = "signature.jpg"
                End If

                Dim ticketItemType As Integer
                'determine ticket item type
                If FinishTicket Then
                    ticketItemType = clsTicket.TicketType.Ticket_Finish
                Else
                    If SendResponse Then
                        'Send a response
                        ticketItemType = clsTicket.TicketType.Response
                    Else
                        'Do Nothing but Add Schedule / Notes
                        ticketItemType = clsTicket.TicketType.WorkItem
                    End If
                End If
                Return CreateTicketItem(ticket("ticketid"), ticketItemType, Notes, sig, UserID, ticket("clientid"), minutesTotal, db, signature, "", "", TimeCategory, db.TimeFormat(TimerDate), SendResponse)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the User status according to what tickets timer started is on
    ''' </summary>
    Friend Function setLocation(ByVal UserID As Integer, ByVal TicketID As Integer, ByVal db As clsDB) As Integer
        Dim ClientID As Integer = db.GetValue("Select ClientID From Tickets Where TicketID=" & TicketID, "-9999")
        If ClientID > 0 Then
            Return db.Execute("Update users_extend Set Status=3,ClientID=" & ClientID & ",StatusMSG='' where UserID=" & UserID)
        End If
    End Function
#End Region

#Region "API Calls"
    ''' <summary>
    ''' Returns an array list of all timers
    ''' </summary>
    ''' <param name="Seperator">The Character that is between the values</param>
    Friend Function getTimersA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
        Dim SQL As String = "select convert(CONCAT(`Minutes`," & Seperator & ",`TimerID`) using latin1) from timers"
        Return db.GetValues(SQL)
    End Function

    ''' <summary>
    ''' Gets a specific timer data row
    ''' </summary>
    Friend Function getTimerDR(ByVal TimerID As Integer, ByVal db As clsDB) As DataRow
        Dim SQL As String = "select * from timers where `TimerID`=" & TimerID & " Limit 1"
        Return db.ExecuteDataRow(SQL)
    End Function

    ''' <summary>
    ''' Gets all timers
    ''' </summary>
    ''' <param name="onlyRunning">If it only selects running timers</param>
    Friend Function getTimersDS(ByVal db As clsDB, Optional ByVal onlyRunning As Boolean = False, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim WhereRunning As String
        If onlyRunning Then
            WhereRunning = " where `Running`= 1"
        Else
            WhereRunning = ""
        End If
        Dim SQL As String = "Select * from timers"
        SQL &= WhereRunning
        SQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(SQL)
    End Function

    ''' <summary>
    ''' Returns a specific timer
    ''' </summary>
    Friend Function getTimerHT(ByVal TimerID As Integer, ByVal db As clsDB) As Hashtable
        Dim SQL As String = "select * from timers where `TimerID` = " & TimerID
        Return db.getRowSet(SQL)
    End Function

    ''' <summary>
    ''' returns the ClientName of a timers ticket
    ''' </summary>
    Friend Function getClientName(ByVal TimerID As Integer, ByVal db As clsDB) As String
        Dim SQL As String = "select `Name` from clients where `ClientID` in (select `ClientID` from tickets where `TicketID` = (select `TicketID` from Timers where TimerID= " & TimerID & " )) Limit 1"
        Return db.GetValue(SQL, "-9999").ToString
    End Function

    ''' <summary>
    ''' Gets the minutes of a timer
    ''' </summary>
    Friend Function getMinutes(ByVal TimerID As Integer, ByVal db As clsDB) As Integer
        Dim SQL As String = "select `Minutes` from timers where `TimerID`=" & TimerID
        Return db.GetValue(SQL, "-9999")
    End Function

    ''' <summary>
    ''' Gets the Notes of a Timer
    ''' </summary>
    Friend Function getNotes(ByVal TimerID As Integer, ByVal db As clsDB) As String
        Dim SQL As String = "select `Notes` from timers where `TimerID` = " & TimerID & " Limit 1"
        Return db.GetValue(SQL, "-9999")
    End Function

    ''' <summary>
    ''' Returns the TicketID of a timer
    ''' </summary>
    Friend Function getTicketID(ByVal TimerID As Integer, ByVal db As clsDB) As Integer
        Dim SQL As String = "select `TicketID` from timers where `TimerID` = " & TimerID & " Limit 1"
        Return db.GetValue(SQL, "-9999")
    End Function

    Friend Function Count(ByVal db As clsDB) As Integer
        Dim SQL As String = "select COUNT(*) from timers"
        Return db.GetValue(SQL, "-9999")
    End Function
#End Region

End Module
