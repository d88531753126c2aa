' Part of the SQL Server stand-in (see TdsServer.vb): the byte layout of TDS 7.4 values, token
' building and the reading of RPC parameters.

''' <summary>Builds a TDS token stream; all numbers are little-endian.</summary>
Friend Class TdsWriter
    Private ReadOnly m_buffer As New MemoryStream

    Public Sub [Byte](ByVal value As Integer)
        m_buffer.WriteByte(CByte(value And &HFF))
    End Sub

    Public Sub Bytes(ByVal value As Byte())
        m_buffer.Write(value, 0, value.Length)
    End Sub

    Public Sub UInt16(ByVal value As Integer)
        Bytes(BitConverter.GetBytes(CUShort(value And &HFFFF)))
    End Sub

    Public Sub Int32(ByVal value As Integer)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    Public Sub Int64(ByVal value As Long)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    ''' <summary>B_VARCHAR: a length in characters as one byte, then UTF-16.</summary>
    Public Sub BVarChar(ByVal value As String)
        [Byte](value.Length)
        Bytes(Encoding.Unicode.GetBytes(value))
    End Sub

    ''' <summary>US_VARCHAR: a length in characters as two bytes, then UTF-16.</summary>
    Public Sub USVarChar(ByVal value As String)
        UInt16(value.Length)
        Bytes(Encoding.Unicode.GetBytes(value))
    End Sub

    Public Sub Done(ByVal token As Integer, ByVal status As Integer, ByVal rowCount As Long, Optional ByVal command As Integer = 0)
        [Byte](token)
        UInt16(status)
        UInt16(command)
        Int64(rowCount)
    End Sub

    Public Sub [Error](ByVal number As Integer, ByVal message As String, ByVal procedure As String)
        Dim body As New TdsWriter
        body.Int32(number)
        ' Every ERROR token has state 1, class 16, server name STANDIN and line number 1, where
        ' SQL Server sends its own name and each error's real severity and line.
        body.Byte(1)
        body.Byte(16)
        body.USVarChar(message)
        body.BVarChar("STANDIN")
        body.BVarChar(procedure)
        body.Int32(1)
        [Byte](&HAA)
        UInt16(body.Length)
        Bytes(body.ToArray())
    End Sub

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(m_buffer.Length)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return m_buffer.ToArray()
    End Function
End Class

''' <summary>The type of a column or parameter as TDS describes it, and how its values are written.</summary>
Friend Class TdsType
    Public Const IntN As Byte = &H26, BitN As Byte = &H68, DecimalN As Byte = &H6A, FloatN As Byte = &H6D
    Public Const DateTimeN As Byte = &H6F, NVarChar As Byte = &HE7, VarBinary As Byte = &HA5
    Public Const MaxLength As Integer = &HFFFF
    ' Latin1_General, code page 1252: the collation the stand-in announces at login.
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly BaseDate As New DateTime(1900, 1, 1)

    Public Code As Byte
    Public Length As Integer
    Public Precision As Byte = 18
    Public Scale As Byte

    Public Sub New(ByVal code As Byte, ByVal length As Integer)
        Me.Code = code
        Me.Length = length
    End Sub

    ''' <summary>The type of a stored column, from its declared SQL type in the schema; text otherwise.</summary>
    Public Shared Function FromDeclared(ByVal declared As String) As TdsType
        Dim name As String = If(declared, "").Trim().ToLowerInvariant()
        Dim sizes As String() = {}
        Dim open As Integer = name.IndexOf("("c)
        If open >= 0 Then
            sizes = name.Substring(open + 1).TrimEnd(")"c, " "c).Split(","c)
            name = name.Substring(0, open).Trim()
        End If
        Select Case name
            Case "smallint" : Return New TdsType(IntN, 2)
            Case "int" : Return New TdsType(IntN, 4)
            Case "bit" : Return New TdsType(BitN, 1)
            Case "real" : Return New TdsType(FloatN, 4)
            Case "float" : Return New TdsType(FloatN, 8)
            Case "datetime" : Return New TdsType(DateTimeN, 8)
            Case "decimal"
                Dim type As New TdsType(DecimalN, 17)
                If sizes.Length > 0 Then type.Precision = CByte(sizes(0))
                If sizes.Length > 1 Then type.Scale = CByte(sizes(1))
                Return type
            ' Binary columns are always described as varbinary(8000), whatever length the schema
            ' declares.
            Case "binary", "varbinary" : Return New TdsType(VarBinary, 8000)
            ' Any type not listed, such as bigint or date, and every nvarchar whatever its
            ' declared length, is described as nvarchar of 4000 characters (8000 bytes), whereas
            ' SQL Server reports each column's own type and length.
            Case Else : Return New TdsType(NVarChar, 8000)
        End Select
    End Function

    ''' <summary>Widens a string or binary type to its max form when a value does not fit.</summary>
    Public Sub Fit(ByVal value As Object)
        If Length = MaxLength Then Return
        ' The width depends on the data read: it widens to max once any value exceeds 4000
        ' characters or 8000 bytes, while SQL Server's metadata follows the declared column type
        ' alone.
        If Code = NVarChar AndAlso Convert.ToString(value, CultureInfo.InvariantCulture).Length > 4000 Then Length = MaxLength
        If Code = VarBinary AndAlso TypeOf value Is Byte() AndAlso CType(value, Byte()).Length > 8000 Then Length = MaxLength
    End Sub

    Public Sub WriteInfo(ByVal w As TdsWriter)
        w.Byte(Code)
        Select Case Code
            Case NVarChar
                w.UInt16(Length)
                w.Bytes(Collation)
            Case VarBinary
                w.UInt16(Length)
            Case DecimalN
                w.Byte(Length)
                w.Byte(Precision)
                w.Byte(Scale)
            Case Else
                w.Byte(Length)
        End Select
    End Sub

    Public Sub WriteValue(ByVal w As TdsWriter, ByVal value As Object)
        Dim isNull As Boolean = value Is Nothing OrElse TypeOf value Is DBNull
        Select Case Code
            Case NVarChar, VarBinary
                Dim data As Byte() = Nothing
                If Not isNull Then data = If(Code = VarBinary, CType(value, Byte()), Encoding.Unicode.GetBytes(Text(value)))
                If Length = MaxLength Then
                    ' PLP: the total length, one chunk and the terminating empty chunk.
                    If isNull Then
                        w.Int64(-1)
                        Return
                    End If
                    w.Int64(data.Length)
                    If data.Length > 0 Then
                        w.Int32(data.Length)
                        w.Bytes(data)
                    End If
                    w.Int32(0)
                ElseIf isNull Then
                    w.UInt16(&HFFFF)
                Else
                    w.UInt16(data.Length)
                    w.Bytes(data)
                End If
                Return
        End Select
        If isNull Then
            w.Byte(0)
            Return
        End If
        Select Case Code
            Case IntN
                w.Byte(Length)
                w.Bytes(BitConverter.GetBytes(Convert.ToInt64(value, CultureInfo.InvariantCulture)).Take(Length).ToArray())
            Case BitN
                w.Byte(1)
                w.Byte(If(Convert.ToBoolean(value, CultureInfo.InvariantCulture), 1, 0))
            Case FloatN
                w.Byte(Length)
                If Length = 4 Then w.Bytes(BitConverter.GetBytes(Convert.ToSingle(value, CultureInfo.InvariantCulture))) Else w.Bytes(BitConverter.GetBytes(Convert.ToDouble(value, CultureInfo.InvariantCulture)))
            Case DateTimeN
                Dim moment As DateTime = ToDateTime(value)
                w.Byte(8)
                w.Int32(CInt((moment.Date - BaseDate).TotalDays))
                w.Int32(CInt(Math.Round(moment.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond)))
            Case DecimalN
                Dim number As Decimal = Math.Round(Convert.ToDecimal(value, CultureInfo.InvariantCulture), Scale, MidpointRounding.AwayFromZero)
                Dim scaled As Decimal = Decimal.Truncate(Math.Abs(number) * CDec(Math.Pow(10, Scale)))
                Dim bits As Integer() = Decimal.GetBits(scaled)
                w.Byte(17)
                w.Byte(If(number < 0, 0, 1))
                w.Int32(bits(0))
                w.Int32(bits(1))
                w.Int32(bits(2))
                w.Int32(0)
        End Select
    End Sub

    ''' <summary>How values of this type are stored in SQLite: dates as sortable text.</summary>
    Public Shared Function ToStored(ByVal value As Object) As Object
        If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
        ' Decimal and Single values are stored as Double, so a decimal can lose digits beyond
        ' Double's precision, which SQL Server's decimal columns keep exactly.
        If TypeOf value Is Decimal OrElse TypeOf value Is Single Then Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
        Return value
    End Function

    Private Shared Function Text(ByVal value As Object) As String
        If TypeOf value Is DateTime Then Return CStr(ToStored(value))
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToDateTime(ByVal value As Object) As DateTime
        If TypeOf value Is DateTime Then Return CDate(value)
        Return DateTime.Parse(CStr(value), CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>One parameter of an RPC call.</summary>
Friend Class TdsParameter
    Public Name As String
    Public IsOutput As Boolean
    Public Type As TdsType
    Public Value As Object
End Class

''' <summary>Reads a request message: RPC names, parameters and their values.</summary>
Friend Class TdsReader
    Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    Private ReadOnly m_data As Byte()
    Private m_position As Integer

    Public Sub New(ByVal data As Byte())
        m_data = data
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return m_position >= m_data.Length
        End Get
    End Property

    Public Function RemainingText() As String
        Return Unicode((m_data.Length - m_position) \ 2)
    End Function

    Public Function Take(ByVal count As Integer) As Byte()
        Dim part(count - 1) As Byte
        Array.Copy(m_data, m_position, part, 0, count)
        m_position += count
        Return part
    End Function

    Public Function [Byte]() As Integer
        m_position += 1
        Return m_data(m_position - 1)
    End Function

    Public Function UInt16() As Integer
        m_position += 2
        Return BitConverter.ToUInt16(m_data, m_position - 2)
    End Function

    Public Function Int32() As Integer
        m_position += 4
        Return BitConverter.ToInt32(m_data, m_position - 4)
    End Function

    Public Function Unicode(ByVal characters As Integer) As String
        Return Encoding.Unicode.GetString(Take(characters * 2))
    End Function

    ''' <summary>Skips ALL_HEADERS, which starts every SQL batch and RPC request.</summary>
    Public Sub SkipHeaders()
        Dim total As Integer = Int32()
        m_position += total - 4
    End Sub

    Public Function Parameter() As TdsParameter
        Dim p As New TdsParameter
        p.Name = Unicode([Byte]())
        p.IsOutput = (([Byte]() And 1) = 1)
        Dim code As Byte = CByte([Byte]())
        Select Case code
            Case TdsType.IntN, TdsType.BitN, TdsType.FloatN, TdsType.DateTimeN
                p.Type = New TdsType(code, [Byte]())
                Dim size As Integer = [Byte]()
                If size = 0 Then
                    p.Value = DBNull.Value
                ElseIf code = TdsType.IntN Then
                    p.Value = Int(Take(size))
                ElseIf code = TdsType.BitN Then
                    p.Value = [Byte]() <> 0
                ElseIf code = TdsType.FloatN Then
                    p.Value = Float(Take(size))
                Else
                    p.Value = Moment(Take(size))
                End If
            Case TdsType.DecimalN, &H6C ' DECIMALN, NUMERICN
                p.Type = New TdsType(TdsType.DecimalN, [Byte]())
                p.Type.Precision = CByte([Byte]())
                p.Type.Scale = CByte([Byte]())
                Dim size As Integer = [Byte]()
                If size = 0 Then
                    p.Value = DBNull.Value
                Else
                    Dim positive As Boolean = [Byte]() = 1
                    Dim magnitude(15) As Byte
                    Array.Copy(Take(size - 1), magnitude, size - 1)
                    p.Value = New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), Not positive, p.Type.Scale)
                End If
            Case &HA7, &HAF, TdsType.NVarChar, &HEF, TdsType.VarBinary, &HAD ' VARCHAR, CHAR, NVARCHAR, NCHAR, VARBINARY, BINARY
                Dim isBinary As Boolean = code = TdsType.VarBinary OrElse code = &HAD
                Dim maxLength As Integer = UInt16()
                ' The five collation bytes of a character parameter are skipped, and non-Unicode
                ' text is then always decoded with code page 1252, while SQL Server decodes it by
                ' the collation that was sent.
                If Not isBinary Then Take(5)
                Dim data As Byte()
                If maxLength = TdsType.MaxLength Then
                    data = Plp()
                Else
                    Dim size As Integer = UInt16()
                    data = If(size = &HFFFF, Nothing, Take(size))
                End If
                p.Type = New TdsType(If(isBinary, TdsType.VarBinary, TdsType.NVarChar), maxLength)
                p.Value = Decode(data, isBinary, code = TdsType.NVarChar OrElse code = &HEF)
            Case &H23, &H63 ' TEXT, NTEXT: a four-byte maximum and length
                Int32()
                Take(5)
                Dim size As Integer = Int32()
                p.Type = New TdsType(TdsType.NVarChar, TdsType.MaxLength)
                p.Value = Decode(If(size = -1, Nothing, Take(size)), False, code = &H63)
            Case Else
                ' Parameter types outside those listed, such as uniqueidentifier or money, are
                ' refused here although SQL Server accepts them.
                Throw New NotSupportedException("TDS type 0x" & code.ToString("X2") & " is not supported by the stand-in.")
        End Select
        Return p
    End Function

    ''' <summary>Reads a partially length-prefixed value; Nothing for NULL.</summary>
    Private Function Plp() As Byte()
        Dim total As Long = BitConverter.ToInt64(Take(8), 0)
        If total = -1 Then Return Nothing
        Dim data As New MemoryStream
        Do
            Dim chunk As Integer = Int32()
            If chunk = 0 Then Exit Do
            data.Write(Take(chunk), 0, chunk)
        Loop
        Return data.ToArray()
    End Function

    Private Shared Function Decode(ByVal data As Byte(), ByVal isBinary As Boolean, ByVal isUnicode As Boolean) As Object
        If data Is Nothing Then Return DBNull.Value
        If isBinary Then Return data
        Return If(isUnicode, Encoding.Unicode, Ansi).GetString(data)
    End Function

    Private Shared Function Int(ByVal data As Byte()) As Object
        Select Case data.Length
            Case 1 : Return CInt(data(0))
            Case 2 : Return CInt(BitConverter.ToInt16(data, 0))
            Case 4 : Return BitConverter.ToInt32(data, 0)
            Case Else : Return BitConverter.ToInt64(data, 0)
        End Select
    End Function

    Private Shared Function Float(ByVal data As Byte()) As Object
        If data.Length = 4 Then Return BitConverter.ToSingle(data, 0)
        Return BitConverter.ToDouble(data, 0)
    End Function

    Private Shared Function Moment(ByVal data As Byte()) As Object
        Dim ticks As Long = CLng(Math.Round(BitConverter.ToUInt32(data, 4) * TimeSpan.TicksPerSecond / 300.0))
        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, 0)).AddTicks(ticks)
    End Function
End Class
