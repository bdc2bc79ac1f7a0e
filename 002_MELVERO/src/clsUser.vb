Option Explicit On
Option Strict On
Imports System.Data
Imports System.Collections
''' <summary>
''' COM-visible view of one users row: the constructor loads a snapshot of that row into m_UserInfo,
''' and the scalar properties return that snapshot. The list and DataSet properties run fresh
''' queries keyed on the loaded UserID each time they are read.
''' </summary>
<ComClass(clsUser.ClassId, clsUser.InterfaceId, clsUser.EventsId)> Public Class clsUser
#Region "API SUPPORT"
    ''' <summary>
    ''' ComClass uses these three GUIDs to identify the class, its interface and its event interface
    ''' to COM clients. Changing any of them breaks callers already bound to the old identifiers.
    ''' </summary>
    Public Const ClassId As String = "85C3BE06-B1D4-4468-8825-4F300366A3CD"
    Public Const InterfaceId As String = "C5A4866E-E4DE-47E9-AD43-2DD0A369516F"
    Public Const EventsId As String = "FF22D570-43D6-41A9-8FB6-A6822258C227"
#End Region
    ''' <summary>
    ''' Holds the columns copied out of the users row. It is filled once by LoadUserInfo and never
    ''' changed afterwards, so the properties report values as they were when the object was built.
    ''' </summary>
    Private Structure UserInfo
        Friend UserID As Integer
        Friend ClientID As String
        Friend Name As String
        Friend Password As String
        Friend Email As String
        Friend Permissions As String
        Friend Flags As Integer
        Friend TicketLevel As Integer
        Friend OpenTickets As Integer
        Friend NewTickets As Integer
        Friend Secondary As String
        Friend MapiProfile As String
        Friend CommandLevel As Integer
        Friend Manager As Integer
        Friend LoginReport As Integer
        Friend LogoutReport As Integer
        Friend AuditLevel As Integer
        Friend TicketRouter As Integer
        Friend Last_Date As Date
        Friend Last_User As String
        Friend RegionID As Integer
        Friend GroupSecurity As Integer
        Friend FolderID As Integer
    End Structure
    ''' <summary>
    ''' Connection supplied by the caller; every query in the class goes through it, including the
    ''' lookups that ignore the loaded user.
    ''' </summary>
    Private m_objDB As clsDB
    Private m_UserInfo As UserInfo
    ''' <summary>
    ''' Lookup key for the snapshot: the row is found by matching users.Name, not by ID.
    ''' </summary>
    Private m_UserName As String
    ''' <summary>
    ''' The object cannot exist without a loaded row. LoadUserInfo runs inside the constructor, so
    ''' any failure to read or convert the row surfaces as an exception from New.
    ''' </summary>
    Sub New(ByVal db As clsDB, ByVal UserName As String)
        m_objDB = db
        m_UserName = UserName
        LoadUserInfo()
    End Sub
    Private Sub LoadUserInfo()
        Dim info As New UserInfo
        ' Joins regions so the row also carries the region name. CheckString receives " Limit 1"
        ' as its trailing text, which ends the statement, so only the first matching user is read.
        Dim sql As String = "Select UserID, ClientID, Users.Name, Email, Permissions, Last_date, Last_User, Flags," & _
                       " TicketLevel, OpenTickets, NewTickets, Secondary, MapiProfile, CommandLevel, Manager, LoginReport," & _
                       " LogoutReport, AuditLevel, TicketRouter, RegionID, Regions.Name, Users.GroupSecurity, FolderID from users" & _
                       " left join regions on regions.id = users.regionid" & _
                       " where users.Name = " & CheckString(m_UserName, " Limit 1")
        Dim Data As DataRow = m_objDB.ExecuteDataRow(sql)
        With info
            ' CInt and CDate throw if a column holds DBNull or text that will not convert, which
            ' aborts construction. String columns go through ToString, so a DBNull there becomes
            ' an empty string.
            .UserID = CInt(Data("UserID"))
            .ClientID = Data("ClientID").ToString
            .Name = Data("Name").ToString
            ' The password column is not selected, so this stays Nothing and the Password property
            ' always returns Nothing.
            .Password = Nothing
            .Email = Data("Email").ToString
            .Permissions = Data("Permissions").ToString
            .Flags = CInt(Data("Flags"))
            .TicketLevel = CInt(Data("TicketLevel"))
            .OpenTickets = CInt(Data("OpenTickets"))
            .NewTickets = CInt(Data("NewTickets"))
            .Secondary = Data("Secondary").ToString
            .MapiProfile = Data("MapiProfile").ToString
            .CommandLevel = CInt(Data("CommandLevel"))
            .Manager = CInt(Data("Manager"))
            .LoginReport = CInt(Data("LoginReport"))
            .LogoutReport = CInt(Data("LogoutReport"))
            .AuditLevel = CInt(Data("AuditLevel"))
            .TicketRouter = CInt(Data("TicketRouter"))
            .Last_Date = CDate(Data("Last_Date"))
            .Last_User = Data("Last_User").ToString
            .RegionID = CInt(Data("RegionID"))
            .GroupSecurity = CInt(Data("GroupSecurity"))
            .FolderID = CInt(Data("FolderID"))
        End With
        m_UserInfo = info
    End Sub
    ''' <summary>
    ''' Resolves the ID to a name with getUserName and hands that name to a new clsPermissions. It
    ''' returns the text ClientWhere builds for the given table; the user this object loaded plays
    ''' no part.
    ''' </summary>
    Public Function getUserPermissions(ByVal UserID As Integer, ByVal Table As String) As String
        Return New clsPermissions(getUserName(UserID), m_objDB).ClientWhere("AND", False, Table, False, "")
    End Function
    Public Function getUserName(ByVal UserID As Integer) As String
        ' UserID is an Integer, so CStr yields plain digits; for example, 42 gives `UserID`= 42.
        ' "-9999" is passed to GetValue along with the query.
        Dim sql As String = "select `Name` from users where `UserID`= " & CStr(UserID)
        Return m_objDB.GetValue(sql, "-9999")
    End Function
    Public Function getUserID(ByVal Name As String) As Integer
        ' CInt is applied to whatever GetValue returns, so that text must parse as an integer or
        ' the call throws.
        Dim sql As String = "select `UserID` from users where `Name` = " & CheckString(Name, " Limit 1")
        Return CInt(m_objDB.GetValue(sql, "-9999"))
    End Function
    Public Function getUsersA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        ' Gate on the shared G_Perm from modAPI: without userread the method returns an empty list
        ' and issues no query. G_Perm therefore has to be assigned before this is called.
        If Not G_Perm.SystemAccess(clsPermissions.UserPermissions.userread) Then Return New ArrayList
        ' Seperator is spliced in as an SQL expression, not a literal. The default CHAR(0) puts a
        ' NUL between name and ID, so user alice with ID 3 yields alice, NUL, 3. The root account
        ' is excluded, and results are sorted by name and converted to UTF8.
        Dim sql As String = "SELECT CONVERT(CONCAT(`name`, " & Seperator & ", userid) USING UTF8) FROM users WHERE Name<>'root' ORDER BY NAME"
        Return m_objDB.GetValues(sql)
    End Function
    Public Function getUserDR(ByVal UserID As Integer) As DataRow
        ' Returns every column of the users row for any ID, independent of the user this object
        ' loaded.
        Dim sql As String = "select * from users where `UserID` =" & CStr(UserID)
        Return m_objDB.ExecuteDataRow(sql)
    End Function
    ''' <summary>
    ''' Every scalar property reads the snapshot taken at construction; to see changed data a new
    ''' clsUser has to be created.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return m_UserInfo.Name
        End Get
    End Property
    Public ReadOnly Property ID() As Integer
        Get
            Return m_UserInfo.UserID
        End Get
    End Property
    Public ReadOnly Property ClientID() As String
        Get
            Return m_UserInfo.ClientID
        End Get
    End Property
    Public ReadOnly Property Password() As String
        Get
            Return m_UserInfo.Password
        End Get
    End Property
    Public ReadOnly Property Email() As String
        Get
            Return m_UserInfo.Email
        End Get
    End Property
    Public ReadOnly Property Permissions() As String
        Get
            Return m_UserInfo.Permissions
        End Get
    End Property
    Public ReadOnly Property Flags() As Integer
        Get
            Return m_UserInfo.Flags
        End Get
    End Property
    Public ReadOnly Property TicketLevel() As Integer
        Get
            Return m_UserInfo.TicketLevel
        End Get
    End Property
    Public ReadOnly Property OpenTickets() As Integer
        Get
            Return m_UserInfo.OpenTickets
        End Get
    End Property
    Public ReadOnly Property NewTickets() As Integer
        Get
            Return m_UserInfo.NewTickets
        End Get
    End Property
    Public ReadOnly Property Secondary() As String
        Get
            Return m_UserInfo.Secondary
        End Get
    End Property
    Public ReadOnly Property MapiProfile() As String
        Get
            Return m_UserInfo.MapiProfile
        End Get
    End Property
    Public ReadOnly Property CommandLevel() As Integer
        Get
            Return m_UserInfo.CommandLevel
        End Get
    End Property
    Public ReadOnly Property Manager() As Integer
        Get
            Return m_UserInfo.Manager
        End Get
    End Property
    Public ReadOnly Property LoginReport() As Integer
        Get
            Return m_UserInfo.LoginReport
        End Get
    End Property
    Public ReadOnly Property LogoutReport() As Integer
        Get
            Return m_UserInfo.LogoutReport
        End Get
    End Property
    Public ReadOnly Property AuditLevel() As Integer
        Get
            Return m_UserInfo.AuditLevel
        End Get
    End Property
    Public ReadOnly Property TicketRouter() As Integer
        Get
            Return m_UserInfo.TicketRouter
        End Get
    End Property
    Public ReadOnly Property Last_Date() As Date
        Get
            Return m_UserInfo.Last_Date
        End Get
    End Property
    Public ReadOnly Property Last_User() As String
        Get
            Return m_UserInfo.Last_User
        End Get
    End Property
    Public ReadOnly Property RegionID() As Integer
        Get
            Return m_UserInfo.RegionID
        End Get
    End Property
    Public ReadOnly Property GroupSecurity() As Integer
        Get
            Return m_UserInfo.GroupSecurity
        End Get
    End Property
    Public ReadOnly Property FolderID() As Integer
        Get
            Return m_UserInfo.FolderID
        End Get
    End Property
    ''' <summary>
    ''' Projects led by the loaded user, as Name, separator, ProjectID strings sorted by name.
    ''' Seperator is treated as an SQL expression, as in getUsersA.
    ''' </summary>
    Public ReadOnly Property ProjectsA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Get
            Return m_objDB.GetValues("select CONCAT(`Name`," & Seperator & ",`ProjectID`) from projects where `Leader`=" & CStr(Me.ID) & " order by `Name`")
        End Get
    End Property
    Public ReadOnly Property ProjectsDS() As DataSet
        Get
            ' Same projects as ProjectsA but with every column. Like each property from here down,
            ' it queries the database on every read, keyed on Me.ID.
            Return m_objDB.ExecuteDataTable("select * from projects where `Leader`=" & CStr(Me.ID))
        End Get
    End Property
    Public ReadOnly Property TicketDataA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Get
            ' Each element is TicketID, separator, TicketDataID, converted to latin1.
            Return m_objDB.GetValues("select convert(CONCAT(`TicketID`," & Seperator & ",`TicketDataID`) using latin1) from ticketdata where `UserID`=" & CStr(Me.ID))
        End Get
    End Property
    Public ReadOnly Property TicketDataDS() As DataSet
        Get
            Return m_objDB.ExecuteDataTable("select * from ticketdata where `UserID`=" & CStr(Me.ID))
        End Get
    End Property
    Public ReadOnly Property TicketsA(Optional ByVal Seperator As String = "CHAR(0)", Optional ByVal TicketStatus As String = "", Optional ByVal Page As Integer = 0, Optional ByVal PageSize As Integer = 0) As ArrayList
        Get
            Dim sLimit As String
            Dim sWhere As String = ""
            ' TicketStatus is a comma-separated list; an empty string adds no status filter. Each
            ' entry is trimmed, loses one pair of matching single or double quotes, and goes
            ' through CheckString; the entries are then joined into an IN list. For 'Open',
            ' "Closed" the entries become Open and Closed before CheckString.
            If TicketStatus.Length > 0 Then
                Dim parts() As String = TicketStatus.Split(","c)
                For i As Integer = 0 To parts.Length - 1
                    Dim s As String = parts(i).Trim()
                    ' The length check stops a lone quote character from reaching Substring with a
                    ' length of -1, which would throw.
                    If s.Length >= 2 AndAlso ((s.StartsWith("'") AndAlso s.EndsWith("'")) OrElse (s.StartsWith("""") AndAlso s.EndsWith(""""))) Then
                        s = s.Substring(1, s.Length - 2)
                    End If
                    parts(i) = CheckString(s, "")
                Next
                sWhere = " and `Status` in (" & String.Join(",", parts) & ")"
            End If
            ' Page is 1-based: Page 3 with PageSize 20 gives " Limit 40, 20", skipping 40 rows.
            ' Page 0 with a PageSize only caps the count, and both 0 means no limit. A positive
            ' Page with PageSize 0 yields " Limit 0, 0".
            If Page > 0 Then
                sLimit = " Limit " & CStr(PageSize * (Page - 1)) & ", " & CStr(PageSize)
            ElseIf PageSize > 0 Then
                sLimit = " Limit " & CStr(PageSize)
            Else
                sLimit = ""
            End If
            ' The filter passed to modTicket.getTicketsA starts with its own where keyword,
            ' followed by the status filter and then the limit.
            Return modTicket.getTicketsA(m_objDB, Seperator, "where `UserID`=" & CStr(Me.ID) & sWhere & sLimit)
        End Get
    End Property
    Public ReadOnly Property TicketsDS(Optional ByVal TicketID As Integer = 0) As DataSet
        Get
            ' A TicketID of 0 or less returns all of the user's tickets. A positive one narrows
            ' the result to that ticket, and only when this user owns it.
            If TicketID > 0 Then
                Return m_objDB.ExecuteDataTable("select * from tickets where `UserID`=" & CStr(Me.ID) & " and `TicketID` = " & CStr(TicketID))
            Else
                Return m_objDB.ExecuteDataTable("select * from tickets where `UserID`=" & CStr(Me.ID))
            End If
        End Get
    End Property
    Public ReadOnly Property TimersA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Get
            Return m_objDB.GetValues("select CONCAT(`Notes`," & Seperator & ",`TimerID`) from timers where `UserID`=" & CStr(Me.ID))
        End Get
    End Property
    Public ReadOnly Property TimersDS(Optional ByVal TimerID As Integer = 0) As DataSet
        Get
            If TimerID > 0 Then
                ' Each timer row gains a ClientName column, looked up through its ticket's
                ' clientid.
                Return m_objDB.ExecuteDataTable( _
                       "select *, (Select Name from Clients where clientid in" & _
                       " (Select clientid from tickets where ticketid = timers.ticketid)) as ClientName" & _
                       " from timers where `UserID`=" & CStr(Me.ID) & " and `TimerID` = " & CStr(TimerID))
            Else
                Return m_objDB.ExecuteDataTable( _
                       "select *, (Select Name from Clients where clientid in" & _
                       " (Select clientid from tickets where ticketid = timers.ticketid)) as ClientName" & _
                       " from timers where `UserID`=" & CStr(Me.ID))
            End If
        End Get
    End Property
    Public ReadOnly Property TimeSlipsA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Get
            ' Elements read Hours:Mins, separator, TimeSlipID; with Hours 2, Mins 30, ID 7 and the
            ' default separator that is 2:30, NUL, 7.
            Return m_objDB.GetValues("select convert(CONCAT(`Hours`,':',`Mins`," & Seperator & ",`TimeSlipID`) using latin1) from timeslips where `UserID`=" & CStr(Me.ID))
        End Get
    End Property
    Public ReadOnly Property TimeSlipsDS() As DataSet
        Get
            Return m_objDB.ExecuteDataTable("select * from timeslips where `UserID`=" & CStr(Me.ID))
        End Get
    End Property


End Class
