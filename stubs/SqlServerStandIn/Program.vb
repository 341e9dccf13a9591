' A stand-in for SQL Server, not SQL Server: it listens on 127.0.0.1 and runs the SQL it is sent on
' an SQLite database file. Arguments: port, database file, and optionally a .sql script that makes
' the database anew at start.
Module Program
    Sub Main(args As String())
        Dim server As New TdsServer(CInt(args(0)), args(1), If(args.Length > 2, args(2), Nothing))
        Console.WriteLine($"SQL Server stand-in on 127.0.0.1,{server.Port} over {args(1)}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
