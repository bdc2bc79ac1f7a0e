Imports MELVEROConnection
Imports MySql.Data.MySqlClient

Module modScript

    Public Function GetScriptsDS(ByVal db As clsDB, ByVal SearchName As String, ByVal ComputerScript As Boolean, ByVal Count As Integer, ByVal Start As Integer) As DataSet
        Dim SqlText As String
        Dim WhereText As String = ""
        If Not modAPI.G_Perm.SystemAccess(clsPermissions.UserPermissions.scriptread) Then
            Return Nothing
        End If
        If Not modAPI.G_Perm.SystemAccess(clsPermissions.UserPermissions.SuperAdmin) Then
            If modAPI.G_Perm.UserClasses.TrimEnd(",").IndexOf(",") > -1 Then
                WhereText = " Where (FIND_IN_SET('" & modAPI.G_Perm.UserClasses.Replace(",", "',EditPermission) OR FIND_IN_SET('") & "',EditPermission) or EditPermission like '') "
            Else
                WhereText = " Where (FIND_IN_SET('" & modAPI.G_Perm.UserClasses.TrimEnd(",") & "',EditPermission) or EditPermission like '') "
            End If
        End If
        If SearchName <> "" Then
            If WhereText = "" Then
                WhereText = " Where ScriptName like '%" & MySqlHelper.EscapeString(SearchName) & "%' "
            Else
                WhereText &= " AND ScriptName like '%" & MySqlHelper.EscapeString(SearchName) & "%' "
            End If
        End If
        If ComputerScript Then
            If WhereText = "" Then
                WhereText = "Where ComputerScript = 1 "
            Else
                WhereText &= " and ComputerScript = 1 "
            End If
        End If
        SqlText = "Select ScriptID, FolderID, ScriptName as Name, ScriptNotes as Notes, ComputerScript From LT_Scripts "
        If WhereText <> "" Then
            SqlText &= WhereText
        End If
        SqlText &= "Order by ScriptName "
        SqlText &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(SqlText)
    End Function
    ''' <summary>
    ''' Schedules a script to be run on specificed clients/locations/computers/groups quickly.
    ''' </summary>
    ''' <param name="db">Connection to database</param>
    ''' <param name="ScriptID">The Script to run</param>
    ''' <param name="TimeToRun">The time the script is to be run at</param>
    ''' <param name="ComputerID">The ComputerID to schedule run on (only set ComputerID not (Location, Group, Client)</param>
    ''' <param name="LocationID">The LocationID to schedule run on (this will be ignored if set with a ComputerID)</param>
    ''' <param name="ClientID">The ClientID to schedule run on (this will be ignored if set with a LocationID or ComputerID)</param>
    ''' <param name="GroupID">The ComputerGroupID to schedule run on (this will be ignored if set with a ComputerID or LocationID or ClientID)</param>
    ''' <param name="HighPriority">Should the script be high priority</param>
    ''' <param name="Parameters">The Parameters to add to the script</param>
    ''' <param name="Repeat">Whether the run repeats (the Repeat column); not for high priority runs</param>
    ''' <returns>True if script is added</returns>
    Public Function RunScript(ByVal db As clsDB, ByVal ScriptID As Integer, ByVal TimeToRun As DateTime, Optional ByVal ComputerID As Integer = 0, Optional ByVal LocationID As Integer = 0, Optional ByVal ClientID As Integer = 0, Optional ByVal GroupID As Integer = 0, Optional ByVal HighPriority As Boolean = False, Optional ByVal Parameters As String = "", Optional ByVal Repeat As Boolean = False) As Boolean
        Dim RetVal As Boolean = False
        Dim MasterSql As String
        Dim SqlText As String
        If ComputerID <> 0 Then
            'When run on a ComputerID nothing else should be searched by
            ClientID = 0
            LocationID = 0
            GroupID = 0
        End If
        MasterSql = "Insert Into scheduledscripts (ComputerID,LocationID,ClientID,GroupID,ScriptID,NextRun,`Interval`,`Repeat`,Parameters,Priority) "
        If (ComputerID > 0 Or LocationID > 0 Or ClientID > 0 Or GroupID > 0) And ScriptID > 0 Then
            If HighPriority Then
                SqlText = MasterSql & "Values(" & ComputerID & "," & LocationID & "," & ClientID & "," & GroupID & "," & ScriptID & ",'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "',0,0,'" & MySqlHelper.EscapeString(If(Parameters, "")) & "',10)"
            Else
                SqlText = MasterSql & "Values(" & ComputerID & "," & LocationID & "," & ClientID & "," & GroupID & "," & ScriptID & ",'" & TimeToRun.ToString("yyyy-MM-dd HH:mm:ss") & "',0," & If(Repeat, 1, 0) & ",'" & MySqlHelper.EscapeString(If(Parameters, "")) & "',6)"
            End If
            db.Execute(SqlText)
            RetVal = True
        Else
            RetVal = False
        End If
        Return RetVal
    End Function

End Module
