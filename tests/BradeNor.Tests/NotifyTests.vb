''' <summary>
''' Notices through a caller of the first commit: ResultDBUpdate notifies Belvevo when the web
''' number is not a number.
''' </summary>
Public Class NotifyTests

    <Fact>
    Public Sub Notice_ReachesTheMailServerWithTheDealerFacts()
        TestEnv.FreshDealer()
        ' LogMark and LogSince limit the log check to lines this test wrote.
        Dim lngMark As Long = TestEnv.LogMark()
        ' ResultDBUpdate is expected to reach a mail server on loopback port 2526; the listener
        ' has to be started before the call so that the connection is not refused.
        Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 2526)
        objListener.Start()
        ' The session runs on another task, so it can take the mail while ResultDBUpdate is still
        ' sending.
        Dim objMail = Threading.Tasks.Task.Run(Function() ReceiveOneMail(objListener))
        Try
            Utility_ADS_GENERAL.ResultDBUpdate("NEW-OK", "abcdef", Now, Nothing)
            Assert.True(objMail.Wait(20000))
        Finally
            ' Stopping the listener in Finally frees port 2526 even when the wait times out.
            objListener.Stop()
        End Try

        Dim strMail As String = objMail.Result
        Assert.Contains("Subject: BradeNor ERROR DETAIL - " & Utility_CONFIG.COMPANY_NAME & " - ResultDBUpdate", strMail)
        Assert.Contains("KundeNr: " & Utility_CONFIG.KundeNr, strMail)
        Assert.Contains("TBVersion: " & Utility_CONFIG.TBVersion, strMail)
        Assert.Contains("Version: 1.7.0", strMail)
        Assert.Contains("NOTIFY BradeNor ERROR DETAIL", TestEnv.LogSince(lngMark))
    End Sub

    <Fact>
    Public Sub Notice_WithoutMailServer_IsLoggedAndTheCallerGoesOn()
        TestEnv.FreshDealer()
        Dim lngMark As Long = TestEnv.LogMark()
        ' With no listener on 2526 the sending fails. The test still reaching its assertion shows
        ' that ResultDBUpdate logs the failure and does not throw.
        Utility_ADS_GENERAL.ResultDBUpdate("NEW-OK", "abcdef", Now, Nothing)
        Assert.Contains("Sending ERROR DETAIL notice failed", TestEnv.LogSince(lngMark))
    End Sub

    ''' <summary>
    ''' The server side of one SMTP session; returns what came after DATA.
    ''' </summary>
    Private Function ReceiveOneMail(ByVal p_objListener As Net.Sockets.TcpListener) As String
        ' Only one connection is accepted, so a second mail in the same test would not be
        ' received.
        Using objClient As Net.Sockets.TcpClient = p_objListener.AcceptTcpClient(), objStream As Net.Sockets.NetworkStream = objClient.GetStream()
            Dim objIn As New StreamReader(objStream)
            Dim objOut As New StreamWriter(objStream) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim sbData As New Text.StringBuilder
            ' The greeting goes first, because an SMTP client waits for 220 before it sends any
            ' command.
            objOut.WriteLine("220 sink")
            Do
                Dim strLine As String = objIn.ReadLine()
                ' Nothing means the client closed the connection.
                If strLine Is Nothing OrElse strLine.StartsWith("QUIT") Then Exit Do
                If strLine.StartsWith("DATA") Then
                    objOut.WriteLine("354 go on")
                    strLine = objIn.ReadLine()
                    ' The message text ends at a line holding only "."; every line before it,
                    ' headers included, is kept.
                    While strLine <> "."
                        sbData.AppendLine(strLine)
                        strLine = objIn.ReadLine()
                    End While
                End If
                ' Every command, and the end of the message text, is answered with 250, which is
                ' enough for the client to go on.
                objOut.WriteLine("250 OK")
            Loop
            objOut.WriteLine("221 bye")
            Return sbData.ToString()
        End Using
    End Function

End Class
