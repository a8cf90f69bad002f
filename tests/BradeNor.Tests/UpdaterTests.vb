''' <summary>
''' The service updates itself from VERSIONS.txt on the maker's site.
''' </summary>
Public Class UpdaterTests

    Private ReadOnly m_strVersions As String = Path.Combine(TestEnv.RunFolder, "http", "VERSIONS.txt")
    Private ReadOnly m_strUpdater As String = Utility_GENERAL.GetMyDir() & "\WebAdUpdate.exe"
    Private ReadOnly m_strNewVersion As String = Utility_GENERAL.GetMyDir() & "\NEWBradeNor.exe"

    ''' <summary>
    ''' Runs one update check against a VERSIONS.txt whose first line holds the offered version and
    ''' whose second holds the required dealer-system level. It first removes any updater and new
    ''' executable left by an earlier case, so the file checks see only this call, and it returns
    ''' the log written during the check.
    ''' </summary>
    Private Function Update(ByVal p_strVersion As String, ByVal p_strLevel As String) As String
        TestEnv.FreshDealer()
        For Each strFile As String In {m_strUpdater, m_strNewVersion}
            If File.Exists(strFile) Then File.Delete(strFile)
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(m_strVersions))
        File.WriteAllText(m_strVersions, p_strVersion & vbCrLf & p_strLevel & vbCrLf)
        Dim lngMark As Long = TestEnv.LogMark()
        Try
            Utility_UPDATER.UpdateMyselfIfNewVersion()
        Finally
            File.Delete(m_strVersions)
        End Try
        Return TestEnv.LogSince(lngMark)
    End Function

    ' A newer version whose dealer-system level equals the Lisens row's (3.2.15) is downloaded
    ' and the updater is started with the company and both versions.
    <Fact>
    Public Sub NewerVersion_IsDownloadedAndTheUpdaterStarted()
        Dim strStarted As String = Path.Combine(TestEnv.RunFolder, "started.txt")
        If File.Exists(strStarted) Then File.Delete(strStarted)

        Assert.Contains("Update is required and TB level is ok", Update("1.7.1", "3.2.15"))

        Assert.True(File.Exists(m_strNewVersion))
        Assert.True(TestEnv.WaitForFile(strStarted))
        Assert.Contains("WebAdUpdate.exe TB_LEVEL_OK Bil_AAs_AS 1.7.0 1.7.1", File.ReadAllText(strStarted))
    End Sub

    ''' <summary>
    ''' Version parts compare as numbers: 1.10.0 is newer than 1.7.0 because 10 &gt; 7, and level
    ''' 3.2.16 exceeds 3.2.15 in its last part, so both are refused, while equal or older versions
    ''' need no update.
    ''' </summary>
    <Theory>
    <InlineData("1.7.0", "3.2.1", "Update is NOT required")>
    <InlineData("1.6.9", "3.2.1", "Update is NOT required")>
    <InlineData("2.0.0", "3.3.0", "Update is required but TB level is NOT ok")>
    <InlineData("1.7.1", "4.0.0", "Update is required but TB level is NOT ok")>
    <InlineData("1.10.0", "3.2.16", "Update is required but TB level is NOT ok")>
    Public Sub NoUpdate_WhenNotNewerOrLevelTooHigh(ByVal p_strVersion As String, ByVal p_strLevel As String, ByVal p_strLogged As String)
        Assert.Contains(p_strLogged, Update(p_strVersion, p_strLevel))
        Assert.False(File.Exists(m_strUpdater))
    End Sub

    ' A level below the Lisens row's is enough too.
    <Fact>
    Public Sub LowerLevel_IsOk()
        ' 3.1.9 is below 3.2.15 because its second part, 1, is smaller than 2.
        Assert.Contains("Update is required and TB level is ok", Update("1.7.1", "3.1.9"))
    End Sub

End Class
