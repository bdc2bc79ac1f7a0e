' Serves as the single COM-visible entry point. A Login overload opens one clsDB connection, and
' on success Initialize builds every feature object around that same clsDB, which the read-only
' properties then hand out. The overloads differ only in where the connection string and
' credentials come from: a host interface, the host application's configuration read by
' reflection, explicit server parameters, or an existing MySqlConnection. A Login must succeed
' before any property returns an object; until then they return Nothing. Dispose closes the shared
' connection.
Imports MySql.Data.MySqlClient

<Microsoft.VisualBasic.ComClass("5778CF5A-18F7-4A1B-82F5-92F1723E5C93", "67C2E5D6-776B-4FCD-B2F4-FD6172E9B1A4", "158F299E-2F1E-4808-8E86-C96036C32D48")> _
Public Class clsAPI

#Region "COM GUIDs"
    ''' <summary>
    ''' These three constants repeat the ComClass attribute arguments, so any change must be made in
    ''' both places to keep the registered COM identities consistent.
    ''' </summary>
    Public Const ClassId As String = "5778CF5A-18F7-4A1B-82F5-92F1723E5C93"
    Public Const InterfaceId As String = "67C2E5D6-776B-4FCD-B2F4-FD6172E9B1A4"
    Public Const EventsId As String = "158F299E-2F1E-4808-8E86-C96036C32D48"
#End Region

    Private m_objDB As clsDB          ' Handle to the database object

    Private m_Alert As clsAlert
    Private m_AppList As clsAppList
    Private m_Client As clsClient
    Private m_Computer As clsComputer
    Private m_MobileDevice As clsMobileDevice
    Private m_Config As clsConfig
    Private m_Contact As clsContact
    Private m_Link As clsLink
    Private m_Location As clsLocation
    Private m_Project As clsProject
    Private m_Ticket As clsTicket
    Private m_Timer As clsTimer
    Private m_TimeSlip As clsTimeSlip
    Private m_User As clsUser
    Private m_Script As clsScript
    Private m_SearchProcedures As clsSearchProcedures
    Private m_Groups As clsGroups
    Private m_Reports As clsReport
    Private m_Audit As clsAudit
    ''' <summary>
    ''' Each successful Login sets this before Initialize runs, because clsUser and the permissions
    ''' object are constructed from it.
    ''' </summary>
    Friend m_UserName As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Login(ByVal objhost As EvvaLin.Interfaces.IDatabaseAgent) As Boolean
        ' The agent is cast to IControlCenter to read its connection string, so the object passed
        ' must implement both interfaces; fixed credentials are used, and root is recorded as the
        ' user name.
        m_objDB = New clsDB(CType(objhost, EvvaLin.Interfaces.IControlCenter).SQLConnection, "root", "password")
        If m_objDB.Open Then
            m_UserName = "root"
            Initialize()
            Return True
        End If
        Return False
    End Function
    Public Function Login(ByVal objhost As EvvaLin.Interfaces.IControlCenter) As Boolean
        Dim connString As String = objhost.SQLConnection
        'http support
        Dim userName As String = CStr(System.Reflection.Assembly.GetEntryAssembly.GetType("LTClient.modMain").GetField("objConfig", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static).GetValue(System.Reflection.Assembly.GetEntryAssembly).WebUserName)
        Dim passwd As String = CStr(System.Reflection.Assembly.GetEntryAssembly.GetType("LTClient.modMain").GetField("objConfig", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static).GetValue(System.Reflection.Assembly.GetEntryAssembly).WebPassword)

        m_objDB = New clsDB(connString, userName, passwd)
        If m_objDB.Open Then
            m_UserName = userName
            Initialize()
            Return True
        End If
        Return False
    End Function
    Public Function Login(ByVal UserName As String, ByVal Password As String, ByVal ServerName As String, ByVal Port As Integer, Optional ByVal Database As String = "labtech", Optional ByVal Compress As String = "True") As Boolean
        ' For example, ServerName db1 and Port 3306 give "Data Source=db1;Pooling=False;Convert
        ' Zero Datetime=True;Port=3306;..." with the default database and Compress=True.
        Dim connString As String = "Data Source=" & ServerName & ";Pooling=False;Convert Zero Datetime=True;Port=" & Port & ";Database=" & Database & ";User Id=" & UserName & ";Password=" & Password & ";Compress=" & Compress.ToString & ";"
        'http support
        If ServerName.StartsWith("http:") OrElse ServerName.StartsWith("https:") Then
            connString = ServerName
        End If

        m_objDB = New clsDB(connString, UserName, Password)
        If m_objDB.Open Then
            m_UserName = UserName
            Initialize()
            Return True
        End If
        Return False
    End Function
    Public Function Login(ByVal MySQLConn As MySqlConnection) As Boolean
        m_objDB = New clsDB(MySQLConn)
        If m_objDB.Open Then
            ' Lowercasing makes the key lookup case-insensitive but also lowercases the stored
            ' user name, so User Id=Admin is recorded as admin.
            Dim sConns As String = MySQLConn.ConnectionString.ToLower
            Dim saConns As String() = sConns.Split(CChar(";"))
            Dim setting As String
            Dim aToks As String()
            Dim dConn As New System.Collections.Specialized.StringDictionary
            For Each setting In saConns
                If setting.Length > 0 Then
                    ' Only the text before the first and second equals signs is kept, and
                    ' StringDictionary.Add throws on a repeated key.
                    aToks = setting.Split(CChar("="))
                    dConn.Add(aToks(0), aToks(1))
                End If
            Next setting
            ' Requires the connection string to name the user with the key User Id; other
            ' spellings of that key are not recognised.
            m_UserName = dConn.Item("user id").ToString
            Initialize()
            Return True
        End If
        Return False
    End Function

    Private Sub Initialize()
        m_Alert = New clsAlert(m_objDB)
        m_AppList = New clsAppList(m_objDB)
        m_Client = New clsClient(m_objDB)
        m_Computer = New clsComputer(m_objDB)
        m_MobileDevice = New clsMobileDevice(m_objDB)
        m_Config = New clsConfig(m_objDB)
        m_Contact = New clsContact(m_objDB)
        m_Link = New clsLink(m_objDB)
        m_Location = New clsLocation(m_objDB)
        m_Project = New clsProject(m_objDB)
        m_Ticket = New clsTicket(m_objDB)
        m_Timer = New clsTimer(m_objDB)
        m_TimeSlip = New clsTimeSlip(m_objDB)
        m_User = New clsUser(m_objDB, m_UserName)
        m_Script = New clsScript(m_objDB)
        m_SearchProcedures = New clsSearchProcedures(m_objDB)
        m_Groups = New clsGroups(m_objDB)
        m_Reports = New clsReport(m_objDB)

        ' G_Perm is not a member of this instance, so a later Login on another clsAPI replaces the
        ' permissions every instance returns.
        G_Perm = New clsPermissions(m_UserName, m_objDB)
        m_Audit = New clsAudit(m_objDB)
    End Sub

    Public Sub Dispose()
        ' Closes the connection only if a Login created one; the feature objects are not cleared
        ' and still hold the closed clsDB.
        If m_objDB IsNot Nothing Then m_objDB.Close()
        MyBase.Finalize()
    End Sub

    Public ReadOnly Property Alert() As clsAlert
        Get
            Return m_Alert
        End Get
    End Property

    Public ReadOnly Property AppList() As clsAppList
        Get
            Return m_AppList
        End Get
    End Property

    Public ReadOnly Property Client() As clsClient
        Get
            Return m_Client
        End Get
    End Property
    Public ReadOnly Property Computer() As clsComputer
        Get
            Return m_Computer
        End Get
    End Property
    Public ReadOnly Property MobileDevice() As clsMobileDevice
        Get
            Return m_MobileDevice
        End Get
    End Property

    Public ReadOnly Property Config() As clsConfig
        Get
            Return m_Config
        End Get
    End Property

    Public ReadOnly Property Contact() As clsContact
        Get
            Return m_Contact
        End Get
    End Property

    Public ReadOnly Property Link() As clsLink
        Get
            Return m_Link
        End Get
    End Property

    Public ReadOnly Property Location() As clsLocation
        Get
            Return m_Location
        End Get
    End Property

    Public ReadOnly Property Project() As clsProject
        Get
            Return m_Project
        End Get
    End Property

    Public ReadOnly Property Ticket() As clsTicket
        Get
            Return m_Ticket
        End Get
    End Property

    Public ReadOnly Property Timer() As clsTimer
        Get
            Return m_Timer
        End Get
    End Property

    Public ReadOnly Property TimeSlip() As clsTimeSlip
        Get
            Return m_TimeSlip
        End Get
    End Property

    Public ReadOnly Property User() As clsUser
        Get
            Return m_User
        End Get
    End Property

    Public ReadOnly Property Script() As clsScript
        Get
            Return m_Script
        End Get
    End Property
    Public ReadOnly Property SearchProcedure() As clsSearchProcedures
        Get
            Return m_SearchProcedures
        End Get
    End Property
    ''' <summary>
    ''' Exposes the shared connection itself, so callers can run queries outside the feature
    ''' objects.
    ''' </summary>
    Public ReadOnly Property SQL() As clsDB
        Get
            Return m_objDB
        End Get
    End Property
    Public ReadOnly Property Groups() As clsGroups
        Get
            Return m_Groups
        End Get
    End Property
    Public ReadOnly Property Reports() As clsReport
        Get
            Return m_Reports
        End Get
    End Property
    Public ReadOnly Property Audit() As clsAudit
        Get
            Return m_Audit
        End Get
    End Property


    Public ReadOnly Property Permissions() As clsPermissions
        Get
            Return G_Perm
        End Get
    End Property
End Class
