''' <summary>
''' Tests a second import against the rows a first import left in Ref_Region and Ref_Crop,
''' collecting the progress events along the way. Version values differ only in their last byte, so
''' Version(2) marks a row as changed and Version(1) as unchanged.
''' </summary>
Public Class ImportTests

    Private Shared Function Version(ByVal n As Byte) As Byte()
        Return {0, 0, 0, 0, 0, 0, 0, n}
    End Function

    <Fact>
    Public Sub SecondArchiveAddsUpdatesSkipsUnchangedAndDeletesOnTwoTables()
        Dim connectionString As String = NewDatabase()
        Dim library As New ReferenceUpdate.ReferenceUpdate
        Dim first As C1ZipFile = NewArchive("Ref_Region" & vbCrLf & "Ref_Crop" & vbCrLf, {
            TableWith("Ref_Region", {1, "North", Version(1), True}, {2, "South", Version(1), True}, {3, "East", Version(1), False}),
            TableWith("Ref_Crop", {10, 5, "Wheat", Version(1), True}, {11, 5, "Barley", Version(1), True})})
        Assert.Empty(library.UpdateTable(first, connectionString))
        ' A local change that keeps UpdateVer: only an update would undo it.
        Execute(connectionString, "UPDATE Ref_Region SET Description = 'Local' WHERE RegionID = 2")

        Dim progress As New List(Of String)
        AddHandler library.TableStart, Sub(name, percentage) progress.Add("start " & name & " " & percentage)
        AddHandler library.TableEnd, Sub(name, percentage) progress.Add("end " & name & " " & percentage)
        ' Region 1 changes under a new version, region 2 keeps version 1, region 3 is left out so
        ' it must be deleted, and region 4 is new.
        Dim regionsNow As DataTable = TableWith("Ref_Region", {1, "North-West", Version(2), False}, {2, "South", Version(1), True}, {4, "West", Version(1), True})
        Dim cropsNow As DataTable = TableWith("Ref_Crop", {10, 6, "Durum", Version(2), False}, {12, 7, "Oats", Version(1), True})
        Dim errors As ArrayList = library.UpdateTable(NewArchive("Ref_Region" & vbCrLf & "Ref_Crop" & vbCrLf, {regionsNow, cropsNow}), connectionString)

        Assert.Empty(errors)
        ' With two tables the percentages step by 50, and each table starts at the percentage
        ' where the previous one ended.
        Assert.Equal({"start Ref_Region 0", "end Ref_Region 50", "start Ref_Crop 50", "end Ref_Crop 100"}, progress)
        ' Region 2 must keep its local description, which shows that the unchanged row was skipped
        ' and not rewritten.
        regionsNow.Rows(1)("Description") = "Local"
        AssertStored(connectionString, regionsNow)
        AssertStored(connectionString, cropsNow)
    End Sub

End Class
