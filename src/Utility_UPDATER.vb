Imports System.ServiceProcess
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Threading
Public Module Utility_UPDATER

    ''' <summary>
    ''' Fetches the published version pair, reads the installed TB version from the database, and
    ''' starts the updater only when the new version is higher and the installed TB version meets
    ''' the requirement.
    ''' </summary>
    Public Sub UpdateMyselfIfNewVersion()

        Dim strExistingVersionNumber As String = version
        Dim strNewVersionNumber As String = ""
        Dim strNewReqTBVersion As String = ""
        Dim blnIsUpdateRequired As Boolean
        Dim blnIsTBLevelOk As Boolean
        Dim strCurrentTBVersion As String

        ' Les inn den nyeste versjonen
        GetNewVersions(strNewVersionNumber, strNewReqTBVersion)

        ' Opens a database connection each time it runs, even when the version check will find no
        ' update is needed.
        strCurrentTBVersion = GetCurrentTBVersionNumber()

        blnIsUpdateRequired = IsUpdateRequired(strExistingVersionNumber, strNewVersionNumber)
        blnIsTBLevelOk = IsTBLevelOk(strNewReqTBVersion, strCurrentTBVersion)

        If blnIsUpdateRequired Then
            If blnIsTBLevelOk Then
                Utility_LOG.Log("--------UTILITY - Update is required and TB level is ok. Exsisting version: " & strExistingVersionNumber & " New version: " & strNewVersionNumber)
                ' Last inn WebAdUpdate fil
                If DownloadUpdateApp() Then
                    ' Last inn NEWBradeNor fil
                    If DownloadNewVersion() Then
                        ' Start UpdateApp og avslutt denne appen
                        Utility_LOG.Log("--------UTILITY - Sleep for 5 seconds and then start WebAdUpdate.exe")
                        ' Waits five seconds after the downloads before the updater is started.
                        Thread.Sleep(5000)

                        Dim strUpdateAppPath As String = Utility_GENERAL.GetMyDir & "\WebAdUpdate.exe"
                        ' The updater gets four space-separated arguments: the literal
                        ' TB_LEVEL_OK, COMPANY_NAME, the current version and the new version; a
                        ' COMPANY_NAME containing spaces spreads over several arguments.
                        System.Diagnostics.Process.Start(strUpdateAppPath, "TB_LEVEL_OK " + Utility_CONFIG.COMPANY_NAME + " " + strExistingVersionNumber + " " + strNewVersionNumber)

                        ' Vent i 10 sekunder slik at denne tjenesten kan stoppes automatisk
                        Thread.Sleep(10000)
                    End If
                End If

            Else
                Utility_LOG.Log("--------UTILITY - Update is required but TB level is NOT ok. Exsisting version TWS: " & strExistingVersionNumber & " New version TWS: " & strNewVersionNumber)
                Utility_LOG.Log("--------UTILITY - TB VERSIONS -  Exsisting version TB: " & strCurrentTBVersion & " Required TB version for new TWS: " & strNewReqTBVersion)
            End If
        Else
            Utility_LOG.Log("--------UTILITY ---------Update is NOT required")
        End If

    End Sub

    ''' <summary>
    ''' Builds "Major.Minor.Rev" from the Lisens table. If several rows come back, the last one read
    ''' wins; with no rows all three parts stay empty.
    ''' </summary>
    Private Function GetCurrentTBVersionNumber() As String

        Dim Major As String = ""
        Dim Minor As String = ""
        Dim Rev As String = ""
        Dim strVersionNumber As String = ""

        Dim oCon As System.Data.Odbc.OdbcConnection
        oCon = New System.Data.Odbc.OdbcConnection(Utility_CONFIG.CONN_STRING)
        oCon.Open()

        Dim strSQL As String
        Dim oCmd As System.Data.Odbc.OdbcCommand
        Dim reader As System.Data.Odbc.OdbcDataReader

        strSQL = "SELECT * FROM Lisens"
        oCmd = New System.Data.Odbc.OdbcCommand(strSQL, oCon)

        ' Load the reader
        reader = oCmd.ExecuteReader()
        While reader.Read
            Major = reader("Major")
            Minor = reader("Minor")
            Rev = reader("Rev")
        End While
        reader.Close()
        reader = Nothing
        oCmd = Nothing
        oCon.Close()
        oCon = Nothing
        strVersionNumber = Major & "." & Minor & "." & Rev

        Return strVersionNumber
    End Function


    ''' <summary>
    ''' Returns True only when the new version is strictly higher, comparing major, then minor, then
    ''' revision. Both strings need at least three numeric parts, and any extra parts are ignored.
    ''' </summary>
    Private Function IsUpdateRequired(ByVal strExistingVersionNumber As String, ByVal strNewVersionNumber As String) As Boolean
        Dim blnIsUpdateRequired As Boolean = False

        Dim arrExistingStrVersionNumber(), arrNewStrVersionNumber() As String

        arrExistingStrVersionNumber = strExistingVersionNumber.Split(".")
        arrNewStrVersionNumber = strNewVersionNumber.Split(".")
        Dim intExistingMajor, intExistingMinor, intExistingRev, intNewMajor, intNewMinor, intNewRev As Integer

        intExistingMajor = CInt(arrExistingStrVersionNumber(0))
        intExistingMinor = CInt(arrExistingStrVersionNumber(1))
        intExistingRev = CInt(arrExistingStrVersionNumber(2))

        intNewMajor = CInt(arrNewStrVersionNumber(0))
        intNewMinor = CInt(arrNewStrVersionNumber(1))
        intNewRev = CInt(arrNewStrVersionNumber(2))

        ' Example: existing "1.7.0" and new "1.7.2" match on major and minor, and revision 2 > 0
        ' gives True; new "1.6.9" has a lower minor, reaches no branch, and stays False.
        If intNewMajor > intExistingMajor Then
            blnIsUpdateRequired = True
        ElseIf intNewMajor = intExistingMajor Then
            If intNewMinor > intExistingMinor Then
                blnIsUpdateRequired = True
            ElseIf intNewMinor = intExistingMinor Then
                If intNewRev > intExistingRev Then
                    blnIsUpdateRequired = True
                ElseIf intNewRev = intExistingRev Then
                    blnIsUpdateRequired = False
                End If
            End If
        End If

        Return blnIsUpdateRequired

    End Function

    ''' <summary>
    ''' Returns True when the installed TB version is equal to or higher than the required one,
    ''' compared part by part with the same three-part rule as IsUpdateRequired.
    ''' </summary>
    Private Function IsTBLevelOk(ByVal strNewReqTBVersion As String, ByVal strExistingTBVersion As String) As Boolean
        Dim blnIsTBLevelOk As Boolean = False

        Dim arrExistingTBVersionNumber(), arrNewReqTBVersionNumber() As String

        arrExistingTBVersionNumber = strExistingTBVersion.Split(".")
        arrNewReqTBVersionNumber = strNewReqTBVersion.Split(".")
        Dim intExistingMajor, intExistingMinor, intExistingRev, intNewReqMajor, intNewReqMinor, intNewReqRev As Integer

        intExistingMajor = CInt(arrExistingTBVersionNumber(0))
        intExistingMinor = CInt(arrExistingTBVersionNumber(1))
        intExistingRev = CInt(arrExistingTBVersionNumber(2))

        intNewReqMajor = CInt(arrNewReqTBVersionNumber(0))
        intNewReqMinor = CInt(arrNewReqTBVersionNumber(1))
        intNewReqRev = CInt(arrNewReqTBVersionNumber(2))

        ' Example: required "2.3.0" against installed "2.4.1" has equal majors and required minor
        ' 3 < 4, so the level is OK; required "3.0.0" against "2.9.9" fails on the major.
        If intNewReqMajor > intExistingMajor Then
            blnIsTBLevelOk = False

        ElseIf intNewReqMajor < intExistingMajor Then
            blnIsTBLevelOk = True

        ElseIf intNewReqMajor = intExistingMajor Then
            If intNewReqMinor > intExistingMinor Then
                blnIsTBLevelOk = False

            ElseIf intNewReqMinor < intExistingMinor Then
                blnIsTBLevelOk = True

            ElseIf intNewReqMinor = intExistingMinor Then
                If intNewReqRev > intExistingRev Then
                    blnIsTBLevelOk = False

                ElseIf intNewReqRev < intExistingRev Then
                    blnIsTBLevelOk = True

                ElseIf intNewReqRev = intExistingRev Then
                    blnIsTBLevelOk = True

                End If
            End If
        End If

        Return blnIsTBLevelOk

    End Function


    ''' <summary>
    ''' Returns True only when the updater file exists after the download; failures are logged and
    ''' reported through a notification instead of thrown.
    ''' </summary>
    Private Function DownloadUpdateApp() As Boolean
        Dim blnSuccessful As Boolean = False

        ' Slett nåværende installasjonsfil
        Dim strUpdateAppPath As String = Utility_GENERAL.GetMyDir() & "\WebAdUpdate.exe"

        Try
            ' Deleting first means the File.Exists check after the download reflects this
            ' download, not a copy left over from an earlier run.
            If File.Exists(strUpdateAppPath) = True Then
                My.Computer.FileSystem.DeleteFile(strUpdateAppPath)
            End If

            ' Laster ned ny installasjonsfil
            My.Computer.Network.DownloadFile("http://updates.example/BradeNor/WebAdUpdate", strUpdateAppPath)

            If File.Exists(strUpdateAppPath) = True Then
                blnSuccessful = True
                Return blnSuccessful
            Else
                blnSuccessful = False
                Utility_LOG.Log("AUTOUPDATE_ERROR - DownloadUpdateApp-WebAdUpdate.exe ble ikke lastet ned ok")
                Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), "WebAdUpdate.exe ble ikke lastet ned ok")
                Return blnSuccessful
            End If

        Catch ex As Exception
            blnSuccessful = False
            Utility_LOG.Log("Exception in DownloadUpdateApp", ex)
            Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), "Exception fanget " & ex.Message)
            Return blnSuccessful
        End Try

        Return blnSuccessful

    End Function

    ''' <summary>
    ''' Uses the same delete, download and check pattern as DownloadUpdateApp, and saves the new
    ''' program under a separate name next to the running one.
    ''' </summary>
    Private Function DownloadNewVersion() As Boolean
        Dim blnSuccessful As Boolean = False

        ' Slett nåværende installasjonsfil
        Dim strNewAppPath As String = Utility_GENERAL.GetMyDir() & "\NEWBradeNor.exe"

        Try
            If File.Exists(strNewAppPath) = True Then
                My.Computer.FileSystem.DeleteFile(strNewAppPath)
            End If

            ' Laster ned ny installasjonsfil
            My.Computer.Network.DownloadFile("http://updates.example/BradeNor/BradeNor", strNewAppPath)

            If File.Exists(strNewAppPath) = True Then
                blnSuccessful = True
                Return blnSuccessful
            Else
                blnSuccessful = False
                Utility_LOG.Log("AUTOUPDATE_ERROR - DownloadNewVersion-BradeNor ble ikke lastet ned ok")
                Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), "BradeNor fil ble ikke lastet ned ok")
                Return blnSuccessful
            End If

        Catch ex As Exception
            blnSuccessful = False
            Utility_LOG.Log("Exception in DownloadUpdateApp", ex)
            Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), "Exception fanget " & ex.Message)
            Return blnSuccessful
        End Try

        Return blnSuccessful

    End Function

    ''' <summary>
    ''' Returns two values through the ByRef parameters: the first line of the version file is the
    ''' program version, the second the TB version it requires.
    ''' </summary>
    Private Sub GetNewVersions(ByRef p_strNewVersion As String, ByRef p_strNewReqTBVersion As String)

        ' Hent nyeste versjonsnummer fra Nettsiden
        Dim strURL As String = "http://updates.example/BradeNor/VERSIONS.txt"
        Dim oRequest As WebRequest
        oRequest = WebRequest.Create(strURL)

        ' The request sends the current process's default credentials.
        oRequest.Credentials = CredentialCache.DefaultCredentials

        Dim oResponse As HttpWebResponse
        oResponse = oRequest.GetResponse()

        Dim responseStream As System.IO.Stream
        responseStream = oResponse.GetResponseStream()

        Dim responseStreamReader As StreamReader
        responseStreamReader = New StreamReader(responseStream)

        Dim strLine0, strLine1 As String
        strLine0 = responseStreamReader.ReadLine
        ' A response with fewer than two lines makes ReadLine return Nothing, so the Trim calls
        ' below throw before any validation.
        strLine1 = responseStreamReader.ReadLine

        p_strNewVersion = strLine0.Trim()
        p_strNewReqTBVersion = strLine1.Trim()
        responseStreamReader.Close()
        responseStream.Close()
        oResponse.Close()

        ' Accepts only digits separated by single dots, such as "1.7.0" or "12"; an empty or
        ' lettered value fails, sends a notification and throws.
        Dim regexVersion As New Regex("^\d+(?:\.\d+)*$")
        If regexVersion.IsMatch(p_strNewVersion) = False Or regexVersion.IsMatch(p_strNewReqTBVersion) = False Then
            Utility_NOTIFY.NOTIFYBelvevoEmail(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString(), "Verssjoner ble ikke lastet ned ok - kaster exception")
            Throw New ApplicationException("--------Version info not downloaded OK")
        End If


    End Sub

End Module
