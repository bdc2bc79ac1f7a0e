' Stand-in for the product's web control-center service, which can't be had: the methods that
' the library's proxy (002_MELVERO/src/WebControlCenter/WebControlCenter.vb) calls, in the same
' XML namespace. Each URL-decodes the SQL it gets and runs it on the loopback MariaDB as the user
' and password it is given, and answers in the form clsDB reads.
Imports System.Configuration
Imports System.Globalization
Imports System.Threading
Imports System.Web
Imports System.Web.Services
Imports MySql.Data.MySqlClient

Namespace WebControlCenterStandIn

    <WebService([Namespace]:=WebControlCenter.ServiceNamespace)> _
    <WebServiceBinding(Name:="WebControlCenterSoap", [Namespace]:=WebControlCenter.ServiceNamespace)> _
    Public Class WebControlCenter
        Inherits WebService

        Public Const ServiceNamespace As String = "http//www.EvvaLinSoft.com/WebControlCenter/"

        ''' <summary>The session's own connection, so temporary tables and session settings last from call to call.</summary>
        Private Function Connection(ByVal UserName As String, ByVal Password As String, ByVal Culture As String) As MySqlConnection
            If Not String.IsNullOrEmpty(Culture) Then
                Thread.CurrentThread.CurrentCulture = New CultureInfo(Uri.UnescapeDataString(Culture))
            End If
            Dim key As String = UserName & vbNullChar & Password
            Dim conn As MySqlConnection = TryCast(Session("conn"), MySqlConnection)
            If conn IsNot Nothing AndAlso (CStr(Session("key")) <> key OrElse conn.State <> ConnectionState.Open) Then
                conn.Dispose()
                conn = Nothing
            End If
            If conn Is Nothing Then
                conn = New MySqlConnection("Server=" & Setting("SERVER") & ";Port=" & Setting("PORT") & ";Database=" & Setting("NAME") & ";User Id=" & UserName & ";Password=" & Password & ";Pooling=False;Convert Zero Datetime=True")
                conn.Open()
                Session("conn") = conn
                Session("key") = key
            End If
            Return conn
        End Function

        Private Shared Function Setting(ByVal name As String) As String
            Dim value As String = Environment.GetEnvironmentVariable("MELVERO_DB_" & name)
            If String.IsNullOrEmpty(value) Then value = ConfigurationManager.AppSettings("MELVERO_DB_" & name)
            Return value
        End Function

        Private Shared Function Decode(ByVal SQL As String) As String
            Return HttpUtility.UrlDecode(SQL)
        End Function

        ''' <summary>NUL can't travel in XML, so it goes as "%00", which clsDB turns back.</summary>
        Private Shared Function Text(ByVal value As Object) As String
            Return value.ToString.Replace(vbNullChar, "%00")
        End Function

        Private Function Table(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As DataTable
            Return ExecuteDataTable(UserName, Password, SQL, Culture).Tables(0)
        End Function

        <WebMethod(EnableSession:=True)> _
        Public Sub SetCulture(ByVal UserName As String, ByVal Password As String, ByVal Culture As String)
            Connection(UserName, Password, Culture)
        End Sub

        <WebMethod(EnableSession:=True)> _
        Public Sub FinishSession()
            Dim conn As MySqlConnection = TryCast(Session("conn"), MySqlConnection)
            If conn IsNot Nothing Then conn.Dispose()
            Session.Abandon()
        End Sub

        <WebMethod(EnableSession:=True)> _
        Public Function Execute(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Integer
            Return MySqlHelper.ExecuteNonQuery(Connection(UserName, Password, Culture), Decode(SQL))
        End Function

        <WebMethod(EnableSession:=True)> _
        Public Function ExecuteSQLL(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Integer
            Dim conn As MySqlConnection = Connection(UserName, Password, Culture)
            MySqlHelper.ExecuteNonQuery(conn, Decode(SQL))
            Return CInt(MySqlHelper.ExecuteScalar(conn, "Select LAST_INSERT_ID();"))
        End Function

        ''' <summary>URL-encoded, as clsDB URL-decodes it; converted to text as clsDB does over MariaDB.</summary>
        <WebMethod(EnableSession:=True)> _
        Public Function GetValue(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal NotFoundValue As String, ByVal Culture As String) As String
            Dim ret As Object = MySqlHelper.ExecuteScalar(Connection(UserName, Password, Culture), Decode(SQL))
            If ret Is Nothing OrElse TypeOf ret Is DBNull Then
                ret = NotFoundValue
            ElseIf TypeOf ret Is Byte() Then
                ret = System.Text.Encoding.ASCII.GetString(CType(ret, Byte()))
            ElseIf TypeOf ret Is UInt64 OrElse TypeOf ret Is SByte Then
                ret = Convert.ToInt64(ret)
            End If
            Return HttpUtility.UrlEncode(CStr(ret))
        End Function

        <WebMethod(EnableSession:=True)> _
        Public Function GetValues(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Object()
            Dim ret As New List(Of Object)
            For Each row As DataRow In Table(UserName, Password, SQL, Culture).Rows
                ret.Add(Text(row(0)))
            Next
            Return ret.ToArray
        End Function

        ''' <summary>The first row as column name, value, column name, value...</summary>
        <WebMethod(EnableSession:=True)> _
        Public Function getRowSet(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Object()
            Dim dt As DataTable = Table(UserName, Password, SQL, Culture)
            Dim ret As New List(Of Object)
            If dt.Rows.Count > 0 Then
                For Each col As DataColumn In dt.Columns
                    ret.Add(col.ColumnName)
                    ret.Add(Text(dt.Rows(0)(col)))
                Next
            End If
            Return ret.ToArray
        End Function

        ''' <summary>Column 0 and column 1 of each row as key, value, key, value...</summary>
        <WebMethod(EnableSession:=True)> _
        Public Function GetRowsTable(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Object()
            Dim ret As New List(Of Object)
            For Each row As DataRow In Table(UserName, Password, SQL, Culture).Rows
                ret.Add(Text(row(0)))
                ret.Add(Text(row(1)))
            Next
            Return ret.ToArray
        End Function

        <WebMethod(EnableSession:=True)> _
        Public Function ExecuteDataTable(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As DataSet
            Return MySqlHelper.ExecuteDataset(Connection(UserName, Password, Culture), Decode(SQL))
        End Function

        ''' <summary>Runs the statement with the bytes as its parameter named Param.</summary>
        <WebMethod(EnableSession:=True)> _
        Public Sub CommandExecute(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Param As String, ByVal Data() As Byte, ByVal Culture As String)
            Using cmd As New MySqlCommand(Decode(SQL), Connection(UserName, Password, Culture))
                cmd.Parameters.Add(Param, MySqlDbType.Blob).Value = Data
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
