Public Class ZipTests

    ' The zip lands beside the folder and holds each file at its root, with its bytes; a
    ' name already taken there keeps its subfolder.
    <Fact>
    Public Sub CreateZipFile_ZipsFolderFilesAtTheRoot()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "zipjob_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(strDir, "sub"))
        File.WriteAllText(Path.Combine(strDir, "ad.xml"), "<Ad>æøå</Ad>")
        File.WriteAllBytes(Path.Combine(strDir, "sub", "1.jpg"), New Byte() {0, 1, 2, 255})
        File.WriteAllText(Path.Combine(strDir, "sub", "ad.xml"), "<Ad>2</Ad>")

        Dim objCreator As New ZipFileCreator
        objCreator.CreateZipFile(strDir)

        Using objZip As Compression.ZipArchive = Compression.ZipFile.OpenRead(strDir & ".zip")
            Dim dict As Dictionary(Of String, Byte()) = objZip.Entries.ToDictionary(Function(e) e.FullName, Function(e) ReadAll(e))
            Assert.Equal({"1.jpg", "ad.xml", "sub/ad.xml"}, dict.Keys.OrderBy(Function(k) k).ToArray())
            Assert.Equal(File.ReadAllBytes(Path.Combine(strDir, "ad.xml")), dict("ad.xml"))
            Assert.Equal(New Byte() {0, 1, 2, 255}, dict("1.jpg"))
        End Using
    End Sub

    ' A single file is zipped beside itself, its extension (if any) replaced by .zip, in a folder
    ' whose name holds that extension too; a .zip file keeps its bytes.
    <Fact>
    Public Sub CreateZipFile_ZipsOneFileBesideIt()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "zipjob_" & Guid.NewGuid().ToString("N"), "ads.xml")
        Directory.CreateDirectory(strDir)
        Dim objCreator As New ZipFileCreator
        For Each strPair As String() In {({"ad.xml", "ad.zip"}), ({"README", "README.zip"}), ({"old.zip", "old.zip.zip"})}
            File.WriteAllText(Path.Combine(strDir, strPair(0)), strPair(0))
            objCreator.CreateZipFile(Path.Combine(strDir, strPair(0)))

            Assert.Equal(strPair(0), File.ReadAllText(Path.Combine(strDir, strPair(0))))
            Using objZip As Compression.ZipArchive = Compression.ZipFile.OpenRead(Path.Combine(strDir, strPair(1)))
                Assert.Equal(Text.Encoding.UTF8.GetBytes(strPair(0)), ReadAll(objZip.Entries.Single()))
            End Using
        Next
    End Sub

    Private Function ReadAll(ByVal p_objEntry As Compression.ZipArchiveEntry) As Byte()
        Using objIn As Stream = p_objEntry.Open(), objOut As New MemoryStream
            objIn.CopyTo(objOut)
            Return objOut.ToArray()
        End Using
    End Function

End Class
