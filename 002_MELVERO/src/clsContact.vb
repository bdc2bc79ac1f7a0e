Option Strict On
Option Explicit On

Imports System.Data.OleDb
Imports System.Math
Imports System
Imports System.Collections

''' <summary>
''' Wraps modContact for COM callers and passes the clsDB given to the constructor into every call.
''' Contacts are created, loaded and saved as clsContactInfo objects. The remaining members look up
''' a contact's IDs, name and count, and the monitors, computers, locations and network devices tied
''' to a contact, each as an ArrayList or a DataSet. The class keeps no contact state beyond one
''' clsContactInfo built at construction and exposed through ContactInfo.
''' </summary>
<Microsoft.VisualBasic.ComClass("C5A52570-70DA-47EE-B668-CE8A11DBD65B", "82D49F03-0030-46D2-860B-39078DE5BDF3", "DDCF8A16-3B7B-4C65-BEBE-96271AE6BCDD")> Public Class clsContact

#Region "COM GUIDs"
    Public Const ClassId As String = "C5A52570-70DA-47EE-B668-CE8A11DBD65B"
    Public Const InterfaceId As String = "82D49F03-0030-46D2-860B-39078DE5BDF3"
    Public Const EventsId As String = "DDCF8A16-3B7B-4C65-BEBE-96271AE6BCDD"
#End Region

    ''' <summary>
    ''' Shared by every call; it is set only in the constructor.
    ''' </summary>
    Private m_objDB As clsDB
    Private m_ContactInfo As clsContactInfo
    Public Sub New(ByVal db As clsDB)
        m_objDB = db
        ' Each instance gets its own clsContactInfo, exposed through ContactInfo; no other member
        ' in this class reads or changes it.
        m_ContactInfo = New clsContactInfo
    End Sub

    '===========================
    'CONTACT INFO
    '===========================
    Public Function Create(ByVal Contact As clsContactInfo) As Integer
        Return modContact.Create(Contact, m_objDB)
    End Function
    Public Function Load_byID(ByVal ID As Integer) As clsContactInfo
        ' All three loaders go through one modContact.Load call. Each turns its key into a string
        ' and names the key's kind with a Loadby value. Option Strict On requires the explicit
        ' ToString here.
        Return modContact.Load(ID.ToString, modContact.Loadby.ID, m_objDB)
    End Function
    Public Function Load_byExternalID(ByVal ExternalID As Integer) As clsContactInfo
        ' ExternalID is typed Integer, so a non-numeric external key cannot be passed through this
        ' method.
        Return modContact.Load(ExternalID.ToString, modContact.Loadby.ExternalID, m_objDB)
    End Function
    Public Function Load_byGUID(ByVal GUID As String) As clsContactInfo
        Return modContact.Load(GUID, modContact.Loadby.GUID, m_objDB)
    End Function
    Public Function Save(ByVal Contact As clsContactInfo) As Integer
        Return modContact.Save(Contact, m_objDB)
    End Function

    '===========================
    'RETREIVE DATAROW/ARRAY/SET
    '===========================
    Public Function getContactsA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' Seperator defaults to the text CHAR(0), the same default clsComputer.getComputersA
        ' splices into SQL, and is passed on unchanged.
        Return modContact.getContactsA(m_objDB, Seperator)
    End Function
    Public ReadOnly Property DataSet(Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Get
            ' Count and Start default to 0 and are handed to modContact as given, as in the
            ' per-contact DataSet methods below.
            Return modContact.getContactsDS(m_objDB, Count, Start)
        End Get
    End Property
    Public Function getContactDR(ByVal ContactID As Integer) As DataRow
        Return modContact.getContactDR(ContactID, m_objDB)
    End Function
    ''' <summary>
    ''' The two overloads choose the lookup by argument type: an Integer is treated as an ExternalID
    ''' and a String as a GUID.
    ''' </summary>
    Public Function getContactID(ByVal ExternalID As Integer) As Integer
        Return modContact.getContactID(ExternalID, m_objDB)
    End Function
    Public Function getContactID(ByVal GUID As String) As Integer
        Return modContact.getContactID(GUID, m_objDB)
    End Function
    Public Function getClientID(ByVal ContactID As Integer) As Integer
        Return modContact.getClientID(ContactID, m_objDB)
    End Function
    Public Function getLocationID(ByVal ContactID As Integer) As Integer
        Return modContact.getLocationID(ContactID, m_objDB)
    End Function
    Public Function getMonitorsA(ByVal ContactID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modContact.getMonitorsA(ContactID, m_objDB, Seperator)
    End Function
    Public Function getMonitorsDS(ByVal ContactID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modContact.getMonitorsDS(ContactID, m_objDB, Count, Start)
    End Function
    Public Function getComputersA(ByVal ContactID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modContact.getComputersA(ContactID, m_objDB, Seperator)
    End Function
    Public Function getComputersDS(ByVal ContactID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modContact.getComputersDS(ContactID, m_objDB, Count, Start)
    End Function
    Public Function getLocationsA(ByVal ContactID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modContact.getLocationsA(ContactID, m_objDB, Seperator)
    End Function
    Public Function getLocationsDS(ByVal ContactID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modContact.getLocationsDS(ContactID, m_objDB, Count, Start)
    End Function
    Public Function getNetworkDevicesA(ByVal ContactID As Integer, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modContact.getNetworkDevicesA(ContactID, m_objDB, Seperator)
    End Function
    ''' <summary>
    ''' Public members form the ComClass interface, so renaming this method or changing any
    ''' signature here changes what COM callers bind to.
    ''' </summary>
    Public Function getNetworkDevicessDS(ByVal ContactID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modContact.getNetworkDevicesDS(ContactID, m_objDB, Count, Start)
    End Function
    Public ReadOnly Property ContactInfo() As clsContactInfo
        Get
            ' Returns the same object on every read, so changes made through it persist for the
            ' life of this instance.
            Return m_ContactInfo
        End Get
    End Property
    Public Function getName(ByVal ContactID As Integer) As String
        Return modContact.getName(ContactID, m_objDB)
    End Function
    Public ReadOnly Property Count() As Integer
        Get
            ' Delegates to modContact on every read; this class caches nothing.
            Return modContact.Count(m_objDB)
        End Get
    End Property

End Class
