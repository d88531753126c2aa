''' <summary>
''' Tests the export side of ReferenceUpdate. Rows are inserted into a fresh database with chosen
''' DateModified values, GenerateDataForCentralDB runs with a fixed cut-off, and the zip it writes
''' is opened and read back table by table. Export also checks that the bytes returned equal the
''' file on disk, so every test asserts that the two agree. ExportedIds reads a table's rows through
''' its Schema and Data entries together.
''' </summary>
Public Class ExportTests

    Private ReadOnly m_since As New DateTime(2024, 3, 1, 10, 30, 45)

    ''' <summary>The archive the export leaves beside the executable, in its upper-cased folder.</summary>
    Private Shared ReadOnly ArchivePath As String = System.Windows.Forms.Application.ExecutablePath.ToUpper() & "V03_CentralDB.zip"

    ''' <summary>
    ''' Rows get IDs 1, 2, 3 in argument order, so the nth date given belongs to ID n. The INSERT
    ''' names no columns, so the table must have just ID and DateModified, in that order.
    ''' </summary>
    Private Shared Sub AddRows(ByVal connectionString As String, ByVal table As String, ParamArray modified As DateTime())
        For i As Integer = 0 To modified.Length - 1
            Execute(connectionString, "INSERT INTO " & table & " VALUES (@ID, @DateModified)",
                    New SqlParameter("@ID", i + 1), New SqlParameter("@DateModified", SqlDbType.DateTime) With {.Value = modified(i)})
        Next
    End Sub

    Private Function Export(ByVal connectionString As String) As C1ZipFile
        ' With an executable at /x/run.exe, ArchivePath is /X/RUN.EXEV03_CentralDB.zip. On a
        ' case-sensitive file system the folder /X may not exist, so it is made here first.
        Directory.CreateDirectory(Path.GetDirectoryName(ArchivePath))
        Dim bytes As Byte() = New ReferenceUpdate.ReferenceUpdate().GenerateDataForCentralDB(connectionString, m_since)
        Assert.Equal(File.ReadAllBytes(ArchivePath), bytes)
        Dim zip As New C1ZipFile
        zip.Open(ArchivePath)
        Return zip
    End Function

    ''' <summary>The IDs in a table's Data entry, read back with its Schema entry.</summary>
    Private Shared Function ExportedIds(ByVal zip As C1ZipFile, ByVal table As String) As Integer()
        Dim ds As New DataSet
        ds.ReadXmlSchema(zip.Entries("V3_" & table & "_Schema.xml").OpenReader())
        ds.ReadXml(zip.Entries("V3_" & table & "_Data.xml").OpenReader())
        ' If the schema entry declares no table, there are no IDs to read.
        If ds.Tables.Count = 0 Then Return {}
        ' The key column is the table name plus ID, so Contact is read through ContactID.
        Return ds.Tables(table).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(table & "ID"))).ToArray()
    End Function

    <Fact>
    Public Sub ExportWritesChangedRowsOfEveryAggregationTableWithManifest()
        Dim connectionString As String = NewDatabase()
        ' These dates are one day before, one hour after and two days after the cut-off, so only
        ' IDs 2 and 3 are newer.
        AddRows(connectionString, "Contact", m_since.AddDays(-1), m_since.AddHours(1), m_since.AddDays(2))
        AddRows(connectionString, "Farm", m_since.AddDays(1))
        AddRows(connectionString, "Paddock", m_since.AddYears(-1))

        Dim zip As C1ZipFile = Export(connectionString)

        Dim tables As List(Of String) = New ReferenceUpdate.ReferenceUpdate().getTableCollectionForAggregation()
        Assert.Equal(38, tables.Count)
        ' 77 is 38 tables times a Schema and a Data entry each, plus the manifest.
        Assert.Equal(77, zip.Entries.Count)
        Using manifest As New StreamReader(zip.Entries("CentralDBUpdate.Manifest").OpenReader())
            ' The manifest must list the aggregation tables one per line, in the order
            ' getTableCollectionForAggregation gives them.
            Assert.Equal(tables, manifest.ReadToEnd().Split({ControlChars.NewLine}, StringSplitOptions.RemoveEmptyEntries))
        End Using
        For Each table As String In tables
            ' Every other table, Paddock included with its year-old row, must export no IDs.
            Dim expected As Integer() = If(table = "Contact", {2, 3}, If(table = "Farm", {1}, {}))
            Assert.Equal(expected, ExportedIds(zip, table))
        Next
    End Sub

    <Fact>
    Public Sub CutOffIsCutToTheMinuteWholeTablesIgnoreItAndAMissingTableFailsTheExport()
        Dim connectionString As String = NewDatabase()
        ' With the cut-off at 10:30:45, these rows are at 10:29:59, 10:30:00 and 10:30:44.
        ' Expecting IDs 2 and 3 means the seconds of the cut-off are dropped.
        AddRows(connectionString, "Contact", m_since.AddSeconds(-46), m_since.AddSeconds(-45), m_since.AddSeconds(-1))
        ' Both SeasonYear rows are expected, the five-year-old one too, so this table is exported
        ' whole.
        AddRows(connectionString, "SeasonYear", m_since.AddYears(-5), m_since.AddDays(1))

        Dim zip As C1ZipFile = Export(connectionString)

        Assert.Equal({2, 3}, ExportedIds(zip, "Contact"))
        Assert.Equal({1, 2}, ExportedIds(zip, "SeasonYear"))

        ' These are the bytes of the last successful export, kept so they can be compared after
        ' the failed run.
        Dim exported As Byte() = File.ReadAllBytes(ArchivePath)
        Execute(connectionString, "DROP TABLE Farm")
        Dim failure As ApplicationException = Assert.Throws(Of ApplicationException)(
            Function() New ReferenceUpdate.ReferenceUpdate().GenerateDataForCentralDB(connectionString, m_since))
        Assert.Contains("Farm", failure.Message)
        ' A failed export must leave the previous archive exactly as it was.
        Assert.Equal(exported, File.ReadAllBytes(ArchivePath))
    End Sub

End Class
