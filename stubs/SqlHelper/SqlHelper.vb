' Stand-in for Microsoft's data-access helper class SqlHelper, which no package registry serves.
' Only the two members that the library calls are here; they do the work with SqlCommand and
' SqlDataAdapter on the caller's open connection.
Public NotInheritable Class SqlHelper

    Private Shared Function CreateCommand(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters As SqlParameter()) As SqlCommand
        Dim command As New SqlCommand(commandText, connection)
        command.CommandType = commandType
        If commandParameters IsNot Nothing Then command.Parameters.AddRange(commandParameters)
        Return command
    End Function

    ''' <summary>Runs the command and returns the rows affected; output and return-value parameters come back filled.</summary>
    Public Shared Function ExecuteNonQuery(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters As SqlParameter()) As Integer
        Using command As SqlCommand = CreateCommand(connection, commandType, commandText, commandParameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Fills a new DataSet with every result set the command returns.</summary>
    Public Shared Function ExecuteDataset(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String) As DataSet
        Using command As SqlCommand = CreateCommand(connection, commandType, commandText, Nothing)
            Dim ds As New DataSet
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(ds)
            End Using
            Return ds
        End Using
    End Function

End Class
