''' <summary>
''' Holds one client record as plain fields behind read/write properties; clsClient carries it into
''' Create and Save and gets it back from the Load_by methods. No property checks or converts its
''' value, and nothing links one field to another, so a record can be half-filled. Unset strings are
''' Nothing, numbers are 0 and Last_Date is Date.MinValue. The ComClass attribute publishes the
''' class to COM under the GUID constants below.
''' </summary>
<ComClass(clsClientInfo.ClassId, clsClientInfo.InterfaceId, clsClientInfo.EventsId)> _
Public Class clsClientInfo
    '
    'These GUIDs provide the COM identity for this class 
    'and its COM interfaces. If you change them, existing 
    'clients will no longer be able to access the class.
    '
#Region "COM GUIDs"
    Public Const ClassId As String = "E25C1819-9C6D-4359-9337-E0074F5A3C0C"
    Public Const InterfaceId As String = "B0796577-4C5C-4FB8-8516-5F3642C2698A"
    Public Const EventsId As String = "27B3E9A9-28C7-4570-98D8-7D26A68917B5"
#End Region

    ''' <summary>
    ''' Integer keys default to 0, so a fresh record carries ClientID and ExternalID of 0 until they
    ''' are assigned.
    ''' </summary>
    Private m_ClientID As Integer
    Private m_ExternalID As Integer
    ''' <summary>
    ''' A bare Integer: no bit meanings are defined or checked in this class.
    ''' </summary>
    Private m_Flags As Integer
    ''' <summary>
    ''' Stored with no range check, so a negative value is kept as given.
    ''' </summary>
    Private m_SupportMins As Integer
    ''' <summary>
    ''' Kept as a String, matching clsClient.Load_byGUID and getClientID(String), so no Guid parsing
    ''' happens here.
    ''' </summary>
    Private m_GUID As String
    Private m_Name As String
    Private m_FirstName As String
    Private m_LastName As String
    Private m_Company As String
    Private m_Address1 As String
    Private m_Address2 As String
    Private m_City As String
    Private m_State As String
    Private m_Country As String
    Private m_Zipcode As String
    Private m_Phone As String
    Private m_Fax As String
    Private m_Comment As String
    Private m_Last_User As String
    ''' <summary>
    ''' Date is a value type, so Last_Date is never Nothing; an unset record reports Date.MinValue.
    ''' </summary>
    Private m_Last_Date As Date


    ''' <summary>
    ''' A public parameterless constructor lets COM clients create the object; it leaves every field
    ''' at its default.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property ClientID() As Integer
        Get
            Return m_ClientID
        End Get
        Set(ByVal Value As Integer)
            ' The setter assigns without validation, and every property below follows the same
            ' pattern.
            m_ClientID = Value
        End Set
    End Property

    Public Property ExternalID() As Integer
        Get
            Return m_ExternalID
        End Get
        Set(ByVal Value As Integer)
            m_ExternalID = Value
        End Set
    End Property

    Public Property Flags() As Integer
        Get
            Return m_Flags
        End Get
        Set(ByVal Value As Integer)
            m_Flags = Value
        End Set
    End Property

    Public Property SupportMins() As Integer
        Get
            Return m_SupportMins
        End Get
        Set(ByVal Value As Integer)
            m_SupportMins = Value
        End Set
    End Property

    ''' <summary>
    ''' The brackets mark GUID as a plain identifier, so callers use it as .GUID.
    ''' </summary>
    Public Property [GUID]() As String
        Get
            Return m_GUID
        End Get
        Set(ByVal Value As String)
            m_GUID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return m_FirstName
        End Get
        Set(ByVal Value As String)
            m_FirstName = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return m_LastName
        End Get
        Set(ByVal Value As String)
            m_LastName = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return m_Company
        End Get
        Set(ByVal Value As String)
            m_Company = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return m_Address1
        End Get
        Set(ByVal Value As String)
            m_Address1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return m_Address2
        End Get
        Set(ByVal Value As String)
            m_Address2 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return m_City
        End Get
        Set(ByVal Value As String)
            m_City = Value
        End Set
    End Property

    Public Property State() As String
        Get
            Return m_State
        End Get
        Set(ByVal Value As String)
            m_State = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return m_Country
        End Get
        Set(ByVal Value As String)
            m_Country = Value
        End Set
    End Property

    Public Property Zipcode() As String
        Get
            Return m_Zipcode
        End Get
        Set(ByVal Value As String)
            m_Zipcode = Value
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return m_Phone
        End Get
        Set(ByVal Value As String)
            m_Phone = Value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return m_Fax
        End Get
        Set(ByVal Value As String)
            m_Fax = Value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return m_Comment
        End Get
        Set(ByVal Value As String)
            m_Comment = Value
        End Set
    End Property

    Public Property Last_User() As String
        Get
            Return m_Last_User
        End Get
        Set(ByVal Value As String)
            m_Last_User = Value
        End Set
    End Property

    Public Property Last_Date() As Date
        Get
            Return m_Last_Date
        End Get
        Set(ByVal Value As Date)
            m_Last_Date = Value
        End Set
    End Property

End Class
