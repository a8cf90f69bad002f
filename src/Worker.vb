' Runs the service's whole life on one thread. DoWork handles startup: configuration and
' connection setup, a single-instance check, a database schema update, a config refresh,
' self-update, FINN status files, the control-process refresh, daily tasks and a startup
' notification. It then enters RunEternalLoop. Each loop pass refreshes config, records the run
' time, tests the FINN, ZETT and AUTODB servers, builds one RUN per enabled and reachable
' destination and partner, runs all uploads, waits once for result files, processes them and then
' sleeps. StopWork sets the stop flag read at the top of each pass and aborts the thread if it has
' not ended within 100 ms. An exception escaping the loop is reported, and the loop is restarted
' after an hour.
Imports System.Data.Odbc
Imports System.Threading


Public Class Worker

    Dim m_thMain As Thread
    Dim m_bMustStop As Boolean = False
    ''' <summary>
    ''' Seeded from the current millisecond, so the seed is 0 to 999; it is used only to give the
    ''' worker thread a random name.
    ''' </summary>
    Dim m_rndGen As New Random(Now.Millisecond)

    Sub New()

    End Sub

    Sub DoWork()

        Try

            ' Stored so StopWork can wait for this thread and abort it.
            m_thMain = Thread.CurrentThread
            Dim i_int As Integer = m_rndGen.Next
            m_thMain.Name = "Thread" & i_int.ToString

            '---------------------------------------------------------------------------------------------------------------
            '----DO VERY BASIC STARTUP INIT TASKS----------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------------------------------
            Utility_CONFIG.SetUNCPathAndConnString()
            ' Together with the call above, this runs before the first log line and before the
            ' schema update and config refresh, which come later in this method.
            Utility_CONFIG.SetCompanyName(Nothing)

            '----LOG STARTUP TO FILE/SCREEN----------------------------------------------------------------------------------
            Utility_LOG.Log("", Nothing)
            Utility_LOG.Log("", Nothing)
            Utility_LOG.Log("--------Service is starting....", Nothing)

            '----CHECK IF ALLREADY RUNNING AS SERVICE OR APPLICATION----------------------------------------------------------------------

            If DECIDE_Form_Service.IsAppRunningAsService() = False Then

                'ONLY ALLOW ONE instance of the TWS Application
                Dim objProcesslist() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
                Dim objProcess As System.Diagnostics.Process
                ' The check runs only when no service named BradeNor is installed. It counts
                ' processes whose lowercased name is bradenor, and a count of 2 or more makes this
                ' process exit with code 0; when this process is itself named BradeNor, one other
                ' running copy gives a count of 2.
                Dim i_intCount As Integer = 0
                For Each objProcess In objProcesslist
                    If objProcess.ProcessName.ToLower = "bradenor" Then
                        i_intCount += 1
                    End If
                Next
                If i_intCount > 1 Then
                    Utility_LOG.Log("--------APPLICATION ALLREADY RUNNING - EXITING!!!!!....", Nothing)
                    ' Environment.Exit ends the whole process at once, so none of the later
                    ' startup steps run, including the schema update.
                    System.Environment.Exit(0)
                End If

            End If

            '----CHECK IF DATABASE FILE ARE UPDATED---------------------------------------------------------------------------------------
            Utility_DATABASE_UPDATE.UpdateDBSchema()

            '----REFRESH THE ENTIRE UTILITY_CONFIG WHICH START OFF ALL CONFIG _________________________________________________________
            Utility_CONFIG.Refresh()

            '----DOWNLOAD LEGALXML- and test, if fail fallback on local _____________________________________________________________
            Utility_CONFIG.DownloadAndTestLegalXML()

            '----LOG STARTUP----------------------------------------------------------------------------------
            Utility_LOG.Log("", Nothing)
            Utility_LOG.Log("------------------------------------------------------------------------------------------------------------------------", Nothing)
            ' The version logged here comes from Utility_SERVICE.version, the same value compared
            ' with the stored CURRENT_TWS_VERSION just below.
            Utility_LOG.Log(" Belvevo WebAdServer version " & Utility_SERVICE.version & " started successfully - MODUS: " & Utility_CONFIG.APPLICATION_MODUS, Nothing)
            Utility_LOG.Log("------------------------------------------------------------------------------------------------------------------------", Nothing)
            Utility_LOG.Log("", Nothing)



            '------------------------------------------------------------------------------------------------------------------------------------------------------------
            '---------------------------------------------------------------------------------------------------------------
            '----START WORKING WITH THE SERVICE - MAIN WORK TASKS----------------------------------------------------------------------
            '---------------------------------------------------------------------------------------------------------------
            '------------------------------------------------------------------------------------------------------------------------------------------------------------
            Utility_LOG.Log("--------WORKER - DO STARTUP TASKS", Nothing)

            Utility_LOG.Log("--------WORKER - UpdateServiceVersionInConfigDB", Nothing)
            ' Writes only when the stored value differs. The literal in the SQL must match
            ' Utility_SERVICE.version.
            If Utility_CONFIG.CONFIG("COMMON.CURRENT_TWS_VERSION") <> Utility_SERVICE.version Then
                Utility_DATABASE.RunNCSql("UPDATE WebAdConfig SET Verdi='1.7.0' WHERE Gjelder='COMMON' and Navn='CURRENT_TWS_VERSION'")
            End If

            Utility_LOG.Log("--------WORKER - UpdateServiceIfNewVersion", Nothing)
            ' Called once here at startup and again from the loop on every 351st pass.
            Utility_UPDATER.UpdateMyselfIfNewVersion()

            Utility_LOG.Log("--------WORKER - DownloadStatusXML", Nothing)
            ' Status files are fetched and processed only when the first entry of
            ' FINN_DISTINCT_PARTNERIDS has a non-empty key; this runs whether or not FINN.RUN_ADS
            ' is enabled.
            If Utility_CONFIG.FINN_DISTINCT_PARTNERIDS.ElementAt(0).Key = "" Then
                'DO NOT DOWNLOAD AND PROCESS STATUS FILE
            Else
                Utility_ADS_FINN.DownloadStatusXMLFiles()
                Utility_ADS_FINN.ProcessStatusXMLFiles()
            End If

            'Latest addition.. this is really not UTILITY though!
            Utility_LOG.Log("--------WORKER - Controller section", Nothing)

            '----ADDED JUNE 2010----CHECK FOR NEW VERSION OF CONTROL SERVICE----------------------------------
            Try
                ' Any exception from stopping or replacing the control process is reported twice,
                ' once as a main notice and once as error detail. The existing control process is
                ' then started if it is not running, so startup continues.
                Utility_SERVICE.StopControlProcessIfRunning()
                Utility_SERVICE.DownloadAndStartLatestServiceControl()
            Catch ex As Exception
                Utility_NOTIFY.NOTIFYBelvevoMain(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "Exception med control applikasjon - sjekk error detail")
                Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "Exception med control applikasjon " & ex.Message)
                Utility_SERVICE.StartExistingSCIfNotRunning()
            End Try
            '----END ADDED----------------------------------------------------------------------------------------

            Utility_SERVICE.CheckDailyTasks()
            ' Both daily checks run here once at startup and again after every loop pass.
            Utility_SERVICE.CheckDailyTasksEndOfDay()

            '----DO - Send startup message to Belvevo-NOTIFYBelvevo----------------------------------------------------------------------------------
            Utility_LOG.Log("--------WORKER - Send startup info to Belvevo-NOTIFYBelvevo", Nothing)
            ' The name passed is that of the current method, DoWork, as with the other
            ' notifications in this method.
            Utility_NOTIFY.NOTIFYBelvevoMain(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "Service started MODUS: " & Utility_CONFIG.APPLICATION_MODUS)

            Utility_LOG.Log("--------WORKER - RunEternalLoop", Nothing)

            'MAIN WORKER METHOD, RUNS UNTIL STOPPWORK METHOD APPLIES
            RunEternalLoop()


        Catch ex As Threading.ThreadAbortException
            ' Reached when StopWork aborts this thread; the runtime rethrows ThreadAbortException
            ' after this handler, so the thread still ends.
            Utility_LOG.Log("--------UTILITY - Thread stopped version " & Utility_SERVICE.version, Nothing)

        Catch ex As Exception

            Utility_LOG.Log("----MAJOR EXCEPTION IN DOWORK " & ex.Message, ex)
            Utility_LOG.Log("----SLEEP ONE HOUR THEN CALL RUNETERNALLOOP AGAIN", Nothing)

            ' The error is appended to ERROR_IN_WORKER.txt in the program directory, so the file
            ' grows with each failure that reaches this handler rather than being replaced.
            My.Computer.FileSystem.WriteAllText(Utility_GENERAL.GetMyDir() & "\ERROR_IN_WORKER.txt", "Exception i DoWork" & ex.ToString & vbCrLf & vbCrLf, True)
            Utility_NOTIFY.NOTIFYBelvevoEmail(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "Generell Exception fanget, sover i en time og kaller saa RunEternalLoop() igjen. " & Environment.NewLine & "====MESSAGE=========================================================================================" & Environment.NewLine & ex.Message & Environment.NewLine & "====STACKTRACE======================================================================================" & Environment.NewLine & ex.StackTrace)
            Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "General Exception caught, sleep for 1 hour then relaunch LOOP: " & ex.Message)
            ' Every later failure is logged and sleeps one hour again, so no exception leaves
            ' DoWork and ends the service process.
            Do
                Utility_GENERAL.SleepMinutes(60)
                Try
                    ' Runs before every restart of the loop, including after a repeated failure.
                    Utility_DATABASE.SetAllAdsToBeProsessed()
                    RunEternalLoop()
                    ' Exit Do is reached only if RunEternalLoop returns normally, which happens
                    ' once m_bMustStop is True at the top of a pass.
                    Exit Do
                Catch exAgain As Exception When Not TypeOf exAgain Is Threading.ThreadAbortException
                    Utility_LOG.Log("----MAJOR EXCEPTION IN DOWORK " & exAgain.Message, exAgain)
                    Utility_LOG.Log("----SLEEP ONE HOUR THEN CALL RUNETERNALLOOP AGAIN", Nothing)
                End Try
            Loop


        End Try

    End Sub

    Private Sub RunEternalLoop()
        ' Pass counter for the periodic self-update check; it is local, so it starts again at 0
        ' whenever the loop is re-entered after an exception.
        Dim i_int As Integer = 0


        '------------------------------------------------------------------------------------------------------------------------------------------------------------
        '---------------------------------------------------------------------------------------------------------------
        '----REENTERING THE ETERNALWORK FROM ENDOFLOOP BECAUSE OF EXCEPTION.----------------------------------------------------------------------
        '---------------------------------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------

        While m_bMustStop = False

            '----REFRESH LOG PLACEHOLDER FOR FILE----------------------------------------------------------------------------------
            Utility_LOG.Log("", Nothing)
            Utility_LOG.Log("########################################################################################################################", Nothing)
            Utility_LOG.Log("", Nothing)

            '----REFRESH THE ENTIRE CONFIG _________________________________________________________------------------------------------------------------------
            Utility_LOG.Log("--------WORKER - CONFIG Refresh", Nothing)
            Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)
            ' Config is refreshed at the start of every pass, before any config value below is
            ' read in this pass.
            Utility_CONFIG.Refresh()

            '----UPDATE DB WITH CURRENT RUNTIME WHICH IS MAIN IDENTIFIER-----------------------------------------------------------------------------------
            Dim i_dtmStartRun As DateTime = DateTime.Now
            ' The start time of this pass is written to the database before any server test runs
            ' or any RUN is created.
            Utility_DATABASE.UpdateDBRunTime(i_dtmStartRun)

            '----TEST IF WE HAVE ACCESS TO WEBSERVERS - FINN/AUTODB/ZETT----------------------------------------------------------------------------
            Dim FagTjener_Finn_TestOK As Boolean
            ' All three servers are tested on every pass, even for destinations whose RUN_ADS
            ' setting is not True.
            FagTjener_Finn_TestOK = Utility_GENERAL.CheckFINNServers()
            Dim FagTjener_Zett_TestOK As Boolean
            FagTjener_Zett_TestOK = Utility_GENERAL.CheckZETTServers()
            Dim FagTjener_AutoDb_TestOK As Boolean
            FagTjener_AutoDb_TestOK = Utility_GENERAL.CheckAUTODBServers()


            '----CREATE LIST OF AD PROCESSOR CLASSES AND CORRESPONDING PARTNER ID TO RUN----------------------------------------------------------------------
            Dim l_listADRUNS As New List(Of BradeNor.RUN)


            ' The setting is compared as a string with True; FINN is skipped for this pass on any
            ' other value or when its server test failed, and the same pattern repeats for AUTODB
            ' and ZETT.
            If Utility_CONFIG.CONFIG("FINN.RUN_ADS") = "True" Then

                '---if FINN checks OK on firstrun then continue
                If FagTjener_Finn_TestOK Then

                    For Each i_kvpPartner As KeyValuePair(Of String, List(Of String)) In Utility_CONFIG.FINN_DISTINCT_PARTNERIDS

                        Utility_LOG.Log("--------FINN:  Adding run object for partner:" & i_kvpPartner.Key, Nothing)

                        ' One RUN per partner key, carrying that key's list of partner numbers.
                        Dim o_objRun As New RUN(i_kvpPartner.Key, i_kvpPartner.Value, "FINN")

                        l_listADRUNS.Add(o_objRun)

                    Next

                Else

                    Utility_LOG.Log("", Nothing)
                    Utility_LOG.Log("--------FINN:  Error testing connection to FINN server-skipping FINN for this RUN", Nothing)

                End If

            Else

                Utility_LOG.Log("", Nothing)
                Utility_LOG.Log("--------FINN:  FINN publish not enabled in config", Nothing)

            End If


            If Utility_CONFIG.CONFIG("AUTODB.RUN_ADS") = "True" Then

                '---if AUTODB checks OK on firstrun then continue
                If FagTjener_AutoDb_TestOK Then

                    For Each i_kvpPartner As KeyValuePair(Of String, List(Of String)) In Utility_CONFIG.AUTODB_DISTINCT_PARTNERIDS

                        Utility_LOG.Log("--------AUTODB:  Adding run object for partner:" & i_kvpPartner.Key, Nothing)

                        Dim o_objRun As New RUN(i_kvpPartner.Key, i_kvpPartner.Value, "AUTODB")
                        l_listADRUNS.Add(o_objRun)

                    Next

                Else

                    Utility_LOG.Log("", Nothing)
                    Utility_LOG.Log("--------AUTODB:  Error testing connection to AUTODB server-skipping AUTODB for this RUN", Nothing)

                End If

            Else

                Utility_LOG.Log("", Nothing)
                Utility_LOG.Log("--------AUTODB:  AUTODB publish not enabled in config", Nothing)

            End If

            If Utility_CONFIG.CONFIG("ZETT.RUN_ADS") = "True" Then

                '---if ZETT checks OK on firstrun then continue
                If FagTjener_Zett_TestOK Then

                    For Each i_kvpPartner As KeyValuePair(Of String, List(Of String)) In Utility_CONFIG.ZETT_DISTINCT_PARTNERIDS

                        Utility_LOG.Log("--------ZETT:  Adding run object for partner:" & i_kvpPartner.Key, Nothing)

                        Dim o_objRun As New RUN(i_kvpPartner.Key, i_kvpPartner.Value, "ZETT")
                        l_listADRUNS.Add(o_objRun)

                    Next

                Else

                    Utility_LOG.Log("", Nothing)
                    Utility_LOG.Log("--------ZETT:  Error testing connection to ZETT server-skipping ZETT for this RUN", Nothing)

                End If

            Else

                Utility_LOG.Log("", Nothing)
                Utility_LOG.Log("--------ZETT:  ZETT publish not enabled in config", Nothing)

            End If

            '----RUN THROUGH CLASSES TO CREATE FILES AND UPLOAD FILES---------------------------------------------------------------------------------------
            '--------DO RunAdsAndUploadFiles-------------------------------------------------------------------------------------------------------------------

            Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)

            'compose OK
            If l_listADRUNS.Count > 0 Then

                Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)


                'RUN ADS AND UPLOAD
                For Each o_objRun As RUN In l_listADRUNS
                    ' All RUNs create and upload before any result is processed, so one wait below
                    ' covers every partner; an exception here leaves the loop, skipping the
                    ' remaining RUNs and the result phase of this pass.
                    o_objRun.CreateAndUploadFilesForPartner()
                    Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)
                Next

                'CHECK IF FILES ARE UPLOADED, IS SO SLEEEPTIME IS SET
                Dim i_intSleepTime As Integer = 0
                ' Checked only after every RUN has finished its upload phase.
                For Each o_objRun As RUN In l_listADRUNS
                    If o_objRun.bFilesCreated = True Then
                        ' The wait is the configured value if at least one RUN created files,
                        ' otherwise 0; for example, with SLEEP_WAIT_RESULT 15 and only one ZETT
                        ' partner creating files, the worker sleeps 15 minutes once, not once per
                        ' RUN.
                        i_intSleepTime = CInt(Utility_CONFIG.CONFIG("COMMON.SLEEP_WAIT_RESULT"))
                    End If
                Next

                Utility_LOG.Log("--------WORKER: Sleep for " & i_intSleepTime & " minutes waiting for result files", Nothing)
                Utility_GENERAL.SleepMinutes(i_intSleepTime)

                Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)

                'PROCESS RESULT FILES
                For Each o_objRun As RUN In l_listADRUNS
                    ' RUNs that created no files are only logged; ProsessResultFilesForPartner
                    ' also checks the flag itself.
                    If (o_objRun.bFilesCreated = True) Then
                        o_objRun.ProsessResultFilesForPartner()
                        Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)
                    Else
                        Utility_LOG.Log("--------WORKER: Result - No files created/uploaded for " & o_objRun.strWhere & "->" & o_objRun.strPartnerIdForThisRun, Nothing)
                    End If
                Next

            Else
                ' With no RUN, the result wait is skipped entirely and the pass goes straight to
                ' the counter and the daily checks.
                Utility_LOG.Log("--------WORKER: No ads processed", Nothing)
            End If

            Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)

            ' Trace: i_int starts at 0 and rises by one per pass, reaching 350 after 350 passes,
            ' so the self-update runs on pass 351 and then every 351 passes after the reset.
            If i_int = 350 Then

                Utility_LOG.Log("--------WORKER - Running 20 LOOP tasks", Nothing)

                '----CHECK IF NEW VERSION OF SERVICE IN XML----------------------------------------------------------------------------------
                Utility_LOG.Log("--------WORKER - Sjekker om ny versjon av service er tilgjengelig", Nothing)
                Utility_UPDATER.UpdateMyselfIfNewVersion()

                i_int = 0

                '----FINISHED ALL LOOP TASKS----------------------------------------------------------------------------------------------------------
                Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)

            Else

                i_int = i_int + 1

            End If

            Utility_SERVICE.CheckDailyTasks()
            Utility_SERVICE.CheckDailyTasksEndOfDay()

            Utility_LOG.Log("------------------------------------------------------------------------------------------------------", Nothing)
            Utility_LOG.Log("--------WORKER - Sleep " & Utility_CONFIG.CONFIG("COMMON.SLEEP_MAIN_RUN") & " minutes before next run", Nothing)

            ' The sleep file exists on disk only between these two calls, which bracket the main
            ' wait between passes.
            Utility_GENERAL.CreateSleepFile()
            ' SLEEP_MAIN_RUN is read twice in this pass, for the log line and here, both times
            ' from the config refreshed at the start of the pass. The stop flag is not checked
            ' during this wait, so StopWork ends a sleeping worker through Abort.
            Utility_GENERAL.SleepMinutes(CInt(Utility_CONFIG.CONFIG("COMMON.SLEEP_MAIN_RUN")))
            Utility_GENERAL.DeleteSleepFile()

        End While

    End Sub

    Sub StopWork()
        ' The flag is read only at the top of each loop pass, so a worker that is busy with a pass
        ' or sleeping usually does not end within the 100 ms Join; Abort then raises
        ' ThreadAbortException in DoWork.
        m_bMustStop = True
        If m_thMain IsNot Nothing Then
            If Not m_thMain.Join(100) Then
                m_thMain.Abort()
            End If
        End If

        ' Runs even when m_thMain is Nothing, that is, when DoWork never started.
        Utility_CONFIG.ConfigDispose()
    End Sub

End Class
