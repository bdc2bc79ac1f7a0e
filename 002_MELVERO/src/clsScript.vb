''' <summary>
''' Lets COM clients list scripts and schedule a script run through modScript, using the clsDB given
''' to the constructor for every call. getScripts forwards its search name, computer-script flag and
''' paging values unchanged.
''' </summary>
<ComClass(clsScript.ClassId, clsScript.InterfaceId, clsScript.EventsId)> _
Public Class clsScript

    Public Const ClassId As String = "97A9FDD7-356E-4C65-9DD0-F66514DC60D2"
    Public Const InterfaceId As String = "081058E9-F095-4C23-84EC-E7E748A8C618"
    Public Const EventsId As String = "354B4C9E-66CD-4BEE-A673-EEF4657F7689"

    Private m_objDB As clsDB

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    Public Function getScripts(Optional ByVal SearchName As String = "", Optional ByVal ComputerScript As Boolean = False, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Return modScript.GetScriptsDS(m_objDB, SearchName, ComputerScript, Count, Start)
    End Function

    ''' <summary>
    ''' Omitted IDs arrive as 0, because Nothing is 0 for Integer. An omitted target therefore
    ''' cannot be told apart from an explicit 0 once it reaches modScript.RunScript.
    ''' </summary>
    Public Function runScript(ByVal ScriptID As Integer, ByVal TimeToRun As Date, Optional ByVal ComputerID As Integer = Nothing, _
        Optional ByVal LocationID As Integer = Nothing, Optional ByVal ClientID As Integer = Nothing, Optional ByVal GroupID As Integer = Nothing, Optional ByVal HighPriority As Boolean = False) As Boolean
        Return modScript.RunScript(m_objDB, ScriptID, TimeToRun, ComputerID, LocationID, ClientID, GroupID, HighPriority, "")
    End Function

    ''' <summary>
    ''' This is a plain value type holding script fields; no member of this class reads or returns
    ''' it.
    ''' </summary>
    Public Structure ScriptInfo
        Public ScriptID As Integer
        Public FolderID As Integer
        Public Name As String
        Public Notes As String
        Public ComputerScript As Boolean
    End Structure
End Class
