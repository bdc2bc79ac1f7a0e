Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Math
Imports System.IO
Imports System.Data.SqlClient
Imports System

''' <summary>
''' Reads fields of rows in the computers table through one shared clsDB connection, and queues
''' remote commands for a computer in the commands table. Most getters pass a column name to
''' modAPI.getComputerValue, and the name getters chain an ID lookup into modClient, modLocation or
''' modContact. Commands are queued only through sendCommand. WakeOnLan parses a MAC from the NIC
''' column and hands it to sendCommand, and checkCommandStatus later reads the status and output for
''' the CmdID that sendCommand returned. The clsDB given to the constructor must be ready before any
''' call, since every member queries it directly.
''' </summary>
<Microsoft.VisualBasic.ComClass("32221A7A-0179-4C46-B50D-695D57C58565", "B41B172A-F062-40E0-B399-6BF021F17962", "36BD2713-B5CF-459E-8C87-20DD95FB85FA")> Public Class clsComputer

#Region "COM GUIDs"
    ''' <summary>
    ''' These three constants must match the GUIDs in the ComClass attribute, because COM clients
    ''' bind to those values.
    ''' </summary>
    Public Const ClassId As String = "32221A7A-0179-4C46-B50D-695D57C58565"
    Public Const InterfaceId As String = "B41B172A-F062-40E0-B399-6BF021F17962"
    Public Const EventsId As String = "36BD2713-B5CF-459E-8C87-20DD95FB85FA"
#End Region

    ''' <summary>
    ''' Kept for the object's lifetime and used by every query below; nothing in this class opens or
    ''' closes it.
    ''' </summary>
    Private m_objDB As clsDB
    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    ''' <summary>
    ''' Seperator is spliced into the SQL expression as raw SQL, so the default is the SQL function
    ''' text CHAR(0) rather than a literal string; pass a quoted literal such as '|' to get a
    ''' visible separator between Name and ComputerID.
    ''' </summary>
    Public Function getComputersA(Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Return modAPI.getComputerValues(m_objDB, "CONCAT(Name," & Seperator & ", ComputerID)", "") 'Don't use CONCAT_WS It appears to skip off EMPTY and NULL data
    End Function
    Public Function getComputerDR(ByVal ComputerID As Integer) As DataRow
        ' Returns every column of the one computer row matching ComputerID.
        Return modAPI.getDR(m_objDB, "*", "computers", "where `ComputerID`=" & ComputerID)
    End Function
    Public Function getClientID(ByVal ComputerID As Integer) As Integer
        Return modAPI.getComputerValue(m_objDB, "ClientID", ComputerID)
    End Function
    Public Function getClientName(ByVal ComputerID As Integer) As String
        ' Makes two lookups: the ClientID from the computer row, then the client name for that ID;
        ' getLocationName and getContactName follow the same pattern.
        Return modClient.getName(getClientID(ComputerID), m_objDB)
    End Function
    Public Function getLocationID(ByVal ComputerID As Integer) As Integer
        Return modAPI.getComputerValue(m_objDB, "LocationID", ComputerID)
    End Function
    Public Function getLocationName(ByVal ComputerID As Integer) As String
        Return modLocation.getName(getLocationID(ComputerID), m_objDB)
    End Function
    Public Function getName(ByVal ComputerID As Integer) As String
        Return modAPI.getComputerValue(m_objDB, "Name", ComputerID)
    End Function
    Public Function getOS(ByVal ComputerID As Integer) As String
        Return modAPI.getComputerValue(m_objDB, "OS", ComputerID)
    End Function
    Public Function getComment(ByVal ComputerID As Integer) As String
        Return modAPI.getComputerValue(m_objDB, "Comment", ComputerID)
    End Function
    Public Function getLastContact(ByVal ComputerID As Integer) As Date
        ' Option Strict Off lets the value from getComputerValue convert implicitly to Date, here
        ' and in getAssetDate.
        Return modAPI.getComputerValue(m_objDB, "LastContact", ComputerID)
    End Function
    Public Function getAssetTag(ByVal ComputerID As Integer) As String
        Return modAPI.getComputerValue(m_objDB, "AssetTag", ComputerID)
    End Function
    Public Function getAssetDate(ByVal ComputerID As Integer) As Date
        Return modAPI.getComputerValue(m_objDB, "AssetDate", ComputerID)
    End Function
    Public Function getContactID(ByVal ComputerID As Integer) As Integer
        Return modAPI.getComputerValue(m_objDB, "ContactID", ComputerID)
    End Function
    Public Function getContactName(ByVal ComputerID As Integer) As String
        Return modContact.getName(getContactID(ComputerID), m_objDB)
    End Function
    Public Function getMAC(ByVal ComputerID As Integer) As String
        Return modAPI.getComputerValue(m_objDB, "MAC", ComputerID)
    End Function
    ''' <summary>
    ''' Queues command CmdNumber with Params for a computer and returns a CmdID. If an identical
    ''' command (same computer, number and parameters) is still pending with status 0, its CmdID is
    ''' reused instead of inserting a duplicate. Any exception is swallowed, which leaves ret at its
    ''' Integer default of 0.
    ''' </summary>
    Public Function sendCommand(ByVal ComputerID As Integer, ByVal CmdNumber As Integer, ByVal Params As String) As Integer
        Dim ret As Integer
        Try
            'before we send a remote control command, see if there is an adjacent computer at the same location that we can use for a fast path connection
            If CmdNumber = RemoteCommandIDs.FastTalk And Params = "1" Then
                ' Picks another computer at the same location that was heard from recently: within
                ' 300 s when Flags bit 1 is clear, within 15 s when it is set, or within 35 s when
                ' bit 16 is set. Rows with bit 1 set sort first, then rows sort by IF(bit 16, 30,
                ' 300) minus seconds since contact, smallest first. For example, a bit-16 machine
                ' seen 10 s ago scores 20 and comes before a plain one seen 100 s ago, which
                ' scores 200.
                Dim adjacentComputerID = m_objDB.GetValue("Select ComputerID From Computers Where ComputerID <> " & ComputerID & " AND  (((Flags & 1)=0 and  TIMESTAMPDIFF(Second,Computers.LastContact,NOW())<300) or ((Flags & 1)=1 and TIMESTAMPDIFF(Second,Computers.LastContact,NOW())<15) or ((Flags & 16)=16 and TIMESTAMPDIFF(Second,Computers.LastContact,NOW())<35)) AND LocationID=(Select LocationID from Computers where ComputerID=" & ComputerID & ") ORDER BY (Flags & 1)<1,IF((Flags & 16)>0,30,300)-TIMESTAMPDIFF(Second,Computers.LastContact,NOW()) LIMIT 1", "-9999")

                ' The fallback -9999 fails this test, so no neighbour command is queued when no
                ' computer qualifies.
                If CInt(adjacentComputerID) > 0 Then
                    ' Queues command 35 on the neighbour, with the target's LocalAddress as its
                    ' parameter and FastTalk set to 1, before the requested command itself is
                    ' handled.
                    m_objDB.ExecuteL("Insert Into commands (ComputerID, Command, Parameters, FastTalk) values ('" & adjacentComputerID & "', '35', " & _
                    modDBHelper.CheckString(m_objDB.GetValue("Select LocalAddress From Computers Where ComputerID=" & ComputerID, "-9999"), " ") & ", '1' )")
                End If
            End If

            ' Ordering by cmdid descending makes the newest pending match win; -9999 marks the
            ' case where no match exists.
            ret = CInt(m_objDB.GetValue("select CmdID from commands where commands.ComputerID='" & ComputerID & "' and commands.command= '" & CmdNumber & "' and commands.`status`=0 and commands.parameters=" & _
            modDBHelper.CheckString(Params, " ") & " order by cmdid desc", "-9999"))
            If ret = -9999 Then
                ' Reached only when no pending duplicate exists; ret becomes whatever ExecuteL
                ' returns for this insert, which has FastTalk 0.
                ret = m_objDB.ExecuteL("Insert Into commands (ComputerID,Command,Parameters,fasttalk) Values(" & ComputerID & "," & CmdNumber & "," & modDBHelper.CheckString(Params, " ") & ",0)")

            End If

        Catch ex As Exception

        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns a status message, or an empty string if anything throws. The success message is
    ''' returned once sendCommand has been called, whatever CmdID it gives back.
    ''' </summary>
    Public Function WakeOnLan(ByVal ComputerID As Integer) As String
        Try
            Dim nic = m_objDB.GetValue("Select NIC from computers where computerid = " & ComputerID, "-9999")
            If Not nic = "-9999" And Not nic = "" Then
                ' The MAC must be the fourth colon-separated field and must use dashes, because
                ' colons already split the fields. For example, 00-11-22-33-44-55 has six parts
                ' and is sent as 00:11:22:33:44:55.
                Dim nicFields As String() = nic.Split(":"c)
                If nicFields.Length >= 4 Then
                    Dim macOut As String = Trim(nicFields(3))
                    Dim macParts As String() = macOut.Split("-"c)
                    If macParts.Length = 6 Then
                        sendCommand(ComputerID, RemoteCommandIDs.WakeOnLan, macOut.Replace("-", ":"))
                        Return "WakeOnLan Packet Sent to : " & macOut
                    Else
                        Return "Error: MAC Address Not Valid : " & macOut
                    End If
                Else
                    Return "Error: No Valid MAC Could Be Found"
                End If
            Else
                Return "Error: Couldn't Find NIC"
            End If

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the command's status and output joined by Seperator; for example, "|" yields
    ''' something like 0|text. Backslashes and single quotes are doubled so that Seperator stays
    ''' inside its quoted SQL literal.
    ''' </summary>
    Public Function checkCommandStatus(ByVal cmdID As Integer, ByVal Seperator As String) As String
        Dim safeSeperator As String = Replace(Replace(Seperator, "\", "\\"), "'", "''")
        Return m_objDB.GetValue("Select CONVERT(CONCAT(`status`, '" & safeSeperator & "', `output`) using UTF8) from commands where cmdid = " & cmdID, "-9999")
    End Function

    Public Function isInFastTalk(ByVal ComputerID As Integer) As Boolean
        ' Tests Flags bit 1; because the default is "0", an unknown computer counts as not in
        ' FastTalk.
        Dim inFastTalk = CInt(m_objDB.GetValue("Select CONVERT((`FLAGS` & 1) USING UTF8) from computers where computerid = " & ComputerID, "0"))

        Return inFastTalk <> 0

    End Function

    ''' <summary>
    ''' apilog.txt resolves against the current working directory. FileMode.Open requires the file
    ''' to exist already; otherwise the FileStream constructor throws.
    ''' </summary>
    Private Sub psLog(ByVal t As String)
        Dim objFileStream As New FileStream("apilog.txt", FileMode.Open)
        Dim objStreamWriter As New StreamWriter(objFileStream)
        objStreamWriter.WriteLine(t)
        objStreamWriter.Flush()
        objStreamWriter.Close()
        objFileStream.Close()
        objStreamWriter.Dispose()
        objFileStream.Dispose()
        objStreamWriter = Nothing
        objFileStream = Nothing
    End Sub

#Region "Properties"
    Public ReadOnly Property Count() As Integer
        Get
            ' COUNT(*) comes back as the single element at index 0 of the list.
            Return modAPI.getComputerValues(m_objDB, "COUNT(*)", "")(0)
        End Get
    End Property
    Public ReadOnly Property DataSet(Optional ByVal Fields As String = "*", Optional ByVal Extra As String = "", Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Get
            ' Fields, Extra, Count and Start are passed unchanged to modAPI.getDS for the
            ' computers table.
            Return modAPI.getDS(m_objDB, Fields, "`computers`", Extra, Count, Start)
        End Get
    End Property

#End Region

#Region "Structures"

    ''' <summary>
    ''' Plain value holder grouping one computer's identity, client, location, hardware and network
    ''' fields.
    ''' </summary>
    Public Structure ComputerInfo
        Dim ComputerID As Integer
        Dim ComputerName As String
        Dim ClientID As Integer
        Dim ClientName As String
        Dim LocationID As Integer
        Dim LocationName As String
        Dim Domain As String
        Dim UserName As String
        Dim OS As String
        Dim Version As String
        Dim BiosName As String
        Dim BiosVer As String
        Dim BiosMFG As String
        Dim BiosFlash As String
        Dim LTServiceVersion As String
        Dim LastContact As Date
        Dim TotalMemory As Integer
        Dim LocalAddress As String
        Dim RouterAddress As String
        Dim UpTime As Integer
        Dim MACAddress As String
        Dim DateAdded As Date
    End Structure

#End Region

End Class
