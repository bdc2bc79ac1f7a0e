' Wraps timer database operations behind COM-visible classes. clsTimer keeps the clsDB given to
' its constructor and forwards each call, with that handle, to the matching modTimer routine,
' returning its result unchanged. The record overloads of Create and Save unpack a clsTimerInfo
' and call the field overloads, so the field overloads are the single path into modTimer for those
' two operations. Finish takes a category from clsTimeSlip.TimeSlipCategory, and clsTimerInfo is a
' plain value record with no validation.
Option Strict Off
Option Explicit On

Imports System.Data
Imports MySql.Data.MySqlClient

''' <summary>
''' Same ComClass arrangement as clsTimeSlip, with its own fixed GUIDs.
''' </summary>
<ComClass(clsTimer.ClassId, clsTimer.InterfaceId, clsTimer.EventsId)> _
Public Class clsTimer
    Public Const ClassId As String = "EBA5B150-7E17-4E84-8375-4F87F5F7E150"
    Public Const InterfaceId As String = "5EFA3447-4486-4500-9A3B-5D1A3A013DA1"
    Public Const EventsId As String = "52785E21-49C2-49E8-98D7-B4E6A8273E02"

    ''' <summary>
    ''' Supplied once by the constructor and passed to every modTimer call.
    ''' </summary>
    Private m_objDB As clsDB
    ''' <summary>
    ''' Created empty in the constructor and exposed through TimerInfo; no method here reads it.
    ''' </summary>
    Private m_TimerInfo As clsTimerInfo

    Sub New(ByVal db As clsDB)
        m_objDB = db
        m_TimerInfo = New clsTimerInfo()
    End Sub

    ''' <summary>
    ''' setLocation defaults to False and is forwarded last, after the database handle.
    ''' </summary>
    Public Function Create(ByVal UserID As Integer, ByVal StartTime As Date, ByVal TimerStart As Date, ByVal Minutes As Integer, ByVal Running As Integer, ByVal TicketID As Integer, ByVal Notes As String, Optional ByVal setLocation As Boolean = False) As Integer
        Return modTimer.Create(UserID, StartTime, TimerStart, Minutes, Running, TicketID, Notes, m_objDB, setLocation)
    End Function

    ''' <summary>
    ''' Unpacks the record into the overload above. TimerID is not passed, so any ID already set on
    ''' the record plays no part in creation.
    ''' </summary>
    Public Function Create(ByVal Timer As clsTimerInfo, Optional ByVal setLocation As Boolean = False) As Integer
        Return Create(Timer.UserID, Timer.StartTime, Timer.TimerStart, Timer.Minutes, Timer.Running, Timer.TicketID, Timer.Notes, setLocation)
    End Function

    Public Function Load_byID(ByVal TimerID As Integer) As clsTimerInfo
        Return modTimer.Load_byID(TimerID, m_objDB)
    End Function

    ''' <summary>
    ''' Unlike Create, Save includes TimerID, as its first argument.
    ''' </summary>
    Public Function Save(ByVal TimerID As Integer, ByVal UserID As Integer, ByVal StartTime As Date, ByVal TimerStart As Date, ByVal Minutes As Integer, ByVal Running As Integer, ByVal TicketID As Integer, ByVal Notes As String) As Integer
        Return modTimer.Save(TimerID, UserID, StartTime, TimerStart, Minutes, Running, TicketID, Notes, m_objDB)
    End Function

    ''' <summary>
    ''' The record form delegates to the field form above, keeping one call site into modTimer.Save.
    ''' </summary>
    Public Function Save(ByVal Timer As clsTimerInfo) As Integer
        Return Save(Timer.TimerID, Timer.UserID, Timer.StartTime, Timer.TimerStart, Timer.Minutes, Timer.Running, Timer.TicketID, Timer.Notes)
    End Function

    ''' <summary>
    ''' Time is text that defaults to the empty string and is forwarded unchanged after the database
    ''' handle; this class does not interpret it.
    ''' </summary>
    Public Function Start(ByVal TimerID As Integer, Optional ByVal Time As String = "") As Integer
        Return modTimer.Start(TimerID, m_objDB, Time)
    End Function

    ''' <summary>
    ''' Brackets escape the Stop keyword, and Time follows the same rules as in Start.
    ''' </summary>
    Public Function [Stop](ByVal TimerID As Integer, Optional ByVal Time As String = "") As Integer
        Return modTimer.Stop(TimerID, m_objDB, Time)
    End Function

    Public Function Delete(ByVal TimerID As Integer) As Integer
        Return modTimer.Delete(TimerID, m_objDB)
    End Function

    ''' <summary>
    ''' TimerDate is text, while Create and Save take Date values. The defaults send no response,
    ''' finish the ticket and pass no signature, all forwarded after the database handle in this
    ''' order.
    ''' </summary>
    Public Function Finish(ByVal TimerID As Integer, ByVal UserID As Integer, ByVal TimeCategory As clsTimeSlip.TimeSlipCategory, ByVal Minutes As Integer, ByVal TimerDate As String, ByVal Running As Integer, ByVal Notes As String, Optional ByVal SendResponse As Boolean = False, Optional ByVal FinishTicket As Boolean = True, Optional ByVal Signature As Byte() = Nothing) As Integer
        Return modTimer.Finish(TimerID, UserID, TimeCategory, Minutes, TimerDate, Running, Notes, m_objDB, SendResponse, FinishTicket, Signature)
    End Function

    ''' <summary>
    ''' Shares its name with Create's optional flag but is a separate public entry point taking a
    ''' user and a ticket.
    ''' </summary>
    Public Function setLocation(ByVal UserID As Integer, ByVal TicketID As Integer) As Integer
        Return modTimer.setLocation(UserID, TicketID, m_objDB)
    End Function

    ''' <summary>
    ''' Default separator is the literal text CHAR(0), forwarded unchanged.
    ''' </summary>
    Public Function getTimersA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTimer.getTimersA(m_objDB, Seperator)
    End Function

    Public Function getTimerDR(ByVal TimerID As Integer) As DataRow
        Return modTimer.getTimerDR(TimerID, m_objDB)
    End Function

    Public Function getTimerHT(ByVal TimerID As Integer) As Hashtable
        Return modTimer.getTimerHT(TimerID, m_objDB)
    End Function

    Public Function getClientName(ByVal TimerID As Integer) As String
        Return modTimer.getClientName(TimerID, m_objDB)
    End Function

    Public Function getMinutes(ByVal TimerID As Integer) As Integer
        Return modTimer.getMinutes(TimerID, m_objDB)
    End Function

    Public Function getNotes(ByVal TimerID As Integer) As String
        Return modTimer.getNotes(TimerID, m_objDB)
    End Function

    Public Function getTicketID(ByVal TimerID As Integer) As Integer
        Return modTimer.getTicketID(TimerID, m_objDB)
    End Function

    ''' <summary>
    ''' Each read calls getTimersDS again with the given filter and paging values; the False and
    ''' zero defaults are forwarded as is.
    ''' </summary>
    Public ReadOnly Property DataSet(Optional ByVal onlyRunning As Boolean = False, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Get
            Return modTimer.getTimersDS(m_objDB, onlyRunning, Count, Start)
        End Get
    End Property

    ''' <summary>
    ''' Recomputed through modTimer.Count on every read.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return modTimer.Count(m_objDB)
        End Get
    End Property

    ''' <summary>
    ''' Returns the same instance on every read; Create and Save ignore it unless the caller passes
    ''' it in.
    ''' </summary>
    Public ReadOnly Property TimerInfo() As clsTimerInfo
        Get
            Return m_TimerInfo
        End Get
    End Property

End Class

''' <summary>
''' Plain value holder whose setters store whatever they receive. Running is an Integer, not a
''' Boolean, so any number may be set.
''' </summary>
<ComClass(clsTimerInfo.ClassId, clsTimerInfo.InterfaceId, clsTimerInfo.EventsId)> _
Public Class clsTimerInfo
    Public Const ClassId As String = "365A4C03-A1BC-49D1-8DB3-79EA471D3AA7"
    Public Const InterfaceId As String = "F3FB172C-4AA6-453A-837F-97976B90BD69"
    Public Const EventsId As String = "B2383B43-E83F-415E-AA49-07D31A36E212"

    Private m_TimerID As Integer
    Private m_UserID As Integer
    Private m_StartTime As Date
    ''' <summary>
    ''' Kept separate from StartTime, and both are carried unchanged into Create and Save.
    ''' </summary>
    Private m_TimerStart As Date
    Private m_Minutes As Integer
    Private m_Running As Integer
    Private m_TicketID As Integer
    Private m_Notes As String

    Public Property TimerID() As Integer
        Get
            Return m_TimerID
        End Get
        Set(ByVal Value As Integer)
            m_TimerID = Value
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

    Public Property StartTime() As Date
        Get
            Return m_StartTime
        End Get
        Set(ByVal Value As Date)
            m_StartTime = Value
        End Set
    End Property

    Public Property TimerStart() As Date
        Get
            Return m_TimerStart
        End Get
        Set(ByVal Value As Date)
            m_TimerStart = Value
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

    Public Property Running() As Integer
        Get
            Return m_Running
        End Get
        Set(ByVal Value As Integer)
            m_Running = Value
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

    Public Property Notes() As String
        Get
            Return m_Notes
        End Get
        Set(ByVal Value As String)
            m_Notes = Value
        End Set
    End Property

End Class
