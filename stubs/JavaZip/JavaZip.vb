' Stand-in for the J# runtime (vjslib), which no registry serves: only the java.io and
' java.util.zip members that src/ZipFileCreator.vb calls. It writes a real zip through
' System.IO.Compression.

Namespace java.io

    ''' <summary>
    ''' A file opened for writing. flush after close does nothing.
    ''' </summary>
    Public Class FileOutputStream

        Friend m_objStream As System.IO.FileStream

        Public Sub New(ByVal p_strPath As String)
            m_objStream = New System.IO.FileStream(p_strPath, System.IO.FileMode.Create)
        End Sub

        Public Sub flush()
            If m_objStream.CanWrite Then m_objStream.Flush()
        End Sub

        Public Sub close()
            m_objStream.Dispose()
        End Sub

    End Class

    ''' <summary>
    ''' A file opened for reading one byte at a time; read gives -1 at the end.
    ''' </summary>
    Public Class FileInputStream

        Private m_objStream As System.IO.Stream

        Public Sub New(ByVal p_strPath As String)
            m_objStream = New System.IO.BufferedStream(System.IO.File.OpenRead(p_strPath))
        End Sub

        Public Function read() As Integer
            Return m_objStream.ReadByte()
        End Function

        Public Sub close()
            m_objStream.Dispose()
        End Sub

    End Class

End Namespace

Namespace java.util.zip

    Public Class ZipEntry

        Public Const DEFLATED As Integer = 8

        Friend m_strName As String
        Private m_intMethod As Integer = DEFLATED

        Public Sub New(ByVal p_strName As String)
            m_strName = p_strName
        End Sub

        Public Sub setMethod(ByVal p_intMethod As Integer)
            m_intMethod = p_intMethod
        End Sub

    End Class

    ''' <summary>
    ''' Writes deflated entries into the zip on the given file stream. close writes the central directory;
    ''' flush after close does nothing.
    ''' </summary>
    Public Class ZipOutputStream

        Private m_objArchive As System.IO.Compression.ZipArchive
        Private m_objEntryStream As System.IO.Stream

        Public Sub New(ByVal p_objOut As java.io.FileOutputStream)
            m_objArchive = New System.IO.Compression.ZipArchive(p_objOut.m_objStream, System.IO.Compression.ZipArchiveMode.Create, True)
        End Sub

        Public Sub putNextEntry(ByVal p_objEntry As ZipEntry)
            closeEntry()
            m_objEntryStream = New System.IO.BufferedStream(m_objArchive.CreateEntry(p_objEntry.m_strName, System.IO.Compression.CompressionLevel.Optimal).Open())
        End Sub

        Public Sub write(ByVal p_intByte As Integer)
            m_objEntryStream.WriteByte(CByte(p_intByte And &HFF))
        End Sub

        Public Sub closeEntry()
            If m_objEntryStream IsNot Nothing Then
                m_objEntryStream.Dispose()
                m_objEntryStream = Nothing
            End If
        End Sub

        Public Sub flush()
            If m_objEntryStream IsNot Nothing Then m_objEntryStream.Flush()
        End Sub

        Public Sub close()
            If m_objArchive IsNot Nothing Then
                closeEntry()
                m_objArchive.Dispose()
                m_objArchive = Nothing
            End If
        End Sub

    End Class

End Namespace
