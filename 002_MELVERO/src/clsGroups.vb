''' <summary>
''' Exposes group lookups to COM callers by forwarding each query to modGroups.GetGroups, together
''' with the clsDB handle captured at construction.
''' </summary>
<ComClass(clsGroups.ClassId, clsGroups.InterfaceId, clsGroups.EventsId)> _
Public Class clsGroups

#Region " COM GUIDs "

    Public Const ClassId As String = "C8E9D395-C862-417D-B93C-1389F0143A85"
    Public Const InterfaceId As String = "9273C90D-D0CC-4F45-92E9-6FC7C95E4DD8"
    Public Const EventsId As String = "3F2BBB40-F05C-4F9E-9F81-3C26465E73AA"

#End Region

    Private m_objDB As clsDB

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

#Region " Get Groups "

    ''' <summary>
    ''' Omitted Integer arguments arrive as 0, and an omitted SearchName arrives as an empty string.
    ''' </summary>
    Function getGroups(Optional ByVal GroupID As Integer = Nothing, _
                       Optional ByVal SearchName As String = "", _
                       Optional ByVal Count As Integer = Nothing, _
                       Optional ByVal Start As Integer = Nothing) As DataSet
        ' Start is passed ahead of Count here, which is the reverse of this method's own parameter
        ' order.
        Return modGroups.GetGroups(m_objDB, GroupID, SearchName, Start, Count)
    End Function

#End Region

End Class
