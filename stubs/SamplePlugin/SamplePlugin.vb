' Stand-in for a plugin DLL that the MELVERO library loads from %Programfiles%\Evvalin\Plugins\
' (clsPlugin). It is not a real plugin: it implements IPlugin, IAlert, IClient, IContact, ITicket
' and ISync, keeps the host (IControlCenter) it is given in Initialize, and records every call it
' receives in Calls, so a run can read what the plugin was handed and reach the host's services
' through Host.

Public Class SamplePlugin
    Implements IPlugin, IAlert, IClient, IContact, ITicket, ISync

    ''' <summary>The host handed in by the last Initialize call.</summary>
    Public Host As IControlCenter
    ''' <summary>One entry per call received: an Object() of the call's name and its arguments.</summary>
    Public ReadOnly Calls As New ArrayList
    ''' <summary>What GetClients and GetContacts hand back to the host.</summary>
    Public Clients As ClientInfo() = New ClientInfo() {}
    Public Contacts As ContactInfo() = New ContactInfo() {}

    Private Sub Record(ByVal ParamArray callAndArgs() As Object)
        Calls.Add(callAndArgs)
    End Sub

    ''' <summary>The arguments of the last call with this name, or Nothing.</summary>
    Public Function LastCall(ByVal name As String) As Object()
        For i As Integer = Calls.Count - 1 To 0 Step -1
            If CStr(CType(Calls(i), Object())(0)) = name Then Return CType(Calls(i), Object())
        Next
        Return Nothing
    End Function

    Public ReadOnly Property Name() As String Implements IPlugin.Name
        Get
            Return "Sample plugin"
        End Get
    End Property

    Public ReadOnly Property AlertNumber() As Integer Implements IAlert.AlertNumber
        Get
            Return -7
        End Get
    End Property

    Private Sub InitializeAlert(ByVal Host As IControlCenter) Implements IAlert.Initialize
        Me.Host = Host
        Record("IAlert.Initialize", Host)
    End Sub
    Private Sub InitializeClient(ByVal Host As IControlCenter) Implements IClient.Initialize
        Me.Host = Host
        Record("IClient.Initialize", Host)
    End Sub
    Private Sub InitializeContact(ByVal Host As IControlCenter) Implements IContact.Initialize
        Me.Host = Host
        Record("IContact.Initialize", Host)
    End Sub
    Private Sub InitializeTicket(ByVal Host As IControlCenter) Implements ITicket.Initialize
        Me.Host = Host
        Record("ITicket.Initialize", Host)
    End Sub
    Private Sub InitializeSync(ByVal Host As IControlCenter) Implements ISync.Initialize
        Me.Host = Host
        Record("ISync.Initialize", Host)
    End Sub

    Private Sub DecommisionAlert() Implements IAlert.Decommision
        Record("IAlert.Decommision")
    End Sub
    Private Sub DecommisionClient() Implements IClient.Decommision
        Record("IClient.Decommision")
    End Sub
    Private Sub DecommisionContact() Implements IContact.Decommision
        Record("IContact.Decommision")
    End Sub
    Private Sub DecommisionTicket() Implements ITicket.Decommision
        Record("ITicket.Decommision")
    End Sub
    Private Sub DecommisionSync() Implements ISync.Decommision
        Record("ISync.Decommision")
    End Sub

    Public Sub ExecuteAlert(ByVal Contact As ContactInfo, ByVal Param1 As Integer, ByVal Param2 As Integer, ByVal Param3 As String, ByVal Param4 As String) Implements IAlert.ExecuteAlert
        Record("ExecuteAlert", Contact, Param1, Param2, Param3, Param4)
    End Sub

    Public Sub UpdateClient(ByVal Client As ClientInfo) Implements IClient.UpdateClient
        Record("UpdateClient", Client)
    End Sub

    Public Sub UpdateLocation(ByVal Location As LocationInfo) Implements IClient.UpdateLocation
        Record("UpdateLocation", Location)
    End Sub

    Public Function GetClients() As ClientInfo() Implements IClient.GetClients
        Record("GetClients")
        Return Clients
    End Function

    Public Sub UpdateContact(ByVal Contact As ContactInfo) Implements IContact.UpdateContact
        Record("UpdateContact", Contact)
    End Sub

    Public Function GetContacts() As ContactInfo() Implements IContact.GetContacts
        Record("GetContacts")
        Return Contacts
    End Function

    Public Sub UpdateTicket(ByVal Ticket As TicketInfo, ByVal UpdateType As Integer, ByVal Data As String, ByVal Address As String, ByVal UserID As Integer) Implements ITicket.UpdateTicket
        Record("UpdateTicket", Ticket, UpdateType, Data, Address, UserID)
    End Sub
End Class
