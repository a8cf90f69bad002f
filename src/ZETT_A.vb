''' <summary>
''' Builds the ZETT feed for one partner: one XML with a ZETTCAR, ZETTMC, ZETTBOAT or ZETTSTOP
''' element per ad, plus the resized pictures. As in AUTODB_A, CreateFilesForPartner,
''' UploadFiles and ProcessResultFiles share the stamp and tracking list of this instance, so
''' they must run on the same object in that order.
''' </summary>
Public Class ZETT_A
    Inherits AdProcessorSuper

    ''' <summary>
    ''' One element per processed ad, in processing order, added under the root by
    ''' CreateFilesForPartner.
    ''' </summary>
    Dim m_xmlElements As List(Of XElement)

    Public Sub New(ByVal p_strPartnerId As String, ByVal p_listPartnerNr As List(Of String))

        MyBase.New("ZETT", "zettftpuser", p_strPartnerId, p_listPartnerNr)
        m_xmlElements = New List(Of XElement)

    End Sub

    ''' <summary>
    ''' Create the XML file and pictures needed to be sent to ZETT.
    ''' </summary>
    ''' <returns>
    ''' True = files created and ready to be uploaded
    ''' False = no files created - no need for upload
    ''' </returns>
    Public Overrides Function CreateFilesForPartner() As Boolean

        m_strXmlFolderPath = m_strBaseDirectoryPath & "\"

        ' Each WebAd row set to be processed, as AUTODB_A reads them.
        ProcessWebAdRows("ZETT", ZETT_USE_DEPARTMENTS, Sub(objRow As Odbc.OdbcDataReader)
            Dim bAdPublished As Boolean = IsAdPublished(objRow)
            Dim bAdSelected As Boolean = IsAdSelected(objRow)
            Dim bUpdateImages As Boolean = IsAdUpdateImages(objRow)
            Dim nWebAdID As Integer = CType(objRow("WebAdID"), Integer)
            Dim nBilID As Integer = CType(objRow("BilID"), Integer)

            ' The ZETT class for the vehicle's kind, Nothing for a kind ZETT does not take;
            ' stop and sold are sent for any kind.
            Dim adType As String = CheckAdType(nBilID)
            Dim objZETT As Object = Nothing
            Select Case adType
                Case "TYPE-CAR"
                    objZETT = New ZETTCAR
                Case "TYPE-MC"
                    objZETT = New ZETTMC
                Case "TYPE-BOAT"
                    objZETT = New ZETTBOAT
            End Select
            Log("------------ZETT Prosessing WebAdID:" & nWebAdID & " BilID:" & nBilID & " " & adType & _
                If(objZETT Is Nothing, " ----> NOT SUPPORTED", " ----> OK"))

            ' The same decision as AUTODB_A. ZETT has no sold message, so a sold vehicle
            ' is withdrawn with a ZETTSTOP like a deselected one.
            If bAdSelected And Not bAdPublished Then
                If objZETT IsNot Nothing Then
                    AddAd(objZETT, nWebAdID, nBilID, True, True)
                End If
            ElseIf Not bAdSelected And bAdPublished Then
                AddAd(New ZETTSTOP, nWebAdID, nBilID, False, False)
            ElseIf bAdSelected And bAdPublished Then
                If CheckIsObjectSold(nBilID, m_objOdbcConnection) = True Then
                    AddAd(New ZETTSTOP, nWebAdID, nBilID, False, False)
                ElseIf objZETT IsNot Nothing Then
                    AddAd(objZETT, nWebAdID, nBilID, bUpdateImages, False)
                End If
            Else
                Log("------------No action since ad is not selected and not published - WebAdID : " & nWebAdID & " BilID : " & nBilID)
            End If
        End Sub)

        ' Only an ad that was built completely has an element, so any element means an upload.
        Dim bNeedUpload As Boolean = m_xmlElements.Count > 0
        If bNeedUpload Then

            Dim strXmlFilename As String = m_strProvider & "_" & m_strPartnerId & "_" & m_strTodayFilenameFormat & ".xml"
            Dim xDocument As XElement = <BelvevoData>
                                            <DealerId><%= m_strPartnerId %></DealerId>
                                            <UploadTime><%= m_strTodayFilenameFormat %></UploadTime>
                                            <%= m_xmlElements %>
                                        </BelvevoData>

            ' Written as AUTODB_A writes its feed: encoded, declaration prepended, "&amp;" undone.
            Dim strFileToSave As String = "<?xml version=""1.0"" encoding=""iso-8859-1""?>" & Environment.NewLine & EncodeStringToWeb(xDocument.ToString)
            strFileToSave = strFileToSave.Replace("&amp;", "&")

            IO.Directory.CreateDirectory(m_strXmlFolderPath)
            My.Computer.FileSystem.WriteAllText(m_strXmlFolderPath & strXmlFilename, strFileToSave, False)

        End If

        Return bNeedUpload

    End Function

    Public Overrides Sub ProcessResultFiles()
        ProcessResultFile("ZETT")
    End Sub

    ''' <summary>
    ''' Fills the ZETT object (ZETTCAR, ZETTMC, ZETTBOAT or ZETTSTOP, bound late as they share
    ''' their property names), adds its element and tracks the ad with its flags.
    ''' </summary>
    Private Sub AddAd(ByVal p_objZETT As Object, ByVal p_nWebAdId As Integer, ByVal p_nBilId As Integer, ByVal p_bUploadImages As Boolean, ByVal p_bIsNewAd As Boolean)

        Dim strWebNum As String = Utility_ADS_GENERAL.CalculateWebNumFromWebID(p_nWebAdId)
        ' A ZETTSTOP is tied to its ad by this text alone.
        Dim strOrderNum As String = GetORDERNOForWebNum(strWebNum, m_objOdbcConnection)
        Dim bIsStopAd As Boolean = TypeOf p_objZETT Is ZETTSTOP

        With p_objZETT
            .AdReference = strOrderNum
            .Company = COMPANY_NAME
            .AdSource = m_strProvider
            .BradeNorVersion = Utility_SERVICE.version
        End With
        If Not bIsStopAd Then
            FillZETTObject(p_objZETT, p_nBilId)
        End If
        If p_bUploadImages Then
            p_objZETT.DictImages = CreateImagesListAndCopyImages(p_nBilId, strOrderNum)
            p_objZETT.ImageText = GetImageText(p_nBilId, m_objOdbcConnection)
        End If

        m_xmlElements.Add(BuildXmlZETT(p_objZETT, p_bUploadImages))

        Dim objWebAdUpdate As New Ad
        With objWebAdUpdate
            .s_strOrderNum = strOrderNum
            .s_strWebNum = strWebNum
            .s_intBilID = p_nBilId
            .s_bUploadImages = p_bUploadImages
            .s_bIsNewAd = p_bIsNewAd
            .s_bIsUpdateAd = Not p_bIsNewAd And Not bIsStopAd
            .s_bIsStopAd = bIsStopAd
        End With
        m_trackAds.Add(objWebAdUpdate)

    End Sub

    ''' <summary>
    ''' Fills a ZETTCAR, ZETTMC or ZETTBOAT from BilBrukt, the seller and the config as AUTODB_A
    ''' fills its car. The motorcycle has cylindercapacity where the car has enginevolume; the
    ''' boat has its measures, hull material and engine instead of the vehicle fields.
    ''' </summary>
    Private Sub FillZETTObject(ByVal p_objZETT As Object, ByVal p_nBilId As Integer)

        Dim objOdbcCommand As New Odbc.OdbcCommand("SELECT * FROM BilBrukt WHERE ID=?", m_objOdbcConnection)
        objOdbcCommand.Parameters.AddWithValue("?", p_nBilId)
        Dim objReader As Odbc.OdbcDataReader = objOdbcCommand.ExecuteReader()
        objReader.Read()

        Dim objSellerDetails As SellerDetails = GetSellerDetails(objReader("AnsvSelger").ToString, m_strPartnerId, m_objOdbcConnection)

        With p_objZETT
            .PublishFromTime = m_dtToday.ToString("dd.MM.yyyy")
            .StreetAddress1 = CONFIG_EX(m_strPartnerId & ".STREETADDRESS")
            .PostCode = CONFIG_EX(m_strPartnerId & ".ZIPCODE")
            .PostLocation = CONFIG_EX(m_strPartnerId & ".POSTLOCATION")
            .ContactName = objSellerDetails.NAME
            .ContactEmail = objSellerDetails.EMAIL
            .ContactPhone = objSellerDetails.PHONE
            .ContactMobile = objSellerDetails.MOBILE
            .ContactFax = CONFIG_EX(m_strPartnerId & ".FAX")
            .ContactUrl = CONFIG_EX(m_strPartnerId & ".URL")

            .make = objReader("Merke").ToString
            .model = objReader("Modell").ToString
            .type = objReader("Karosseri").ToString
            .price = objReader("Utsalg").ToString
            .modelyear = objReader("Aarsmodell").ToString
            .color = objReader("Farge").ToString
            .enginehp = objReader("Effekt").ToString
            .fueltype = objReader("Drivstoff").ToString
            .text = objReader("Tekst").ToString
            .colFeatures.AddRange(CreateEquipmentList(p_nBilId.ToString, m_objOdbcConnection))

            If TypeOf p_objZETT Is ZETTBOAT Then
                .length_cm = objReader("Lengde").ToString
                .width = objReader("Bredde").ToString
                .material = objReader("Materiale").ToString
                .enginemake = objReader("Motormerke").ToString
                .enginetype = objReader("Motortype").ToString
            Else
                .vehicletype = objReader("Kjoretoy").ToString
                .mileage = objReader("Kmstand").ToString
                .seats = objReader("Antseter").ToString
                .guarantee = objReader("GarantiTekst").ToString
                .wheeldrive = objReader("Drivhjul").ToString
                .geartype = objReader("Girtype").ToString
                .yearlyfeepaid = If(objReader("InklAarsavg").ToString = "True", "Yes", "No")
                If TypeOf p_objZETT Is ZETTMC Then
                    .cylindercapacity = objReader("Motor").ToString
                Else
                    .enginevolume = objReader("Motor").ToString
                    .variante = objReader("Variant").ToString
                    .reregistrationfee = objReader("Omregavgift").ToString
                    .reregistrationfeepaid = If(objReader("InklOmreg").ToString = "True", "Yes", "No")
                    ' Only the exact text "True" includes the plate.
                    If CONFIG("COMMON.DISPLAY_REGNO") = "True" Then
                        .registrationnumber = objReader("Regnr").ToString
                    End If
                End If
            End If
        End With

        objReader.Close()

    End Sub

    ''' <summary>
    ''' The ad element, named by the object's class, with one child per property filled in by
    ''' AddAd and FillZETTObject. Pictures are listed only when they were sent.
    ''' </summary>
    Private Function BuildXmlZETT(ByVal p_objZETT As Object, ByVal p_bUploadImages As Boolean) As XElement

        Dim xAd As XElement = Nothing
        With p_objZETT

            xAd = <<%= p_objZETT.GetType().Name %>>
                      <AdReference><%= .AdReference %></AdReference>
                      <Company><%= .Company %></Company>
                      <AdSource><%= .AdSource %></AdSource>
                      <BradeNorVersion><%= .BradeNorVersion %></BradeNorVersion>
                  </>
            If TypeOf p_objZETT Is ZETTSTOP Then
                Return xAd
            End If

            xAd.Add(<PublishFromTime><%= .PublishFromTime %></PublishFromTime>,
                    <StreetAddress1><%= .StreetAddress1 %></StreetAddress1>,
                    <PostCode><%= .PostCode %></PostCode>,
                    <PostLocation><%= .PostLocation %></PostLocation>,
                    <ContactName><%= .ContactName %></ContactName>,
                    <ContactEmail><%= .ContactEmail %></ContactEmail>,
                    <ContactPhone><%= .ContactPhone %></ContactPhone>,
                    <ContactMobile><%= .ContactMobile %></ContactMobile>,
                    <ContactFax><%= .ContactFax %></ContactFax>,
                    <ContactUrl><%= .ContactUrl %></ContactUrl>,
                    <make><%= .make %></make>,
                    <model><%= .model %></model>,
                    <type><%= .type %></type>,
                    <price><%= .price %></price>,
                    <modelyear><%= .modelyear %></modelyear>,
                    <color><%= .color %></color>,
                    <enginehp><%= .enginehp %></enginehp>,
                    <fueltype><%= .fueltype %></fueltype>,
                    <text><%= .text %></text>,
                    <colFeatures>
                        <%= From strFeature As String In CType(.colFeatures, List(Of String)) Select <feature><%= strFeature %></feature> %>
                    </colFeatures>)

            If TypeOf p_objZETT Is ZETTBOAT Then
                xAd.Add(<length_cm><%= .length_cm %></length_cm>,
                        <width><%= .width %></width>,
                        <material><%= .material %></material>,
                        <enginemake><%= .enginemake %></enginemake>,
                        <enginetype><%= .enginetype %></enginetype>)
            Else
                xAd.Add(<vehicletype><%= .vehicletype %></vehicletype>,
                        <mileage><%= .mileage %></mileage>,
                        <seats><%= .seats %></seats>,
                        <guarantee><%= .guarantee %></guarantee>,
                        <wheeldrive><%= .wheeldrive %></wheeldrive>,
                        <geartype><%= .geartype %></geartype>,
                        <yearlyfeepaid><%= .yearlyfeepaid %></yearlyfeepaid>)
                If TypeOf p_objZETT Is ZETTMC Then
                    xAd.Add(<cylindercapacity><%= .cylindercapacity %></cylindercapacity>)
                Else
                    xAd.Add(<enginevolume><%= .enginevolume %></enginevolume>,
                            <variante><%= .variante %></variante>,
                            <reregistrationfee><%= .reregistrationfee %></reregistrationfee>,
                            <reregistrationfeepaid><%= .reregistrationfeepaid %></reregistrationfeepaid>,
                            <registrationnumber><%= .registrationnumber %></registrationnumber>)
                End If
            End If

            If p_bUploadImages Then
                ' The key is the picture's Nr and the value the .jpg file name in the zip.
                xAd.Add(<DictImages>
                            <%= From kvpImage In CType(.DictImages, Dictionary(Of String, String)) Select <Image Nr=<%= kvpImage.Key %>><%= kvpImage.Value %></Image> %>
                        </DictImages>,
                        <ImageText><%= .ImageText %></ImageText>)
            End If

        End With
        Return xAd

    End Function

End Class
