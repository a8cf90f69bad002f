Imports system.io
Imports java.util.zip
Imports java.io

Public Class ZipFileCreator

    ''' <summary>
    ''' Holds the names already used in the current folder archive. It is cleared at the start of
    ''' each folder zip and is not used for single files.
    ''' </summary>
    Private m_colEntryNames As New List(Of String)

    Public Sub CreateZipFile(ByVal sPath As String)

        Dim di As DirectoryInfo
        Dim fos As FileOutputStream = Nothing
        Dim zos As ZipOutputStream = Nothing
        di = Nothing

        If System.IO.File.Exists(sPath) Then

            Dim file As New FileInfo(sPath)
            ' "C:\ads\banner.gif" gives "C:\ads\banner.zip" and "C:\ads\banner.zip" gives
            ' "C:\ads\banner.zip.zip"; an existing file there is overwritten.
            Dim strZipPath As String = sPath.Substring(0, sPath.Length - file.Extension.Length) & ".zip"
            If String.Equals(strZipPath, sPath, StringComparison.OrdinalIgnoreCase) Then strZipPath = sPath & ".zip"
            fos = New FileOutputStream(strZipPath)
            zos = New ZipOutputStream(fos)

            ZipOneFile(fos, zos, sPath)

            zos.close()
            fos.close()

            'flush
            zos.flush()
            fos.flush()


        ElseIf Directory.Exists(sPath) Then

            ' The archive sits beside the folder, so "C:\ads" gives "C:\ads.zip".
            fos = New FileOutputStream(sPath & ".zip")
            zos = New ZipOutputStream(fos)
            di = New DirectoryInfo(sPath)
            ' Clearing here stops names from an earlier folder zip on the same instance from
            ' forcing path-style names.
            m_colEntryNames.Clear()
            ZipDirectory(fos, zos, di, di.FullName)

            zos.close()
            fos.close()

            'flush
            zos.flush()
            fos.flush()

        End If

    End Sub

    ''' <summary>
    ''' Writes the files of di first, then recurses depth-first into each subfolder, all through one
    ''' open stream. SRootDir stays the top folder's full path so that relative names can be cut
    ''' from it.
    ''' </summary>
    Private Sub ZipDirectory(ByVal fos As FileOutputStream, ByVal zos As ZipOutputStream, ByVal di As DirectoryInfo, ByVal SRootDir As String)

        Dim DirIn As DirectoryInfo
        Dim files As FileInfo() = di.GetFiles
        Dim subdirs As DirectoryInfo()
        Dim fis As FileInputStream

        Dim entry As ZipEntry

        'add files
        For Each file As FileInfo In files

            ' Entries keep only the file name, so every file lands at the archive root; a name
            ' already taken keeps its path below the zipped folder instead.
            Dim strEntryName As String = file.Name
            ' With root "C:\ads", a second "a.gif" found at "C:\ads\img\a.gif" becomes
            ' "img/a.gif"; the +1 drops the separator after the root.
            If m_colEntryNames.Contains(strEntryName) Then strEntryName = file.FullName.Substring(SRootDir.Length + 1).Replace("\", "/")
            m_colEntryNames.Add(strEntryName)
            entry = New ZipEntry(strEntryName)
            entry.setMethod(ZipEntry.DEFLATED)

            zos.putNextEntry(entry)
            fis = New FileInputStream(file.FullName)

            CopyStream(fis, zos)
            zos.closeEntry()

            fis.close()

        Next

        'deal with next level down recursively 
        subdirs = di.GetDirectories

        For Each DirIn In subdirs
            ZipDirectory(fos, zos, DirIn, SRootDir)
        Next

    End Sub

    Private Sub ZipOneFile(ByVal fos As FileOutputStream, ByVal zos As ZipOutputStream, ByVal sFullName As String)

        Dim entry As ZipEntry
        Dim fis As FileInputStream

        ' The entry name is the text after the last backslash, so "C:\ads\banner.gif" is stored as
        ' "banner.gif".
        entry = New ZipEntry(sFullName.Substring(sFullName.LastIndexOf("\") + 1))
        entry.setMethod(ZipEntry.DEFLATED)

        zos.putNextEntry(entry)
        fis = New FileInputStream(sFullName)

        CopyStream(fis, zos)
        zos.closeEntry()

        fis.close()

    End Sub


    ''' <summary>
    ''' Copies one byte per read until read returns -1 at end of stream, then flushes the zip
    ''' stream. The caller closes the entry and the input.
    ''' </summary>
    Private Sub CopyStream(ByVal src As FileInputStream, ByVal dest As ZipOutputStream)

        Dim b As Integer = src.read()

        Do While b <> -1
            dest.write(b)
            b = src.read()
        Loop

        dest.flush()

    End Sub

End Class
