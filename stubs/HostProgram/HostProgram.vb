' Stand-in for the program that loads the MELVERO library as its host (clsAPI.Login(IControlCenter)
' and Login(IDatabaseAgent)). It is not a real control center: its entry assembly holds
' LTClient.modMain.objConfig with WebUserName and WebPassword, which Login(IControlCenter) reads by
' reflection, and Host answers SQLConnection with the loopback database's connection string, built
' from the MELVERO_DB_* environment settings (SERVER, PORT, NAME, USER, PASSWORD). It logs in both
' ways and prints what it read through the API. Run: mono HostProgram.exe

Module modMain
    ''' <summary>The host's settings; clsAPI reads this non-public Shared field by reflection.</summary>
    Private objConfig As New HostConfig

    Function Main() As Integer
        objConfig.WebUserName = Setting("USER", "melvero")
        objConfig.WebPassword = Setting("PASSWORD", "melvero")
        Dim host As New Host
        Dim failed As Integer = 0

        ' Login(IControlCenter) runs as the web user, who needs a users row; Login(IDatabaseAgent)
        ' runs as "root", whose row the schema ships.
        Using conn As New MySql.Data.MySqlClient.MySqlConnection(host.SQLConnection)
            conn.Open()
            Dim cmd As New MySql.Data.MySqlClient.MySqlCommand("INSERT INTO users (Name) SELECT @name FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM users WHERE Name = @name)", conn)
            cmd.Parameters.AddWithValue("@name", objConfig.WebUserName)
            cmd.ExecuteNonQuery()
        End Using

        Dim api As New clsAPI
        If api.Login(CType(host, IControlCenter)) Then
            Report("IControlCenter", api)
        Else
            Console.WriteLine("Login(IControlCenter) failed")
            failed += 1
        End If

        Dim agentApi As New clsAPI
        If agentApi.Login(CType(host, IDatabaseAgent)) Then
            Report("IDatabaseAgent", agentApi)
        Else
            Console.WriteLine("Login(IDatabaseAgent) failed")
            failed += 1
        End If
        Return failed
    End Function

    Private Sub Report(ByVal how As String, ByVal api As clsAPI)
        Dim tickets As DataRow = api.SQL.ExecuteDataRow("SELECT COUNT(*) FROM tickets")
        Console.WriteLine("Login(" & how & ") succeeded as " & api.User.Name & ": " & api.Client.getClientsA("' #'").Count & " clients this user may see, " & tickets(0).ToString & " tickets")
        For Each client As String In api.Client.getClientsA("' #'")
            Console.WriteLine("  client " & client)
        Next
    End Sub

    Friend Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable("MELVERO_DB_" & name)
        If String.IsNullOrEmpty(value) Then Return fallback
        Return value
    End Function
End Module

Public Class HostConfig
    Public WebUserName As String
    Public WebPassword As String
End Class

''' <summary>The host object handed to clsAPI.Login; only SQLConnection answers anything.</summary>
Public Class Host
    Implements IControlCenter, IDatabaseAgent

    Public Function SQLConnection() As String Implements IControlCenter.SQLConnection
        Return "Server=" & Setting("SERVER", "127.0.0.1") & ";Port=" & Setting("PORT", "3307") & ";Database=" & Setting("NAME", "melvero") & ";User Id=" & Setting("USER", "melvero") & ";Password=" & Setting("PASSWORD", "melvero") & ";Pooling=False;Convert Zero Datetime=True"
    End Function

    Public Property ClientExternalIDUsed As Boolean Implements IControlCenter.ClientExternalIDUsed
    Public Property ClientGUIDUsed As Boolean Implements IControlCenter.ClientGUIDUsed
    Public Property ContactExternalIDUsed As Boolean Implements IControlCenter.ContactExternalIDUsed
    Public Property ContactGUIDUsed As Boolean Implements IControlCenter.ContactGUIDUsed
    Public Property IndicationFlagUsed As Boolean Implements IControlCenter.IndicationFlagUsed
    Public Property IndicationUsed As Boolean Implements IControlCenter.IndicationUsed
    Public Property TicketSync As Boolean Implements IControlCenter.TicketSync

    Public Function FormMain() As System.Windows.Forms.Form Implements IControlCenter.FormMain
        Return Nothing
    End Function
    Public Function WindowsList() As Hashtable Implements IControlCenter.WindowsList
        Return Nothing
    End Function
    Public Sub AlertMessage(ByVal Message As String) Implements IControlCenter.AlertMessage
    End Sub
    Public Sub LogMessage(ByVal LogMessage As String) Implements IControlCenter.LogMessage
    End Sub
    Public Sub ReadProperty(ByRef Prop As EvvaLinProperty) Implements IControlCenter.ReadProperty
    End Sub
    Public Sub WriteProperty(ByRef Prop As EvvaLinProperty) Implements IControlCenter.WriteProperty
    End Sub
    Public Sub ReadStat(ByRef Stat As EvvaLinStat) Implements IControlCenter.ReadStat
    End Sub
    Public Sub WriteStat(ByRef Stat As EvvaLinStat) Implements IControlCenter.WriteStat
    End Sub
    Public Sub ReadState(ByRef State As EvvaLinState) Implements IControlCenter.ReadState
    End Sub
    Public Sub WriteState(ByRef State As EvvaLinState) Implements IControlCenter.WriteState
    End Sub
    Public Sub ReadExtraData(ByVal ID As Integer, ByRef Data As EvvaLinExtraData) Implements IControlCenter.ReadExtraData
    End Sub
    Public Sub WriteExtraData(ByVal ID As Integer, ByRef Data As EvvaLinExtraData) Implements IControlCenter.WriteExtraData
    End Sub
    Public Function SendCommand(ByVal ComputerID As Integer, ByVal CmdID As Integer, ByVal Parameters As String) As Integer Implements IControlCenter.SendCommand
        Return 0
    End Function
    Public Function GetCommandOutput(ByVal CmdID As Integer) As String Implements IControlCenter.GetCommandOutput
        Return Nothing
    End Function
    Public Function GetClient(ByVal ID As Integer) As ClientInfo Implements IControlCenter.GetClient
        Return Nothing
    End Function
    Public Function GetContact(ByVal ID As Integer) As ContactInfo Implements IControlCenter.GetContact
        Return Nothing
    End Function
    Public Function GetUser(ByVal ID As Integer) As UserInfo Implements IControlCenter.GetUser
        Return Nothing
    End Function
    Public Function GetTicket(ByVal ID As Integer) As TicketInfo Implements IControlCenter.GetTicket
        Return Nothing
    End Function
    Public Function GetLocation(ByVal ID As Integer) As LocationInfo Implements IControlCenter.GetLocation
        Return Nothing
    End Function
    Public Function GetComputer(ByVal ID As Integer) As ComputerInfo Implements IControlCenter.GetComputer
        Return Nothing
    End Function
    Public Function GetGroup(ByVal ID As Integer) As GroupInfo Implements IControlCenter.GetGroup
        Return Nothing
    End Function
    Public Function GetDevice(ByVal ID As Integer) As DeviceInfo Implements IControlCenter.GetDevice
        Return Nothing
    End Function
    Public Function GetSQL(ByVal SQL As String) As String Implements IControlCenter.GetSQL
        Return Nothing
    End Function
    Public Sub SetSQL(ByVal SQL As String) Implements IControlCenter.SetSQL
    End Sub
    Public Function SetSQLWithID(ByVal SQL As String) As Integer Implements IControlCenter.SetSQLWithID
        Return 0
    End Function
    Public Sub QueueScript(ByVal ID As Integer, ByVal DataType As IDDataTypes, ByVal ScriptID As Integer, ByVal Parameters As String, ByVal RunTime As Date, ByVal repeat As Boolean) Implements IControlCenter.QueueScript
    End Sub
    Public Function SetClient(ByVal CI As ClientInfo) As Boolean Implements IControlCenter.SetClient
        Return False
    End Function
    Public Function SetContact(ByVal ci As ContactInfo) As Boolean Implements IControlCenter.SetContact
        Return False
    End Function
    Public Function SetTicket(ByVal Ticket As TicketInfo) As Boolean Implements IControlCenter.SetTicket
        Return False
    End Function
    Public Function SetLocation(ByVal Location As LocationInfo) As Boolean Implements IControlCenter.SetLocation
        Return False
    End Function
    Public Function SetComputer(ByVal Computer As ComputerInfo) As Boolean Implements IControlCenter.SetComputer
        Return False
    End Function
    Public Function SetGroup(ByVal Group As GroupInfo) As Boolean Implements IControlCenter.SetGroup
        Return False
    End Function
    Public Function SetDevice(ByVal Device As DeviceInfo) As Boolean Implements IControlCenter.SetDevice
        Return False
    End Function
    Public Function GetID(ByVal Name As String, ByVal DataType As IDDataTypes, ByVal StrictMode As Boolean) As Integer Implements IControlCenter.GetID
        Return 0
    End Function
    Public Function GetDataSet(ByVal SQL As String) As DataSet Implements IControlCenter.GetDataSet
        Return Nothing
    End Function
    Public Function GetValues(ByVal SQL As String) As ArrayList Implements IControlCenter.GetValues
        Return Nothing
    End Function
    Public Function GetReadingView(ByVal ID As Integer, ByVal HTML As Boolean) As String Implements IControlCenter.GetReadingView
        Return Nothing
    End Function
End Class
