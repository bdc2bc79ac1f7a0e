''' <summary>
''' Reads the alerts table newest first, optionally narrowed to one client, location or computer,
''' and paged through db.Limit. The four Friend entry points differ only in the AlertFilterType they
''' pass to the private getAlertsDS. That function turns the filter into a column test, appends the
''' id, orders by AlertDate descending and adds the limit.
''' </summary>
Module modAlert
    ''' <summary>
    ''' Chooses the column getAlertsDS compares against; All adds no column test.
    ''' </summary>
    Private Enum AlertFilterType
        All = 0
        Client = 1
        Location = 2
        Computer = 3
    End Enum
    ''' <summary>
    ''' Returns a list of alerts
    ''' </summary>
    Friend Function getAlertsDS(ByVal db As clsDB, Optional ByVal count As Integer = 0, Optional ByVal start As Integer = 0) As DataSet
        Return getAlertsDS(db, AlertFilterType.All, 0, count, start)
    End Function
    ''' <summary>
    ''' Returns a list of alerts
    ''' </summary>
    Friend Function getAlertsDS_byClientID(ByVal db As clsDB, ByVal id As Integer, Optional ByVal count As Integer = 0, Optional ByVal start As Integer = 0) As DataSet
        Return getAlertsDS(db, AlertFilterType.Client, id, count, start)
    End Function
    ''' <summary>
    ''' Returns a list of alerts
    ''' </summary>
    Friend Function getAlertsDS_byLocationID(ByVal db As clsDB, ByVal id As Integer, Optional ByVal count As Integer = 0, Optional ByVal start As Integer = 0) As DataSet
        Return getAlertsDS(db, AlertFilterType.Location, id, count, start)
    End Function
    ''' <summary>
    ''' Returns a list of alerts
    ''' </summary>
    Friend Function getAlertsDS_byComputerID(ByVal db As clsDB, ByVal id As Integer, Optional ByVal count As Integer = 0, Optional ByVal start As Integer = 0) As DataSet
        Return getAlertsDS(db, AlertFilterType.Computer, id, count, start)
    End Function
    Private Function getAlertsDS(ByVal db As clsDB, ByVal af As AlertFilterType, ByVal id As Integer, Optional ByVal count As Integer = 0, Optional ByVal start As Integer = 0) As DataSet
        Dim sql As String
        Dim whereClause As String = ""
        Select Case af
            Case AlertFilterType.All
            Case AlertFilterType.Client
                whereClause = " where ClientID = "
            Case AlertFilterType.Computer
                whereClause = " where ComputeriD = "
            Case AlertFilterType.Location
                whereClause = " where LocationID = "
        End Select
        ' The id is attached through CheckString with a space as trailing text. With Client and id
        ' 7, the statement begins select * from alerts  where ClientID = followed by CheckString's
        ' output for "7".
        If id > 0 Then
            whereClause &= CheckString(CStr(id), " ")
        End If
        sql = "select * from alerts " & whereClause
        sql &= " order by AlertDate desc"
        ' count and start go straight to db.Limit, so the paging for the default zeros is whatever
        ' Limit produces for them.
        sql &= db.Limit(count, start)
        Return db.ExecuteDataTable(sql)
    End Function
End Module
