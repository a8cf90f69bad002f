Imports System.Net
Imports System.IO

''' <summary>
''' Wraps FtpWebRequest operations around one stored user name and password; DownloadFile,
''' DeleteFile and RetrieveFileList build a new request per call and skip credentials when
''' IsAnonymousUser is True.
''' </summary>
Public Class FTPClient

    Private m_userName As String
    Private m_password As String
    ''' <summary>
    ''' Defaults to False, so the constructor's credentials are sent unless the property is set;
    ''' Upload and RenameRemoteFile ignore this flag and pass the stored credentials regardless.
    ''' </summary>
    Private m_isAnonymousUser As Boolean

    Public Sub New(ByVal p_strUsername As String, ByVal p_strPassword As String)
        m_userName = p_strUsername
        m_password = p_strPassword

    End Sub
    ''' <summary>
    ''' Hands the whole transfer to My.Computer.Network.UploadFile, with target as the full remote
    ''' URI; the Catch rethrows the original exception unchanged.
    ''' </summary>
    Public Function Upload(ByVal source As String, ByVal target As String) As System.Net.FtpStatusCode

        Try
            My.Computer.Network.UploadFile(source, target, m_userName, m_password)
        Catch ex As Exception
            Throw
        End Try


    End Function


    ''' <summary>
    ''' The attribute makes the debugger step over this method instead of into it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Function DownloadFile(ByVal destinationFile As String, ByVal target As String) As System.Net.FtpStatusCode

        Try
            Dim oRequest As FtpWebRequest = CType(WebRequest.Create(target), FtpWebRequest)
            ' The transfer is binary, but the body is decoded as UTF-8 text below and written back
            ' through a StreamWriter, so the file is re-encoded as text rather than copied byte
            ' for byte.
            oRequest.UseBinary = True
            oRequest.KeepAlive = False
            If m_isAnonymousUser = False Then oRequest.Credentials = New NetworkCredential(m_userName, m_password)
            oRequest.Method = WebRequestMethods.Ftp.DownloadFile

            Dim oResponse As FtpWebResponse = CType(oRequest.GetResponse, FtpWebResponse)
            Dim responseStream As Stream = Nothing
            Dim responseStreamReader As StreamReader = Nothing

            Dim destinationStream As StreamWriter = Nothing

            Try

                responseStream = oResponse.GetResponseStream

                responseStreamReader = New StreamReader(responseStream, System.Text.Encoding.UTF8)

                ' False means any existing file at destinationFile is overwritten, not appended
                ' to.
                destinationStream = New StreamWriter(destinationFile, False)
                destinationStream.Write(responseStreamReader.ReadToEnd)
                ' The Finally block still runs before this value reaches the caller, so the
                ' streams and the response are closed first.
                Return oResponse.StatusCode

            Finally
                responseStream.Close()
                responseStreamReader.Close()
                If destinationStream IsNot Nothing Then destinationStream.Close()
                oResponse.Close()
            End Try

        Catch ex As Exception
            ' Logs which remote target and local file were involved, then rethrows the original
            ' exception so callers still see the failure.
            Utility_LOG.Log("----------Exception IN FTP DOWNLOAD. TARGET----> " & target & " DESTINATIONFILE----> " & destinationFile)
            Throw
        End Try

    End Function

    Public Function DeleteFile(ByVal p_strFileToDelete As String) As System.Net.FtpStatusCode
        Try
            Dim oRequest As FtpWebRequest = CType(WebRequest.Create(p_strFileToDelete), FtpWebRequest)
            oRequest.UseBinary = True
            oRequest.KeepAlive = False
            If m_isAnonymousUser = False Then oRequest.Credentials = New NetworkCredential(m_userName, m_password)
            oRequest.Method = WebRequestMethods.Ftp.DeleteFile
            Dim oResponse As FtpWebResponse = CType(oRequest.GetResponse, FtpWebResponse)
            oResponse.Close()
            ' StatusCode is read after Close; the value was already set when the response was
            ' received.
            Return oResponse.StatusCode
        Catch ex As Exception
            Utility_LOG.Log("Ikke mulig å slette fil over FTP", ex)
            Throw
        End Try

    End Function


    ''' <summary>
    ''' ListDirectory sends NLST, so the server returns bare names, one per line, not a detailed
    ''' listing.
    ''' </summary>
    Public Function RetrieveFileList(ByVal target As String) As String()

        Try

            Dim oRequest As FtpWebRequest = CType(WebRequest.Create(target), FtpWebRequest)
            If m_isAnonymousUser = False Then oRequest.Credentials = New NetworkCredential(m_userName, m_password)
            oRequest.Method = WebRequestMethods.Ftp.ListDirectory

            Dim oResponse As FtpWebResponse = CType(oRequest.GetResponse, FtpWebResponse)
            Dim responseStream As Stream = Nothing
            Dim responseStreamReader As StreamReader = Nothing

            Dim result(0) As String
            Dim intCounter As Integer = 0

            responseStream = oResponse.GetResponseStream
            responseStreamReader = New StreamReader(responseStream, System.Text.Encoding.UTF8)

            Dim fileList As String
            Try
                fileList = responseStreamReader.ReadToEnd
            Finally
                responseStreamReader.Close()
                oResponse.Close()
            End Try
            ' An empty listing becomes "~", which splits into two empty parts; both are skipped,
            ' so the one-slot result comes back with its element still Nothing.
            If fileList = "" Then fileList = "~"

            ' Example: "a.txt" CRLF "b.txt" CRLF becomes "a.txt~b.txt~", splits into "a.txt",
            ' "b.txt" and "", and the empty last part is dropped, giving {"a.txt", "b.txt"}.
            fileList = Replace(fileList, vbCrLf, "~")
            Dim strFiles() As String = fileList.Split(CType("~", Char))

            Dim i As Integer
            For i = 0 To UBound(strFiles)
                If strFiles(i) <> "" Then
                    ' The first name fills the slot created by Dim result(0); each later name
                    ' grows the array by one while keeping earlier entries.
                    ReDim Preserve result(intCounter)
                    result(intCounter) = strFiles(i)
                    intCounter += 1
                End If
            Next i

            Return result

        Catch ex As System.Net.WebException
            ' Any WebException, such as a missing directory, is turned into a one-element array
            ' holding an empty string instead of an exception; other exceptions are rethrown.
            Dim strTemp() As String = {""}
            Return strTemp

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The response is returned still open, so the caller owns it and must close it; RenameTo takes
    ''' only the new file name, resolved in the same remote directory.
    ''' </summary>
    Public Function RenameRemoteFile(ByVal p_strTargetWithPath As String, ByVal p_strNewFileNameWithoutPath As String) As System.Net.FtpWebResponse

        Dim strTarget As String = p_strTargetWithPath

        Dim oRequest As FtpWebRequest = CType(WebRequest.Create(strTarget), FtpWebRequest)
        oRequest.Method = WebRequestMethods.Ftp.Rename
        oRequest.Credentials = New NetworkCredential(m_userName, m_password)
        oRequest.RenameTo = p_strNewFileNameWithoutPath
        Dim oResponse As FtpWebResponse = CType(oRequest.GetResponse(), FtpWebResponse)

        Return oResponse

    End Function

    Public Property UserName() As String
        Get
            Return m_userName
        End Get
        Set(ByVal Value As String)
            m_userName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_password
        End Get
        Set(ByVal Value As String)
            m_password = Value
        End Set
    End Property

    Public Property IsAnonymousUser() As Boolean
        Get
            Return m_isAnonymousUser
        End Get
        Set(ByVal Value As Boolean)
            m_isAnonymousUser = Value
        End Set
    End Property

End Class
