Imports System.IO

''' <summary>Links: create, save, load, list and open.</summary>
Public Class LinkTests

    <Fact>
    Public Sub LinksAreCreatedSavedListedAndLoaded()
        Dim name As String = "link " & Guid.NewGuid.ToString("N")
        Dim links = TestDb.Login().Link
        ' Hosts under .invalid never resolve, so nothing is fetched.
        Dim id = links.Create(name, "http://a.example.invalid/", "cat a")
        Dim info = links.Load_byID(id)
        Assert.Equal("http://a.example.invalid/|cat a", info.URL & "|" & info.Category)
        info.Category = name & " cat"
        links.Save(info)
        ' getLinksA answers a non-generic list, hence the Cast. An entry is the name, Chr(0) and
        ' the LinkID.
        Assert.Contains(name & Chr(0) & id, links.getLinksA().Cast(Of String))
        Assert.Contains(name & " cat", links.getCategoriesA().Cast(Of String))
        ' The overload with separate fields answers the number of rows changed: 1 for this one
        ' link.
        Assert.Equal(1, links.Save(id, name & " b", "http://b.example.invalid/", "cat b"))
        Dim row As DataRow = TestDb.Query("select Name, URL, Category from links where LinkID=@p0", id).Rows(0)
        ' ItemArray follows the SELECT's column order: Name, URL, Category.
        Assert.Equal(name & " b,http://b.example.invalid/,cat b", String.Join(",", row.ItemArray))
    End Sub

    <Fact>
    Public Sub SavingALinkInfoAnswersTheRowsChanged()
        Dim links = TestDb.Login().Link
        Dim info = links.Load_byID(links.Create("link " & Guid.NewGuid.ToString("N"), "http://c.example.invalid/", "cat c"))
        info.URL = "http://d.example.invalid/"
        Assert.Equal(1, links.Save(info))
    End Sub

    <Fact>
    Public Sub LinkIsOpenedWithTheDesktopOpener()
        ' The stubs folder, five levels above the test assembly, goes first on PATH so that its
        ' opener is found before the system one. The opener then writes each URL to the file named
        ' by MELVERO_OPENED_URLS.
        Dim stubs As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(LinkTests).Assembly.Location), "../../../../../stubs"))
        Dim opened As String = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("MELVERO_OPENED_URLS", opened)
        ' The query string and the fragment check that the URL reaches the opener unchanged.
        Dim url As String = "http://e.example.invalid/?q=" & Guid.NewGuid.ToString("N") & "#top"
        Dim links = TestDb.Login().Link
        links.SurfTo(links.Create("link", url, "cat e"))
        ' The opener runs apart from the test, so the file is polled up to 50 times at 100 ms,
        ' five seconds in all, before the assertion.
        For i As Integer = 1 To 50
            If File.ReadAllText(opened) <> "" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' TrimEnd drops any trailing line ending after the URL.
        Assert.Equal(url, File.ReadAllText(opened).TrimEnd())
        File.Delete(opened)
    End Sub
End Class
