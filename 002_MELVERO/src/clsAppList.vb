''' <summary>
''' Wraps the application whitelist and blacklist for COM callers: every member forwards to the
''' matching routine in modAppList together with the clsDB it was constructed with, so it shares the
''' connection its owner passes, which in clsAPI is the one opened at login. The two lists have
''' parallel operations: add a value, remove or save by ID, fetch as an ArrayList with a separator,
''' fetch as a DataSet, and count. The separator defaults to the text CHAR(0), handed on unchanged,
''' and both DataSet properties always pass 0 and 0 as their last two arguments. Return values come
''' straight from modAppList.
''' </summary>
<Microsoft.VisualBasic.ComClass("664F207E-4B20-46CB-A97E-0D00162217BE", "A79A66AA-0D37-4BE7-811F-CFB0387D60E3", "83529D32-4465-47BA-9872-67C83921A35C")> _
Public Class clsAppList

#Region "COM GUIDs"
    Public Const ClassId As String = "664F207E-4B20-46CB-A97E-0D00162217BE"
    Public Const InterfaceId As String = "A79A66AA-0D37-4BE7-811F-CFB0387D60E3"
    Public Const EventsId As String = "83529D32-4465-47BA-9872-67C83921A35C"
#End Region

    Private m_objDB As clsDB

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

#Region "WhiteList"
    Public Function WhiteList_Add(ByVal Value As String) As Integer
        Return modAppList.WhiteList_Add(Value, m_objDB)
    End Function

    Public Function WhiteList_Remove(ByVal ID As Integer) As Integer
        Return modAppList.WhiteList_Remove(ID, m_objDB)
    End Function

    Public Function WhiteList_Save(ByVal ID As Integer, ByVal Value As String) As Integer
        Return modAppList.WhiteList_Save(ID, Value, m_objDB)
    End Function

    Public Function WhiteListA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modAppList.WhiteListA(m_objDB, Seperator)
    End Function
#End Region

#Region "BlackList"
    Public Function BlackList_Add(ByVal Value As String) As Integer
        Return modAppList.BlackList_Add(Value, m_objDB)
    End Function

    Public Function BlackList_Remove(ByVal ID As Integer) As Integer
        Return modAppList.BlackList_Remove(ID, m_objDB)
    End Function

    Public Function BlackList_Save(ByVal ID As Integer, ByVal Value As String) As Integer
        Return modAppList.BlackList_Save(ID, Value, m_objDB)
    End Function

    Public Function BlackListA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modAppList.BlackListA(m_objDB, Seperator)
    End Function
#End Region

    Public ReadOnly Property WhiteList_DataSet() As DataSet
        Get
            Return modAppList.WhiteListDS(m_objDB, 0, 0)
        End Get
    End Property
    Public ReadOnly Property BlackList_DataSet() As DataSet
        Get
            Return modAppList.BlackListDS(m_objDB, 0, 0)
        End Get
    End Property
    Public ReadOnly Property WhiteList_Count() As Integer
        Get
            Return modAppList.WhiteList_Count(m_objDB)
        End Get
    End Property
    Public ReadOnly Property BlackList_Count() As Integer
        Get
            Return modAppList.BlackList_Count(m_objDB)
        End Get
    End Property
End Class
