' Wraps time-slip database operations behind COM-visible classes. clsTimeSlip keeps the clsDB
' handed to its constructor and forwards every call, along with that handle, to the matching
' modTimeSlip routine, returning the result unchanged. clsTimeSlipInfo is a plain record of one
' slip's fields: callers fill it and pass it to Create or Save, or get it back from Load_byID. The
' only conversion done here turns the record's text Category into a TimeSlipCategory before
' creating. Option Strict Off permits implicit narrowing conversions and late binding throughout
' the file.
Option Strict Off
Option Explicit On

Imports System.Data
Imports MySql.Data.MySqlClient

''' <summary>
''' The three GUID constants below feed ComClassAttribute so the class keeps fixed COM class,
''' interface and events identities, and COM clients registered against the current values would no
''' longer find it if they changed.
''' </summary>
<ComClass(clsTimeSlip.ClassId, clsTimeSlip.InterfaceId, clsTimeSlip.EventsId)> _
Public Class clsTimeSlip
    Public Const ClassId As String = "BFDC202C-FB57-476C-925E-AD52F1AB257C"
    Public Const InterfaceId As String = "80D30339-52BC-4674-9035-45B28FB8D79C"
    Public Const EventsId As String = "757933E3-419F-4887-86C2-2C11E5875EF8"

    ''' <summary>
    ''' Members carry explicit values 1 to 8, and Create(clsTimeSlipInfo) parses a numeric Category
    ''' string straight to these numbers, so renumbering changes which member a given digit string
    ''' resolves to.
    ''' </summary>
    Public Enum TimeSlipCategory
        Billable = 1
        Consulting = 2
        Remote_Billable = 3
        Remote_Consulting = 4
        OnSite_Billable = 5
        OnSite_Consulting = 6
        Internal = 7
        Other = 8
    End Enum

    ''' <summary>
    ''' Database handle supplied once by the constructor and passed to every modTimeSlip call;
    ''' nothing in this class replaces it afterwards.
    ''' </summary>
    Private m_objDB As clsDB
    ''' <summary>
    ''' Scratch record created empty in the constructor and exposed through TimeSlipInfo; Create and
    ''' Save never read it, so callers must pass a record explicitly.
    ''' </summary>
    Private m_TimeSlipInfo As clsTimeSlipInfo

    Sub New(ByVal db As clsDB)
        m_objDB = db
        m_TimeSlipInfo = New clsTimeSlipInfo()
    End Sub
    ''' <summary>
    ''' Enum.Parse accepts a member name or a number as text, so Category "OnSite_Billable" and "5"
    ''' both yield OnSite_Billable (5). Matching is case-sensitive: an unknown name or empty text
    ''' throws ArgumentException and Nothing throws ArgumentNullException. An undefined number such
    ''' as "9" parses without error to value 9.
    ''' </summary>
    Public Function Create(ByVal TimeSlip As clsTimeSlipInfo) As Integer
        Return modTimeSlip.Create(TimeSlip.UserID, TimeSlip.ClientID, TimeSlip.ProjectID, TimeSlip.TicketID, TimeSlip.Hours, TimeSlip.Minutes, TimeSlip.Done, TimeSlip.Date, TimeSlip.Description, TimeSlip.Billed, CType([Enum].Parse(GetType(TimeSlipCategory), TimeSlip.Category), TimeSlipCategory), m_objDB)
    End Function
    ''' <summary>
    ''' Field-by-field overload; the record overload above does not route through it but calls
    ''' modTimeSlip.Create directly with the same argument order, so a change to that order must be
    ''' made in both.
    ''' </summary>
    Public Function Create(ByVal UserID As Integer, ByVal ClientID As Integer, ByVal ProjectID As Integer, ByVal TicketID As Integer, ByVal Hours As Integer, ByVal Minutes As Integer, ByVal Done As Integer, ByVal [Date] As Date, ByVal Description As String, ByVal Billed As Integer, ByVal Category As TimeSlipCategory) As Integer
        Return modTimeSlip.Create(UserID, ClientID, ProjectID, TicketID, Hours, Minutes, Done, [Date], Description, Billed, Category, m_objDB)
    End Function
    Public Function Load_byID(ByVal TimeSlipID As Integer) As clsTimeSlipInfo
        Return modTimeSlip.Load_byID(TimeSlipID, m_objDB)
    End Function
    Public Function Save(ByVal TimeSlip As clsTimeSlipInfo) As Integer
        Return modTimeSlip.Save(TimeSlip, m_objDB)
    End Function
    ''' <summary>
    ''' The default separator is the literal text CHAR(0), not a null character, and it is passed on
    ''' unchanged.
    ''' </summary>
    Public Function getTimeSlipsA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTimeSlip.getTimeSlipsA(m_objDB, Seperator)
    End Function
    Public Function getTimeSlipDR(ByVal TimeSlipID As Integer) As DataRow
        Return modTimeSlip.getTimeSlipDR(TimeSlipID, m_objDB)
    End Function
    Public Function getTimeCategoryText(ByVal CategoryID As Integer) As String
        Return modTimeSlip.getTimeCategoryText(CategoryID, m_objDB)
    End Function
    ''' <summary>
    ''' Same literal-text default as getTimeSlipsA, forwarded as is.
    ''' </summary>
    Public Function getTimeCategoriesA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTimeSlip.getTimeCategoriesA(m_objDB, Seperator)
    End Function
    Public Function getClientID(ByVal TimeSlipID As Integer) As Integer
        Return modTimeSlip.getClientID(TimeSlipID, m_objDB)
    End Function
    Public Function getProjectID(ByVal TimeSlipID As Integer) As Integer
        Return modTimeSlip.getProjectID(TimeSlipID, m_objDB)
    End Function
    Public Function getTicketID(ByVal TimeSlipID As Integer) As Integer
        Return modTimeSlip.getTicketID(TimeSlipID, m_objDB)
    End Function
    Public Function getUserID(ByVal TimeSlipID As Integer) As Integer
        Return modTimeSlip.getUserID(TimeSlipID, m_objDB)
    End Function
    ''' <summary>
    ''' Parameterised read-only property: each read calls getTimeSlipsDS again and nothing is cached
    ''' here; the zero defaults are forwarded as given, and this class does not interpret them.
    ''' </summary>
    Public ReadOnly Property DataSet(Optional ByVal TicketID As Integer = 0, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Get
            Return modTimeSlip.getTimeSlipsDS(m_objDB, TicketID, Count, Start)
        End Get
    End Property
    ''' <summary>
    ''' Recomputed through modTimeSlip.Count on every read rather than cached.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return modTimeSlip.Count(m_objDB)
        End Get
    End Property
    ''' <summary>
    ''' Returns the same instance on every read, so changes made through it persist for the life of
    ''' this object.
    ''' </summary>
    Public ReadOnly Property TimeSlipInfo() As clsTimeSlipInfo
        Get
            Return m_TimeSlipInfo
        End Get
    End Property
End Class

''' <summary>
''' Holds values only, with no validation in any setter. Negative Hours, Minutes above 59 or an
''' unset Date (Date.MinValue) reach Create and Save exactly as given.
''' </summary>
<ComClass(clsTimeSlipInfo.ClassId, clsTimeSlipInfo.InterfaceId, clsTimeSlipInfo.EventsId)> _
Public Class clsTimeSlipInfo
    Public Const ClassId As String = "1DF2A59B-E9BC-4219-91ED-CA03C81B42F4"
    Public Const InterfaceId As String = "96F4E796-F953-4B39-9295-FBE816532B4A"
    Public Const EventsId As String = "6ACA5A7F-C112-409B-922D-9CF749FF58A2"

    Private m_TimeSlipID As Integer
    Private m_UserID As Integer
    Private m_ClientID As Integer
    Private m_ProjectID As Integer
    Private m_TicketID As Integer
    Private m_Hours As Integer
    Private m_Minutes As Integer
    Private m_Done As Integer
    Private m_Date As Date
    ''' <summary>
    ''' Nothing until assigned and passed through as is.
    ''' </summary>
    Private m_Description As String
    Private m_Billed As Integer
    ''' <summary>
    ''' Kept as text rather than TimeSlipCategory and converted only in clsTimeSlip.Create, so a bad
    ''' value surfaces there as an exception, not when it is assigned.
    ''' </summary>
    Private m_Category As String
    Public Property TimeSlipID() As Integer
        Get
            Return m_TimeSlipID
        End Get
        Set(ByVal Value As Integer)
            m_TimeSlipID = Value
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

    Public Property ProjectID() As Integer
        Get
            Return m_ProjectID
        End Get
        Set(ByVal Value As Integer)
            m_ProjectID = Value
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

    Public Property Hours() As Integer
        Get
            Return m_Hours
        End Get
        Set(ByVal Value As Integer)
            m_Hours = Value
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

    Public Property Done() As Integer
        Get
            Return m_Done
        End Get
        Set(ByVal Value As Integer)
            m_Done = Value
        End Set
    End Property

    Public Property [Date]() As Date
        Get
            Return m_Date
        End Get
        Set(ByVal Value As Date)
            m_Date = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal Value As String)
            m_Description = Value
        End Set
    End Property

    Public Property Billed() As Integer
        Get
            Return m_Billed
        End Get
        Set(ByVal Value As Integer)
            m_Billed = Value
        End Set
    End Property

    Public Property Category() As String
        Get
            Return m_Category
        End Get
        Set(ByVal Value As String)
            m_Category = Value
        End Set
    End Property

End Class
