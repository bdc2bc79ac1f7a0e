''' <summary>
''' Computers through clsAPI.Computer.
''' </summary>
Public Class ComputerTests

    ''' <summary>
    ''' Uses one computer plus a neighbour named near at the same location.
    ''' </summary>
    <Fact>
    Public Sub ReadFieldsSendCommandsWakeAndStatus()
        Dim api As clsAPI = TestDb.Login()
        Dim n As String = Guid.NewGuid.ToString
        ' A neighbour in contact at the same location, which relays remote control.
        Dim r As DataRow = TestDb.Query("INSERT INTO locations (Name) VALUES (@p0); INSERT INTO computers (LocationID, Name) VALUES (LAST_INSERT_ID(), 'near'); " &
            "INSERT INTO computers (LocationID, Name, OS, LocalAddress, Nic, Flags) SELECT LocationID, @p0, 'os', '10.1.2.3', 'nic:a:b:00-11-22-33-44-55', 1 FROM computers WHERE ComputerID = LAST_INSERT_ID(); " &
            "SELECT ComputerID, LocationID FROM computers WHERE ComputerID = LAST_INSERT_ID()", n).Rows(0)
        Dim id As Integer = r(0)
        Dim c As clsComputer = api.Computer
        Assert.Equal(n, c.getName(id))
        Assert.Equal("os", c.getOS(id))
        Assert.Equal(r(1), c.getLocationID(id))
        Assert.Equal("10.1.2.3", c.getComputerDR(id)("LocalAddress"))
        Assert.Equal(n, c.DataSet("Name", "where ComputerID = " & id).Tables(0).Rows(0)(0))

        ' Sending the same command with the same parameters a second time answers the same CmdID,
        ' not a new one.
        Dim cmd As Integer = c.sendCommand(id, 2, "x")
        Assert.Equal(cmd, c.sendCommand(id, 2, "x"))
        c.sendCommand(id, 35, "1")
        ' Command 35 is queued on the neighbour, with the target's LocalAddress as Parameters and
        ' FastTalk set to 1.
        Assert.Equal("10.1.2.3 1", TestDb.Query("SELECT CONCAT(Parameters, ' ', FastTalk) FROM commands JOIN computers USING (ComputerID) WHERE LocationID = @p0 AND Name = 'near' AND Command = 35", r(1)).Rows(0)(0))
        ' The MAC is the last colon-separated part of Nic. The queued command 64 carries it with
        ' colons instead of dashes, while the returned message keeps the dashes.
        Assert.Equal("WakeOnLan Packet Sent to : 00-11-22-33-44-55", c.WakeOnLan(id))
        Assert.Single(TestDb.Query("SELECT 1 FROM commands WHERE ComputerID = @p0 AND Command = 64 AND Parameters = '00:11:22:33:44:55'", id).Rows)
        TestDb.Query("UPDATE commands SET Status = 3, Output = 'done' WHERE CmdID = @p0", cmd)
        ' The answer is Status and Output joined by the given separator.
        Assert.Equal("3|done", c.checkCommandStatus(cmd, "|"))
        Assert.True(c.isInFastTalk(id))
    End Sub
End Class
