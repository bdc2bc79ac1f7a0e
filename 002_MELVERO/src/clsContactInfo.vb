' Holds the data of one location contact row in memory, with one private field per column and a
' matching public read/write property, for use from both .NET and COM callers. No property
' validates, trims or converts its value, and no property depends on another or on any call order.
Option Strict On
Option Explicit On

''' <summary>
''' ComClass registers the class for COM with the three identifiers declared below, so COM clients
''' see every public property through a generated class interface.
''' </summary>
<ComClass(clsContactInfo.ClassId, clsContactInfo.InterfaceId, clsContactInfo.EventsId)> _
Public Class clsContactInfo
	
	''' <summary>
	''' COM clients bind by these identifiers, so changing any of them makes existing registrations
	''' and compiled clients fail to find the class or its interface.
	''' </summary>
	Public Const ClassId As String = "B1DFE0F7-E8C9-4113-8F89-C5F721DB263A"
	Public Const InterfaceId As String = "72A334A8-AEFC-4D62-B5E2-2D9394C77A4E"
	Public Const EventsId As String = "D9BE6FB8-5692-4F71-8051-19F1E9062B29"
	
	''' <summary>
	''' Until a setter runs, the Integer fields read 0, the String fields read Nothing and the
	''' DateTime field reads DateTime.MinValue, so callers cannot tell an unset ID from a stored 0.
	''' </summary>
	Private m_ContactID As Integer ' tblLocation_Contact.ContactID
	Private m_LocationID As Integer ' tblLocation_Contact.LocationID
	Private m_ClientID As Integer ' tblLocation_Contact.ClientID
	Private m_ExternalID As Integer ' tblLocation_Contact.ExternalID
	Private m_GUID As String ' tblLocation_Contact.GUID
	Private m_FirstName As String ' tblLocation_Contact.FirstName
	Private m_LastName As String ' tblLocation_Contact.LastName
	Private m_Address1 As String ' tblLocation_Contact.Address1
	Private m_Address2 As String ' tblLocation_Contact.Address2
	Private m_City As String ' tblLocation_Contact.City
	Private m_State As String ' tblLocation_Contact.State
	Private m_Zipcode As String ' tblLocation_Contact.Zipcode
	Private m_Phone As String ' tblLocation_Contact.Phone
	Private m_Cell As String ' tblLocation_Contact.Cell
	Private m_Fax As String ' tblLocation_Contact.Fax
	Private m_Pager As String ' tblLocation_Contact.Pager
	Private m_Email As String ' tblLocation_Contact.Email
	Private m_MSN As String ' tblLocation_Contact.MSN
	Private m_AIM As String ' tblLocation_Contact.AIM
	Private m_ICQ As String ' tblLocation_Contact.ICQ
	Private m_NetBiosName As String ' tblLocation_Contact.NetBiosName
	''' <summary>
	''' This is kept as a plain DateTime with no time zone handling; whatever Kind the caller passes
	''' is stored unchanged.
	''' </summary>
	Private m_Last_Date As DateTime ' tblLocation_Contact.Last_Date
	Private m_Last_User As String ' tblLocation_Contact.Last_User
	
	''' <summary>
	''' COM activation needs a public parameterless constructor, so this must stay even though it
	''' only calls the base constructor.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub
	
	Public Property ContactID() As Integer
		Get
			Return m_ContactID
		End Get
		Set(ByVal value As Integer)
			' The setter names its parameter value but assigns Value; Visual Basic ignores case,
			' so this is the same parameter, and zero or negative IDs are accepted.
			m_ContactID = Value
		End Set
	End Property
	
	Public Property LocationID() As Integer
		Get
			Return m_LocationID
		End Get
		Set(ByVal value As Integer)
			m_LocationID = Value
		End Set
	End Property
	
	Public Property ClientID() As Integer
		Get
			Return m_ClientID
		End Get
		Set(ByVal value As Integer)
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
	
	Public Property GUID() As String
		Get
			Return m_GUID
		End Get
		Set(ByVal value As String)
			' The identifier is stored as free text and never parsed, so a malformed or empty
			' string is kept as given.
			m_GUID = Value
		End Set
	End Property
	
	Public Property FirstName() As String
		Get
			Return m_FirstName
		End Get
		Set(ByVal value As String)
			m_FirstName = Value
		End Set
	End Property
	
	Public Property LastName() As String
		Get
			Return m_LastName
		End Get
		Set(ByVal value As String)
			m_LastName = Value
		End Set
	End Property
	
	Public Property Address1() As String
		Get
			Return m_Address1
		End Get
		Set(ByVal value As String)
			m_Address1 = Value
		End Set
	End Property
	
	Public Property Address2() As String
		Get
			Return m_Address2
		End Get
		Set(ByVal value As String)
			m_Address2 = Value
		End Set
	End Property
	
	Public Property City() As String
		Get
			Return m_City
		End Get
		Set(ByVal value As String)
			m_City = Value
		End Set
	End Property
	
	Public Property State() As String
		Get
			Return m_State
		End Get
		Set(ByVal value As String)
			m_State = Value
		End Set
	End Property
	
	Public Property Zipcode() As String
		Get
			Return m_Zipcode
		End Get
		Set(ByVal value As String)
			m_Zipcode = Value
		End Set
	End Property
	
	Public Property Phone() As String
		Get
			Return m_Phone
		End Get
		Set(ByVal value As String)
			m_Phone = Value
		End Set
	End Property
	
	Public Property Cell() As String
		Get
			Return m_Cell
		End Get
		Set(ByVal value As String)
			m_Cell = Value
		End Set
	End Property
	
	Public Property Fax() As String
		Get
			Return m_Fax
		End Get
		Set(ByVal value As String)
			m_Fax = Value
		End Set
	End Property
	
	Public Property Pager() As String
		Get
			Return m_Pager
		End Get
		Set(ByVal Value As String)
			m_Pager = Value
		End Set
	End Property
	
	Public Property Email() As String
		Get
			Return m_Email
		End Get
		Set(ByVal value As String)
			' Email, like the other text properties, is stored exactly as passed, including
			' Nothing, so readers must handle a missing value themselves.
			m_Email = Value
		End Set
	End Property
	
	Public Property MSN() As String
		Get
			Return m_MSN
		End Get
		Set(ByVal Value As String)
			m_MSN = Value
		End Set
	End Property
	
	Public Property AIM() As String
		Get
			Return m_AIM
		End Get
		Set(ByVal Value As String)
			m_AIM = Value
		End Set
	End Property
	
	Public Property ICQ() As String
		Get
			Return m_ICQ
		End Get
		Set(ByVal Value As String)
			m_ICQ = Value
		End Set
	End Property
	
	Public Property NetBiosName() As String
		Get
			Return m_NetBiosName
		End Get
		Set(ByVal Value As String)
			m_NetBiosName = Value
		End Set
	End Property
	
	Public Property Last_Date() As DateTime
		Get
			Return m_Last_Date
		End Get
		Set(ByVal Value As DateTime)
			' The timestamp is not set automatically on any change; callers must assign it along
			' with Last_User when recording who last edited the contact.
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
	
End Class
