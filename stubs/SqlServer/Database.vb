' Part of the SQL Server stand-in (see TdsServer.vb): the SQLite database behind one connection,
' running SQL text as it comes and carrying out the RA_/RU_/RD_ table procedures plainly.

Friend Class Database
    Implements IDisposable
    Private Const Done As Integer = &HFD, DoneInProc As Integer = &HFF, SelectCommand As Integer = &HC1
    Private ReadOnly m_connection As SqliteConnection

    Public Sub New(ByVal path As String)
        m_connection = New SqliteConnection("Data Source=" & path & ";Version=3")
        m_connection.Open()
        Using command As New SqliteCommand("PRAGMA foreign_keys = ON; PRAGMA busy_timeout = 30000", m_connection)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Creates the database file with the schema when the file does not exist yet.</summary>
    Public Shared Sub Prepare(ByVal path As String, ByVal schemaPath As String)
        If File.Exists(path) Then Return
        Using database As New Database(path), command As New SqliteCommand(File.ReadAllText(schemaPath), database.m_connection)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs SQL text with its parameters, writing each result set and then doneToken. On a SQLite
    ''' error it writes an ERROR token (and a DONE with the error bit for a batch) and returns False.
    ''' </summary>
    Public Function Execute(ByVal sql As String, ByVal parameters As List(Of TdsParameter), ByVal w As TdsWriter, ByVal doneToken As Integer) As Boolean
        Try
            ' The SQL text goes to SQLite exactly as received, so only statements in SQLite's
            ' dialect succeed, where SQL Server would run T-SQL.
            Using command As SqliteCommand = NewCommand(sql, parameters.Select(Function(p) p.Name).ToList(), parameters), reader As SqliteDataReader = command.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then WriteResult(reader, w, doneToken)
                Loop While reader.NextResult()
                Dim affected As Integer = reader.RecordsAffected
                w.Done(doneToken, If(affected >= 0, &H10, 0), Math.Max(affected, 0))
            End Using
            Return True
        Catch ex As SqliteException
            ' Every SQLite failure becomes error number 50000 carrying the SQLite message, not the
            ' error number SQL Server would raise for the same failure.
            w.Error(50000, ex.Message, "")
            If doneToken = Done Then w.Done(Done, 2, 0)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Carries out RA_T (insert), RU_T (update by primary key) or RD_T (delete by primary key) on
    ''' table T. A failure sets a non-zero status and puts SQLite's message in @ErrorMsg. Returns
    ''' False for any other procedure name.
    ''' </summary>
    Public Function RunProcedure(ByVal name As String, ByVal parameters As List(Of TdsParameter), ByVal w As TdsWriter, ByRef status As Integer) As Boolean
        ' Unlike SQL Server, this has no stored procedure definitions: a name made of RA_, RU_ or
        ' RD_ and a table name becomes a single INSERT, UPDATE or DELETE. That statement is built
        ' from the input parameter names, which must match the column names.
        Dim kind As String = If(name.Length > 3, name.Substring(0, 3).ToUpperInvariant(), "")
        If kind <> "RA_" AndAlso kind <> "RU_" AndAlso kind <> "RD_" Then Return False
        Dim table As String = Quote(name.Substring(3))
        Dim inputs As List(Of TdsParameter) = parameters.Where(Function(p) Not p.IsOutput).ToList()
        Dim columns As List(Of String) = inputs.Select(Function(p) p.Name.TrimStart("@"c)).ToList()
        Dim names As New List(Of String)
        For i As Integer = 0 To inputs.Count - 1
            names.Add("@p" & i)
        Next
        Dim sql As String
        Try
            Select Case kind
                Case "RA_"
                    sql = "INSERT INTO " & table & " (" & String.Join(", ", columns.Select(AddressOf Quote)) & ") VALUES (" & String.Join(", ", names) & ")"
                Case "RU_"
                    Dim key As String = PrimaryKey(table)
                    Dim keyIndex As Integer = columns.FindIndex(Function(c) c.Equals(key, StringComparison.OrdinalIgnoreCase))
                    If keyIndex < 0 Then Throw New ArgumentException("Procedure " & name & " expects parameter '@" & key & "', which was not supplied.")
                    sql = "UPDATE " & table & " SET " & String.Join(", ", columns.Select(Function(c, i) Quote(c) & " = " & names(i))) & " WHERE " & Quote(key) & " = " & names(keyIndex)
                Case Else
                    If inputs.Count <> 1 Then Throw New ArgumentException("Procedure " & name & " takes one key parameter, " & inputs.Count & " were supplied.")
                    sql = "DELETE FROM " & table & " WHERE " & Quote(PrimaryKey(table)) & " = @p0"
            End Select
            Using command As SqliteCommand = NewCommand(sql, names, inputs)
                w.Done(DoneInProc, &H11, command.ExecuteNonQuery())
            End Using
            status = 0
        Catch ex As Exception When TypeOf ex Is SqliteException OrElse TypeOf ex Is ArgumentException
            status = If(TypeOf ex Is SqliteException, CInt(CType(ex, SqliteException).ErrorCode), 1)
            For Each p As TdsParameter In parameters.Where(Function(o) o.IsOutput AndAlso o.Name.Equals("@ErrorMsg", StringComparison.OrdinalIgnoreCase))
                p.Value = ex.Message
            Next
        End Try
        Return True
    End Function

    Private Function PrimaryKey(ByVal table As String) As String
        Using command As New SqliteCommand("PRAGMA table_info(" & table & ")", m_connection), reader As SqliteDataReader = command.ExecuteReader()
            While reader.Read()
                If Convert.ToInt32(reader("pk")) = 1 Then Return CStr(reader("name"))
            End While
        End Using
        Throw New ArgumentException("Table " & table & " has no primary key or does not exist.")
    End Function

    Private Function NewCommand(ByVal sql As String, ByVal names As List(Of String), ByVal parameters As List(Of TdsParameter)) As SqliteCommand
        Dim command As New SqliteCommand(sql, m_connection)
        For i As Integer = 0 To parameters.Count - 1
            command.Parameters.Add(New SqliteParameter(names(i), TdsType.ToStored(parameters(i).Value)))
        Next
        Return command
    End Function

    Private Shared Function Quote(ByVal identifier As String) As String
        Return """" & identifier.Replace("""", """""") & """"
    End Function

    ''' <summary>COLMETADATA, then every row, then doneToken; types come from the declared column types.</summary>
    Private Shared Sub WriteResult(ByVal reader As SqliteDataReader, ByVal w As TdsWriter, ByVal doneToken As Integer)
        Dim count As Integer = reader.FieldCount
        Dim types(count - 1) As TdsType
        For i As Integer = 0 To count - 1
            types(i) = TdsType.FromDeclared(reader.GetDataTypeName(i))
        Next
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(count - 1) As Object
            For i As Integer = 0 To count - 1
                row(i) = reader.GetValue(i)
                If Not TypeOf row(i) Is DBNull Then types(i).Fit(row(i))
            Next
            rows.Add(row)
        End While
        w.Byte(&H81)
        w.UInt16(count)
        For i As Integer = 0 To count - 1
            w.Int32(0)
            w.UInt16(1)
            types(i).WriteInfo(w)
            w.BVarChar(reader.GetName(i))
        Next
        For Each row As Object() In rows
            w.Byte(&HD1)
            For i As Integer = 0 To count - 1
                types(i).WriteValue(w, row(i))
            Next
        Next
        w.Done(doneToken, &H11, rows.Count, SelectCommand)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_connection.Dispose()
    End Sub
End Class
