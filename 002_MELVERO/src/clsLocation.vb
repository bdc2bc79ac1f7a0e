''' <summary>
''' Gives COM callers location records, plus the computers, network devices, passwords and scheduled
''' commands tied to a location, by forwarding each call to modLocation with the clsDB handle from
''' construction. Create and Save pass the whole clsLocationInfo through rather than unpacking its
''' fields. Lookups come in three shapes: ArrayList methods ending in A, DataSet methods ending in
''' DS, and single values or rows fetched by LocationID. LocationInfo returns one empty
''' clsLocationInfo made in the constructor.
''' </summary>
<ComClass(clsLocation.ClassId, clsLocation.InterfaceId, clsLocation.EventsId)> _
Public Class clsLocation

#Region " COM GUIDs "

    Public Const ClassId As String = "5AC55DA8-0347-4923-90D0-CF2792F16D1D"
    Public Const InterfaceId As String = "083CE472-2C6B-4E45-83D5-A0EB86BC22E3"
    Public Const EventsId As String = "EFF5D8C8-3B20-4EEC-AA6E-996A524F96B8"

#End Region

    ''' <summary>
    ''' Every modLocation call in this class receives this handle, so whatever was passed to New,
    ''' including Nothing, reaches all of them.
    ''' </summary>
    Private m_objDB As clsDB

    ''' <summary>
    ''' Created once here and handed out unchanged by LocationInfo; nothing in this class loads data
    ''' into it.
    ''' </summary>
    Private m_LocationInfo As clsLocationInfo

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
        m_LocationInfo = New clsLocationInfo()
    End Sub

#Region " Create "

    ' Create a New Location using a Location Object
    Function Create(ByVal Location As clsLocationInfo) As Integer
        Return modLocation.Create(Location, m_objDB)
    End Function

    ' Load a Location from the DB
    Function Load_byID(ByVal ID As Integer) As clsLocationInfo
        ' The wrapper's name differs from its callee: it forwards to modLocation.Load.
        Return modLocation.Load(ID, m_objDB)
    End Function

    ' Save an updated Location object
    Function Save(ByVal Location As clsLocationInfo) As Integer
        Return modLocation.Save(Location, m_objDB)
    End Function

    ' Return an ArrayList of LocationIDs
    Public Function getLocationsA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modLocation.getLocationsA(m_objDB, Seperator)
    End Function

    Public Function getLocationDR(ByVal LocationID As Integer) As DataRow
        Return modLocation.getLocationDR(LocationID, m_objDB)
    End Function

#End Region

#Region " Location to Client "

    Function getClientID(ByVal LocationID As Integer) As Integer
        Return modLocation.getClientID(LocationID, m_objDB)
    End Function

#End Region

#Region " Location to Contact "

    Function getContactID(ByVal LocationID As Integer) As Integer
        Return modLocation.getContactID(LocationID, m_objDB)
    End Function

#End Region

#Region " Location to Computer "

    ' Return an ArrayList of Location's ComputerIDs
    Public Function getComputersA(ByVal LocationID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' LocationID goes first, and the database handle sits between it and the separator in the
        ' forwarded call.
        Return modLocation.getComputersA(LocationID, m_objDB, Seperator)
    End Function

    ' Return a dataset of Location Computers
    Public Function getComputersDS(ByVal LocationID As Integer, _
                       Optional ByVal Count As Integer = Nothing, _
                       Optional ByVal Start As Integer = Nothing) As DataSet
        ' Omitted Count and Start arrive as 0 and are passed in that order after the handle.
        Return modLocation.getComputersDS(LocationID, m_objDB, Count, Start)
    End Function

#End Region

#Region " Location to Name "

    Public Function getName(ByVal LocationID As Integer) As String
        Return modLocation.getName(LocationID, m_objDB)
    End Function

#End Region

#Region " Location to NetworkDevice "

    ' Return an ArrayList of Location's NetworkDevices
    Public Function getNetworkDevicesA(ByVal LocationID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modLocation.getNetworkDevicesA(LocationID, m_objDB, Seperator)
    End Function

    ' Return a dataset of Location NetworkDevices
    Public Function getNetworkDevicesDS(ByVal LocationID As Integer, _
                       Optional ByVal Count As Integer = Nothing, _
                       Optional ByVal Start As Integer = Nothing) As DataSet
        Return modLocation.getNetworkDevicesDS(LocationID, m_objDB, Count, Start)
    End Function

#End Region

#Region " Get Location to Passwords "

    ' Return an ArrayList of Location's PasswordIDs
    Public Function getPasswordsA(ByVal LocationID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modLocation.getPasswordsA(LocationID, m_objDB, Seperator)
    End Function

    ''' <summary>
    ''' Takes no Count or Start, so unlike the other DS methods here it offers no paging arguments.
    ''' </summary>
    Public Function getPasswordsDS(ByVal LocationID As Integer) As DataSet
        Return modLocation.getPasswordsDS(LocationID, m_objDB)
    End Function

#End Region

#Region "Location to ScheduledCommand"

    ''' <summary>
    ''' Takes no separator, unlike the other ArrayList lookups in this class.
    ''' </summary>
    Public Function getScheduledCommandsA(ByVal LocationID As Integer) As ArrayList
        Return modLocation.getScheduledCommandsA(LocationID, m_objDB)
    End Function

    Public Function getScheduledCommandsDS(ByVal LocationID As Integer, _
                            Optional ByVal Count As Integer = Nothing, _
                            Optional ByVal Start As Integer = Nothing) As DataSet
        Return modLocation.getScheduledCommandsDS(LocationID, m_objDB, Count, Start)
    End Function

#End Region

#Region " Get "

    ' Return a DataSet of Locations
    ReadOnly Property DataSet(Optional ByVal Count As Integer = Nothing, _
                              Optional ByVal Start As Integer = Nothing) As DataSet
        Get
            ' Omitted paging arguments reach getLocationsDS as 0.
            Return modLocation.getLocationsDS(m_objDB, Count, Start)
        End Get
    End Property

    ReadOnly Property Count() As Integer
        Get
            Return modLocation.Count(m_objDB)
        End Get
    End Property

#End Region

#Region " LocationInfo "

    ReadOnly Property LocationInfo() As clsLocationInfo
        Get
            Return m_LocationInfo
        End Get
    End Property

#End Region

#Region "Extra data"

    Public Function getExtraDataDS(ByVal LocationId As Integer) As DataSet
        ' The wrapper's name differs from its callee: it forwards to
        ' modLocation.getLocationExtraData.
        Return modLocation.getLocationExtraData(LocationId, m_objDB)
    End Function

#End Region

End Class
