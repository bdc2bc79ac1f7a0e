''' <summary>
''' Writes one audit row per call: LogAuditAction builds an INSERT into h_users and runs it through
''' the clsDB given to the constructor, so that object must be usable before logging.
''' </summary>
<Microsoft.VisualBasic.ComClass("E81DDE91-A14F-4227-9E2D-B4EE86FBF9A2", "8C6D5434-CE4F-4D01-8BF6-436578BB2824", "6DBB047D-A988-41DC-86B9-E8187B1D4030")> _
Public Class clsAudit

#Region "COM GUIDs"
    ''' <summary>
    ''' These values repeat the ComClass attribute arguments and must stay identical to them.
    ''' </summary>
    Public Const ClassId As String = "E81DDE91-A14F-4227-9E2D-B4EE86FBF9A2"
    Public Const InterfaceId As String = "8C6D5434-CE4F-4D01-8BF6-436578BB2824"
    Public Const EventsId As String = "6DBB047D-A988-41DC-86B9-E8187B1D4030"
#End Region

    Private m_objDB As clsDB

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    ''' <summary>
    ''' Without argUndo, the Undo column receives an empty quoted string.
    ''' </summary>
    Public Sub LogAuditAction(ByVal userId As Integer, ByVal argAction As Integer, ByVal argMessage As String, ByVal Id As Integer, Optional ByVal argUndo As String = "")
        Try
            ' Message and undo text go through CheckString before being placed inside quotes. The
            ' integer arguments are formatted directly.
            Dim sSQL As String = String.Format("INSERT INTO h_users(UserID,Message,ID,AuditAction,`Undo`) VALUES({0},'{1}',{2},{3},'{4}')", userId, modDBHelper.CheckString(argMessage), Id, argAction, modDBHelper.CheckString(argUndo))
            m_objDB.Execute(sSQL)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
End Class
