' Sends one partner's ads to one marketplace over FTP and writes each ad's outcome back to the
' database. The constructor fixes the provider name, FTP client and server, a run stamp read once
' from the clock, the publish folder and an open ODBC connection, and every later step reuses
' these fields. As a result, the names built in UploadFiles and ProcessResultFile match the folder
' named at construction only when the same object makes both calls. ProcessWebAdRows and the
' Common helpers are Protected for the overriding processors. ProcessResultFile acts on whatever
' ads m_trackAds holds when it runs; this class only creates that list.
Imports System.Data.Odbc

''' <summary>
''' Base for the per-provider ad processors. CreateFilesForPartner and ProcessResultFiles are
''' empty here, so without an override the first returns False and the second does nothing;
''' UploadFiles sends the zip of the publish folder, and the Protected members below serve the
''' processors alike.
''' </summary>
Public Class AdProcessorSuper

    ''' <summary>
    ''' Opened by the constructor through OpenDBConnection and used by every query in the class;
    ''' CloseDBConnection sets it to Nothing, so OpenDBConnection must run again before any further
    ''' query or IsDBConnectionOpen call.
    ''' </summary>
    Protected m_objOdbcConnection As OdbcConnection
    ''' <summary>
    ''' Never assigned in this class, yet CreateImagesListAndCopyImages and WriteXmlToFileCommon put
    ''' file names straight after it with no separator, so it must be set, ending in a backslash,
    ''' before either is called.
    ''' </summary>
    Protected m_strXmlFolderPath As String
    ''' <summary>
    ''' Read once at construction; it feeds the run stamp and is the date passed to ResultDBUpdate
    ''' for every ad in the result pass.
    ''' </summary>
    Protected m_dtToday As Date
    ''' <summary>
    ''' Day, month, year, hour and minute joined as day-month-year-hourminute; with no seconds in
    ''' it, two runs for the same partner and provider in the same minute produce the same folder,
    ''' zip and result names.
    ''' </summary>
    Protected m_strTodayFilenameFormat As String
    ''' <summary>
    ''' Built with the production or test account in the constructor, and used for both the upload
    ''' and the result download.
    ''' </summary>
    Protected m_objFTPClient As FTPClient
    Protected m_strBaseDirectoryPath As String
    Protected m_trackAds As List(Of Ad)
    ''' <summary>
    ''' Upper-cased at construction; it appears in every folder, file and upload-reference name.
    ''' </summary>
    Protected m_strPartnerId As String
    ''' <summary>
    ''' Department numbers that GetSqlDepartmentCriteria turns into the AvdID filter when
    ''' ProcessWebAdRows is asked to use departments.
    ''' </summary>
    Protected m_listPartnerNr As List(Of String)
    Protected m_strProvider As String
    ''' <summary>
    ''' FTP server chosen by the marketplace's production flag; UploadFiles and ProcessResultFile
    ''' build remote paths from it.
    ''' </summary>
    Protected m_strFTPServerURL As String

    ''' <summary>
    ''' Sets up the processor of one marketplace (p_strWhere: AUTODB, FINN or ZETT) for one
    ''' partner: provider BELVEVO-&lt;marketplace&gt;, the FTP account and server, the run stamp, the
    ''' publish folder and the database connection.
    ''' </summary>
    Protected Sub New(ByVal p_strWhere As String, ByVal p_strFTPUser As String, ByVal p_strPartnerId As String, ByVal p_listPartnerNr As List(Of String))

        m_strProvider = "BELVEVO-" & p_strWhere
        ' Upper-casing here keeps the partner part of every name identical between the upload and
        ' the later result download.
        m_strPartnerId = p_strPartnerId.ToUpper()
        m_listPartnerNr = p_listPartnerNr

        'FTP
        Dim strUserTest As String = p_strFTPUser
        Dim strPasswordTest As String = "<FTP_PASSWORD_TEST>"
        Dim strUserProd As String = p_strFTPUser
        Dim strPasswordProd As String = "<FTP_PASSWORD_PROD>"
        ' Only the exact texts "True" and "TRUE" select production; any other value, including
        ' "true" or an empty setting, falls through to the test account and test URL.
        If CONFIG(p_strWhere & ".PRODUKSJON") = "True" Or CONFIG(p_strWhere & ".PRODUKSJON") = "TRUE" Then
            'Production
            m_objFTPClient = New FTPClient(strUserProd, strPasswordProd)
            m_strFTPServerURL = CONFIG(p_strWhere & ".FTP_URL_PROD")
        Else
            'Test
            m_objFTPClient = New FTPClient(strUserTest, strPasswordTest)
            m_strFTPServerURL = CONFIG(p_strWhere & ".FTP_URL_TEST")
        End If

        ' The clock is read a single time so that every file and folder created in this run shares
        ' one stamp.
        m_dtToday = DateTime.Now()
        m_strTodayFilenameFormat = AddZeroIfNeeded(m_dtToday.Day()) & "-" & _
                                   AddZeroIfNeeded(m_dtToday.Month()) & "-" & _
                                   m_dtToday.Year().ToString & "-" & _
                                   AddZeroIfNeeded(m_dtToday.Hour()) & _
                                   AddZeroIfNeeded(m_dtToday.Minute())

        ' The publish folder is named provider_partner_stamp, and a feed inside uses the same
        ' name with ".xml".
        m_strBaseDirectoryPath = UNC_PATH & "\WEBIntegrasjon\Process" & p_strWhere & "\Publish\" & _
                                 m_strProvider & "_" & _
                                 m_strPartnerId & "_" & _
                                 m_strTodayFilenameFormat

        ' m_trackAds holds one entry per ad sent, each with exactly one of the new, update, stop
        ' or sold flags set. The result pass walks this list.
        m_trackAds = New List(Of Ad)

        ' The connection opened here is used by every query of the processor.
        OpenDBConnection()

    End Sub

    ''' <summary>
    ''' Publish folder path without an extension; UploadFiles adds ".zip" to it, so the zipped
    ''' folder must already sit next to it under that name.
    ''' </summary>
    Public ReadOnly Property strBaseDirectoryPath() As String
        Get
            Return m_strBaseDirectoryPath
        End Get
    End Property


    '*****************************************************************************************
    '* Name:                CreateFilesForPartner
    '* Description:         Creates up to three files per Provider with the name format
    '*                          PartnerID_StickyDay.xml
    '*                          PartnerID_Stickyweek.xml
    '*                          PartnerID_All.xml
    '*****************************************************************************************
    'Returns True if no Errors encountered and False if Exception
    Public Overridable Function CreateFilesForPartner() As Boolean
        'Use this method in sub classes
    End Function

    ''' <summary>
    ''' Hands every WebAd row of marketplace p_strWhere that is set to be processed (within the
    ''' partner's departments when p_bUseDepartments) to p_actRow. A row that fails is logged and
    ''' skipped; once, after the loop, the flags of every row of the marketplace in that scope are
    ''' cleared, so failed rows too. Nothing is cleared when no row was read.
    ''' </summary>
    Protected Sub ProcessWebAdRows(ByVal p_strWhere As String, ByVal p_bUseDepartments As Boolean, ByVal p_actRow As Action(Of OdbcDataReader))
        ' With departments, the list {"3","7"} yields " AND (AvdID=3 OR AvdID=7)"; without them
        ' the filter is empty and the whole marketplace is read.
        Dim strDepartments As String = If(p_bUseDepartments, " AND " & Utility_ADS_DEPARTMENTS.GetSqlDepartmentCriteria(m_listPartnerNr), "")
        ' Only rows with no stop date and TilProsess=1 are read; the marketplace name is bound as
        ' a parameter, while the department filter is spliced into the text.
        Dim objOdbcCommand1 As New OdbcCommand("SELECT * FROM WebAd WHERE IsNull(StoppetDato) AND TilProsess=1 AND AnnonseHvor = ?" & strDepartments, m_objOdbcConnection)
        objOdbcCommand1.Parameters.AddWithValue("?", p_strWhere)
        Dim objReader1 As OdbcDataReader = objOdbcCommand1.ExecuteReader()

        If objReader1.HasRows Then
            While objReader1.Read()
                Try
                    ' The callback gets the live reader already on the current row; it must read
                    ' from it without advancing or closing it, or the loop loses its place.
                    p_actRow(objReader1)
                Catch ex As Exception
                    ' The catch sits inside the loop, so one bad row is logged with its WebAdID
                    ' and the remaining rows are still handed to the callback.
                    Log("----------Processing failed for object with WebAdID : " & CStr(objReader1.Item("WebAdID")) & " Processing next..", ex)
                End Try
            End While

            ' BilderEndret is reset along with TilProsess, so any image-change flag on these rows
            ' counts as handled once this pass is done.
            Dim objOdbcCommand2 As New OdbcCommand("UPDATE WebAd SET TilProsess=0,BilderEndret=0 WHERE AnnonseHvor = ?" & strDepartments, m_objOdbcConnection)
            objOdbcCommand2.Parameters.AddWithValue("?", p_strWhere)
            objOdbcCommand2.ExecuteNonQuery()
        Else
            Log("--------" & p_strWhere & ":  INFO No record set to process in DB for partner: " & m_strPartnerId)
        End If
        objReader1.Close()
    End Sub

    '*****************************************************************************************
    '* Name:                ProcessResultFiles
    '*****************************************************************************************
    Public Overridable Sub ProcessResultFiles()
        'Use this method in sub classes
    End Sub

    '*****************************************************************************************
    '* Name:                UploadFiles
    '* Description:         Uploads all files in a directory to a FTP destination
    '*****************************************************************************************
    Public Overridable Sub UploadFiles()
        ' Remote target is the "new" folder under the server URL.
        Dim strDirectoryFTPPath As String = m_strFTPServerURL & "/" & "new" & "/"
        Dim strFileName As String = m_strProvider & "_" & m_strPartnerId & "_" & m_strTodayFilenameFormat
        ' The upload goes to a ".tmp" name and is renamed to ".zip" only afterwards, so the final
        ' ".zip" name appears on the server only once the whole file is there.
        m_objFTPClient.Upload(m_strBaseDirectoryPath & ".zip", strDirectoryFTPPath + strFileName & ".tmp")
        ' The rename takes just the new file name, and the object the rename returns is closed at
        ' once.
        m_objFTPClient.RenameRemoteFile(strDirectoryFTPPath + strFileName & ".tmp", strFileName & ".zip").Close()
    End Sub

    '*****************************************************************************************
    '* Name:                ProcessResultFile
    '* Description:         Fetches result/<zip name>.result.xml into
    '*                      WEBIntegrasjon\Process<p_strWhere>\Result\<provider>_<partner>_<stamp>
    '*                      and records each tracked ad's outcome; without a result every tracked
    '*                      ad is queued again. The processors' ProcessResultFiles call it.
    '*****************************************************************************************
    Protected Sub ProcessResultFile(ByVal p_strWhere As String)
        Try
            ' The local result folder carries the same provider_partner_stamp name as the publish
            ' folder and is created on first use.
            Dim strResultFilePath As String = UNC_PATH & "\WEBIntegrasjon\Process" & p_strWhere & "\Result\" & _
                                              m_strProvider & "_" & m_strPartnerId & "_" & m_strTodayFilenameFormat
            If Not Directory.Exists(strResultFilePath) Then
                Directory.CreateDirectory(strResultFilePath)
            End If

            ' The name is the uploaded .zip name plus ".zip.result.xml", built from the same
            ' stamp.
            Dim strResultFilename As String = m_strProvider & "_" & m_strPartnerId & "_" & m_strTodayFilenameFormat & ".zip.result.xml"
            Dim bDownloadOK As Boolean = False
            Dim strReturn As String = ""

            Try
                ' A returned "226" or "227" counts as success only if the file also exists
                ' locally; any other return, or any exception during the download, sends every
                ' tracked ad down the requeue branch.
                strReturn = m_objFTPClient.DownloadFile(strResultFilePath & "\" & strResultFilename, _
                                                        m_strFTPServerURL & "result/" & strResultFilename)
                If strReturn = "226" Or strReturn = "227" Then
                    If File.Exists(strResultFilePath & "\" & strResultFilename) Then
                        bDownloadOK = True
                    Else
                        bDownloadOK = False
                    End If
                Else
                    bDownloadOK = False
                End If
            Catch exFTPMissingFile As Exception
                bDownloadOK = False
            End Try

            If bDownloadOK Then

                Dim doc As New XmlDocument
                doc.Load(strResultFilePath & "\" & strResultFilename)

                Dim root As XmlElement = doc.DocumentElement()
                Dim strOrderNum As String
                Dim xmlNodeList As XmlNodeList
                ' Each tracked ad is looked up by its order number in the AdId element anywhere in
                ' the result; an ad with no matching node gets no status and is not requeued
                ' either.
                For Each objWebAdUpdate As Ad In m_trackAds
                    strOrderNum = objWebAdUpdate.s_strOrderNum
                    xmlNodeList = root.SelectNodes("//Ad[AdId = '" & strOrderNum & "']")
                    ' A non-zero count is taken as True, and only the first matching Ad node is
                    ' used.
                    If xmlNodeList.Count Then

                        Dim node As XmlNode
                        node = xmlNodeList.Item(0)

                        ' The matched node is re-read into a DataSet so its child elements become
                        ' columns of table "Ad"; ASCII encoding turns any non-ASCII character into
                        ' '?', including in the returned URL.
                        Dim byteArr() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes(node.OuterXml)
                        Dim ms As New System.IO.MemoryStream(byteArr)
                        Dim xmlReader As XmlReader = XmlTextReader.Create(ms)
                        Dim dataSet As New System.Data.DataSet
                        dataSet.ReadXml(xmlReader)
                        Dim foundRow() As DataRow = dataSet.Tables("Ad").Select

                        ' A result node lacking ResultStatus or Url makes this throw, which ends
                        ' the loop for all remaining ads through the outer catch.
                        Dim result As String = foundRow(0).Item("ResultStatus")
                        Dim strURL As String = foundRow(0).Item("Url")

                        ' OK and WARNING both count as success; the flags are tested in the order
                        ' new, update, stop, sold, so only the first one set on the ad is acted
                        ' on.
                        If result = "OK" Or result = "WARNING" Then
                            If objWebAdUpdate.s_bIsNewAd Then

                                ' New and updated ads record their status, IMAGES-OK when images
                                ' were sent, and the URL from the result; stopped and sold ads
                                ' record only their status.
                                ResultDBUpdate("NEW-OK", objWebAdUpdate.s_strWebNum, m_dtToday, m_objOdbcConnection)
                                If objWebAdUpdate.s_bUploadImages Then
                                    ResultDBUpdate("IMAGES-OK", objWebAdUpdate.s_strWebNum, m_dtToday, m_objOdbcConnection)
                                End If
                                ResultSetURLInDB(strURL, objWebAdUpdate.s_strWebNum, m_objOdbcConnection)

                            ElseIf objWebAdUpdate.s_bIsUpdateAd Then

                                ResultDBUpdate("UPDATE-OK", objWebAdUpdate.s_strWebNum, m_dtToday, m_objOdbcConnection)
                                If objWebAdUpdate.s_bUploadImages Then
                                    ResultDBUpdate("IMAGES-OK", objWebAdUpdate.s_strWebNum, m_dtToday, m_objOdbcConnection)
                                End If
                                ResultSetURLInDB(strURL, objWebAdUpdate.s_strWebNum, m_objOdbcConnection)

                            ElseIf objWebAdUpdate.s_bIsStopAd Then

                                ResultDBUpdate("STOP-OK", objWebAdUpdate.s_strWebNum, m_dtToday, m_objOdbcConnection)

                            ElseIf objWebAdUpdate.s_bIsSoldAd Then

                                ResultDBUpdate("SALESINFO-OK", objWebAdUpdate.s_strWebNum, m_dtToday, m_objOdbcConnection)

                            End If

                        Else
                            ' Any other status marks the ad as failed, and its images too when
                            ' images were part of the upload, and logs the status with the result
                            ' file name.
                            ResultDBUpdate("AD-ERROR", objWebAdUpdate.s_strWebNum, m_dtToday, m_objOdbcConnection)
                            If objWebAdUpdate.s_bUploadImages Then
                                ResultDBUpdate("IMAGES-ERROR", objWebAdUpdate.s_strWebNum, m_dtToday, m_objOdbcConnection)
                            End If
                            Log("--------------------Result_ProcessFiles - Error in xml - status :" & result & " in " & strResultFilename)
                        End If
                    End If
                Next
            Else

                Log("--------------------" & p_strWhere & " PROCESS_RESULTFILES: Resultfile " & strResultFilename & " NOT downloaded : set all ads in collection to be processed again")

                For Each objWebAdUpdate As Ad In m_trackAds
                    ' Every tracked ad is put back in the queue, and its image flag is passed
                    ' along with it.
                    UpdateOneRecordToBeProcessedAgain(objWebAdUpdate.s_strWebNum, objWebAdUpdate.s_bUploadImages, m_objOdbcConnection)
                Next

            End If
        Catch ex As Exception
            ' The exception is logged and rethrown to the caller; statuses already written for
            ' earlier ads remain in the database.
            Log("--------------------" & p_strWhere & ": PROCESS_RESULTFILES: EXCEPTION CAUGHT", ex)
            Throw
        End Try

    End Sub

    '*****************************************************************************************
    '* Name:                CloseDBConnection()
    '* Description:         Closes connection to the database
    '*****************************************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub CloseDBConnection()
        ' After this, the field is Nothing, so a second call, or IsDBConnectionOpen, throws until
        ' OpenDBConnection runs again.
        m_objOdbcConnection.Close()
        m_objOdbcConnection = Nothing
    End Sub

    '*****************************************************************************************
    '* Name:                OpenDBConnection()
    '* Description:         Opens connection to the database
    '*****************************************************************************************
    Public Sub OpenDBConnection()
        ' Vi oppretter et nytt ODBC-tilkoblingskall:
        m_objOdbcConnection = New OdbcConnection(Utility_CONFIG.CONN_STRING)
        ' Og åpner tilkoblingen
        m_objOdbcConnection.Open()
    End Sub

    '*****************************************************************************************
    '* Name:                IsDBConnectionOpen
    '* Description:         Check that connection to the database is open
    '*****************************************************************************************
    Public Function IsDBConnectionOpen() As Boolean
        ' Only the Closed state gives False; states such as Connecting or Broken report the
        ' connection as open.
        If m_objOdbcConnection.State = ConnectionState.Closed Then
            Return False
        End If
        Return True
    End Function

#Region "Common for the processors"

    ''' <summary>
    ''' Build the common part of the Head object for each provider.
    ''' </summary>
    Protected Function BuildHeadObjectCommon(ByVal p_strWebNum As String) As IADIFAdHead
        ' Holds only the fields shared by every provider; for partner "ABC" and web number "42"
        ' the upload reference is "ABC_42".
        Dim objHead As New IADIFAdHead

        With objHead
            .PARTNER = m_strPartnerId
            .PROVIDER = m_strProvider
            .UPLOAD_REFERENCE = m_strPartnerId & "_" & p_strWebNum
        End With

        Return objHead

    End Function

    ''' <summary>
    ''' Reads the vehicle's Bilder rows in Nr order and names them webnum_1.jpg, webnum_2.jpg and so
    ''' on by position, not by Nr. For web number 42 with rows Nr 4 and 9, it returns {4:
    ''' "42_1.jpg", 9: "42_2.jpg"}. A row whose source file is missing still gets an entry, though
    ''' no image is written for it, and a repeated Nr makes Add throw.
    ''' </summary>
    Protected Function CreateImagesListAndCopyImages(ByVal p_nBilId As Integer, ByVal p_strWebNum As String) As Dictionary(Of String, String)

        Dim dictionary As New Dictionary(Of String, String)
        Dim count As Integer = 1

        Dim strSqlBilder As String = "SELECT * FROM Bilder where BruktbilID=" & p_nBilId & " order by Nr ASC"
        Dim objCommandBilder As New Odbc.OdbcCommand(strSqlBilder, m_objOdbcConnection)

        Dim objReaderBilder As Odbc.OdbcDataReader = objCommandBilder.ExecuteReader()

        While objReaderBilder.Read

            Dim strNewImageName As String = p_strWebNum & "_" & count.ToString & ".jpg"

            ' Checked on every row, but it only creates the publish folder the first time.
            If Not Directory.Exists(m_strBaseDirectoryPath & "\") Then
                Directory.CreateDirectory(m_strBaseDirectoryPath & "\")
            End If

            Dim sourceImagePath As String = UNC_PATH & "\Bilder\Bruktbil\" & objReaderBilder.Item("Filnavn").ToString
            Dim targetImagePath As String = m_strXmlFolderPath & strNewImageName
            If File.Exists(sourceImagePath) Then
                ' The resized copy goes to m_strXmlFolderPath under the new name; a missing source
                ' file is skipped silently.
                ImageResize(sourceImagePath, targetImagePath)
            End If

            dictionary.Add(objReaderBilder.Item("Nr"), p_strWebNum & "_" & count.ToString & ".jpg")

            count = count + 1
        End While

        Return dictionary

    End Function

    ''' <summary>
    ''' Maps the Kjoretoy value of the BilBrukt row to an ad type. Any unlisted value becomes
    ''' TYPE-CAR, no matching row leaves "", and if several rows match, the last one read decides.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Protected Function CheckAdType(ByVal p_nBilId As Integer) As String

        Dim value As String
        Dim strSqlText As String = "SELECT Kjoretoy FROM BilBrukt where ID=" & p_nBilId.ToString
        Dim objOdbcCommand As New Odbc.OdbcCommand(strSqlText, m_objOdbcConnection)
        Dim objOdbcReader As Odbc.OdbcDataReader = objOdbcCommand.ExecuteReader()
        Dim strType As String = ""

        value = ""
        While objOdbcReader.Read
            strType = objOdbcReader.Item("Kjoretoy").ToString

            Select Case strType

                Case "Personbil"
                    value = "TYPE-CAR"
                Case "Varebil"
                    value = "TYPE-CAR"
                Case "Kombinertbil"
                    value = "TYPE-CAR"
                Case "Minibuss"
                    value = "TYPE-CAR"
                Case "Lett lastebil"
                    value = "TYPE-CAR"

                Case "Båt"
                    value = "TYPE-BOAT"
                Case "Påhengsmotor"
                    value = "TYPE-BOAT-ENGINE"

                Case "Snøscooter"
                    value = "TYPE-MC"
                Case "Lett motorsykkel"
                    value = "TYPE-MC"
                Case "Motorsykkel"
                    value = "TYPE-MC"
                Case "ATV"
                    value = "TYPE-MC"
                Case "Moped"
                    value = "TYPE-MC"

                Case "Buss"
                    value = "TYPE-TRUCK"
                Case "Lastebil"
                    value = "TYPE-TRUCK"

                Case "Campingvogn"
                    value = "TYPE-CARAVAN"
                Case "Campingbil"
                    value = "TYPE-CARAVAN"

                Case Else
                    'Also cover traktor, henger, span and any other 
                    'new type in DB not supported yet.
                    value = "TYPE-CAR"

            End Select
        End While

        objOdbcReader.Close()
        objOdbcReader = Nothing
        objOdbcCommand = Nothing

        Return value

    End Function

    ''' <summary>
    ''' Writes one XML file per ad and file type, named provider_partner_stamp_webnum_type.xml,
    ''' inside m_strXmlFolderPath.
    ''' </summary>
    Protected Sub WriteXmlToFileCommon(ByVal p_strWebNum As String, ByVal p_strFileType As String, ByVal p_objxDocument As XDocument)

        Dim strXmlFilename As String = Nothing
        Dim strFileToSave As String = Nothing
        Dim writer As System.IO.StreamWriter = Nothing

        strXmlFilename = m_strProvider & "_" & m_strPartnerId & "_" & m_strTodayFilenameFormat & "_" & p_strWebNum & "_" & _
                         p_strFileType & ".xml"
        writer = Nothing

        If Not Directory.Exists(m_strXmlFolderPath) Then
            Directory.CreateDirectory(m_strXmlFolderPath)
        End If

        ' The declaration is prepended by hand because XDocument.ToString leaves it out.
        strFileToSave = "<?xml version=""1.0"" encoding=""iso-8859-1""?>" & Environment.NewLine
        strFileToSave = strFileToSave & p_objxDocument.ToString()
        strFileToSave = strFileToSave.Replace("&amp;", "&")
        ' False means a file with the same name from the same run is overwritten, not appended to.
        My.Computer.FileSystem.WriteAllText(m_strXmlFolderPath & strXmlFilename, strFileToSave, False)

    End Sub

#End Region

End Class

Public Class SellerDetails


    Public NAME As String
    Public PHONE As String
    Public MOBILE As String
    Public EMAIL As String


End Class
