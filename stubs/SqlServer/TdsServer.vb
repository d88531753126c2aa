' Stand-in for SQL Server, which cannot run here. A small TDS 7.4 server on 127.0.0.1 that Mono's
' System.Data.SqlClient connects to, with no encryption and any login. It keeps its data in a
' SQLite file (Mono.Data.Sqlite) and answers only what the library and its tests send: SQL
' batches, sp_executesql and the RA_/RU_/RD_ table procedures (see Database.vb).

''' <summary>Listens on a loopback port and serves each connection on its own thread.</summary>
Public Class TdsServer
    Private ReadOnly m_listener As TcpListener
    Private ReadOnly m_databasePath As String

    ''' <summary>Starts listening; port 0 takes a free port, which Port then gives.</summary>
    Public Sub New(ByVal port As Integer, ByVal databasePath As String, ByVal schemaPath As String)
        m_databasePath = databasePath
        Database.Prepare(databasePath, schemaPath)
        m_listener = New TcpListener(IPAddress.Loopback, port)
        m_listener.Start()
        Dim acceptor As New Thread(AddressOf Accept) With {.IsBackground = True}
        acceptor.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(m_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub [Stop]()
        m_listener.Stop()
    End Sub

    Private Sub Accept()
        Try
            Do
                Dim client As TcpClient = m_listener.AcceptTcpClient()
                Dim session As New TdsSession(client, m_databasePath)
                Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
                worker.Start()
            Loop
        Catch ex As SocketException
            ' The listener was stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub
End Class

''' <summary>One client connection: packets in, token streams out.</summary>
Friend Class TdsSession
    Private Const SqlBatch As Integer = &H1, Rpc As Integer = &H3, Attention As Integer = &H6, Login As Integer = &H10, PreLogin As Integer = &H12
    Private Const SpExecuteSql As Integer = 10
    Private ReadOnly m_client As TcpClient
    Private ReadOnly m_stream As NetworkStream
    Private ReadOnly m_databasePath As String
    Private m_database As Database
    Private m_packetSize As Integer = 4096

    Public Sub New(ByVal client As TcpClient, ByVal databasePath As String)
        m_client = client
        m_stream = client.GetStream()
        m_databasePath = databasePath
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Integer
                Dim message As Byte() = ReadMessage(type)
                If message Is Nothing Then Exit Do
                Select Case type
                    Case PreLogin : Send(PreLoginResponse())
                    Case Login : Send(LoginResponse(message))
                    Case SqlBatch : Send(RunBatch(message))
                    Case Rpc : Send(RunRpc(message))
                    Case Attention
                        Dim w As New TdsWriter
                        w.Done(&HFD, &H20, 0)
                        Send(w)
                    Case Else
                        Dim w As New TdsWriter
                        w.Error(50000, "Request type " & type & " is not supported by the stand-in.", "")
                        w.Done(&HFD, 2, 0)
                        Send(w)
                End Select
            Loop
        Catch ex As Exception
            ' The client went away, or sent what the stand-in cannot read: the connection ends.
        Finally
            If m_database IsNot Nothing Then m_database.Dispose()
            m_client.Close()
        End Try
    End Sub

    ''' <summary>Reads packets up to the one marked end of message; Nothing when the client closed.</summary>
    Private Function ReadMessage(ByRef type As Integer) As Byte()
        Dim message As New MemoryStream
        Do
            Dim header As Byte() = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length As Integer = header(2) * 256 + header(3)
            Dim body As Byte() = ReadExactly(length - 8)
            If body Is Nothing Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim read As Integer = m_stream.Read(data, done, count - done)
            If read = 0 Then Return Nothing
            done += read
        End While
        Return data
    End Function

    ''' <summary>Sends a token stream as tabular-result packets of the agreed size.</summary>
    Private Sub Send(ByVal w As TdsWriter)
        Dim data As Byte() = w.ToArray()
        Dim offset As Integer = 0
        Dim packetId As Integer = 1
        Do
            Dim size As Integer = Math.Min(m_packetSize - 8, data.Length - offset)
            Dim isLast As Boolean = offset + size >= data.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = CByte(If(isLast, 1, 0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = CByte(packetId And &HFF)
            Array.Copy(data, offset, packet, 8, size)
            m_stream.Write(packet, 0, packet.Length)
            offset += size
            packetId += 1
            If isLast Then Exit Do
        Loop
    End Sub

    ''' <summary>VERSION, ENCRYPTION (not supported), INSTOPT, THREADID and MARS (off).</summary>
    Private Function PreLoginResponse() As TdsWriter
        Dim options As Byte()() = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim w As New TdsWriter
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            w.Byte(i)
            w.Byte(offset >> 8)
            w.Byte(offset And &HFF)
            w.Byte(0)
            w.Byte(options(i).Length)
            offset += options(i).Length
        Next
        w.Byte(&HFF)
        For Each data As Byte() In options
            w.Bytes(data)
        Next
        Return w
    End Function

    ''' <summary>Accepts any login: database, collation and packet size changes, LOGINACK, DONE.</summary>
    Private Function LoginResponse(ByVal login As Byte()) As TdsWriter
        m_packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(login, 8)))
        m_database = New Database(m_databasePath)
        Dim w As New TdsWriter
        ' The database change always names master, whichever database the login asked for, while
        ' SQL Server reports the database the login actually lands in.
        EnvChange(w, 1, Encoding.Unicode.GetBytes("master"), True)
        EnvChange(w, 7, TdsType.Collation, False)
        EnvChange(w, 4, Encoding.Unicode.GetBytes(m_packetSize.ToString(CultureInfo.InvariantCulture)), True)
        Dim ack As New TdsWriter
        ack.Byte(1)
        ' The LOGINACK always states TDS 7.4 and server version 11.0, whatever TDS version the
        ' client sent, while SQL Server answers with a version both sides support.
        ack.Bytes(New Byte() {&H74, 0, 0, 4})
        ack.BVarChar("Stand-in")
        ack.Bytes(New Byte() {11, 0, 0, 0})
        w.Byte(&HAD)
        w.UInt16(ack.Length)
        w.Bytes(ack.ToArray())
        w.Done(&HFD, 0, 0)
        Return w
    End Function

    Private Shared Sub EnvChange(ByVal w As TdsWriter, ByVal type As Integer, ByVal value As Byte(), ByVal isText As Boolean)
        w.Byte(&HE3)
        w.UInt16(value.Length + 3)
        w.Byte(type)
        w.Byte(If(isText, value.Length \ 2, value.Length))
        w.Bytes(value)
        w.Byte(0)
    End Sub

    Private Function RunBatch(ByVal message As Byte()) As TdsWriter
        Dim reader As New TdsReader(message)
        reader.SkipHeaders()
        Dim w As New TdsWriter
        m_database.Execute(reader.RemainingText(), New List(Of TdsParameter), w, &HFD)
        Return w
    End Function

    Private Function RunRpc(ByVal message As Byte()) As TdsWriter
        Dim reader As New TdsReader(message)
        reader.SkipHeaders()
        Dim nameLength As Integer = reader.UInt16()
        Dim name As String
        If nameLength = &HFFFF Then
            Dim id As Integer = reader.UInt16()
            ' Procedure IDs other than sp_executesql, which SQL Server runs as built-in
            ' procedures, get the name #id here and then go to RunProcedure under that name.
            name = If(id = SpExecuteSql, "sp_executesql", "#" & id)
        Else
            name = reader.Unicode(nameLength)
        End If
        reader.UInt16() ' option flags
        Dim parameters As New List(Of TdsParameter)
        Dim w As New TdsWriter
        Try
            While Not reader.AtEnd
                parameters.Add(reader.Parameter())
            End While
        Catch ex As NotSupportedException
            w.Error(50000, ex.Message, name)
            w.Done(&HFE, 2, 0)
            Return w
        End Try

        Dim status As Integer = 0
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            ' The statement and its declarations come first; the rest are its parameters.
            Dim ok As Boolean = m_database.Execute(CStr(parameters(0).Value), parameters.Skip(2).ToList(), w, &HFF)
            If Not ok Then
                w.Done(&HFE, 2, 0)
                Return w
            End If
        ElseIf Not m_database.RunProcedure(name, parameters, w, status) Then
            w.Error(2812, "Could not find stored procedure '" & name & "'.", name)
            w.Done(&HFE, 2, 0)
            Return w
        End If
        w.Byte(&H79)
        w.Int32(status)
        For i As Integer = 0 To parameters.Count - 1
            Dim p As TdsParameter = parameters(i)
            If Not p.IsOutput Then Continue For
            ' A string or binary output is announced at its full width, whatever the caller's size.
            If (p.Type.Code = TdsType.NVarChar OrElse p.Type.Code = TdsType.VarBinary) AndAlso p.Type.Length <> TdsType.MaxLength Then p.Type.Length = 8000
            p.Type.Fit(p.Value)
            w.Byte(&HAC)
            w.UInt16(i)
            w.BVarChar(p.Name)
            w.Byte(1)
            w.Int32(0)
            w.UInt16(1)
            p.Type.WriteInfo(w)
            p.Type.WriteValue(w, p.Value)
        Next
        w.Done(&HFE, 0, 0)
        Return w
    End Function
End Class
