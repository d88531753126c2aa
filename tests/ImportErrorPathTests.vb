''' <summary>
''' Tests how UpdateTable reports failures as ReferenceUpdateError entries while still importing
''' what it can. Each test builds a fresh database, in some cases rebuilds a table in SQL to force a
''' constraint failure, and runs the import through Errors. It then checks the single error returned
''' and what the tables hold afterwards.
''' </summary>
Public Class ImportErrorPathTests

    Private Shared Function Errors(ByVal archive As C1ZipFile, ByVal connectionString As String) As List(Of ReferenceUpdate.ReferenceUpdateError)
        ' UpdateTable returns an untyped ArrayList. ToList forces the cast, so any entry that is
        ' not a ReferenceUpdateError fails the test here.
        Return New ReferenceUpdate.ReferenceUpdate().UpdateTable(archive, connectionString).Cast(Of ReferenceUpdate.ReferenceUpdateError).ToList()
    End Function

    <Fact>
    Public Sub UnknownManifestLineIsSkippedAndTableWithoutEntriesGivesInitialisationError()
        Dim connectionString As String = NewDatabase()
        Dim regions As DataTable = TableWith("Ref_Region", {1, "North", New Byte(7) {}, True})

        ' NoSuchTable is expected to give no error at all. Ref_Crop is listed but has no entries
        ' in the archive, which is the one Initialisation error. Ref_Region must still be
        ' imported.
        Dim found As List(Of ReferenceUpdate.ReferenceUpdateError) = Errors(NewArchive("NoSuchTable" & vbCrLf & "Ref_Crop" & vbCrLf & "Ref_Region", {regions}), connectionString)

        Dim onlyError As ReferenceUpdate.ReferenceUpdateError = Assert.Single(found)
        Assert.Equal(ReferenceUpdate.ReferenceUpdateError.Modes.Initialisation, onlyError.Mode)
        Assert.StartsWith("Error extracting Ref_Crop details", onlyError.Message)
        AssertStored(connectionString, regions)
    End Sub

    <Fact>
    Public Sub RefusedAddIsTriedOnceMoreThenReportedWithTableAndDatabaseMessage()
        Dim connectionString As String = NewDatabase()
        ' A test-made rule: a crop's CropTypeID must name another crop.
        Execute(connectionString, "DROP TABLE Ref_Crop; CREATE TABLE Ref_Crop (CropID int NOT NULL PRIMARY KEY, CropTypeID int NULL REFERENCES Ref_Crop (CropID), Description varchar(255) NULL, UpdateVer binary(8) NULL, Active bit NULL)")
        ' Crop 1 names crop 2, which comes later in the table, so its first add fails and the
        ' retry succeeds. Crop 3 names crop 99, which never exists, so it fails both times.
        Dim crops As DataTable = TableWith("Ref_Crop", {1, 2, "Needs the next row", New Byte(7) {}, True}, {2, DBNull.Value, "Plain", New Byte(7) {}, True}, {3, 99, "Never possible", New Byte(7) {}, True})

        Dim found As List(Of ReferenceUpdate.ReferenceUpdateError) = Errors(NewArchive("Ref_Crop", {crops}), connectionString)

        Dim onlyError As ReferenceUpdate.ReferenceUpdateError = Assert.Single(found)
        Assert.Equal(ReferenceUpdate.ReferenceUpdateError.Modes.Add, onlyError.Mode)
        ' The error carries the key of the row that could not be added.
        Assert.Equal(3, onlyError.ID)
        Assert.StartsWith("Ref_Crop - ", onlyError.Message)
        Assert.Contains("FOREIGN KEY constraint failed", onlyError.Message)
        ' Crop 3 is removed from the expectation because it must not be stored; crops 1 and 2 must
        ' be.
        crops.Rows.RemoveAt(2)
        AssertStored(connectionString, crops)
    End Sub

    <Fact>
    Public Sub ReferencedDeleteIsRetriedAfterEveryTableAndReportedOnceWhileStillReferenced()
        Dim connectionString As String = NewDatabase()
        ' Ref_Crop is rebuilt to reference Ref_CropType. Type 1 is then held only by crop 10, and
        ' type 2 by a Planting row that the import never touches.
        Execute(connectionString, "DROP TABLE Ref_Crop; CREATE TABLE Ref_Crop (CropID int NOT NULL PRIMARY KEY, CropTypeID int NULL REFERENCES Ref_CropType (CropTypeID), Description varchar(255) NULL, UpdateVer binary(8) NULL, Active bit NULL);" &
                "CREATE TABLE Planting (PlantingID int NOT NULL PRIMARY KEY, CropTypeID int NOT NULL REFERENCES Ref_CropType (CropTypeID));" &
                "INSERT INTO Ref_CropType (CropTypeID) VALUES (1); INSERT INTO Ref_CropType (CropTypeID) VALUES (2);" &
                "INSERT INTO Ref_Crop (CropID, CropTypeID) VALUES (10, 1); INSERT INTO Planting VALUES (1, 2)")

        ' Both tables are emptied: type 1 goes once crop 10 has gone, type 2 stays referenced.
        Dim found As List(Of ReferenceUpdate.ReferenceUpdateError) = Errors(NewArchive("Ref_CropType" & vbCrLf & "Ref_Crop", {NewTable("Ref_CropType"), NewTable("Ref_Crop")}), connectionString)

        Dim onlyError As ReferenceUpdate.ReferenceUpdateError = Assert.Single(found)
        Assert.Equal(ReferenceUpdate.ReferenceUpdateError.Modes.Delete, onlyError.Mode)
        ' Only type 2 is reported, once, even though deletes are retried after every table.
        Assert.Equal(2, onlyError.ID)
        Assert.Contains("FOREIGN KEY constraint failed", onlyError.Message)
        ' Type 1 is gone although Ref_CropType comes first in the manifest, so its delete
        ' succeeded on a retry after crop 10 was removed.
        Assert.Equal({2}, Query(connectionString, "SELECT CropTypeID FROM Ref_CropType").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
        Assert.Empty(Query(connectionString, "SELECT CropID FROM Ref_Crop").Rows)
    End Sub

End Class
