Option Explicit On

''' <summary>
''' This is a plain holder for ticket fields with no checks. Create(clsTicketInfo) reads only the
''' ID, e-mail, subject, priority, level and user fields. Status, Time, the dates and both lists are
''' carried but ignored there.
''' </summary>
<ComClass(clsTicketInfo.ClassId, clsTicketInfo.InterfaceId, clsTicketInfo.EventsId)> _
Public Class clsTicketInfo
    'Private Member Variables
#Region "COM GUIDs"
    ''' <summary>
    ''' These three constants are the fixed COM identities that the ComClass attribute gives to the
    ''' class, its interface and its events interface. Changing any of them makes registered COM
    ''' callers bound to the old GUIDs unable to find the type.
    ''' </summary>
    Public Const ClassId As String = "BB7864D3-8FC4-4516-8653-D0C4268F8E2C"
    Public Const InterfaceId As String = "555698DA-428B-4181-882D-D2921F380C77"
    Public Const EventsId As String = "1CE03495-2837-458D-9636-BC860D2A12B8"
#End Region

#Region "Variable Holders"
    ''' <summary>
    ''' The integer IDs are 0 until assigned, so a 0 read back can mean either a field that was
    ''' never set or a real 0; this class does not tell the two apart.
    ''' </summary>
    Private m_TicketID As Integer
    Private m_ClientID As Integer
    Private m_ProjectID As Integer
    Private m_ComputerID As Integer
    ''' <summary>
    ''' This is free text, not a TicketStatus value, so it is not checked against that enum.
    ''' </summary>
    Private m_Status As String
    ''' <summary>
    ''' Subject, RequestorEmail and CCEmail are Nothing until assigned, so callers that read them
    ''' before setting them must handle Nothing.
    ''' </summary>
    Private m_Subject As String
    ''' <summary>
    ''' Time is a plain Integer with no unit or range enforced, so negative values are stored as
    ''' given.
    ''' </summary>
    Private m_Time As Integer
    ''' <summary>
    ''' Left unset, this is 0, which is TicketPriority.Ignore.
    ''' </summary>
    Private m_Priority As clsTicket.TicketPriority
    Private m_UserID As Integer
    ''' <summary>
    ''' The date fields are DateTime.MinValue until assigned.
    ''' </summary>
    Private m_DueDate As DateTime
    Private m_StartedDate As DateTime
    Private m_ContactDate As DateTime
    Private m_UpdateDate As DateTime
    Private m_RequestorEmail As String
    Private m_CCEmail As String
    ''' <summary>
    ''' Level takes any Integer. No bounds are checked here.
    ''' </summary>
    Private m_Level As Integer
    ''' <summary>
    ''' No list is created here. Both properties return Nothing until a caller assigns a list.
    ''' </summary>
    Private m_TicketItems As ArrayList
    Private m_TimeSlips As ArrayList
#End Region

#Region "Properties"
    ''' <summary>
    ''' Every property in this region is a direct get/set pair over its backing field, with no
    ''' checks, events or change tracking. A read returns exactly the last value written, and
    ''' setting one property never alters another.
    ''' </summary>
    Public Property TicketID() As Integer
        Get
            Return m_TicketID
        End Get
        Set(ByVal Value As Integer)
            m_TicketID = Value
        End Set
    End Property

    Public Property ClientID() As Integer
        Get
            Return m_ClientID
        End Get
        Set(ByVal Value As Integer)
            m_ClientID = Value
        End Set
    End Property

    Public Property ProjectID() As Integer
        Get
            Return m_ProjectID
        End Get
        Set(ByVal Value As Integer)
            m_ProjectID = Value
        End Set
    End Property

    Public Property ComputerID() As Integer
        Get
            Return m_ComputerID
        End Get
        Set(ByVal Value As Integer)
            m_ComputerID = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Return m_Status
        End Get
        Set(ByVal Value As String)
            m_Status = Value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Return m_Subject
        End Get
        Set(ByVal Value As String)
            m_Subject = Value
        End Set
    End Property
    Public Property Time() As Integer
        Get
            Return m_Time
        End Get
        Set(ByVal Value As Integer)
            m_Time = Value
        End Set
    End Property

    Public Property Priority() As clsTicket.TicketPriority
        Get
            Return m_Priority
        End Get
        Set(ByVal Value As clsTicket.TicketPriority)
            ' VB does not range-check enums, so a value such as CType(99,
            ' clsTicket.TicketPriority) is stored unchanged even though no named member matches
            ' it.
            m_Priority = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return m_UserID
        End Get
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property

    Public Property DueDate() As DateTime
        Get
            Return m_DueDate
        End Get
        Set(ByVal Value As DateTime)
            ' The DateTime is stored as given, including its Kind, with no conversion between
            ' local time and UTC. The same holds for the other three date properties.
            m_DueDate = Value
        End Set
    End Property

    Public Property StartedDate() As DateTime
        Get
            Return m_StartedDate
        End Get
        Set(ByVal Value As DateTime)
            m_StartedDate = Value
        End Set
    End Property

    Public Property ContactDate() As DateTime
        Get
            Return m_ContactDate
        End Get
        Set(ByVal Value As DateTime)
            m_ContactDate = Value
        End Set
    End Property

    Public Property UpdateDate() As DateTime
        Get
            Return m_UpdateDate
        End Get
        Set(ByVal Value As DateTime)
            m_UpdateDate = Value
        End Set
    End Property

    Public Property RequestorEmail() As String
        Get
            Return m_RequestorEmail
        End Get
        Set(ByVal Value As String)
            ' The address text is stored without parsing or format checks, and the same is true
            ' for CCEmail.
            m_RequestorEmail = Value
        End Set
    End Property
    Public Property CCEmail() As String
        Get
            Return m_CCEmail
        End Get
        Set(ByVal Value As String)
            m_CCEmail = Value
        End Set
    End Property
    Public Property Level() As Integer
        Get
            Return m_Level
        End Get
        Set(ByVal Value As Integer)
            m_Level = Value
        End Set
    End Property

    Public Property TicketItems() As ArrayList
        Get
            Return m_TicketItems
        End Get
        Set(ByVal Value As ArrayList)
            ' Only the reference is stored, so this object and the caller share one ArrayList, and
            ' later Add or Remove calls through either are seen by both. ArrayList holds Object,
            ' so nothing here restricts what the items are.
            m_TicketItems = Value
        End Set
    End Property

    Public Property TimeSlips() As ArrayList
        Get
            Return m_TimeSlips
        End Get
        Set(ByVal Value As ArrayList)
            ' Like TicketItems, this keeps the caller's list reference, and assigning Nothing sets
            ' the property back to Nothing.
            m_TimeSlips = Value
        End Set
    End Property
#End Region
End Class
