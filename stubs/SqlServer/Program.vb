' Starts the SQL Server stand-in (see TdsServer.vb) from the command line.
Module Program

    ''' <summary>Arguments: --port N (default 14330), --db file, --schema file applied to a new database file.</summary>
    Function Main(ByVal args As String()) As Integer
        Dim options As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"--port", "14330"}, {"--db", "standin.db"}, {"--schema", Nothing}}
        For i As Integer = 0 To args.Length - 2 Step 2
            options(args(i)) = args(i + 1)
        Next
        If options("--schema") Is Nothing AndAlso Not File.Exists(options("--db")) Then
            Console.Error.WriteLine("Usage: SqlServerStandIn --port 14330 --db file.db --schema schema.sql")
            Return 2
        End If
        Dim server As New TdsServer(Integer.Parse(options("--port"), CultureInfo.InvariantCulture), options("--db"), options("--schema"))
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & server.Port & " with " & Path.GetFullPath(options("--db")))
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

End Module
