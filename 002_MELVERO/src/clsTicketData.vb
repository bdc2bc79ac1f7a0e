''' <summary>
''' Plain holder for one ticket item, exposed to COM. Each property reads and writes its own private
''' field with no checks, so unset fields keep their defaults of 0, Nothing or DateTime.MinValue.
''' clsTicket.CreateItem consumes it, parsing DataType into a TicketType and passing Category as the
''' time category; it reads neither TicketDataID nor TicketDataDate.
''' </summary>
<ComClass(clsTicketData.ClassId, clsTicketData.InterfaceId, clsTicketData.EventsId)> _
Public Class clsTicketData
#Region "COM GUIDs"
    ''' <summary>
    ''' These fixed GUIDs give the class its COM identity, so registered clients depend on them
    ''' staying unchanged.
    ''' </summary>
    Public Const ClassId As String = "41442A3D-4F89-4A66-ACF6-F8094699592C"
    Public Const InterfaceId As String = "5EA576ED-2889-4761-934F-71BD577430B8"
    Public Const EventsId As String = "0FC3E012-7861-4C94-B903-31F4E4E5259A"
#End Region

#Region "Variable Holders"
    Private m_TicketDataID As Integer
    Private m_TicketID As Integer
    Private m_UserID As Integer
    Private m_ClientID As Integer
    ''' <summary>
    ''' The text must be a TicketType member name or a numeric string, or CreateItem's parse throws.
    ''' </summary>
    Private m_DataType As String
    Private m_Data As String
    Private m_FileName As String
    ''' <summary>
    ''' Arrays are reference types, so the setter keeps the caller's array and later edits to it
    ''' show through here.
    ''' </summary>
    Private m_Attachment As Byte()
    Private m_Address As String
    Private m_Minutes As Integer
    ''' <summary>
    ''' An unset category is 0 of the enum, which CreateItem passes on as the time category.
    ''' </summary>
    Private m_Category As clsTimeSlip.TimeSlipCategory
    Private m_TicketDataDate As DateTime
#End Region

#Region "Properties"
    Public Property TicketDataID() As Integer
        Get
            Return m_TicketDataID
        End Get
        Set(ByVal Value As Integer)
            m_TicketDataID = Value
        End Set
    End Property
    Public Property TicketID() As Integer
        Get
            Return m_TicketID
        End Get
        Set(ByVal Value As Integer)
            m_TicketID = Value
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
    Public Property ClientID() As Integer
        Get
            Return m_ClientID
        End Get
        Set(ByVal Value As Integer)
            m_ClientID = Value
        End Set
    End Property
    Public Property DataType() As String
        Get
            Return m_DataType
        End Get
        Set(ByVal Value As String)
            m_DataType = Value
        End Set
    End Property
    Public Property Data() As String
        Get
            Return m_Data
        End Get
        Set(ByVal Value As String)
            m_Data = Value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal Value As String)
            m_FileName = Value
        End Set
    End Property
    Public Property Attachment() As Byte()
        Get
            Return m_Attachment
        End Get
        Set(ByVal Value As Byte())
            m_Attachment = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return m_Address
        End Get
        Set(ByVal Value As String)
            m_Address = Value
        End Set
    End Property
    Public Property Category() As clsTimeSlip.TimeSlipCategory
        Get
            Return m_Category
        End Get
        Set(ByVal Value As clsTimeSlip.TimeSlipCategory)
            m_Category = Value
        End Set
    End Property
    Public Property Minutes() As Integer
        Get
            Return m_Minutes
        End Get
        Set(ByVal Value As Integer)
            m_Minutes = Value
        End Set
    End Property
    Public Property TicketDataDate() As DateTime
        Get
            Return m_TicketDataDate
        End Get
        Set(ByVal Value As DateTime)
            m_TicketDataDate = Value
        End Set
    End Property
#End Region

End Class
