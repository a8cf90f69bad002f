' Shared helpers for an ad export. They encode text for web output and convert between a numeric
' WebAdID and its zero-padded web number. They also read car, seller, contact and equipment data
' over ODBC, record the outcome of each partner operation on the WebAd row, and check partner
' configuration. The web number is the link between these parts: CalculateWebNumFromWebID pads an
' ID, and GetORDERNOForWebNum, UpdateOneRecordToBeProcessedAgain, ResultDBUpdate and
' ResultSetURLInDB all turn it back into a WebAdID with CalculateWebIDFromWebNum before they touch
' the table. Every database method uses the caller's OdbcConnection and never opens or closes it.
' GetSellerDetails, GetSellerUserName and GetORDERNOForWebNum run a second command while a reader
' is still open, so the connection must allow that.
Imports System.Collections.Generic
Imports System.Text
Imports System.Data.Odbc
Imports System.Web
Imports System.IO
Imports System.IO.StreamWriter
Imports System.Xml
Imports System.Reflection
Imports System.Diagnostics

Public Module Utility_ADS_GENERAL

    ''' <summary>
    ''' Encodes a string for web to make sure characters are displayed correctly
    ''' </summary>
    ''' <param name="p_strText"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 1 - som til nå ikke hadde noe bokstav med % foran
    ''' 3 - inneholdt ikke norske/danske/svenske tegn
    ''' </remarks>
    Public Function EncodeStringToWeb(ByVal p_strText As String) As String

        ' Each character is checked against eight characters. The six Nordic letters become
        ' decimal numeric character references, & becomes &amp; and ' becomes &apos;, and every
        ' other character is copied. For example, "Bø & co" becomes "B&#248; &amp; co". A null
        ' input throws at ToCharArray, and an empty string returns "".
        Dim bWasFound As Boolean
        Dim ch() As Char = p_strText.ToCharArray
        Dim sb As New StringBuilder
        Dim i As Integer

        ' UBound of an empty array is -1, so an empty input skips the loop entirely.
        For i = 0 To UBound(ch)
            bWasFound = False

            If ch(i) = "Å" Then
                sb.Append("&#197;")
                bWasFound = True
            End If

            If ch(i) = "Æ" Then
                sb.Append("&#198;")
                bWasFound = True
            End If

            If ch(i) = "Ø" Then
                sb.Append("&#216;")
                bWasFound = True
            End If

            If ch(i) = "å" Then
                sb.Append("&#229;")
                bWasFound = True
            End If

            If ch(i) = "æ" Then
                sb.Append("&#230;")
                bWasFound = True
            End If

            If ch(i) = "ø" Then
                sb.Append("&#248;")
                bWasFound = True
            End If

            If ch(i) = "&" Then
                sb.Append("&amp;")
                bWasFound = True
            End If

            If ch(i) = "'" Then
                sb.Append("&apos;")
                bWasFound = True
            End If

            ' The Ifs are independent, but each compares with a different character, so at most
            ' one matches. The flag keeps a replaced character from also being appended raw.
            If Not bWasFound Then
                sb.Append(ch(i))
            End If
        Next

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Some partners require modified description to look right
    ''' </summary>
    ''' <param name="p_strText"></param>
    ''' <returns></returns>
    Public Function EncodeDescriptionToWeb(ByVal p_strText As String) As String

        'SUBSTITUTE FOR CRLF
        Dim l_strTextTemp As String = p_strText.Replace(vbCrLf.ToString, "<br>")

        Dim bWasFound As Boolean
        ' Only CR+LF pairs became "<br>", and a lone CR or LF is left unchanged. Nothing but
        ' double quotes is escaped, so the "<br>" markup survives. For example, a line break
        ' followed by "x" in double quotes becomes <br>&quot;x&quot;.
        Dim ch() As Char = l_strTextTemp.ToCharArray
        Dim sb As New StringBuilder
        Dim i As Integer

        For i = 0 To UBound(ch)
            bWasFound = False
            ' Unlike EncodeStringToWeb, & and the Nordic letters pass through, so text that
            ' already holds entities is not escaped a second time.
            If ch(i) = """" Then
                sb.Append("&quot;")
                bWasFound = True
            End If

            If Not bWasFound Then
                sb.Append(ch(i))
            End If
        Next

        Return sb.ToString

    End Function

    <DebuggerStepThrough()> _
    Public Function CalculateWebNumFromWebID(ByVal p_nWebAdID As Int32) As String

        ' The ID is converted to its decimal text and then padded to at least six digits by
        ' magnitude. For example, 7 gives "000007" and 3522 gives "003522".
        Dim l_strWebNum As String = ""
        l_strWebNum = p_nWebAdID

        ''''''''''''''''''''''''''''''''''''''''''''''''
        'Introdusert februar 2009 ifm AutoTrader done
        'This is done to make sure that each number for each car is unique
        'This is important when a customer have two "equal cars".
        If p_nWebAdID < 10 Then
            l_strWebNum = "00000" & l_strWebNum
            Return l_strWebNum
        End If

        If p_nWebAdID < 100 Then
            l_strWebNum = "0000" & l_strWebNum
            Return l_strWebNum
        End If

        If p_nWebAdID < 1000 Then
            l_strWebNum = "000" & l_strWebNum
            Return l_strWebNum
        End If

        If p_nWebAdID < 10000 Then
            l_strWebNum = "00" & l_strWebNum
            Return l_strWebNum
        End If

        If p_nWebAdID < 100000 Then
            l_strWebNum = "0" & l_strWebNum
            Return l_strWebNum
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''

        Return l_strWebNum

    End Function

    <DebuggerStepThrough()> _
    Public Function CalculateWebIDFromWebNum(ByVal p_strWebNum As String) As String
        'nytt 20.okt -08 - gjør følgende:
        'WebAdID=73522, returnerer 3522

        Dim bLoop As Boolean
        ' This reverses the padding of CalculateWebNumFromWebID, but the result stays a string
        ' that callers pass to CInt. An empty web number skips the loop and returns "".
        Dim l_nStartFrom As Integer
        Dim l_strWebAdID As String

        l_strWebAdID = ""

        bLoop = True
        l_nStartFrom = 0

        ' Skips the leading zeros but the last character; "000042" stops at index 4, so
        ' Substring(4) gives "42", and "000000" gives "0".
        While (bLoop = True And l_nStartFrom < p_strWebNum.Length - 1)
            Dim l_strCharFound As String = ""
            l_strCharFound = p_strWebNum.Substring(l_nStartFrom, 1)
            If l_strCharFound = "0" Then
                l_nStartFrom = l_nStartFrom + 1
            Else
                bLoop = False
            End If
        End While

        'Remove leading zeroes
        l_strWebAdID = p_strWebNum.Substring(l_nStartFrom)
        Return l_strWebAdID


    End Function

#Region "GET/UPDATE DATA FROM DB"

    <DebuggerStepThrough()> _
    Public Function GetORDERNOForWebNum(ByVal p_strWebNum As String, ByVal p_conn As OdbcConnection) As String

        ' The order number comes from WebAd. When OrdreNummer is NULL or empty, the web number
        ' itself becomes the order number and is written back, so later calls read the stored
        ' value. A failed write-back is swallowed and the caller still gets the web number. With
        ' no matching row the result is "", and with several rows the last one wins.
        Dim l_Cmd As OdbcCommand
        Dim l_reader As OdbcDataReader
        Dim l_strSQL As String
        Dim l_strORDERNO As String
        Dim l_strWebAdID As String
        l_strWebAdID = CalculateWebIDFromWebNum(p_strWebNum)

        l_strORDERNO = ""
        l_strSQL = "SELECT OrdreNummer FROM WebAd WHERE WebAdID=?"

        l_Cmd = New OdbcCommand(l_strSQL, p_conn)
        ' CInt throws for a non-numeric ID before any query runs.
        l_Cmd.Parameters.AddWithValue("?", CInt(l_strWebAdID))
        l_reader = l_Cmd.ExecuteReader

        While l_reader.Read

            If l_reader("OrdreNummer").Equals(DBNull.Value) Then
                l_strORDERNO = p_strWebNum

                Try
                    ' The update runs on the same connection while l_reader is still open on the
                    ' current row.
                    UpdateORDERNOinDB(l_strWebAdID, p_strWebNum, p_conn)
                Catch ex As Exception

                End Try

            ElseIf CStr(l_reader("OrdreNummer")) = "" Then
                l_strORDERNO = p_strWebNum

                Try
                    UpdateORDERNOinDB(l_strWebAdID, p_strWebNum, p_conn)
                Catch ex As Exception

                End Try

            Else
                l_strORDERNO = CStr(l_reader("OrdreNummer"))
            End If

        End While

        l_reader.Close()
        l_reader = Nothing
        l_Cmd = Nothing

        Return l_strORDERNO

    End Function

    ''' <summary>
    ''' Update WebAd with value of ORDERNO
    ''' </summary>
    ''' <param name="p_strWebAdID"></param>
    ''' <param name="p_strWebNum"></param>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Sub UpdateORDERNOinDB(ByVal p_strWebAdID As String, ByVal p_strWebNum As String, ByVal p_conn As OdbcConnection)

        ' ODBC parameters are positional, so they must be added in the order of the ? markers: the
        ' order number first, then the WebAdID. The "?" names play no part in the matching.
        Dim l_Cmd As OdbcCommand
        Dim l_strSQL As String = ""

        l_strSQL = "UPDATE WebAd SET OrdreNummer=? where WebAdID=?"

        l_Cmd = New OdbcCommand(l_strSQL, p_conn)
        l_Cmd.Parameters.AddWithValue("?", p_strWebNum)
        l_Cmd.Parameters.AddWithValue("?", CInt(p_strWebAdID))
        l_Cmd.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Get list of all equipment for a given BilID
    ''' </summary>
    ''' <param name="p_strBilID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateEquipmentList(ByVal p_strBilID As String, ByVal p_conn As OdbcConnection) As Generic.List(Of String)

        ' The join links car and equipment, so the list holds one name per linked equipment row,
        ' in the order the database returns them. A car with no equipment gives an empty list, and
        ' a NULL Navn becomes "" through ToString.
        Dim l_Equipment As New Generic.List(Of String)

        Dim l_strSQL As String
        Dim l_Cmd As OdbcCommand
        Dim l_reader As OdbcDataReader
        l_strSQL = "Select BruktUtstyr.Navn FROM BruktUtstyr INNER JOIN Bruktbil_Utstyr ON BruktUtstyr.ID = Bruktbil_Utstyr.UtstyrID WHERE Bruktbil_Utstyr.BruktbilID=?"

        l_Cmd = New OdbcCommand(l_strSQL, p_conn)
        l_Cmd.Parameters.AddWithValue("?", CInt(p_strBilID))
        l_reader = l_Cmd.ExecuteReader

        While l_reader.Read
            l_Equipment.Add(l_reader("Navn").ToString)
        End While

        l_reader.Close()
        l_Cmd.Dispose()

        l_Cmd = Nothing
        l_reader = Nothing

        Return l_Equipment

    End Function

    ''' <summary>
    ''' Get connected seller details for a given BilId
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSellerDetails(ByVal p_strSellerId As String, ByVal p_strPartnerId As String, ByVal p_conn As OdbcConnection) As SellerDetails

        ' Details come from one of two sources. The database path reads the Selger row and then
        ' the Kunde row named by its Kontakt field. The config path reads partner-prefixed keys,
        ' so partner "X" reads "X.CONTACT_NAME" and the related keys.
        Dim l_Details As New SellerDetails

        'Determines if the connected seller details should be used or if we should use the setup config data
        Dim l_strUSE_CONNECTED_SELLER As String
        l_strUSE_CONNECTED_SELLER = CONFIG("COMMON.USE_CONNECTED_SELLER")


        ' The flag must equal exactly "True", so "TRUE" takes the config path, unlike
        ' GetUserReference, which also accepts "TRUE". A seller ID of "0" always uses config.
        ' Because this is And rather than AndAlso, both sides are always evaluated.
        If l_strUSE_CONNECTED_SELLER = "True" And p_strSellerId <> "0" Then

            Dim l_strSQL As String
            Dim l_Cmd As OdbcCommand
            Dim l_reader As OdbcDataReader
            l_strSQL = "SELECT * FROM Selger where ID=?"

            l_Cmd = New OdbcCommand(l_strSQL, p_conn)
            l_Cmd.Parameters.AddWithValue("?", CInt(p_strSellerId))
            l_reader = l_Cmd.ExecuteReader

            While l_reader.Read

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Dim l_nKontaktpersonID As String = l_reader("Kontakt")
                ' Kontakt must hold a Kunde ID that CInt can convert. The nested query runs while
                ' the outer Selger reader is still open.
                Dim l_strSQL_Kontact As String
                Dim l_Cmd_Kontact As OdbcCommand
                Dim l_reader_Kontact As OdbcDataReader
                l_strSQL_Kontact = "SELECT * FROM Kunde where ID=?"

                l_Cmd_Kontact = New OdbcCommand(l_strSQL_Kontact, p_conn)
                l_Cmd_Kontact.Parameters.AddWithValue("?", CInt(l_nKontaktpersonID))
                l_reader_Kontact = l_Cmd_Kontact.ExecuteReader

                While l_reader_Kontact.Read

                    ' If no Kunde row matches, the fields keep their default values; a NULL gives "".
                    With l_Details
                        .NAME = l_reader_Kontact("Navn") & ""
                        .PHONE = l_reader_Kontact("TelefonPrivat") & ""
                        .MOBILE = l_reader_Kontact("MobilPrivat") & ""
                        .EMAIL = l_reader_Kontact("Epost") & ""
                    End With

                End While

                l_reader_Kontact.Close()
                l_reader_Kontact = Nothing
                l_Cmd_Kontact = Nothing
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            End While

            ' If no Selger row matches, no field is assigned and the method returns l_Details as
            ' it was constructed.
            l_reader.Close()
            l_reader = Nothing
            l_Cmd = Nothing
        Else
            'Use the details from the setup config
            With l_Details
                .NAME = CONFIG_EX(p_strPartnerId & ".CONTACT_NAME")
                .PHONE = CONFIG_EX(p_strPartnerId & ".CONTACT_PHONE")
                .MOBILE = CONFIG_EX(p_strPartnerId & ".CONTACT_MOBILE")
                .EMAIL = CONFIG_EX(p_strPartnerId & ".CONTACT_EMAIL")
            End With
        End If

        Return l_Details

    End Function

    ''' <summary>
    ''' Determine if object is sold
    ''' </summary>
    ''' <param name="p_nBilId"></param>
    ''' <param name="p_conn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckIsObjectSold(ByVal p_nBilId As Integer, ByVal p_conn As OdbcConnection) As Boolean

        ' The ID is an Integer, so it is concatenated as plain digits. The Solgt value is compared
        ' as text with "True", which is how a Boolean column converts to a string. NULL, any other
        ' value or a missing row gives False, and with several rows the last one decides.
        Dim l_strSQL As String = "SELECT Solgt FROM BilBrukt where ID=" & p_nBilId.ToString
        Dim l_Cmd As OdbcCommand = New OdbcCommand(l_strSQL, p_conn)
        Dim l_reader As OdbcDataReader = l_Cmd.ExecuteReader

        Dim l_bIsSold As Boolean = False

        While l_reader.Read

            If l_reader("Solgt").ToString = "True" Then
                l_bIsSold = True
            Else
                l_bIsSold = False
            End If

        End While

        l_reader.Close()
        l_reader = Nothing
        l_Cmd = Nothing

        Return l_bIsSold

    End Function

    ''' <summary>
    ''' Get the user reference for a bil - internal nr, optionally followed by the seller user name
    ''' </summary>
    ''' <param name="p_strBilId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUserReference(ByVal p_strBilId As String, ByVal p_conn As OdbcConnection) As String

        ' The reference is the internal Nr, optionally joined with the seller's user name by "_".
        ' For example, Nr "1234" and user "abc" give "1234_abc", an empty Nr gives "abc", and with
        ' the flag off the result is only "1234". Both lookups always run, whatever the flag says.
        Dim l_strInternalNr As String
        Dim l_strUserReference As String = ""
        l_strInternalNr = GetInternalNr(p_strBilId, p_conn)
        Dim l_strSellerUserName As String = GetSellerUserName(p_strBilId, p_conn)
        l_strUserReference = l_strInternalNr

        ' Only the exact values "True" and "TRUE" switch this on, and an empty user name never
        ' adds a suffix or a trailing "_".
        If (CONFIG("COMMON.USE_USER_REFERENCE") = "True" Or CONFIG("COMMON.USE_USER_REFERENCE") = "TRUE") AndAlso l_strSellerUserName <> "" Then
            If l_strUserReference <> "" Then
                l_strUserReference = l_strUserReference & "_"
            End If
            l_strUserReference = l_strUserReference & l_strSellerUserName
        End If

        Return l_strUserReference

    End Function

    ''' <summary>
    ''' Get the internal nr for a bil
    ''' </summary>
    ''' <param name="p_strBilId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Function GetInternalNr(ByVal p_strBilId As String, ByVal p_conn As OdbcConnection) As String

        ' When several rows match, the last one read wins. No row gives "", and a NULL Nr also
        ' gives "" through the & "" concatenation.
        Dim l_strInternalNr As String = ""
        Dim l_strSQL As String = "SELECT Nr FROM BilBrukt where ID=?"
        Dim l_Cmd As OdbcCommand = New OdbcCommand(l_strSQL, p_conn)
        l_Cmd.Parameters.AddWithValue("?", CInt(p_strBilId))
        Dim l_reader As OdbcDataReader = l_Cmd.ExecuteReader
        While l_reader.Read
            l_strInternalNr = l_reader("Nr") & ""
        End While
        l_reader.Close()
        l_reader = Nothing
        l_Cmd = Nothing

        Return l_strInternalNr

    End Function

    ''' <summary>
    ''' Get the registration nr for a bil
    ''' </summary>
    ''' <param name="p_strBilId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Function GetRegNr(ByVal p_strBilId As String, ByVal p_conn As OdbcConnection) As String

        ' This follows the same pattern as GetInternalNr: the last row wins, and a missing row or
        ' a NULL Regnr gives "".
        Dim l_strRegNr As String = ""
        Dim l_strSQL As String = "SELECT Regnr FROM BilBrukt where ID=?"
        Dim l_Cmd As OdbcCommand = New OdbcCommand(l_strSQL, p_conn)
        l_Cmd.Parameters.AddWithValue("?", CInt(p_strBilId))
        Dim l_reader As OdbcDataReader = l_Cmd.ExecuteReader
        While l_reader.Read
            l_strRegNr = l_reader("Regnr") & ""
        End While
        l_reader.Close()
        l_reader = Nothing
        l_Cmd = Nothing

        Return l_strRegNr

    End Function

    Public Function GetSellerUserName(ByVal p_strBilId As String, ByVal p_conn As OdbcConnection) As String

        ' The user name is found in two steps. The car's AnsvSelger is read first, then Brukernavn
        ' from the Selger row with that ID. An AnsvSelger with no Selger row, or with a NULL
        ' Brukernavn, gives "".
        Dim l_strAnsvSelger As String = ""
        Dim l_strSellerUserName As String = ""
        Dim l_strUserName As String = ""
        Dim l_strSQL As String = "SELECT AnsvSelger FROM BilBrukt where ID=?"
        Dim l_Cmd As OdbcCommand = New OdbcCommand(l_strSQL, p_conn)
        l_Cmd.Parameters.AddWithValue("?", CInt(p_strBilId))
        Dim l_reader As OdbcDataReader = l_Cmd.ExecuteReader
        While l_reader.Read
            l_strAnsvSelger = l_reader("AnsvSelger") & ""
        End While

        ' An AnsvSelger of "0", NULL or no car row means no responsible seller, so no Selger
        ' lookup is made.
        If l_strAnsvSelger = "0" Or l_strAnsvSelger = "" Then
            l_strSellerUserName = ""
        Else

            Dim l_strSQL_Seller As String = "SELECT Brukernavn FROM Selger where ID=?"
            Dim l_Cmd_Seller As OdbcCommand = New OdbcCommand(l_strSQL_Seller, p_conn)
            l_Cmd_Seller.Parameters.AddWithValue("?", CInt(l_strAnsvSelger))
            Dim l_reader_Seller As OdbcDataReader = l_Cmd_Seller.ExecuteReader
            While l_reader_Seller.Read
                l_strUserName = l_reader_Seller("Brukernavn") & ""
            End While
            l_strSellerUserName = l_strUserName
            l_reader_Seller.Close()
            l_reader_Seller = Nothing
            l_Cmd_Seller = Nothing
        End If

        ' The outer reader is closed only after the Selger lookup, so both readers are open on the
        ' connection at the same time.
        l_reader.Close()
        l_reader = Nothing
        l_Cmd = Nothing

        Return l_strSellerUserName

    End Function

    ''' <summary>
    ''' Get the image text for "alt" for the images
    ''' </summary>
    ''' <param name="p_BilId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetImageText(ByVal p_BilId As Integer, ByVal p_conn As OdbcConnection) As String

        ' The alt text is Merke and Modell separated by a space, so "A" and "B" give "A B". A
        ' missing car gives "". Any exception is swallowed and the text built so far is returned,
        ' normally "".
        Dim l_strAltImageText As String = ""
        Try
            Dim l_strSQL As String = "SELECT * FROM BilBrukt where ID=" & p_BilId.ToString
            Dim l_Cmd As OdbcCommand = New OdbcCommand(l_strSQL, p_conn)
            Dim l_reader As OdbcDataReader = l_Cmd.ExecuteReader

            While l_reader.Read
                l_strAltImageText = l_reader("Merke").ToString & " " & l_reader("Modell").ToString
            End While

            l_reader.Close()
            l_reader = Nothing
            l_Cmd = Nothing

        Catch ex As Exception

        End Try

        Return l_strAltImageText

    End Function

    ''' <summary>
    ''' Get values from XML file stored in a dictionary
    ''' </summary>
    ''' <param name="p_strFieldToRetrieve"></param>
    ''' <param name="p_strXpathRootQuery"></param>
    ''' <param name="p_strTableNameToGetFieldFrom"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValueFromXML(ByVal p_strFieldToRetrieve As String, _
                                    ByVal p_strXpathRootQuery As String, _
                                    ByVal p_strTableNameToGetFieldFrom As String, _
                                    Optional ByVal p_strCriteria As String = Nothing, _
                                    Optional ByVal bShouldLog As Boolean = True) As String

        ' The XPath query runs against the document element of LEGAL_VALUES_XML. Only the first
        ' matching node is kept. Its OuterXml is loaded into a DataSet, which infers one table per
        ' repeating element, and the requested field is read from the named table.
        Dim l_strReturnValue As String = ""

        Dim xdoc As XmlDocument = LEGAL_VALUES_XML
        Dim root As XmlElement = xdoc.DocumentElement
        Dim l_CodeXMLNodeList As XmlNodeList
        l_CodeXMLNodeList = root.SelectNodes(p_strXpathRootQuery)

        If l_CodeXMLNodeList.Count = 0 Then
            ' bShouldLog only decides whether the miss is logged. Either way, the result is "".
            If bShouldLog Then
                Log("------------No XML value returned for: " & p_strXpathRootQuery, Nothing)
            End If

            l_strReturnValue = ""
        Else
            Dim ElementItem As Xml.XmlNode = l_CodeXMLNodeList.Item(0)
            ' The node is turned into UTF-8 bytes in a MemoryStream so that DataSet.ReadXml can
            ' read it through an XmlReader. Other matching nodes are ignored.
            Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(ElementItem.OuterXml)
            Dim stream As New System.IO.MemoryStream(byteArray)
            Dim XMLreader As System.Xml.XmlReader = System.Xml.XmlReader.Create(stream)
            Dim myDS As New DataSet
            myDS.ReadXml(XMLreader)

            Dim l_dr As DataRow()

            ' In VB, comparing a String with Nothing treats Nothing as "", so an empty criterion
            ' also takes the unfiltered Select.
            If p_strCriteria <> Nothing Then
                ' The table name must match an element that DataSet inference turned into a table.
                ' Otherwise Tables returns Nothing and the Select call throws.
                l_dr = myDS.Tables(p_strTableNameToGetFieldFrom).Select(p_strCriteria)
            Else
                l_dr = myDS.Tables(p_strTableNameToGetFieldFrom).Select()
            End If

            ' The first row of the selection wins, and no row gives "". The criterion uses
            ' DataTable.Select filter syntax, not XPath.
            If l_dr.Length > 0 Then l_strReturnValue = CStr(l_dr(0).Item(p_strFieldToRetrieve))

        End If

        Return l_strReturnValue

    End Function

#End Region

#Region "UPDATE DB VALUES"

    ''' <summary>
    ''' Prepare for processing of data - set TilProsess=1
    ''' </summary>
    ''' <param name="p_strWebNum"></param>
    ''' <remarks></remarks>
    Public Sub UpdateOneRecordToBeProcessedAgain(ByVal p_strWebNum As String, ByVal p_bUpdateImages As Boolean, ByVal p_conn As OdbcConnection)

        ' The ad is flagged for another run by setting TilProsess to '1', and, when asked,
        ' BilderEndret=1, the flag that IsAdUpdateImages reads. The optional SET clause is added
        ' before WHERE, so the single ? is always the WebAdID.
        Dim l_Cmd As OdbcCommand
        Dim l_strSQL As String
        Dim l_strWebAdID As String
        l_strWebAdID = CalculateWebIDFromWebNum(p_strWebNum)

        l_strSQL = ""
        l_strSQL = "UPDATE WebAd SET TilProsess='1'"
        If p_bUpdateImages Then
            l_strSQL = l_strSQL & ",BilderEndret=1"
        End If
        l_strSQL = l_strSQL & " WHERE WebAdID = ?"

        l_Cmd = New OdbcCommand(l_strSQL, p_conn)
        l_Cmd.Parameters.AddWithValue("?", CInt(l_strWebAdID))
        l_Cmd.ExecuteNonQuery()
        l_Cmd = Nothing

    End Sub

    ''' <summary>
    ''' Result was ok and set TilProsess=0
    ''' </summary>
    ''' <param name="p_strWebNum"></param>
    ''' <remarks></remarks>
    Public Sub ResultDBUpdate(ByVal p_strType As String, ByVal p_strWebNum As String, ByVal p_dtToday As Date, ByVal p_conn As OdbcConnection)
        ' p_strType decides which WebAd date column gets the timestamp. Each success type clears
        ' its matching failure date, and each error type sets one. STOP-OK and SALESINFO-OK both
        ' write StoppetDato.
        Dim l_bOK As Boolean = False
        Dim l_strSQL As String
        Dim l_Cmd As OdbcCommand
        Dim l_nWebAdID As Integer
        Dim l_strWebAdID As String
        l_strWebAdID = CalculateWebIDFromWebNum(p_strWebNum)
        l_strSQL = ""

        Dim l_strSqlToday As String
        ' The timestamp is year-month-day hour:minute with no seconds, and it is placed inside #
        ' delimiters in the statements below.
        l_strSqlToday = GetTSForSql(p_dtToday)

        Try
            ' The ID is concatenated into the SQL text rather than passed as a parameter, so it is
            ' parsed first. A non-numeric value is reported, and nothing is written.
            l_nWebAdID = Integer.Parse(l_strWebAdID)
            l_bOK = True
        Catch ex As Exception
            NOTIFYBelvevoErrorDetail(System.Reflection.MethodBase.GetCurrentMethod().Name.ToString, "Exception in parse webadid string. value is:" & l_strWebAdID & " Value of p_strWebNum was:" & p_strWebNum)
            l_bOK = False
        End Try

        'Only update DB if WebAdID is OK
        If l_bOK Then

            Try

                ' Matching is exact and case-sensitive on the type string.
                Select Case p_strType
                    Case "NEW-OK"
                        l_strSQL = "UPDATE WebAd SET PublisertDato=#" & l_strSqlToday & "#,AnnonseOppdatertDato=#" & l_strSqlToday & "#,AnnonseFeiletDato=NULL WHERE WebAdID=" & l_strWebAdID
                    Case "UPDATE-OK"
                        l_strSQL = "UPDATE WebAd SET AnnonseOppdatertDato=#" & l_strSqlToday & "#,AnnonseFeiletDato=NULL WHERE WebAdID=" & l_strWebAdID
                    Case "STOP-OK"
                        l_strSQL = "UPDATE WebAd SET StoppetDato=#" & l_strSqlToday & "# WHERE WebAdID=" & l_strWebAdID
                    Case "SALESINFO-OK"
                        l_strSQL = "UPDATE WebAd SET StoppetDato=#" & l_strSqlToday & "# WHERE WebAdID=" & l_strWebAdID
                    Case "AD-ERROR"
                        l_strSQL = "UPDATE WebAd SET AnnonseFeiletDato=#" & l_strSqlToday & "# WHERE WebAdID=" & l_strWebAdID
                    Case "IMAGES-OK"
                        l_strSQL = "UPDATE WebAd SET BilderOppdatertDato=#" & l_strSqlToday & "#,BilderFeiletDato=NULL WHERE WebAdID=" & l_strWebAdID
                    Case "IMAGES-ERROR"
                        l_strSQL = "UPDATE WebAd SET BilderFeiletDato=#" & l_strSqlToday & "# WHERE WebAdID=" & l_strWebAdID
                End Select

                ' An unknown type leaves the SQL empty. The resulting error is logged like any
                ' other, and nothing is written.
                l_Cmd = New OdbcCommand(l_strSQL, p_conn)
                l_Cmd.ExecuteNonQuery()
            Catch ex As Exception
                Utility_LOG.Log("Exception in result status update " & p_strType & " for " & p_strWebNum, ex)
            End Try
        End If

    End Sub

    Public Sub ResultSetURLInDB(ByVal p_strUrl As String, ByVal p_strWebNum As String, ByVal p_conn As OdbcConnection)
        ' The published URL is stored on the ad row. The parameters are added in the order of
        ' their ? markers: the URL first, then the WebAdID.
        Dim l_Cmd As OdbcCommand
        Dim l_strSQL As String
        Dim l_strWebAdID As String
        l_strWebAdID = CalculateWebIDFromWebNum(p_strWebNum)
        l_strSQL = ""
        l_strSQL = "UPDATE WebAd SET Url=? WHERE WebAdID=?"
        l_Cmd = New OdbcCommand(l_strSQL, p_conn)
        l_Cmd.Parameters.AddWithValue("?", p_strUrl)
        l_Cmd.Parameters.AddWithValue("?", CInt(l_strWebAdID))
        l_Cmd.ExecuteNonQuery()
    End Sub

#End Region

#Region "MISC USEFUL"

    <DebuggerStepThrough()> _
    Public Function IsAdSelected(ByVal p_reader As OdbcDataReader) As Boolean

        ' The reader must be positioned on a row that has a Valgt column. Only the text "True"
        ' selects the ad, and NULL or any other value does not.
        Dim l_bShouldProcessthisAd As Boolean = False

        If p_reader("Valgt").ToString = "True" Then
            l_bShouldProcessthisAd = True
        Else
            l_bShouldProcessthisAd = False
        End If

        Return l_bShouldProcessthisAd

    End Function

    <DebuggerStepThrough()> _
    Public Function IsAdPublished(ByVal p_reader As OdbcDataReader) As Boolean

        ' The ad counts as published when PublisertDato is neither NULL nor converts to an empty
        ' string. ResultDBUpdate sets this column for "NEW-OK".
        Dim l_bIsAdPublished As Boolean = False

        If p_reader("PublisertDato").Equals(DBNull.Value) Then
            l_bIsAdPublished = False
        Else
            If CStr(p_reader("PublisertDato")) = "" Then
                l_bIsAdPublished = False
            Else
                l_bIsAdPublished = True
            End If
        End If

        Return l_bIsAdPublished

    End Function


    <DebuggerStepThrough()> _
    Public Function IsAdUpdateImages(ByVal p_reader As OdbcDataReader) As Boolean

        ' BilderEndret is set to 1 by UpdateOneRecordToBeProcessedAgain. Only the text "True"
        ' counts here, and NULL gives False.
        Dim l_bIsUpdateImages As Boolean = False

        If p_reader("BilderEndret").ToString = "True" Then
            l_bIsUpdateImages = True
        Else
            l_bIsUpdateImages = False
        End If

        Return l_bIsUpdateImages

    End Function

#End Region


    ''' <summary>
    ''' Some partners do not have a PARTNERID - these partners MUST enable use of departments 
    ''' </summary>
    ''' <param name="p_strWhere"></param>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Sub CheckPartnerId(ByVal p_strWhere As String)

        'FINN
        If p_strWhere = "FINN" Then
            ' Each of the three partner keys follows the same rule: if that partner is not set to
            ' use departments and its PARTNERID config is empty, the problem is logged and an
            ' ApplicationException is thrown. Any other p_strWhere, or a key in different casing,
            ' returns without a check.
            If Not FINN_USE_DEPARTMENTS Then
                'Only check if not configured to use departments
                If CONFIG("FINN.PARTNERID") = "" Then
                    Log("--------FINN:  No partnerid defined in database - throwing exception", Nothing)
                    Throw New ApplicationException("--------FINN:  No partnerid defined in database - throwing exception")
                End If
            End If
        End If

        'AUTODB
        If p_strWhere = "AUTODB" Then
            ' The check follows the same rule as the previous block, keyed by
            ' AUTODB_USE_DEPARTMENTS and the AUTODB.PARTNERID config value.
            If Not AUTODB_USE_DEPARTMENTS Then
                'Only check if not configured to use departments
                If CONFIG("AUTODB.PARTNERID") = "" Then
                    Log("--------AUTODB:  No partnerid defined in database - throwing exception", Nothing)
                    Throw New ApplicationException("--------AUTODB:  No partnerid defined in database - throwing exception")
                End If
            End If
        End If

        'ZETT
        If p_strWhere = "ZETT" Then

            'Used to set a DEPID in SETUP or set the PARTNERID in SETUP
            If Not ZETT_USE_DEPARTMENTS Then
                'Only check if not configured to use departments
                If CONFIG("ZETT.PARTNERID") = "" Then
                    ' The message is logged before the throw, so the log still records the cause
                    ' even if a caller swallows the exception.
                    Log("--------ZETT:  No partnerid defined in database - throwing exception", Nothing)
                    Throw New ApplicationException("--------ZETT:  No partnerid defined in database - throwing exception")
                End If
            End If

        End If

    End Sub

End Module
