' Stand-in for the commercial C1.C1Zip library, which no package registry serves. It holds only
' the members that the library calls and does the zip work with System.IO.Compression.
Namespace C1.C1Zip

    Public Enum CompressionLevelEnum
        BestCompression
    End Enum

    ''' <summary>A zip archive on disk. Entries are read from and written to the file itself.</summary>
    Public Class C1ZipFile
        Private m_fileName As String
        Private m_entries As C1ZipEntryCollection

        Public Property CompressionLevel As CompressionLevelEnum = CompressionLevelEnum.BestCompression

        Public ReadOnly Property FileName As String
            Get
                Return m_fileName
            End Get
        End Property

        Public ReadOnly Property Entries As C1ZipEntryCollection
            Get
                Return m_entries
            End Get
        End Property

        ''' <summary>Creates a new empty archive at path, replacing any file there.</summary>
        Public Sub Create(ByVal path As String)
            Using archive As New ZipArchive(File.Create(path), ZipArchiveMode.Create)
            End Using
            Open(path)
        End Sub

        Public Sub Open(ByVal path As String)
            If Not File.Exists(path) Then Throw New FileNotFoundException("Zip file not found.", path)
            m_fileName = path
            m_entries = New C1ZipEntryCollection(Me)
        End Sub

        Public Sub Close()
            m_fileName = Nothing
            m_entries = Nothing
        End Sub

        Friend Function OpenArchive(ByVal mode As ZipArchiveMode) As ZipArchive
            Dim access As FileAccess = If(mode = ZipArchiveMode.Read, FileAccess.Read, FileAccess.ReadWrite)
            Return New ZipArchive(New FileStream(m_fileName, FileMode.Open, access), mode)
        End Function
    End Class

    Public Class C1ZipEntryCollection
        Private ReadOnly m_owner As C1ZipFile

        Friend Sub New(ByVal owner As C1ZipFile)
            m_owner = owner
        End Sub

        ''' <summary>The entry of that name; a name that is not in the archive throws.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As C1ZipEntry
            Get
                If Not Contains(name) Then Throw New ArgumentException("Entry '" & name & "' not found in " & m_owner.FileName & ".")
                Return New C1ZipEntry(m_owner, name)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Using archive As ZipArchive = m_owner.OpenArchive(ZipArchiveMode.Read)
                    Return archive.Entries.Count
                End Using
            End Get
        End Property

        Public Function Contains(ByVal name As String) As Boolean
            Using archive As ZipArchive = m_owner.OpenArchive(ZipArchiveMode.Read)
                Return archive.GetEntry(name) IsNot Nothing
            End Using
        End Function

        ''' <summary>A stream whose bytes become the entry, replacing any of that name, when it is closed.</summary>
        Public Function OpenWriter(ByVal name As String, ByVal replace As Boolean) As C1ZStreamWriter
            Return New C1ZStreamWriter(m_owner, name)
        End Function
    End Class

    Public Class C1ZipEntry
        Private ReadOnly m_owner As C1ZipFile
        Private ReadOnly m_name As String

        Friend Sub New(ByVal owner As C1ZipFile, ByVal name As String)
            m_owner = owner
            m_name = name
        End Sub

        Public Function OpenReader() As C1ZStreamReader
            Using archive As ZipArchive = m_owner.OpenArchive(ZipArchiveMode.Read)
                Dim reader As New C1ZStreamReader
                Using entryStream As Stream = archive.GetEntry(m_name).Open()
                    entryStream.CopyTo(reader)
                End Using
                reader.Position = 0
                Return reader
            End Using
        End Function
    End Class

    ''' <summary>The bytes of one entry, read whole from the archive.</summary>
    Public Class C1ZStreamReader
        Inherits MemoryStream
    End Class

    Public Class C1ZStreamWriter
        Inherits MemoryStream
        Private ReadOnly m_owner As C1ZipFile
        Private ReadOnly m_name As String
        Private m_written As Boolean

        Friend Sub New(ByVal owner As C1ZipFile, ByVal name As String)
            m_owner = owner
            m_name = name
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not m_written Then
                m_written = True
                Using archive As ZipArchive = m_owner.OpenArchive(ZipArchiveMode.Update)
                    Dim existing As ZipArchiveEntry = archive.GetEntry(m_name)
                    If existing IsNot Nothing Then existing.Delete()
                    ' Entries are always written at Optimal compression and the CompressionLevel
                    ' property is never read, whereas the C1Zip library compresses the entries it
                    ' adds at the level that property sets.
                    Using entryStream As Stream = archive.CreateEntry(m_name, CompressionLevel.Optimal).Open()
                        WriteTo(entryStream)
                    End Using
                End Using
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
