' Stand-in for the outside plugin-interfaces assembly (EvvaLin.Interfaces.dll). It holds only the
' plugin and host interfaces whose members the MELVERO library uses; it is not the real assembly.
' The file declares no Namespace: the project's RootNamespace puts every type in
' EvvaLin.Interfaces, which clsPlugin relies on when it looks up "EvvaLin.Interfaces.IPlugin" by
' name.

''' <summary>
''' Supplies the key under which PluginInterfaceComplexDefinition stores a plugin. Instance is set
''' first, then Key is read from the object it was given.
''' </summary>
Public Interface IPluginInterfaceKeyProvider(Of T)
    ReadOnly Property Key() As T
    WriteOnly Property Instance() As Object
End Interface

''' <summary>
''' Marks a type that makes a DLL acceptable to the loader. The loader reads only Name.
''' </summary>
Public Interface IPlugin
    ReadOnly Property Name() As String
End Interface

''' <summary>Alert plugin, stored by AlertNumber.</summary>
Public Interface IAlert
    ReadOnly Property AlertNumber() As Integer
    Sub Initialize(ByVal Host As IControlCenter)
    Sub Decommision()
    Sub ExecuteAlert(ByVal Contact As ContactInfo, ByVal Param1 As Integer, ByVal Param2 As Integer, ByVal Param3 As String, ByVal Param4 As String)
End Interface

Public Interface ISync
    Sub Initialize(ByVal Host As IControlCenter)
    Sub Decommision()
End Interface

Public Interface IClient
    Sub Initialize(ByVal Host As IControlCenter)
    Sub Decommision()
    Sub UpdateClient(ByVal Client As ClientInfo)
    Sub UpdateLocation(ByVal Location As LocationInfo)
    Function GetClients() As ClientInfo()
End Interface

Public Interface IContact
    Sub Initialize(ByVal Host As IControlCenter)
    Sub Decommision()
    Sub UpdateContact(ByVal Contact As ContactInfo)
    Function GetContacts() As ContactInfo()
End Interface

Public Interface ITicket
    Sub Initialize(ByVal Host As IControlCenter)
    Sub Decommision()
    Sub UpdateTicket(ByVal Ticket As TicketInfo, ByVal UpdateType As Integer, ByVal Data As String, ByVal Address As String, ByVal UserID As Integer)
End Interface

Public Interface IConfig
    ReadOnly Property ConfigurationNumber() As Integer
End Interface

Public Interface IGather
    ReadOnly Property ConfigurationNumber() As Integer
End Interface

Public Interface IJobEngine
    ReadOnly Property EngineNumber() As Integer
End Interface

Public Interface IMonitor
    ReadOnly Property MonitorNumber() As Integer
End Interface

Public Interface IRemoteSchedule
    ReadOnly Property ScheduleGuid() As String
End Interface

Public Interface ISvcCommand
    ReadOnly Property CommandNumber() As Integer
End Interface

''' <summary>A host object that clsAPI.Login accepts; the library reads nothing from it directly.</summary>
Public Interface IDatabaseAgent
End Interface

''' <summary>
''' The host services handed to plugins. These are exactly the members clsAgenthost implements.
''' </summary>
Public Interface IControlCenter
    Property ClientExternalIDUsed() As Boolean
    Property ClientGUIDUsed() As Boolean
    Property ContactExternalIDUsed() As Boolean
    Property ContactGUIDUsed() As Boolean
    Property IndicationFlagUsed() As Boolean
    Property IndicationUsed() As Boolean
    Property TicketSync() As Boolean

    Function FormMain() As System.Windows.Forms.Form
    Function WindowsList() As Hashtable
    Sub AlertMessage(ByVal Message As String)
    Sub LogMessage(ByVal LogMessage As String)

    Sub ReadProperty(ByRef Prop As EvvaLinProperty)
    Sub WriteProperty(ByRef Prop As EvvaLinProperty)
    Sub ReadStat(ByRef Stat As EvvaLinStat)
    Sub WriteStat(ByRef Stat As EvvaLinStat)
    Sub ReadState(ByRef State As EvvaLinState)
    Sub WriteState(ByRef State As EvvaLinState)
    Sub ReadExtraData(ByVal ID As Integer, ByRef Data As EvvaLinExtraData)
    Sub WriteExtraData(ByVal ID As Integer, ByRef Data As EvvaLinExtraData)

    Function SendCommand(ByVal ComputerID As Integer, ByVal CmdID As Integer, ByVal Parameters As String) As Integer
    Function SQLConnection() As String
    Function GetCommandOutput(ByVal CmdID As Integer) As String

    Function GetClient(ByVal ID As Integer) As ClientInfo
    Function GetContact(ByVal ID As Integer) As ContactInfo
    Function GetUser(ByVal ID As Integer) As UserInfo
    Function GetTicket(ByVal ID As Integer) As TicketInfo
    Function GetLocation(ByVal ID As Integer) As LocationInfo
    Function GetComputer(ByVal ID As Integer) As ComputerInfo
    Function GetGroup(ByVal ID As Integer) As GroupInfo
    Function GetDevice(ByVal ID As Integer) As DeviceInfo

    Function GetSQL(ByVal SQL As String) As String
    Sub SetSQL(ByVal SQL As String)
    Function SetSQLWithID(ByVal SQL As String) As Integer
    Sub QueueScript(ByVal ID As Integer, ByVal DataType As IDDataTypes, ByVal ScriptID As Integer, ByVal Parameters As String, ByVal RunTime As Date, ByVal repeat As Boolean)

    Function SetClient(ByVal CI As ClientInfo) As Boolean
    Function SetContact(ByVal ci As ContactInfo) As Boolean
    Function SetTicket(ByVal Ticket As TicketInfo) As Boolean
    Function SetLocation(ByVal Location As LocationInfo) As Boolean
    Function SetComputer(ByVal Computer As ComputerInfo) As Boolean
    Function SetGroup(ByVal Group As GroupInfo) As Boolean
    Function SetDevice(ByVal Device As DeviceInfo) As Boolean

    Function GetID(ByVal Name As String, ByVal DataType As IDDataTypes, ByVal StrictMode As Boolean) As Integer
    Function GetDataSet(ByVal SQL As String) As DataSet
    Function GetValues(ByVal SQL As String) As ArrayList
    Function GetReadingView(ByVal ID As Integer, ByVal HTML As Boolean) As String
End Interface
