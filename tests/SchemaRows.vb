' Parses the schema file once into a map from table name to column definitions, and builds test
' data from it. NewTable maps each column's SQL type to a CLR type through ClrType. AddRow fills
' values by that CLR type, reading the SQL type again for decimal scale and string length.
' AssertStored reads a table back through Query and compares it, value for value, with a DataTable
' built here.
Imports System.Text.RegularExpressions

''' <summary>Builds archive tables and rows from db/schema.sql, with a distinct value in every column.</summary>
Public Module SchemaRows

    ''' <summary>
    ''' Each CREATE TABLE must sit on one line with its columns separated by exactly ", ", and each
    ''' definition starts with the column name and then its type. A type written as decimal(9, 2)
    ''' would be split in two, and a table defined twice makes ToDictionary throw.
    ''' </summary>
    Private ReadOnly Tables As Dictionary(Of String, String()) = Regex.Matches(File.ReadAllText(SchemaPath), "CREATE TABLE (\w+) \((.*)\);") _
        .Cast(Of Match).ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value.Split({", "}, StringSplitOptions.None))

    ''' <summary>The tables of the import: those with an UpdateVer column.</summary>
    Public Function ReferenceTableNames() As List(Of String)
        ' The trailing space in "UpdateVer " means a column whose name merely starts with
        ' UpdateVer does not count.
        Return Tables.Where(Function(t) t.Value.Any(Function(c) c.StartsWith("UpdateVer "))).Select(Function(t) t.Key).ToList()
    End Function

    ''' <summary>An empty table typed as the central side would send it, keyed on its primary key.</summary>
    Public Function NewTable(ByVal name As String) As DataTable
        Dim table As New DataTable(name)
        For Each definition As String In Tables(name)
            Dim parts As String() = definition.Split(" "c)
            Dim column As DataColumn = table.Columns.Add(parts(0), ClrType(parts(1)))
            ' Only a column marked PRIMARY KEY in its own definition sets the key. A table without
            ' one gets no key, and AssertStored cannot compare such a table.
            If definition.Contains("PRIMARY KEY") Then table.PrimaryKey = {column}
        Next
        Return table
    End Function

    ''' <summary>A table of the schema holding the given rows, values in column order.</summary>
    Public Function TableWith(ByVal name As String, ByVal ParamArray rows As Object()()) As DataTable
        Dim table As DataTable = NewTable(name)
        For Each row As Object() In rows
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>Adds a row whose values all derive from seed, so each row and column differs.</summary>
    Public Function AddRow(ByVal table As DataTable, ByVal seed As Integer) As DataRow
        Dim row As DataRow = table.NewRow()
        For Each column As DataColumn In table.Columns
            ' Seed 2 in column 3 gives n = 203, so values differ across columns while a table has
            ' fewer than 100 of them, and across rows with different seeds.
            Dim n As Integer = seed * 100 + column.Ordinal
            Dim sqlType As String = Tables(table.TableName)(column.Ordinal).Split(" "c)(1)
            Select Case column.DataType
                Case GetType(Integer) : row(column) = n
                Case GetType(Short) : row(column) = CShort(n)
                ' This depends only on the column's ordinal, since seed times 100 is even, so
                ' every row gets the same bit values.
                Case GetType(Boolean) : row(column) = n Mod 2 = 1
                Case GetType(Double) : row(column) = n + 0.5
                Case GetType(Single) : row(column) = CSng(n + 0.25)
                ' A type ending in ,0), such as decimal(9,0), keeps no fraction digits, so such
                ' columns get whole numbers rather than a .75 that would be rounded away.
                Case GetType(Decimal) : row(column) = n + If(sqlType.EndsWith(",0)"), 0D, 0.75D)
                ' Adding n days and also n seconds makes both the date part and the time part
                ' vary.
                Case GetType(DateTime) : row(column) = New DateTime(2020, 1, 1).AddDays(n).AddSeconds(n)
                ' BitConverter gives the eight bytes of n as an Int64, in the machine's byte
                ' order.
                Case GetType(Byte()) : row(column) = BitConverter.GetBytes(CLng(n))
                Case Else
                    Dim size As Match = Regex.Match(sqlType, "\((\d+)\)")
                    Dim text As String = column.ColumnName & n
                    ' The text is trimmed from the left so the seed digits survive. For example,
                    ' Code203 in a varchar(5) column becomes de203. A type with no digit size
                    ' keeps the whole text.
                    row(column) = If(size.Success, text.Substring(Math.Max(0, text.Length - CInt(size.Groups(1).Value))), text)
            End Select
        Next
        table.Rows.Add(row)
        Return row
    End Function

    Private Function ClrType(ByVal sqlType As String) As Type
        ' Everything from the first parenthesis on is dropped, so varchar(255) matches as varchar.
        ' Any type not listed, such as varchar or nvarchar, maps to String.
        Select Case Regex.Replace(sqlType, "\(.*", "")
            Case "int" : Return GetType(Integer)
            Case "smallint" : Return GetType(Short)
            Case "bit" : Return GetType(Boolean)
            Case "float" : Return GetType(Double)
            Case "real" : Return GetType(Single)
            Case "decimal" : Return GetType(Decimal)
            Case "datetime" : Return GetType(DateTime)
            Case "binary" : Return GetType(Byte())
            Case Else : Return GetType(String)
        End Select
    End Function

    ''' <summary>Asserts that the database holds exactly the expected rows, value for value.</summary>
    Public Sub AssertStored(ByVal connectionString As String, ByVal expected As DataTable)
        Dim stored As DataTable = Query(connectionString, "SELECT * FROM " & expected.TableName)
        ' Comparing counts first means an extra stored row fails the test even though the loop
        ' below only looks up expected rows.
        Assert.Equal(expected.Rows.Count, stored.Rows.Count)
        ' The stored table is given the expected key column so that Rows.Find can look up each
        ' expected row by its key.
        stored.PrimaryKey = {stored.Columns(expected.PrimaryKey(0).ColumnName)}
        For Each row As DataRow In expected.Rows
            Dim match As DataRow = stored.Rows.Find(row(expected.PrimaryKey(0)))
            For Each column As DataColumn In expected.Columns
                Dim storedValue As Object = match(column.ColumnName)
                ' Stored values come back in the provider's types, so they are converted to the
                ' expected column's type first. DBNull is left as it is, so it only equals an
                ' expected DBNull.
                If Not TypeOf storedValue Is DBNull Then storedValue = Convert.ChangeType(storedValue, column.DataType)
                ' Arrays are compared by content, because Equals on an array compares references.
                Dim same As Boolean = If(TypeOf row(column) Is Byte(), CType(row(column), Byte()).SequenceEqual(CType(storedValue, Byte())), row(column).Equals(storedValue))
                Assert.True(same, expected.TableName & "." & column.ColumnName & ": expected " & row(column).ToString() & ", stored " & storedValue.ToString())
            Next
        Next
    End Sub

End Module
