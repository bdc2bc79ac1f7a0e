' Loads one user's access rights from a MySQL database through clsDB and answers permission checks
' and row-filter requests from that snapshot. A constructor calls BuildUserPermission. It reads
' the user row, merges the class masks into UserPermission and resolves the group hierarchy in
' temporary tables. It then rewrites the user's UserSec rows and fills the ClientPerm,
' ComputerPerm and GroupPerm hashtables. The Access functions test one bit of those Long masks; a
' negative UserID or bit 0 of UserPermission grants everything. ClientWhere builds SQL filters
' from the ClientList, ComputerList and LocationList subquery strings, so a constructor must have
' run first.
Option Strict Off
Imports System.Globalization
Imports MySql.Data.MySqlClient
<ComClass(clsPermissions.ClassId, clsPermissions.InterfaceId, clsPermissions.EventsId)> _
Public Class clsPermissions

#Region "COM GUIDs"
    Public Const ClassId As String = "355732B3-07B5-45D2-A243-94E1177B9D41"
    Public Const InterfaceId As String = "4D432C43-7848-40F5-BDEA-3FB940D56161"
    Public Const EventsId As String = "1D6E6489-84B4-4086-8C23-C13B247595A0"
#End Region

    ''' <summary>
    ''' Set to -1 only by the root constructor; every check treats a negative value as unrestricted.
    ''' </summary>
    Public UserID As Integer
    Public TicketLevel As Integer
    Public OpenTickets As Integer
    Public NewTickets As Integer
    Public CommandLevel As Integer
    Public AuditLevel As Integer
    Public Supervisor As Boolean
    Public LoginReport As Boolean
    Public LogoutReport As Boolean
    Public TicketRouter As Boolean
    ''' <summary>
    ''' Holds the Users.Permissions column with outer commas trimmed, and falls back to "0" when
    ''' that is empty.
    ''' </summary>
    Public PrimaryClients As String
    Private strClients As String
    Private strSecClients As String
    Public MapiProfile As String
    Public EmailAddress As String
    Public Region As Integer
    Public GroupBasedSecurity As Integer
    Public TicketBasedSecurity As Boolean
    ''' <summary>
    ''' Raw Users.Flags value: bit 1 sets WebAccess, 4 TicketBasedSecurity, 16 AllowSaveNav and 32
    ''' AllowSaveStatus.
    ''' </summary>
    Public Flags As Int64
    Public AllowSaveNav As Boolean
    Public AllowSaveStatus As Boolean
    Public WebAccess As Boolean
    ''' <summary>
    ''' Each table is keyed by an Integer ID and holds a Long bit mask. FillPerm fills them, and
    ''' ComputerAccess, ClientAccess and GroupAccess read them.
    ''' </summary>
    Public ComputerPerm As Hashtable
    Public ClientPerm As Hashtable
    Public GroupPerm As Hashtable
    ''' <summary>
    ''' BIT_OR of the masks of every class the user belongs to. Bit n corresponds to UserPermissions
    ''' member n.
    ''' </summary>
    Public UserPermission As Int64
    Public UserClasses As String
    Public Groups As String
    Public Parents As String
    Public Children As String
    ''' <summary>
    ''' These hold SQL subquery text rather than ID lists; ClientWhere places them inside IN (...).
    ''' </summary>
    Public ClientList As String
    Public LocationList As String
    Public ComputerList As String
    Public AccessGroups As String
    Public ObjdbHold As clsDB
    ''' <summary>
    ''' The ID is passed on as text; BuildUserPermission sees that it is numeric and looks the user
    ''' up by UserID.
    ''' </summary>
    Public Sub New(ByVal mUserID As Integer, ByRef objdb As clsDB)
        BuildUserPermission(mUserID.ToString, objdb)
    End Sub

    ''' <summary>
    ''' The name "root" skips the database entirely. UserID -1 makes every check pass, and the lists
    ''' select all rows.
    ''' </summary>
    Public Sub New(ByVal UserName As String, ByRef objdb As clsDB)
        If UserName <> "root" Then
            BuildUserPermission(UserName, objdb)
        Else
            ObjdbHold = objdb
            UserID = -1
            ComputerPerm = New Hashtable
            ClientPerm = New Hashtable
            GroupPerm = New Hashtable
            ClientList = "Select clientid From clients"
            LocationList = "Select locationid From locations"
            ComputerList = "Select ComputerID From Computers"
            AccessGroups = "Select GroupID From MasterGroups"
        End If
    End Sub
    ''' <summary>
    ''' Each member's value is a bit position tested with 2 ^ value. For example, ClassConfig = 2
    ''' tests mask bit 4. dashoverview reaches bit 32, which needs the Int64 mask.
    ''' </summary>
    Public Enum UserPermissions
        SuperAdmin
        SystemConfig
        ClassConfig
        CreateTickets
        TicketingTime
        Sharedlinks
        templateread
        templateedit
        templatedel
        clientread
        clientedit
        clientdel
        reportread
        reportedit
        reportdel
        contactread
        contactedit
        contactdel
        userread
        useredit
        userdel
        toolread
        tooledit
        tooldel
        scriptread
        scriptedit
        scriptdel
        managegroups
        dashticketing
        dashtime
        dashmanage
        dashtrending
        dashoverview
    End Enum
    Public Enum ContactPermissions
        Reboot
        Configure
        Explode
        BecomeSkynet
    End Enum
    Public Enum NetworkDevicePermissions
        Reboot
        Configure
        Explode
        BecomeSkynet
    End Enum
    ''' <summary>
    ''' The first eighteen members match ComputerPermissions in order, so they share bit positions.
    ''' PasswordDel is bit 32 (4294967296), beyond Int32.
    ''' </summary>
    Public Enum ClientPermissions
        EditConfig
        EditInfo
        SendCommands
        AllowVNC
        AllowRedir
        AllowFileExplorer
        AllowRegedit
        CommandPrompt
        SniffNetwork
        Install
        History
        ViewCommands
        monitorDel
        monitorAdd
        monitorEdit
        clearAlerts
        scheduleScripts
        delScheduleScripts
        Locationread
        LocationEdit
        LocationDel
        Projectread
        ProjectEdit
        ProjectDel
        Productread
        ProductEdit
        ProductDel
        Documentread
        DocumentEdit
        DocumentDel
        Passwordread
        PasswordEdit
        PasswordDel
    End Enum
    Public Enum ComputerPermissions
        EditConfig
        EditInfo
        SendCommands
        AllowVNC
        AllowRedir
        AllowFileExplorer
        AllowRegedit
        CommandPrompt
        SniffNetwork
        Install
        History
        ViewCommands
        monitorDel
        monitorAdd
        monitorEdit
        clearAlerts
        scheduleScripts
        delScheduleScripts
    End Enum
    ''' <summary>
    ''' Order matters: UserPermission must be set before any SystemAccess call, UserSec must be
    ''' rebuilt before the hashtables are read, and the temporary tables live only between their
    ''' CREATE and DROP.
    ''' </summary>
    Public Sub BuildUserPermission(ByVal UserName As String, ByRef objdb As clsDB)
        ObjdbHold = objdb

        ComputerPerm = New Hashtable
        ClientPerm = New Hashtable
        GroupPerm = New Hashtable
        Dim dsTmp As DataSet
        ' Backslashes and quotes are doubled for the MySQL literal; a Nothing name becomes an
        ' empty string.
        Dim sql As String = "Select userid,ClientID,Email,Permissions,TicketLevel,OpenTickets,NewTickets,Secondary,MapiProfile,CommandLevel,Manager,LoginReport,LogoutReport,AuditLevel,TicketRouter,RegionID,GroupSecurity,Flags from Users Where Name='" & If(UserName, "").Replace("\", "\\").Replace("'", "''") & "' LIMIT 1;"
        ' Numeric text switches the lookup to UserID, formatted with the invariant culture so a
        ' decimal separator never depends on locale.
        If IsNumeric(UserName) Then
            sql = "Select userid,ClientID,Email,Permissions,TicketLevel,OpenTickets,NewTickets,Secondary,MapiProfile,CommandLevel,Manager,LoginReport,LogoutReport,AuditLevel,TicketRouter,RegionID,GroupSecurity,Flags from Users Where UserID=" & CDbl(UserName).ToString(CultureInfo.InvariantCulture) & " LIMIT 1;"
        End If
        dsTmp = objdb.ExecuteDataTable(sql)
        If Not dsTmp Is Nothing Then
            If dsTmp.Tables(0).Rows.Count > 0 Then
                ' Only the first row is used; every path leaves the loop with Exit For.
                For Each row As DataRow In dsTmp.Tables(0).Rows
                    UserID = row.Item(0)
                    ' The ClientID column supplies the user's class IDs; NumericList drops any
                    ' non-integer token.
                    UserClasses = NumericList(row.Item(1).ToString)

                    EmailAddress = row.Item(2).ToString
                    PrimaryClients = row.Item(3).ToString.Trim(",").Trim
                    If PrimaryClients = "" Then PrimaryClients = "0"
                    TicketLevel = row.Item(4)
                    OpenTickets = row.Item(5)
                    NewTickets = row.Item(6)
                    Groups = NumericList(row.Item(7).ToString)
                    MapiProfile = row.Item(8).ToString

                    CommandLevel = row.Item(9)
                    Supervisor = row.Item(10)
                    LoginReport = row.Item(11)
                    LogoutReport = row.Item(12)
                    AuditLevel = row.Item(13)
                    TicketRouter = row.Item(14)
                    ' Example: Flags 21 (1+4+16) gives WebAccess, TicketBasedSecurity and
                    ' AllowSaveNav True, and AllowSaveStatus False.
                    TicketBasedSecurity = (CLng(row.Item("Flags")) And 4L) = 4L
                    Flags = CLng(row.Item("Flags"))
                    AllowSaveNav = (CLng(row.Item("Flags")) And 16L) = 16L
                    AllowSaveStatus = (CLng(row.Item("Flags")) And 32L) = 32L
                    ' WebAccess is only ever set to True here.
                    If (CInt(row.Item("Flags")) And 1) = 1 Then
                        WebAccess = True
                    End If
                    Region = row.Item(15)
                    UserClasses = UserClasses.Replace(",,", ",").Trim(",")
                    ' Raises the session's GROUP_CONCAT limit so the long ID lists built below are
                    ' not cut short.
                    objdb.Execute("SET group_concat_max_len=100000;")
                    ' Example: two classes with masks 5 and 8 merge to 13, granting SuperAdmin
                    ' (bit 0), ClassConfig and CreateTickets.
                    UserPermission = Convert.ToInt64(objdb.GetValue("Select BIT_OR(u.Permissions) from userclasses u where FIND_IN_SET(u.ClassID,'" & UserClasses.TrimEnd(",") & "') ", "0"))

                    ' Ticket-based users skip group resolution entirely. Their scope is the
                    ' clients and computers on their own tickets with Status below 3. GroupPerm
                    ' stays empty, and their masks load as 0 after the loop.
                    If TicketBasedSecurity = True AndAlso Not SystemAccess(UserPermissions.SuperAdmin) Then
                        AccessGroups = ""
                        ' Clearing first keeps rows from an earlier build from lingering; INSERT
                        ' IGNORE absorbs the duplicate pairs the two inserts can produce.
                        objdb.Execute("Delete From UserSec Where UserID=" & UserID)
                        objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID) (Select DISTINCT " & UserID & ",Computers.ClientID,Computers.ComputerID From computers join Tickets on Tickets.ComputerID=Computers.ComputerID Where UserID=" & UserID & " and Status<3)")
                        ' ComputerID 0 marks a client-level row; after the loop these rows fill
                        ' ClientPerm and the rest fill ComputerPerm.
                        objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID) (Select DISTINCT " & UserID & ",Tickets.ClientID,0 From  Tickets Where UserID=" & UserID & " and Status<3)")
                        ClientList = "Select ClientID From UserSec Where UserID=" & UserID
                        ComputerList = "Select ComputerID From UserSec Where UserID=" & UserID
                        ' ComputerID>0 excludes the client-level marker rows from the location
                        ' lookup.
                        LocationList = "Select Distinct locationid From Computers where ComputerID>0 and ComputerID in (" & ComputerList & ")"
                        Exit For
                    End If
                    Parents = objdb.GetValue("Select GROUP_CONCAT(Parents separator '')  FROM MasterGroups Where FIND_IN_SET(GroupID,'" & Groups.TrimEnd(",") & "');", "")
                    ' GROUP_CONCAT joins the Children values with no separator, which relies on
                    ' each value carrying its own trailing comma.
                    Children = NumericList(objdb.GetValue("Select GROUP_CONCAT(Children separator '')  FROM MasterGroups Where FIND_IN_SET(GroupID,'" & Groups.TrimEnd(",") & "');", ""))
                    ' Example: Children "7,8," and Groups "3," give "7,8,3".
                    AccessGroups = (Children.Trim(",") & "," & Groups.TrimEnd(",")).Trim(",").Replace(",,", ",")
                    ' Only groups with GroupType below 2 take part in permission resolution.
                    AccessGroups = objdb.GetValue("Select GROUP_CONCAT(GroupID separator ',')  FROM MasterGroups Where GroupType<2 and FIND_IN_SET(GroupID,'" & AccessGroups.TrimEnd(",") & "');", "")
                    AccessGroups = AccessGroups.Trim(",").Replace(",,", ",")
                    ' Clears tables left from an earlier build on this connection before they are
                    ' recreated.
                    objdb.Execute("DROP TABLE GroupPerm;")
                    objdb.Execute("DROP TABLE GroupPerm2;")
                    objdb.Execute("DROP TABLE ClientPerm;")
                    ' Each accessible group gets the OR of the permission entries for the user's
                    ' classes. The value is NULL when no class matches, so the group can inherit
                    ' later.
                    objdb.Execute("CREATE TEMPORARY TABLE GroupPerm SELECT GroupID,ParentID,(SELECT BIT_OR(p.Permission) FROM Permissions p WHERE p.permid=mastergroups.permissions AND p.ClassID IN (" & UserClasses.Trim(",") & ") GROUP BY p.permid)  AS permission FROM mastergroups  WHERE FIND_IN_SET(GroupID,'" & AccessGroups & "');")
                    ' MySQL cannot open a temporary table twice in one statement, so GroupPerm2
                    ' serves as the second reference.
                    objdb.Execute("CREATE TEMPORARY TABLE GroupPerm2 SELECT * FROM GroupPerm;")
                    ' Every client gets a mask from the user's classes, with IFNULL turning no
                    ' match into 0.
                    objdb.Execute("CREATE TEMPORARY TABLE ClientPerm SELECT ClientID, IFNULL((SELECT BIT_OR(p.Permission) FROM Permissions p WHERE p.permid=Clients.permissions AND p.ClassID IN (" & UserClasses.Trim(",") & ") GROUP BY p.permid),0)  AS permission FROM Clients;")

                    ' Parents that are referenced but not yet loaded; the loop below adds them one
                    ' level per pass.
                    Dim strParents As String = NumericList(objdb.GetValue("SELECT CONVERT(GROUP_CONCAT(parentid) USING utf8) FROM groupperm WHERE parentid>0 and parentid NOT IN (SELECT groupid FROM groupperm2);", ""))
                    Dim i As Integer = 0

                    ' Stops when no parent is missing, or after eleven passes to bound deep or
                    ' cyclic trees.
                    While strParents <> "" AndAlso strParents <> "0"
                        objdb.Execute("INSERT INTO GroupPerm (SELECT MasterGroups.GroupID,MasterGroups.ParentID,(SELECT BIT_OR(p.Permission) FROM Permissions p WHERE p.permid=mastergroups.permissions AND p.ClassID IN (" & UserClasses.Trim(",") & ") GROUP BY p.permid)  AS permission FROM mastergroups WHERE FIND_IN_SET(GroupID,'" & strParents & "'));")
                        objdb.Execute("INSERT INTO GroupPerm2 (SELECT MasterGroups.GroupID,MasterGroups.ParentID,(SELECT BIT_OR(p.Permission) FROM Permissions p WHERE p.permid=mastergroups.permissions AND p.ClassID IN (" & UserClasses.Trim(",") & ") GROUP BY p.permid)  AS permission FROM mastergroups WHERE FIND_IN_SET(GroupID,'" & strParents & "'));")
                        strParents = NumericList(objdb.GetValue("SELECT CONVERT(GROUP_CONCAT(parentid) USING utf8) FROM groupperm WHERE parentid>0 and parentid NOT IN (SELECT groupid FROM groupperm2);", ""))
                        i += 1
                        If i > 10 Then
                            Exit While
                        End If
                    End While
                    i = 0
                    ' Execute's row count drives the loop. A NULL group takes its parent's
                    ' positive mask. GroupPerm2 is refreshed each pass, so inheritance descends
                    ' one level per pass. Example: A(6) over B(NULL) over C(NULL) fills B on pass
                    ' one, C on pass two, and pass three updates nothing.
                    While objdb.Execute("UPDATE GroupPerm gp JOIN GroupPerm2 g ON g.groupid=gp.parentid SET gp.permission=g.permission WHERE ISNULL(gp.Permission) AND g.permission>0;") > 0
                        objdb.Execute("DROP TABLE GroupPerm2;")
                        objdb.Execute("CREATE TEMPORARY TABLE GroupPerm2 SELECT * FROM GroupPerm;")
                        i += 1
                        If i > 10 Then
                            Exit While
                        End If
                    End While
                    ' Rebuilds this user's UserSec rows from scratch for the group-based scope.
                    objdb.Execute("Delete From UserSec Where UserID=" & UserID)
                    ' A count that is not above zero takes the Else branch below, which gives
                    ' access to every client and computer.
                    If CInt(objdb.GetValue("Select Count(*) From MasterGroups", "-9999")) > 0 Then
                        If SystemAccess(UserPermissions.ClassConfig) Then
                            ' ClassConfig holders get every computer with mask 4294967295 (bits 0
                            ' to 31) and a client-level row for every client.
                            objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID,Permission) (Select DISTINCT " & UserID & ",ClientID,Computers.ComputerID,4294967295 From computers);")
                            objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID) (Select DISTINCT " & UserID & ",ClientID,0 FROM Clients);")
                            ClientList = "Select clientid From clients"
                            LocationList = "Select locationid From locations"
                            ComputerList = "Select ComputerID From Computers"
                        Else
                            ' Groups with Control=1 name a client in ControlID, which gives a
                            ' client-level row.
                            objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID) (Select DISTINCT " & UserID & ",ControlID,0 FROM `mastergroups` WHERE Control=1 and FIND_IN_SET(GroupID,'" & AccessGroups & "'));")
                            ClientList = "Select ClientID From UserSec Where UserID=" & UserID
                            ComputerList = "Select ComputerID From UserSec Where UserID=" & UserID

                            ' With managegroups, every computer of a controlled client is added
                            ' too, beyond those reached through group membership.
                            If SystemAccess(UserPermissions.managegroups) Then
                                ' A computer's mask is the OR over every resolved group in
                                ' SubGroups that contains it; rows inserted earlier win under
                                ' IGNORE.
                                objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID,Permission) (Select " & UserID & ",ClientID,Computers.ComputerID,BIT_OR(permission) From computers join SubGroups on subgroups.computerid=computers.computerid JOIN GroupPerm ON GroupPerm.GroupID=SubGroups.GroupID GROUP BY computers.computerid);")
                                objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID) (Select DISTINCT " & UserID & ",ClientID,Computers.ComputerID From computers where computers.ClientID in (" & ClientList & "));")
                                LocationList = "Select locationid From locations where clientid in (" & ClientList & ")"
                            Else
                                objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID,Permission) (Select " & UserID & ",ClientID,Computers.ComputerID,BIT_OR(permission) From computers join SubGroups on subgroups.computerid=computers.computerid JOIN GroupPerm ON GroupPerm.GroupID=SubGroups.GroupID GROUP BY computers.computerid);")
                                LocationList = "Select Distinct locationid From Computers where ComputerID in (" & ComputerList & ")"
                            End If

                        End If
                    Else
                        objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID) (Select DISTINCT " & UserID & ",ClientID,Computers.ComputerID From computers);")
                        objdb.Execute("Insert IGNORE Into UserSec (UserID,ClientID,ComputerID) (Select DISTINCT " & UserID & ",ClientID,0 FROM Clients);")
                        ClientList = "Select clientid From clients"
                        LocationList = "Select locationid From locations"
                        ComputerList = "Select ComputerID From Computers"
                    End If
                    ' ORs each client's class mask into that client's own row and into the rows of
                    ' all its computers.
                    objdb.Execute("Update UserSec,ClientPerm Set UserSec.Permission=(UserSec.Permission | ClientPerm.Permission) Where UserSec.ClientID=ClientPerm.ClientID and (UserSec.ComputerID=0 OR UserSec.ComputerID IN (Select ComputerId from computers where ClientId= ClientPerm.ClientId)) and UserSec.UserID=" & UserID)
                    ' Type-2 groups act as exclusions. Unless the user has ClassConfig, every
                    ' computer under them is removed from UserSec.
                    AccessGroups = (Children.Trim(",") & "," & Groups.TrimEnd(",")).Trim(",")
                    If Not SystemAccess(UserPermissions.ClassConfig) Then
                        AccessGroups = objdb.GetValue("Select GROUP_CONCAT(GroupID separator ',')  FROM MasterGroups Where GroupType=2 and FIND_IN_SET(GroupID,'" & AccessGroups.TrimEnd(",") & "');", "")
                        AccessGroups = AccessGroups.Trim(",").Replace(",,", ",")
                        If AccessGroups <> "" Then objdb.Execute("Delete From UserSec Where UserID=" & UserID & " AND ComputerID IN (Select ComputerID From SubGroupwChildren where GroupID in (" & AccessGroups & "));")
                    End If
                    ' Read before the DROP below, since GroupPerm exists only as a temporary
                    ' table.
                    FillPerm(GroupPerm, objdb.GetRowsTable("Select GroupID, IFNULL(permission,0) From GroupPerm"))
                    objdb.Execute("DROP TABLE GroupPerm;")
                    objdb.Execute("DROP TABLE GroupPerm2;")
                    objdb.Execute("DROP TABLE ClientPerm;")
                    ' Left as the non-type-2 groups, or as all own and child groups for
                    ' ClassConfig holders.
                    AccessGroups = (Children.Trim(",") & "," & Groups.TrimEnd(",")).Trim(",")
                    If Not SystemAccess(UserPermissions.ClassConfig) Then
                        AccessGroups = objdb.GetValue("Select GROUP_CONCAT(GroupID separator ',')  FROM MasterGroups Where GroupType<>2 and FIND_IN_SET(GroupID,'" & AccessGroups.TrimEnd(",") & "');", "")
                    End If
                    ' Each Replace roughly halves a run of commas; for example, ",,,," becomes
                    ' ",," and then ",".
                    AccessGroups = AccessGroups.Replace(",,", ",").Replace(",,", ",").Replace(",,", ",").Replace(",,", ",").Replace(",,", ",").Replace(",,", ",").Replace(",,", ",")
                    Exit For
                Next
                ' The rights written into UserSec above are what ClientAccess and ComputerAccess read.
                FillPerm(ClientPerm, objdb.GetRowsTable("Select ClientID, IFNULL(Permission,0) From UserSec Where ComputerID=0 and UserID=" & UserID))
                ' Rows with ComputerID>0 hold per-computer masks; the ComputerID=0 rows above fill
                ' ClientPerm.
                FillPerm(ComputerPerm, objdb.GetRowsTable("Select ComputerID, IFNULL(Permission,0) From UserSec Where ComputerID>0 and UserID=" & UserID))
            End If
        End If
        dsTmp = Nothing

    End Sub

    ''' <summary>
    ''' Keeps blank and integer tokens and drops the rest. For example, "3,x, 5,,7" gives "3, 5,,7".
    ''' Blank tokens leave double commas for the callers to collapse. Nothing or DBNull gives "".
    ''' </summary>
    Private Shared Function NumericList(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Dim parts As New List(Of String)
        Dim n As Long
        For Each token As String In value.ToString.Split(","c)
            If token.Trim = "" OrElse Long.TryParse(token, NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then
                parts.Add(token)
            End If
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Keys are converted to Integer so that ContainsKey with an Integer ID matches, and values to
    ''' Long; an existing key is overwritten.
    ''' </summary>
    Private Shared Sub FillPerm(ByVal perm As Hashtable, ByVal rows As Hashtable)
        For Each key As String In rows.Keys
            perm(CInt(key)) = CLng(rows(key))
        Next
    End Sub

    ''' <summary>
    ''' Get rebuilds the list from Children and Groups, while Set writes the AccessGroups field, so
    ''' a set value is not what Get returns.
    ''' </summary>
    Public Property GetAccessGroups As String
        Get
            ' Children is joined with no separator, so it must end with a comma to keep the IDs
            ' apart. Root and an unknown user have no Groups, which reads as none.
            Return Children & If(Groups, "").TrimEnd(",")
        End Get
        Set(ByVal str As String)
            AccessGroups = str
        End Set
    End Property
    ''' <summary>
    ''' Example: a client mask of 9 (bits 0 and 3) passes AllowVNC (3) and fails SendCommands (2). A
    ''' client missing from ClientPerm fails every bit.
    ''' </summary>
    Public Function ClientAccess(ByVal Perm As ClientPermissions, ByVal ClientID As Integer) As Boolean
        If UserID < 0 Then Return True
        If (UserPermission And 1) > 0 Then Return True
        If ClientPerm.ContainsKey(ClientID) Then
            If (CLng(ClientPerm(ClientID)) And 2 ^ Perm) > 0 Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Works like ClientAccess, but over the per-computer masks, which come from groups and client
    ''' rights.
    ''' </summary>
    Public Function ComputerAccess(ByVal Perm As ComputerPermissions, ByVal ComputerID As Integer) As Boolean
        If UserID < 0 Then Return True
        If (UserPermission And 1) > 0 Then Return True
        If ComputerPerm.ContainsKey(ComputerID) Then
            If (CLng(ComputerPerm(ComputerID)) And 2 ^ Perm) > 0 Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Tests ComputerPermissions bits against a group's resolved mask; a group whose mask stayed
    ''' NULL was stored as 0.
    ''' </summary>
    Public Function GroupAccess(ByVal Perm As ComputerPermissions, ByVal GroupID As Integer) As Boolean
        If UserID < 0 Then Return True
        If (UserPermission And 1) > 0 Then Return True
        If GroupPerm.ContainsKey(GroupID) Then
            If (CLng(GroupPerm(GroupID)) And 2 ^ Perm) > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Example: UserPermission 8 passes CreateTickets (3) and fails every other member except
    ''' through bit 0.
    ''' </summary>
    Public Function SystemAccess(ByVal Perm As UserPermissions) As Boolean
        If UserID < 0 Then Return True
        If (UserPermission And 1) > 0 Then Return True
        If (UserPermission And 2 ^ Perm) > 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns "" for unrestricted users. Otherwise it returns PreFix followed by "Table.Field in
    ''' (subquery)". Example: PreFix "AND " on table "Clients" gives " AND  Clients.ClientID in
    ''' (Select ClientID From UserSec Where UserID=7) ".
    ''' </summary>
    Public Function ClientWhere(Optional ByVal PreFix As String = "", Optional ByVal crystal As Boolean = False, Optional ByVal TableName As String = "Computers", Optional ByVal Primary As Boolean = False, Optional ByVal RefTableName As String = "") As String
        Dim strWhere As String = ""
        Dim strField As String = "ClientID"

        Try
            If SystemAccess(UserPermissions.SuperAdmin) = True OrElse UserID < 0 Then
                Return strWhere
            End If
            ' Network device and location views filter by LocationID, computer tables by
            ' ComputerID, and anything else by ClientID.
            If TableName.ToLower = "networkdevices" OrElse TableName.ToLower = "v_extradatalocations" Then
                strWhere = LocationList.TrimEnd(",")
                strField = "LocationID"
            ElseIf TableName.ToLower = "computers" OrElse TableName.ToLower = "v_extradatacomputers" OrElse TableName.ToLower = "agentcomputerdata" Then
                strWhere = ComputerList.TrimEnd(",")
                strField = "ComputerID"
            Else
                strWhere = ClientList.TrimEnd(",")
            End If
            ' For mobiledevices the raw subquery text is returned after PreFix, without the column
            ' and IN wrapper.
            If strWhere <> "" And TableName.ToLower <> "mobiledevices" Then
                ' RefTableName qualifies the column when the caller's query refers to the table by
                ' an alias.
                If RefTableName = "" Then
                    strWhere = " " & TableName & "." & strField & " in (" & strWhere & ") "
                Else
                    strWhere = " " & RefTableName & "." & strField & " in (" & strWhere & ") "
                End If
            End If
            If strWhere <> "" Then
                Return " " & PreFix & strWhere
            Else
                Return ""
            End If

        Catch
            ' An unknown user has no lists, and reaches no rows.
            Return " " & PreFix & " FALSE "
        End Try
    End Function
End Class
