''' <summary>
''' Notices to Belvevo about this dealer's service. Each is logged and sent by e-mail through the
''' SMTP server of the program's config file (system.net/mailSettings), from and to its notice
''' address.
''' </summary>
Public Module Utility_NOTIFY

    Public Sub NOTIFYBelvevoMain(ByVal p_strMethod As String, ByVal p_strText As String)
        SendNotice("MAIN", p_strMethod, p_strText)
    End Sub

    Public Sub NOTIFYBelvevoErrorDetail(ByVal p_strMethod As String, ByVal p_strText As String)
        SendNotice("ERROR DETAIL", p_strMethod, p_strText)
    End Sub

    Public Sub NOTIFYBelvevoEmail(ByVal p_strMethod As String, ByVal p_strText As String)
        SendNotice("EMAIL", p_strMethod, p_strText)
    End Sub

    ''' <summary>
    ''' Most callers are Catch blocks, so a failure to send is only logged.
    ''' </summary>
    Private Sub SendNotice(ByVal p_strKind As String, ByVal p_strMethod As String, ByVal p_strText As String)
        Dim strSubject As String = "BradeNor " & p_strKind & " - " & COMPANY_NAME & " - " & p_strMethod
        Dim sbBody As New Text.StringBuilder
        sbBody.AppendLine(p_strText).AppendLine()
        sbBody.AppendLine("COMPANY_NAME: " & COMPANY_NAME)
        sbBody.AppendLine("KundeNr: " & KundeNr)
        sbBody.AppendLine("Hostname: " & Hostname)
        sbBody.AppendLine("TBVersion: " & TBVersion)
        sbBody.AppendLine("AntBrukere: " & AntBrukere)
        sbBody.AppendLine("FINN partnerids: " & Log_FINN_partnerids)
        sbBody.AppendLine("AUTODB partnerids: " & Log_AUTODB_partnerids)
        sbBody.AppendLine("ZETT partnerids: " & Log_ZETT_partnerids)
        sbBody.AppendLine("MODUS: " & APPLICATION_MODUS)
        sbBody.AppendLine("Version: " & Utility_SERVICE.version)

        Log("--------NOTIFY " & strSubject & ": " & p_strText, Nothing)
        Try
            Dim objSmtp As Net.Configuration.SmtpSection = CType(Configuration.ConfigurationManager.GetSection("system.net/mailSettings/smtp"), Net.Configuration.SmtpSection)
            Using objClient As New Net.Mail.SmtpClient, objMessage As New Net.Mail.MailMessage(objSmtp.From, objSmtp.From, strSubject, sbBody.ToString)
                objClient.Send(objMessage)
            End Using
        Catch ex As Exception
            Log("--------NOTIFY - Sending " & p_strKind & " notice failed", ex)
        End Try
    End Sub

End Module
