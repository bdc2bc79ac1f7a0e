' Stand-in for the outside plugin-interfaces assembly (EvvaLin.Interfaces.dll). It holds only the
' enum, structures and info classes whose members the MELVERO library reads or writes; it is not
' the real assembly. Numeric fields start at 0 and strings at Nothing; the library's own code
' treats -9999 and Nothing as "leave unchanged" when it writes records back.

''' <summary>The kinds of record IControlCenter.GetID and QueueScript can address.</summary>
Public Enum IDDataTypes
    typeClient
    typeComputer
    typeContact
    typeCustomCommand
    typeGroup
    typeLocation
    typeSchedule
    typeScript
    typeSensorCheck
    typeSupplierOrderTemplate
    typeTicket
    typeToolboxApplication
    typeUser
    typeCultureClient
    typeCultureLocation
    typeCultureContact
    typeCultureDevice
    typeCultureComputer
    typeCultureTicket
End Enum

Public Structure EvvaLinProperty
    Public Name As String
    Public Value As String
End Structure

Public Structure EvvaLinStat
    Public ComputerID As Integer
    Public Name As String
    Public Count As Integer
End Structure

Public Structure EvvaLinState
    Public ComputerID As Integer
    Public ScriptID As Integer
    Public Name As String
    Public Value As String
End Structure

Public Structure EvvaLinExtraData
    Public ID As Integer
    Public Value As String
End Structure

Public Class ClientInfo
    Public ClientID As Integer
    Public Name As String
    Public FirstName As String
    Public LastName As String
    Public Company As String
    Public Address1 As String
    Public Address2 As String
    Public City As String
    Public State As String
    Public Zipcode As String
    Public Country As String
    Public Phone As String
    Public Fax As String
    Public Comment As String
    Public GUID As String
    Public ExternalID As Integer
    Public SupportMins As Integer
    Public Flags As Integer
    Public Last_Date As Date
    Public Last_User As String
End Class

Public Class ContactInfo
    Public ContactID As Integer
    Public ClientID As Integer
    Public LocationID As Integer
    Public ClientName As String
    Public FirstName As String
    Public LastName As String
    Public Address1 As String
    Public Address2 As String
    Public City As String
    Public State As String
    Public Zipcode As String
    Public Phone As String
    Public Cell As String
    Public Fax As String
    Public Pager As String
    Public Email As String
    Public MSN As String
    Public AIM As String
    Public ICQ As String
    Public NetBiosName As String
    Public GUID As String
    Public ExternalID As Integer
    Public Last_Date As Date
    Public Last_User As String
End Class

Public Class TicketInfo
    Public TicketID As Integer
    Public Status As Integer
    Public Statusname As String
    Public Level As Integer
    Public UserID As Integer
    Public Subject As String
    Public Priority As Integer
    Public ClientID As Integer
    Public LocationID As Integer
    Public ComputerID As Integer
    Public ProjectID As Integer
    Public Category As Integer
    Public ExternalID As Integer
    Public DueDate As Date
    Public StartedDate As Date
    Public ContactDate As Date
    Public UpdateDate As Date
    Public RequestorEmail As String
    Public CCEmail As String
    Public TicketRequest As String
    Public GUID As String
End Class

Public Class LocationInfo
    Public LocationID As Integer
    Public ClientID As Integer
    Public Name As String
    Public Address As String
    Public City As String
    Public State As String
    Public Zipcode As String
    Public Country As String
    Public Phone As String
    Public Fax As String
    Public ContactID As Integer
    Public PasswordID As Integer
    Public Comments As String
    Public Router As String
    Public RouterPort As Integer
    Public Data1 As Integer
    Public Data2 As Integer
    Public Last_Date As Date
    Public Last_User As String
End Class

Public Class ComputerInfo
    Public ComputerID As Integer
    Public ClientID As Integer
    Public LocationID As Integer
    Public ContactID As Integer
    Public Name As String
    Public Domain As String
    Public Username As String
    Public OS As String
    Public Windir As String
    Public BiosFlash As String
    Public MAC As String
    Public AssetTag As String
    Public AssetDate As Date
    Public Comment As String
    Public LastContact As Date
    Public Tools As String
    Public VirusScanner As String
    Public Flags As Integer
End Class

Public Class GroupInfo
    Public ID As Integer
    Public Name As String
    Public Notes As String
    Public Master As Integer
    Public SearchID As Integer
    Public TemplateID As Integer
End Class

Public Class UserInfo
    Public ID As Integer
    Public Name As String
    Public Email As String
    Public TicketRouter As Boolean
    Public Supervisor As Boolean
End Class

Public Class DeviceInfo
    Public ID As Integer
    Public Name As String
    Public DeviceType As Integer
    Public IP As String
    Public MAC As String
    Public OS As String
    Public Community As String
    Public SNMP As Boolean
    Public AssetDate As Date
End Class

Public Class TimeInfo
    Public ID As Integer
    Public TicketID As Integer
    Public ClientID As Integer
    Public Category As Integer
    Public Hours As Integer
    Public Minutes As Integer
    Public Billed As Boolean
    Public Notes As String
    Public WorkDate As Date
End Class
