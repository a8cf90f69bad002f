' Stand-in for the outside servers that BradeNor talks to, apart from FTP and mail:
' - the maker's web site (LEGAL_VALUES.xml, VERSIONS.txt and the downloads WebAdUpdate, BradeNor
'   and BelvevoServiceControl) and FINN's statistics, as an HttpListener on port 8089 that the
'   program reaches as its http_proxy;
' - the import side of AUTODB, FINN and ZETT: it reads each zip that appears in a marketplace's FTP
'   folder new/, writes result/<zip name>.result.xml and moves the zip to done/.
' Runs until killed. Argument: the stubs folder. Environment: BRADENOR_RUN.

Module StandIns

    Private m_strStubs As String
    Private m_strRun As String = Environment.GetEnvironmentVariable("BRADENOR_RUN")
    Private m_objListener As New HttpListener

    Sub Main(ByVal p_strArgs() As String)
        m_strStubs = p_strArgs(0)
        ' "*" takes any host name, as the proxied requests carry the real site's name.
        m_objListener.Prefixes.Add("http://*:8089/")
        m_objListener.Start()
        Dim objThread As New Threading.Thread(AddressOf ServeHttp)
        objThread.Start()

        ' The import side: about once a second, every zip in new/ of each marketplace.
        While True
            For Each strMarket As String In {"AUTODB", "FINN", "ZETT"}
                Try
                    For Each strZip As String In Directory.GetFiles(Path.Combine(m_strRun, "ftp", strMarket, "new"), "*.zip")
                        Try
                            ImportZip(strMarket, strZip)
                        Finally
                            Dim strDone As String = Path.Combine(m_strRun, "ftp", strMarket, "done", Path.GetFileName(strZip))
                            File.Delete(strDone)
                            File.Move(strZip, strDone)
                        End Try
                    Next
                Catch ex As Exception
                    Console.WriteLine("IMPORT " & strMarket & " FAILED " & ex.ToString)
                End Try
            Next
            Threading.Thread.Sleep(1000)
        End While
    End Sub

    ''' <summary>
    ''' Answers the proxied requests one at a time: a known address gets its file, anything else 404.
    ''' </summary>
    Private Sub ServeHttp()
        While True
            Dim objContext As HttpListenerContext = m_objListener.GetContext()
            Try
                Dim strPath As String = objContext.Request.Url.AbsolutePath
                Dim strFile As String = ""
                Select Case strPath
                    Case "/WebAdServer/LEGAL_VALUES.xml", "/BradeNor/VERSIONS.txt"
                        ' A run's or test's own copy wins over the one kept in stubs/http.
                        strFile = Path.Combine(m_strRun, "http", Path.GetFileName(strPath))
                        If Not File.Exists(strFile) Then strFile = Path.Combine(m_strStubs, "http", Path.GetFileName(strPath))
                    Case "/BradeNor/WebAdUpdate", "/BradeNor/BradeNor", "/BradeNor/BelvevoServiceControl"
                        strFile = Path.Combine(m_strStubs, "Recorder", "bin", "Debug", "net48", "Recorder.exe")
                    Case "/finn/import/statistics"
                        strFile = Path.Combine(m_strRun, "http", "statistics", objContext.Request.QueryString("partner") & ".xml")
                End Select
                If strFile <> "" AndAlso File.Exists(strFile) Then
                    Dim bytes() As Byte = File.ReadAllBytes(strFile)
                    objContext.Response.ContentLength64 = bytes.Length
                    objContext.Response.OutputStream.Write(bytes, 0, bytes.Length)
                Else
                    objContext.Response.StatusCode = 404
                End If
                Console.WriteLine("HTTP " & objContext.Request.RawUrl & " " & objContext.Response.StatusCode)
                objContext.Response.Close()
            Catch ex As Exception
                Console.WriteLine("HTTP FAILED " & ex.ToString)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Reads the ads of one uploaded zip in the marketplace's feed format and writes the result
    ''' file: one Ad per order number with the worst status of its entries.
    ''' </summary>
    Private Sub ImportZip(ByVal p_strMarket As String, ByVal p_strZip As String)
        Dim dictStatus As New Dictionary(Of String, Integer)
        Using objZip As New ZipArchive(File.OpenRead(p_strZip))
            Dim listJpg As List(Of String) = objZip.Entries.Select(Function(e) e.Name).Where(Function(n) n.ToLower.EndsWith(".jpg")).ToList
            For Each objEntry As ZipArchiveEntry In objZip.Entries.Where(Function(e) e.Name.ToLower.EndsWith(".xml"))
                Dim xRoot As XElement = ReadXml(objEntry)
                Select Case p_strMarket
                    Case "AUTODB"
                        For Each xAd As XElement In xRoot.Elements("Ad")
                            Note(dictStatus, listJpg, xAd, Value(xAd, "Id"), Value(xAd, "Status") = "Active", "Make", "Model", "Price")
                        Next
                    Case "FINN"
                        ' One file per ad and kind: ..._<webnum>_<KIND>.xml. The boat names its make,
                        ' model and price BOAT_MAKE, BOAT_MODEL and AMOUNT; the media order only pictures.
                        Dim strKind As String = Path.GetFileNameWithoutExtension(objEntry.Name).Split("_"c).Last
                        Note(dictStatus, listJpg, xRoot, Value(xRoot, "ORDERNO"), {"CAR", "MC", "BOAT", "MMO"}.Contains(strKind), _
                             If(strKind = "MMO", New String() {}, If(strKind = "BOAT", {"BOAT_MAKE", "BOAT_MODEL", "AMOUNT"}, {"MAKE", "MODEL", "TOTAL"})))
                    Case "ZETT"
                        For Each xAd As XElement In xRoot.DescendantsAndSelf().Where(Function(x) {"ZETTCAR", "ZETTMC", "ZETTBOAT", "ZETTSTOP"}.Contains(x.Name.LocalName))
                            Note(dictStatus, listJpg, xAd, Value(xAd, "AdReference"), xAd.Name.LocalName <> "ZETTSTOP", "make", "model", "price")
                        Next
                End Select
            Next
        End Using

        Dim strResult As String = Path.Combine(m_strRun, "ftp", p_strMarket, "result", Path.GetFileName(p_strZip) & ".result.xml")
        Dim xResult As New XElement("Result", dictStatus.Select(Function(kv) _
            New XElement("Ad", New XElement("AdId", kv.Key), _
                               New XElement("ResultStatus", {"OK", "WARNING", "ERROR"}(kv.Value)), _
                               New XElement("Url", "http://www." & p_strMarket.ToLower & ".example/ad/" & kv.Key))))
        ' Written aside and moved in, so that a download never sees half a file.
        xResult.Save(strResult & ".part")
        File.Delete(strResult)
        File.Move(strResult & ".part", strResult)
        Console.WriteLine("IMPORT " & p_strZip & " " & String.Join(" ", dictStatus.Select(Function(kv) kv.Key & "=" & kv.Value)))
    End Sub

    ''' <summary>
    ''' Parses a feed file as the program writes it: "&amp;" may stand bare and the declared
    ''' encoding need not match the bytes, so the declaration is dropped and bare ampersands escaped.
    ''' </summary>
    Private Function ReadXml(ByVal p_objEntry As ZipArchiveEntry) As XElement
        Dim strXml As String
        Using objReader As New StreamReader(p_objEntry.Open(), Text.Encoding.UTF8, True)
            strXml = objReader.ReadToEnd()
        End Using
        strXml = Regex.Replace(strXml, "^\s*<\?xml[^>]*\?>", "")
        strXml = Regex.Replace(strXml, "&(?!#?\w+;)", "&amp;")
        Return XElement.Parse(strXml)
    End Function

    ''' <summary>
    ''' Trimmed text of the first element named p_strName at or below p_xElement, "" if none.
    ''' </summary>
    Private Function Value(ByVal p_xElement As XElement, ByVal p_strName As String) As String
        Dim xFound As XElement = p_xElement.DescendantsAndSelf().FirstOrDefault(Function(x) x.Name.LocalName = p_strName)
        Return If(xFound Is Nothing, "", xFound.Value.Trim)
    End Function

    ''' <summary>
    ''' Records the status of one ad entry: 2 (ERROR) when an active entry lacks one of
    ''' p_strFields, 1 (WARNING) when it names a .jpg that is not in the zip, else 0 (OK).
    ''' </summary>
    Private Sub Note(ByVal p_dictStatus As Dictionary(Of String, Integer), ByVal p_listJpg As List(Of String), ByVal p_xAd As XElement, _
                     ByVal p_strOrderNo As String, ByVal p_bActive As Boolean, ByVal ParamArray p_strFields() As String)
        If p_strOrderNo = "" Then Return
        Dim nStatus As Integer = 0
        If p_bActive Then
            Dim listValues As IEnumerable(Of String) = p_xAd.DescendantsAndSelf().Where(Function(x) Not x.HasElements).Select(Function(x) x.Value.Trim) _
                .Concat(p_xAd.DescendantsAndSelf().Attributes().Select(Function(a) a.Value.Trim))
            If p_strFields.Any(Function(f) Value(p_xAd, f) = "") Then
                nStatus = 2
            ElseIf listValues.Any(Function(v) v.ToLower.EndsWith(".jpg") AndAlso Not p_listJpg.Contains(Path.GetFileName(v.Replace("\", "/")))) Then
                nStatus = 1
            End If
        End If
        Dim nOld As Integer = 0
        p_dictStatus.TryGetValue(p_strOrderNo, nOld)
        p_dictStatus(p_strOrderNo) = Math.Max(nOld, nStatus)
    End Sub

End Module
