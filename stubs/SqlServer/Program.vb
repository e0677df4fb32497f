' Starts the SQL Server stand-in (see TdsServer.vb): SqlServerStandIn.exe PORT DATABASE_FILE [SQL_FILE ...]
' runs each SQL file against the SQLite database file, then serves TDS on 127.0.0.1:PORT.
Module Program

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServerStandIn.exe PORT DATABASE_FILE [SQL_FILE ...]")
            Return 2
        End If
        Dim server As New TdsServer(args(1))
        For Each script As String In args.Skip(2)
            server.RunScript(script)
        Next
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & server.Start(CInt(args(0))))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function

End Module
