''' <summary>
''' Runs raw SQL through the library's clsDB and checks the results through the test's own
''' connection: row counts from Execute and the two read helpers, a byte array stored through a
''' named parameter, and a CSV file loaded by Import.
''' </summary>
Public Class SqlTests

    <Fact>
    Public Sub RawSqlRunsReadsStoresABlobAndImportsACsvFile()
        Dim db As clsDB = TestDb.Login().SQL
        Dim name As String = "sql" & Guid.NewGuid.ToString("N")
        ' One INSERT with two value tuples makes Execute answer 2. The GUID name keeps the counts
        ' below clear of rows from other runs.
        Assert.Equal(2, db.Execute("INSERT INTO infocategory (CategoryName) VALUES ('" & name & "'), ('" & name & "')"))
        Assert.Equal(2, db.ExecuteDataTable("SELECT * FROM infocategory WHERE CategoryName = '" & name & "'").Tables(0).Rows.Count)
        Assert.Equal(name, db.ExecuteDataRow("SELECT CategoryName FROM infocategory WHERE CategoryName = '" & name & "'")(0).ToString)

        Dim blob As Byte() = {0, 1, 2, 255, 39, 92}
        db.CommandExecute("INSERT INTO ticketdata (Address, Attachment) VALUES ('" & name & "', ?blob)", "?blob", blob)
        ' The bytes go in through the ?blob parameter and come back over a separate connection, so
        ' the byte-for-byte comparison covers the whole round trip.
        Assert.Equal(blob, CType(TestDb.Query("SELECT Attachment FROM ticketdata WHERE Address = @p0", name).Rows(0)(0), Byte()))

        Dim csv As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(csv, "Name,Category" & vbLf & name & ",""first, quoted""" & vbLf & "# a comment" & vbLf & name & ",second" & vbLf)
        ' Only rows whose Name is the unique name are read back. So the test shows that the quoted
        ' field keeps its comma and drops its quotes, and that the two data lines arrive in file
        ' order.
        db.Import("INSERT INTO links (Name, Category)", csv, "", ",")
        Dim rows As DataTable = TestDb.Query("SELECT Category FROM links WHERE Name = @p0 ORDER BY LinkID", name)
        Assert.Equal({"first, quoted", "second"}, rows.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
    End Sub
End Class
