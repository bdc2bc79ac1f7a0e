' Gives COM callers one object for working with tickets. It keeps the clsDB passed to the
' constructor and forwards each call to a ticket function outside the class, mostly in modTicket,
' adding that database reference as an argument. Read-only properties run their lookup again on
' every read and cache nothing. One ticket-info holder and one ticket-data holder are created with
' each instance and handed out by reference, and the object-based Create and CreateItem overloads
' read whichever holder they are given. The enumerations define the numeric codes for item types,
' statuses and priorities.
Option Explicit On

<ComClass(clsTicket.ClassId, clsTicket.InterfaceId, clsTicket.EventsId)> _
Public Class clsTicket

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass uses these fixed GUIDs as the class, interface and events identities, so changing
    ''' any of them breaks COM clients that are already registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "95C8FC48-A90A-45BB-98B2-B5FF2E92A893"
    Public Const InterfaceId As String = "9F78A4E6-206B-4440-BEED-4A567A1494CE"
    Public Const EventsId As String = "67990FBB-E803-4123-A193-5CA57272B096"
#End Region

    'local variable to hold reference to db object
    Private m_objdb As clsDB

    'local variable to hold reference to ticket objects
    Private m_TicketInfo As clsTicketInfo
    Private m_TicketData As clsTicketData

    Public Sub New(ByVal db As clsDB)
        ' The reference is stored without a check, and every wrapper below passes this same object
        ' on, so a Nothing db reaches every forwarded call.
        m_objdb = db

        ' The holders are created once per instance, and the properties below hand out these same
        ' objects rather than new ones.
        m_TicketInfo = New clsTicketInfo
        m_TicketData = New clsTicketData
    End Sub

#Region "Ticket Properties"

    'Read Only properties
    Public ReadOnly Property FinishMessage() As String
        Get
            ' The message is rebuilt on every read, always with 0 and an empty string as the
            ' second and third arguments.
            Return GenerateFinishMessage(m_objdb, 0, "")
        End Get
    End Property

    'Read Only properties
    Public ReadOnly Property [DataSet](Optional ByVal UserID As Integer = 0, Optional ByVal Priority As Integer = 0, Optional ByVal Status As Integer = 0, Optional ByVal Level As Integer = 0, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Get
            ' This is a parameterized property, so callers index it like a function. Every filter
            ' and paging value defaults to 0 and is passed on unchanged, and getTicketsDS decides
            ' what 0 means.
            Return modTicket.getTicketsDS(m_objdb, UserID, Priority, Status, Level, Count, Start)
        End Get
    End Property

    'Read Only properties
    Public ReadOnly Property Count() As Integer
        Get
            ' The count is fetched anew on each read, so two reads can differ if tickets are added
            ' in between.
            Return modTicket.Count(m_objdb)
        End Get
    End Property

    'Read Only properties
    Public ReadOnly Property TicketInfo() As clsTicketInfo
        Get
            ' This returns the constructor's instance itself, so a caller's edits stay on it and
            ' are seen by later readers. Nothing in this class reads it back.
            Return m_TicketInfo
        End Get
    End Property

    'Read Only properties
    Public ReadOnly Property TicketDataInfo() As clsTicketData
        Get
            Return m_TicketData
        End Get
    End Property

#End Region

#Region "Ticket Enumerations"
    ''' <summary>
    ''' The codes run without gaps from 1 to 20. CreateItem(clsTicketData) maps a DataType name such
    ''' as "Response" onto one of these values.
    ''' </summary>
    Public Enum TicketType
        Create = 1          'Create Ticket
        Response = 2        'Email Response
        CommentAdded = 3    'Comment
        Ticket_Assigned = 4 'Assigned
        Ticket_Opened = 5    'Marked Open
        Ticket_Finish = 6   'Marked finished
        Appointment = 7     'Appointment
        FollowUp = 8        'Makred FollowUp
        WorkItem = 9        'Checklist/Work Item
        Ticket_Elevate = 10  'Ticket Elevate
        Attachment = 11
        Equipment_Taken = 12
        Equipment_Returned = 13
        Survey_Taken = 14
        Parts_Ordered = 15
        Parts_Arrived = 16
        Quote_Request = 17
        Quote_Sent = 18
        Quote_Approved = 19
        Quote_Declined = 20
    End Enum

    ''' <summary>
    ''' The default status list "1,2,3" in getUnAssignedTicketsA matches New, Open and Stalled here.
    ''' </summary>
    Public Enum TicketStatus
        [New] = 1
        Open = 2
        Stalled = 3
        Resolved = 4
        Billed = 5
        Combined = 6
    End Enum

    ''' <summary>
    ''' Ignore is 0, and the codes 7 and 8 are skipped, so FairlyLow (6) is followed directly by
    ''' BelowNormal (9).
    ''' </summary>
    Public Enum TicketPriority
        Ignore = 0
        Lowest = 1
        VeryLow = 2
        ReallyLow = 3
        Lower = 4
        Low = 5
        FairlyLow = 6
        BelowNormal = 9
        Normal = 10
        AboveNormal = 11
        Important = 12
        VeryImportant = 13
        High = 14
        VeryHigh = 15
        Urgent = 16
        Critical = 17
        UrgentCritical = 18
        Emergency = 19
    End Enum


#End Region

#Region "Ticket Wrapper Functions"

    'Wrapper functions for creating new tickets and ticket items
    Public Function Create(ByVal ClientID As Integer, ByVal ComputerID As Integer, ByVal ProjectID As Integer, ByVal Email As String, ByVal CCEmails As String, ByVal Subject As String, ByVal Priority As TicketPriority, ByVal TicketRequestData As String, Optional ByVal Level As Integer = 0, Optional ByVal UserID As Integer = 0) As Integer
        ' The three zeros are fixed here, and Level and UserID fall back to 0 when omitted. Only
        ' this overload can pass request text.
        Return CreateTicket(ClientID, ComputerID, ProjectID, Email, CCEmails, Subject, Priority, m_objdb, Level, UserID, 0, 0, 0, TicketRequestData)
    End Function

    Public Function Create(ByVal TicketInfo As clsTicketInfo) As Integer
        ' TicketRequestData is always sent as "", unlike the overload above.
        Return CreateTicket(TicketInfo.ClientID, TicketInfo.ComputerID, TicketInfo.ProjectID, TicketInfo.RequestorEmail, TicketInfo.CCEmail, TicketInfo.Subject, TicketInfo.Priority, m_objdb, TicketInfo.Level, TicketInfo.UserID, 0, 0, 0, "")
    End Function

    ''' <summary>
    ''' TimeWhen defaults to the literal text "NOW()" unless a caller supplies a timestamp string,
    ''' as assignTicket does. TimeCategory defaults to 1 and SendEmail to False.
    ''' </summary>
    Public Function CreateItem(ByVal TicketID As Integer, ByVal Type As TicketType, ByVal Data As String, ByVal Filename As String, ByVal UserID As Integer, ByVal ClientID As Integer, ByVal Minutes As Integer, Optional ByVal Attachment As Byte() = Nothing, Optional ByVal Address As String = "", Optional ByVal Headers As String = "", Optional ByVal TimeCategory As Integer = 1, Optional ByVal TimeWhen As String = "NOW()", Optional ByVal SendEmail As Boolean = False) As Integer
        Return CreateTicketItem(TicketID, Type, Data, Filename, UserID, ClientID, Minutes, m_objdb, Attachment, Address, Headers, TimeCategory, TimeWhen, SendEmail)
    End Function

    Public Function CreateItem(ByVal TicketData As clsTicketData) As Integer
        ' Enum.Parse is case-sensitive here and also accepts numeric text: "CommentAdded" and "3"
        ' both give TicketType.CommentAdded, while Nothing or an unknown name throws. The skipped
        ' arguments take CreateTicketItem's own defaults, and SendEmail is always True.
        Return CreateTicketItem(TicketData.TicketID, [Enum].Parse(GetType(TicketType), TicketData.DataType), TicketData.Data, TicketData.FileName, TicketData.UserID, TicketData.ClientID, TicketData.Minutes, m_objdb, TicketData.Attachment, TicketData.Address, , TicketData.Category, , True)
    End Function

    Public Function CreateMSG(ByVal TicketID As Integer, ByVal BodyData As String) As String
        Return modTicket.CreateMSG(TicketID, BodyData, m_objdb)
    End Function

    Public Function UpdateAttachment(ByVal Filename As String, ByVal TicketDataID As Integer) As Integer
        Return modTicket.UpdateAttachment(Filename, TicketDataID, m_objdb)
    End Function

    Public Function SendEMail(ByVal Body As String, ByVal Subject As String, ByVal ToEmail As String, ByVal ccEmail As String, ByVal Attach As String, ByVal Username As String) As Boolean
        ' ccEmail is forwarded ahead of ToEmail, so the positional order a caller uses here is not
        ' the order passed on.
        Return SendTicketEMail(Body, Subject, ccEmail, ToEmail, Attach, m_objdb, Username)
    End Function

    Public Function GenerateSupportMessage(ByVal Subject As String, ByVal TicketID As Integer) As String
        Return modTicket.GenerateSupportMessage(Subject, TicketID, m_objdb)
    End Function

    Public Function GenerateUserTrailer(ByVal TicketID As Integer) As String
        Return modTicket.GenerateUserTrailer(TicketID, m_objdb)
    End Function

#Region "List of Tickets"
    'Return the list of ticket data - id,subject
    Function getTicketsA(Optional ByVal Seperator As String = "CHAR(0)", Optional ByVal Extra As String = "") As ArrayList
        ' Both the separator and Extra are passed on as text without change.
        Return modTicket.getTicketsA(m_objdb, Seperator, Extra)
    End Function

    Function getUnAssignedTicketsA(Optional ByVal CommaSeperatedTicketStatus As String = "1,2,3", Optional ByVal Seperator As String = "'|'", Optional ByVal Page As Integer = 0, Optional ByVal PageSize As Integer = 0) As ArrayList
        Return modTicket.getUnAssignedTicketsA(m_objdb, CommaSeperatedTicketStatus, Seperator, Page, PageSize)
    End Function

#End Region

#Region "Ticket Info"
    'Return a data row containing the appropriate ticket info
    Function getTicketDR(ByVal TicketID As Integer) As DataRow
        Return modTicket.getTicketDR(TicketID, m_objdb)
    End Function

    Function assignTicket(ByVal TicketID As Integer, ByVal UserID As Integer, ByVal TimeEntered As Date) As Integer
        ' The assignment is recorded as a Ticket_Assigned item with empty data, ClientID 0, 0
        ' minutes and time category 1. HH is the 24-hour clock, so 2:05:09 PM becomes "14:05:09".
        Return CreateTicketItem(TicketID, clsTicket.TicketType.Ticket_Assigned, "", "", UserID, 0, 0, m_objdb, Nothing, "", "", 1, TimeEntered.ToString("yyyy-MM-dd HH:mm:ss"), True)
    End Function
#End Region

#Region "Ticket Data Info"
    Function getTicketHT(ByVal TicketID As Integer) As Hashtable
        Return modTicket.getTicketHT(TicketID, m_objdb)
    End Function


    'Return a list of the different types of ticket data
    Function getTicketDataTypesA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTicket.getTicketDataTypesA(m_objdb, Seperator)
    End Function

    Function getTicketDataTypeText(ByVal TicketDataTypeID As Integer) As String
        Return modTicket.getTicketDataTypeText(TicketDataTypeID, m_objdb)
    End Function

    Function getTicketStatusText(ByVal StatusID As Integer) As String
        Return modTicket.getTicketStatusText(StatusID, m_objdb)
    End Function

    'Return a list of the different ticket priorities
    Function getTicketPrioritiesA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTicket.getTicketPrioritiesA(m_objdb, Seperator)
    End Function

    Function getTicketPriorityText(ByVal PriorityID As Integer) As String
        Return modTicket.getTicketPriorityText(PriorityID, m_objdb)
    End Function

    'Return a list of the different ticket status types
    Function getTicketStatusA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTicket.getTicketStatusA(m_objdb, Seperator)
    End Function

    'Return ALL ticket data
    Function getTicketDataA(ByVal TicketID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTicket.getTicketDataA(TicketID, m_objdb, Seperator)
    End Function

    'return the file attachment for a specific tickeDataID
    Function getTicketDataAttachment(ByVal TicketDataID As Integer) As Byte()
        ' The bytes come back as stored for that item ID, not for a ticket ID.
        Return modTicket.getTicketDataAttachment(TicketDataID, m_objdb)
    End Function

    'Return a ticket data dataset
    Function getTicketDataDS(ByVal TicketID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        ' Count and Start default to 0 and go through unchanged, as in the other DS wrappers.
        Return modTicket.getTicketDataDS(TicketID, m_objdb, Count, Start)
    End Function

    Function getClientID(ByVal TicketID As Integer) As Integer
        Return modTicket.getClientID(TicketID, m_objdb)
    End Function

    Function getProjectID(ByVal TicketID As Integer) As Integer
        Return modTicket.getProjectID(TicketID, m_objdb)
    End Function
    Function getComputerID(ByVal TicketID As Integer) As Integer
        Return modTicket.getComputerID(TicketID, m_objdb)
    End Function

    Function getUserID(ByVal TicketID As Integer) As Integer
        Return modTicket.getUserID(TicketID, m_objdb)
    End Function

    Function getTimersA(ByVal TicketID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTicket.getTimersA(TicketID, m_objdb, Seperator)
    End Function

    Function getTimersDS(ByVal TicketID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modTicket.getTimersDS(TicketID, m_objdb, Count, Start)
    End Function

    Function getProjectsA(ByVal TicketID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modTicket.getProjectsA(TicketID, m_objdb, Seperator)
    End Function

    Function getProjectsDS(ByVal TicketID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modTicket.getProjectsDS(TicketID, m_objdb, Count, Start)
    End Function
#End Region

#End Region


End Class
