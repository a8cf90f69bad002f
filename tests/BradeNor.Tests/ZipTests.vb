Public Class ZipTests

    ' Job 15: the zip lands beside the folder and holds each file at its root, with its bytes.
    <Fact>
    Public Sub CreateZipFile_ZipsFolderFilesAtTheRoot()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "zipjob_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(strDir, "sub"))
        File.WriteAllText(Path.Combine(strDir, "ad.xml"), "<Ad>æøå</Ad>")
        File.WriteAllBytes(Path.Combine(strDir, "sub", "1.jpg"), New Byte() {0, 1, 2, 255})

        Dim objCreator As New ZipFileCreator
        objCreator.CreateZipFile(strDir)

        Using objZip As Compression.ZipArchive = Compression.ZipFile.OpenRead(strDir & ".zip")
            Dim dict As Dictionary(Of String, Byte()) = objZip.Entries.ToDictionary(Function(e) e.FullName, Function(e) ReadAll(e))
            Assert.Equal({"1.jpg", "ad.xml"}, dict.Keys.OrderBy(Function(k) k).ToArray())
            Assert.Equal(File.ReadAllBytes(Path.Combine(strDir, "ad.xml")), dict("ad.xml"))
            Assert.Equal(New Byte() {0, 1, 2, 255}, dict("1.jpg"))
        End Using
    End Sub

    Private Function ReadAll(ByVal p_objEntry As Compression.ZipArchiveEntry) As Byte()
        Using objIn As Stream = p_objEntry.Open(), objOut As New MemoryStream
            objIn.CopyTo(objOut)
            Return objOut.ToArray()
        End Using
    End Function

End Class
