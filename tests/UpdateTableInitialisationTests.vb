''' <summary>
''' Checks that UpdateTable turns two setup failures into exactly one Initialisation error each: an
''' archive with no manifest entry, and a manifest naming a table while the database cannot be
''' reached.
''' </summary>
Public Class UpdateTableInitialisationTests

    <Fact>
    Public Sub ArchiveWithoutManifestAndUnreachableDatabaseGiveOneInitialisationErrorEach()
        Dim library As New ReferenceUpdate.ReferenceUpdate
        Dim noManifest As C1ZipFile = NewArchive(Nothing, {})
        ' Nothing is expected to listen on loopback port 1, and the two-second timeout keeps the
        ' failed connection attempt short.
        Dim errors As ArrayList = library.UpdateTable(noManifest, "Data Source=127.0.0.1,1;Connect Timeout=2;Encrypt=False")
        Dim onlyError As ReferenceUpdate.ReferenceUpdateError = Assert.Single(errors.Cast(Of ReferenceUpdate.ReferenceUpdateError))
        Assert.Equal(ReferenceUpdate.ReferenceUpdateError.Modes.Initialisation, onlyError.Mode)
        ' Even with the database also unreachable, the only error is the missing manifest, and its
        ' message names the archive file.
        Assert.Contains(noManifest.FileName, onlyError.Message)

        errors = library.UpdateTable(NewArchive("Ref_Region" & vbCrLf, {}), "Data Source=127.0.0.1,1;Connect Timeout=2;Encrypt=False")
        onlyError = Assert.Single(errors.Cast(Of ReferenceUpdate.ReferenceUpdateError))
        Assert.Equal(ReferenceUpdate.ReferenceUpdateError.Modes.Initialisation, onlyError.Mode)
        Assert.StartsWith("Error establishing connection to database.", onlyError.Message)
    End Sub

End Class
