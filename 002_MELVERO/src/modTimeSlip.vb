Module modTimeSlip

#Region "TimeSlips"
    ''' <summary>
    ''' Create a time slip
    ''' </summary>
    ''' <returns>Returns a integer of the TimeSlipID</returns>
    Friend Function Create(ByVal UserID As Integer, ByVal ClientID As Integer, ByVal ProjectID As Integer, ByVal TicketID As Integer, ByVal Hours As Integer, ByVal Minutes As Integer, ByVal Done As Integer, ByVal [Date] As Date, ByVal Description As String, ByVal Billed As Integer, ByVal Category As clsTimeSlip.TimeSlipCategory, ByVal db As clsDB) As Integer
        Dim SQL As String = "insert into timeslips (`UserID`,`ClientID`,`ProjectID`,`TicketID`,`Hours`,`Mins`,`Done`,`Date`,`Description`,`Billed`,`Category`) "
        SQL &= "Values("
        SQL &= UserID & ","
        SQL &= ClientID & ","
        SQL &= ProjectID & ","
        SQL &= TicketID & ","
        SQL &= Hours & ","
        SQL &= Minutes & ","
        SQL &= Done & ","
        SQL &= db.TimeFormat([Date]) & ","
        SQL &= CheckString(Description, ",")
        SQL &= Billed & ","
        SQL &= CInt(Category)
        SQL &= ")"
        Return db.ExecuteL(SQL)
    End Function

    ''' <summary>
    ''' Loads a timeslip by the TimeSlipID
    ''' </summary>
    Friend Function Load_byID(ByVal TimeSlipID As Integer, ByVal db As clsDB) As clsTimeSlipInfo
        Dim SQL As String = "select * from timeslips where `TimeSlipID`=" & TimeSlipID
        Dim TimeSlip As clsTimeSlipInfo = Nothing
        Dim dr As DataRow = db.ExecuteDataRow(SQL)
        If Not dr Is Nothing Then
            TimeSlip = New clsTimeSlipInfo
            With TimeSlip
                .TimeSlipID = dr("TimeSlipID")
                .UserID = dr("UserID")
                .ClientID = dr("ClientID")
                .ProjectID = dr("ProjectID")
                .TicketID = dr("TicketID")
                .Hours = dr("Hours")
                .Minutes = dr("Mins")
                .Done = dr("Done")
                .Date = dr("Date")
                .Description = dr("Description").ToString
                .Billed = dr("Billed")
                .Category = dr("Category").ToString
            End With
        End If
        Return TimeSlip
    End Function

    ''' <summary>
    ''' Updates a timeslip based on the TimeSlipID, Does not Create
    ''' </summary>
    ''' <param name="TimeSlip">The clsTimeSlipInfo Object</param>
    Friend Function Save(ByVal TimeSlip As clsTimeSlipInfo, ByVal db As clsDB) As Integer
        Dim SQL As String
        With TimeSlip
            SQL = "update timeslips SET "
            SQL &= "`UserID`=" & .UserID & ","
            SQL &= "`ClientID`=" & .ClientID & ","
            SQL &= "`ProjectID`=" & .ProjectID & ","
            SQL &= "`TicketID`=" & .TicketID & ","
            SQL &= "`Hours`=" & .Hours & ","
            SQL &= "`Mins`=" & .Minutes & ","
            SQL &= "`Done`=" & .Done & ","
            SQL &= "`Date`=" & db.TimeFormat(.Date) & ","
            SQL &= "`Description`=" & CheckString(.Description, ",")
            SQL &= "`Billed`=" & .Billed & ","
            SQL &= "`Category`=" & .Category
            SQL &= " where `TimeSlipID`=" & .TimeSlipID
        End With
        Return db.Execute(SQL)
    End Function
#End Region

#Region "API Calls"
    ''' <summary>
    ''' Gets all TimeSlips
    ''' </summary>
    Friend Function getTimeSlipsA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
        Dim SQL As String = "select convert(CONCAT(`Hours`,':',`Mins`," & Seperator & ",`TimeSlipID`) using latin1) from timeslips"
        Return db.GetValues(SQL)
    End Function

    ''' <summary>
    ''' Gets all timeslip for a specific ticket
    ''' </summary>
    ''' <param name="TicketID">The ID of the ticket</param>
    Friend Function getTimeSlipsDS(ByVal db As clsDB, Optional ByVal TicketID As Integer = 0, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim SQL As String = "select TimeSlipID,UserID,(select Name from users where users.UserID = timeslips.UserID) as 'UserName',ClientID,ProjectID,TicketID,Hours,Mins,Done,Date,Description,Billed,"
        SQL &= "(select Name from timecategory where ID = Category) as 'Category' from timeslips"
        If TicketID > 0 Then
            SQL &= " where TicketID=" & CheckString(TicketID, " ")
        End If
        SQL &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(SQL)
    End Function

    ''' <summary>
    ''' Gets the data for a specific TimeSlip
    ''' </summary>
    Friend Function getTimeSlipDR(ByVal TimeSlipID As Integer, ByVal db As clsDB) As DataRow
        Dim SQL As String = "select TimeSlipID,UserID,(select Name from users where users.UserID = timeslips.UserID) as 'UserName',ClientID,ProjectID,TicketID,Hours,Mins,Done,Date,Description,Billed,"
        SQL &= "(select Name from timecategory where ID = Category) as 'Category' from timeslips where TimeSlipID=" & TimeSlipID
        Return db.ExecuteDataRow(SQL)
    End Function

    ''' <summary>
    ''' Gets the text Name of the Time Category
    ''' </summary>
    Friend Function getTimeCategoryText(ByVal CategoryID As Integer, ByVal db As clsDB) As String
        Dim SQL As String = "select `Name` from timecategory where `ID` = " & CategoryID
        Return db.GetValue(SQL, "-9999")
    End Function

    ''' <summary>
    ''' Gets a list of all Time Categories
    ''' </summary>
    Friend Function getTimeCategoriesA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As System.Collections.ArrayList
        Dim SQL As String = "select convert(CONCAT(`Name`," & Seperator & ",`ID`," & Seperator & ",`Extra1`," & Seperator & ",`Extra2`) using latin1) from timecategory"
        Return db.GetValues(SQL)
    End Function

    ''' <summary>
    ''' Gets the ClientID of a Timeslip
    ''' </summary>
    Friend Function getClientID(ByVal TimeSlipID As Integer, ByVal db As clsDB) As Integer
        Dim SQL As String = "select `ClientID` from timeslips where `TimeSlipID`=" & TimeSlipID
        Return db.GetValue(SQL, "-9999")
    End Function

    ''' <summary>
    ''' Gets the ProjectID of a Time Slip
    ''' </summary>
    Friend Function getProjectID(ByVal TimeSlipID As Integer, ByVal db As clsDB) As Integer
        Dim SQL As String = "select `ProjectID` from timeslips where `TimeSlipID`=" & TimeSlipID
        Return db.GetValue(SQL, "-9999")
    End Function

    ''' <summary>
    ''' Gets the TicketID of a Time Slip
    ''' </summary>
    Friend Function getTicketID(ByVal TimeSlipID As Integer, ByVal db As clsDB) As Integer
        Dim SQL As String = "select `TicketID` from timeslips where `TimeSlipID`=" & TimeSlipID
        Return db.GetValue(SQL, "-9999")
    End Function

    ''' <summary>
    ''' Gets the UserID of a Time Slip
    ''' </summary>
    Friend Function getUserID(ByVal TimeSlipID As Integer, ByVal db As clsDB) As Integer
        Dim SQL As String = "select `UserId` from timeslips where `TimeSlipID`=" & TimeSlipID
        Return db.GetValue(SQL, "-9999")
    End Function

    ''' <summary>
    ''' Returns a value indicating if a time slip is done or not
    ''' </summary>
    Friend Function Done(ByVal TimeSlipID As Integer, ByVal db As clsDB) As Boolean
        Dim SQL As String = "select `Done` from timeslips where `TimeSlipID`=" & TimeSlipID
        Return db.GetValue(SQL, "0")
    End Function

    ''' <summary>
    ''' Gets a value indicating how many time slips there are
    ''' </summary>
    Friend Function Count(ByVal db As clsDB) As Integer
        Dim SQL As String = "select COUNT(*) from timeslips"
        Return db.GetValue(SQL, "-9999")
    End Function
#End Region

End Module
