''' <summary>
''' Thin wrapper that passes the session's clsDB to modAlert for the alert lists.
''' </summary>
<ComClass(clsAlert.ClassId, clsAlert.InterfaceId, clsAlert.EventsId)> _
Public Class clsAlert

    ''' <summary>
    ''' These three GUIDs fix the COM identity of the class, its interface and its events. Changing
    ''' any of them breaks COM clients registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "297618EE-B5B8-41C4-90E2-338800673E72"
    Public Const InterfaceId As String = "4E937CDF-348C-49E3-AB0C-6A236B0BB3E5"
    Public Const EventsId As String = "05D66D09-5078-4E83-9DB7-2DBB1E8979E0"

    ''' <summary>
    ''' Shared with whoever created this wrapper; nothing here opens, closes or replaces it.
    ''' </summary>
    Private m_objDB As clsDB

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    ''' <summary>
    ''' Count and Start reach modAlert unchanged, and both default to 0. The tests show Count 1
    ''' giving only the newest alert.
    ''' </summary>
    Public Function getAlertsDS(Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modAlert.getAlertsDS(m_objDB, Count, Start)
    End Function

    Public Function getAlertsDS_byClientID(ByVal ClientID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modAlert.getAlertsDS_byClientID(m_objDB, ClientID, Count, Start)
    End Function

    Public Function getAlertsDS_byLocationID(ByVal LocationID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modAlert.getAlertsDS_byLocationID(m_objDB, LocationID, Count, Start)
    End Function

    Public Function getAlertsDS_byComputerID(ByVal ComputerID As Integer, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modAlert.getAlertsDS_byComputerID(m_objDB, ComputerID, Count, Start)
    End Function
End Class
