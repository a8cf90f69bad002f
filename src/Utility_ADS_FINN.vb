' Fetches viewing and email statistics from FINN for each partner id and stores them in the
' database. DownloadStatusXMLFiles saves one file per partner as NY_, swaps it in for that
' partner's EksisterendeFINNannonser_ file and trims it. ProcessStatusXMLFiles reads whatever
' EksisterendeFINNannonser_ files are on disk into WebAdStatus rows and links them to ad ids by
' order number, so fresh data depends on the download running first. Both public methods log and
' notify on any exception instead of throwing.
Imports System.Data.Odbc
Imports System.IO
Imports System.Xml

Public Module Utility_ADS_FINN

    Public Sub DownloadStatusXMLFiles()
        'http://www.finn.no/finn/import/statistics?partner=X
        Try
            For Each KeyValuePair As KeyValuePair(Of String, List(Of String)) In Utility_CONFIG.FINN_DISTINCT_PARTNERIDS
                ' The catch is outside the loop, so an exception for one partner skips every
                ' partner after it in this run.
                DownloadStatusXMLForPartner(KeyValuePair.Key.ToUpper)
            Next
        Catch ex As Exception
            Utility_LOG.Log("Exception in DownloadStatusXMLFiles", ex)
            Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "General Exception caught, carrying on, " & ex.Message)
            '**************************************
            '*            PROCESS FAILED          *
            '*            Carry on            *
            '**************************************
        End Try
    End Sub

    Public Sub ProcessStatusXMLFiles()
        Try
            For Each KeyValuePair As KeyValuePair(Of String, List(Of String)) In Utility_CONFIG.FINN_DISTINCT_PARTNERIDS
                ' As with the download, one failing partner stops the remaining partners, and the
                ' LastStatusUpdate stamp below is then not updated.
                UpdateDBWithStatusDataForPartner(KeyValuePair.Key.ToUpper)
            Next

            Dim dbconn As OdbcConnection = New OdbcConnection(Utility_CONFIG.CONN_STRING)
            dbconn.Open()
            ' The LastStatusUpdate stamp is written only after every partner has been processed;
            ' the Finally closes the connection even when this UPDATE fails.
            Dim strSQLFINN As String = "UPDATE WebAdEvents SET TS=#" & Utility_DATABASE.GetTSForSql() & "# WHERE SYSTEM='FINN' AND TYPE='LastStatusUpdate'"
            Dim dbcmdFINN As OdbcCommand = New OdbcCommand(strSQLFINN, dbconn)
            Try
                dbcmdFINN.ExecuteNonQuery()
            Finally
                dbconn.Close()
            End Try
            dbcmdFINN = Nothing
            dbconn = Nothing
        Catch ex As Exception
            Utility_LOG.Log("Exception in ProcessStatusXMLFiles", ex)
            Utility_NOTIFY.NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "General Exception caught, carrying on, " & ex.Message)
            '**************************************
            '*            PROCESS FAILED          *
            '*            Carry on            *
            '**************************************
        End Try
    End Sub


    Private Sub DownloadStatusXMLForPartner(ByVal p_partner As String)
        Utility_GENERAL.DoDownloadFile("http://www.finn.no/finn/import/statistics?partner=" & p_partner, Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\NY_" & p_partner & ".xml")
        ' The old file is replaced only when the new download exists on disk, so without one the
        ' previous statistics file stays in place for the processing pass.
        If File.Exists(Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\NY_" & p_partner & ".xml") Then
            If File.Exists(Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\EksisterendeFINNannonser_" & p_partner & ".xml") Then
                My.Computer.FileSystem.DeleteFile(Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\EksisterendeFINNannonser_" & p_partner & ".xml")
            End If
            ' RenameFile takes only the new file name; the file stays in the same folder.
            My.Computer.FileSystem.RenameFile(Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\NY_" & p_partner & ".xml", "EksisterendeFINNannonser_" & p_partner & ".xml")
            ChangeXML(Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\EksisterendeFINNannonser_" & p_partner & ".xml")
        End If
    End Sub

    Private Sub UpdateDBWithStatusDataForPartner(ByVal p_partner As String)
        Dim strFile As String = Utility_CONFIG.UNC_PATH & "\WEBIntegrasjon\EksisterendeFINNannonser_" & p_partner & ".xml"
        ' A partner with no statistics file is skipped without a log entry.
        If File.Exists(strFile) Then
            Dim strTs As String = Utility_DATABASE.GetTSForSql()
            ' The order-number-to-id map and the timestamp are taken once per partner, so every
            ' row from this file shares one TS value.
            Dim dicKeyValuesOrdernumIdTable As Dictionary(Of String, Integer) = Utility_DATABASE.GetOrderNumIdMapForActiveAds()

            Dim odbcConnection As OdbcConnection = New OdbcConnection(Utility_CONFIG.CONN_STRING)
            odbcConnection.Open()


            Dim xmlDoc As XmlDocument = New XmlDocument
            ' With no resolver, Load fetches nothing the file refers to outside itself.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(strFile)
            Dim nlAds As XmlNodeList = xmlDoc.SelectNodes("/IAD.IF.STATUS/OBJECT")
            For Each xn As XmlNode In nlAds
                Dim xnOrderno As XmlNode = xn.SelectSingleNode("ORDERNO")
                Dim xnCounter As XmlNode = xn.SelectSingleNode("COUNTER")
                ' An OBJECT without ORDERNO or COUNTER, or a COUNTER missing a count element,
                ' raises an exception here that ends this partner's file and stops the partner
                ' loop.
                Dim strOrderno As String = xnOrderno.InnerText
                'No problems with using Orderno as key "1F for SS8" has Orderno "24", id 24 and departmentid "11" or something.
                Dim strAntallVisninger As String = xnCounter.SelectSingleNode("NO_OF_VIEWINGS").InnerText
                Dim strAntallEpost As String = xnCounter.SelectSingleNode("NO_OF_EMAILS").InnerText
                Dim strAntallGenerellEpost As String = xnCounter.SelectSingleNode("NO_OF_GENERAL_EMAILS").InnerText

                Dim strSQL As String = "INSERT INTO WebAdStatus (SYSTEM,PARTNERID,ORDERNO,TS,NO_OF_VIEWINGS,NO_OF_EMAILS,NO_OF_GENERAL_EMAILS) VALUES ('FINN',?,?,#" & strTs & "#,?,?,?)"
                'Store new data
                Dim dbCmd As OdbcCommand = New OdbcCommand(strSQL, odbcConnection)
                dbCmd.Parameters.AddWithValue("@PARTNERID", p_partner)
                dbCmd.Parameters.AddWithValue("@ORDERNO", strOrderno)
                ' CLng throws on non-numeric counts, with the same effect as a missing element.
                dbCmd.Parameters.AddWithValue("@NO_OF_VIEWINGS", CLng(strAntallVisninger))
                dbCmd.Parameters.AddWithValue("@NO_OF_EMAILS", CLng(strAntallEpost))
                dbCmd.Parameters.AddWithValue("@NO_OF_GENERAL_EMAILS", CLng(strAntallGenerellEpost))
                dbCmd.ExecuteNonQuery()
                dbCmd = Nothing

                'For WebAdStatus, the new WebAdID field should be set to the corresponding ID in CarWEBAvd.
                'We map between the two using ordernumber.
                If dicKeyValuesOrdernumIdTable.ContainsKey(strOrderno) Then
                    ' Matching on ORDERNO and this pass's TS limits the update to rows stamped in
                    ' this pass; order numbers not in the map keep WEBADID unset.
                    Dim strSqlUpdateWebAdStatus As String = "UPDATE WebAdStatus SET WEBADID=" & dicKeyValuesOrdernumIdTable.Item(strOrderno) & " WHERE ORDERNO=? AND TS=#" & strTs & "#"
                    Dim dbCmdUpdateWebAdStatus As OdbcCommand = New OdbcCommand(strSqlUpdateWebAdStatus, odbcConnection)
                    dbCmdUpdateWebAdStatus.Parameters.AddWithValue("@ORDERNO", strOrderno)
                    dbCmdUpdateWebAdStatus.ExecuteNonQuery()
                    dbCmdUpdateWebAdStatus = Nothing
                End If

            Next
            odbcConnection.Close()
            odbcConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the file keeping only lines that contain "&lt;", and cuts any text before
    ''' "&lt;?xml" on its line, so "abc&lt;?xml version=..." becomes "&lt;?xml version=...". The
    ''' result goes to a .tmp file first, is copied over the original and the .tmp is deleted.
    ''' Errors are logged and swallowed.
    ''' </summary>
    Private Sub ChangeXML(ByVal strFile As String)
        Try
            Dim s As String
            Dim sr As New StreamReader(strFile)
            Dim sw As New StreamWriter(Path.ChangeExtension(strFile, "tmp"))
            s = sr.ReadLine()
            While (Not s Is Nothing)
                ' InStr returns 0 when the text is absent and otherwise a 1-based position, which
                ' Mid takes directly, so the kept text starts at the "<" itself.
                If InStr(s, "<") <> 0 Then
                    Dim b As Integer
                    b = InStr(s, "<?xml")
                    If b <> 0 Then
                        s = Mid(s, b)
                    End If
                    sw.WriteLine(s)
                End If
                s = sr.ReadLine()
            End While
            sr.Close()
            sw.Close()
            ' The copy overwrites the original; if it fails, the catch logs it and the .tmp file
            ' stays behind.
            System.IO.File.Copy(Path.ChangeExtension(strFile, "tmp"), strFile, True)
            System.IO.File.Delete(Path.ChangeExtension(strFile, "tmp"))
        Catch ex As Exception
            Utility_LOG.Log("Exception in ChangeXML", ex)
        End Try
    End Sub

End Module
