' Finds plugin assemblies in the plugin folder under %Programfiles% and admits each file whose
' digest is listed in the AuthorizedPlugins property. Instances of the admitted types are sorted
' into one alert table and four typed lists. The constructor loads the plugins, Initialize then
' hands every stored plugin the shared host, and DecommissionPlugins shuts them down.
' DoPluginMisses works through the queued PluginCalls rows, turning each one into a plugin
' callback, and the Get...Info functions read one database row into the record types the plugins
' receive. ImportClients and ImportContacts run the other way: they write plugin-supplied records
' into the database and push the reread rows back out to every plugin of that kind. All database
' access goes through objdbtmr.
Option Strict Off
Option Explicit On
Imports System.IO
''' <summary>
''' The ComClass attribute publishes the class to COM under the three identifier constants below,
''' alongside the assembly-level ComVisible(True).
''' </summary>
<ComClass(clsPlugin.ClassId, clsPlugin.InterfaceId, clsPlugin.EventsId)> _
Public Class clsPlugin

#Region "COM GUIDs"
    ''' <summary>
    ''' COM callers find the class, its interface and its event interface by these values, so they
    ''' must stay fixed once clients have registered against them.
    ''' </summary>
    Public Const ClassId As String = "22713FD8-AD33-42A1-830C-E5D54B899042"
    Public Const InterfaceId As String = "426D4E4E-E01E-4684-B065-A395C35F37B7"
    Public Const EventsId As String = "A679501C-14EE-421C-AD1A-A220FE918C8B"
#End Region

	''' <summary>
	''' Holds the alert plugins, keyed by the Integer that PluginInterfaceAlertKeyProvider supplies.
	''' DoPluginMisses looks them up with a negative PluginType, so a row whose type has no entry
	''' ends up in the alert Catch.
	''' </summary>
	Friend AlertPlugin As New Hashtable
	''' <summary>
	''' Sync, client, contact and ticket plugins are kept in plain lists. LoadPlugins fills them
	''' through each definition's InstanceTracker, so one object may sit in several lists.
	''' </summary>
	Friend SyncPlugin As New ArrayList
	Friend ClientPlugin As New ArrayList
	Friend ContactPlugin As New ArrayList
	Friend TicketPlugin As New ArrayList
	''' <summary>
	''' This one host object is shared by every plugin. It exists from construction on, but plugins
	''' only receive it through Initialize.
	''' </summary>
	Friend PluginHost As clsAgenthost
	''' <summary>
	''' The database helper behind every query in the class. LoadPlugins, DoPluginMisses, the
	''' readers and the imports all need it set.
	''' </summary>
	Friend objdbtmr As clsDB

#Region "Properties"
	''' <summary>
	''' objdbtmr must be assigned before LoadPlugins, because loading reads AuthorizedPlugins
	''' through it. Plugins come out of the constructor created but not initialized, and Initialize
	''' must be called separately. The new instance becomes modTicket.objPlugin, the one that
	''' DoPluginMisses, the imports, clsAgenthost and the ticket notice reach.
	''' </summary>
	Public Sub New(ByVal DB As clsDB)
		objdbtmr = DB
        PluginHost = New clsAgenthost()

		LoadPlugins()
		objPlugin = Me
	End Sub
#End Region

    ''' <summary>
    ''' Every plugin gets the same PluginHost. A plugin whose Initialize throws is logged and passed
    ''' over, and the others are still initialized. An object that sits in several lists
    ''' receives Initialize once per list.
    ''' </summary>
    Public Sub Initialize()
		' The outer Try only sees failures outside a plugin's own Initialize, for example an
		' element that cannot be cast to the loop's interface. Such a failure silently ends all
		' remaining loops.
		Try
			For Each p As EvvaLin.Interfaces.IAlert In AlertPlugin.Values
                ' AddressOf binds a delegate to this particular instance's Initialize. That lets
                ' InitializePlugin wrap each call in its own Try, so one failure does not stop the
                ' loop.
                InitializePlugin(AddressOf p.Initialize)
			Next

			For Each p As EvvaLin.Interfaces.ISync In SyncPlugin
                InitializePlugin(AddressOf p.Initialize)
			Next

			For Each p As EvvaLin.Interfaces.IClient In ClientPlugin
                InitializePlugin(AddressOf p.Initialize)
			Next

			For Each p As EvvaLin.Interfaces.IContact In ContactPlugin
                InitializePlugin(AddressOf p.Initialize)
			Next

			For Each p As EvvaLin.Interfaces.ITicket In TicketPlugin
                InitializePlugin(AddressOf p.Initialize)
			Next
		Catch ex As Exception
		End Try
	End Sub

    ''' <summary>
    ''' Gives one plugin the host, and logs and passes over a plugin whose Initialize throws.
    ''' </summary>
    Private Sub InitializePlugin(ByVal pluginInitialize As Action(Of EvvaLin.Interfaces.IControlCenter))
        Try
            pluginInitialize(PluginHost)
        Catch ex As Exception
            LogEvent("Plugin Initialize Error: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The order differs from Initialize: alert, client, sync, contact, ticket. Here the first
    ''' exception ends the whole sequence without logging.
    ''' </summary>
    Public Sub DecommissionPlugins()
        Try
            For Each p As EvvaLin.Interfaces.IAlert In AlertPlugin.Values
                p.Decommision()
            Next

            For Each p As EvvaLin.Interfaces.IClient In ClientPlugin
                p.Decommision()
            Next

            For Each p As EvvaLin.Interfaces.ISync In SyncPlugin
                p.Decommision()
            Next

            For Each p As EvvaLin.Interfaces.IContact In ContactPlugin
                p.Decommision()
            Next

            For Each p As EvvaLin.Interfaces.ITicket In TicketPlugin
                p.Decommision()
            Next

        Catch ex As Exception

        End Try
    End Sub

    Public Sub LogEvent(ByVal t As String)
    End Sub
    ''' <summary>
    ''' Replays queued plugin notifications. Every PluginCalls row older than the moment of the call
    ''' is read oldest first and dispatched on PluginType: 1 client, 2 location, 3 contact, 4
    ''' ticket, and negative values go to an alert. Any other value is ignored. Each row is then
    ''' deleted, whether or not its callback succeeded.
    ''' </summary>
    Public Sub DoPluginMisses()
        ' One cutoff serves both the select and the delete. Rows whose LastDate is at or after
        ' this instant are neither read nor deleted, so they wait for the next pass. The
        ' yyyy-MM-dd HH:mm:ss text form compares in time order.
        Dim cutoff As DateTime = Now()
        Dim rs As DataSet = objdbtmr.ExecuteDataTable("Select * From PluginCalls Where LastDate<'" + cutoff.ToString("yyyy-MM-dd HH:mm:ss") + "' Order By LastDate")
        ' An empty or missing result skips the dispatch but still reaches the delete. If rs is
        ' Nothing, its Dispose throws inside its own Try.
        If Not rs Is Nothing AndAlso rs.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In rs.Tables(0).Rows
                ' CInt on PluginType runs outside any Try. A NULL or non-numeric value throws out
                ' of the method before the delete, which leaves every queued row in place.
                Select Case CInt(dr("PluginType"))
                    Case 1 'Client
                        LogEvent("Plugin Client Missed: " + CStr(CInt(dr("ID"))))
                        Try
                            For Each p As EvvaLin.Interfaces.IClient In objPlugin.ClientPlugin
                                ' GetClientInfo runs once per client plugin, so each plugin
                                ' receives its own freshly read record for the row's ID.
                                p.UpdateClient(objPlugin.GetClientInfo(CInt(dr("ID"))))
                            Next
                            ' Exit Select leaves the case after the loop. An exception skips it
                            ' and lands in the empty Catch, so a failing client plugin also stops
                            ' the client plugins after it for this row.
                            Exit Select
                        Catch ex As Exception
                        End Try
                    Case 2 'location
                        LogEvent("Plugin location Missed: " + CStr(CInt(dr("ID"))))

                        Try
                            For Each p As EvvaLin.Interfaces.IClient In objPlugin.ClientPlugin
                                ' Location rows also go to the client plugins, because IClient
                                ' carries UpdateLocation. Here ID is a LocationID.
                                p.UpdateLocation(objPlugin.GetLocationInfo(CInt(dr("ID"))))
                            Next
                            Exit Select
                        Catch ex As Exception
                        End Try
                    Case 3 'contact
                        LogEvent("Plugin Contact Missed: " + CStr(CInt(dr("ID"))))

                        Try
                            For Each p As EvvaLin.Interfaces.IContact In objPlugin.ContactPlugin
                                ' Here ID is a ContactID. The empty Catch below means a failure in
                                ' this case is not reported.
                                p.UpdateContact(objPlugin.GetContactInfo(CInt(dr("ID"))))
                            Next
                            Exit Select
                        Catch ex As Exception
                        End Try

                    Case 4 'Ticket updated
                        LogEvent("Plugin Ticket Missed: " + CStr(CInt(dr("ID"))))
                        Dim tkinfo As EvvaLin.Interfaces.TicketInfo
                        Try
                            For Each itkt As EvvaLin.Interfaces.ITicket In objPlugin.TicketPlugin
                                ' The ticket is reread for every plugin, so each plugin gets a
                                ' separate TicketInfo object.
                                tkinfo = objPlugin.GetTicketInfo(CInt(dr("ID")))
                                ' Param1 and Param4 are parsed as integers from their text, while
                                ' Param2 and Param3 are passed as strings. A non-numeric Param1 or
                                ' Param4 throws, is reported by the Catch below, and ends this row
                                ' for the remaining ticket plugins.
                                itkt.UpdateTicket(tkinfo, CInt(dr("Param1").ToString()), dr("Param2").ToString(), dr("Param3").ToString(), CInt(dr("Param4").ToString()))
                            Next
                            Exit Select
                        Catch ex As Exception
                            LogEvent("Plugin Ticket Plugin Error: " + ex.Message)

                        End Try

                    Case Else
                        ' An alert is queued with a negative PluginType, which is also its key
                        ' into AlertPlugin, and ID names the contact to alert. Zero and values
                        ' above 4 fall through here and are simply deleted with the rest.
                        If CInt(dr("PluginType")) < 0 Then
                            LogEvent("Plugin Alert Missed: " + CStr(CInt(dr("PluginType"))))
                            Try
                                ' A type with no registered alert gives Nothing from the
                                ' Hashtable. ExecuteAlert then throws, and the Catch passes the
                                ' message to LogEvent.
                                Dim ialert As EvvaLin.Interfaces.IAlert = CType(objPlugin.AlertPlugin(CInt(dr("PluginType"))), EvvaLin.Interfaces.IAlert)
                                Dim contact As EvvaLin.Interfaces.ContactInfo = objPlugin.GetContactInfo(CInt(dr("ID")))

                                ' Unlike the ticket case, Param1 and Param2 are the integer
                                ' arguments here, and Param3 and Param4 the strings.
                                ialert.ExecuteAlert(contact, CInt(dr("Param1")), CInt(dr("Param2")), dr("Param3").ToString(), dr("Param4").ToString())

                                contact = Nothing
                            Catch ex As Exception
                                LogEvent("Plugin Alert Plugin Error: " + ex.Message)
                            End Try
                        End If
                End Select
            Next
        End If
        Try
            rs.Dispose()
        Catch

        End Try
        rs = Nothing
        ' Runs only after every row has been dispatched. A failed callback is not retried, because
        ' its row is removed here as well.
        objdbtmr.Execute("Delete From PluginCalls Where LastDate<'" + cutoff.ToString("yyyy-MM-dd HH:mm:ss") + "'")
    End Sub
    ''' <summary>
    ''' Returns the base64 digest that clsEvvaLinHash computes over the file's bytes. This is the
    ''' form LoadPlugins compares against the AuthorizedPlugins entries. A missing file gives an
    ''' empty string.
    ''' </summary>
    Public Function MD5hash(ByVal FileName As String) As String
        MD5hash = ""
        If Not File.Exists(FileName) Then
            Return MD5hash
        End If

        Dim fileBuf As Byte()
        Dim ans As FileStream = File.OpenRead(FileName)
        ReDim fileBuf(CInt(ans.Length))
        ans.Read(fileBuf, 0, fileBuf.Length)
        ans.Close()
        ans = Nothing

        Dim HashTool As New clsEvvaLinHash

        Try
            ' The whole buffer is passed to ComputeHash in one call, and GetDigestBytes then reads
            ' the result.
            HashTool.ComputeHash(fileBuf)
            ' This is a base64 string for easy transmitiong
            Return (System.Convert.ToBase64String(HashTool.GetDigestBytes()))
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Scans the plugin folder and stores instances of qualifying types. A file qualifies when its
    ''' digest is listed in AuthorizedPlugins, or the property is exactly DEVMODE, and it has at
    ''' least one public concrete IPlugin type. Every public concrete type in that file that matches
    ''' one of the five definitions is then created once and offered to all definitions. A failure
    ''' inside one file skips only that file.
    ''' </summary>
    Public Sub LoadPlugins()
        Dim I As Integer

        'create a array of every time we want to check for.  Like what is a ISyncPlugin, a IAlertPlugin
        Dim loadingTypes() As IPluginInterfaceDefinition = New IPluginInterfaceDefinition() { _
                    New PluginInterfaceComplexDefinition(Of EvvaLin.Interfaces.IAlert, Integer, PluginInterfaceAlertKeyProvider)() With {.LoadingName = "alert", .InstanceTracker = AlertPlugin}, _
                    New PluginInterfaceSimpleDefinition(Of EvvaLin.Interfaces.ISync)() With {.LoadingName = "sync", .InstanceTracker = SyncPlugin}, _
                    New PluginInterfaceSimpleDefinition(Of EvvaLin.Interfaces.IClient)() With {.LoadingName = "client", .InstanceTracker = ClientPlugin}, _
                    New PluginInterfaceSimpleDefinition(Of EvvaLin.Interfaces.IContact)() With {.LoadingName = "contact", .InstanceTracker = ContactPlugin}, _
                    New PluginInterfaceSimpleDefinition(Of EvvaLin.Interfaces.ITicket)() With {.LoadingName = "ticket", .InstanceTracker = TicketPlugin} _
                    }

        Try
            Dim Md5s As New ArrayList

            ' Entries are separated by '|'. A missing property yields the default -9999, which no
            ' base64 digest can equal because that alphabet has no '-'. In that case only DEVMODE
            ' lets files through.
            Dim PluginMd5s As String = objdbtmr.GetValue("Select Value from Properties where `Name` = 'AuthorizedPlugins'", "-9999")
            Md5s.AddRange(PluginMd5s.Split("|"c))
            ' Without this folder nothing is loaded and all five collections stay empty, so
            ' Initialize and the callbacks have nothing to call.
            If IO.Directory.Exists(Environment.ExpandEnvironmentVariables("%Programfiles%\Evvalin\Plugins\")) = False Then
                Return
            End If
            ' GetFileSystemEntries also returns directories whose names match *.dll. Such an entry
            ' gets an empty digest, then fails in LoadFrom, and the per-file Catch absorbs the
            ' failure.
            Dim FileEntries() As String = IO.Directory.GetFileSystemEntries(Environment.ExpandEnvironmentVariables("%Programfiles%\Evvalin\Plugins\"), "*.dll")
            For I = 0 To FileEntries.Length - 1
                Try
                    'skip over our interface files
                    If FileEntries(I).EndsWith("interfaces.dll") Then
                        ' EndsWith is case-sensitive here. Only names ending in lowercase
                        ' interfaces.dll are skipped; a differently cased name is hashed and
                        ' loaded like any other file.
                        Continue For
                    End If
                    ' The digest is taken once per file, and that same value applies to every type
                    ' in the file.
                    Dim MD5 As String = MD5hash(FileEntries(I))

                    ' LoadFrom has to come before the authorization check, because GetTypes needs
                    ' a loaded assembly. A file that then fails the check stays loaded in the
                    ' process.
                    Dim newAssembly As Reflection.Assembly = System.Reflection.Assembly.LoadFrom(FileEntries(I))

                    'check to see if we know about any of the Types before continuing
                    Dim goodType As Boolean = False
                    ' First pass: decides whether the file is acceptable at all. If GetTypes
                    ' throws, for instance on a missing dependency, the per-file Catch ends this
                    ' file.
                    For Each checkType As System.Type In newAssembly.GetTypes()
                        ' Only top-level public types pass this test; nested public types report
                        ' IsPublic False.
                        If Not checkType.IsPublic Then
                            Continue For
                        End If

                        ' Interfaces carry the Abstract attribute too, so this skips them along
                        ' with abstract classes. CreateInstance could build neither.
                        If (checkType.Attributes And Reflection.TypeAttributes.Abstract) = Reflection.TypeAttributes.Abstract Then
                            'Skip over abstract types
                            Continue For
                        End If

                        ' With ignoreCase True, the IPlugin name matches in any letter case.
                        Dim lookupInterface As System.Type = checkType.GetInterface("EvvaLin.Interfaces.IPlugin", True)
                        If lookupInterface Is Nothing Then
                            'not a valid type anyways
                            Continue For
                        End If

                        'a Load all means just load them all
                        If PluginMd5s = "DEVMODE" OrElse Md5s.Contains(MD5) Then
                            ' The hash test does not depend on the type, so it has the same
                            ' outcome for every IPlugin type in the file. Reaching it once is
                            ' enough to mark the file good.
                            goodType = True
                            ' This instance exists only to read Name for the log message and is
                            ' then dropped. The stored instances come from the second pass. If
                            ' Name throws, the whole file is skipped.
                            Dim pluginInstance As EvvaLin.Interfaces.IPlugin = CType(newAssembly.CreateInstance(checkType.FullName), EvvaLin.Interfaces.IPlugin)
                            LogEvent("Plugin Load " + pluginInstance.Name)
                            pluginInstance = Nothing
                        End If
                    Next

                    ' A listed file with no public concrete IPlugin type is skipped, even if it
                    ' contains types for the five interfaces.
                    If Not goodType Then
                        Continue For
                    End If

                    'OK this is a good Plugin file, check every type to see if it's one of our
                    'interfaces to add to the list
                    For Each checkType As System.Type In newAssembly.GetTypes()
                        ' Second pass over the same types. Here IPlugin is not required: a type
                        ' qualifies by matching any one of the loadingTypes definitions.
                        If Not checkType.IsPublic Then
                            Continue For
                        End If

                        If (checkType.Attributes And Reflection.TypeAttributes.Abstract) = Reflection.TypeAttributes.Abstract Then
                            'Skip over abstract types
                            Continue For
                        End If

                        'Try and assign the new type to each of our interfaces
                        Dim assigned As Boolean = False
                        ' IsAssignableFrom only screens the type. The instance is created once
                        ' below, however many definitions match.
                        For Each interfaceDefinition As IPluginInterfaceDefinition In loadingTypes
                            If interfaceDefinition.IsAssignableFrom(checkType) Then
                                assigned = True
                                Exit For
                            End If
                        Next

                        If Not assigned Then
                            Continue For
                        End If

                        ' gonna just assume that checkAs was successful and this was the right interfe
                        ' also going to put ALL the objects into our dictionary here
                        Dim specificInstance As Object = newAssembly.CreateInstance(checkType.FullName)

                        ' The single instance is offered to every definition, so a class
                        ' implementing both IClient and ITicket lands in ClientPlugin and
                        ' TicketPlugin as the same object. A definition that throws is reported,
                        ' and the remaining definitions still get their turn.
                        For Each interfaceDefinition As IPluginInterfaceDefinition In loadingTypes
                            Try
                                If interfaceDefinition.DoInterfaceCheckAndStore(specificInstance) Then
                                    LogEvent(String.Format("Plugin Loaded {0} Plugin to The Main System", interfaceDefinition.LoadingName))
                                End If

                            Catch ex As Exception
                                LogEvent(String.Format("Plugin Loading Error {0} Plugin to The Main System: {1}", interfaceDefinition.LoadingName, ex.Message))
                            End Try
                        Next

                    Next

                Catch ex As Exception
                    ' Skipping bad dl
                End Try


            Next

        Catch tmrerr As Exception
            ' Reached for failures outside a single file, such as the AuthorizedPlugins read or
            ' the directory listing. Plugins stored before the failure stay in their collections.
            LogEvent("Plugin Loading Err " + tmrerr.Message)
        End Try
    End Sub

    '<complexity should be ok here>
    Friend Function GetClientInfo(ByVal ID As Integer) As EvvaLin.Interfaces.ClientInfo
        ' A ClientInfo is returned in every case. It is empty when the row is missing, and partly
        ' filled when a conversion throws part-way, because the Catch falls through to Return.
        Dim ci As New EvvaLin.Interfaces.ClientInfo
        Try
            ' Columns are read by position below, so this select list must keep its order. Limit 1
            ' means the loop body runs at most once.
            Dim sql As DataSet = objdbtmr.ExecuteDataTable("select `ClientID`, `Name`, `Firstname`, `LastName`, `Company`, `Address1`, `Address2`, `City`, `State`, `Zip`, `Phone`, `Fax`, `Comment`, `Last_Date`, `Last_User`, `Country`, `SupportMins`, `ExternalID`, `Flags`, `GUID`, `Permissions` From clients where ClientID= " + CStr(ID) + " Limit 1")
            If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In sql.Tables(0).Rows


                    ' Name is left unset when NULL, while most other text fields below become
                    ' empty strings.
                    If dr.IsNull(1) = False Then
                        ci.Name = dr(1).ToString()
                    End If
                    ' ClientID is taken from the argument, not from the row.
                    ci.ClientID = ID
                    If dr.IsNull(2) = False Then
                        ci.FirstName = dr(2).ToString()
                    Else
                        ci.FirstName = ""
                    End If
                    If dr.IsNull(3) = False Then
                        ci.LastName = dr(3).ToString()
                    Else
                        ci.LastName = ""
                    End If
                    If dr.IsNull(4) = False Then
                        ci.Company = dr(4).ToString()
                    Else
                        ci.Company = ""
                    End If
                    If dr.IsNull(5) = False Then
                        ci.Address1 = dr(5).ToString()
                    Else
                        ci.Address1 = ""
                    End If

                    If dr.IsNull(6) = False Then
                        ci.Address2 = dr(6).ToString()
                    Else
                        ci.Address2 = ""
                    End If
                    If dr.IsNull(7) = False Then
                        ci.City = dr(7).ToString()
                    Else
                        ci.City = ""
                    End If
                    If dr.IsNull(8) = False Then
                        ci.State = dr(8).ToString()
                    Else
                        ci.State = ""
                    End If
                    If dr.IsNull(9) = False Then
                        ci.Zipcode = dr(9).ToString()
                    Else
                        ci.Zipcode = ""
                    End If
                    If dr.IsNull(10) = False Then
                        ci.Phone = dr(10).ToString()
                    Else
                        ci.Phone = ""
                    End If
                    If dr.IsNull(11) = False Then
                        ci.Fax = dr(11).ToString()
                    Else
                        ci.Fax = ""
                    End If
                    If dr.IsNull(12) = False Then
                        ci.Comment = dr(12).ToString()
                    Else
                        ci.Comment = ""
                    End If
                    If dr.IsNull(13) = False Then
                        ' Last_Date is converted from its text form, so the conversion depends on
                        ' the current culture's date parsing.
                        ci.Last_Date = CDate(dr(13).ToString())
                    End If
                    Try
                        If dr.IsNull(14) = False Then
                            ' Keeps the part before the first @, so 'tech@site' gives 'tech'. With
                            ' no @, IndexOf returns -1, Substring throws, and the inner Catch
                            ' leaves Last_User unset.
                            ci.Last_User = dr(14).ToString.Substring(0, dr(14).ToString.IndexOf("@"c))
                        End If

                    Catch ex As Exception

                    End Try
                    If dr.IsNull(15) = False Then
                        ci.Country = dr(15).ToString()
                    Else
                        ci.Country = ""
                    End If

                    ' SupportMins and Flags have no NULL test. A NULL there throws in CInt, and
                    ' the outer Catch returns the record with the fields set so far.
                    ci.SupportMins = CInt(dr(16))

                    If dr.IsNull(17) = False Then
                        ci.ExternalID = CInt(dr(17))
                    Else
                        ci.ExternalID = 0
                    End If
                    ci.Flags = CInt(dr(18))
                    If dr.IsNull(19) = False Then
                        ci.GUID = dr(19).ToString
                    End If

                Next

            Else
                LogEvent("Plugin Load Client Not Found: ")

            End If
            ' A Nothing DataSet reaches this Dispose after the Not Found message. It throws, and
            ' the outer Catch handles it.
            sql.Dispose()
            sql = Nothing
        Catch ex As Exception
            LogEvent("Plugin Load Client Err: " + ex.Message)
        End Try
        Return ci
    End Function

    '<complexity should be ok here>
    Friend Function GetContactInfo(ByVal ID As Integer) As EvvaLin.Interfaces.ContactInfo
        ' Reads one contact joined to its client's name. DBNull.ToString yields an empty string,
        ' so NULL text columns need no test here, unlike in GetClientInfo.
        Dim ci As New EvvaLin.Interfaces.ContactInfo
        Try
            Dim sql As DataSet
            Dim sqlt As String = "select contacts.`ContactID`, contacts.`LocationID`, contacts.`ClientID`, contacts.`Firstname`, contacts.`LastName`, contacts.`Address1`, contacts.`Address2`, contacts.`City`, contacts.`State`, contacts.`Zip`, contacts.`Phone`, contacts.`Cell`, contacts.`Fax`, contacts.`Pager`, contacts.`Email`, contacts.`MSN`, contacts.`AIM`, contacts.`ICQ`, contacts.`NetBiosName`, contacts.`Last_Date`, contacts.`Last_User`, contacts.`ExternalID`, contacts.`GUID`, contacts.`password`,Clients.Name as ClientName From contacts LEFT Join Clients on Clients.ClientID=Contacts.ClientID where ContactID= " + CStr(ID)
            sql = objdbtmr.ExecuteDataTable(sqlt)
            If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In sql.Tables(0).Rows
                    ci.ContactID = ID
                    ' LocationID and ClientID are converted without NULL tests. A NULL in either
                    ' throws, and the outer Catch returns a record holding only ContactID.
                    ci.LocationID = CInt(dr(1))

                    ci.ClientID = CInt(dr(2))
                    ' The LEFT JOIN leaves ClientName NULL for a contact with no client, so the
                    ' name is copied only for a positive ClientID.
                    If ci.ClientID > 0 Then ci.ClientName = dr("ClientName").ToString()
                    ci.FirstName = dr(3).ToString()
                    ci.LastName = dr(4).ToString()
                    ci.Address1 = dr(5).ToString()
                    ci.Address2 = dr(6).ToString()
                    ci.City = dr(7).ToString()
                    ci.State = dr(8).ToString()
                    ci.Zipcode = dr(9).ToString()
                    ci.Phone = dr(10).ToString()
                    ci.Cell = dr(11).ToString()
                    ci.Fax = dr(12).ToString()
                    ci.Pager = dr(13).ToString()
                    ci.Email = dr(14).ToString()
                    ci.MSN = dr(15).ToString()
                    ci.AIM = dr(16).ToString()
                    ci.ICQ = dr(17).ToString()
                    ci.NetBiosName = dr(18).ToString()
                    ' ExternalID goes through its text, so a NULL becomes an empty string and CInt
                    ' throws. The outer Catch then skips GUID, Last_User and Last_Date.
                    ci.ExternalID = CInt(dr(21).ToString())
                    If dr.IsNull(22) = False Then
                        ci.GUID = dr(22).ToString
                    End If
                    Try
                        ' Math.Max clamps a missing @ (-1) to 0, so a value without @ gives an
                        ' empty Last_User instead of throwing, and 'tech@site' gives 'tech'. A
                        ' NULL Last_Date then throws in CDate after Last_User is already set.
                        ci.Last_User = dr(20).ToString.Substring(0, Math.Max(dr(20).ToString.IndexOf("@"c), 0))
                        ci.Last_Date = CDate(dr(19))

                    Catch
                    End Try
                Next

            Else
                LogEvent("Plugin Load Contact Not Found: ")

            End If
            Try
                sql.Dispose()
            Catch

            End Try
            sql = Nothing
        Catch ex As Exception
            LogEvent("Plugin Load Contact Err: " + ex.Message)
        End Try
        Return ci
    End Function

    '<complexity should be ok here>
    Friend Function GetTicketInfo(ByVal ID As Integer) As EvvaLin.Interfaces.TicketInfo
        Dim ti As New EvvaLin.Interfaces.TicketInfo
        Try
            Dim sql As DataSet
            ' Contact name and phone fall back from the computer's contact to its location's
            ' contact, then to the client. The Location column prefers the location reached
            ' through the ticket's computer and falls back to the ticket's own LocationID.
            ' TicketRequest is the first TicketData entry with DataType 1.
            Dim sqlt As String = "select tickets.TicketID,clients.name as ClientName,tickets.ClientID,Computers.Name as ComputerName,Tickets.Computerid,tickets.status,tickets.subject,tickets.time,tickets.priority,users.name as Username,tickets.userid,tickets.DueDate,tickets.StartedDate,tickets.ContactDate,tickets.UpdateDate,tickets.requestoremail,tickets.CCEmail,ticketstatus.ticketstatus,tickets.ProjectID,Projects.Name as proname,Tickets.Level,Clients.Company,Locations.Name as LocationName,IFNULL(C2.LastName,IFNULL(C1.LastName,Clients.LastName)) as LastName,IFNULL(C2.FirstName,IFNULL(C1.FirstName,Clients.FirstName)) as FirstName,IFNULL(C2.Phone,IFNULL(C1.Phone,Clients.Phone)) as Phone,(Select Data From TicketData Where DataType=1 and TicketID=Tickets.TicketID Limit 1) as TicketRequest,Tickets.Category,Tickets.ExternalID,Tickets.LocationID,IFNULL(Locations.LocationID,Tickets.LocationID) as Location,Tickets.GUID from ((((Tickets LEFT JOIN clients ON Clients.ClientID=Tickets.clientid) LEFT JOIN Computers ON Computers.ComputerID=Tickets.ComputerID) LEFT JOIN Projects ON Projects.ProjectID=Tickets.ProjectID)  LEFT JOIN Users ON Users.UserID=Tickets.UserID) LEFT JOIN ticketstatus ON ticketstatus.ticketstatusID=tickets.Status LEFT Join Locations ON Locations.LocationID=Computers.LocationID LEFT Join Contacts C1 on Locations.ContactID=C1.ContactID  LEFT Join Contacts C2 on Computers.ContactID=C2.ContactID Where Tickets.TicketID=" + CStr(ID)
            sql = objdbtmr.ExecuteDataTable(sqlt)
            If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In sql.Tables(0).Rows
                    ti.TicketID = ID

                    ' Lookups mix names and positions. Positions follow the select list: 17 is the
                    ' status name from ticketstatus, 18 is ProjectID and 20 is Level.
                    ti.Status = CInt(dr("Status"))
                    ti.Statusname = dr(17).ToString()
                    ti.Level = CInt(dr(20))
                    ti.UserID = CInt(dr("userid"))
                    ti.Subject = dr(6).ToString()
                    ti.Priority = CInt(dr(8))
                    ti.ClientID = CInt(dr(2))
                    ti.Category = CInt(dr("Category"))

                    ti.ComputerID = CInt(dr(4).ToString())
                    ti.ProjectID = CInt(dr(18).ToString())
                    ' The four dates are converted without NULL tests. A NULL one throws, and the
                    ' outer Catch returns the record without the fields after it, such as the
                    ' e-mail addresses, GUID and LocationID.
                    ti.DueDate = CDate(dr(11))
                    ti.StartedDate = CDate(dr(12))
                    ti.ContactDate = CDate(dr(13))
                    ti.UpdateDate = CDate(dr(14))
                    ti.RequestorEmail = dr(15).ToString()
                    ti.CCEmail = dr(16).ToString
                    ' TicketRequest and GUID are the only fields here guarded against NULL.
                    If (dr.IsNull("TicketRequest") = False) Then
                        ti.TicketRequest = dr("TicketRequest").ToString
                    End If
                    If dr.IsNull("GUID") = False Then
                        ti.GUID = dr("GUID").ToString
                    End If
                    ' With Option Strict Off, these two assignments convert the row values
                    ' late-bound, so a NULL in either throws.
                    ti.ExternalID = dr("ExternalID")
                    ' LocationID receives the computed Location column, not Tickets.LocationID.
                    ti.LocationID = dr("Location")
                    ' Only the first row is used.
                    Exit For
                Next

            Else
                LogEvent("Plugin Load Ticket Not Found: ")

            End If
            Try
                sql.Dispose()
            Catch
            End Try
            sql = Nothing
        Catch ex As Exception
            LogEvent("Plugin Load Ticket Into Plugin " + ex.Message)
        End Try
        Return ti
    End Function


    Friend Function GetLocationInfo(ByVal ID As Integer) As EvvaLin.Interfaces.LocationInfo
        Dim li As New EvvaLin.Interfaces.LocationInfo
        Try
            ' Positions below follow this select list: 12 is locations.Router, 18 is Country and
            ' 19 is PasswordID.
            Dim sql As DataSet = objdbtmr.ExecuteDataTable("select `LocationID`, `ClientID`, locations.`Name`, `Address`, `City`, `State`, `Zip`, `Phone`, `Fax`, `ContactID`, `Comments`, `Schedule`, locations.`Router`, locations.`RouterPort`, locations.`Last_Date`, locations.`Last_User`, `Data1`, `Data2`, `Country`, `PasswordID`, `GroupID`, `ProbeID`, `AlertMessage`, `AlertAction`,Routers.MFG,Routers.Model From locations left join Routers on Locations.Router=Routers.Routerid where  LocationID= " + CStr(ID))
            If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In sql.Tables(0).Rows
                    li.LocationID = ID
                    li.ClientID = CInt(dr(1))
                    If dr.IsNull(2) = False Then
                        li.Name = dr(2).ToString()
                    End If
                    If dr.IsNull(3) = False Then
                        li.Address = dr(3).ToString()
                    End If
                    If dr.IsNull(4) = False Then
                        li.City = dr(4).ToString()
                    End If
                    If dr.IsNull(5) = False Then
                        li.State = (dr(5).ToString())
                    End If
                    If dr.IsNull(6) = False Then
                        li.Zipcode = dr(6).ToString()
                    End If
                    If dr.IsNull(7) = False Then
                        li.Phone = dr(7).ToString()
                    End If
                    If dr.IsNull(18) = False Then
                        li.Country = dr(18).ToString()
                    End If
                    If dr.IsNull(8) = False Then
                        li.Fax = dr(8).ToString()
                    End If
                    If dr.IsNull(9) = False Then
                        li.ContactID = CInt(dr(9))
                    End If
                    If dr.IsNull(19) = False Then
                        li.PasswordID = CInt(dr(19))
                    End If
                    If dr.IsNull(10) = False Then
                        li.Comments = dr(10).ToString()
                    End If
                    ' Router has no NULL test. DBNull.ToString turns a NULL into an empty string.
                    li.Router = dr(12).ToString()
                    If dr.IsNull(13) = False Then
                        li.RouterPort = CInt(dr(13))
                    End If
                    Try
                        ' This version has no clamp on the @ search, so a Last_User without @
                        ' throws here. Last_Date is set after it in the same Try, so it stays
                        ' unset too.
                        li.Last_User = dr(15).ToString.Substring(0, dr(15).ToString.IndexOf("@"c))
                        li.Last_Date = CDate(dr(14))

                    Catch
                    End Try
                    ' Data1 and Data2 have no NULL test. A NULL throws, and the outer Catch
                    ' returns the record without them.
                    li.Data1 = CInt(dr(16))
                    li.Data2 = CInt(dr(17))

                Next

            Else
                LogEvent("Plugin Load location Not Found: ")

            End If
            Try
                sql.Dispose()
            Catch
            End Try
            sql = Nothing
        Catch ex As Exception
            LogEvent("Plugin Load Location Into Plugin " + ex.Message)
        End Try
        Return li
    End Function

    Friend Function GetComputerInfo(ByVal ID As Integer) As EvvaLin.Interfaces.ComputerInfo
        Dim ci As New EvvaLin.Interfaces.ComputerInfo
        Try
            ' Fields are read by column name, so the order of this select list does not matter
            ' here, and only part of it is copied into ComputerInfo.
            Dim sql As DataSet = objdbtmr.ExecuteDataTable("select  `ComputerID`, `ClientID`, `LocationID`, `Name`, `Domain`, `Username`, `PCDate`, `TimeZone`, `OS`, `WinDir`, `Version`, `BiosName`, `BiosVer`, `BiosMFG`, `BiosFlash`, `USB`, `Tape`, `Sound`, `SCSI`, `Serial`, `Parallel`, `IRQ`, `DMA`, `Address`, `Ports`, `Comment`, `Permissions`, `ServiceVersion`, `LastContact`, `Password`, `Memory`, `Video`, `Processors`, `Nic`, `DNSInfo`, `LastInventory`, `CPUUsage`, `TotalMemory`, `MemoryAvail`, `LocalAddress`, `RouterAddress`, `flags`, `Modems`, `DistributedApps`, `Shares`, `BrowseList`, `VirusScanner`, `VirusDefs`, `VirusAP`, `WindowsUpdate`, `AssetTag`, `UserAccounts`, `Licenses`, `LicensesInUse`, `ContactID`, `UpTime`, `DataIn`, `DataOut`, `UPS`, `Tweaks`, `tempfiles`, `Assetdate`, `MAC`, `DateAdded`, `bandwidth`  from Computers Where ComputerID=" + CStr(ID))
            If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
                For Each dr As DataRow In sql.Tables(0).Rows
                    ci.ComputerID = ID
                    ' ClientID is the only field without a NULL test. A NULL there throws, and the
                    ' record comes back with only ComputerID set.
                    ci.ClientID = CInt(dr("ClientID"))
                    If dr.IsNull("Name") = False Then
                        ci.Name = dr("Name").ToString()
                    End If
                    If dr.IsNull("AssetDate") = False Then ci.AssetDate = CDate(dr("AssetDate"))
                    If dr.IsNull("AssetTag") = False Then
                        ci.AssetTag = dr("AssetTag").ToString()
                    End If
                    If dr.IsNull("ContactID") = False Then
                        ci.ContactID = CInt(dr("ContactID"))
                    End If

                    If dr.IsNull("Comment") = False Then
                        ci.Comment = (dr("Comment").ToString())
                    End If

                    If dr.IsNull("LastContact") = False Then
                        ci.LastContact = CDate(dr("LastContact"))
                    End If

                    If dr.IsNull("LocationID") = False Then
                        ci.LocationID = CInt(dr("LocationID"))
                    End If
                    If dr.IsNull("MAC") = False Then
                        ci.MAC = dr("MAC").ToString()
                    End If

                    If dr.IsNull("OS") = False Then
                        ci.OS = dr("OS").ToString()
                    End If

                    If dr.IsNull("Domain") = False Then
                        ci.Domain = (dr("Domain").ToString())
                    End If

                    If dr.IsNull("Username") = False Then
                        ci.Username = (dr("Username").ToString())
                    End If

                    If dr.IsNull("Windir") = False Then
                        ci.Windir = (dr("Windir").ToString())
                    End If

                    If dr.IsNull("BiosFlash") = False Then
                        ci.BiosFlash = (dr("BiosFlash").ToString())
                    End If

                    If dr.IsNull("DistributedApps") = False Then
                        ' The DistributedApps column feeds the Tools property.
                        ci.Tools = (dr("DistributedApps").ToString())
                    End If

                    If dr.IsNull("VirusScanner") = False Then
                        ci.VirusScanner = (dr("VirusScanner").ToString())
                    End If

                    If dr.IsNull("Flags") = False Then
                        ci.Flags = CInt(dr("Flags"))
                    End If
                Next

            Else
                LogEvent("Plugin Load Computer Not Found: ")

            End If
            Try
                sql.Dispose()
            Catch
            End Try
            sql = Nothing
        Catch ex As Exception
            LogEvent("Plugin Load Computer Into Plugin " + ex.Message)
        End Try
        Return ci
    End Function

    Friend Function GetGroupInfo(ByVal ID As Integer) As EvvaLin.Interfaces.GroupInfo
        ' This reader and the three after it have no surrounding Try. A conversion failure, such
        ' as a NULL Master, propagates to the caller; only Dispose is guarded.
        Dim gi As New EvvaLin.Interfaces.GroupInfo
        Dim sql As DataSet = objdbtmr.ExecuteDataTable("select `GroupID`, `ParentID`, `Parents`, `Children`, `depth`, `Name`, `FullName`, `Permissions`, `Template`, `AutoJoinScript`, `Master`, `LimitToParent`, `Control`, `ControlID`, `Notes`  from MasterGroups Where GroupID=" + CStr(ID))
        If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In sql.Tables(0).Rows
                gi.ID = ID

                gi.Master = CInt(dr("Master"))
                If dr.IsNull("Name") = False Then
                    gi.Name = dr("Name").ToString()
                End If
                If dr.IsNull("Notes") = False Then
                    gi.Notes = dr("Notes").ToString()
                End If
                If dr.IsNull("AutoJoinScript") = False Then
                    ' AutoJoinScript maps to SearchID, and Template maps to TemplateID.
                    gi.SearchID = CInt(dr("AutoJoinScript"))
                End If
                If dr.IsNull("Template") = False Then
                    gi.TemplateID = CInt(dr("Template"))
                End If
            Next

        Else
            LogEvent("Plugin Load Group Not Found: ")

        End If

        Try
            sql.Dispose()
        Catch
        End Try
        sql = Nothing
        Return gi
    End Function

    Friend Function GetUserInfo(ByVal ID As Integer) As EvvaLin.Interfaces.UserInfo
        Dim ui As New EvvaLin.Interfaces.UserInfo
        ' With select *, the lookups below rely on the column names the users table has. A name
        ' the table lacks makes the DataRow lookup throw ArgumentException out of the method.
        Dim sql As DataSet = objdbtmr.ExecuteDataTable("select * from users Where UserID=" + CStr(ID))
        If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In sql.Tables(0).Rows
                ui.ID = ID
                If dr.IsNull("Name") = False Then
                    ui.Name = dr("Name").ToString()
                End If
                If dr.IsNull("Email") = False Then
                    ui.Email = dr("Email").ToString()
                End If
                If dr.IsNull("TicketRouter") = False Then
                    ui.TicketRouter = CBool(dr("TicketRouter"))
                End If
                If dr.IsNull("Manager") = False Then
                    ' The Manager column supplies Supervisor. Both flags go through CBool, so a
                    ' numeric 0 reads as False and any other number as True.
                    ui.Supervisor = CBool(dr("Manager"))
                End If
            Next

        Else
            LogEvent("Plugin Load User Not Found: ")

        End If

        Try
            sql.Dispose()
        Catch
        End Try
        sql = Nothing
        Return ui
    End Function

    Friend Function GetDeviceInfo(ByVal ID As Integer) As EvvaLin.Interfaces.DeviceInfo
        Dim di As New EvvaLin.Interfaces.DeviceInfo
        Dim sql As DataSet = objdbtmr.ExecuteDataTable("select * from NetworkDevices Where DeviceID=" + CStr(ID))
        If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In sql.Tables(0).Rows
                di.ID = ID
                If dr.IsNull("Name") = False Then
                    di.Name = dr("Name").ToString()
                End If
                If dr.IsNull("SNMPComm") = False Then
                    ' SNMPComm becomes Community, and further down IPAddress becomes IP.
                    di.Community = dr("SNMPComm").ToString()
                End If
                If dr.IsNull("DeviceType") = False Then
                    di.DeviceType = CInt(dr("DeviceType"))
                End If
                If dr.IsNull("AssetDate") = False Then di.AssetDate = CDate(dr("AssetDate"))

                If dr.IsNull("IPAddress") = False Then
                    di.IP = dr("IPAddress").ToString()
                End If
                If dr.IsNull("SNMP") = False Then
                    di.SNMP = CBool(dr("SNMP"))
                End If
                If dr.IsNull("MAC") = False Then
                    di.MAC = dr("MAC").ToString()
                End If
                If dr.IsNull("OS") = False Then
                    di.OS = dr("OS").ToString()
                End If

            Next

        Else
            LogEvent("Plugin Load Device Not Found: ")

        End If

        Try
            sql.Dispose()
        Catch
        End Try
        sql = Nothing
        Return di
    End Function

    Friend Function GetTimeInfo(ByVal ID As Integer) As EvvaLin.Interfaces.TimeInfo
        Dim ti As New EvvaLin.Interfaces.TimeInfo
        Dim sql As DataSet = objdbtmr.ExecuteDataTable("select * from Timeslips Where TimeSlipID=" + CStr(ID))
        If Not sql Is Nothing AndAlso sql.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In sql.Tables(0).Rows
                ti.ID = ID
                If dr.IsNull("Mins") = False Then
                    ti.Minutes = CInt(dr("Mins"))
                End If
                If dr.IsNull("Category") = False Then
                    ti.Category = CInt(dr("Category"))
                End If
                If dr.IsNull("ClientID") = False Then
                    ti.ClientID = CInt(dr("ClientID"))
                End If
                If dr.IsNull("Hours") = False Then
                    ti.Hours = CInt(dr("Hours"))
                End If

                If dr.IsNull("TimeslipID") = False Then
                    ' ID was first set from the argument and is replaced here by the row's
                    ' TimeslipID. The value is the same, since the query filters on it.
                    ti.ID = CInt(dr("TimeslipID"))
                End If
                If dr.IsNull("Billed") = False Then
                    ti.Billed = CBool(dr("Billed"))
                End If
                If dr.IsNull("Notes") = False Then
                    ti.Notes = dr("Notes").ToString()
                End If
                If dr.IsNull("TicketID") = False Then
                    ti.TicketID = CInt(dr("TicketID"))
                End If
                If dr.IsNull("Date") = False Then
                    ' The Date column becomes WorkDate.
                    ti.WorkDate = CDate(dr("Date"))
                End If
            Next

        Else
            LogEvent("Plugin Load Time Not Found: ")

        End If

        Try
            sql.Dispose()
        Catch
        End Try
        sql = Nothing
        Return ti
    End Function
#Region "Import"
    Friend Sub ImportClients(ByVal p As EvvaLin.Interfaces.IClient)
        ' Pulls the client list from one plugin and writes each entry with a positive ClientID as
        ' an UPDATE. Nothing is inserted, and entries with ClientID zero or less are passed over.
        ' A field is left out of the SET list when it is Nothing for strings or -9999 for numbers.
        Try
            Dim tci As EvvaLin.Interfaces.ClientInfo()
            tci = p.GetClients()
            Dim Message As String = ""
            Dim sqlt As String
            For Each clnt As EvvaLin.Interfaces.ClientInfo In tci
                ' The first Nothing entry ends the loop, and later entries in the array are not
                ' processed.
                If clnt Is Nothing Then Exit For
                sqlt = ""
                If clnt.ClientID > 0 Then
                    'do an update
                    sqlt = "UPDATE Clients Set "
                    If clnt.FirstName IsNot Nothing Then
                        ' Every field passes ',' to CheckString except the final one, Comment,
                        ' which passes a space. Any trailing comma left by whichever fragment ends
                        ' up last is trimmed before the Where clause.
                        sqlt &= "FirstName=" + modDBHelper.CheckString(clnt.FirstName, ",")
                    End If
                    If clnt.LastName IsNot Nothing Then
                        sqlt &= "LastName=" + modDBHelper.CheckString(clnt.LastName, ",")
                    End If
                    If clnt.Company IsNot Nothing Then
                        sqlt &= "Company=" + modDBHelper.CheckString(clnt.Company, ",")
                    End If
                    If clnt.Address1 IsNot Nothing Then
                        sqlt &= "Address1=" + modDBHelper.CheckString(clnt.Address1, ",")
                    End If
                    If clnt.Address2 IsNot Nothing Then
                        sqlt &= "Address2=" + modDBHelper.CheckString(clnt.Address2, ",")
                    End If
                    If clnt.City IsNot Nothing Then
                        sqlt &= "City=" + modDBHelper.CheckString(clnt.City, ",")
                    End If
                    If clnt.State IsNot Nothing Then
                        sqlt &= "State=" + modDBHelper.CheckString(clnt.State, ",")
                    End If
                    If clnt.Zipcode IsNot Nothing Then
                        sqlt &= "Zip=" + modDBHelper.CheckString(clnt.Zipcode, ",")
                    End If
                    If clnt.Country IsNot Nothing Then
                        sqlt &= "Country=" + modDBHelper.CheckString(clnt.Country, ",")
                    End If
                    ' -9999 marks an unset number, so a plugin cannot write -9999 itself into
                    ' ExternalID, SupportMins or Flags.
                    If clnt.ExternalID <> -9999 Then
                        sqlt &= "ExternalID=" & clnt.ExternalID & ","
                    End If
                    If clnt.Phone IsNot Nothing Then
                        sqlt &= "Phone=" + modDBHelper.CheckString(clnt.Phone, ",")

                    End If
                    If clnt.Fax IsNot Nothing Then
                        sqlt &= "Fax=" + modDBHelper.CheckString(clnt.Fax, ",")

                    End If
                    If clnt.GUID IsNot Nothing Then
                        sqlt &= "`GUID`=" + modDBHelper.CheckString(clnt.GUID, ",")

                    End If
                    If clnt.SupportMins <> -9999 Then
                        sqlt &= "SupportMins=" & clnt.SupportMins & ","
                    End If
                    If clnt.Flags <> -9999 Then
                        sqlt &= "Flags=" & clnt.Flags & ","
                    End If
                    If clnt.Comment IsNot Nothing Then
                        sqlt &= "Comment=" + modDBHelper.CheckString(clnt.Comment, " ")
                    End If
                    ' Example: for ClientID 42 with only Flags 3 set, the text ends 'Flags=3,',
                    ' the comma is trimmed and ' Where ClientID=42' follows. The second TrimEnd
                    ' below then finds no comma, because the text ends in the ID.
                    sqlt = sqlt.TrimEnd(","c) + " Where ClientID=" & clnt.ClientID
                    objdbtmr.Execute(sqlt.TrimEnd(","c))

                    Try

                        ' Every client plugin, including the source p, receives the row as reread
                        ' after the update, so plugins see database values rather than what p
                        ' sent. A failure stops the broadcast for this client only.
                        For Each cp As EvvaLin.Interfaces.IClient In objPlugin.ClientPlugin
                            cp.UpdateClient(objPlugin.GetClientInfo(clnt.ClientID))
                        Next


                    Catch ex As Exception

                    End Try

                End If
            Next
            p = Nothing

            If Message.Length = 0 Then
                Message = "Nothing Imported"
            End If
        Catch ex As Exception
            ' An exception from GetClients or from Execute ends the whole import here. Clients
            ' already written stay written.
            LogEvent("Plugin Get Clients Into Plugin " + ex.Message)
        End Try
    End Sub

    Friend Sub ImportContacts(ByVal p As EvvaLin.Interfaces.IContact)
        ' An entry with a positive ContactID becomes an UPDATE. Otherwise a positive ClientID
        ' makes an INSERT, and anything else is skipped. On update, Nothing strings and -9999
        ' numbers are left out; the insert writes '' and 0 for them instead.
        Try


            Dim tci As EvvaLin.Interfaces.ContactInfo()
            tci = p.GetContacts()
            Dim Message As String = ""
            Dim sqlt As String
            ' Entries are not tested for Nothing here. A Nothing entry throws at ContactID, and
            ' the outer Catch ends the import.
            For Each cont As EvvaLin.Interfaces.ContactInfo In tci
                'do a check to see if the exist already
                'if not do an insert 
                sqlt = ""
                If cont.ContactID > 0 Then
                    'do an update
                    sqlt &= "UPDATE Contacts SET "
                    ' An update can move a contact to another client or location; -9999 leaves
                    ' them as they are.
                    If cont.ClientID <> -9999 Then
                        sqlt &= "ClientID=" & cont.ClientID & ","
                    End If
                    If cont.LocationID <> -9999 Then
                        sqlt &= "LocationID=" & cont.LocationID & ","
                    End If
                    If cont.FirstName IsNot Nothing Then
                        sqlt &= "firstname=" + modDBHelper.CheckString(cont.FirstName, ",")
                    End If
                    If cont.LastName IsNot Nothing Then
                        sqlt &= "lastname=" + modDBHelper.CheckString(cont.LastName, ",")
                    End If
                    If cont.Address1 IsNot Nothing Then
                        sqlt &= "address1=" + modDBHelper.CheckString(cont.Address1, ",")
                    End If
                    If cont.Address2 IsNot Nothing Then
                        sqlt &= "address2=" + modDBHelper.CheckString(cont.Address2, ",")
                    End If
                    If cont.City IsNot Nothing Then
                        sqlt &= "city=" + modDBHelper.CheckString(cont.City, ",")
                    End If
                    If cont.State IsNot Nothing Then
                        sqlt &= "state=" + modDBHelper.CheckString(cont.State, ",")
                    End If
                    If cont.Zipcode IsNot Nothing Then
                        sqlt &= "zip=" + modDBHelper.CheckString(cont.Zipcode, ",")
                    End If
                    If cont.Phone IsNot Nothing Then
                        sqlt &= "phone=" + modDBHelper.CheckString(cont.Phone, ",")
                    End If
                    If cont.Cell IsNot Nothing Then
                        sqlt &= "cell=" + modDBHelper.CheckString(cont.Cell, ",")

                    End If
                    If cont.Fax IsNot Nothing Then
                        sqlt &= "fax=" + modDBHelper.CheckString(cont.Fax, ",")

                    End If
                    If cont.Pager IsNot Nothing Then
                        sqlt &= "pager=" + modDBHelper.CheckString(cont.Pager, ",")

                    End If
                    If cont.Email IsNot Nothing Then
                        sqlt &= "email=" + modDBHelper.CheckString(cont.Email, ",")

                    End If
                    If cont.MSN IsNot Nothing Then
                        sqlt &= "msn=" + modDBHelper.CheckString(cont.MSN, ",")

                    End If
                    If cont.ExternalID <> -9999 Then
                        sqlt &= "ExternalID=" & cont.ExternalID & ","
                    End If
                    If cont.GUID IsNot Nothing Then
                        sqlt &= "`GUID`=" + modDBHelper.CheckString(cont.GUID, ",")

                    End If
                    If cont.AIM IsNot Nothing Then
                        sqlt &= "aim=" + modDBHelper.CheckString(cont.AIM, ",")

                    End If
                    If cont.ICQ IsNot Nothing Then
                        sqlt &= "icq=" + modDBHelper.CheckString(cont.ICQ, ",")

                    End If

                    If cont.NetBiosName IsNot Nothing Then
                        sqlt &= "netbiosname=" + modDBHelper.CheckString(cont.NetBiosName, ",")

                    End If
                    sqlt = sqlt.TrimEnd(","c) + " WHERE ContactID=" & cont.ContactID
                    objdbtmr.Execute(sqlt)

                    Try
                        ' Each contact plugin, including the source, gets the row reread after the
                        ' write. A failure stops the broadcast for this contact only.
                        For Each cp As EvvaLin.Interfaces.IContact In objPlugin.ContactPlugin
                            cp.UpdateContact(objPlugin.GetContactInfo(cont.ContactID))
                        Next
                    Catch ex As Exception

                    End Try


                    ' Continue For keeps an updated contact out of the insert branch, even when
                    ' its ClientID is positive.
                    Continue For
                End If


                'if no valid Client, do A next
                If cont.ClientID > 0 Then
                    'do an insert
                    sqlt = "Insert into contacts (ClientID,LocationID,firstname,lastname,address1,address2,city,state,zip,phone,cell,fax,pager,email,msn,aim,`GUID`,icq,ExternalID,netbiosname) Values("

                    ' Values are appended in the same order as the column list above, with GUID
                    ' before icq and ExternalID before netbiosname. Reordering either list alone
                    ' shifts every later value into the wrong column.
                    If cont.ClientID = -9999 Then sqlt &= "0," Else sqlt &= cont.ClientID & ","
                    If cont.LocationID = -9999 Then sqlt &= "0," Else sqlt &= cont.LocationID & ","
                    If cont.FirstName Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.FirstName, ",")
                    If cont.LastName Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.LastName, ",")
                    If cont.Address1 Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.Address1, ",")
                    If cont.Address2 Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.Address2, ",")
                    If cont.City Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.City, ",")
                    If cont.State Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.State, ",")
                    If cont.Zipcode Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.Zipcode, ",")
                    If cont.Phone Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.Phone, ",")

                    If cont.Cell Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.Cell, ",")
                    If cont.Fax Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.Fax, ",")
                    If cont.Pager Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.Pager, ",")
                    If cont.Email Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.Email, ",")
                    If cont.MSN Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.MSN, ",")
                    If cont.AIM Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.AIM, ",")
                    If cont.GUID Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.GUID, ",")
                    If cont.ICQ Is Nothing Then sqlt &= "''," Else sqlt &= modDBHelper.CheckString(cont.ICQ, ",")
                    If cont.ExternalID = -9999 Then
                        sqlt &= "0,"
                    Else
                        sqlt &= CStr(cont.ExternalID) + ","
                    End If
                    ' NetBiosName comes last, so both it and its empty default end with a space
                    ' instead of a comma before the closing parenthesis.
                    If cont.NetBiosName Is Nothing Then sqlt &= "'' " Else sqlt &= modDBHelper.CheckString(cont.NetBiosName, " ")


                    sqlt &= ");"
                    ' The value ExecuteL returns is stored as this entry's ContactID and used to
                    ' reread the new row for the broadcast below.
                    cont.ContactID = objdbtmr.ExecuteL(sqlt)

                    Try
                        For Each cp As EvvaLin.Interfaces.IContact In objPlugin.ContactPlugin
                            cp.UpdateContact(objPlugin.GetContactInfo(cont.ContactID))
                        Next
                    Catch ex As Exception

                    End Try

                End If
            Next
            p = Nothing


            If Message.Length = 0 Then
                Message = "Nothing Imported"
            End If
        Catch ex As Exception
            ' As in ImportClients, a failure in GetContacts or in any statement ends the rest of
            ' the import. Rows already written stay in place.
            LogEvent("Plugin Get Contacts Into Plugin " + ex.Message)
        End Try
    End Sub
#End Region

End Class
