''' <summary>
''' Holds one link's LinkID, Name, URL and Category as plain get/set properties with no validation.
''' It is the object form that clsLink's Create and Save overloads unpack.
''' </summary>
<ComClass(clsLinkInfo.ClassId, clsLinkInfo.InterfaceId, clsLinkInfo.EventsId)> _
Public Class clsLinkInfo

#Region " COM GUIDs "

    Public Const ClassId As String = "1BD5A8E0-C29E-407C-8FD9-7CB65077A95C"
    Public Const InterfaceId As String = "415BDE77-7706-406C-93FB-EFD4B45B0129"
    Public Const EventsId As String = "8B38FDB4-7F04-4B2F-9CF9-7F4E1821D05F"

#End Region

#Region " Declares "

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stays 0 until set; clsLink.Save(clsLinkInfo) forwards it as the identifier, while Create
    ''' ignores it.
    ''' </summary>
    Private m_LinkID As Integer
    ''' <summary>
    ''' The string fields stay Nothing until assigned, and the setters accept any value, including
    ''' Nothing.
    ''' </summary>
    Private m_Name As String
    Private m_URL As String
    Private m_Category As String

#End Region

#Region " Object "

    Public Property LinkID() As Integer
        Get
            Return m_LinkID
        End Get
        Set(ByVal Value As Integer)
            m_LinkID = Value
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

    Public Property URL() As String
        Get
            Return m_URL
        End Get
        Set(ByVal Value As String)
            m_URL = Value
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

#End Region

End Class
