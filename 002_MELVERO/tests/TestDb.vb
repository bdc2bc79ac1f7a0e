Imports MySql.Data.MySqlClient

''' <summary>
''' The loopback database the tests run against, from the MELVERO_DB_* environment settings.
''' Tests that add groups remove them: with no groups defined, a named user sees every client.
''' </summary>
Public Module TestDb
    Public Function Setting(ByVal name As String) As String
        Dim value As String = Environment.GetEnvironmentVariable("MELVERO_DB_" & name)
        If String.IsNullOrEmpty(value) Then Throw New InvalidOperationException("MELVERO_DB_" & name & " is not set")
        Return value
    End Function

    ''' <summary>A clsAPI logged in as the tests' database user.</summary>
    Public Function Login() As clsAPI
        EnsureUser()
        Dim api As New clsAPI
        Assert.True(api.Login(Setting("USER"), Setting("PASSWORD"), Setting("SERVER"), CInt(Setting("PORT")), Setting("NAME")))
        Return api
    End Function

    ''' <summary>The users row of the database user, which clsUser loads at login.</summary>
    Public Sub EnsureUser()
        Query("INSERT INTO users (Name) SELECT @p0 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM users WHERE Name = @p0)", Setting("USER"))
    End Sub

    ''' <summary>Runs SQL on a connection of the test's own, beside the library's.</summary>
    Public Function Query(ByVal sql As String, ParamArray args() As Object) As DataTable
        Using conn As New MySqlConnection(ConnectionString())
            conn.Open()
            Dim cmd As New MySqlCommand(sql, conn)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, args(i))
            Next
            Dim table As New DataTable
            table.Load(cmd.ExecuteReader())
            Return table
        End Using
    End Function

    ''' <summary>Runs an INSERT and answers the id it made.</summary>
    Public Function NewId(ByVal sql As String, ParamArray args() As Object) As Integer
        Return CInt(Query(sql & "; SELECT LAST_INSERT_ID()", args).Rows(0)(0))
    End Function

    ''' <summary>The first row that the SQL answers.</summary>
    Public Function Row(ByVal sql As String, ParamArray args() As Object) As DataRow
        Return Query(sql, args).Rows(0)
    End Function

    Public Function ConnectionString() As String
        Return "Server=" & Setting("SERVER") & ";Port=" & Setting("PORT") & ";Database=" & Setting("NAME") & ";User Id=" & Setting("USER") & ";Password=" & Setting("PASSWORD") & ";Pooling=False;Convert Zero Datetime=True"
    End Function
End Module
