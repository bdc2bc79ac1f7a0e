''' <summary>
''' Logs in with: server port database user password, and prints the clients and tickets it reads.
''' </summary>
Module Program
    ''' <summary>
    ''' Exit codes are 2 for a wrong argument count, 1 for a failed login and 0 after printing.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length <> 5 Then
            Console.Error.WriteLine("usage: MELVERO.Example.exe server port database user password")
            Return 2
        End If
        Dim api As New clsAPI
        ' Login takes user and password first, then server, port and database, so the command-line
        ' order is reshuffled here. CInt throws on a non-numeric port.
        If Not api.Login(args(3), args(4), args(0), CInt(args(1)), args(2)) Then
            Console.Error.WriteLine("login failed")
            Return 1
        End If
        Console.WriteLine("Clients: " & api.Client.Count)
        ' Only the first table of each DataSet is printed.
        For Each row As DataRow In api.Client.DataSet.Tables(0).Rows
            Console.WriteLine("  " & row("ClientID").ToString & " " & row("Name").ToString)
        Next
        Console.WriteLine("Tickets: " & api.Ticket.Count)
        For Each row As DataRow In api.Ticket.DataSet.Tables(0).Rows
            Console.WriteLine("  " & row("TicketID").ToString & " " & row("Subject").ToString)
        Next
        Return 0
    End Function
End Module
