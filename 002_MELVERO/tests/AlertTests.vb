''' <summary>
''' Alerts through clsAPI.Alert, and the Limit that follows the order.
''' </summary>
Public Class AlertTests

    ''' <summary>
    ''' Row 0 of each filtered set must be the 2037 alert, which shows the filters order newest
    ''' first. The unfiltered list also holds other tests' alerts, hence the Select on this one
    ''' AlertID.
    ''' </summary>
    <Fact>
    Public Sub AllAndByClientLocationComputer()
        Dim r As DataRow = TwoAlerts()
        Dim a As clsAlert = TestDb.Login().Alert
        For Each ds As DataSet In {a.getAlertsDS_byClientID(r("ClientID")), a.getAlertsDS_byLocationID(r("LocationID")), a.getAlertsDS_byComputerID(r("ComputerID"))}
            Assert.Equal(2, ds.Tables(0).Rows.Count)
            Assert.Equal(r("AlertID"), ds.Tables(0).Rows(0)("AlertID"))
        Next
        Assert.Single(a.getAlertsDS().Tables(0).Select("AlertID = " & r("AlertID")))
    End Sub

    <Fact>
    Public Sub APageOfAlertsIsTakenNewestFirst()
        Dim r As DataRow = TwoAlerts()
        Dim a As clsAlert = TestDb.Login().Alert
        ' Count 1 leaves a single row, and it is the newer alert, so the limit is applied after
        ' the ordering.
        Assert.Equal(r("AlertID"), a.getAlertsDS_byClientID(r("ClientID"), 1).Tables(0).Rows(0)("AlertID"))
    End Sub

    ''' <summary>A computer of a new client and location with an alert of 2020 and a newer one, which it returns.</summary>
    Private Shared Function TwoAlerts() As DataRow
        ' Each statement finds its parent row through LAST_INSERT_ID of the statement before. The
        ' second alert copies the first one's client, location and computer, and the final SELECT
        ' returns the 2037 alert.
        Return TestDb.Query("INSERT INTO clients () VALUES (); INSERT INTO locations (ClientID) VALUES (LAST_INSERT_ID()); " &
            "INSERT INTO computers (ClientID, LocationID) SELECT ClientID, LocationID FROM locations WHERE LocationID = LAST_INSERT_ID(); " &
            "INSERT INTO alerts (ClientID, LocationID, ComputerID, AlertDate) SELECT ClientID, LocationID, ComputerID, '2020-01-01' FROM computers WHERE ComputerID = LAST_INSERT_ID(); " &
            "INSERT INTO alerts (ClientID, LocationID, ComputerID, AlertDate) SELECT ClientID, LocationID, ComputerID, '2037-01-01' FROM alerts WHERE AlertID = LAST_INSERT_ID(); " &
            "SELECT * FROM alerts WHERE AlertID = LAST_INSERT_ID()").Rows(0)
    End Function
End Class
