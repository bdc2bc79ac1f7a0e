''' <summary>
''' Exposes modReport's report listing and e-mail sending to COM clients, passing the clsDB given to
''' the constructor on each call. Both methods return modReport's result unchanged, and getReportsA
''' defaults to a "|" separator and to 0 for Count and Start.
''' </summary>
<ComClass(clsReport.ClassId, clsReport.InterfaceId, clsReport.EventsId)> _
Public Class clsReport

    Public Const ClassId As String = "FE555EDD-3E0F-4026-81AE-47A555E35277"
    Public Const InterfaceId As String = "CCE1AC73-AF51-4DA1-94E3-346E30BA83DF"
    Public Const EventsId As String = "84CB78C2-4F2E-4E82-AB29-FF51F6C71CC1"

    Private m_objDB As clsDB

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    Public Function getReportsA(Optional ByVal SearchName As String = "", Optional ByVal Seperator As String = "|", Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As ArrayList
        Return modReport.GetReportsA(m_objDB, SearchName, Seperator, Count, Start)
    End Function

    Public Function SendReportToEmail(ByVal ClientID As Integer, ByVal ReportName As String, ByVal EmailTo As String) As Boolean
        Return modReport.SendReportToEmail(m_objDB, ClientID, ReportName, EmailTo)
    End Function
End Class
