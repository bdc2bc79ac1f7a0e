''' <summary>
''' Carries one location's data as plain get/set properties with no validation or side effects:
''' integer identifiers and settings, address and phone strings, comments, and a Last_Date and
''' Last_User pair. clsLocation passes whole instances to modLocation for Create and Save and
''' returns one from Load_byID, so the property set here is what those routines exchange.
''' </summary>
<ComClass(clsLocationInfo.ClassId, clsLocationInfo.InterfaceId, clsLocationInfo.EventsId)> _
Public Class clsLocationInfo

#Region " COM GUIDs "

    Public Const ClassId As String = "1F550604-F45F-46C5-9BFD-420695B5AEDF"
    Public Const InterfaceId As String = "A979B057-E505-454C-91DA-1CDB74C2DFF4"
    Public Const EventsId As String = "F04FEEF6-FFF7-46EC-9580-BB006D8964A8"

#End Region

#Region " Declares "

    ''' <summary>
    ''' Leaves every field at its type default: 0 for Integer fields, Nothing for String fields, and
    ''' the minimum Date value for Last_Date.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stays 0 on a fresh instance until it is assigned.
    ''' </summary>
    Private m_LocationID As Integer
    ''' <summary>
    ''' clsLocation.getClientID and getContactID fetch same-named values by LocationID through
    ''' modLocation, without using this object.
    ''' </summary>
    Private m_ClientID As Integer
    Private m_ContactID As Integer
    Private m_Schedule As Integer
    ''' <summary>
    ''' Data1 and Data2 are stored and returned unchanged; nothing in this class gives them any
    ''' further meaning.
    ''' </summary>
    Private m_Data1 As Integer
    Private m_Data2 As Integer
    Private m_PasswordID As Integer
    ''' <summary>
    ''' Held as an Integer separate from the Router string, and no range check applies here.
    ''' </summary>
    Private m_RouterPort As Integer
    ''' <summary>
    ''' Like every string field, this is Nothing until assigned; the setters accept any value,
    ''' including Nothing and empty strings.
    ''' </summary>
    Private m_Router As String
    Private m_Name As String
    Private m_Address As String
    Private m_City As String
    Private m_State As String
    Private m_Zipcode As String
    Private m_Country As String
    Private m_Phone As String
    Private m_Fax As String
    Private m_Comments As String
    ''' <summary>
    ''' Date is a value type, so an unset Last_Date reads as the minimum Date rather than Nothing.
    ''' </summary>
    Private m_Last_Date As Date
    Private m_Last_User As String

#End Region

#Region " Object "

    ''' <summary>
    ''' Each property below reads and writes only its own backing field, so setting one never
    ''' changes another.
    ''' </summary>
    Public Property LocationID() As Integer
        Get
            Return m_LocationID
        End Get
        Set(ByVal Value As Integer)
            m_LocationID = Value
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

    Public Property ContactID() As Integer
        Get
            Return m_ContactID
        End Get
        Set(ByVal Value As Integer)
            m_ContactID = Value
        End Set
    End Property

    Public Property Schedule() As Integer
        Get
            Return m_Schedule
        End Get
        Set(ByVal Value As Integer)
            m_Schedule = Value
        End Set
    End Property

    Public Property Data1() As Integer
        Get
            Return m_Data1
        End Get
        Set(ByVal Value As Integer)
            m_Data1 = Value
        End Set
    End Property

    Public Property Data2() As Integer
        Get
            Return m_Data2
        End Get
        Set(ByVal Value As Integer)
            m_Data2 = Value
        End Set
    End Property

    Public Property PasswordID() As Integer
        Get
            Return m_PasswordID
        End Get
        Set(ByVal Value As Integer)
            m_PasswordID = Value
        End Set
    End Property

    Public Property RouterPort() As Integer
        Get
            Return m_RouterPort
        End Get
        Set(ByVal Value As Integer)
            m_RouterPort = Value
        End Set
    End Property

    Public Property Router() As String
        Get
            Return m_Router
        End Get
        Set(ByVal Value As String)
            m_Router = Value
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

    Public Property Address() As String
        Get
            Return m_Address
        End Get
        Set(ByVal Value As String)
            m_Address = Value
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

    Public Property Zipcode() As String
        Get
            Return m_Zipcode
        End Get
        Set(ByVal Value As String)
            m_Zipcode = Value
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

    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(ByVal Value As String)
            m_Comments = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any Date value without checking it against Last_User or the current time.
    ''' </summary>
    Public Property Last_Date() As Date
        Get
            Return m_Last_Date
        End Get
        Set(ByVal Value As Date)
            m_Last_Date = Value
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

#End Region

End Class
