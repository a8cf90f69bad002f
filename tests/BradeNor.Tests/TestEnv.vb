<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the run folder of stubs/env.sh, a fresh copy of the sample dealer for
''' each test, and plain reads and writes of its database.
''' </summary>
Public Module TestEnv

    Public ReadOnly Property RunFolder As String
        Get
            Return Environment.GetEnvironmentVariable("BRADENOR_RUN")
        End Get
    End Property

    Public ReadOnly Property DataFolder As String
        Get
            Return Path.Combine(RunFolder, "testdata")
        End Get
    End Property

    ''' <summary>
    ''' The sample database as stubs/setup.sh made it, the marketplaces' FTP folders emptied, the
    ''' settings loaded as the service loads them, and the legal values once.
    ''' </summary>
    Public Sub FreshDealer()
        File.Copy(Path.Combine(DataFolder, "Belvevo.mdb.sample"), Path.Combine(DataFolder, "Belvevo.mdb"), True)
        For Each strMarket As String In {"AUTODB", "FINN", "ZETT"}
            For Each strSub As String In {"new", "result", "done"}
                Dim strDir As String = Path.Combine(RunFolder, "ftp", strMarket, strSub)
                Directory.CreateDirectory(strDir)
                For Each strFile As String In Directory.GetFiles(strDir)
                    File.Delete(strFile)
                Next
            Next
        Next
        Utility_CONFIG.SetUNCPathAndConnString()
        Utility_CONFIG.Refresh()
        If Utility_CONFIG.LEGAL_VALUES_XML Is Nothing Then
            Utility_CONFIG.DownloadAndTestLegalXML()
        End If
    End Sub

    Public Function Scalar(ByVal p_strSql As String, ParamArray p_arrValues() As Object) As Object
        Using objConn As New OdbcConnection(Utility_CONFIG.CONN_STRING)
            objConn.Open()
            Return Command(p_strSql, objConn, p_arrValues).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' One column of one WebAd row.
    ''' </summary>
    Public Function WebAd(ByVal p_strColumn As String, ByVal p_intWebAdID As Integer) As Object
        Return Scalar("SELECT " & p_strColumn & " FROM WebAd WHERE WebAdID=?", p_intWebAdID)
    End Function

    Public Sub Exec(ByVal p_strSql As String, ParamArray p_arrValues() As Object)
        Using objConn As New OdbcConnection(Utility_CONFIG.CONN_STRING)
            objConn.Open()
            Command(p_strSql, objConn, p_arrValues).ExecuteNonQuery()
        End Using
    End Sub

    Private Function Command(ByVal p_strSql As String, ByVal p_objConn As OdbcConnection, ByVal p_arrValues() As Object) As OdbcCommand
        Dim objCmd As New OdbcCommand(p_strSql, p_objConn)
        For Each objValue As Object In p_arrValues
            objCmd.Parameters.AddWithValue("?", objValue)
        Next
        Return objCmd
    End Function

    ''' <summary>
    ''' Waits for the marketplace stand-in's answer to an upload and returns the zip it took in.
    ''' </summary>
    Public Function WaitForMarketResult(ByVal p_strMarket As String) As String
        Dim strResult As String = Path.Combine(RunFolder, "ftp", p_strMarket, "result")
        For i As Integer = 1 To 80
            If Directory.GetFiles(strResult, "*.result.xml").Length > 0 Then Exit For
            Threading.Thread.Sleep(250)
        Next
        Return Directory.GetFiles(Path.Combine(RunFolder, "ftp", p_strMarket, "done"), "*.zip").Single()
    End Function

    Private ReadOnly Property LogFile As String
        Get
            Return Utility_GENERAL.GetMyDir() & "\BradeNor.log"
        End Get
    End Property

    ''' <summary>
    ''' Where the log ends now; LogSince gives what was written after it.
    ''' </summary>
    Public Function LogMark() As Long
        Return If(File.Exists(LogFile), New FileInfo(LogFile).Length, 0)
    End Function

    Public Function LogSince(ByVal p_lngMark As Long) As String
        Using objStream As New FileStream(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            objStream.Seek(p_lngMark, SeekOrigin.Begin)
            Return New StreamReader(objStream).ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Waits up to the given seconds for the text in the log after the mark.
    ''' </summary>
    Public Function WaitForLog(ByVal p_lngMark As Long, ByVal p_strText As String, ByVal p_intSeconds As Integer) As Boolean
        For i As Integer = 1 To p_intSeconds * 4
            If LogSince(p_lngMark).Contains(p_strText) Then Return True
            Threading.Thread.Sleep(250)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Waits up to 20 seconds for a file to appear, as the stand-ins write theirs within seconds.
    ''' </summary>
    Public Function WaitForFile(ByVal p_strPath As String) As Boolean
        For i As Integer = 1 To 80
            If File.Exists(p_strPath) Then Return True
            Threading.Thread.Sleep(250)
        Next
        Return File.Exists(p_strPath)
    End Function

End Module
