Option Strict On
Option Explicit On
Imports MySql.Data
Imports MySql.Data.MySqlClient
Module modLink

    ''' <summary>
    ''' Inserts one link with all three values escaped and quoted. Category's endchar closes the
    ''' VALUES list, and the result is whatever db.ExecuteL returns.
    ''' </summary>
    Friend Function Create(ByVal Name As String, ByVal URL As String, ByVal Category As String, ByVal db As clsDB) As Integer
        Dim sql As String = "insert into links (`Name`,`URL`,`Category`) VALUES("
        sql &= CheckString(Name, ",")
        sql &= CheckString(URL, ",")
        sql &= CheckString(Category, ")")

        Return db.ExecuteL(sql)
    End Function

    ''' <summary>
    ''' Fills a clsLinkInfo from the row with this LinkID. A NULL LinkID makes CInt throw, while
    ''' NULL text columns become empty strings.
    ''' </summary>
    Friend Function Load_byID(ByVal LinkID As Integer, ByVal db As clsDB) As clsLinkInfo
        Dim sql As String = "select * from links where `LinkID` = " & LinkID
        Dim link As New clsLinkInfo
        Dim dr As DataRow = db.ExecuteDataRow(sql)
        With link
            .LinkID = CInt(dr.Item("LinkID"))
            .Name = dr.Item("Name").ToString
            .URL = dr.Item("URL").ToString
            .Category = dr.Item("Category").ToString
        End With
        Return link
    End Function

    ''' <summary>
    ''' Rewrites all three fields of the given link. Category gets a space as endchar so that the
    ''' where clause is kept apart from it.
    ''' </summary>
    Friend Function Save(ByVal LinkID As Integer, ByVal Name As String, ByVal URL As String, ByVal Category As String, ByVal db As clsDB) As Integer
        Dim sql As String = "update links SET "
        sql &= "`Name`=" & CheckString(Name, ",")
        sql &= "`URL`=" & CheckString(URL, ",")
        sql &= "`Category`=" & CheckString(Category, " ")
        sql &= "where `LinkID` = " & LinkID

        Return db.Execute(sql)
    End Function

    ''' <summary>
    ''' Returns name, separator and LinkID strings ordered by name. As in modContact, Seperator is a
    ''' SQL expression that defaults to a NUL character.
    ''' </summary>
    Friend Function getLinksA(ByVal db As clsDB, Optional ByVal Seperator As String = "CHAR(0)") As ArrayList
        Dim sql As String = "select convert(CONCAT(`Name`," & Seperator & ",`LinkID`) using latin1) from links order by `Name`"
        Return db.GetValues(sql)
    End Function

    Friend Function getLinkDR(ByVal LinkID As Integer, ByVal db As clsDB) As DataRow
        Dim sql As String = "select * from links where `LinkID` = " & LinkID
        Return db.ExecuteDataRow(sql)
    End Function

    Friend Function getLinksDS(ByVal db As clsDB, Optional ByVal Count As Integer = 0, Optional ByVal Start As Integer = 0) As DataSet
        Dim sql As String = "select * from links"
        sql &= db.Limit(Count, Start)
        Return db.ExecuteDataTable(sql)
    End Function

    ''' <summary>
    ''' Fetches the same row as getLinkDR, but as the Hashtable that db.getRowSet builds.
    ''' </summary>
    Friend Function getLinkHT(ByVal LinkID As Integer, ByVal db As clsDB) As Hashtable
        Dim sql As String = "select * from links where `LinkID` = " & LinkID
        Return db.getRowSet(sql)
    End Function

    ''' <summary>
    ''' DISTINCT makes each category value appear once.
    ''' </summary>
    Friend Function getCategoriesA(ByVal db As clsDB) As ArrayList
        Dim sql As String = "select distinct `Category` from links"
        Return db.GetValues(sql)
    End Function

    ''' <summary>
    ''' Looks up the link's URL with GetValue and opens that text through the string overload.
    ''' </summary>
    Friend Sub SurfTo(ByVal LinkID As Integer, ByVal db As clsDB)
        Dim sql As String = "select `URL` from links where `LinkID` = " & LinkID
        SurfTo(db.GetValue(sql, "-9999"))
        sql = Nothing
    End Sub
    Friend Sub SurfTo(ByVal URL As String)
        ' Mono on Linux does not hand a URL given to Process.Start on to the desktop's opener, so
        ' xdg-open is started by name there.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' Double quotes around the URL keep it a single argument to xdg-open even when it
            ' contains spaces.
            Process.Start("xdg-open", """" & URL & """")
        Else
            Process.Start(URL)
        End If
    End Sub

    ''' <summary>
    ''' Counts all link rows; CInt needs GetValue to yield numeric text.
    ''' </summary>
    Friend Function Count(ByVal db As clsDB) As Integer
        Dim sql As String = "select COUNT(*) from links"
        Return CInt(db.GetValue(sql, "-9999"))
    End Function

End Module
