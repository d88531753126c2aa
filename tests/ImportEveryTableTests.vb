''' <summary>
''' Runs two imports over every table in the schema that has an UpdateVer column. The first adds two
''' rows; the second keeps one key with new values and leaves the other row out. After each import,
''' every table must hold exactly that archive's rows.
''' </summary>
Public Class ImportEveryTableTests

    ''' <summary>Adds two rows to every registered table, then changes the first and drops the second.</summary>
    <Fact>
    Public Sub EveryRegisteredTableAddsUpdatesAndDeletesWithItsValuesIntact()
        Dim connectionString As String = NewDatabase()
        Dim names As List(Of String) = ReferenceTableNames()
        Dim first As New List(Of DataTable)
        Dim second As New List(Of DataTable)
        For Each name As String In names
            Dim table As DataTable = NewTable(name)
            AddRow(table, 1)
            AddRow(table, 2)
            first.Add(table)
            Dim changed As DataTable = NewTable(name)
            ' The row takes seed 3's values but row 1's key, so the second import must update row
            ' 1 and delete row 2.
            AddRow(changed, 3)(changed.PrimaryKey(0)) = table.Rows(0)(table.PrimaryKey(0))
            second.Add(changed)
        Next

        For Each archive As List(Of DataTable) In {first, second}
            Dim errors As ArrayList = New ReferenceUpdate.ReferenceUpdate().UpdateTable(NewArchive(String.Join(vbCrLf, names), archive), connectionString)

            ' Errors are turned to strings so that a failure shows their text.
            Assert.Empty(errors.Cast(Of Object).Select(Function(e) e.ToString()))
            For Each table As DataTable In archive
                AssertStored(connectionString, table)
            Next
        Next
    End Sub

End Class
