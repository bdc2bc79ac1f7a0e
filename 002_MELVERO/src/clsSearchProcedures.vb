''' <summary>
''' Gives COM clients simple text searches over clients, contacts, computers, locations, network
''' devices, passwords, product keys and tickets. Every method passes SearchText, the stored clsDB
''' and the paging values to the matching modSearchProcedures routine. Each returns that routine's
''' DataSet unchanged, so all search logic and paging rules live in the module.
''' </summary>
<ComClass(clsSearchProcedures.ClassId, clsSearchProcedures.InterfaceId, clsSearchProcedures.EventsId)> _
Public Class clsSearchProcedures

    ''' <summary>
    ''' These are the COM identities for this class; keep them fixed once clients are registered.
    ''' </summary>
    Public Const ClassId As String = "AC867348-C937-43D9-9DD3-0C06D82C1EFA"
    Public Const InterfaceId As String = "5A6C0791-E476-46E2-A568-BEE68C9D29B6"
    Public Const EventsId As String = "42DF914C-50BE-4F34-9828-CCF1EAA92586"

    Private m_objDB As clsDB

    ''' <summary>
    ''' The clsDB stored here is handed to every search call made through this instance.
    ''' </summary>
    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    ''' <summary>
    ''' Page and PageSize default to Nothing, which for Integer is 0. An omitted value is therefore
    ''' indistinguishable from an explicit 0 when it reaches modSearchProcedures, and the same holds
    ''' for every search below.
    ''' </summary>
    Public Function ClientSimpleSearch(ByVal SearchText As String, Optional ByVal Page As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        Return modSearchProcedures.ClientSimpleSearch(SearchText, m_objDB, Page, PageSize)
    End Function

    Public Function ContactSimpleSearch(ByVal SearchText As String, Optional ByVal Page As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        Return modSearchProcedures.ContactSimpleSearch(SearchText, m_objDB, Page, PageSize)
    End Function

    Public Function ComputerSimpleSearch(ByVal SearchText As String, Optional ByVal Page As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        Return modSearchProcedures.ComputerSimpleSearch(SearchText, m_objDB, Page, PageSize)
    End Function

    Public Function LocationSimpleSearch(ByVal SearchText As String, Optional ByVal Page As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        Return modSearchProcedures.LocationSimpleSearch(SearchText, m_objDB, Page, PageSize)
    End Function

    Public Function NetworkDevicesimpleSearch(ByVal SearchText As String, Optional ByVal Page As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        Return modSearchProcedures.NetworkDeviceSimpleSearch(SearchText, m_objDB, Page, PageSize)
    End Function

    Public Function PasswordSimpleSearch(ByVal SearchText As String, Optional ByVal Page As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        Return modSearchProcedures.PasswordSimpleSearch(SearchText, m_objDB, Page, PageSize)
    End Function

    Public Function ProductkeySimpleSearch(ByVal SearchText As String, Optional ByVal Page As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        Return modSearchProcedures.ProductkeySimpleSearch(SearchText, m_objDB, Page, PageSize)
    End Function

    Public Function TicketSimpleSearch(ByVal SearchText As String, Optional ByVal Page As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        Return modSearchProcedures.TicketSimpleSearch(SearchText, m_objDB, Page, PageSize)
    End Function
End Class
