''' <summary>
''' Carries one project's values between callers and modProject, and ComClass exposes it to COM.
''' Each of the eleven private fields sits behind a plain read/write property with no checks or
''' conversion, so any value, Nothing strings included, is stored as given. Until a field is set,
''' the integers read 0, the strings Nothing and the date fields Date.MinValue.
''' </summary>
<ComClass(clsProjectInfo.ClassId, clsProjectInfo.InterfaceId, clsProjectInfo.EventsId)> _
Public Class clsProjectInfo

    ''' <summary>
    ''' These are the COM identities for this class; keep them fixed once clients are registered.
    ''' </summary>
    Public Const ClassId As String = "3EF1FC1B-8A09-4718-8530-88BDADEEFC13"
    Public Const InterfaceId As String = "B0C6E352-7742-4B07-A66E-A8105831552F"
    Public Const EventsId As String = "2A8367FB-2947-468E-8F65-346A80FE2C0F"

    Private m_ProjectID As Integer
    Private m_ClientID As Integer
    Private m_TicketID As Integer
    Private m_Name As String
    Private m_Description As String
    ''' <summary>
    ''' Date and DateTime are the same type in Visual Basic, so Started, Finished, DueDate and
    ''' Last_Date all hold System.DateTime.
    ''' </summary>
    Private m_Started As Date
    Private m_Finished As Date
    Private m_Leader As Integer
    Private m_DueDate As DateTime
    ''' <summary>
    ''' Last_User and Last_Date are stored like every other field; no member here updates them when
    ''' another property changes.
    ''' </summary>
    Private m_Last_User As String
    Private m_Last_Date As DateTime

    ''' <summary>
    ''' ComClass needs a public constructor without parameters so that COM clients can create the
    ''' object; this one sets nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Property ProjectID() As Integer
        Get
            Return m_ProjectID
        End Get
        Set(ByVal value As Integer)
            m_ProjectID = value
        End Set
    End Property

    Public Property ClientID() As Integer
        Get
            Return m_ClientID
        End Get
        Set(ByVal value As Integer)
            m_ClientID = value
        End Set
    End Property

    Public Property TicketID() As Integer
        Get
            Return m_TicketID
        End Get
        Set(ByVal value As Integer)
            m_TicketID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    Public Property Started() As Date
        Get
            Return m_Started
        End Get
        Set(ByVal value As Date)
            m_Started = value
        End Set
    End Property

    Public Property Finished() As Date
        Get
            Return m_Finished
        End Get
        Set(ByVal value As Date)
            m_Finished = value
        End Set
    End Property

    Public Property Leader() As Integer
        Get
            Return m_Leader
        End Get
        Set(ByVal value As Integer)
            m_Leader = value
        End Set
    End Property

    Public Property DueDate() As DateTime
        Get
            Return m_DueDate
        End Get
        Set(ByVal value As DateTime)
            m_DueDate = value
        End Set
    End Property

    Public Property Last_User() As String
        Get
            Return m_Last_User
        End Get
        Set(ByVal value As String)
            m_Last_User = value
        End Set
    End Property

    Public Property Last_Date() As DateTime
        Get
            Return m_Last_Date
        End Get
        Set(ByVal value As DateTime)
            m_Last_Date = value
        End Set
    End Property
End Class
