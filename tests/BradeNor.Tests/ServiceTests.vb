''' <summary>
''' The service, the worker's pass, the daily tasks and the control program,
''' as the service joins them.
''' </summary>
Public Class ServiceTests

    Private Class TestService
        Inherits BradeNorService

        Public Sub StartService()
            OnStart(Nothing)
        End Sub

        Public Sub StopService()
            OnStop()
        End Sub

    End Class

    Private ReadOnly m_strSleepFile As String = Utility_GENERAL.GetMyDir() & "\SLEEPING.txt"

    Private Sub SetConfig(ByVal p_strGjelder As String, ByVal p_strNavn As String, ByVal p_strVerdi As String)
        TestEnv.Exec("UPDATE WebAdConfig SET Verdi=? WHERE Gjelder=? AND Navn=?", p_strVerdi, p_strGjelder, p_strNavn)
    End Sub

    ' OnStart runs the startup tasks and the loop on the worker's thread; OnStop ends it.
    <Fact>
    Public Sub Service_StartsTheWorkerAndStopsIt()
        TestEnv.FreshDealer()
        For Each strMarket As String In {"FINN", "AUTODB", "ZETT"}
            SetConfig(strMarket, "RUN_ADS", "False")
        Next
        Dim lngMark As Long = TestEnv.LogMark()
        Dim objService As New TestService
        objService.StartService()
        Try
            Assert.True(TestEnv.WaitForLog(lngMark, "Belvevo WebAdServer version 1.7.0 started successfully - MODUS: SERVICE", 60))
            Assert.True(TestEnv.WaitForLog(lngMark, "--------WORKER - Sleep 1 minutes before next run", 60))
        Finally
            objService.StopService()
        End Try

        Assert.True(TestEnv.WaitForLog(lngMark, "Thread stopped version 1.7.0", 10))
        Assert.Contains("--------ZETT:  ZETT publish not enabled in config", TestEnv.LogSince(lngMark))
        Assert.Equal("1.7.0", TestEnv.Scalar("SELECT Verdi FROM WebAdConfig WHERE Gjelder=? AND Navn=?", "COMMON", "CURRENT_TWS_VERSION"))
        Assert.Equal("", Utility_CONFIG.CONFIG_RET_BLANK("COMMON.SLEEP_MAIN_RUN"))
    End Sub

    ' A pass stamps its run, skips a disabled and an unreachable marketplace, publishes to
    ' the third, waits for and records its results, then sleeps with the sleep file present.
    <Fact>
    Public Sub Worker_OnePassPublishesWaitsAndSleeps()
        TestEnv.FreshDealer()
        SetConfig("FINN", "RUN_ADS", "False")
        SetConfig("AUTODB", "FTP_URL_TEST", "ftp://127.0.0.1:2129/")
        If File.Exists(m_strSleepFile) Then File.Delete(m_strSleepFile)
        Dim lngMark As Long = TestEnv.LogMark()
        Dim objWorker As New Worker
        Dim thWorker As New Threading.Thread(AddressOf objWorker.DoWork)
        thWorker.Start()
        Try
            Assert.True(TestEnv.WaitForLog(lngMark, "--------WORKER: Sleep for 1 minutes waiting for result files", 120))
            Assert.False(File.Exists(m_strSleepFile))
            Assert.True(TestEnv.WaitForLog(lngMark, "--------WORKER - Sleep 1 minutes before next run", 120))
            Assert.True(TestEnv.WaitForFile(m_strSleepFile))
        Finally
            objWorker.StopWork()
        End Try

        Dim strLog As String = TestEnv.LogSince(lngMark)
        Assert.Contains("--------FINN:  FINN publish not enabled in config", strLog)
        Assert.Contains("--------AUTODB:  Error testing connection to AUTODB server-skipping AUTODB for this RUN", strLog)
        Assert.Contains("--------ZETT:  Adding run object for partner:ZETTPARTNER1", strLog)
        Assert.True(Now.Subtract(CDate(TestEnv.Scalar("SELECT TS FROM WebAdEvents WHERE SYSTEM=? AND TYPE=?", "SERVICE", "ServiceLastRun"))).TotalMinutes < 5)
        Assert.Single(Directory.GetFiles(Path.Combine(TestEnv.RunFolder, "ftp", "ZETT", "done"), "*.zip"))
        Assert.Empty(Directory.GetFiles(Path.Combine(TestEnv.RunFolder, "ftp", "AUTODB", "done")))
        Assert.IsType(Of DateTime)(TestEnv.Scalar("SELECT PublisertDato FROM WebAd WHERE WebAdID=?", 13))
        Assert.Equal(DBNull.Value, TestEnv.Scalar("SELECT PublisertDato FROM WebAd WHERE WebAdID=?", 1))
    End Sub

    ''' <summary>
    ''' Forgets the next run time that earlier calls worked out, as a new start of the service does.
    ''' </summary>
    Private Sub SetNextRun(ByVal p_strField As String, ByVal p_dtValue As DateTime)
        GetType(Utility_SERVICE).GetField(p_strField, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, p_dtValue)
    End Sub

    ' The daily tasks wait for COMMON.UPDATE_ADS_DAILY_TIME, then queue every active ad
    ' (ZETT with its pictures), delete old process files, reload the legal values and notify.
    <Fact>
    Public Sub CheckDailyTasks_RunsOnceTheDailyTimeHasCome()
        TestEnv.FreshDealer()
        Dim dtDaily As DateTime = Now.AddMinutes(1)
        SetConfig("COMMON", "UPDATE_ADS_DAILY_TIME", dtDaily.ToString("HHmm"))
        Utility_CONFIG.Refresh()
        TestEnv.Exec("UPDATE WebAd SET TilProsess=0, BilderEndret=0")
        Dim strPublish As String = Path.Combine(TestEnv.DataFolder, "WEBIntegrasjon", "ProcessZETT", "Publish")
        Directory.CreateDirectory(Path.Combine(strPublish, "old"))
        Directory.CreateDirectory(Path.Combine(strPublish, "new"))
        ' On Unix, Mono gives the earlier of a folder's change and write times as its creation time.
        Directory.SetLastWriteTime(Path.Combine(strPublish, "old"), Now.AddDays(-4))
        Dim objLegal As Xml.XmlDocument = Utility_CONFIG.LEGAL_VALUES_XML
        SetNextRun("m_dtNextDailyRun", Nothing)
        Dim lngMark As Long = TestEnv.LogMark()

        Utility_SERVICE.CheckDailyTasks()
        Assert.Equal(0L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE TilProsess=1")))
        Threading.Thread.Sleep(CInt(dtDaily.AddSeconds(1).Subtract(Now).TotalMilliseconds))
        Utility_SERVICE.CheckDailyTasks()

        Assert.Equal(CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE StoppetDato IS NULL")), CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE TilProsess=1")))
        Assert.Equal(CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE AnnonseHvor=?", "ZETT")), CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE BilderEndret=1")))
        Assert.Equal(0L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE BilderEndret=1 AND AnnonseHvor<>?", "ZETT")))
        Assert.False(Directory.Exists(Path.Combine(strPublish, "old")))
        Assert.True(Directory.Exists(Path.Combine(strPublish, "new")))
        Assert.NotSame(objLegal, Utility_CONFIG.LEGAL_VALUES_XML)
        Assert.Contains("Running daily task", TestEnv.LogSince(lngMark))
    End Sub

    ' At 23:30 the FINN statistics are fetched.
    <Fact>
    Public Sub CheckDailyTasksEndOfDay_FetchesFinnStatistics()
        TestEnv.FreshDealer()
        SetNextRun("m_dtNextEndOfDayRun", Now.AddSeconds(-1))
        Utility_SERVICE.CheckDailyTasksEndOfDay()

        Assert.IsType(Of DateTime)(TestEnv.Scalar("SELECT TS FROM WebAdEvents WHERE SYSTEM=? AND TYPE=?", "FINN", "LastStatusUpdate"))
    End Sub

    Private ReadOnly m_strControl As String = Utility_GENERAL.GetMyDir() & "\BelvevoServiceControl.exe"
    Private ReadOnly m_strStarted As String = Path.Combine(TestEnv.RunFolder, "started.txt")

    ''' <summary>
    ''' Starts the control program stand-in as the dealer's machine runs it, staying alive a minute.
    ''' </summary>
    Private Sub StartControl(ByVal p_strArgument As String)
        File.Copy(Path.Combine(Environment.GetEnvironmentVariable("BRADENOR_REPO"), "stubs", "Recorder", "bin", "Debug", "net48", "Recorder.exe"), m_strControl.Replace("\", "/"), True)
        Dim objStart As New ProcessStartInfo("mono", """" & m_strControl.Replace("\", "/") & """ " & p_strArgument) With {.UseShellExecute = False}
        objStart.EnvironmentVariables("STANDIN_LINGER_SECONDS") = "60"
        Process.Start(objStart)
        Assert.True(WaitForStart("BelvevoServiceControl.exe " & p_strArgument))
        Assert.True(ControlRuns())
    End Sub

    Private Function ControlRuns() As Boolean
        Return Process.GetProcesses().Any(Function(p) p.ProcessName.ToLower = "belvevoservicecontrol")
    End Function

    Private Function WaitForStart(ByVal p_strLine As String) As Boolean
        For i As Integer = 1 To 80
            If File.Exists(m_strStarted) AndAlso File.ReadAllLines(m_strStarted).Contains(p_strLine) Then Return True
            Threading.Thread.Sleep(250)
        Next
        Return False
    End Function

    ' A running control program is stopped, the latest is downloaded and started with the
    ' customer number.
    <Fact>
    Public Sub ControlProgram_IsStoppedReplacedAndStarted()
        TestEnv.FreshDealer()
        If File.Exists(m_strStarted) Then File.Delete(m_strStarted)
        StartControl("old")

        Utility_SERVICE.StopControlProcessIfRunning()
        Threading.Thread.Sleep(500)
        Assert.False(ControlRuns())
        File.WriteAllText(m_strControl, "old")
        Utility_SERVICE.DownloadAndStartLatestServiceControl()

        Assert.True(WaitForStart("BelvevoServiceControl.exe 4711 Test"))
        Utility_SERVICE.StopControlProcessIfRunning()
    End Sub

    ' The fallback starts the control program that is there, unless one already runs.
    <Fact>
    Public Sub StartExistingSCIfNotRunning_StartsOnlyWhenNoneRuns()
        TestEnv.FreshDealer()
        If File.Exists(m_strStarted) Then File.Delete(m_strStarted)
        StartControl("running")

        Utility_SERVICE.StartExistingSCIfNotRunning()
        Threading.Thread.Sleep(3000)
        Assert.DoesNotContain("BelvevoServiceControl.exe 4711 Test", File.ReadAllLines(m_strStarted))

        Utility_SERVICE.StopControlProcessIfRunning()
        Utility_SERVICE.StartExistingSCIfNotRunning()
        Assert.True(WaitForStart("BelvevoServiceControl.exe 4711 Test"))
        Utility_SERVICE.StopControlProcessIfRunning()
    End Sub

End Class
