Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions

Imports EvvaLin.Interfaces
Imports MySql.Data
Imports MySql.Data.MySqlClient

''' <summary>
''' Serves as the IControlCenter host that plugins call back into, answering each request from MySQL
''' tables through the shared objPlugin.objdbtmr object and the objPlugin.Get*Info lookups. Read
''' methods take a ByRef structure, fill its value from a table, and leave it unchanged when the
''' guard on IDs or name fails or the query throws. Property, stat and extra-field writes use insert
''' with ON DUPLICATE KEY UPDATE, and script state is written by a delete followed by an insert.
''' SetClient, SetContact and SetTicket build a partial UPDATE from only the fields that carry a
''' value. The number -9999 marks an unset incoming field and also serves as the fallback or failure
''' result, and most methods that touch the database catch and discard errors.
''' </summary>
Friend Class clsAgenthost
    Implements EvvaLin.Interfaces.IControlCenter

#Region "Declarations and things"
    ''' <summary>
    ''' Feature switches set through the IControlCenter properties below; the class only stores and
    ''' returns them, and none of its other members reads them.
    ''' </summary>
    Private mIndicationUsed As Boolean
    Private mIndicationFlagUsed As Boolean
    Private mClientExternalIDUsed As Boolean
    Private mContactExternalIDUsed As Boolean
    Private mClientGUIDUsed As Boolean
    Private mContactGUIDUsed As Boolean
    Private mTicketSync As Boolean


    Public Property ClientExternalIDUsed() As Boolean Implements EvvaLin.Interfaces.IControlCenter.ClientExternalIDUsed
        Get
            Return mClientExternalIDUsed
        End Get
        Set(ByVal Value As Boolean)
            mClientExternalIDUsed = Value
        End Set
    End Property

    Public Property ClientGUIDUsed() As Boolean Implements EvvaLin.Interfaces.IControlCenter.ClientGUIDUsed
        Get
            Return mClientGUIDUsed
        End Get
        Set(ByVal Value As Boolean)
            mClientGUIDUsed = Value
        End Set
    End Property

    Public Property ContactExternalIDUsed() As Boolean Implements EvvaLin.Interfaces.IControlCenter.ContactExternalIDUsed
        Get
            Return mContactExternalIDUsed
        End Get
        Set(ByVal Value As Boolean)
            mContactExternalIDUsed = Value
        End Set
    End Property

    Public Property ContactGUIDUsed() As Boolean Implements EvvaLin.Interfaces.IControlCenter.ContactGUIDUsed
        Get
            Return mContactGUIDUsed
        End Get
        Set(ByVal Value As Boolean)
            mContactGUIDUsed = Value
        End Set
    End Property

    Public Property IndicationFlagUsed() As Boolean Implements EvvaLin.Interfaces.IControlCenter.IndicationFlagUsed
        Get
            Return mIndicationFlagUsed
        End Get
        Set(ByVal Value As Boolean)
            mIndicationFlagUsed = Value
        End Set
    End Property

    Public Property IndicationUsed() As Boolean Implements EvvaLin.Interfaces.IControlCenter.IndicationUsed
        Get
            Return mIndicationUsed
        End Get
        Set(ByVal Value As Boolean)
            mIndicationUsed = Value
        End Set
    End Property

    Public Property TicketSync() As Boolean Implements EvvaLin.Interfaces.IControlCenter.TicketSync
        Get
            Return mTicketSync
        End Get
        Set(ByVal Value As Boolean)
            mTicketSync = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns Nothing on every call, as WindowsList does below, so a plugin gets no form or window
    ''' table from this host.
    ''' </summary>
    Public Function FormMain() As System.Windows.Forms.Form Implements EvvaLin.Interfaces.IControlCenter.FormMain
        Return Nothing
    End Function

    Public Function WindowsList() As System.Collections.Hashtable Implements EvvaLin.Interfaces.IControlCenter.WindowsList
        Return Nothing
    End Function

    ''' <summary>
    ''' The message is accepted and dropped, as in LogMessage below; nothing is shown or recorded.
    ''' </summary>
    Public Sub AlertMessage(ByVal Message As String) Implements EvvaLin.Interfaces.IControlCenter.AlertMessage

    End Sub


    Public Sub LogMessage(ByVal LogMessage As String) Implements EvvaLin.Interfaces.IControlCenter.LogMessage

    End Sub


    Public Sub ReadProperty(ByRef Prop As EvvaLin.Interfaces.EvvaLinProperty) Implements EvvaLin.Interfaces.IControlCenter.ReadProperty
        ' An empty name returns at once, leaving Value as the caller passed it.
        If Prop.Name = "" Then Exit Sub
        ' modTicket.Prop receives the name, the current Value and the shared database object, and
        ' whatever it returns replaces Value.
        Prop.Value = modTicket.Prop(Prop.Name, Prop.Value, objPlugin.objdbtmr)
    End Sub

    Public Sub WriteProperty(ByRef Prop As EvvaLin.Interfaces.EvvaLinProperty) Implements EvvaLin.Interfaces.IControlCenter.WriteProperty
        If Prop.Name = "" Then Exit Sub
        Try
            ' Parameterized upsert: a second write for a name already held under a unique key
            ' overwrites its Value, so writing the same name twice leaves one row with the later
            ' value.
            objPlugin.objdbtmr.Execute("Insert Into Properties (Name,Value) Values(@p0,@p1) On Duplicate Key update Value=VALUES(Value)", Prop.Name, Prop.Value)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ReadStat(ByRef Stat As EvvaLin.Interfaces.EvvaLinStat) Implements EvvaLin.Interfaces.IControlCenter.ReadStat
        ' A stat is keyed by ComputerID and Name; a ComputerID below 1 or an empty name leaves
        ' Count untouched.
        If Stat.ComputerID < 1 Or Stat.Name = "" Then Exit Sub
        Try
            ' The current Count, turned into a string, is passed as GetValue's fallback, so with
            ' Count = 7 and no matching row the result is "7" and CInt gives 7 back; an exception
            ' also leaves Count as it was.
            Stat.Count = CInt(objPlugin.objdbtmr.GetValue("Select Count From ScriptStats Where ComputerID=@p0 and Name=@p1", CStr(Stat.Count), Stat.ComputerID, Stat.Name))
        Catch e As Exception

        End Try
    End Sub

    Public Sub WriteStat(ByRef Stat As EvvaLin.Interfaces.EvvaLinStat) Implements EvvaLin.Interfaces.IControlCenter.WriteStat
        If Stat.ComputerID < 1 Or Stat.Name = "" Then Exit Sub
        Try
            ' CheckString is given the text that must follow the value, here the comma before
            ' Count, and the duplicate-key clause replaces the stored Count with the new one
            ' rather than adding to it.
            objPlugin.objdbtmr.Execute("Insert Into ScriptStats (ComputerID,Name,Count) Values(" & Stat.ComputerID & "," & CheckString(Stat.Name, ",") & Stat.Count & ") On Duplicate Key update Count=VALUES(Count)")
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ReadState(ByRef State As EvvaLin.Interfaces.EvvaLinState) Implements EvvaLin.Interfaces.IControlCenter.ReadState
        ' Script state needs a positive ComputerID and ScriptID plus a non-empty name; otherwise
        ' Value is returned unchanged.
        If State.ComputerID < 1 Or State.ScriptID < 1 Or State.Name = "" Then Exit Sub
        Try
            ' The variable name is lowercased here and in WriteState, so "Path" and "path" address
            ' the same row; the current Value is the fallback when no row exists.
            State.Value = objPlugin.objdbtmr.GetValue("Select Value From ScriptState Where ScriptID=" & State.ScriptID & " and ComputerID=" & State.ComputerID & " and Variable=" & CheckString(State.Name.ToLower, ";"), State.Value)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub WriteState(ByRef State As EvvaLin.Interfaces.EvvaLinState) Implements EvvaLin.Interfaces.IControlCenter.WriteState
        If State.ComputerID < 1 Or State.ScriptID < 1 Or State.Name = "" Then Exit Sub
        Try
            ' Deleting first keeps a single row per ScriptID, ComputerID and lowercased name,
            ' because the insert that follows has no duplicate-key clause.
            objPlugin.objdbtmr.Execute("Delete From ScriptState Where ScriptID=" & State.ScriptID & " and ComputerID=" & State.ComputerID & " and Variable=" & CheckString(State.Name.ToLower, ";"))
            ' Values are listed without column names, so they follow the table's column order:
            ' ScriptID, ComputerID, variable name, value, with the closing parenthesis passed as
            ' the text after the value.
            objPlugin.objdbtmr.Execute("Insert Into ScriptState Values(" & State.ScriptID & "," & State.ComputerID & "," & CheckString(State.Name.ToLower, ",") & CheckString(State.Value, ")"))
        Catch ex As Exception

        End Try
    End Sub


    Public Sub ReadExtraData(ByVal ID As Integer, ByRef Data As EvvaLin.Interfaces.EvvaLinExtraData) Implements EvvaLin.Interfaces.IControlCenter.ReadExtraData
        ' The ID argument is matched against the ID column and Data.ID against ExtraFieldID; both
        ' must be positive or Value is left as passed.
        If Data.ID < 1 Or ID < 1 Then Exit Sub
        Try
            ' No matching row yields the string "-9999" instead of keeping the old Value, unlike
            ' ReadStat and ReadState.
            Data.Value = objPlugin.objdbtmr.GetValue("Select Value From Extrafielddata where ID=" & ID & " And ExtraFieldID=" & Data.ID, "-9999")
        Catch ex As Exception

        End Try
    End Sub

    Public Sub WriteExtraData(ByVal ID As Integer, ByRef Data As EvvaLin.Interfaces.EvvaLinExtraData) Implements EvvaLin.Interfaces.IControlCenter.WriteExtraData
        If Data.ID < 1 Or ID < 1 Then Exit Sub
        Try
            ' When the insert hits an existing key, the duplicate-key clause overwrites Value; for
            ' example ID 4, field 2 and value "Gold" either adds that row or replaces the stored
            ' value with "Gold".
            Dim SQL As String = "Insert Into extrafielddata (ID,ExtraFieldID,Value) Values("
            SQL &= ID & ","
            SQL &= Data.ID & ","
            SQL &= CheckString(Data.Value, ")") & " on duplicate key update Value=Values(Value);"
            objPlugin.objdbtmr.Execute(SQL)
        Catch ex As Exception

        End Try
    End Sub


    Public Function SendCommand(ByVal ComputerID As Integer, ByVal CmdID As Integer, ByVal Parameters As String) As Integer Implements EvvaLin.Interfaces.IControlCenter.SendCommand
        ' Computer or command IDs below 1 return -9999 without touching the table, the same value
        ' returned when the insert throws.
        If ComputerID < 1 Or CmdID < 1 Then Return -9999
        Try
            ' ExecuteL is the call SetSQLWithID also uses, and its result is returned directly as
            ' this method's integer; every value is written as a quoted literal and FastTalk is
            ' always '0'.
            Return objPlugin.objdbtmr.ExecuteL("Insert Into commands (ComputerID, Command, Parameters, FastTalk) values ('" & ComputerID & "', '" & CmdID & "', '" & CheckString(Parameters, "") & "','0')")
        Catch e As Exception
            Return -9999
        End Try
    End Function

    Public Function SQLConnection() As String Implements EvvaLin.Interfaces.IControlCenter.SQLConnection
        ' Returns an empty string for any caller, so plugins get no connection string from this
        ' host.
        Return ""
    End Function

    Public Function GetCommandOutput(ByVal CmdID As Integer) As String Implements EvvaLin.Interfaces.IControlCenter.GetCommandOutput
        Try
            ' MySQL IF returns Output only once Status is above 2 and the literal 'Waiting' before
            ' that, so a caller can poll with a CMDID such as one SendCommand returned; an unknown
            ' CMDID yields "-9999", and an exception lets the function end with Nothing.
            Return objPlugin.objdbtmr.GetValue("Select IF(Status>2,Output,'Waiting') from commands Where CMDID=" & CmdID, "-9999")
        Catch e As Exception

        End Try
    End Function

    Public Function GetClient(ByVal ID As Integer) As EvvaLin.Interfaces.ClientInfo Implements EvvaLin.Interfaces.IControlCenter.GetClient
        ' Client and contact lookups reject IDs below 1, while the lookups below reject only 0, so
        ' a negative user, ticket, location, computer, group or device ID is still passed to
        ' objPlugin.
        If ID < 1 Then Return Nothing
        Return objPlugin.GetClientInfo(ID)
    End Function

    Public Function GetContact(ByVal ID As Integer) As EvvaLin.Interfaces.ContactInfo Implements EvvaLin.Interfaces.IControlCenter.GetContact
        If ID < 1 Then Return Nothing
        Return objPlugin.GetContactInfo(ID)
    End Function

    Public Function GetUser(ByVal ID As Integer) As EvvaLin.Interfaces.UserInfo Implements EvvaLin.Interfaces.IControlCenter.GetUser
        If ID = 0 Then Return Nothing
        Return objPlugin.GetUserInfo(ID)
    End Function

    Public Function GetTicket(ByVal ID As Integer) As EvvaLin.Interfaces.TicketInfo Implements EvvaLin.Interfaces.IControlCenter.GetTicket
        If ID = 0 Then Return Nothing
        Return objPlugin.GetTicketInfo(ID)
    End Function

    Public Function GetLocation(ByVal ID As Integer) As EvvaLin.Interfaces.LocationInfo Implements EvvaLin.Interfaces.IControlCenter.GetLocation
        If ID = 0 Then Return Nothing
        Return objPlugin.GetLocationInfo(ID)
    End Function

    Public Function GetComputer(ByVal ID As Integer) As EvvaLin.Interfaces.ComputerInfo Implements EvvaLin.Interfaces.IControlCenter.GetComputer
        If ID = 0 Then Return Nothing
        Return objPlugin.GetComputerInfo(ID)
    End Function

    Public Function GetGroup(ByVal ID As Integer) As EvvaLin.Interfaces.GroupInfo Implements EvvaLin.Interfaces.IControlCenter.GetGroup
        If ID = 0 Then Return Nothing
        Return objPlugin.GetGroupInfo(ID)
    End Function

    Public Function GetDevice(ByVal ID As Integer) As EvvaLin.Interfaces.DeviceInfo Implements EvvaLin.Interfaces.IControlCenter.GetDevice
        If ID = 0 Then Return Nothing
        Return objPlugin.GetDeviceInfo(ID)
    End Function

    Public Function GetSQL(ByVal SQL As String) As String Implements EvvaLin.Interfaces.IControlCenter.GetSQL
        Try
            ' Runs any caller-supplied scalar query; "-9999" is the fallback when it yields no
            ' value and Nothing comes back when it throws, so callers must tell the two apart.
            Return objPlugin.objdbtmr.GetValue(SQL, "-9999")
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    Public Sub SetSQL(ByVal SQL As String) Implements EvvaLin.Interfaces.IControlCenter.SetSQL
        Try
            ' Errors are discarded, so a caller cannot tell a failed statement from one that
            ' succeeded.
            objPlugin.objdbtmr.Execute(SQL)
        Catch e As Exception

        End Try
    End Sub

    Public Function SetSQLWithID(ByVal SQL As String) As Integer Implements EvvaLin.Interfaces.IControlCenter.SetSQLWithID
        Try
            ' On an exception the function falls out of the Catch and returns the Integer default
            ' 0.
            Return objPlugin.objdbtmr.ExecuteL(SQL)
        Catch e As Exception

        End Try
    End Function

    Public Sub QueueScript(ByVal ID As Integer, ByVal DataType As EvvaLin.Interfaces.IDDataTypes, ByVal ScriptID As Integer, ByVal Parameters As String, ByVal RunTime As Date, ByVal repeat As Boolean) Implements EvvaLin.Interfaces.IControlCenter.QueueScript
        Try
            ' DataType picks which of the four positional IDs (computer, location, client, group)
            ' receives ID and the rest get 0; typeLocation with ID 12 passes 0, 12, 0, 0, and any
            ' other type, such as typeTicket, passes all zeros.
            modScript.RunScript(objPlugin.objdbtmr, ScriptID, RunTime, If(DataType = IDDataTypes.typeComputer, ID, 0), If(DataType = IDDataTypes.typeLocation, ID, 0), If(DataType = IDDataTypes.typeClient, ID, 0), If(DataType = IDDataTypes.typeGroup, ID, 0), False, Parameters, repeat)
        Catch e As Exception

        End Try
    End Sub

    Public Function SetClient(ByVal CI As EvvaLin.Interfaces.ClientInfo) As Boolean Implements EvvaLin.Interfaces.IControlCenter.SetClient
        Try
            ' A ClientID below 1 returns False before any SQL is built.
            If CI.ClientID < 1 Then
                Return False
            End If

            ' Each field is appended only when set, strings when not Nothing and numbers when not
            ' -9999; CheckString is handed a trailing comma, except Comment, which comes last and
            ' gets a space instead.
            Dim SQL As String = "Update clients SET "
            If CI.FirstName IsNot Nothing Then SQL &= "FirstName=" & CheckString(CI.FirstName, ",")
            If CI.Name IsNot Nothing Then SQL &= "Name=" & CheckString(CI.Name, ",")
            If CI.LastName IsNot Nothing Then SQL &= "LastName=" & CheckString(CI.LastName, ",")
            If CI.Company IsNot Nothing Then SQL &= "Company=" & CheckString(CI.Company, ",")
            If CI.Address1 IsNot Nothing Then SQL &= "Address1=" & CheckString(CI.Address1, ",")
            If CI.Address2 IsNot Nothing Then SQL &= "Address2=" & CheckString(CI.Address2, ",")
            If CI.City IsNot Nothing Then SQL &= "City=" & CheckString(CI.City, ",")
            If CI.State IsNot Nothing Then SQL &= "State=" & CheckString(CI.State, ",")
            If CI.Zipcode IsNot Nothing Then SQL &= "Zip=" & CheckString(CI.Zipcode, ",")
            If CI.Country IsNot Nothing Then SQL &= "Country=" & CheckString(CI.Country, ",")
            If CI.ExternalID <> -9999 Then SQL &= "ExternalID=" & CI.ExternalID & ","
            If CI.Phone IsNot Nothing Then SQL &= "Phone=" & CheckString(CI.Phone, ",")
            If CI.Fax IsNot Nothing Then SQL &= "Fax=" & CheckString(CI.Fax, ",")
            If CI.GUID IsNot Nothing Then SQL &= "`GUID`=" & CheckString(CI.GUID, ",")
            If CI.SupportMins <> -9999 Then SQL &= "SupportMins=" & CI.SupportMins & ","
            If CI.Flags <> -9999 Then SQL &= "Flags=" & CI.Flags & ","
            If CI.Comment IsNot Nothing Then SQL &= "Comment=" & CheckString(CI.Comment, " ")

            ' TrimEnd removes the comma left by the last appended field; for client 5 with only
            ' Name "Acme" and Flags 3 set, the statement ends "Flags=3 Where ClientID=5".
            SQL = SQL.TrimEnd(","c) & " Where ClientID=" & CI.ClientID
            ' A result below 1 from Execute returns False and skips the plugin notifications.
            If objPlugin.objdbtmr.Execute(SQL) < 1 Then Return False

            ' Each client plugin receives a freshly read ClientInfo rather than the partial
            ' argument, so it sees stored values for fields left unset; a plugin that throws stops
            ' the loop for the rest, but the method still returns True.
            Try
                For Each myPlugin As EvvaLin.Interfaces.IClient In objPlugin.ClientPlugin
                    myPlugin.UpdateClient(objPlugin.GetClientInfo(CI.ClientID))
                Next myPlugin
            Catch e As Exception

            End Try
        Catch e As Exception
            Return False
        End Try

        Return True
    End Function

    Public Function SetContact(ByVal ci As EvvaLin.Interfaces.ContactInfo) As Boolean Implements EvvaLin.Interfaces.IControlCenter.SetContact
        Try
            If ci.ContactID < 1 Then
                Return False
            End If

            ' Built the same way as SetClient, with ClientID and LocationID skipped at -9999, and
            ' netbiosname placed last with a space after it so the comma trim only matters when it
            ' is Nothing.
            Dim SQL As String = "Update Contacts SET "
            If ci.ClientID <> -9999 Then SQL &= "ClientID=" & ci.ClientID & ","
            If ci.LocationID <> -9999 Then SQL &= "LocationID=" & ci.LocationID & ","
            If ci.FirstName IsNot Nothing Then SQL &= "firstname=" & CheckString(ci.FirstName, ",")
            If ci.LastName IsNot Nothing Then SQL &= "lastname=" & CheckString(ci.LastName, ",")
            If ci.Address1 IsNot Nothing Then SQL &= "address1=" & CheckString(ci.Address1, ",")
            If ci.Address2 IsNot Nothing Then SQL &= "address2=" & CheckString(ci.Address2, ",")
            If ci.City IsNot Nothing Then SQL &= "city=" & CheckString(ci.City, ",")
            If ci.State IsNot Nothing Then SQL &= "state=" & CheckString(ci.State, ",")
            If ci.Zipcode IsNot Nothing Then SQL &= "zip=" & CheckString(ci.Zipcode, ",")
            If ci.Phone IsNot Nothing Then SQL &= "phone=" & CheckString(ci.Phone, ",")
            If ci.Cell IsNot Nothing Then SQL &= "cell=" & CheckString(ci.Cell, ",")
            If ci.Fax IsNot Nothing Then SQL &= "fax=" & CheckString(ci.Fax, ",")
            If ci.Pager IsNot Nothing Then SQL &= "pager=" & CheckString(ci.Pager, ",")
            If ci.Email IsNot Nothing Then SQL &= "email=" & CheckString(ci.Email, ",")
            If ci.MSN IsNot Nothing Then SQL &= "msn=" & CheckString(ci.MSN, ",")
            If ci.ExternalID <> -9999 Then SQL &= "ExternalID=" & ci.ExternalID & ","
            If ci.AIM IsNot Nothing Then SQL &= "aim=" & CheckString(ci.AIM, ",")
            If ci.ICQ IsNot Nothing Then SQL &= "icq=" & CheckString(ci.ICQ, ",")
            If ci.NetBiosName IsNot Nothing Then SQL &= "netbiosname=" & CheckString(ci.NetBiosName, " ")

            ' When no row matches the ContactID, Execute reports fewer than 1 row and False is
            ' returned without notifying plugins.
            SQL = SQL.TrimEnd(","c) & " WHERE ContactID=" & ci.ContactID
            If objPlugin.objdbtmr.Execute(SQL) < 1 Then Return False

            ' Contact plugins get a re-read ContactInfo; an exception anywhere in the outer Try
            ' ends in the Function's Boolean default False, because that Catch has no Return.
            Try
                For Each myPlugin As EvvaLin.Interfaces.IContact In objPlugin.ContactPlugin
                    myPlugin.UpdateContact(objPlugin.GetContactInfo(ci.ContactID))
                Next myPlugin
            Catch e As Exception

            End Try

            Return True

        Catch e As Exception

        End Try
    End Function

    Public Function SetTicket(ByVal Ticket As EvvaLin.Interfaces.TicketInfo) As Boolean Implements EvvaLin.Interfaces.IControlCenter.SetTicket
        ' Numeric fields are skipped at -9999 and string fields at Nothing, as in SetClient.
        Dim SQL As String = "Update Tickets set "
        If Ticket.Priority <> -9999 Then SQL &= "Priority=" & Ticket.Priority & ","
        If Ticket.ClientID <> -9999 Then SQL &= "ClientID=" & Ticket.ClientID & ","
        If Ticket.LocationID <> -9999 Then SQL &= "LocationID=" & Ticket.LocationID & ","
        If Ticket.Level <> -9999 Then SQL &= "Level=" & Ticket.Level & ","
        If Ticket.ExternalID <> -9999 Then SQL &= "ExternalID=" & Ticket.ExternalID & ","
        If Ticket.ComputerID <> -9999 Then SQL &= "ComputerID=" & Ticket.ComputerID & ","
        If Ticket.Category <> -9999 Then SQL &= "Category=" & Ticket.Category & ","
        If Ticket.ProjectID <> -9999 Then SQL &= "ProjectID=" & Ticket.ProjectID & ","
        ' DueDate is written only when it is later than StartedDate, so leaving it equal to
        ' StartedDate, as when both keep their default, keeps the stored due date; the format
        ' string gives a year-month-day hour:minute:second text that MySQL reads as a datetime.
        If Ticket.DueDate > Ticket.StartedDate Then SQL &= "DueDate=" & CheckString(Ticket.DueDate.ToString("yyyy-MM-dd HH:mm:ss"), ",")
        If Ticket.Subject IsNot Nothing Then SQL &= "Subject=" & CheckString(Ticket.Subject, ",")
        If Ticket.RequestorEmail IsNot Nothing Then SQL &= "RequestorEmail=" & CheckString(Ticket.RequestorEmail, ",")
        ' CCEmail is last and ends with a space, so the comma trim below only acts when it is
        ' Nothing.
        If Ticket.CCEmail IsNot Nothing Then SQL &= "CCEmail=" & CheckString(Ticket.CCEmail, " ")


        SQL = SQL.TrimEnd(","c) & " where TicketID=" & Ticket.TicketID
        ' There is no Try here, so an exception from Execute reaches the caller; otherwise True
        ' means at least one row was affected.
        Return objPlugin.objdbtmr.Execute(SQL) > 0
    End Function

    Public Function SetLocation(ByVal Location As EvvaLin.Interfaces.LocationInfo) As Boolean Implements EvvaLin.Interfaces.IControlCenter.SetLocation
        Try
            For Each myPlugin As EvvaLin.Interfaces.IClient In objPlugin.ClientPlugin
            Next myPlugin
        Catch e As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' SetComputer, SetGroup and SetDevice write nothing and return False for every argument.
    ''' </summary>
    Public Function SetComputer(ByVal Computer As EvvaLin.Interfaces.ComputerInfo) As Boolean Implements EvvaLin.Interfaces.IControlCenter.SetComputer

        Return False
    End Function

    Public Function SetGroup(ByVal Group As EvvaLin.Interfaces.GroupInfo) As Boolean Implements EvvaLin.Interfaces.IControlCenter.SetGroup

        Return False
    End Function

    Public Function SetDevice(ByVal Device As EvvaLin.Interfaces.DeviceInfo) As Boolean Implements EvvaLin.Interfaces.IControlCenter.SetDevice

        Return False
    End Function

    Public Function GetID(ByVal Name As String, ByVal DataType As EvvaLin.Interfaces.IDDataTypes, ByVal StrictMode As Boolean) As Integer Implements EvvaLin.Interfaces.IControlCenter.GetID
        ' An empty name returns -9999 without a query; StrictMode selects exact "=" matching,
        ' otherwise SQL LIKE applies, so % and _ in Name act as wildcards and "web%" matches a
        ' computer named "web01".
        If Name = "" Then Return -9999
        Try
            Dim comparison As String = " Like "
            If StrictMode Then
                comparison = " = "
            End If
            ' Each type maps to its own table and column: contacts match lastName, tickets match
            ' Subject, and the typeCulture cases search ExtraField with Form 1 to 6 for client,
            ' location, contact, device, computer and ticket; a type with no Case falls out of the
            ' Select and returns the Integer default 0.
            Select Case DataType
                Case EvvaLin.Interfaces.IDDataTypes.typeClient
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ClientID From Clients Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeComputer
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ComputerID From Computers Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeContact
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ContactID From Contacts Where lastName" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeCustomCommand
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ID From Customcommands Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeGroup
                    Return CInt(objPlugin.objdbtmr.GetValue("Select GroupID From mastergroups Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeLocation
                    Return CInt(objPlugin.objdbtmr.GetValue("Select LocationID From Locations Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeSchedule
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ScheduleID From Schedules Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeScript
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ScriptID From Scripts Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeSensorCheck
                    Return CInt(objPlugin.objdbtmr.GetValue("Select SensID From SensorChecks Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeSupplierOrderTemplate
                    Return CInt(objPlugin.objdbtmr.GetValue("Select TemplateID From Templates Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeTicket
                    Return CInt(objPlugin.objdbtmr.GetValue("Select TicketID From Tickets Where Subject" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeToolboxApplication
                    Return CInt(objPlugin.objdbtmr.GetValue("Select AppID From AvailableApps Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeUser
                    Return CInt(objPlugin.objdbtmr.GetValue("Select UserID From Users Where Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeCultureClient
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ID From ExtraField Where Form=1 and Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeCultureLocation
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ID From ExtraField Where Form=2 and Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeCultureContact
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ID From ExtraField Where Form=3 and Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeCultureDevice
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ID From ExtraField Where Form=4 and Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeCultureComputer
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ID From ExtraField Where Form=5 and Name" & comparison & CheckString(Name, ";"), "-9999"))
                Case EvvaLin.Interfaces.IDDataTypes.typeCultureTicket
                    Return CInt(objPlugin.objdbtmr.GetValue("Select ID From ExtraField Where Form=6 and Name" & comparison & CheckString(Name, ";"), "-9999"))
            End Select
        Catch e As Exception
            ' A query or CInt failure returns -9999, the same value a missing row gives through
            ' the "-9999" fallback.
            Return -9999
        End Try
    End Function


    Public Function GetDataSet(ByVal SQL As String) As System.Data.DataSet Implements EvvaLin.Interfaces.IControlCenter.GetDataSet
        Try
            ' Any exception returns Nothing, as GetValues does below, so callers check for Nothing
            ' before using the result.
            Return objPlugin.objdbtmr.ExecuteDataTable(SQL)
        Catch e As Exception
            Return Nothing
        End Try
    End Function


    Public Function GetValues(ByVal SQL As String) As System.Collections.ArrayList Implements EvvaLin.Interfaces.IControlCenter.GetValues
        Try
            Return objPlugin.objdbtmr.GetValues(SQL)
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetReadingView(ByVal ID As Integer, ByVal HTML As Boolean) As String Implements EvvaLin.Interfaces.IControlCenter.GetReadingView
        ' Returns an empty string whatever the ID and HTML flag.
        Return ""
    End Function
End Class
