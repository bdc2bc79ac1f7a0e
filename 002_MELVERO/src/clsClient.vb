' Wraps one clsDB handle and forwards the client queries and updates to modClient, so each of
' these members is a one-line pass-through that adds the stored handle to the caller's arguments.
' Single clients are created, loaded and saved as clsClientInfo records. Related lists come back
' either as an ArrayList built with a separator string or as a DataSet page sized by Count and
' Start. The handle is set once in New and shared by all later calls, so the object must be built
' with the database it should use. The only other state is an empty clsClientInfo exposed through
' ClientInfo.
Imports System.Collections

''' <summary>
''' ComClass exposes the public members to COM under the three GUID constants declared below; the
''' attribute reads those constants, so renaming them means changing this line too.
''' </summary>
<ComClass(clsClient.ClassId, clsClient.InterfaceId, clsClient.EventsId)> _
Public Class clsClient
    '
    'These GUIDs provide the COM identity for this class 
    'and its COM interfaces. If you change them, existing 
    'clients will no longer be able to access the class.
    '
#Region "COM GUIDs"
    Public Const ClassId As String = "E54ADD29-72F3-4B72-A4F3-CE44C0D4B098"
    Public Const InterfaceId As String = "082EAFF4-104A-4594-9F28-4F2C797EB520"
    Public Const EventsId As String = "DF3E5F9B-837A-411D-96DD-5D722B6AB04B"
#End Region

    ''' <summary>
    ''' Database handle given to New; every forwarding call passes this same object, so a Nothing
    ''' stored here reaches modClient unchanged.
    ''' </summary>
    Private m_objDB As clsDB
    ''' <summary>
    ''' Set to a new, empty clsClientInfo in New and only read afterwards through ClientInfo; no
    ''' member of this class loads data into it.
    ''' </summary>
    Private m_ClientInfo As clsClientInfo

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
        m_ClientInfo = New clsClientInfo
    End Sub

    Public Function Create(ByVal Client As clsClientInfo) As Integer
        Return modClient.Create(Client, m_objDB)
    End Function

    Public Function Load_byID(ByVal ClientID As Integer) As clsClientInfo
        ' All three Load_by methods feed one modClient.Load entry point: the key travels as a
        ' string and Loadby names which kind of key it is, so Load_byID(42) sends "42" with
        ' Loadby.ID.
        Return modClient.Load(ClientID.ToString, modClient.Loadby.ID, m_objDB)
    End Function

    Public Function Load_byExternalID(ByVal ExternalID As Integer) As clsClientInfo
        ' ExternalID is an Integer too, so it is turned into text the same way before the lookup.
        Return modClient.Load(ExternalID.ToString, modClient.Loadby.ExternalID, m_objDB)
    End Function

    Public Function Load_byGUID(ByVal GUID As String) As clsClientInfo
        ' The GUID string goes on exactly as given, with no conversion or format check in this
        ' class.
        Return modClient.Load(GUID, modClient.Loadby.GUID, m_objDB)
    End Function

    Public Function Save(ByVal Client As clsClientInfo) As Integer
        Return modClient.Save(Client, m_objDB)
    End Function

    ''' <summary>
    ''' The default separator is the seven-character text "CHAR(0)", not the null character that
    ''' clsCommand gets from Chr(0); whatever string the caller gives is handed to modClient
    ''' unchanged.
    ''' </summary>
    Public Function getClientsA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getClientsA(m_objDB, Seperator)
    End Function

    Public Function getClientDR(ByVal ClientID As Integer) As DataRow
        Return modClient.getClientDR(ClientID, m_objDB)
    End Function


    ''' <summary>
    ''' Overloads are chosen by argument type: an Integer goes to the external-ID lookup, while a
    ''' String picks the GUID overload below.
    ''' </summary>
    Public Function getClientID(ByVal ExternalID As Integer) As Integer
        Return modClient.getClientID(ExternalID, m_objDB)

    End Function

    Public Function getClientID(ByVal GUID As String) As Integer
        Return modClient.getClientID(GUID, m_objDB)
    End Function

    Public Function getAgentsA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getAgentsA(ClientID, m_objDB, Seperator)
    End Function

    ''' <summary>
    ''' Count and Start default to 0 and reach modClient as they are; in the ClientID-based calls
    ''' the handle sits second, after ClientID.
    ''' </summary>
    Public Function getAgentsDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getAgentsDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getClientsByLettersDS() As DataSet
        Return modClient.getClientsByLettersDS(m_objDB)
    End Function

    Public Function getAlertsA(ByVal ClientID As Integer) As ArrayList
        Return modClient.getAlertsA(ClientID, m_objDB)
    End Function

    Public Function addPassword(ByVal ClientID As Integer, ByVal LocationID As Integer, ByVal sTitle As String, ByVal sUserName As String, ByVal sURL As String, ByVal sPassword As String, ByVal sNotes As String) As Integer
        ' Unlike the ClientID-based lookups, the handle goes first in modClient's argument list
        ' here; the Integer result is returned exactly as modClient gives it.
        Return modClient.addPassword(m_objDB, ClientID, LocationID, sTitle, sUserName, sURL, sPassword, sNotes)
    End Function

    Public Function addProductKey(ByVal ClientID As Integer, ByVal sProductName As String, ByVal sSerial As String, ByVal sProductKey As String, ByVal dExpireDate As Date, ByVal sNotes As String) As Integer
        ' dExpireDate is a value type and not optional, so a caller with no expiry still has to
        ' pass some Date.
        Return modClient.addProductKey(m_objDB, ClientID, sProductName, sSerial, sProductKey, dExpireDate, sNotes)
    End Function


    Public Function getAlertsDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getAlertsDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getComputersA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getComputersA(ClientID, m_objDB, Seperator)
    End Function

    ''' <summary>
    ''' Every filter is optional: ClientID and ComputerID default to 0 and SearchName to an empty
    ''' string. They follow the handle in the call, so the argument order differs from
    ''' getComputersA.
    ''' </summary>
    Public Function getComputersDS(Optional ByVal ClientID As Integer = 0, Optional ByVal SearchName As String = "", Optional ByVal ComputerID As Integer = 0, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getComputersDS(m_objDB, ClientID, SearchName, ComputerID, Count, Start)
    End Function

    Public Function getContactsA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getContactsA(ClientID, m_objDB, Seperator)
    End Function

    Public Function getPasswordsSearchDS(Optional ByVal ClientID As Integer = 0, Optional ByVal SearchName As String = "", Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        ' Same handle-first order as getComputersDS; ClientID 0 and an empty SearchName are passed
        ' on as they are.
        Return modClient.getPasswordsSearchDS(m_objDB, ClientID, SearchName, Count, Start)
    End Function

    Public Function getContactsDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getContactsDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getDocumentsA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getDocumentsA(ClientID, m_objDB, Seperator)
    End Function

    Public Function getDocumentsDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getDocumentsDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getLocationsA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getLocationsA(ClientID, m_objDB, Seperator)
    End Function

    Public Function getLocationsDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getLocationsDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getName(ByVal ClientID As Integer) As String
        Return modClient.getName(ClientID, m_objDB)
    End Function

    Public Function getPasswordsA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getPasswordsA(ClientID, m_objDB, Seperator)
    End Function

    ''' <summary>
    ''' Unlike the other DS methods here, this one has no Count or Start, so no paging values reach
    ''' modClient.
    ''' </summary>
    Public Function getPasswordsDS(ByVal ClientID As Integer) As DataSet
        Return modClient.getPasswordsDS(ClientID, m_objDB)
    End Function

    Public Function getProductKeysA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getProductKeysA(ClientID, m_objDB, Seperator)
    End Function

    Public Function getProductKeysDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getProductKeysDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getProjectsA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getProjectsA(ClientID, m_objDB, Seperator)
    End Function

    Public Function getProjectsDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getProjectsDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getTicketsA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getTicketsA(ClientID, m_objDB, Seperator)
    End Function

    Public Function getTicketsDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getTicketsDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getTimeSlipsA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getTimeSlipsA(ClientID, m_objDB, Seperator)
    End Function

    Public Function getTimeSlipsDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getTimeSlipsDS(ClientID, m_objDB, Count, Start)
    End Function

    Public Function getUsersA(ByVal ClientID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modClient.getUsersA(ClientID, m_objDB, Seperator)
    End Function

    Public Function getUsersDS(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modClient.getUsersDS(ClientID, m_objDB, Count, Start)
    End Function

    Public ReadOnly Property DataSet(Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0, Optional ByVal Enabled As Integer = 1, Optional ByVal OrderBy As String = "") As DataSet
        Get
            ' Each read runs the query again through getClientsDS and nothing is cached. Enabled
            ' defaults to 1 and OrderBy to an empty string.
            Return modClient.getClientsDS(m_objDB, Count, Start, Enabled, OrderBy)
        End Get
    End Property

    ''' <summary>
    ''' The brackets mark Count as a plain identifier; callers read it as .Count like any other
    ''' property.
    ''' </summary>
    Public ReadOnly Property [Count]() As Integer
        Get
            ' Queried afresh on every access, so two reads can differ if rows change in between.
            Return modClient.Count(m_objDB)
        End Get
    End Property

    Public ReadOnly Property ClientInfo() As clsClientInfo
        Get
            ' Returns the same instance on every call, so changes made through it stay on this
            ' clsClient object.
            Return m_ClientInfo
        End Get
    End Property

    Public Function getExtraDataDS(ByVal ClientID As Integer) As DataSet
        ' The public name differs from the modClient routine it calls, getClientExtraData.
        Return modClient.getClientExtraData(ClientID, m_objDB)
    End Function

    ''' <summary>
    ''' Pages count from 1: PageSize rows are skipped for each page before PageNum. Nothing for an
    ''' Integer is 0, so with both omitted every device is returned.
    ''' </summary>
    Public Function getMobileDevices(ByVal ClientID As Integer, Optional ByVal PageNum As Integer = Nothing, Optional ByVal PageSize As Integer = Nothing) As DataSet
        ' Worked example: PageNum 3 with PageSize 20 gives Count 20 and Start (3-1)*20 = 40. If
        ' PageSize is 20 but PageNum is omitted, Start becomes (0-1)*20 = -20.
        Return modClient.getMobileDevices(ClientID, m_objDB, PageSize, (PageNum - 1) * PageSize)
    End Function

    Public Function getMobileDevicesDS(Optional ByVal ClientID As Integer = 0, Optional ByVal SearchName As String = "", Optional ByVal MobileID As Integer = 0, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        ' Handle-first order again; ClientID and MobileID default to 0 and SearchName to an empty
        ' string.
        Return modClient.getMobileDevicesDS(m_objDB, ClientID, SearchName, MobileID, Count, Start)
    End Function

    Public Function getMobileConfigClasses() As DataSet
        Return modClient.getMobileConfigClasses(m_objDB)
    End Function

    ''' <summary>
    ''' MobileID is ByRef, but modClient takes it by value, so the caller's variable is never
    ''' changed.
    ''' </summary>
    Public Function getiOSDeviceProfiles(ByRef MobileID As Integer) As DataSet
        Return modClient.getiOSDeviceProfiles(m_objDB, MobileID)
    End Function

    ''' <summary>
    ''' MobileID is declared ByRef here as well, while OsType is passed through as given.
    ''' </summary>
    Public Function getMobileDeviceApps(ByRef MobileID As Integer, ByVal OsType As Integer) As DataSet
        Return modClient.getMobileDeviceApps(m_objDB, MobileID, OsType)
    End Function

End Class
