''' <summary>
''' Gives COM callers create, load, save, listing and navigation operations on links, each a
''' one-line forward to modLink with the clsDB handle held since construction. Overloads taking a
''' clsLinkInfo unpack its properties and call the field-based overload, so both paths reach the
''' same modLink routine. LinkInfo hands out a single clsLinkInfo that the constructor creates
''' empty.
''' </summary>
<ComClass(clsLink.ClassId, clsLink.InterfaceId, clsLink.EventsId)> _
Public Class clsLink

#Region " COM GUIDs "

    Public Const ClassId As String = "F8FC5305-F52F-498D-8BBF-B5DE1DA8A87B"
    Public Const InterfaceId As String = "64B6115A-4D5F-420F-A8B4-E6305641F6EE"
    Public Const EventsId As String = "21C268A2-F530-4127-A265-797808351FED"

#End Region

    Private m_objDB As clsDB

    ''' <summary>
    ''' Created once per clsLink; this class never reassigns it or loads data into it.
    ''' </summary>
    Private m_LinkInfo As clsLinkInfo

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
        m_LinkInfo = New clsLinkInfo()
    End Sub

#Region " Create "

    Function Create(ByVal Name As String, _
                                 ByVal URL As String, _
                                 ByVal Category As String) As Integer

        Return modLink.Create(Name, URL, Category, m_objDB)
    End Function

    ''' <summary>
    ''' LinkID on the passed object is not read; only Name, URL and Category are forwarded.
    ''' </summary>
    Function Create(ByVal Link As clsLinkInfo) As Integer
        Return Create(Link.Name, Link.URL, Link.Category)
    End Function

    Function Load_byID(ByVal LinkID As Integer) As clsLinkInfo
        Return modLink.Load_byID(LinkID, m_objDB)
    End Function

    Function Save(ByVal Link As clsLinkInfo) As Integer
        Return Save(Link.LinkID, Link.Name, Link.URL, Link.Category)
    End Function

    Function Save(ByVal LinkID As Integer, ByVal Name As String, ByVal URL As String, ByVal Category As String) As Integer
        Return modLink.Save(LinkID, Name, URL, Category, m_objDB)
    End Function

    ''' <summary>
    ''' The default separator is the seven-character text "CHAR(0)", not a null character, and
    ''' modLink receives it unchanged.
    ''' </summary>
    Public Function getLinksA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modLink.getLinksA(m_objDB, Seperator)
    End Function

    Public Function getLinkDR(ByVal LinkID As Integer) As DataRow
        Return modLink.getLinkDR(LinkID, m_objDB)
    End Function

    Public Function getLinkHT(ByVal LinkID As Integer) As Hashtable
        Return modLink.getLinkHT(LinkID, m_objDB)
    End Function

    Sub SurfTo(ByVal LinkID As Integer)
        modLink.SurfTo(LinkID, m_objDB)
    End Sub

    ''' <summary>
    ''' Unlike the LinkID overload, this one does not pass the database handle.
    ''' </summary>
    Sub SurfTo(ByVal URL As String)
        modLink.SurfTo(URL)
    End Sub

    Public Function getCategoriesA() As ArrayList
        Return modLink.getCategoriesA(m_objDB)
    End Function

#End Region

#Region " Get Links "

    ''' <summary>
    ''' Omitted Count and Start arrive as 0 and are forwarded in that order.
    ''' </summary>
    ReadOnly Property DataSet(Optional ByVal Count As Integer = Nothing, _
                       Optional ByVal Start As Integer = Nothing) As DataSet
        Get
            Return modLink.getLinksDS(m_objDB, Count, Start)
        End Get

    End Property

    ReadOnly Property Count() As Integer
        Get
            Return modLink.Count(m_objDB)
        End Get
    End Property

#End Region

#Region " LinkInfo "

    ReadOnly Property LinkInfo() As clsLinkInfo
        Get
            Return m_LinkInfo
        End Get
    End Property

#End Region

End Class
