Imports System.IO
Imports System.Reflection
Imports EvvaLin.Interfaces

''' <summary>
''' Plugins (clsPlugin) loaded from the run's own %Programfiles%\Evvalin\Plugins\, where the sample
''' plugin stand-in is copied; the host services they reach (clsAgenthost); logins from the host
''' program stand-in. Each test puts back modTicket.objPlugin and Programfiles as it found them and removes the folder.
''' </summary>
Public Class PluginTests
    Implements IDisposable

    ''' <summary>
    ''' The process ID in the folder name keeps test processes running side by side from sharing or
    ''' deleting each other's plugin folder.
    ''' </summary>
    Private Shared ReadOnly ProgramFiles As String = Path.Combine(Path.GetTempPath(), "melvero-programfiles-" & Process.GetCurrentProcess().Id)
    ''' <summary>
    ''' Both values are captured when the test object is built. xUnit builds a new object for each
    ''' test, so Dispose restores what was there just before that test.
    ''' </summary>
    Private ReadOnly savedPlugin As clsPlugin = modTicket.objPlugin
    Private ReadOnly savedProgramFiles As String = Environment.GetEnvironmentVariable("Programfiles")

    Public Sub Dispose() Implements IDisposable.Dispose
        modTicket.objPlugin = savedPlugin
        Environment.SetEnvironmentVariable("Programfiles", savedProgramFiles)
        ' The Exists check avoids an exception for tests that never called Load.
        If Directory.Exists(ProgramFiles) Then Directory.Delete(ProgramFiles, True)
    End Sub

    ''' <summary>Copies the sample plugin to the plugin folder, lists its hash or not, and loads plugins.</summary>
    Private Function Load(ByVal api As clsAPI, ByVal authorized As Boolean) As clsPlugin
        Dim folder As String = Path.Combine(ProgramFiles, "Evvalin", "Plugins")
        Dim dll As String = Path.Combine(folder, "EvvaLin.SamplePlugin.dll")
        Directory.CreateDirectory(folder)
        ' The copy is skipped when the file is already there, so calling Load twice in one test
        ' does not fail.
        If Not File.Exists(dll) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EvvaLin.SamplePlugin.dll"), dll)
        Environment.SetEnvironmentVariable("Programfiles", ProgramFiles)
        ' The upsert resets the list to empty on every call, so an unauthorized load never sees a
        ' hash written by an earlier call.
        TestDb.Query("INSERT INTO properties (Name, Value) VALUES ('AuthorizedPlugins', '') ON DUPLICATE KEY UPDATE Value = ''")
        If authorized Then
            ' A throwaway clsPlugin is built only to compute the hash. The unrelated leading entry
            ' makes the hash be found inside a "|"-separated list rather than as the whole value.
            TestDb.Query("UPDATE properties SET Value = @p0 WHERE Name = 'AuthorizedPlugins'", "other|" & New clsPlugin(api.SQL).MD5hash(dll))
        End If
        ' The instance is built after the list is written, because its construction already fills
        ' the plugin lists; the unlisted test checks them without calling Initialize.
        Return New clsPlugin(api.SQL)
    End Function

    ''' <summary>The plugin objects clsPlugin keeps in one of its (Friend) lists.</summary>
    Private Shared Function Loaded(ByVal plugins As clsPlugin, ByVal list As String) As ICollection
        ' Reads a non-public instance field by name through reflection. A misspelled name makes
        ' GetField return Nothing, and GetValue then throws.
        Dim kept As Object = GetType(clsPlugin).GetField(list, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(plugins)
        ' For Hashtable-backed lists, the values are returned so that callers see plugin objects
        ' rather than keys.
        If TypeOf kept Is Hashtable Then Return CType(kept, Hashtable).Values
        Return CType(kept, ICollection)
    End Function

    Private Shared Function Sample(ByVal plugins As clsPlugin) As Object
        ' Only the sample plugin is expected in TicketPlugin, so its single entry is the sample.
        Dim found As ArrayList = CType(Loaded(plugins, "TicketPlugin"), ArrayList)
        Assert.Equal(1, found.Count)
        Return found(0)
    End Function

    Private Shared Function NewRow(ByVal table As String, ByVal nameColumn As String, ByVal name As String, Optional ByVal form As Integer = 0) As Integer
        ' The table and column names are concatenated because parameters cannot name identifiers;
        ' only the value goes through @p0.
        If form = 0 Then Return TestDb.NewId("INSERT INTO " & table & " (" & nameColumn & ") VALUES (@p0)", name)
        ' The Form column is written only when a form is given. extrafield rows use it to tell
        ' their kinds apart.
        Return TestDb.NewId("INSERT INTO " & table & " (" & nameColumn & ", Form) VALUES (@p0, @p1)", name, form)
    End Function

    Private Shared Function Unique(ByVal prefix As String) As String
        ' Ten hex characters from a GUID keep names short while making them distinct for each
        ' test.
        Return prefix & "-" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    <Fact>
    Public Sub AuthorizedPluginLoadsAndIsInitializedWithTheHost()
        Dim plugins As clsPlugin = Load(TestDb.Login(), True)
        Dim plugin As Object = Sample(plugins)
        ' The sample object implements every interface, so it must appear in each of these lists.
        For Each list As String In New String() {"AlertPlugin", "SyncPlugin", "ClientPlugin", "ContactPlugin"}
            Assert.Contains(plugin, Loaded(plugins, list).Cast(Of Object)())
        Next
        plugins.Initialize()
        ' plugin is typed Object, so Host and LastCall are resolved late-bound at run time.
        Assert.IsAssignableFrom(Of IControlCenter)(plugin.Host)
        For Each kind As String In New String() {"IAlert", "ISync", "IClient", "IContact", "ITicket"}
            ' Item 1 of the recorded call holds the host passed to Initialize. It must be the same
            ' object for all five interfaces.
            Assert.Same(plugin.Host, plugin.LastCall(kind & ".Initialize")(1))
        Next
    End Sub

    <Fact>
    Public Sub UnlistedPluginIsNotLoaded()
        Dim plugins As clsPlugin = Load(TestDb.Login(), False)
        For Each list As String In New String() {"AlertPlugin", "SyncPlugin", "ClientPlugin", "ContactPlugin", "TicketPlugin"}
            Assert.Empty(Loaded(plugins, list))
        Next
    End Sub

    <Fact>
    Public Sub MissedCallIsReplayedWithTheRecordAndDeleted()
        Dim name As String = Unique("missed")
        Dim clientID As Integer = NewRow("clients", "Name", name)
        ' The row is dated one minute back and exists before Load. PluginType 1 pairs with the
        ' client ID, and the replay is expected to reach the plugin as UpdateClient.
        TestDb.Query("INSERT INTO plugincalls (PluginType, ID, LastDate) VALUES (1, @p0, NOW() - INTERVAL 1 MINUTE)", clientID)
        Dim plugins As clsPlugin = Load(TestDb.Login(), True)
        plugins.DoPluginMisses()
        Dim client As ClientInfo = Sample(plugins).LastCall("UpdateClient")(1)
        Assert.Equal(clientID, client.ClientID)
        Assert.Equal(name, client.Name)
        ' The record must be gone after the replay, so the next pass does not repeat the call.
        Assert.Equal(0, TestDb.Query("SELECT * FROM plugincalls WHERE PluginType = 1 AND ID = @p0", clientID).Rows.Count)
    End Sub

    <Fact>
    Public Sub HostServicesAnswerTheRowsInTheDatabase()
        Dim name As String = Unique("hosted")
        Dim ids As New Dictionary(Of IDDataTypes, Integer)
        ' Each triple pairs an IDDataTypes member name with the table and name column where a row
        ' of that kind is created.
        For Each row As String() In New String()() {
                New String() {"typeClient", "clients", "Name"}, New String() {"typeComputer", "computers", "Name"},
                New String() {"typeContact", "contacts", "LastName"}, New String() {"typeCustomCommand", "customcommands", "Name"},
                New String() {"typeGroup", "mastergroups", "Name"}, New String() {"typeLocation", "locations", "Name"},
                New String() {"typeSchedule", "schedules", "Name"}, New String() {"typeScript", "scripts", "Name"},
                New String() {"typeSensorCheck", "sensorchecks", "Name"}, New String() {"typeSupplierOrderTemplate", "templates", "Name"},
                New String() {"typeTicket", "tickets", "Subject"}, New String() {"typeToolboxApplication", "availableapps", "Name"},
                New String() {"typeUser", "users", "Name"}}
            ' A misspelled member name would make Enum.Parse throw an ArgumentException.
            ids([Enum].Parse(GetType(IDDataTypes), row(0))) = NewRow(row(1), row(2), name)
        Next
        For form As Integer = 1 To 6
            ' The six extra-field kinds are taken as consecutive, starting at typeCultureClient.
            ' Form n maps to typeCultureClient + n - 1, so form 3 is typeCultureClient + 2.
            ids(IDDataTypes.typeCultureClient + form - 1) = NewRow("extrafield", "Name", name, form)
        Next
        ' Network devices have no entry in ids, so the device is checked only through GetDevice.
        Dim deviceID As Integer = NewRow("networkdevices", "Name", name)
        Dim plugins As clsPlugin = Load(TestDb.Login(), True)
        plugins.Initialize()
        Dim host As IControlCenter = Sample(plugins).Host
        For Each kind As IDDataTypes In ids.Keys
            ' Every kind is looked up by the same shared name, and each lookup must return the row
            ' from its own table.
            Assert.Equal(ids(kind), host.GetID(name, kind, True))
        Next
        Dim clientID As Integer = ids(IDDataTypes.typeClient), computerID As Integer = ids(IDDataTypes.typeComputer)
        Assert.Equal(name, host.GetClient(clientID).Name)
        Assert.Equal(name, host.GetContact(ids(IDDataTypes.typeContact)).LastName)
        Assert.Equal(name, host.GetTicket(ids(IDDataTypes.typeTicket)).Subject)
        Assert.Equal(name, host.GetLocation(ids(IDDataTypes.typeLocation)).Name)
        Assert.Equal(name, host.GetComputer(computerID).Name)
        Assert.Equal(name, host.GetGroup(ids(IDDataTypes.typeGroup)).Name)
        Assert.Equal(name, host.GetDevice(deviceID).Name)

        ' Records are read through the host, changed, and written back, so each Set call receives
        ' a full object.
        Dim client As ClientInfo = host.GetClient(clientID) : client.City = "Set city"
        Dim contact As ContactInfo = host.GetContact(ids(IDDataTypes.typeContact)) : contact.City = "Set city"
        Dim ticket As TicketInfo = host.GetTicket(ids(IDDataTypes.typeTicket)) : ticket.Subject = name & " set"
        Assert.True(host.SetClient(client))
        Assert.True(host.SetContact(contact))
        Assert.True(host.SetTicket(ticket))
        ' A client carrying negative field values is expected to be refused. The city set just
        ' before must survive, as the next line checks.
        Assert.False(host.SetClient(New ClientInfo With {.ClientID = clientID, .ExternalID = -9999, .SupportMins = -9999, .Flags = -9999}))
        Assert.Equal("Set city", TestDb.Query("SELECT City FROM clients WHERE ClientID = @p0", clientID).Rows(0)(0))
        Assert.Equal("Set city", TestDb.Query("SELECT City FROM contacts WHERE ContactID = @p0", contact.ContactID).Rows(0)(0))
        Assert.Equal(name & " set", TestDb.Query("SELECT Subject FROM tickets WHERE TicketID = @p0", ticket.TicketID).Rows(0)(0))
        ' The client and contact plugins are told of the records set through the host.
        Assert.Equal("Set city", CType(Sample(plugins).LastCall("UpdateClient")(1), ClientInfo).City)
        Assert.Equal("Set city", CType(Sample(plugins).LastCall("UpdateContact")(1), ContactInfo).City)

        ' State is keyed by computer, script and name, and ReadState fills Value into the object
        ' it is given.
        host.WriteState(New EvvaLinState With {.ComputerID = computerID, .ScriptID = 3, .Name = "Step", .Value = "done"})
        Dim state As New EvvaLinState With {.ComputerID = computerID, .ScriptID = 3, .Name = "Step"}
        host.ReadState(state)
        Assert.Equal("done", state.Value)
        host.WriteStat(New EvvaLinStat With {.ComputerID = computerID, .Name = "Runs", .Count = 4})
        Assert.Equal(4, TestDb.Query("SELECT Count FROM scriptstats WHERE ComputerID = @p0 AND Name = 'Runs'", computerID).Rows(0)(0))
        Dim stat As New EvvaLinStat With {.ComputerID = computerID, .Name = "Runs"}
        host.ReadStat(stat)
        Assert.Equal(4, stat.Count)
        host.WriteProperty(New EvvaLinProperty With {.Name = name, .Value = "first"})
        ' The second write replaces the first for the same name. The apostrophe checks that the
        ' value is quoted when stored.
        host.WriteProperty(New EvvaLinProperty With {.Name = name, .Value = "it's"})
        Dim prop As New EvvaLinProperty With {.Name = name}
        host.ReadProperty(prop)
        Assert.Equal("it's", prop.Value)
        Dim scriptID As Integer = NewRow("lt_scripts", "ScriptName", name)
        host.QueueScript(ids(IDDataTypes.typeLocation), IDDataTypes.typeLocation, scriptID, "a=b", #2030-01-02 03:04:05#, True)
        ' CONCAT_WS joins with spaces, and "LocationID = @p0" yields 1 when equal. So the expected
        ' row reads: no computer (0), the right location, the given NextRun, Repeat 1 from True,
        ' then the parameters. Repeat is backquoted because it is a MySQL keyword.
        Assert.Equal("0 1 2030-01-02 03:04:05 1 a=b", TestDb.Query("SELECT CONCAT_WS(' ', ComputerID, LocationID = @p0, NextRun, `Repeat`, Parameters) FROM scheduledscripts WHERE ScriptID = @p1", ids(IDDataTypes.typeLocation), scriptID).Rows(0)(0))
        ' Extra data is keyed by both the record (the client) and the extra field's ID.
        host.WriteExtraData(clientID, New EvvaLinExtraData With {.ID = ids(IDDataTypes.typeCultureClient), .Value = "extra"})
        Dim extra As New EvvaLinExtraData With {.ID = ids(IDDataTypes.typeCultureClient)}
        host.ReadExtraData(clientID, extra)
        Assert.Equal("extra", extra.Value)

        Dim cmdID As Integer = host.SendCommand(computerID, 9, "param")
        Assert.Equal("Waiting", host.GetCommandOutput(cmdID))
        ' The WHERE clause also checks that the command number and parameters were stored as sent.
        ' Once Status 3 and Output are set, the output text replaces "Waiting".
        TestDb.Query("UPDATE commands SET Status = 3, Output = 'output' WHERE CmdID = @p0 AND Command = 9 AND Parameters = 'param'", cmdID)
        Assert.Equal("output", host.GetCommandOutput(cmdID))

        Dim byID As String = "SELECT Name FROM clients WHERE ClientID = " & clientID
        ' The same query is read three ways: as its first value, as a full DataSet, and as a list
        ' of values.
        Assert.Equal(name, host.GetSQL(byID))
        Assert.Equal(name, host.GetDataSet(byID).Tables(0).Rows(0)(0))
        Assert.Equal(name, host.GetValues(byID)(0))
        host.SetSQL("UPDATE clients SET Zip = 'zip' WHERE ClientID = " & clientID)
        Assert.Equal("zip", TestDb.Query("SELECT Zip FROM clients WHERE ClientID = @p0", clientID).Rows(0)(0))
        ' SetSQLWithID returns the new row's ID, which is used to read that row back.
        Dim linkID As Integer = host.SetSQLWithID("INSERT INTO links (Name) VALUES ('" & name & "')")
        Assert.Equal(name, TestDb.Query("SELECT Name FROM links WHERE LinkID = @p0", linkID).Rows(0)(0))
        TestDb.Query("DELETE FROM mastergroups WHERE Name = @p0", name)
    End Sub

    <Fact>
    Public Sub HostProgramLogsInBothWays()
        Dim name As String = Unique("hostprogram")
        NewRow("clients", "Name", name)
        ' MONO_IOMAP=all makes Mono resolve paths without regard to case or slash direction.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HostProgram.exe") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using run As Process = Process.Start(start)
            ' All output is read before WaitForExit, so a full pipe buffer cannot stall the child
            ' process.
            Dim output As String = run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Assert.Equal(0, run.ExitCode)
            ' The host program must log in through both interfaces, first as the configured user
            ' and then as root, and list the client made above.
            Assert.Contains("Login(IControlCenter) succeeded as " & Setting("USER"), output)
            Assert.Contains("Login(IDatabaseAgent) succeeded as root", output)
            Assert.Contains("client " & name & " #", output)
        End Using
    End Sub

    <Fact>
    Public Sub NewPluginsAreTheOnesTicketItemsNotify()
        Dim api As clsAPI = TestDb.Login()
        Dim ticketID As Integer = NewRow("tickets", "Subject", Unique("notice"))
        Dim plugin As Object = Sample(Load(api, True))
        ' Adding a ticket item is expected to notify the new ticket plugin with the ticket, the
        ' item type as an Integer, and the text.
        api.Ticket.CreateItem(ticketID, clsTicket.TicketType.CommentAdded, "noticed", "", 0, 0, 0)
        Dim notice As Object() = plugin.LastCall("UpdateTicket")
        Assert.Equal(ticketID, CType(notice(1), TicketInfo).TicketID)
        Assert.Equal(CInt(clsTicket.TicketType.CommentAdded), notice(2))
        Assert.Equal("noticed", notice(3))
    End Sub

    Private Class FailingSync
        Implements ISync
        Public Sub Initialize(ByVal Host As IControlCenter) Implements ISync.Initialize
            Throw New InvalidOperationException("failing plugin")
        End Sub
        Public Sub Decommision() Implements ISync.Decommision
        End Sub
    End Class

    <Fact>
    Public Sub APluginThatFailsToInitializeLeavesTheOthersInitialized()
        Dim plugins As clsPlugin = Load(TestDb.Login(), True)
        ' The failing plugin is placed first, so it is initialized before the sample. The sample's
        ' calls must still be recorded afterward.
        CType(Loaded(plugins, "SyncPlugin"), ArrayList).Insert(0, New FailingSync)
        plugins.Initialize()
        Assert.NotNull(Sample(plugins).LastCall("ISync.Initialize"))
        Assert.NotNull(Sample(plugins).LastCall("ITicket.Initialize"))
    End Sub

    <Fact>
    Public Sub DecommissionReachesTicketPlugins()
        Dim plugins As clsPlugin = Load(TestDb.Login(), True)
        plugins.DecommissionPlugins()
        ' Decommissioning is checked without calling Initialize first.
        Assert.NotNull(Sample(plugins).LastCall("ITicket.Decommision"))
    End Sub

    <Fact>
    Public Sub HostGetUserReadsTheUsersRow()
        Dim name As String = Unique("user")
        Dim userID As Integer = NewRow("users", "Name", name)
        ' Manager = 1 is expected to appear on the host side as Supervisor = True.
        TestDb.Query("UPDATE users SET Email = 'u@example.org', Manager = 1 WHERE UserID = @p0", userID)
        Dim plugins As clsPlugin = Load(TestDb.Login(), True)
        plugins.Initialize()
        Dim user As UserInfo = Sample(plugins).Host.GetUser(userID)
        Assert.Equal(name, user.Name)
        Assert.Equal("u@example.org", user.Email)
        Assert.True(user.Supervisor)
    End Sub
End Class
