<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The SQL Server stand-in, started in this process for each test on a free loopback port with a fresh database.</summary>
Public Module StandIn

    Public ReadOnly SchemaPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")

    ''' <summary>Returns the connection string of a new stand-in holding the schema and nothing else.</summary>
    Public Function NewDatabase() As String
        Dim databasePath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Dim server As New SqlServerStandIn.TdsServer(0, databasePath, SchemaPath)
        Return "Data Source=127.0.0.1," & server.Port & ";User ID=sa;Password=standin;Encrypt=False"
    End Function

    Public Function Query(ByVal connectionString As String, ByVal sql As String) As DataTable
        Dim table As New DataTable
        Using adapter As New SqlDataAdapter(sql, connectionString)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    Public Sub Execute(ByVal connectionString As String, ByVal sql As String, ByVal ParamArray parameters As SqlParameter())
        Using connection As New SqlConnection(connectionString), command As New SqlCommand(sql, connection)
            command.Parameters.AddRange(parameters)
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

End Module
