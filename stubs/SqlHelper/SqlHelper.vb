' Stand-in for Microsoft's data-access helper class SqlHelper, which no package registry serves.
' Only the two members that the library calls are here; they do the work with SqlCommand and
' SqlDataAdapter on the caller's open connection.
Public NotInheritable Class SqlHelper

    Private Sub New()
    End Sub

    Private Shared Function CreateCommand(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters As SqlParameter()) As SqlCommand
        Dim command As New SqlCommand(commandText, connection)
        command.CommandType = commandType
        If commandParameters IsNot Nothing Then
            For Each parameter As SqlParameter In commandParameters
                ' Nothing as an input value means NULL, as the helper has always treated it.
                If parameter.Value Is Nothing AndAlso parameter.Direction <> ParameterDirection.ReturnValue Then parameter.Value = DBNull.Value
                command.Parameters.Add(parameter)
            Next
        End If
        Return command
    End Function

    ''' <summary>Runs the command and returns the rows affected; output and return-value parameters come back filled.</summary>
    Public Shared Function ExecuteNonQuery(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters As SqlParameter()) As Integer
        Using command As SqlCommand = CreateCommand(connection, commandType, commandText, commandParameters)
            Dim rowsAffected As Integer = command.ExecuteNonQuery()
            ' The parameters belong to the caller, who may use them again with another command.
            command.Parameters.Clear()
            Return rowsAffected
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
