Imports System.Threading
Imports System.ServiceProcess
Imports System.Timers

Public Module Utility_SERVICE
    ''' <summary>
    ''' UpdateMyselfIfNewVersion compares this value with the downloaded version, so it must stay
    ''' three dot-separated integers.
    ''' </summary>
    Public Const version As String = "1.7.0"

    ''' <summary>
    ''' Nothing (DateTime.MinValue) means no run time has been computed yet; each task method resets
    ''' its field to Nothing after running so the next call works out a fresh time.
    ''' </summary>
    Private m_dtNextDailyRun As DateTime
    Private m_dtNextEndOfDayRun As DateTime

    ''' <summary>
    ''' Matches on the process name, which has no ".exe" suffix, compared in lower case; Kill ends
    ''' each match at once without a graceful shutdown, and any failure propagates to the caller.
    ''' </summary>
    Public Sub StopControlProcessIfRunning()
        Dim processRunningArray() As System.Diagnostics.Process
        processRunningArray = System.Diagnostics.Process.GetProcesses()

        ' Gå gjennom prosesslisten og stopp den hvis den finnes
        Dim p As System.Diagnostics.Process
        For Each p In processRunningArray
            If p.ProcessName.ToLower = "belvevoservicecontrol" Then
                Utility_LOG.Log("--------Utility_SERVICE - STOP running SC application")
                p.Kill()
            End If
        Next

    End Sub


    ''' <summary>
    ''' Deletes, downloads and starts the control executable in that order. If that executable is
    ''' still running, the delete can fail on the locked file, so StopControlProcessIfRunning
    ''' belongs before this call.
    ''' </summary>
    Public Sub DownloadAndStartLatestServiceControl()

        Dim strFilePath As String

        ' Hent dir
        Dim strDir As String = Utility_GENERAL.GetMyDir()
        ' Hent filnavn
        strFilePath = strDir & "\BelvevoServiceControl.exe"

        ' Slett eksisterende filer
        If System.IO.File.Exists(strFilePath) = True Then
            Utility_LOG.Log("--------Utility_SERVICE - Delete existing SC exe file")
            My.Computer.FileSystem.DeleteFile(strFilePath)
        End If

        ' Last ned ny
        Utility_LOG.Log("--------Utility_SERVICE - Download new SC exe file")
        ' DownloadFile throws on any failure; because the old file is already gone, the folder is
        ' then left without the executable.
        My.Computer.Network.DownloadFile("http://updates.example/BradeNor/BelvevoServiceControl", strFilePath)

        Utility_LOG.Log("--------Utility_SERVICE - START SC application")
        ' Start opp igjen
        System.Diagnostics.Process.Start(strFilePath, Utility_CONFIG.KundeNr & " Test") 'Opp

    End Sub

    ''' <summary>
    ''' Uses the same name match as StopControlProcessIfRunning and starts the executable only when
    ''' no matching process exists; failures are only logged, never thrown.
    ''' </summary>
    Public Sub StartExistingSCIfNotRunning()
        Try

            ' Hent filnavn
            Dim strDir As String = Utility_GENERAL.GetMyDir()
            Dim strFilePath As String = strDir & "\BelvevoServiceControl.exe"

            Dim processRunningArray() As System.Diagnostics.Process
            processRunningArray = System.Diagnostics.Process.GetProcesses()

            Dim blnSCIsRunning As Boolean = False
            ' Sjekk om den finnes
            Dim p As System.Diagnostics.Process
            For Each p In processRunningArray
                If p.ProcessName.ToLower = "belvevoservicecontrol" Then
                    blnSCIsRunning = True
                End If
            Next


            If blnSCIsRunning = False Then
                ' Start opp
                System.Diagnostics.Process.Start(strFilePath, Utility_CONFIG.KundeNr & " Test")
            End If

        Catch ex As Exception
            Utility_LOG.Log("--------Utility_SERVICE - Could not start existing SC application", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Meant to be polled repeatedly: the first call, and the first call after a run, compute the
    ''' next run time, and a later call runs the tasks once that time has passed.
    ''' </summary>
    Public Sub CheckDailyTasks()

        Dim dtNow As New DateTime
        dtNow = DateTime.Now

        ' Burde være OK å lese bare en gang siden kan de være store filer
        If m_dtNextDailyRun = Nothing Then

            Dim strRunTime As String

            strRunTime = Utility_CONFIG.CONFIG("COMMON.UPDATE_ADS_DAILY_TIME")

            If strRunTime = "" Then
                strRunTime = "1800"
            End If

            Dim intHour As Integer
            Dim intMinute As Integer

            ' The configured value must be at least four digits in HHMM form; "0630" gives hour 6
            ' and minute 30, and a shorter or non-numeric value throws here.
            intHour = CInt(strRunTime.Substring(0, 2))
            intMinute = CInt(strRunTime.Substring(2, 2))

            Dim dtDailyRunTime As DateTime
            ' Seconds are copied from the current time, so the scheduled moment carries the
            ' seconds of the call that computed it.
            dtDailyRunTime = New DateTime(dtNow.Year, dtNow.Month, dtNow.Day, intHour, intMinute, dtNow.Second)

            ' Hvis klokkeslettet er passert så kjør for neste dag
            If dtNow > dtDailyRunTime Then
                ' Example: with "1800" and a call at 19:05:12, today's 18:00:12 has passed, so the
                ' next run is 18:00:12 tomorrow; a call at 17:00:40 schedules 18:00:40 today.
                m_dtNextDailyRun = DateAdd(DateInterval.Day, 1, dtDailyRunTime)
            Else
                m_dtNextDailyRun = dtDailyRunTime
            End If

        End If


        ' Sjekk om det er tid for å laste ned nye annonser
        If dtNow > m_dtNextDailyRun Then

            Utility_LOG.Log("--------DAILY_TASKS - Starting daily tasks. Run time is:" & Utility_GENERAL.AddZeroIfNeeded(m_dtNextDailyRun.Day) & "." & Utility_GENERAL.AddZeroIfNeeded(m_dtNextDailyRun.Month) & "." & m_dtNextDailyRun.Year & " " & m_dtNextDailyRun.Hour & "." & m_dtNextDailyRun.Minute & "." & m_dtNextDailyRun.Second)

            Utility_LOG.Log("--------DAILY_TASKS - SetAllAdsToBeProsessed")
            ' Sett alle annonser til å bli sjekket
            Utility_DATABASE.SetAllAdsToBeProsessed()

            Utility_LOG.Log("--------DAILY_TASKS - DeleteOldProcessFiles")
            ' Slett alle filer som er eldre enn tre dager
            DeleteOldProcessFiles()

            Utility_LOG.Log("--------DAILY_TASKS - DownloadAndSetLegalXML")
            ' Sjekk om AdValues-XML skal downloades
            Utility_CONFIG.DownloadAndTestLegalXML()


            Utility_NOTIFY.NOTIFYBelvevoMain(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), "Running daily task MODUS: " & Utility_CONFIG.APPLICATION_MODUS)

            ' Resetting to Nothing makes the next call compute the time again; because that call
            ' comes after today's time, it lands on tomorrow, so the tasks run once per day.
            m_dtNextDailyRun = Nothing

        Else
            Utility_LOG.Log("--------UTILITY ------Wait with daily tasks. Next run time is:" & Utility_GENERAL.AddZeroIfNeeded(m_dtNextDailyRun.Day) & "." & Utility_GENERAL.AddZeroIfNeeded(m_dtNextDailyRun.Month) & "." & m_dtNextDailyRun.Year & " " & Utility_GENERAL.AddZeroIfNeeded(m_dtNextDailyRun.Hour) & ":" & Utility_GENERAL.AddZeroIfNeeded(m_dtNextDailyRun.Minute) & ":" & Utility_GENERAL.AddZeroIfNeeded(m_dtNextDailyRun.Second))

        End If

    End Sub

    ''' <summary>
    ''' Uses the same polling scheme as CheckDailyTasks, with its own state field and a fixed 23:30
    ''' run time instead of a configured one.
    ''' </summary>
    Public Sub CheckDailyTasksEndOfDay()

        Dim dtNow As New DateTime
        dtNow = DateTime.Now


        ' Burde være OK å lese bare en gang siden kan de være store filer
        If m_dtNextEndOfDayRun = Nothing Then

            Dim strRunTime As String

            strRunTime = "2330"

            Dim intHour As Integer
            Dim intMinute As Integer

            intHour = CInt(strRunTime.Substring(0, 2))
            intMinute = CInt(strRunTime.Substring(2, 2))

            Dim dtDailyRunTime As DateTime
            dtDailyRunTime = New DateTime(dtNow.Year, dtNow.Month, dtNow.Day, intHour, intMinute, dtNow.Second)

            ' Hvis klokkeslettet er passert så kjør for neste dag
            If dtNow > dtDailyRunTime Then
                ' Example: a first call at 23:45:10 passes 23:30:10 today, so the run is set for
                ' 23:30:10 the next day; a first call at 22:00:05 schedules 23:30:05 today.
                m_dtNextEndOfDayRun = DateAdd(DateInterval.Day, 1, dtDailyRunTime)
            Else
                m_dtNextEndOfDayRun = dtDailyRunTime
            End If

        End If


        ' Sjekk om det er tid for å laste ned nye annonser
        If dtNow > m_dtNextEndOfDayRun Then

            Utility_LOG.Log("--------END_OF_DAY_TASKS - Starting End Of Day tasks. Run time is:" & Utility_GENERAL.AddZeroIfNeeded(m_dtNextEndOfDayRun.Day) & "." & Utility_GENERAL.AddZeroIfNeeded(m_dtNextEndOfDayRun.Month) & "." & m_dtNextEndOfDayRun.Year & " " & m_dtNextEndOfDayRun.Hour & "." & m_dtNextEndOfDayRun.Minute & "." & m_dtNextEndOfDayRun.Second)


            ' ElementAt(0) needs at least one entry in the partner-id collection; the status XML
            ' files are fetched and processed only when that first key is non-empty.
            If (Utility_CONFIG.FINN_DISTINCT_PARTNERIDS.ElementAt(0).Key <> "") Then
                'Sjekk på annonser som enten er slettet eller lagt til betaling
                Utility_LOG.Log("--------END_OF_DAY_TASKS - DownloadStatusXMLFiles")
                Utility_ADS_FINN.DownloadStatusXMLFiles()
                Utility_LOG.Log("--------END_OF_DAY_TASKS - ProcessStatusXMLFiles")
                Utility_ADS_FINN.ProcessStatusXMLFiles()
            End If


            Utility_NOTIFY.NOTIFYBelvevoMain(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), "Running daily end of day task MODUS: " & Utility_CONFIG.APPLICATION_MODUS)

            m_dtNextEndOfDayRun = Nothing

        Else
            Utility_LOG.Log("--------UTILITY ------Wait with end of day tasks. Next run time is:" & Utility_GENERAL.AddZeroIfNeeded(m_dtNextEndOfDayRun.Day) & "." & Utility_GENERAL.AddZeroIfNeeded(m_dtNextEndOfDayRun.Month) & "." & m_dtNextEndOfDayRun.Year & " " & Utility_GENERAL.AddZeroIfNeeded(m_dtNextEndOfDayRun.Hour) & ":" & Utility_GENERAL.AddZeroIfNeeded(m_dtNextEndOfDayRun.Minute) & ":" & Utility_GENERAL.AddZeroIfNeeded(m_dtNextEndOfDayRun.Second))

        End If

    End Sub

    ''' <summary>
    ''' Runs the age-based cleanup on the Publish and Result folders of three process areas under
    ''' UNC_PATH, six directories in all.
    ''' </summary>
    Private Sub DeleteOldProcessFiles()
        ' Slett Finn filer
        Dim strProcessFinnPublishDir As String = Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\ProcessFINN\Publish"
        Dim strProcessFinnResultDir As String = Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\ProcessFINN\Result"

        ' Slett Autodb filer
        Dim strProcessAutodbPublishDir As String = Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\ProcessAUTODB\Publish"
        Dim strProcessAutodbResultDir As String = Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\ProcessAUTODB\Result"

        ' Slett Zett filer
        Dim strProcessZettPublishDir As String = Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\ProcessZETT\Publish"
        Dim strProcessZettResultDir As String = Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\ProcessZETT\Result"
        ' Slett Finn filer
        ClearDirectory(strProcessFinnPublishDir)
        ClearDirectory(strProcessFinnResultDir)

        ' Slett Autodb filer
        ClearDirectory(strProcessAutodbPublishDir)
        ClearDirectory(strProcessAutodbResultDir)

        ' Slett Zett filer
        ClearDirectory(strProcessZettPublishDir)
        ClearDirectory(strProcessZettResultDir)

    End Sub

    ''' <summary>
    ''' A null, empty or missing path is skipped quietly. Only direct children are checked, each by
    ''' its own creation time, and a subdirectory that qualifies is deleted with everything inside
    ''' it.
    ''' </summary>
    Private Sub ClearDirectory(ByVal p_path As String)

        ' Sjekk om katalogen finnes
        If String.IsNullOrEmpty(p_path) Then Exit Sub
        If Not System.IO.Directory.Exists(p_path) Then Exit Sub

        ' HIndre dirs
        Dim arrStrDirs As Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetDirectories(p_path)
        For Each fil As String In arrStrDirs
            Dim fiFil As New System.IO.DirectoryInfo(fil)
            Dim spanAge As TimeSpan = Now.Subtract(fiFil.CreationTime)
            ' Slett hvis filen er over 3 dager gammel
            If spanAge.TotalDays > 3 Then
                System.IO.Directory.Delete(fil, True)
            End If
        Next

        Dim arrStrFiles As Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(p_path)
        For Each fil As String In arrStrFiles
            Dim fiFil As New System.IO.FileInfo(fil)
            Dim spanAge As TimeSpan = Now.Subtract(fiFil.CreationTime)
            ' Slett hvis filen er over 3 dager gammel
            If spanAge.TotalDays > 3 Then
                System.IO.File.Delete(fil)
            End If
        Next

    End Sub
End Module
