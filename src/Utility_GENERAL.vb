''' <summary>
''' Small helpers shared by the service: program folder, sleeps, server checks, downloads and
''' pictures.
''' </summary>
Public Module Utility_GENERAL

    ''' <summary>
    ''' The program folder with "\" as separator and no trailing separator, so callers append
    ''' "\NAME" and ReadConfigXMLAndSetUNCPath can split it on "\" on every platform.
    ''' </summary>
    Public Function GetMyDir() As String
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location).Replace("/", "\")
    End Function

    Public Sub SleepMinutes(ByVal p_intMinutes As Integer)
        Threading.Thread.Sleep(p_intMinutes * 60000)
    End Sub

    ''' <summary>
    ''' 7 gives "07", 12 gives "12".
    ''' </summary>
    Public Function AddZeroIfNeeded(ByVal p_intValue As Integer) As String
        If p_intValue < 10 Then
            Return "0" & p_intValue.ToString
        End If
        Return p_intValue.ToString
    End Function

    Public Function CheckFINNServers() As Boolean
        Return CheckFTPServer("FINN")
    End Function

    Public Function CheckZETTServers() As Boolean
        Return CheckFTPServer("ZETT")
    End Function

    Public Function CheckAUTODBServers() As Boolean
        Return CheckFTPServer("AUTODB")
    End Function

    ''' <summary>
    ''' True when the FTP server the processor uploads to accepts a connection within 10 seconds.
    ''' The address follows the same PRODUKSJON rule as the processors.
    ''' </summary>
    Private Function CheckFTPServer(ByVal p_strSystem As String) As Boolean
        Dim strURL As String
        If CONFIG(p_strSystem & ".PRODUKSJON") = "True" Or CONFIG(p_strSystem & ".PRODUKSJON") = "TRUE" Then
            strURL = CONFIG(p_strSystem & ".FTP_URL_PROD")
        Else
            strURL = CONFIG(p_strSystem & ".FTP_URL_TEST")
        End If
        Try
            Dim objUri As New Uri(strURL)
            Using objClient As New Net.Sockets.TcpClient
                If objClient.ConnectAsync(objUri.Host, objUri.Port).Wait(10000) Then
                    Return True
                End If
            End Using
        Catch ex As Exception
        End Try
        Log("--------" & p_strSystem & ":  FTP server " & strURL & " does not answer", Nothing)
        Return False
    End Function

    Public Sub CreateSleepFile()
        My.Computer.FileSystem.WriteAllText(GetMyDir() & "\SLEEPING.txt", DateTime.Now.ToString, False)
    End Sub

    Public Sub DeleteSleepFile()
        If IO.File.Exists(GetMyDir() & "\SLEEPING.txt") Then
            IO.File.Delete(GetMyDir() & "\SLEEPING.txt")
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when the file was downloaded and -1 when it was not; the failure is logged.
    ''' </summary>
    Public Function DoDownloadFile(ByVal p_strUrl As String, ByVal p_strPath As String) As Integer
        Try
            My.Computer.Network.DownloadFile(p_strUrl, p_strPath, "", "", False, 100000, True)
            Return 0
        Catch ex As Exception
            Log("--------UTILITY - Download failed for " & p_strUrl, ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Writes the picture as JPEG at the target, scaled down to fit within 800 x 600 with its
    ''' proportions kept. A smaller picture keeps its size.
    ''' </summary>
    Public Sub ImageResize(ByVal p_strSource As String, ByVal p_strTarget As String)
        Using objIn As IO.Stream = IO.File.OpenRead(p_strSource), objImage As Drawing.Image = Drawing.Image.FromStream(objIn)
            Dim dblScale As Double = Math.Min(1.0, Math.Min(800 / objImage.Width, 600 / objImage.Height))
            Dim intWidth As Integer = Math.Max(1, CInt(objImage.Width * dblScale))
            Dim intHeight As Integer = Math.Max(1, CInt(objImage.Height * dblScale))
            Using objBitmap As New Drawing.Bitmap(objImage, intWidth, intHeight), objOut As IO.Stream = IO.File.Create(p_strTarget)
                objBitmap.Save(objOut, Drawing.Imaging.ImageFormat.Jpeg)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The dealer's company name from the licence holder's row in Lisens.
    ''' </summary>
    Public Function GetCompanyName(ByVal p_conn As Odbc.OdbcConnection) As String
        Dim strName As String = ""
        Dim odbcCommand As New Odbc.OdbcCommand("SELECT Navn FROM Lisens", p_conn)
        Dim odbcReader As Odbc.OdbcDataReader = odbcCommand.ExecuteReader()
        While odbcReader.Read()
            strName = Trim(odbcReader.Item("Navn").ToString)
        End While
        odbcReader.Close()
        Return strName
    End Function

End Module
