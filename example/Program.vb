' The library's example: the calling application's part, importing a reference archive into the
' local database and exporting the rows changed since a date for the central database.
Module Program

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses of the handlers below subscribe to its
    ''' events for as long as the module lives.
    ''' </summary>
    Private WithEvents Library As New ReferenceUpdate.ReferenceUpdate
    ''' <summary>
    ''' Latest row percentage from RowStart or RowEnd, kept so the TableEnd handler can print it;
    ''' the DataEnd handler resets it to 0.
    ''' </summary>
    Private m_rowPercentage As Single

    ''' <summary>
    ''' Exit code 0 means success, 1 means import errors or nothing exported, and 2 means the
    ''' arguments matched neither form. The export date is parsed with the invariant culture, so an
    ''' unparsable third argument throws instead of printing the usage.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length = 3 AndAlso args(0) = "import" Then Return Import(args(1), args(2))
        If args.Length = 3 AndAlso args(0) = "export" Then Return Export(args(1), DateTime.Parse(args(2), CultureInfo.InvariantCulture))
        Console.Error.WriteLine("Usage: ReferenceExample import <archive.zip> <connection string>")
        Console.Error.WriteLine("       ReferenceExample export <connection string> <since, e.g. 2024-03-01T10:30>")
        Return 2
    End Function

    ''' <summary>
    ''' The archive stays open while UpdateTable runs, because UpdateTable receives the open
    ''' C1ZipFile itself; it is closed only afterwards.
    ''' </summary>
    Private Function Import(ByVal archivePath As String, ByVal connectionString As String) As Integer
        Dim zip As New C1ZipFile
        zip.Open(archivePath)
        Dim errors As ArrayList = Library.UpdateTable(zip, connectionString)
        zip.Close()
        If errors.Count = 0 Then Console.WriteLine("Import finished with no errors.")
        For Each updateError As ReferenceUpdate.ReferenceUpdateError In errors
            Console.WriteLine(updateError.ToString())
        Next
        Return If(errors.Count = 0, 0, 1)
    End Function

    Private Function Export(ByVal connectionString As String, ByVal since As DateTime) As Integer
        ' The export writes into the upper-cased folder of the executable; paths ignore case on
        ' Windows, but here that folder has to exist.
        Directory.CreateDirectory(Path.GetDirectoryName(Application.ExecutablePath.ToUpper()))
        ' A Nothing result counts as an export that produced no data and gives exit code 1.
        Dim bytes As Byte() = Library.GenerateDataForCentralDB(connectionString, since)
        If bytes Is Nothing Then
            Console.WriteLine("Nothing was exported.")
            Return 1
        End If
        Console.WriteLine("Exported {0} bytes with the tables:", bytes.Length)
        For Each table As String In Library.getTableCollectionForAggregation()
            Console.WriteLine("  " & table)
        Next
        Return 0
    End Function

    Private Sub Library_TableStart(ByVal tableName As String, ByVal percentage As Single) Handles Library.TableStart
        Console.WriteLine("{0}: started at {1}% of the tables", tableName, percentage)
    End Sub

    Private Sub Library_DataStart(ByVal tableName As String) Handles Library.DataStart
        Console.WriteLine("  reading {0} from the database and the archive", tableName)
    End Sub

    Private Sub Library_DataEnd(ByVal tableName As String) Handles Library.DataEnd
        m_rowPercentage = 0
    End Sub

    ''' <summary>
    ''' One handler serves both RowStart and RowEnd, since each of them passes only the row
    ''' percentage.
    ''' </summary>
    Private Sub Library_RowProgress(ByVal percentage As Single) Handles Library.RowStart, Library.RowEnd
        m_rowPercentage = percentage
    End Sub

    Private Sub Library_TableEnd(ByVal tableName As String, ByVal percentage As Single) Handles Library.TableEnd
        Console.WriteLine("{0}: rows {1}% done, {2}% of the tables done", tableName, m_rowPercentage, percentage)
    End Sub

End Module
