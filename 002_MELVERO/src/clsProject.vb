''' <summary>
''' Gives COM clients an object wrapper over the project routines in modProject. The clsDB handed to
''' the constructor is stored and passed on every call, so all members work through that one object.
''' Each method and property forwards its arguments unchanged and returns modProject's result.
''' Nothing is cached, so each read of DataSet or Count runs the lookup again. The clsProjectInfo
''' created in the constructor is only exposed through ProjectInfo, and no member here fills it.
''' </summary>
<ComClass(clsProject.ClassId, clsProject.InterfaceId, clsProject.EventsId)> _
Public Class clsProject

    ''' <summary>
    ''' These are the COM identities of the class, its interface and its event interface; changing
    ''' any of them breaks clients registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "AC0011CC-8B5C-4DD3-8812-6595CDDA0AC4"
    Public Const InterfaceId As String = "620102FD-6BE9-4E02-A8DC-66F69C325030"
    Public Const EventsId As String = "B57C71C6-B77D-4E62-A99D-0097CEFDBAC5"

    Private m_objDB As clsDB
    Private m_ProjectInfo As clsProjectInfo

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
        m_ProjectInfo = New clsProjectInfo
    End Sub

    Public Function Create(ByVal Project As clsProjectInfo) As Integer
        Return modProject.Create(Project, m_objDB)
    End Function

    Public Function Load_byID(ByVal ID As Integer) As clsProjectInfo
        Return modProject.Load(ID, m_objDB)
    End Function

    Public Function Save(ByVal Project As clsProjectInfo) As Integer
        Return modProject.Save(Project, m_objDB)
    End Function

    ''' <summary>
    ''' The default separator is the seven-character text CHAR(0), not a null character; it is
    ''' passed on as text to modProject.
    ''' </summary>
    Public Function getProjectsA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modProject.getProjectsA(m_objDB, Seperator)
    End Function

    Public Function getProjectDR(ByVal ProjectID As Integer) As DataRow
        Return modProject.getProjectDR(ProjectID, m_objDB)
    End Function

    Public Function getClientID(ByVal ProjectID As Integer) As Integer
        Return modProject.getClientID(ProjectID, m_objDB)
    End Function

    Public Function getTicketID(ByVal ProjectID As Integer) As Integer
        Return modProject.getTicketID(ProjectID, m_objDB)
    End Function

    Public Function getLeader(ByVal ProjectID As Integer) As Integer
        Return modProject.getLeader(ProjectID, m_objDB)
    End Function

    ''' <summary>
    ''' Friend, so it is hidden from COM clients and can only be called from inside this assembly.
    ''' </summary>
    Friend Function getName(ByVal ProjectID As Integer) As String
        Return modProject.getName(ProjectID, m_objDB)
    End Function

    Public Function setLeader(ByVal ProjectID As Integer, ByVal UserID As Integer) As Integer
        Return modProject.setLeader(ProjectID, UserID, m_objDB)
    End Function

    Public Function getTicketsA(ByVal ProjectID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modProject.getTicketsA(ProjectID, m_objDB, Seperator)
    End Function

    Public Function getTicketsDS(ByVal ProjectID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modProject.getTicketsDS(ProjectID, m_objDB, Count, Start)
    End Function

    Public Function getTimeSlipsA(ByVal ProjectID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modProject.getTimeSlipsA(ProjectID, m_objDB, Seperator)
    End Function

    Public Function getTimeSlipsDS(ByVal ProjectID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modProject.getTimeSlipsDS(ProjectID, m_objDB, Count, Start)
    End Function

    ''' <summary>
    ''' This read-only property takes parameters. Count and Start default to 0 and reach modProject
    ''' exactly as given.
    ''' </summary>
    Public ReadOnly Property DataSet(Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Get
            Return modProject.getProjectsDS(m_objDB, Count, Start)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return modProject.Count(m_objDB)
        End Get
    End Property

    Public ReadOnly Property ProjectInfo() As clsProjectInfo
        Get
            Return m_ProjectInfo
        End Get
    End Property
End Class
