''' <summary>Builds import archives with the C1Zip stand-in, as the library's caller receives them.</summary>
Public Module Archives

    ''' <summary>
    ''' Each call writes a new zip in the temp folder under a GUID name, so archives from different
    ''' tests never share a file. A Nothing manifest leaves the manifest entry out entirely.
    ''' </summary>
    Public Function NewArchive(ByVal manifest As String, ByVal tables As IEnumerable(Of DataTable)) As C1ZipFile
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".zip")
        Dim zip As New C1ZipFile
        zip.Create(path)
        If manifest IsNot Nothing Then
            WriteEntry(zip, "ReferenceUpdate.Manifest", Sub(s)
                                                            Using w As New StreamWriter(s)
                                                                w.Write(manifest)
                                                            End Using
                                                        End Sub)
        End If
        For Each table As DataTable In tables
            Dim ds As New DataSet
            ' The table is copied into a fresh DataSet because a DataTable can belong to only one
            ' DataSet, which leaves the caller's table free for later assertions.
            ds.Tables.Add(table.Copy())
            ' Each table adds exactly two entries, V3_name_Schema.xml and V3_name_Data.xml.
            WriteEntry(zip, "V3_" & table.TableName & "_Schema.xml", Sub(s) ds.WriteXmlSchema(s))
            WriteEntry(zip, "V3_" & table.TableName & "_Data.xml", Sub(s) ds.WriteXml(s))
        Next
        Return zip
    End Function

    Private Sub WriteEntry(ByVal zip As C1ZipFile, ByVal name As String, ByVal write As Action(Of Stream))
        Dim writer As C1ZStreamWriter = zip.Entries.OpenWriter(name, True)
        ' The action writes its content through the entry stream, and WriteEntry then closes that
        ' writer once the action returns.
        write(writer)
        writer.Close()
    End Sub

End Module
