' Builds one XML upload file per run for the AUTODB provider from WebAd rows that are flagged for
' processing. CreateFilesForPartner reads those rows and picks an action for each one from its
' selected and published flags and a sold check: new, update, stop, sold or nothing. Each action
' handler appends an Ad element to the shared m_xmlElements list and a matching tracking record to
' m_trackAds. After the loop, all AUTODB rows in scope get their process flags reset. If anything
' was queued, the elements are wrapped in a BelvevoData root and written to the partner's base
' directory. ProcessResultFiles passes result handling to ProcessResultFile under the "AUTODB"
' name.
Imports System.Xml
Imports System.IO
Imports System.Text

''' <summary>
''' Provider-specific processor: it supplies the row selection, the XML layout and the per-ad
''' handlers, while connection, config, logging and tracking members come from AdProcessorSuper.
''' </summary>
Public Class AUTODB_A
    Inherits AdProcessorSuper

    ''' <summary>
    ''' Queue of finished Ad elements, filled by the new, update, stop and sold handlers and read
    ''' once when the upload file is assembled; the elements keep the order in which the rows were
    ''' read.
    ''' </summary>
    Dim m_xmlElements As List(Of XElement)

    Public Sub New(ByVal p_strPartnerId As String, ByVal p_listPartnerNr As List(Of String))

        ' The base constructor receives the provider tag and account name together with the
        ' partner id and partner numbers passed in here.
        MyBase.New("AUTODB", "adftpuser", p_strPartnerId, p_listPartnerNr)
        ' The queue must exist before any handler runs, because every handler appends to it
        ' unconditionally.
        m_xmlElements = New List(Of XElement)

    End Sub

    ''' <summary>
    ''' Create the XML file needed to be sent to the provider.
    ''' </summary>
    ''' <returns>
    ''' True = files created and ready to be uploaded
    ''' False = no files created - no need for upload
    ''' </returns>
    Public Overrides Function CreateFilesForPartner() As Boolean

        Dim bNeedUpload As Boolean

        ' The folder path ends with a backslash so the file name can be appended directly when the
        ' file is written.
        m_strXmlFolderPath = m_strBaseDirectoryPath & "\"

        ' Stays False unless a handler returns after queuing something; the caller uses the return
        ' value to decide whether to upload.
        bNeedUpload = False

        'Read the DB for records to process
        Dim strSqlText1 As String = ""
        ' With departments enabled, the extra criteria limit both this SELECT and the later reset
        ' UPDATE to the partner's departments, so the two statements cover the same scope.
        If AUTODB_USE_DEPARTMENTS Then
            ' Only rows that are not stopped (StoppetDato null) and are marked for processing
            ' (TilProsess=1) are read.
            strSqlText1 = "SELECT * FROM WebAd WHERE IsNull(StoppetDato) AND TilProsess=1 AND AnnonseHvor = 'AUTODB' AND " & Utility_ADS_DEPARTMENTS.GetSqlDepartmentCriteria(m_listPartnerNr)
        Else
            strSqlText1 = "SELECT * FROM WebAd WHERE IsNull(StoppetDato) AND TilProsess=1 AND AnnonseHvor = 'AUTODB'"
        End If
        Dim objOdbcCommand1 As New Odbc.OdbcCommand(strSqlText1, m_objOdbcConnection)
        ' The reader stays open while the handlers run their own queries on the same connection;
        ' it is closed only after the file has been written.
        Dim objReader1 As Odbc.OdbcDataReader = objOdbcCommand1.ExecuteReader()

        ' With no rows there is no reset, no file and a False return.
        If objReader1.HasRows Then
            While objReader1.Read()

                ' Each row is handled inside its own Try, so one failing ad is logged and the loop
                ' goes on with the next row. A handler that throws leaves bNeedUpload as it was.
                Try
                    Dim bAdPublished As Boolean = IsAdPublished(objReader1)
                    Dim bAdSelected As Boolean = IsAdSelected(objReader1)
                    Dim bUpdateImages As Boolean = IsAdUpdateImages(objReader1)
                    Dim nWebAdID As Integer = 0
                    Dim nBilID As Integer = 0
                    Dim strRegNo As String = ""
                    Dim strInternalNo As String = ""

                    ' WebAdID feeds the web-number calculation, and BilID is the vehicle key used
                    ' for every lookup below.
                    nWebAdID = CType(objReader1("WebAdID"), Integer)
                    nBilID = CType(objReader1("BilID"), Integer)
                    strRegNo = GetRegNr(CType(nBilID, String), m_objOdbcConnection)
                    strInternalNo = GetInternalNr(CType(nBilID, String), m_objOdbcConnection)
                    ' The "na" substitutes only affect the log line; the registration and internal
                    ' numbers are not used anywhere else in this method.
                    If strRegNo = "" Then
                        strRegNo = "na"
                    End If
                    If strInternalNo = "" Then
                        strInternalNo = "na"
                    End If

                    ' Only "TYPE-CAR" produces output in the new and update branches. For the boat
                    ' and MC tags, and for any other tag, those branches queue nothing and leave
                    ' bNeedUpload unchanged, yet the row is still reset afterwards.
                    Dim adType As String = CheckAdType(nBilID)
                    Log("------------AUTODB Prosessing WebAdID:" & nWebAdID & " BilID:" & nBilID & " Regnr:" & strRegNo & " Intern:" & strInternalNo & " " & GetTypeDescription(adType))

                    ' Decision table: selected and not published gives a new ad; not selected but
                    ' published gives a stop; both flags give sold or update; neither flag is only
                    ' logged. The stop and sold paths queue an element whatever the vehicle type.
                    If bAdSelected And Not bAdPublished Then
                        If adType = "TYPE-CAR" Then
                            NewCarAd(nWebAdID, nBilID)
                            bNeedUpload = True
                        ElseIf adType = "TYPE-BOAT" Then
                        ElseIf adType = "TYPE-MC" Then
                        End If
                    ElseIf Not bAdSelected And bAdPublished Then
                        StopAd(nWebAdID, nBilID)
                        bNeedUpload = True
                    ElseIf bAdSelected And bAdPublished Then
                        ' The sold check comes before the update, so a published ad whose object
                        ' is sold is sent with status Sold instead of refreshed car data.
                        If CheckIsObjectSold(nBilID, m_objOdbcConnection) = True Then
                            SOLDAd(nWebAdID, nBilID)
                            bNeedUpload = True
                        Else
                            If adType = "TYPE-CAR" Then
                                ' Whether images are re-sent on update follows the row's own image
                                ' flag read at the top of the loop.
                                UpdateCarAd(bUpdateImages, nWebAdID, nBilID)
                                bNeedUpload = True
                            ElseIf adType = "TYPE-BOAT" Then
                            ElseIf adType = "TYPE-MC" Then
                            End If
                        End If
                    Else
                        ' Rows that are neither selected nor published produce only this log line
                        ' but are still included in the reset below.
                        Log("------------No action since ad is not selected and not published - WebAdID : " & nWebAdID & " BilID : " & nBilID)
                    End If
                Catch ex As Exception
                    ' The log reads WebAdID straight from the reader again, because the local copy
                    ' is scoped to the Try block.
                    Log("----------Processing failed for object with WebAdID : " & CStr(objReader1.Item("WebAdID")) & " Processing next..", ex)
                End Try
            End While

            ' The reset runs once after the loop, whatever happened to individual rows, and before
            ' the file is written. A row that failed, or a failed write, is therefore not picked
            ' up again automatically. It also clears BilderEndret, so image changes are only
            ' reported once.
            Dim strSqlText2 As String = ""
            If AUTODB_USE_DEPARTMENTS Then
                ' Unlike the SELECT, the reset has no StoppetDato or TilProsess filter, so stopped
                ' and unflagged AUTODB rows in the same scope are set to 0 as well.
                strSqlText2 = "UPDATE WebAd SET TilProsess=0,BilderEndret=0 WHERE AnnonseHvor = 'AUTODB' AND " & Utility_ADS_DEPARTMENTS.GetSqlDepartmentCriteria(m_listPartnerNr)
            Else
                strSqlText2 = "UPDATE WebAd set TilProsess=0,BilderEndret=0 WHERE AnnonseHvor = 'AUTODB'"
            End If
            Dim objOdbcCommand2 As New Odbc.OdbcCommand(strSqlText2, m_objOdbcConnection)
            objOdbcCommand2.ExecuteNonQuery()
            objOdbcCommand2 = Nothing
        Else
            Log("--------AUTODB:  INFO No record set to process in DB for partner: " & m_strPartnerId)
        End If

        ' The file is built only when at least one handler queued an element; otherwise nothing is
        ' written and False is returned.
        If bNeedUpload Then

            ' The file name is the provider tag, partner id and today's stamp joined by
            ' underscores, with ".xml" appended; UploadTime inside the file uses the same stamp.
            Dim strXmlFilename As String = m_strProvider & "_" & m_strPartnerId & "_" & m_strTodayFilenameFormat & ".xml"
            Dim strFileToSave As String = Nothing
            Dim strFileText As String = Nothing
            Dim strEncodedString As String = Nothing

            Dim xDocument As XElement = Nothing

            ' XName locals are used with embedded expressions so the element names are written
            ' once and reused in the literal.
            Dim _BelvevoData As XName = "BelvevoData"
            Dim _DealerId As XName = "DealerId"
            Dim _Name As XName = "Name"
            Dim _UploadTime As XName = "UploadTime"

            ' The root carries DealerId (the partner id), a fixed Name text and UploadTime,
            ' followed by every queued Ad element in queue order.
            xDocument = <<%= _BelvevoData %>>
                            <<%= _DealerId %>>
                                <%= m_strPartnerId %>
                            </>
                            <<%= _Name %>>Fylles ut av AUTODB</>
                            <<%= _UploadTime %>>
                                <%= m_strTodayFilenameFormat %>
                            </>
                        </>

            For Each item As XElement In m_xmlElements
                xDocument.Add(item)
            Next

            ' XElement.ToString gives indented text without an XML declaration, which is why the
            ' declaration is prepended by hand two lines below.
            strFileToSave = xDocument.ToString
            strEncodedString = EncodeStringToWeb(strFileToSave)
            ' The declaration is joined to the encoded body with a newline, so it is the first
            ' line of the file.
            strFileText = "<?xml version=""1.0"" encoding=""iso-8859-1""?>" & Environment.NewLine & strEncodedString
            ' Applied after EncodeStringToWeb, so every "&amp;" in its output becomes a bare "&"
            ' in the file.
            strFileText = strFileText.Replace("&amp;", "&")

            ' write xml to file
            If Not Directory.Exists(m_strBaseDirectoryPath & "\") Then
                ' This creates the same folder that m_strXmlFolderPath points to, so the write
                ' below does not fail on a missing directory.
                Directory.CreateDirectory(m_strBaseDirectoryPath & "\")
            End If
            ' Append is False, so a second run that produces the same name (same partner and
            ' stamp) replaces the earlier file.
            My.Computer.FileSystem.WriteAllText(m_strXmlFolderPath & strXmlFilename, strFileText, False)


        Else
            'No need to send file
        End If

        ' The reader is closed on every path, including the no-rows path, but only after the reset
        ' and the file write.
        objReader1.Close()
        objReader1 = Nothing
        objOdbcCommand1 = Nothing

        Return bNeedUpload

    End Function

    ''' <summary>
    ''' Turns an ad-type tag into a log label: known tags get " ----&gt; OK" or " ----&gt; NOT
    ''' SUPPORTED" appended, and any other tag comes back unchanged. For example, "TYPE-TRUCK"
    ''' becomes "TYPE-TRUCK ----&gt; NOT SUPPORTED".
    ''' </summary>
    Private Function GetTypeDescription(ByVal p_strAdType As String) As String
        Dim value As String = p_strAdType
        Select Case p_strAdType
            Case "TYPE-CAR"
                value = p_strAdType & " ----> OK"
            Case "TYPE-BOAT"
                value = p_strAdType & " ----> NOT SUPPORTED"
            Case "TYPE-BOAT-ENGINE"
                value = p_strAdType & " ----> NOT SUPPORTED"
            Case "TYPE-MC"
                value = p_strAdType & " ----> NOT SUPPORTED"
            Case "TYPE-TRUCK"
                value = p_strAdType & " ----> NOT SUPPORTED"
            Case "TYPE-CARAVAN"
                value = p_strAdType & " ----> NOT SUPPORTED"
        End Select
        Return value
    End Function

#Region "New Car Ad"

    ''' <summary>
    ''' Handle new/first time created car ad
    ''' </summary>
    Private Sub NewCarAd(ByVal p_nWebAdId As Integer, ByVal p_nBilId As Integer)

        ' A first-time ad always sends its images, whatever the row's image flag says, and is
        ' tracked as new.
        Dim bUploadImage As Boolean = True
        Dim bIsNewAd As Boolean = True

        ' The web number derived from the WebAdID is what the order number is looked up by in the
        ' common code.
        Dim strWebNum As String = Utility_ADS_GENERAL.CalculateWebNumFromWebID(p_nWebAdId)
        AddCarXMLElementAndCopyImages(strWebNum, p_nBilId, bUploadImage, bIsNewAd)

    End Sub

#End Region

#Region "Update Car Ad"

    ''' <summary>
    ''' Update car
    ''' </summary>
    Private Sub UpdateCarAd(ByVal p_bUpdateImages As Boolean, ByVal p_nWebAdId As Integer, ByVal p_nBilId As Integer)

        ' An update re-sends images only when the caller passes the row's image flag as True; it
        ' is tracked as an update.
        Dim bUploadImage As Boolean = p_bUpdateImages
        Dim bIsNewAd As Boolean = False

        ' This is the same web-number step as for new ads, so both paths look up the provider id
        ' the same way.
        Dim strWebNum As String = Utility_ADS_GENERAL.CalculateWebNumFromWebID(p_nWebAdId)
        AddCarXMLElementAndCopyImages(strWebNum, p_nBilId, bUploadImage, bIsNewAd)

    End Sub

#End Region

#Region "Update/New Common Code"

    ''' <summary>
    ''' Shared by the new and update paths. It looks up the order number, builds the car data
    ''' object, optionally attaches images, converts the object to an Ad element, queues it and
    ''' records a tracking entry. Exactly one of the tracking flags s_bIsNewAd or s_bIsUpdateAd is
    ''' set.
    ''' </summary>
    Private Sub AddCarXMLElementAndCopyImages(ByVal p_strWebNum As String, ByVal p_nBilId As Integer, ByVal p_bUploadImages As Boolean, ByVal p_bIsNewAd As Boolean)

        Dim objAUTODBCAR As OBJ_AUTODB_CAR = Nothing
        Dim xCar As XElement = Nothing
        Dim objWebAdUpdate As Ad = Nothing
        Dim strOrderNum As String

        ' The Id sent to the provider, and stored in tracking, is this order number, not the
        ' WebAdID.
        strOrderNum = GetORDERNOForWebNum(p_strWebNum, m_objOdbcConnection)

        ' The vehicle id is passed as text because BuildObjAUTODBCAR splices it into its SQL
        ' string.
        objAUTODBCAR = BuildObjAUTODBCAR(strOrderNum, CType(p_nBilId, String))

        ' DictImages and ImageText are assigned only when images are uploaded, and
        ' BuildXmlAUTODBCAR reads them only under the same flag, so the two must stay paired.
        If p_bUploadImages Then
            objAUTODBCAR.DictImages = CreateImagesListAndCopyImages(p_nBilId, strOrderNum)
            objAUTODBCAR.ImageText = GetImageText(p_nBilId, m_objOdbcConnection)
        End If

        ' The same upload flag is passed on, so the Graphics block appears exactly when the images
        ' were gathered above.
        xCar = BuildXmlAUTODBCAR(objAUTODBCAR, p_bUploadImages)
        m_xmlElements.Add(xCar)

        ' The tracking record carries order number, web number, vehicle id and image flag for
        ' later result handling.
        objWebAdUpdate = New Ad
        With objWebAdUpdate
            .s_strOrderNum = strOrderNum
            .s_strWebNum = p_strWebNum
            .s_intBilID = p_nBilId
            .s_bUploadImages = p_bUploadImages
            If p_bIsNewAd Then
                .s_bIsNewAd = True
            Else
                .s_bIsUpdateAd = True
            End If
        End With
        m_trackAds.Add(objWebAdUpdate)

    End Sub

#End Region

#Region "Update/New Common Cat --> BUILD Object AUTODBCAR"

    ''' <summary>
    ''' Reads one BilBrukt row by ID and maps its columns, partner config values and seller details
    ''' into an OBJ_AUTODB_CAR. The id comes from an Integer at the one call site, so the spliced
    ''' SQL text is a plain number.
    ''' </summary>
    Private Function BuildObjAUTODBCAR(ByVal p_strOrderNum As String, ByVal p_strBilId As String) As OBJ_AUTODB_CAR

        Dim objAUTODBCar As OBJ_AUTODB_CAR = Nothing

        Dim strSqlText As String = "SELECT * FROM BilBrukt WHERE ID=" & p_strBilId
        Dim objOdbcCommand As New Odbc.OdbcCommand(strSqlText, m_objOdbcConnection)
        Dim objReader As Odbc.OdbcDataReader = objOdbcCommand.ExecuteReader()

        Dim dtToday As Date = DateTime.Now()
        ' The end date is today's date plus the configured number of months. For example, day 15
        ' plus 6 months lands on day 15 six months later; AddMonths clamps the day, so day 31 plus
        ' one month into a 30-day month gives day 30.
        Dim dtEndDate As Date = dtToday.Date.AddMonths(CType(CONFIG("AUTODB.AD_ACTIVE_MONTHS"), Integer))
        Dim objSellerDetails As SellerDetails

        objAUTODBCar = New OBJ_AUTODB_CAR
        ' If no row is found, the object is returned with every field left at its default.
        If Not objReader.Read Then
            'Should never happen - paranoia mode'
        Else
            With objAUTODBCar
                .IdAd = p_strOrderNum
                .Status = "Active"
                .Title = ""
                .Category = ""
                .TypeAd = ""

                ' Dates are written as day.month.year with dots: day and month pass through
                ' AddZeroIfNeeded, and the year is used as is.
                .FromDate = AddZeroIfNeeded(dtToday.Day()) & "." & AddZeroIfNeeded(dtToday.Month()) & "." & dtToday.Year
                .ToDate = AddZeroIfNeeded(dtEndDate.Day()) & "." & AddZeroIfNeeded(dtEndDate.Month()) & "." & dtEndDate.Year

                ' Fixed placeholder text, the same as the root Name element.
                .OlName = "Fylles ut av AUTODB"
                ' Address values come from partner-scoped config keys, formed as the partner id
                ' followed by ".STREETADDRESS", ".ZIPCODE" and so on.
                .OlStreetAddress1 = CONFIG_EX(m_strPartnerId & ".STREETADDRESS")
                .OlStreetAddress2 = ""
                .OlCountry = CONFIG_EX(m_strPartnerId & ".COUNTRYCODE")
                .OlPostCode = CONFIG_EX(m_strPartnerId & ".ZIPCODE")
                .OlPostLocation = CONFIG_EX(m_strPartnerId & ".POSTLOCATION")

                ' The seller is looked up from the AnsvSelger column; if that column is null, the
                ' CType throws and the whole ad fails.
                objSellerDetails = GetSellerDetails(CType(objReader("AnsvSelger"), String), m_strPartnerId, m_objOdbcConnection)

                .Name = objSellerDetails.NAME
                .Email = objSellerDetails.EMAIL
                .Phone = objSellerDetails.PHONE
                .Mobile = objSellerDetails.MOBILE
                .Fax = CONFIG_EX(m_strPartnerId & ".FAX")
                .Web = CONFIG_EX(m_strPartnerId & ".URL")

                ' The contact address reads the same config keys as the object-location address,
                ' so both blocks carry identical values.
                .StreetAddress1 = CONFIG_EX(m_strPartnerId & ".STREETADDRESS")
                .StreetAddress2 = ""
                .PostCode = CONFIG_EX(m_strPartnerId & ".ZIPCODE")
                .PostLocation = CONFIG_EX(m_strPartnerId & ".POSTLOCATION")

                ' CType of a DBNull to String throws, and only Regnr and the warranty columns below
                ' are read null-safe. A null in any other column fails the whole ad; the caller logs
                ' it and moves on to the next row.
                .Type = CType(objReader("Kjoretoy"), String)
                .Body = CType(objReader("Karosseri"), String)
                .Make = CType(objReader("Merke"), String)
                .Model = CType(objReader("Modell"), String)
                ' Specification joins Motor and Variant with a space, and Motor is also reused as
                ' EngineVolume further down.
                .Specification = CType(objReader("Motor"), String) & " " & CType(objReader("Variant"), String)
                .Colour = CType(objReader("Farge"), String)
                .ColourName = CType(objReader("FargeNavn"), String)
                .Interior = CType(objReader("Interior"), String)
                .InteriorColour = CType(objReader("InteriorFarge"), String)
                .Seats = CType(objReader("Antseter"), String)
                .Doors = CType(objReader("Antdorer"), String)
                .Owners = CType(objReader("AntEiere"), String)
                .EngineHp = CType(objReader("Effekt"), String)
                .EngineVolume = CType(objReader("Motor"), String)
                .Fuel = CType(objReader("Drivstoff"), String)
                .Transmission = CType(objReader("Girtype"), String)
                .WheelDrive = CType(objReader("Drivhjul"), String)
                .Weight = CType(objReader("Vekt"), String)

                .YearModel = CType(objReader("Aarsmodell"), String)
                .FirstRegistration = CType(objReader("ForsteReg"), String)

                ' RegNumber is filled only when the config value is exactly the string "True";
                ' otherwise it stays unset and the RegNumber element is written without a value.
                If CONFIG("COMMON.DISPLAY_REGNO") = "True" Then
                    ' Concatenating with "" turns a null Regnr into an empty string instead of
                    ' throwing.
                    .RegNumber = objReader("Regnr") & ""
                End If
                .Milage = CType(objReader("Kmstand"), String)
                .Price = CType(objReader("Utsalg"), String)
                .RegTax = CType(objReader("Omregavgift"), String)

                ' The flag columns are compared as text with "True", so only a value that converts
                ' to exactly that string yields "Yes". InklAarsavg feeds RegTaxIncluded, InklOmreg
                ' feeds RoadTaxIncluded, and FritattOmreg feeds RegTaxExemption.
                If CType(objReader("InklAarsavg"), String) = "True" Then
                    .RegTaxIncluded = "Yes"
                Else
                    .RegTaxIncluded = "No"
                End If
                If CType(objReader("InklOmreg"), String) = "True" Then
                    .RoadTaxIncluded = "Yes"
                Else
                    .RoadTaxIncluded = "No"
                End If
                If CType(objReader("FritattOmreg"), String) = "True" Then
                    .RegTaxExemption = "Yes"
                Else
                    .RegTaxExemption = "No"
                End If

                .Description = CType(objReader("Tekst"), String)
                ' The equipment list comes from a separate query by vehicle id and later becomes
                ' the numbered Equipment elements.
                .ColEquipment = CreateEquipmentList(p_strBilId, m_objOdbcConnection)

                ' The warranty columns are checked for DBNull first, so a missing warranty is
                ' written as an empty string.
                If Not objReader("GarantiMnd").Equals(DBNull.Value) Then
                    .WarrantyMonths = CType(objReader("GarantiMnd"), String)
                Else
                    .WarrantyMonths = ""
                End If

                If Not objReader("GarantiKm").Equals(DBNull.Value) Then
                    .WarrantyKilometers = CType(objReader("GarantiKm"), String)
                Else
                    .WarrantyKilometers = ""
                End If
                If Not objReader("GarantiTekst").Equals(DBNull.Value) Then
                    .WarrantyText = CType(objReader("GarantiTekst"), String)
                Else
                    .WarrantyText = ""
                End If

            End With
        End If
        ' The reader is closed before returning so the connection is free for the next query.
        objReader.Close()
        Return objAUTODBCar
    End Function

#End Region

#Region "Update/New Common Cat --> BUILD XML AUTODBCAR"

    ''' <summary>
    ''' Turns the car data object into one Ad element with Id, Status, dates, ObjectLocation, a
    ''' priority-1 Contacts/Person block and a Car block. It then inserts numbered Equipment
    ''' elements after Description and, when images are uploaded, adds a Graphics block after Car.
    ''' </summary>
    Private Function BuildXmlAUTODBCAR(ByVal p_objAUTODBCAR As OBJ_AUTODB_CAR, ByVal p_bUploadImages As Boolean) As XElement

        Dim xCar As XElement = Nothing
        With p_objAUTODBCAR

            Dim _Ad As XName = "Ad"
            Dim _ReturnAdId As XName = "Id"
            Dim _Status As XName = "Status"
            Dim _Title As XName = "Title"
            Dim _Category As XName = "Category"
            Dim _Type As XName = "Type"
            Dim _FromDate As XName = "FromDate"
            Dim _ToDate As XName = "ToDate"

            Dim _ObjectLocation As XName = "ObjectLocation"
            Dim _Name As XName = "Name"
            Dim _StreetAddress1 As XName = "StreetAddress1"
            Dim _StreetAddress2 As XName = "StreetAddress2"
            Dim _Country As XName = "Country"
            Dim _PostCode As XName = "PostCode"
            Dim _PostLocation As XName = "PostLocation"

            Dim _Contacts As XName = "Contacts"
            Dim _Person As XName = "Person"
            Dim _Priority As XName = "priority"
            Dim _Email As XName = "Email"
            Dim _Phone As XName = "Phone"
            Dim _Fax As XName = "Fax"
            Dim _Mobile As XName = "Mobile"
            Dim _Web As XName = "Web"

            Dim _Car As XName = "Car"
            ' The lowercase "id" is the attribute name on Car children, while _ReturnAdId is the
            ' "Id" element that carries the order number.
            Dim _Id As XName = "id"
            Dim _Body As XName = "Body"
            Dim _Make As XName = "Make"
            Dim _Model As XName = "Model"
            Dim _Specification As XName = "Specification"
            Dim _Colour As XName = "Colour"
            Dim _ColourName As XName = "ColourName"
            Dim _Seats As XName = "Seats"
            Dim _Doors As XName = "Doors"
            Dim _Owners As XName = "Owners"
            Dim _EngineHp As XName = "EngineHp"
            Dim _EngineVolume As XName = "EngineVolume"
            Dim _Fuel As XName = "Fuel"
            Dim _Transmission As XName = "Transmission"
            Dim _WheelDrive As XName = "WheelDrive"
            Dim _Weight As XName = "Weight"
            Dim _YearModel As XName = "YearModel"
            Dim _FirstRegistration As XName = "FirstRegistration"
            Dim _RegNumber As XName = "RegNumber"
            Dim _Milage As XName = "Milage"
            Dim _Price As XName = "Price"
            Dim _RegTax As XName = "RegTax"
            Dim _RegTaxIncluded As XName = "RegTaxIncluded"
            Dim _RoadTaxIncluded As XName = "RoadTaxIncluded"
            Dim _Description As XName = "Description"
            Dim _WarrantyText As XName = "WarrantyText"
            Dim _WarrantyMonths As XName = "WarrantyMonths"
            Dim _WarrantyKilometers As XName = "WarrantyKilometers"
            Dim _Equipment As XName = "Equipment"

            Dim _Graphics As XName = "Graphics"
            Dim _Image As XName = "Image"
            ' Images use a "Priority" attribute, whereas Person and Equipment use the lowercase
            ' "priority" held in _Priority.
            Dim _Prio As XName = "Priority"
            ' The image file name goes into an attribute called "Reference".
            Dim _FileName As XName = "Reference"

            xCar = Nothing

            ' The top-level Type element is filled from .Type, the same vehicle-type value as
            ' Car/Type. The ObjectLocation PostCode and PostLocation use the contact fields, which
            ' come from the same config keys as the Ol fields.
            xCar = <<%= _Ad %>>
                       <<%= _ReturnAdId %>>
                           <%= .IdAd %>
                       </>
                       <<%= _Status %>>
                           <%= .Status %>
                       </>
                       <<%= _Title %>>
                           <%= .Title %>
                       </>
                       <<%= _Category %>>
                           <%= .Category %>
                       </>
                       <<%= _Type %>>
                           <%= .Type %>
                       </>
                       <<%= _FromDate %>>
                           <%= .FromDate %>
                       </>
                       <<%= _ToDate %>>
                           <%= .ToDate %>
                       </>
                       <<%= _ObjectLocation %>>
                           <<%= _Name %>><%= .OlName %></>
                           <<%= _StreetAddress1 %>><%= .OlStreetAddress1 %></>
                           <<%= _StreetAddress2 %>><%= .OlStreetAddress2 %></>
                           <<%= _Country %>><%= .OlCountry %></>
                           <<%= _PostCode %>><%= .PostCode %></>
                           <<%= _PostLocation %>><%= .PostLocation %></>
                       </>
                       <<%= _Contacts %>>
                           <<%= _Person %>>
                               <%= New XAttribute(_Priority, "1") %>
                               <<%= _Name %>>
                                   <%= .Name %>
                               </>
                               <<%= _Email %>>
                                   <%= .Email %>
                               </>
                               <<%= _Phone %>>
                                   <%= .Phone %>
                               </>
                               <<%= _Fax %>>
                                   <%= .Fax %>
                               </>
                               <<%= _Mobile %>>
                                   <%= .Mobile %>
                               </>
                               <<%= _Web %>>
                                   <%= .Web %>
                               </>
                               <<%= _StreetAddress1 %>>
                                   <%= .StreetAddress1 %>
                               </>
                               <<%= _StreetAddress2 %>>
                                   <%= .StreetAddress2 %>
                               </>
                               <<%= _PostCode %>>
                                   <%= .PostCode %>
                               </>
                               <<%= _PostLocation %>>
                                   <%= .PostLocation %>
                               </>
                           </>
                       </>
                       <<%= _Car %>>
                           <<%= _Type %> <%= _Id %>=<%= .TypeId %>>
                               <%= .Type %>
                           </>
                           <<%= _Body %> <%= _Id %>=<%= .BodyId %>>
                               <%= .Body %>
                           </>
                           <<%= _Make %> <%= _Id %>=<%= .MakeId %>>
                               <%= .Make %>
                           </>
                           <<%= _Model %> <%= _Id %>=<%= .ModelId %>>
                               <%= .Model %>
                           </>
                           <<%= _Specification %>>
                               <%= .Specification %>
                           </>
                           <<%= _Colour %> <%= _Id %>=<%= .ColourId %>>
                               <%= .Colour %>
                           </>
                           <<%= _ColourName %>>
                               <%= .ColourName %>
                           </>
                           <<%= _Seats %>>
                               <%= .Seats %>
                           </>
                           <<%= _Doors %>>
                               <%= .Doors %>
                           </>
                           <<%= _Owners %>>
                               <%= .Owners %>
                           </>
                           <<%= _EngineHp %>>
                               <%= .EngineHp %>
                           </>
                           <<%= _EngineVolume %>>
                               <%= .EngineVolume %>
                           </>
                           <<%= _Fuel %> <%= _Id %>=<%= .FuelId %>>
                               <%= .Fuel %>
                           </>
                           <<%= _Transmission %> <%= _Id %>=<%= .TransmissionId %>>
                               <%= .Transmission %>
                           </>
                           <<%= _WheelDrive %> <%= _Id %>=<%= .WheelDriveId %>>
                               <%= .WheelDrive %>
                           </>
                           <<%= _Weight %>>
                               <%= .Weight %>
                           </>
                           <<%= _YearModel %>>
                               <%= .YearModel %>
                           </>
                           <<%= _FirstRegistration %>>
                               <%= .FirstRegistration %>
                           </>
                           <<%= _RegNumber %>>
                               <%= .RegNumber %>
                           </>
                           <<%= _Milage %>>
                               <%= .Milage %>
                           </>
                           <<%= _Price %>>
                               <%= .Price %>
                           </>
                           <<%= _RegTax %>>
                               <%= .RegTax %>
                           </>
                           <<%= _RegTaxIncluded %>>
                               <%= .RegTaxIncluded %>
                           </>
                           <<%= _RoadTaxIncluded %>>
                               <%= .RoadTaxIncluded %>
                           </>
                           <<%= _Description %>>
                               <%= .Description %>
                           </>
                           <<%= _WarrantyText %>>
                               <%= .WarrantyText %>
                           </>
                           <<%= _WarrantyMonths %>>
                               <%= .WarrantyMonths %>
                           </>
                           <<%= _WarrantyKilometers %>>
                               <%= .WarrantyKilometers %>
                           </>
                       </>
                   </>

            Dim i As Integer
            ' Counting down and inserting each item directly after Description leaves the items in
            ' ascending order. With 3 items, 3 goes in first, then 2 lands before it, then 1,
            ' giving Description, Equipment 1, 2, 3, with priority attributes 1 to 3.
            For i = .ColEquipment.Count To 1 Step -1
                ' The index is one-based for the priority attribute, so the list is read at i - 1.
                xCar.Element(_Car).Element(_Description).AddAfterSelf( _
                <<%= _Equipment %> <%= _Priority %>=<%= i %>>
                    <%= .ColEquipment(i - 1).ToString() %>
                </>)
            Next

            ' Only do the images if the flag is set to true.
            If p_bUploadImages Then

                ' Graphics is added as a sibling after Car inside Ad, and it is added even when
                ' there are no images. Its literal name matches _Graphics, so the lookup below
                ' finds it.
                xCar.Element(_Car).AddAfterSelf( _
                <Graphics>
                </Graphics>)

                ' Only do the images if the objects contains images.
                If .DictImages.Count <> 0 Then
                    ' Add the images.
                    Dim KeyValuePair As KeyValuePair(Of String, String)
                    ' Each dictionary entry becomes an Image whose Priority is the key and whose
                    ' Reference is the value. Every image gets the same ImageText, and the order
                    ' follows the dictionary's enumeration.
                    For Each KeyValuePair In .DictImages
                        xCar.Element(_Graphics).Add( _
                        <<%= _Image %> <%= _Prio %>=<%= KeyValuePair.Key %> <%= _FileName %>=<%= KeyValuePair.Value %>><%= .ImageText %></>)
                    Next
                End If
            End If

        End With

        Return xCar
    End Function

#End Region

#Region "Stop Ad"

    ''' <summary>
    ''' A stop queues only an Id and Status pair for the ad; it needs no vehicle data and works the
    ''' same for every vehicle type.
    ''' </summary>
    Private Sub StopAd(ByVal p_nWebAdId As Integer, ByVal p_nBilId As Integer)

        Dim strWebNum As String = Utility_ADS_GENERAL.CalculateWebNumFromWebID(p_nWebAdId)
        AddXMLElementSTOP(strWebNum, p_nBilId)

    End Sub

    Private Sub AddXMLElementSTOP(ByVal p_strWebNum As String, ByVal p_nBilId As Integer)

        Dim objAUTODBSTOP As OBJ_AUTODB_STOP = Nothing
        Dim xAd As XElement = Nothing
        Dim objWebAdUpdate As Ad = Nothing
        Dim strOrderNum As String

        ' The same web-number to order-number lookup as for car ads, so the delete targets the Id
        ' that was originally sent.
        strOrderNum = GetORDERNOForWebNum(p_strWebNum, m_objOdbcConnection)

        ' The vehicle id is passed in, but the STOP object only uses the order number.
        objAUTODBSTOP = BuildObjAUTODBSTOP(strOrderNum, CType(p_nBilId, String))
        xAd = BuildXmlAUTODBSTOP(objAUTODBSTOP)
        m_xmlElements.Add(xAd)

        objWebAdUpdate = New Ad
        With objWebAdUpdate
            .s_strOrderNum = strOrderNum
            .s_strWebNum = p_strWebNum
            .s_intBilID = p_nBilId
            ' This tracking entry is flagged only as a stop, with no image or new/update flags.
            .s_bIsStopAd = True
        End With
        m_trackAds.Add(objWebAdUpdate)

    End Sub

#End Region

#Region "Stop/Common cat --> Build object STOP"

    ''' <summary>
    ''' Status "Delete" tells the provider to remove the ad with this Id.
    ''' </summary>
    Private Function BuildObjAUTODBSTOP(ByVal p_strOrderNum As String, ByVal p_strBilId As String) As OBJ_AUTODB_STOP

        Dim objAUTODBSTOP As OBJ_AUTODB_STOP = New OBJ_AUTODB_STOP
        With objAUTODBSTOP
            .IdAd = p_strOrderNum
            .Status = "Delete"
        End With
        Return objAUTODBSTOP

    End Function

#End Region

#Region "Stop/Common cat --> Build XML AUTODBSTOP"

    ''' <summary>
    ''' Produces the minimal Ad element (Id and Status) used for deletes; it has the same shape as
    ''' the sold element.
    ''' </summary>
    Private Function BuildXmlAUTODBSTOP(ByVal p_objAUTODBSTOP As OBJ_AUTODB_STOP) As XElement

        Dim xAd As XElement = Nothing
        With p_objAUTODBSTOP

            Dim _Ad As XName = "Ad"
            Dim _ReturnAdId As XName = "Id"
            Dim _Status As XName = "Status"
            xAd = Nothing

            xAd = <<%= _Ad %>>
                      <<%= _ReturnAdId %>>
                          <%= .IdAd %>
                      </>
                      <<%= _Status %>>
                          <%= .Status %>
                      </>
                  </>

        End With
        Return xAd
    End Function

#End Region

#Region "Sold"

    ''' <summary>
    ''' A sold ad follows the stop pattern, but with status Sold and its own tracking flag.
    ''' </summary>
    Private Sub SOLDAd(ByVal p_nWebAdId As Integer, ByVal p_nBilId As Integer)

        Dim strWebNum As String = Utility_ADS_GENERAL.CalculateWebNumFromWebID(p_nWebAdId)
        AddXMLElementSOLD(strWebNum, p_nBilId)

    End Sub

    ''' <summary>
    ''' Order-number lookup, object, XML and tracking mirror AddXMLElementSTOP, differing only in
    ''' the status value and the s_bIsSoldAd flag.
    ''' </summary>
    Private Sub AddXMLElementSOLD(ByVal p_strWebNum As String, ByVal p_nBilId As Integer)

        Dim objAUTODBSOLD As OBJ_AUTODB_SOLD = Nothing
        Dim xAd As XElement = Nothing
        Dim objWebAdUpdate As Ad = Nothing
        Dim strOrderNum As String

        strOrderNum = GetORDERNOForWebNum(p_strWebNum, m_objOdbcConnection)

        objAUTODBSOLD = BuildObjAUTODBSOLD(strOrderNum, CType(p_nBilId, String))

        xAd = BuildXmlAUTODBSOLD(objAUTODBSOLD)
        m_xmlElements.Add(xAd)

        objWebAdUpdate = New Ad
        With objWebAdUpdate
            .s_strOrderNum = strOrderNum
            .s_strWebNum = p_strWebNum
            .s_intBilID = p_nBilId
            .s_bIsSoldAd = True
        End With
        m_trackAds.Add(objWebAdUpdate)

    End Sub


#End Region

#Region "Sold/Common cat --> Build object SOLD"

    ''' <summary>
    ''' Status "Sold" marks the ad as sold rather than deleted; the vehicle id parameter is not
    ''' used.
    ''' </summary>
    Private Function BuildObjAUTODBSOLD(ByVal p_strOrderNum As String, ByVal p_strBilId As String) As OBJ_AUTODB_SOLD

        Dim objAUTODBSOLD As OBJ_AUTODB_SOLD = New OBJ_AUTODB_SOLD
        With objAUTODBSOLD
            .IdAd = p_strOrderNum
            .Status = "Sold"
        End With
        Return objAUTODBSOLD

    End Function

#End Region

#Region "Sold/Common cat --> Build XML SOLD"

    ''' <summary>
    ''' Same two-element Ad shape as the stop element; only the status text differs.
    ''' </summary>
    Private Function BuildXmlAUTODBSOLD(ByVal p_objAUTODBSOLD As OBJ_AUTODB_SOLD) As XElement
        Dim xAd As XElement = Nothing

        With p_objAUTODBSOLD

            Dim _Ad As XName = "Ad"
            Dim _ReturnAdId As XName = "Id"
            Dim _Status As XName = "Status"
            xAd = Nothing

            xAd = <<%= _Ad %>>
                      <<%= _ReturnAdId %>>
                          <%= .IdAd %>
                      </>
                      <<%= _Status %>>
                          <%= .Status %>
                      </>
                  </>

        End With

        Return xAd

    End Function

#End Region

#Region "Result process"

    ''' <summary>
    ''' Result handling is delegated to ProcessResultFile with the provider tag "AUTODB".
    ''' </summary>
    Public Overrides Sub ProcessResultFiles()
        ProcessResultFile("AUTODB")
    End Sub

#End Region

End Class
