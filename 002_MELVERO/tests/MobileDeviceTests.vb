''' <summary>
''' Mobile devices through clsAPI.MobileDevice, and setStatus, which answers the rows it updated.
''' </summary>
Public Class MobileDeviceTests

    <Fact>
    Public Sub SendCommandSetStatusHistoriesInfoAndApps()
        Dim api As clsAPI = TestDb.Login()
        ' The same ID also becomes the device's ClientID below, so the user's usersec row applies
        ' to this device's client.
        Dim id As Integer = CInt(TestDb.Query("INSERT INTO mobiledevices (OsType) VALUES (1); SELECT LAST_INSERT_ID()").Rows(0)(0))
        ' A user of the device's client whose group policy allows control commands (8) and edit-information (2) but not wipe.
        Dim user As Integer = 1000000 + id
        ' Permission 10 is 8 plus 2, the two rights named above.
        TestDb.Query("UPDATE mobiledevices SET ClientID = @p0 WHERE MobileID = @p0; INSERT INTO usersec (UserID, ClientID, ComputerID, Permission) VALUES (@p1, @p0, 0, 10); " &
            "INSERT INTO mobiledeviceinfo (MobileID, DeviceName) VALUES (@p0, 'dev'); INSERT INTO mobileandroidapplookup (AppName) VALUES ('app'); " &
            "INSERT INTO mobileandroidinstalledapps (MobileID, AppID) VALUES (@p0, LAST_INSERT_ID()); " &
            "INSERT INTO h_mobilegeolocation (MobileID, Longitude, TimeEntered) VALUES (@p0, 5, '2020-06-01'); INSERT INTO h_mobiledata (MobileID, WifiDataIn, TimeEntered) VALUES (@p0, 7, '2020-06-01')", id, user)
        Dim m As clsMobileDevice = api.MobileDevice
        Dim cmd As Integer = m.sendCommand(user, id, 302, "p")
        Assert.Equal("302 p", TestDb.Query("SELECT CONCAT(Command, ' ', Parameters) FROM mobilecommands WHERE CmdID = @p0 AND MobileID = @p1", cmd, id).Rows(0)(0))
        ' Command 304 needs the wipe right this user lacks, so it answers -9999 instead of a
        ' CmdID. Command 308 is allowed and does get a CmdID.
        Assert.Equal(-9999, m.sendCommand(user, id, 304, "w"))
        Assert.NotEqual(-9999, m.sendCommand(user, id, 308, "e"))
        m.setStatus(user, id, 3)
        Assert.Equal(3, TestDb.Query("SELECT PropertyStatus FROM mobiledevices WHERE MobileID = @p0", id).Rows(0)(0))
        ' The 2020 range holds the 2020-06-01 history rows. Longitude compares as the Double 5.0
        ' and WifiDataIn as the Long 7, matching the types the columns come back as.
        Assert.Equal(5.0, m.GetLocationHistory(id, New Date(2020, 1, 1), New Date(2021, 1, 1)).Tables(0).Rows(0)("Longitude"))
        Assert.Equal(7L, m.GetDataHistory(id, New Date(2020, 1, 1), New Date(2021, 1, 1)).Tables(0).Rows(0)("WifiDataIn"))
        ' Both values of the flag answer the same device row.
        Assert.Equal("dev", m.GetMobileDeviceInfo(id, False).Tables(0).Rows(0)("DeviceName"))
        Assert.Equal("dev", m.GetMobileDeviceInfo(id, True).Tables(0).Rows(0)("DeviceName"))
        Assert.Equal("app", m.GetInstalledApps(id).Tables(0).Rows(0)("AppName"))
    End Sub

    <Fact>
    Public Sub SetStatusAnswersTheRowsUpdated()
        Dim id As Integer = CInt(TestDb.Query("INSERT INTO mobiledevices () VALUES (); SELECT LAST_INSERT_ID()").Rows(0)(0))
        Dim api As clsAPI = TestDb.Login()
        ' A bare device and user 0: setStatus answers 1, the single row it updated.
        Assert.Equal(1, api.MobileDevice.setStatus(0, id, 2))
    End Sub
End Class
