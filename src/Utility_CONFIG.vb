' Loads the service's settings into module-level state and serves them to the rest of the program.
' SetUNCPathAndConnString reads config.xml two directories above GetMyDir to get a UNC folder,
' then builds an ODBC connection string to the .mdb file in that folder. Refresh opens one
' connection with the string already held, so SetUNCPathAndConnString must have run before the
' first Refresh. Over that connection, Refresh fills the "Gjelder.Navn" dictionary, the company
' name, the per-channel department data, the partner-id logging strings and the licence fields.
' CONFIG, CONFIG_RET_BLANK and CONFIG_EX read that dictionary and differ only in how they treat a
' missing key. DownloadAndTestLegalXML blocks until a remote XML file loads and passes a probe
' check.
Imports System.Data.Odbc
Imports System.IO
Imports System.Text

Public Module Utility_CONFIG

    ''' <summary>
    ''' Keys are "Gjelder.Navn" from WebAdConfig. Refresh replaces the dictionary, and ConfigDispose
    ''' sets it to Nothing.
    ''' </summary>
    Private m_CONFIG As Dictionary(Of String, String)

    Private m_APPLICATION_MODUS As String

    Private m_UNC_PATH As String
    Private m_CONN_STRING As String
    Private m_COMPANY_NAME As String
    Private m_Hostname As String
    Private m_KundeNr As String
    Private m_TBVersion As String
    Private m_AntBrukere As String

    Private m_Log_FINN_partnerids As String
    Private m_Log_ZETT_partnerids As String
    Private m_Log_AUTODB_partnerids As String


    ''' <summary>
    ''' The three channels each have a use-flag, a departments map and a partner-id map. They are
    ''' Nothing or False until Refresh runs SetDepartmentInfo.
    ''' </summary>
    Private m_FINN_USE_DEPARTMENTS As Boolean
    Private m_FINN_DEPARTMENTS As Dictionary(Of String, String)
    Private m_FINN_DISTINCT_PARTNERIDS As Dictionary(Of String, List(Of String))

    Private m_AUTODB_USE_DEPARTMENTS As Boolean
    Private m_AUTODB_DEPARTMENTS As Dictionary(Of String, String)
    Private m_AUTODB_DISTINCT_PARTNERIDS As Dictionary(Of String, List(Of String))

    Private m_ZETT_USE_DEPARTMENTS As Boolean
    Private m_ZETT_DEPARTMENTS As Dictionary(Of String, String)
    Private m_ZETT_DISTINCT_PARTNERIDS As Dictionary(Of String, List(Of String))

    Private m_LEGAL_VALUES_XML As Xml.XmlDocument

    Public ReadOnly Property UNC_PATH() As String
        Get
            Return m_UNC_PATH
        End Get
    End Property


    Public ReadOnly Property CONN_STRING() As String
        Get
            Return m_CONN_STRING
        End Get
    End Property


    Public ReadOnly Property COMPANY_NAME() As String
        Get
            Return m_COMPANY_NAME
        End Get
    End Property


    Public ReadOnly Property Hostname() As String
        Get
            Return m_Hostname
        End Get
    End Property


    Public ReadOnly Property KundeNr() As String
        Get
            Return m_KundeNr
        End Get
    End Property


    Public ReadOnly Property TBVersion() As String
        Get
            Return m_TBVersion
        End Get
    End Property


    Public ReadOnly Property AntBrukere() As String
        Get
            Return m_AntBrukere
        End Get
    End Property

    Public ReadOnly Property FINN_USE_DEPARTMENTS() As Boolean
        Get
            Return m_FINN_USE_DEPARTMENTS
        End Get
    End Property

    Public ReadOnly Property FINN_DEPARTMENTS() As Dictionary(Of String, String)
        Get
            Return m_FINN_DEPARTMENTS
        End Get
    End Property

    Public ReadOnly Property FINN_DISTINCT_PARTNERIDS() As Dictionary(Of String, List(Of String))
        Get
            Return m_FINN_DISTINCT_PARTNERIDS
        End Get

    End Property


    Public ReadOnly Property AUTODB_USE_DEPARTMENTS() As Boolean
        Get
            Return m_AUTODB_USE_DEPARTMENTS
        End Get
    End Property

    Public ReadOnly Property AUTODB_DEPARTMENTS() As Dictionary(Of String, String)
        Get
            Return m_AUTODB_DEPARTMENTS
        End Get
    End Property

    Public ReadOnly Property AUTODB_DISTINCT_PARTNERIDS() As Dictionary(Of String, List(Of String))
        Get
            Return m_AUTODB_DISTINCT_PARTNERIDS
        End Get
    End Property


    Public ReadOnly Property ZETT_USE_DEPARTMENTS() As Boolean
        Get
            Return m_ZETT_USE_DEPARTMENTS
        End Get
    End Property

    Public ReadOnly Property ZETT_DEPARTMENTS() As Dictionary(Of String, String)
        Get
            Return m_ZETT_DEPARTMENTS
        End Get
    End Property

    Public ReadOnly Property ZETT_DISTINCT_PARTNERIDS() As Dictionary(Of String, List(Of String))
        Get
            Return m_ZETT_DISTINCT_PARTNERIDS
        End Get
    End Property

    Public ReadOnly Property LEGAL_VALUES_XML() As Xml.XmlDocument
        Get
            Return m_LEGAL_VALUES_XML
        End Get
    End Property

    Public ReadOnly Property Log_FINN_partnerids() As String
        Get
            Return m_Log_FINN_partnerids
        End Get
    End Property

    Public ReadOnly Property Log_ZETT_partnerids() As String
        Get
            Return m_Log_ZETT_partnerids
        End Get
    End Property

    Public ReadOnly Property Log_AUTODB_partnerids() As String
        Get
            Return m_Log_AUTODB_partnerids
        End Get
    End Property

    ''' <summary>
    ''' This is the only writable setting, and nothing in this module assigns it.
    ''' </summary>
    Public Property APPLICATION_MODUS() As String
        Get
            Return m_APPLICATION_MODUS
        End Get
        Set(ByVal value As String)
            m_APPLICATION_MODUS = value
        End Set
    End Property

    ''' <summary>
    ''' Does not return until a load passes TestDownloadLegalXML. Each failed or throwing attempt is
    ''' logged and followed by SleepMinutes(60), so the caller can be held for hours.
    ''' </summary>
    Public Sub DownloadAndTestLegalXML()

        Dim strFile As String = "http://www.webadserver.example/WebAdServer/LEGAL_VALUES.xml"

        Dim bIsDownloaded As Boolean = False

        ' One document object is reused, and each Load replaces its contents. LEGAL_VALUES_XML may
        ' therefore hold a document that failed the probe until the retry succeeds.
        m_LEGAL_VALUES_XML = New Xml.XmlDocument

        While Not bIsDownloaded

            Try

                m_LEGAL_VALUES_XML.Load(strFile)

                ' A file can load and still count as a failure when its content does not map the
                ' probe values.
                bIsDownloaded = TestDownloadLegalXML()

                If Not bIsDownloaded Then
                    Log("--LEGAL_VALUES.xml ble ikke lastet ned OK. Sover i en time og proever aa laste ned igjen", Nothing)
                    SleepMinutes(60)
                End If

            Catch ex As Exception
                Log("--Exception fanget ved nedlastning av LEGAL_VALUES.xml. Sover i en time og proever aa laste ned igjen MESSAGE: " & ex.Message, Nothing)
                bIsDownloaded = False
                SleepMinutes(60)

            End Try

        End While

    End Sub

    ''' <summary>
    ''' A sanity probe: it passes only when the make "Skoda" maps to "skoda" and the colour "Rød"
    ''' maps to "red". The match is case-sensitive.
    ''' </summary>
    Private Function TestDownloadLegalXML() As Boolean

        Dim bIsOk As Boolean = False
        Dim strmerke As String = ""
        Dim strVerdi As String = ""

        strmerke = GetValueFromXML("finn_ad", "/LEGALVALUES/CAR/CAR_MAKE/M[@name='Skoda']", "M", Nothing, True)

        strVerdi = GetValueFromXML("finn_ad", "/LEGALVALUES/CAR/CAR_EXTERIOR_COLOURMAIN/COLOURMAIN[@name='Rød']", "COLOURMAIN", Nothing, True)

        If strmerke = "skoda" And strVerdi = "red" Then
            bIsOk = True
        End If

        Return bIsOk

    End Function

    ' --------------------------------------------------------------------------------------------------------------------------------------------

    <System.Diagnostics.DebuggerStepThrough()>
    Public Function [CONFIG](ByVal p_strName As String) As String
        Dim strReturn As String = ""
        Try
            ' A missing key throws KeyNotFoundException, and a missing dictionary (before Refresh
            ' or after ConfigDispose) throws NullReferenceException. Both are caught.
            strReturn = m_CONFIG.Item(p_strName)
        Catch ex As Exception
            ' Appends one line to FATALE.txt in GetMyDir for each failed lookup. The caller still
            ' gets "".
            My.Computer.FileSystem.WriteAllText(GetMyDir() & "\FATALE.txt", "FATALE ERROR CONFIG : " & p_strName & " not found!", True)
        End Try
        Return strReturn
    End Function

    ' --------------------------------------------------------------------------------------------------------------------------------------------

    <System.Diagnostics.DebuggerStepThrough()>
    Public Function [CONFIG_RET_BLANK](ByVal p_strName As String) As String
        Dim strReturn As String = ""
        Try
            ' Any failure, including a Nothing dictionary, silently gives "".
            strReturn = m_CONFIG.Item(p_strName)
        Catch ex As Exception
            strReturn = ""
        End Try
        Return strReturn
    End Function


    ' --------------------------------------------------------------------------------------------------------------------------------------------

    <System.Diagnostics.DebuggerStepThrough()>
    Public Function [CONFIG_EX](ByVal p_strName As String) As String
        Dim strReturn As String = ""
        Try
            strReturn = m_CONFIG.Item(p_strName)
        Catch ex As KeyNotFoundException

            Try
                Dim parts() As String = p_strName.Split("."c)
                ' Falls back to the DEFAULT entry with the same second segment, e.g. "ZETT.Url"
                ' falls back to "DEFAULT.Url". For "A.B.C" only "B" is used. A name without a dot
                ' throws IndexOutOfRangeException here, and that exception is not caught.
                strReturn = m_CONFIG.Item("DEFAULT." & parts(1))
            Catch ex2 As KeyNotFoundException
                ' Only when both the key and its DEFAULT are missing does it log and return "". A
                ' Nothing dictionary is not caught by either handler.
                My.Computer.FileSystem.WriteAllText(GetMyDir() & "\FATALE.txt", "FATAL ERROR CONFIG_EX : " & p_strName & " not found! and no DEFAULT defined", True)
            End Try

        End Try
        Return strReturn
    End Function


    Public Sub Refresh()
        m_CONFIG = Nothing
        m_CONFIG = New Dictionary(Of String, String)
        ' This uses the connection string from before this Refresh. The SetUNCPathAndConnString
        ' call below only affects connections opened afterwards.
        Dim odbcConn As New OdbcConnection(CONN_STRING)
        odbcConn.Open()

        Try
            ' The order matters. Config rows must load before the partner-id logging is built, and
            ' the shared connection is closed in Finally even if a step throws.
            SetUNCPathAndConnString()
            PopulateConfigFromDB(odbcConn)
            SetCompanyName(odbcConn)
            SetDepartmentValues(odbcConn)
            AddLoggingPartnerinfoToConfig()
            SetCustomerInfoLogging(odbcConn)
        Finally
            odbcConn.Close()
            odbcConn = Nothing
        End Try

    End Sub

    Private Sub SetCustomerInfoLogging(ByVal p_conn As OdbcConnection)

        Dim odbcCmd As OdbcCommand
        Dim odbcReader As OdbcDataReader
        Dim strSql As String
        Try
            ' The host name is set before the query, so it is filled in even when the Lisens read
            ' fails.
            m_Hostname = Net.Dns.GetHostName()
            strSql = "select * from Lisens"
            odbcCmd = New OdbcCommand(strSql, p_conn)
            odbcReader = odbcCmd.ExecuteReader()

            ' Every row overwrites the fields, so with several Lisens rows the last one wins. An
            ' exception leaves the fields with whatever was set so far, or their earlier values.
            While odbcReader.Read()
                m_KundeNr = Trim(CStr(odbcReader.Item("Knr")))
                m_AntBrukere = Trim(CStr(odbcReader.Item("Brukere")))
                ' Major, Minor and Rev are joined with dots, e.g. 5, 2 and 13 give "5.2.13".
                m_TBVersion = Trim(CStr(odbcReader.Item("Major"))) & "." & Trim(CStr(odbcReader.Item("Minor"))) & "." & Trim(CStr(odbcReader.Item("Rev")))
            End While

        Catch ex As Exception

        End Try

    End Sub

    Public Sub SetUNCPathAndConnString()
        m_UNC_PATH = ""
        ' Both values are cleared first. SetConnectionString depends on the UNC path that
        ' ReadConfigXMLAndSetUNCPath has just set.
        m_CONN_STRING = ""
        ReadConfigXMLAndSetUNCPath()
        SetConnectionString()
    End Sub

    Public Sub SetCompanyName(Optional ByVal p_conn As OdbcConnection = Nothing)

        Dim bCreateConnInFunction As Boolean = False
        Dim strTmp As String

        ' Opens and closes its own connection only when called without one. A connection passed in
        ' is left open for the caller.
        If p_conn Is Nothing Then
            bCreateConnInFunction = True
            p_conn = New OdbcConnection(CONN_STRING)
            p_conn.Open()
        End If

        strTmp = GetCompanyName(p_conn)

        ' Turns the name into a file-name-like token. Spaces and hyphens become underscores, and
        ' Å/Æ/Ø (upper and lower case) become two ASCII letters each. For example, "Bil-Ø AS"
        ' becomes "Bil_Ø_AS", then "Bil_OE_AS".
        strTmp = strTmp.Replace(" ", "_")
        strTmp = strTmp.Replace("-", "_")

        strTmp = strTmp.Replace("Å", "AA")
        strTmp = strTmp.Replace("Æ", "AE")
        strTmp = strTmp.Replace("Ø", "OE")
        strTmp = strTmp.Replace("å", "aa")
        strTmp = strTmp.Replace("æ", "ae")
        strTmp = strTmp.Replace("ø", "oe")

        m_COMPANY_NAME = strTmp

        If bCreateConnInFunction Then
            p_conn.Close()
            p_conn = Nothing
        End If


    End Sub

    Public Sub AddLoggingPartnerinfoToConfig()
        m_Log_FINN_partnerids = GetPartnerIDInfoFINN()
        m_Log_ZETT_partnerids = GetPartnerIDInfoZETT()
        m_Log_AUTODB_partnerids = GetPartnerIDInfoAUTODB()
    End Sub

    Private Sub SetDepartmentValues(ByVal p_conn As OdbcConnection)

        ' Resets all channel data first. If a lookup in SetDepartmentInfo throws, the channels not
        ' yet reached keep these defaults instead of values from an earlier Refresh.
        m_FINN_USE_DEPARTMENTS = False
        m_FINN_DEPARTMENTS = Nothing
        m_FINN_DISTINCT_PARTNERIDS = Nothing

        m_AUTODB_USE_DEPARTMENTS = False
        m_AUTODB_DEPARTMENTS = Nothing
        m_AUTODB_DISTINCT_PARTNERIDS = Nothing

        m_ZETT_USE_DEPARTMENTS = False
        m_ZETT_DEPARTMENTS = Nothing
        m_ZETT_DISTINCT_PARTNERIDS = Nothing

        SetDepartmentInfo(p_conn)
    End Sub

    Private Sub SetDepartmentInfo(ByVal p_conn As OdbcConnection)

        ' Each channel is filled in turn as flag, departments, then distinct partner ids.
        ' FindDistinctPartnerids is called without the connection.
        m_FINN_USE_DEPARTMENTS = UseDepartments("FINN", p_conn)
        m_FINN_DEPARTMENTS = FindDepartments("FINN", p_conn)

        m_FINN_DISTINCT_PARTNERIDS = FindDistinctPartnerids("FINN")

        m_AUTODB_USE_DEPARTMENTS = UseDepartments("AUTODB", p_conn)
        m_AUTODB_DEPARTMENTS = FindDepartments("AUTODB", p_conn)
        m_AUTODB_DISTINCT_PARTNERIDS = FindDistinctPartnerids("AUTODB")


        m_ZETT_USE_DEPARTMENTS = UseDepartments("ZETT", p_conn)
        m_ZETT_DEPARTMENTS = FindDepartments("ZETT", p_conn)
        m_ZETT_DISTINCT_PARTNERIDS = FindDistinctPartnerids("ZETT")

    End Sub

    Private Sub SetConnectionString()

        Dim strFilename As String = ""
        Dim bExists As Boolean
        Dim dtTime As Date

        ' Tries both capitalisations of the file name. This matters only where file lookup is
        ' case-sensitive.
        If File.Exists(m_UNC_PATH & "\Belvevo.mdb") Then
            strFilename = "\Belvevo.mdb"
        ElseIf File.Exists(m_UNC_PATH & "\belvevo.mdb") Then
            strFilename = "\belvevo.mdb"
        Else
            bExists = False
            ' Polls for the file without limit. Every round appends a timestamped line to
            ' MDB_NOT_FOUND.txt and calls SleepMinutes(10), so startup blocks until the file
            ' appears.
            While bExists = False
                dtTime = DateTime.Now
                My.Computer.FileSystem.WriteAllText(GetMyDir() & "\MDB_NOT_FOUND.txt", dtTime.ToString & " Sleep for 10 then try to connect again.." & vbCrLf & vbCrLf, True)
                SleepMinutes(10)
                If File.Exists(m_UNC_PATH & "\Belvevo.mdb") Then
                    strFilename = "\Belvevo.mdb"
                    bExists = True
                ElseIf File.Exists(m_UNC_PATH & "\belvevo.mdb") Then
                    strFilename = "\belvevo.mdb"
                    bExists = True
                End If

            End While
        End If

        ' Uses the Access ODBC driver, with a workgroup file (.mdw) in the same UNC folder and a
        ' fixed user.
        m_CONN_STRING = "Driver={Microsoft Access Driver (*.mdb)};Dbq=" &
            m_UNC_PATH & strFilename & ";SystemDB=" &
            m_UNC_PATH & "\Belvevo.mdw;UID=BelvevoSystem;Pwd=YOUR_DB_PASSWORD;"

    End Sub

    Private Sub PopulateConfigFromDB(ByVal p_conn As OdbcConnection)

        Dim strSql As String
        Dim strGjelder As String
        Dim strNavn As String
        Dim strVerdi As String
        Dim odbcCommand As OdbcCommand
        Dim odbcReader As OdbcDataReader

        strSql = "select * from WebAdConfig"
        odbcCommand = New OdbcCommand(strSql, p_conn)
        odbcReader = odbcCommand.ExecuteReader()

        While odbcReader.Read()

            ' Gjelder and Navn are trimmed before forming the key, so surrounding spaces do not
            ' create distinct keys. A NULL Verdi is stored as "".
            strGjelder = Trim(CStr(odbcReader.Item("Gjelder")))
            strNavn = Trim(CStr(odbcReader.Item("Navn")))

            strVerdi = ""

            If odbcReader.Item("Verdi").Equals(DBNull.Value) Then
                strVerdi = ""
            Else
                strVerdi = Trim(CStr(odbcReader.Item("Verdi")))
            End If

            Try
                ' On duplicate keys the first row read wins and the later one is only logged. Any
                ' other failure while adding is silently skipped.
                m_CONFIG.Add(strGjelder & "." & strNavn, strVerdi)
            Catch ex As ArgumentException
                Log("Config key defined twice for " & strGjelder & "." & strNavn, Nothing)
            Catch ex As Exception
            End Try

        End While

        odbcReader.Close()
        odbcReader = Nothing
        odbcCommand = Nothing

    End Sub

    Public Sub ConfigDispose()

        ' After this, CONFIG and CONFIG_RET_BLANK return "" and CONFIG_EX throws
        ' NullReferenceException until the next Refresh.
        m_CONFIG = Nothing

    End Sub

    Public Sub ReadConfigXMLAndSetUNCPath()

        Try

            Dim strMyDir As String = GetMyDir()
            Dim arrTmp() As String = strMyDir.Split("\"c)

            Dim sbTmp As New Text.StringBuilder

            Dim i As Integer

            ' Drops the last two backslash-separated segments of GetMyDir. For example,
            ' "C:\App\Svc\bin" splits into four parts, i runs 0 to 1, and the file looked for is
            ' "C:\App\config.xml".
            For i = 0 To UBound(arrTmp) - 2
                sbTmp.Append(arrTmp(i))
                sbTmp.Append("\")
            Next

            Dim strFilename As String = sbTmp.ToString() & "config.xml"

            Dim doc As New Xml.XmlDocument()

            doc.Load(strFilename)
            Dim strUNC As String = ""

            Dim node As Xml.XmlNode

            ' Only the first unc element whose navn is "Belvevo" is used; with no match the path
            ' stays "". An unc element lacking a navn or path child throws NullReferenceException.
            For Each node In doc.GetElementsByTagName("unc")

                ' An unc element with no navn or path child throws NullReferenceException, which
                ' is not caught here.
                If node("navn").InnerText = "Belvevo" Then
                    strUNC = node("path").InnerText
                    Exit For
                End If

            Next

            ' With no matching unc element the path is "". The .mdb lookup then targets
            ' "\Belvevo.mdb" at the drive root.
            m_UNC_PATH = strUNC

        Catch ex As FileNotFoundException

            My.Computer.FileSystem.WriteAllText(GetMyDir() & "\CONFIG_XML_NOT_FOUND.txt", "Exception i ReadConfigXMLAndSetUNCPath... stopping service..." & ex.ToString & vbCrLf & vbCrLf, True)
            Environment.Exit(0)

        End Try

    End Sub

End Module
