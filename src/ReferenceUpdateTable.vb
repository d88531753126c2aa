' Brings a local SQL reference table into line with a copy of it stored as XML schema and data
' entries inside a zip archive. A derived class supplies the per-row add, update and delete work,
' and the protected table and ID column names build both the query and the zip entry names.
' UpdateTable reads the local IDs and UpdateVer values, then loads the zipped data on a worker
' thread. It deletes local rows missing from that data, then adds new rows or updates rows whose
' version differs, and finally retries each failed add or update once. Outcomes go into
' collections the caller supplies, and progress goes out through events.
Imports C1.C1Zip
Imports System.Data.SqlClient
Imports System.Threading
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Holds a local row whose deleteItem call returned False, together with the table that owns it, so
''' the caller can deal with it afterwards.
''' </summary>
Public Class ReferenceUpdateDelete
    Public ID
    Public ReferenceUpdateTable As ReferenceUpdateTable

    Public Sub New(ByVal ID As Object, ByVal ReferenceUpdateTable As ReferenceUpdateTable)
        Me.ID = ID
        Me.ReferenceUpdateTable = ReferenceUpdateTable
    End Sub
End Class

Public Class ReferenceUpdateError
    Public ID
    Public Mode As Modes
    Public Message As String

    Public Enum Modes
        Initialisation
        Add
        Update
        Delete
    End Enum

    Public Sub New(ByVal ID As Object, ByVal Mode As Modes, ByVal Message As String)
        Me.ID = ID
        Me.Mode = Mode
        Me.Message = Message
    End Sub

    ''' <summary>
    ''' Initialisation errors are created with a Nothing ID, so the ID is left out; an Update error
    ''' for ID 42 reads "ID:42 Update &lt;table&gt; - &lt;message&gt;".
    ''' </summary>
    Public Overrides Function ToString() As String
        If Mode = Modes.Initialisation Then
            Return String.Format("{0} {1}", Mode.ToString, Message)
        Else
            Return String.Format("ID:{0} {1} {2}", ID, Mode.ToString, Message)
        End If
    End Function
End Class

Public MustInherit Class ReferenceUpdateTable
    Protected m_tableName As String = ""
    Protected m_IDColumn As String = ""
    ''' <summary>
    ''' Appended to the message recorded when a retried add or update fails again.
    ''' </summary>
    Protected m_lastError As String = ""
    Protected m_cnn As SqlConnection

    ' structure containing information about any rows that could not be updated
    Private Class UpdateError
        ''' <summary>
        ''' Keeps the original mode so the retry calls updateItem with the same isAdd value.
        ''' </summary>
        Public isAdd As Boolean
        Public dr As DataRow
        Public Sub New(ByVal isAdd As Boolean, ByVal dr As DataRow)
            Me.isAdd = isAdd
            Me.dr = dr
        End Sub
    End Class

    ''' <summary>
    ''' These fields are shared with the extraction thread; m_extractOk is its result and is read
    ''' only after the thread has been joined.
    ''' </summary>
    Private m_c1ZipFile As C1ZipFile
    Private m_errorCollection As ArrayList
    Private m_dsWeb As DataSet
    Private m_extractOk As Boolean

    ''' <summary>
    ''' Called with isAdd True when the web row's ID is absent locally; returning False queues the
    ''' row for one retry.
    ''' </summary>
    Public MustOverride Function updateItem(ByVal isAdd As Boolean, ByVal dr As DataRow) As Boolean
    Public MustOverride Function deleteItem(ByVal ID) As Boolean


    Public Event DataStart(ByVal TableName As String)
    Public Event DataEnd(ByVal TableName As String)
    ''' <summary>
    ''' Percentage runs from 0 to 25 during deletes and from 25 to 100 during updates.
    ''' </summary>
    Public Event RowStart(ByVal Percentage As Single)
    Public Event RowEnd(ByVal Percentage As Single)

    Public ReadOnly Property TableName() As String
        Get
            Return m_tableName
        End Get
    End Property

    Public ReadOnly Property LastError() As String
        Get
            Return m_lastError
        End Get
    End Property

    Public Property cnn() As SqlConnection
        Get
            Return m_cnn
        End Get
        Set(ByVal Value As SqlConnection)
            m_cnn = Value
        End Set
    End Property

    ''' <summary>
    ''' Update this table from the web import file.
    ''' </summary>
    ''' <param name="C1ZipFile">Zip file containing the table to be updated</param>
    ''' <param name="DeleteCollection">Deleted references will be added to this collection</param>
    ''' <param name="ErrorCollection">Any errors that occur will be added to this collection</param>
    ''' <returns>True if update was successful, False otherwise</returns>
    Public Function UpdateTable(ByVal C1ZipFile As C1ZipFile, ByVal DeleteCollection As ArrayList, ByVal ErrorCollection As ArrayList) As Boolean
        ' Must be stored before the thread starts, because ExtractReferenceDetails_Thread reads
        ' both fields.
        m_c1ZipFile = C1ZipFile
        m_errorCollection = ErrorCollection

        'get the existing data into a datatable
        Dim dt As DataTable
        Dim dtWeb As DataTable

        Try
            RaiseEvent DataStart(m_tableName)

            Dim sql As String = "SELECT " & m_IDColumn & ",UpdateVer FROM " & m_tableName
            Try
                Dim ds As DataSet = SqlHelper.ExecuteDataset(m_cnn, CommandType.Text, sql)
                If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                    ErrorCollection.Add(New ReferenceUpdateError(Nothing, ReferenceUpdateError.Modes.Initialisation, "Nothing returned from query '" & sql & "'"))
                    Return False
                End If
                dt = ds.Tables(0)
            Catch ex As Exception
                ErrorCollection.Add(New ReferenceUpdateError(Nothing, ReferenceUpdateError.Modes.Initialisation, "Query Error '" & sql & "' " & ex.Message))
                Return False
            End Try

            ' A primary key is required for Rows.Find on the ID in the loops below.
            dt.PrimaryKey = New DataColumn() {dt.Columns(m_IDColumn)}

            'extract reference details file from the zip file
            Dim t As New Thread(AddressOf ExtractReferenceDetails_Thread)
            t.Start()
            Thread.Sleep(50)
            ' Join(1) polls the worker so Application.DoEvents keeps the form responsive while the
            ' zip is read.
            While Not t.Join(1)
                Application.DoEvents()
                Thread.Sleep(50)
                Application.DoEvents()
            End While
            ' The extraction thread has already recorded the error in ErrorCollection.
            If Not m_extractOk Then
                Return False
            End If

            dtWeb = m_dsWeb.Tables(0)
            dtWeb.PrimaryKey = New DataColumn() {dtWeb.Columns(m_IDColumn)}
        Finally
            ' DataEnd is raised on every exit from the loading phase, including early returns, but
            ' before any rows are processed.
            RaiseEvent DataEnd(m_tableName)
        End Try

        ' Deletes
        Dim rowCount As Integer = 0
        ' Delete pass: each local ID not found in the web data is passed to deleteItem. For
        ' example, with 200 local rows, RowEnd reports 50 / 200 * 25 = 6.25 after 50 rows.
        For Each dr As DataRow In dt.Rows
            RaiseEvent RowStart(rowCount / dt.Rows.Count * 25)
            Dim ID = dr(m_IDColumn)
            Dim drWeb = dtWeb.Rows.Find(ID)
            If drWeb Is Nothing Then
                ' A failed delete is not treated as an error; it is handed back through
                ' DeleteCollection instead.
                If Not deleteItem(ID) Then
                    DeleteCollection.Add(New ReferenceUpdateDelete(ID, Me))
                End If
            End If
            rowCount += 1
            RaiseEvent RowEnd(rowCount / dt.Rows.Count * 25)
        Next

        ' Updates
        Dim updateErrorCollection As New ArrayList
        rowCount = 0
        ' Update pass: with 400 web rows, RowEnd reports 100 / 400 * 75 + 25 = 43.75 after 100
        ' rows.
        For Each drWeb As DataRow In dtWeb.Rows
            RaiseEvent RowStart(rowCount / dtWeb.Rows.Count * 75 + 25)

            Dim ID = drWeb(m_IDColumn)
            Dim dr = dt.Rows.Find(ID)

            If dr Is Nothing Then
                ' Add
                If Not updateItem(True, drWeb) Then
                    updateErrorCollection.Add(New UpdateError(True, drWeb))
                End If
            Else
                ' Rows whose UpdateVer values match are skipped; any mismatch or unreadable value
                ' triggers an update.
                If Not webImportCompareUpdateVer(drWeb("UpdateVer"), dr("UpdateVer")) Then
                    ' Update
                    If Not updateItem(False, drWeb) Then
                        updateErrorCollection.Add(New UpdateError(False, drWeb))
                    End If
                End If
            End If
            rowCount += 1
            RaiseEvent RowEnd(rowCount / dtWeb.Rows.Count * 75 + 25)
        Next

        'try to update anything that failed above
        For Each ue As UpdateError In updateErrorCollection
            If Not updateItem(ue.isAdd, ue.dr) Then
                Dim ID = ue.dr(m_IDColumn)
                If ue.isAdd Then
                    ErrorCollection.Add(New ReferenceUpdateError(ID, ReferenceUpdateError.Modes.Add, "" & m_tableName & " - " & m_lastError & ""))
                Else
                    ErrorCollection.Add(New ReferenceUpdateError(ID, ReferenceUpdateError.Modes.Update, "" & m_tableName & " - " & m_lastError & ""))
                End If
            End If
        Next
        ' Errors from individual rows do not change the result; False comes only from failures
        ' while loading the data.
        Return True
    End Function

    ''' <summary>
    ''' Compares 2 update versions. This was previously done in SQL, but we need to do comparing with the web import file.
    ''' </summary>
    ''' <returns>True if values are equal, False otherise</returns>
    Private Function webImportCompareUpdateVer(ByVal updateVer1, ByVal updateVer2) As Boolean
        ' Compares elements 0 through 7 by index. A value that is Nothing, DBNull or shorter than
        ' eight elements throws, and the function returns False, so that row is treated as
        ' changed.
        Try
            For i As Integer = 0 To 7
                Dim v1 = updateVer1(i)
                Dim v2 = updateVer2(i)
                If v1 <> v2 Then
                    Return False
                End If
            Next
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Extract data from the zip file.
    ''' </summary>
    Private Sub ExtractReferenceDetails_Thread()
        ' Reset at the start so success from an earlier run cannot carry over when this run fails.
        m_extractOk = False

        Dim schemaName As String = "V3_" & m_tableName & "_Schema.xml"
        Dim dataName As String = "V3_" & m_tableName & "_Data.xml"

        Dim sr As C1ZStreamReader
        Dim srSchema As C1ZStreamReader = Nothing

        Try
            ' If either entry is missing, an error is recorded and any schema reader already
            ' opened is closed.
            srSchema = DirectCast(m_c1ZipFile.Entries(schemaName).OpenReader, C1ZStreamReader)
            sr = DirectCast(m_c1ZipFile.Entries(dataName).OpenReader, C1ZStreamReader)
        Catch ex As Exception
            m_errorCollection.Add(New ReferenceUpdateError(Nothing, ReferenceUpdateError.Modes.Initialisation, "Error extracting " & m_tableName & _
                " details from " & m_c1ZipFile.FileName & "." & vbCrLf & "Error: " & ex.Message))
            If Not srSchema Is Nothing Then srSchema.Close()
            Exit Sub
        End Try

        m_dsWeb = New DataSet
        Try
            ' The schema is loaded first so ReadXml fills tables with the schema's columns and
            ' types, including the ID and UpdateVer columns used later.
            m_dsWeb.ReadXmlSchema(srSchema)
            srSchema.Close()
            m_dsWeb.ReadXml(sr)
            sr.Close()
        Catch ex As Exception
            m_errorCollection.Add(New ReferenceUpdateError(Nothing, ReferenceUpdateError.Modes.Initialisation, "Error reading Web Import file data into dataset." & vbCrLf & "Error: " & ex.Message))
            srSchema.Close()
            sr.Close()
            Exit Sub
        End Try

        ' Set only after both entries have been read into m_dsWeb without error.
        m_extractOk = True
    End Sub

End Class
