Option Strict Off
Option Explicit On

''' <summary>
''' Exposes columns of the config table as read-only properties, and each getter issues its own
''' query through the clsDB passed to the constructor. Nothing is cached, so every property read is
''' a fresh database round trip that reflects the current row. The queries have no WHERE clause, so
''' they rely on config holding a single row. VNCParams differs by joining three columns in SQL, and
''' MstscRedirectionPort reads the RedirectionApps table instead.
''' </summary>
<Microsoft.VisualBasic.ComClass("FD443442-969A-471B-BA36-78D1337D2A25", "DFFDA9D8-2D99-428B-82A9-FE97DA0F7F17", "AE6BB0D5-061C-4234-903D-7794091C07CB")> Public Class clsConfig

#Region "COM GUIDs"
    Public Const ClassId As String = "FD443442-969A-471B-BA36-78D1337D2A25"
    Public Const InterfaceId As String = "DFFDA9D8-2D99-428B-82A9-FE97DA0F7F17"
    Public Const EventsId As String = "AE6BB0D5-061C-4234-903D-7794091C07CB"
#End Region

    ''' <summary>
    ''' Shared by all getters; it is set once in the constructor and never replaced.
    ''' </summary>
    Private m_objDB As clsDB

    ''' <summary>
    ''' Only stores the connection; no query runs until a property is read.
    ''' </summary>
    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    Public ReadOnly Property MajorVersion() As Integer
        Get
            ' Assigning to the property name sets the Get's return value; every getter in this
            ' class uses this pattern.
            MajorVersion = m_objDB.GetValue("select `MajorVersion` from config", "-9999")
        End Get
    End Property

    Public ReadOnly Property MinorVersion() As Integer
        Get
            ' Under Option Strict Off the value from GetValue converts implicitly to Integer, so
            ' the fallback string -9999 becomes the integer -9999; the other Integer properties
            ' behave the same way.
            MinorVersion = m_objDB.GetValue("select `MinorVersion` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property DownloadURL() As String
        Get
            ' String properties return the fallback text -9999 unchanged, so a missing value shows
            ' up as that text rather than Nothing.
            DownloadURL = m_objDB.GetValue("select `DownloadURL` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property RedirHostName() As String
        Get
            RedirHostName = m_objDB.GetValue("select `RedirHostName` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property RedirPort() As Integer
        Get
            RedirPort = m_objDB.GetValue("select `RedirPort` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property RedirPasscode() As Integer
        Get
            ' Read as an Integer like RedirPort; VNCParams below combines both values with
            ' RedirHostName.
            RedirPasscode = m_objDB.GetValue("select `RedirPasscode` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property UpdateName() As String
        Get
            UpdateName = m_objDB.GetValue("select `UpdateName` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property SystemPassword() As String
        Get
            SystemPassword = m_objDB.GetValue("select `SystemPassword` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property OldSystemPassword() As String
        Get
            OldSystemPassword = m_objDB.GetValue("select `OldSystemPassword` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property LTShare() As String
        Get
            LTShare = m_objDB.GetValue("select `LTShare` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property LocalLTShare() As String
        Get
            LocalLTShare = m_objDB.GetValue("select `LocalLTShare` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property License() As String
        Get
            License = m_objDB.GetValue("select `License` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property VerifierData() As String
        Get
            VerifierData = m_objDB.GetValue("select `VerifierData` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property LastUpdate() As Date
        Get
            ' Converted implicitly to Date by Option Strict Off when it is assigned to the
            ' property.
            LastUpdate = m_objDB.GetValue("select `LastUpdate` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property AgentIP() As String
        Get
            AgentIP = m_objDB.GetValue("select `AgentIP` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property DynamicClients() As Integer
        Get
            ' Read as an Integer from the same config row, with the same -9999 fallback as
            ' MajorVersion.
            DynamicClients = m_objDB.GetValue("select `DynamicClients` from config", "-9999")
        End Get
    End Property

    Public ReadOnly Property MailServer() As String
        Get
            MailServer = m_objDB.GetValue("select `MailServer` from config", "-9999")
        End Get
    End Property

    Public ReadOnly Property MailUser() As String
        Get
            MailUser = m_objDB.GetValue("select `MailUser` from config", "-9999")
        End Get
    End Property

    Public ReadOnly Property MailPass() As String
        Get
            MailPass = m_objDB.GetValue("select `MailPass` from config", "-9999")
        End Get
    End Property

    Public ReadOnly Property SubjectFilter() As String
        Get
            SubjectFilter = m_objDB.GetValue("select `SubjectFilter` from config", "-9999")
        End Get
    End Property

    Public ReadOnly Property SupportEmail() As String
        Get
            SupportEmail = m_objDB.GetValue("select `SupportEmail` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property SupportMessage() As String
        Get
            SupportMessage = m_objDB.GetValue("select `SupportMessage` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property SiteName() As String
        Get
            SiteName = m_objDB.GetValue("select `SiteName` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property ClientVersion() As Integer
        Get
            ClientVersion = m_objDB.GetValue("select `ClientVersion` from config", "-9999")
        End Get
    End Property
    Public ReadOnly Property FinishMessage() As String
        Get
            FinishMessage = m_objDB.GetValue("select `FinishMessage` from config", "-9999")
        End Get
    End Property

    Public ReadOnly Property MessageFooter() As String
        Get
            MessageFooter = m_objDB.GetValue("select `MessageFooter` from config", "-9999")
        End Get
    End Property

    Public ReadOnly Property VNCParams() As String
        Get
            ' Builds host:port|passcode in one query; for example, host h, port 5900 and passcode
            ' 1234 give h:5900|1234. CONVERT USING UTF8 returns the concatenation as UTF8 text. In
            ' MySQL, a NULL in any of the three columns makes the whole CONCAT NULL.
            VNCParams = m_objDB.GetValue("SELECT CONVERT(CONCAT(`RedirHostName`, ':', `RedirPort`, '|', `RedirPasscode`) USING UTF8) FROM config", "-9999")
        End Get
    End Property

    Public ReadOnly Property MstscRedirectionPort() As String
        Get
            ' Looks up the RedirectionApps row named MSTSC-Auto. When that row is absent, it
            ' returns 3389, the standard Remote Desktop port, as a string.
            MstscRedirectionPort = m_objDB.GetValue("SELECT PORT FROM RedirectionApps WHERE `Name`='MSTSC-Auto'", "3389")
        End Get
    End Property

End Class
