' Runs SQL for the rest of the program either directly on a MySQL connection or, when the
' connection string begins with "http", through a shared web service proxy that receives
' URL-encoded SQL together with the user name, password and current culture name. In direct mode
' each query first reserves the object through CheckDB. CheckDB waits for the InUse flag to clear,
' claims it, and reopens the connection through Open when Ping fails. POSTSQL releases the
' reservation after the query. Query failures are caught inside the methods, which return a
' sentinel such as 0, -1, -9999, NotFoundValue, an empty collection or Nothing instead of
' throwing. Close ends the web session or closes and disposes the connection.
Imports System.Data
Imports System.Data.Common
Imports MySql.Data.MySqlClient
Imports System.Net
Imports System.Web

''' <summary>
''' The three constants below supply the class, interface and events identifiers that ComClass
''' registers for COM clients.
''' </summary>
<ComClass(clsDB.ClassId, clsDB.InterfaceId, clsDB.EventsId)> _
Public Class clsDB

#Region "COM GUIDs"
    Public Const ClassId As String = "E303D0C2-7563-4141-B411-572685A60924"
    Public Const InterfaceId As String = "9261EDCE-030F-4342-8496-85DA7DD32486"
    Public Const EventsId As String = "8BFACA42-CD45-445C-9ABD-958FA59682F1"
#End Region

    ''' <summary>
    ''' The connection that every direct query runs on. Open points both this and m_dbConnRead at
    ''' the same newly opened connection, and the Conn setter can replace it.
    ''' </summary>
    Dim m_dbConn As MySqlConnection
    Dim m_dbConnRead As MySqlConnection
    Dim m_dbConnWrite As MySqlConnection
    ''' <summary>
    ''' An unopened clone of the connection handed to the first constructor. Open clones it again on
    ''' every reopen, so the copy with the password is never consumed.
    ''' </summary>
    Dim m_dbConnCaller As MySqlConnection

    ''' <summary>
    ''' One proxy is shared by all instances. Only the first web-mode constructor creates it and
    ''' sets its URL, so later instances reuse that URL and its cookies even when they pass a
    ''' different one.
    ''' </summary>
    Public Shared WebDB As WebControlCenter.WebControlCenter = Nothing
#Region "Variables"
    ''' <summary>
    ''' ConnString holds either a MySQL connection string or a URL starting with "http". ErrorString
    ''' receives the message of the last MySqlException caught by Open or the constructor.
    ''' </summary>
    Public ConnString As String
    Public ErrorString As String
    Public SQLString As String

    ''' <summary>
    ''' The reservation flag. CheckDB sets it, and POSTSQL, Close, Ping and a failed CheckDB clear
    ''' it. Busy exposes it. InUseLock guards only CheckDB's wait-and-claim; the clears happen
    ''' outside the lock.
    ''' </summary>
    Dim InUse As Boolean = False
    ReadOnly InUseLock As New Object
    ''' <summary>
    ''' The time the latest query began, set by PRESQL and by each web call.
    ''' </summary>
    Dim Start As Date

    Public SlaveMode As Boolean = False

#End Region


    ''' <summary>
    ''' True only when the constructor's string starts with "http" in any letter case, which also
    ''' covers "https". Every query method tests it first and routes the call to WebDB.
    ''' </summary>
    Dim HTTPConnect As Boolean = False
    ''' <summary>
    ''' Shared with WebDB so that any session cookie the service sets, starting with SetCulture, is
    ''' sent back on later calls from every instance.
    ''' </summary>
    Shared Cookies As CookieContainer
    Dim WebUserName As String
    Dim WebPassword As String
    Const MaxSqlFormLength As Integer = 1000

    ''' <summary>
    ''' The connection is stored as given. Open and Close dispose it, so this object takes it over.
    ''' Open reopens through a clone of it, which keeps the password that an opened connection's
    ''' ConnectionString drops.
    ''' </summary>
    Public Sub New(ByVal conn As MySqlConnection)
        ' The connection is not opened here; it is used in whatever state it arrives. On the first
        ' query, CheckDB calls Open when Ping fails or the connection reports Closed.
        ConnString = conn.ConnectionString
        m_dbConnCaller = conn.Clone()
        m_dbConn = conn
        m_dbConnRead = conn
        InUse = False
    End Sub


    ''' <summary>
    ''' UserName and Password are sent only with web calls. In direct mode the MySQL connection
    ''' string must carry its own credentials.
    ''' </summary>
    Public Sub New(ByVal conn As String, ByVal UserName As String, ByVal Password As String)
        ConnString = conn
        WebPassword = Password
        WebUserName = UserName
        If ConnString.ToLower.StartsWith("http") Then
            HTTPConnect = True
            ' Only the first web-mode instance builds the proxy. Later instances skip this block
            ' and keep the existing URL and cookie container.
            If WebDB Is Nothing Then
                WebDB = New WebControlCenter.WebControlCenter
                WebDB.Url = ConnString
                Cookies = New CookieContainer
                WebDB.CookieContainer = Cookies
                WebDB.EnableDecompression = True
                Try
                    ' Failures are swallowed, so construction succeeds even when the service
                    ' cannot be reached. The first real call then reports through its own Catch.
                    WebDB.SetCulture(WebUserName, WebPassword, Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name))
                Catch
                End Try
            End If
        Else
            Try
                ' Open stores a MySqlException message in ErrorString and returns False itself.
                ' Other exception types propagate out of the constructor.
                Open()
            Catch mEx As MySqlException
                Select Case mEx.Number
                    Case 0
                        'Cannot connect to MySql

                    Case 1045
                        'Invalid username/password
                End Select
                ErrorString = mEx.Message
            End Try
            ' Leaves the object unreserved, so the first query's CheckDB can claim it at once.
            InUse = False
        End If

    End Sub

    ''' <summary>
    ''' Always True in web mode. Otherwise the old connections are closed and disposed, and a new
    ''' one is opened. It returns the Ping result, or False on a MySqlException, whose message goes
    ''' to ErrorString, while other exceptions propagate.
    ''' </summary>
    Public Function Open() As Boolean
        If HTTPConnect Then Return True
        Dim ret As Boolean
        Try
            Try
                If Not m_dbConn Is Nothing AndAlso m_dbConn.State = ConnectionState.Open Then
                    m_dbConn.Close()
                End If

                If Not m_dbConnWrite Is Nothing AndAlso m_dbConnWrite.State = ConnectionState.Open Then
                    m_dbConnWrite.Close()
                End If
            Catch
            End Try
            Try
                If Not m_dbConn Is Nothing Then m_dbConn.Dispose()
                If Not m_dbConnWrite Is Nothing Then m_dbConnWrite.Dispose()
            Catch
            End Try
            m_dbConn = Nothing
            ' For the string constructor a new connection is built from ConnString. Otherwise the
            ' caller's template is cloned, so the password survives repeated reopens.
            m_dbConnRead = If(m_dbConnCaller Is Nothing, New MySqlConnection(ConnString), m_dbConnCaller.Clone())
            m_dbConnRead.Open()
            ' m_dbConn is assigned only after Open succeeds. If Open throws, m_dbConn stays
            ' Nothing, Open returns False, and the next CheckDB tries Open again.
            m_dbConn = m_dbConnRead
            ret = m_dbConn.Ping
        Catch mEx As MySqlException
            ErrorString = mEx.Message
            Select Case mEx.Number
                Case 0
                    'Cannot connect to MySql

                Case 1045
                    'Invalid username/password
            End Select
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' In web mode only the remote session is ended, with errors ignored; the shared proxy stays in
    ''' place for other instances. In direct mode the connection is closed, disposed and set to
    ''' Nothing, and a later query's CheckDB reopens it through Open. With the first constructor,
    ''' this disposes the connection object the caller passed in.
    ''' </summary>
    Public Sub Close()
        If HTTPConnect Then
            Try
                WebDB.FinishSession()
            Catch
            End Try
            Exit Sub
        End If
        Try
            InUse = False
            Try
                If Not m_dbConn Is Nothing AndAlso m_dbConn.State = ConnectionState.Open Then
                    m_dbConn.Close()
                End If

                If Not m_dbConnWrite Is Nothing AndAlso m_dbConnWrite.State = ConnectionState.Open Then
                    m_dbConnWrite.Close()
                End If
            Catch
            End Try
            Try
                If Not m_dbConn Is Nothing Then m_dbConn.Dispose()
                If Not m_dbConnWrite Is Nothing Then m_dbConnWrite.Dispose()
            Catch
            End Try
            m_dbConn = Nothing
            m_dbConnWrite = Nothing
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing in web mode. The setter swaps the connection without closing the old one;
    ''' Open later closes and disposes whatever m_dbConn holds at that time.
    ''' </summary>
    Public Property Conn() As MySqlConnection
        Get
            If HTTPConnect Then Return Nothing
            Return m_dbConn
        End Get
        Set(ByVal value As MySqlConnection)
            m_dbConn = value
        End Set
    End Property

    Public ReadOnly Property Busy() As Boolean
        Get
            Return InUse
        End Get
    End Property

    ''' <summary>
    ''' Uses CheckDB to test and, if needed, reopen the connection. On success CheckDB leaves the
    ''' reservation held, so it is released here. On failure CheckDB has already cleared it.
    ''' </summary>
    Public Sub Ping()
        If HTTPConnect Then Exit Sub
        If CheckDB() Then Exit Sub
        InUse = False
    End Sub

    ''' <summary>
    ''' Returns the affected-row count. In web mode it returns the service's value, or -1 on an
    ''' exception. Messages about failing to connect, the service being unavailable or timing out
    ''' are not logged.
    ''' </summary>
    Public Function Execute(ByVal SQL As String) As Integer
        Dim ret As Integer = 0
        If HTTPConnect Then
            Try
                Start = Now
                ' UrlEncode turns spaces into "+" and a literal plus into "%2b", so this Replace
                ' only touches spaces; for example "a b+c" becomes "a%20b%2bc".
                Dim rv As Integer = WebDB.Execute(WebUserName, WebPassword, HttpUtility.UrlEncode(SQL).Replace("+", "%20"), Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name))
                POSTSQL("Ex" & SQL)
                ret = rv
            Catch ex As Exception
                If Not ex.Message.Contains("Unable to connect") AndAlso Not ex.Message.Contains("Service Unavailable") AndAlso Not ex.Message.Contains("timed out") Then
                    LogDBEvents("WebDB Execute", ex, SQL)
                End If
                ret = -1
            End Try
            Return ret
        End If
        ' Empty SQL returns 0 without reserving the connection.
        If SQL.Length = 0 Then Return ret
        PRESQL(SQL)
        ' CheckDB returns True when it could not reserve or open a connection. The statement then
        ' does not run, and no reservation is held.
        If CheckDB() Then Return 0
        Try
            ret = MySqlHelper.ExecuteNonQuery(m_dbConn, SQL, Nothing)
        Catch ex As Exception
            ' A "command denied" error leaves ret at 0. A deadlock is retried once at once, with
            ' -1 if the retry fails. Any other error also leaves ret at 0.
            If ex.Message.IndexOf("command denied") > -1 Then Exit Try
            If ex.Message.StartsWith("Deadlock") Then
                Try
                    ret = MySqlHelper.ExecuteNonQuery(m_dbConn, SQL)
                Catch ex1 As Exception
                    ret = -1
                End Try
                Exit Try
            End If
            ' REVOKE statements and errors mentioning a duplicate or an unknown table are not
            ' logged.
            If Not SQL.ToLower.StartsWith("revoke") And ex.Message.ToLower.IndexOf("duplicate") = -1 And ex.Message.ToLower.IndexOf("unknown table") = -1 Then
                If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                    LogDBEvents("DB Execute", ex, SQL)
                End If
            End If
        End Try
        ' Every path through the Try reaches this line, so the reservation is released even after
        ' an error.
        POSTSQL(SQL)
        Return ret
    End Function

    ''' <summary>
    ''' Runs SQL that takes its values as parameters, @p0, @p1, ... in order, and answers the rows
    ''' changed. The web service takes SQL text only, so there the values are quoted into it.
    ''' </summary>
    Friend Function Execute(ByVal SQL As String, ByVal ParamArray Values() As Object) As Integer
        ' In web mode, Inline runs before any Try. An @pN with no matching value therefore throws
        ' to the caller instead of returning -1.
        If HTTPConnect Then Return Execute(Inline(SQL, Values))
        ' Errors return 0, and Finally releases the reservation on both the success path and the
        ' error path.
        If CheckDB() Then Return 0
        Try
            Return MySqlHelper.ExecuteNonQuery(m_dbConn, SQL, Parameters(Values))
        Catch ex As Exception
            LogDBEvents("DB Execute", ex, SQL)
            Return 0
        Finally
            POSTSQL(SQL)
        End Try
    End Function

    ''' <summary>
    ''' GetValue for SQL that takes its values as parameters, as Execute above does.
    ''' </summary>
    Friend Function GetValue(ByVal sql As String, ByVal NotFoundValue As String, ByVal ParamArray Values() As Object) As String
        ' Returns Nothing, not NotFoundValue, when CheckDB cannot reserve a connection. A missing
        ' row or a NULL returns NotFoundValue.
        If HTTPConnect Then Return GetValue(Inline(sql, Values), NotFoundValue)
        If CheckDB() Then Return Nothing
        Try
            Dim ret As Object = MySqlHelper.ExecuteScalar(m_dbConn, sql, Parameters(Values))
            If TypeOf ret Is DBNull Or ret Is Nothing Then Return NotFoundValue
            Return ret.ToString
        Catch ex As Exception
            LogDBEvents("DB GetValue", ex, sql)
            Return NotFoundValue
        Finally
            POSTSQL(sql)
        End Try
    End Function

    Private Shared Function Parameters(ByVal Values() As Object) As MySqlParameter()
        Dim list(Values.Length - 1) As MySqlParameter
        For i As Integer = 0 To Values.Length - 1
            list(i) = New MySqlParameter("@p" & i, Values(i))
        Next
        Return list
    End Function

    Private Shared Function Inline(ByVal SQL As String, ByVal Values() As Object) As String
        Return Text.RegularExpressions.Regex.Replace(SQL, "@p(\d+)",
            Function(m As Text.RegularExpressions.Match)
                Dim value As Object = Values(CInt(m.Groups(1).Value))
                If TypeOf value Is String Then Return modDBHelper.CheckString(CStr(value), " ")
                Return CStr(value)
            End Function)
    End Function

    ''' <summary>
    ''' Runs an insert and returns LAST_INSERT_ID from the same connection. It returns -9999 for
    ''' empty SQL, a failed statement, a failed web call or a NULL result, and 0 when CheckDB cannot
    ''' reserve a connection.
    ''' </summary>
    Friend Function ExecuteL(ByVal sql As String) As Integer
        If HTTPConnect Then
            Try
                Start = Now
                Dim rv As Integer = WebDB.ExecuteSQLL(WebUserName, WebPassword, HttpUtility.UrlEncode(sql).Replace("+", "%20"), Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name))
                POSTSQL("ES" & sql)
                Return rv
            Catch ex As Exception
                If Not ex.Message.Contains("Unable to connect") AndAlso Not ex.Message.Contains("Service Unavailable") AndAlso Not ex.Message.Contains("timed out") Then
                    LogDBEvents("WebDB ExecuteSQLL", ex, sql)
                End If
                Return -9999
            End Try
        End If

        If sql.Length = 0 Then Return -9999

        PRESQL(sql)
        If CheckDB() Then Return 0
        Try
            Try
                MySqlHelper.ExecuteNonQuery(m_dbConn, sql)
            Catch ex As Exception
                If ex.Message.StartsWith("Deadlock") Then
                    Try
                        ' Waits 5 ms and retries a deadlocked statement once. A second failure
                        ' returns -9999.
                        Threading.Thread.Sleep(5)
                        MySqlHelper.ExecuteNonQuery(m_dbConn, sql)
                    Catch ex1 As Exception
                        If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                            LogDBEvents("DB ExecuteSQLL", ex, sql)
                        End If
                        POSTSQL(sql)
                        Return -9999
                    End Try
                Else
                    If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                        LogDBEvents("DB ExecuteSQLL", ex, sql)
                    End If
                    POSTSQL(sql)
                    Return -9999
                End If
            End Try
            ' LAST_INSERT_ID is kept per connection, so it must run on m_dbConn while the
            ' reservation is still held. It reads 0 when the statement inserted no auto-increment
            ' row.
            Dim ret As Object = MySqlHelper.ExecuteScalar(m_dbConn, "Select LAST_INSERT_ID();")
            POSTSQL(sql)
            If TypeOf ret Is DBNull Or ret Is Nothing Then
                Return -9999
            End If
            ' The Object result is converted to Integer on return. A value outside Integer range
            ' throws there, and the Catch below returns -9999.
            Return ret
        Catch ex As Exception
            If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                LogDBEvents("DB ExecuteSQLL", ex, sql)
            End If
            POSTSQL(sql)
            Return -9999
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text. The web result is URL-decoded before it
    ''' is returned.
    ''' </summary>
    Friend Function GetValue(ByVal sql As String, Optional ByVal NotFoundValue As String = "-9999") As String
        If HTTPConnect Then
            Try
                Start = Now
                Dim rv As String = HttpUtility.UrlDecode(WebDB.GetValue(WebUserName, WebPassword, HttpUtility.UrlEncode(sql).Replace("+", "%20"), NotFoundValue, Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name)))
                POSTSQL("GV" & sql)
                Return rv
            Catch ex As Exception
                If Not ex.Message.Contains("Unable to connect") AndAlso Not ex.Message.Contains("Service Unavailable") AndAlso Not ex.Message.Contains("timed out") Then
                    LogDBEvents("WebDB GetValue", ex, sql)
                End If
                Return NotFoundValue
            End Try
        End If

        If sql.Length = 0 Then Return NotFoundValue

        PRESQL(sql)
        ' Returns Nothing, not NotFoundValue, when CheckDB cannot reserve a connection.
        If CheckDB() Then Return Nothing
        Dim ret As Object
        Try
            Try
                ret = MySqlHelper.ExecuteScalar(m_dbConn, sql)
            Catch ex As Exception
                If ex.Message.StartsWith("Deadlock") Then
                    Try
                        Threading.Thread.Sleep(5)
                        ret = MySqlHelper.ExecuteScalar(m_dbConn, sql)
                    Catch ex1 As Exception
                        If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                            LogDBEvents("DB GetValue", ex, sql)
                        End If
                        POSTSQL(sql)
                        Return NotFoundValue
                    End Try
                Else
                    If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                        LogDBEvents("DB GetValue", ex, sql)
                    End If
                    POSTSQL(sql)
                    Return NotFoundValue
                End If
            End Try

            POSTSQL(sql)
            If TypeOf ret Is DBNull Or ret Is Nothing Then
                Return NotFoundValue
            End If
            ' Binary values are read as ASCII text, one character per byte.
            If TypeOf ret Is Byte() Then
                Return System.Text.Encoding.ASCII.GetString(ret)
            End If
            ' UInt64 and SByte results are widened to Int64 and then returned as text; UInt64 5
            ' becomes "5". A UInt64 above Int64.MaxValue throws, and the Catch returns
            ' NotFoundValue.
            If TypeOf ret Is UInt64 Or TypeOf ret Is SByte Then
                Return Convert.ToInt64(ret)
            End If
            Return ret

        Catch ex As Exception
            If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                LogDBEvents("DB GetValue", ex, sql)
            End If
            POSTSQL(sql)
            Return NotFoundValue
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of every row as strings, with NULL as "". An error gives an empty
    ''' list, and a failed CheckDB gives Nothing.
    ''' </summary>
    Friend Function GetValues(ByVal sql As String) As ArrayList
        If HTTPConnect Then
            Try
                Start = Now
                Dim rv As New ArrayList(WebDB.GetValues(WebUserName, WebPassword, HttpUtility.UrlEncode(sql).Replace("+", "%20"), Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name)))
                ' The web reply encodes null characters as "%00". All items are decoded only when
                ' item 0 or item 1 contains "%00"; if only item 2 does, every item stays as
                ' received.
                If Not rv Is Nothing AndAlso rv.Count > 0 AndAlso (rv(0).ToString.Contains("%00") OrElse (rv.Count > 1 AndAlso rv(1).ToString.Contains("%00"))) Then
                    For i As Integer = 0 To rv.Count - 1
                        If rv(i).ToString.Contains("%00") Then
                            rv(i) = rv(i).ToString.Replace("%00", vbNullChar)
                        End If
                    Next
                End If
                POSTSQL("GVs" & sql)
                Return rv
            Catch ex As Exception
                If Not ex.Message.Contains("Unable to connect") AndAlso Not ex.Message.Contains("Service Unavailable") AndAlso Not ex.Message.Contains("timed out") Then
                    LogDBEvents("WebDB GetValues", ex, sql)
                End If
                Return New ArrayList
            End Try
        End If
        Dim ret As New ArrayList
        If sql.Length = 0 Then Return ret
        PRESQL(sql)
        If CheckDB() Then Return Nothing
        Dim ds As DataSet
        Try
            ds = MySqlHelper.ExecuteDataset(m_dbConn, sql)
            POSTSQL(sql)
            If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    If row.IsNull(0) Then
                        ret.Add("")
                    Else
                        ret.Add(row(0).ToString)
                    End If
                Next
            End If
            Try
                ds.Dispose()
            Catch
            End Try
            ds = Nothing
        Catch ex As Exception
            If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                LogDBEvents("DB GetValues", ex, sql)
            End If
            POSTSQL(sql)
            ret.Clear()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns column name to value for the first row only, because the Return sits inside the row
    ''' loop; a NULL becomes "" through ToString. No rows, an error or a failed CheckDB returns
    ''' Nothing. A repeated column name makes Add throw, and the Catch returns Nothing.
    ''' </summary>
    Friend Function getRowSet(ByVal sql As String) As Hashtable
        If HTTPConnect Then
            Try
                Start = Now
                ' The service answers with a flat list of alternating name and value. An odd count
                ' makes rv(i + 1) throw, and the Catch returns Nothing.
                Dim rv As New ArrayList(WebDB.getRowSet(WebUserName, WebPassword, HttpUtility.UrlEncode(sql).Replace("+", "%20"), Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name)))
                Dim ht As New Hashtable
                For i As Integer = 0 To rv.Count - 1 Step 2
                    ht.Add(rv(i).ToString, rv(i + 1).ToString.Replace("%00", vbNullChar))
                Next

                POSTSQL("GRS" & sql)
                Return ht
            Catch ex As Exception
                If Not ex.Message.Contains("Unable to connect") AndAlso Not ex.Message.Contains("Service Unavailable") AndAlso Not ex.Message.Contains("timed out") Then
                    LogDBEvents("WebDB GetRowSet", ex, sql)
                End If
                Return Nothing
            End Try
        End If

        If sql.Length = 0 Then Return Nothing
        PRESQL(sql)
        If CheckDB() Then Return Nothing
        Dim ds As DataSet
        Try
            ds = MySqlHelper.ExecuteDataset(m_dbConn, sql)
            POSTSQL(sql)
            If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                Dim ht As New Hashtable
                For Each row As DataRow In ds.Tables(0).Rows
                    For i As Integer = 0 To ds.Tables(0).Columns.Count - 1

                        ht.Add(ds.Tables(0).Columns(i).ColumnName, row(i).ToString)

                    Next
                    Return ht
                Next
            End If
            Return Nothing
        Catch ex As Exception
            If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                LogDBEvents("DB GetRowSet", ex, sql)
            End If
            POSTSQL(sql)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps column 0 to column 1 over all rows. The first row seen for each key wins, and NULL
    ''' becomes "". For example, rows (a,1), (a,2), (b,NULL) give {a:"1", b:""}.
    ''' </summary>
    Friend Function GetRowsTable(ByVal sql As String) As Hashtable
        If HTTPConnect Then
            Try
                Start = Now
                ' Pairs arrive flattened as key, value. A repeated key makes Add throw, which
                ' returns an empty Hashtable in web mode, unlike the direct path's first-wins
                ' rule.
                Dim rv As New ArrayList(WebDB.GetRowsTable(WebUserName, WebPassword, HttpUtility.UrlEncode(sql).Replace("+", "%20"), Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name)))
                Dim ht As New Hashtable
                For i As Integer = 0 To rv.Count - 1 Step 2
                    ht.Add(rv(i).ToString, rv(i + 1).ToString.Replace("%00", vbNullChar))
                Next
                POSTSQL("GRT" & sql)
                Return ht
            Catch ex As Exception
                If Not ex.Message.Contains("Unable to connect") AndAlso Not ex.Message.Contains("Service Unavailable") AndAlso Not ex.Message.Contains("timed out") Then
                    LogDBEvents("WebDB GetRowsTable", ex, sql)
                End If
                Return New Hashtable
            End Try
        End If
        Dim ret As New Hashtable
        If sql.Length = 0 Then Return ret
        PRESQL(sql)
        If CheckDB() Then Return Nothing
        Dim ds As DataSet
        Try
            ds = MySqlHelper.ExecuteDataset(m_dbConn, sql)
            POSTSQL(sql)
            If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    If Not ret.ContainsKey(row(0).ToString) Then
                        If row.IsNull(1) Then
                            ret.Add(row(0).ToString, "")
                        Else
                            ret.Add(row(0).ToString, row(1).ToString)
                        End If
                    End If
                Next
            End If
            Try
                ds.Dispose()
            Catch
            End Try
            ds = Nothing
        Catch ex As Exception
            If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                LogDBEvents("DB GetRowsTable", ex, sql)
            End If
            POSTSQL(sql)
            ret.Clear()
        End Try
        Return ret
    End Function


    ''' <summary>
    ''' Returns the first row of the first table, or Nothing when there is no result or no row. The
    ''' row still belongs to its DataSet.
    ''' </summary>
    Public Function ExecuteDataRow(ByVal SQL As String) As DataRow
        Dim ds As DataSet = ExecuteDataTable(SQL)
        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            Return ds.Tables(0).Rows(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Despite the name, it returns the whole DataSet. Empty SQL, a failed CheckDB or a failed
    ''' retry returns Nothing.
    ''' </summary>
    Public Function ExecuteDataTable(ByVal SQL As String) As DataSet
        If HTTPConnect Then
            Dim ds As DataSet
            Try
                Start = Now
                ds = WebDB.ExecuteDataTable(WebUserName, WebPassword, HttpUtility.UrlEncode(SQL).Replace("+", "%20"), Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name))
                POSTSQL("EDT" & SQL)
                Return ds
            Catch ex As Exception
                If Not ex.Message.Contains("Unable to connect") AndAlso Not ex.Message.Contains("Service Unavailable") AndAlso Not ex.Message.Contains("timed out") Then
                    LogDBEvents("WebDB ExecuteDataTable", ex, SQL)
                End If
                Return Nothing
            End Try
        End If
        If SQL.Length = 0 Then Return Nothing
        PRESQL(SQL)
        If CheckDB() Then Return Nothing
        Dim ds1 As DataSet = Nothing
        Try
            ds1 = MySqlHelper.ExecuteDataset(m_dbConn, SQL)

        Catch ex As Exception
            ' After any failure the reservation is released, CheckDB reopens the connection if
            ' Ping fails, and the query is retried once. A second failure, or a connection that
            ' CheckDB does not hand back, returns Nothing.
            POSTSQL(SQL)
            If CheckDB() Then Return Nothing
            Try
                ds1 = MySqlHelper.ExecuteDataset(m_dbConn, SQL)
            Catch ex1 As Exception
                If Not ex1.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex1.Message.Contains("command denied") Then
                    LogDBEvents("DB ExecuteDataTable", ex1, SQL)
                End If
            End Try
        End Try

        POSTSQL(SQL)
        Return ds1
    End Function

    ''' <summary>
    ''' Binds bdata as a single input Blob parameter named by Param, with its size set to
    ''' bdata.Length. Nothing for bdata throws at that length inside the Try and is caught. In web
    ''' mode the raw bytes go to the service, and Param is sent without URL encoding.
    ''' </summary>
    Public Sub CommandExecute(ByVal SQL As String, ByVal Param As String, ByVal bdata() As Byte)
        If HTTPConnect Then
            Try
                Start = Now
                WebDB.CommandExecute(WebUserName, WebPassword, HttpUtility.UrlEncode(SQL).Replace("+", "%20"), Param, bdata, Uri.EscapeDataString(System.Globalization.CultureInfo.CurrentCulture.Name))
                POSTSQL("CE" & SQL)
            Catch ex As Exception
                If Not ex.Message.Contains("Unable to connect") AndAlso Not ex.Message.Contains("Service Unavailable") AndAlso Not ex.Message.Contains("timed out") Then
                    LogDBEvents("WebDB CommandExecute", ex, SQL)
                End If
            End Try
            Exit Sub
        End If
        If SQL.Length = 0 Then Exit Sub
        PRESQL(SQL)
        If CheckDB() Then Exit Sub

        Dim cmd As New MySqlCommand
        Dim parm As MySqlParameter

        Try
            cmd.CommandText = SQL
            parm = New MySqlParameter(Param, _
                            MySqlDbType.Blob, _
                            bdata.Length, _
                            ParameterDirection.Input, _
                            False, _
                            0, _
                            0, _
                            Nothing, _
                            DataRowVersion.Current, _
                            bdata)


            cmd.Parameters.Add(parm)
            cmd.Connection = m_dbConn
            cmd.ExecuteNonQuery()
            parm = Nothing
        Catch ex As Exception
            If Not ex.Message.Contains("Fatal error encountered during command execution") AndAlso Not ex.Message.Contains("command denied") Then
                LogDBEvents("DB CommandExecute", ex, SQL)
            End If
        End Try

        POSTSQL(SQL)
        cmd.Dispose()
        cmd = Nothing
    End Sub

    ''' <summary>
    ''' Builds one multi-row INSERT from a delimited text file and runs it with a single Execute.
    ''' Each data row becomes "(" followed by Additional, then every field passed through
    ''' CheckString with "," as the end character, the trailing comma trimmed, and ")". Environment
    ''' variables in Filename are expanded, so "%TEMP%\x.csv" works.
    ''' </summary>
    Public Sub Import(ByVal SQL As String, ByVal Filename As String, Optional ByVal Additional As String = "", Optional ByVal delimiter As String = Nothing)
        Dim SQLString As String = ""
        Dim val As String
        Dim i As Integer
        Try
            Using reader As FileIO.TextFieldParser = New FileIO.TextFieldParser(Environment.ExpandEnvironmentVariables(Filename))
                With reader
                    .CommentTokens = {"#"}
                    ' With no delimiter given, the current culture's list separator is used.
                    .Delimiters = {If(delimiter Is Nothing, System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator, delimiter)}
                    .HasFieldsEnclosedInQuotes = True
                    ' Discards the first line, treating it as a header. Lines starting with "#"
                    ' are skipped as comments.
                    .ReadLine()
                    Dim currentRow() As String
                    While Not .EndOfData
                        SQLString &= "(" & Additional
                        currentRow = .ReadFields()
                        For i = 0 To currentRow.Length - 1
                            val = currentRow(i)
                            SQLString &= CheckString(val, ",")
                        Next
                        SQLString = SQLString.TrimEnd(",") & "),"
                    End While
                End With
            End Using
            ' The rows are joined by commas after SQL and " Values ". A file with only a header
            ' leaves nothing after " Values ". Any file or parse error goes to the Catch, and
            ' nothing is executed.
            SQLString = String.Format("{0} Values {1}", SQL, SQLString.TrimEnd(","))
            Execute(SQLString)
        Catch ex As Exception
            LogDBEvents("DB Import Error:", ex, SQL)
        End Try
    End Sub

    ''' <summary>
    ''' Only records the start time; the SQL is not changed despite ByRef.
    ''' </summary>
    Private Sub PRESQL(ByRef SQL As String)
        Start = Now
    End Sub


    Private Sub LogDBEvents(ByVal ID As String, ByVal ex As Exception, ByVal SQL As String)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns True when no usable reserved connection could be obtained, and False when the caller
    ''' now holds the reservation and must release it through POSTSQL. It waits up to 200 × 150 ms,
    ''' which is 30 seconds, for InUse to clear. The lock is held throughout, so other callers queue
    ''' behind the waiter.
    ''' </summary>
    Private Function CheckDB() As Boolean
        Dim ret As Boolean
        Try
            ' One caller at a time waits, tests and sets, so two callers never both find it free.
            SyncLock InUseLock
                For i As Integer = 1 To 200
                    If InUse = False Then Exit For
                    Threading.Thread.Sleep(150)
                Next
                If InUse = True Then
                    Return True
                Else
                    InUse = True
                End If
            End SyncLock
            ' A live connection is reused. A failed Ping, a closed state or a missing connection
            ' leads to Open, and a False from Open becomes a True result here.
            If Not m_dbConn Is Nothing Then
                If m_dbConn.Ping Then
                    If m_dbConn.State = ConnectionState.Closed Then
                        ret = Not Open()
                    Else
                        ret = False
                    End If
                Else
                    ret = Not Open()
                End If
            Else
                ret = Not Open()
            End If
        Catch
            ret = True
        End Try
        If ret Then InUse = False
        Return ret
    End Function

    ''' <summary>
    ''' Releases the reservation; the argument is ignored.
    ''' </summary>
    Private Sub POSTSQL(ByRef SQL As String)
        InUse = False
    End Sub

    ''' <summary>
    ''' Same as GetValue with the same default.
    ''' </summary>
    Friend Function GetSQL(ByVal sql As String, Optional ByVal NotFoundValue As String = "-9999") As String
        Return GetValue(sql, NotFoundValue)
    End Function

    ''' <summary>
    ''' Follows MySQL's offset, count order. Limit(10, 20) gives " Limit 20, 10", Limit(10, 0) gives
    ''' " Limit 10", and both zero give "". The Start parameter hides the Start field.
    ''' </summary>
    Friend Function Limit(ByVal Count As Integer, ByVal Start As Integer) As String
        If Start > 0 Then
            Return " Limit " & Start & ", " & Count
        ElseIf Count > 0 Then
            Return " Limit " & Count
        End If
        Return ""
    End Function

    ''' <summary>
    ''' This and the next three members pass their arguments unchanged to the same-named modDBHelper
    ''' functions.
    ''' </summary>
    Public Function CheckBytes(ByVal bytes() As Byte, Optional ByVal endchar As String = "") As String
        Return modDBHelper.CheckBytes(bytes, endchar)
    End Function

    Public Function CheckString(ByVal data As String, Optional ByVal endchar As String = "") As String
        Return modDBHelper.CheckString(data, endchar)
    End Function

    Public Function TimeFormat(ByVal Time As String) As String
        Return modDBHelper.TimeFormat(Time)
    End Function

    Public Function TimeFormat(ByVal Time As Date) As String
        Return modDBHelper.TimeFormat(Time)
    End Function
End Class
