' Stand-in for the maker's updater WebAdUpdate.exe, a new BradeNor build (NEWBradeNor.exe) and the
' control program BelvevoServiceControl.exe: the stand-in web site serves this one program under
' all three names. It only records how it was started.
Module Recorder

    ''' <summary>
    ''' Appends "&lt;own exe file name&gt; &lt;args&gt;" as a line to $BRADENOR_RUN/started.txt, then stays
    ''' alive STANDIN_LINGER_SECONDS seconds (default 0) so that a test can find it running.
    ''' </summary>
    Sub Main(ByVal p_strArgs() As String)
        Dim strExe As String = System.Reflection.Assembly.GetEntryAssembly().Location
        ' Other processes see a Mono program under the name of the runtime binary (mono-sgen), where
        ' Windows shows the program's own name. So on Unix the first start runs this program again
        ' through a copy of the runtime named after it, and that one records and stays.
        If Environment.OSVersion.Platform = PlatformID.Unix AndAlso Environment.GetEnvironmentVariable("STANDIN_RUNTIME_NAMED") Is Nothing Then
            ' Started by a path written with "\", Mono puts the working folder in front of it.
            If strExe.Contains("\") Then strExe = strExe.Substring(strExe.IndexOf("\")).Replace("\", "/")
            Dim strName As String = System.IO.Path.GetFileName(strExe)
            Dim strDir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "bradenor-standin")
            Dim strRuntime As String = System.IO.Path.Combine(strDir, System.IO.Path.GetFileNameWithoutExtension(strName))
            Dim strCopy As String = System.IO.Path.Combine(strDir, Guid.NewGuid().ToString("N"), strName)
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(strCopy))
            If Not System.IO.File.Exists(strRuntime) Then System.IO.File.Copy("/usr/bin/mono", strRuntime)
            System.IO.File.Copy(strExe, strCopy)
            Dim objStart As New ProcessStartInfo(strRuntime, """" & strCopy & """ " & String.Join(" ", p_strArgs)) With {.UseShellExecute = False}
            objStart.EnvironmentVariables("STANDIN_RUNTIME_NAMED") = "1"
            Process.Start(objStart)
            Return
        End If
        System.IO.File.AppendAllText(System.IO.Path.Combine(Environment.GetEnvironmentVariable("BRADENOR_RUN"), "started.txt"), _
                                     System.IO.Path.GetFileName(strExe) & " " & String.Join(" ", p_strArgs) & Environment.NewLine)
        Threading.Thread.Sleep(1000 * CInt(Val(Environment.GetEnvironmentVariable("STANDIN_LINGER_SECONDS"))))
    End Sub

End Module
