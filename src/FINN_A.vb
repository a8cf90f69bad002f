''' <summary>
''' Builds the FINN upload for one partner: one IAD.IF file per ad and kind (CAR, MC, BOAT, MMO,
''' STOP, SALESINFO) and the resized pictures in the publish folder. As in AUTODB_A,
''' CreateFilesForPartner, UploadFiles and ProcessResultFiles share the stamp and tracking list of
''' this instance, so they must run on the same object in that order.
''' </summary>
Public Class FINN_A
    Inherits AdProcessorSuper

    Public Sub New(ByVal p_strPartnerId As String, ByVal p_listPartnerNr As List(Of String))

        MyBase.New("FINN", "finnftpuser", p_strPartnerId, p_listPartnerNr)

    End Sub

    ''' <summary>
    ''' Create the XML files and pictures needed to be sent to FINN.
    ''' </summary>
    ''' <returns>
    ''' True = files created and ready to be uploaded
    ''' False = no files created - no need for upload
    ''' </returns>
    Public Overrides Function CreateFilesForPartner() As Boolean

        ' The files and pictures of every ad go straight into the publish folder.
        m_strXmlFolderPath = m_strBaseDirectoryPath & "\"

        ' Each WebAd row set to be processed, as AUTODB_A reads them.
        ProcessWebAdRows("FINN", FINN_USE_DEPARTMENTS, Sub(objRow As Odbc.OdbcDataReader)
            Dim bAdPublished As Boolean = IsAdPublished(objRow)
            Dim bAdSelected As Boolean = IsAdSelected(objRow)
            Dim nWebAdID As Integer = CType(objRow("WebAdID"), Integer)
            Dim nBilID As Integer = CType(objRow("BilID"), Integer)
            Dim adType As String = CheckAdType(nBilID)
            Log("------------FINN Prosessing WebAdID:" & nWebAdID & " BilID:" & nBilID & " " & adType)

            Dim objWebAdUpdate As New Ad
            objWebAdUpdate.s_strWebNum = Utility_ADS_GENERAL.CalculateWebNumFromWebID(nWebAdID)
            objWebAdUpdate.s_intBilID = nBilID

            ' The same decision as AUTODB_A: new and update only for the kinds FINN takes
            ' here (car, motorcycle, boat), stop and sold for any kind.
            If bAdSelected And Not bAdPublished Then
                objWebAdUpdate.s_bIsNewAd = True
                objWebAdUpdate.s_bUploadImages = True
            ElseIf Not bAdSelected And bAdPublished Then
                objWebAdUpdate.s_bIsStopAd = True
            ElseIf bAdSelected And bAdPublished Then
                If CheckIsObjectSold(nBilID, m_objOdbcConnection) = True Then
                    objWebAdUpdate.s_bIsSoldAd = True
                Else
                    objWebAdUpdate.s_bIsUpdateAd = True
                    objWebAdUpdate.s_bUploadImages = IsAdUpdateImages(objRow)
                End If
            Else
                Log("------------No action since ad is not selected and not published - WebAdID : " & nWebAdID & " BilID : " & nBilID)
            End If

            If (objWebAdUpdate.s_bIsNewAd Or objWebAdUpdate.s_bIsUpdateAd) And _
               adType <> "TYPE-CAR" And adType <> "TYPE-MC" And adType <> "TYPE-BOAT" Then
                Log("------------FINN: " & adType & " ----> NOT SUPPORTED - WebAdID : " & nWebAdID)
            ElseIf objWebAdUpdate.s_bIsNewAd Or objWebAdUpdate.s_bIsUpdateAd Or objWebAdUpdate.s_bIsStopAd Or objWebAdUpdate.s_bIsSoldAd Then
                WriteAdFiles(objWebAdUpdate, adType)
                ' Tracked only once its files are written, so an ad that fails earlier is
                ' not looked up in the result.
                m_trackAds.Add(objWebAdUpdate)
            End If
        End Sub)

        Return m_trackAds.Count > 0

    End Function

    Public Overrides Sub ProcessResultFiles()
        ProcessResultFile("FINN")
    End Sub

    ''' <summary>
    ''' Writes the files of one ad: an IADIFSTOP or IADIFSALESINFO, or the ad object of its kind
    ''' and, when pictures go along, the IADIFMMO listing them. Everything is built before the
    ''' first file is written, so an ad that fails sends nothing.
    ''' </summary>
    Private Sub WriteAdFiles(ByVal p_objWebAdUpdate As Ad, ByVal p_strAdType As String)

        Dim objIADIF As Object
        Dim objMMO As IADIFMMO = Nothing

        With p_objWebAdUpdate
            .s_strOrderNum = GetORDERNOForWebNum(.s_strWebNum, m_objOdbcConnection)

            If .s_bIsStopAd Or .s_bIsSoldAd Then
                If .s_bIsStopAd Then
                    objIADIF = New IADIFSTOP
                Else
                    objIADIF = New IADIFSALESINFO
                End If
                objIADIF.PARTNER = m_strPartnerId
                objIADIF.ORDERNO = .s_strOrderNum
            Else
                objIADIF = BuildObjFINN(p_strAdType, .s_strOrderNum, .s_intBilID)
                If .s_bUploadImages Then
                    objMMO = New IADIFMMO
                    objMMO.PARTNER = m_strPartnerId
                    objMMO.ORDERNO = .s_strOrderNum
                    objMMO.att_OVERWRITE_MMO_MODUS = If(.s_bIsNewAd, "INSERT", "UPDATE")
                    ' Nr mapped to the resized picture's file name, in Nr order.
                    For Each kvpImage As KeyValuePair(Of String, String) In CreateImagesListAndCopyImages(.s_intBilID, .s_strOrderNum)
                        Dim objMo As New IADIFMMOMo
                        objMo.MO = kvpImage.Value
                        objMo.att_MO_PRIORITY = kvpImage.Key
                        objMMO.AddMo(objMo)
                    Next
                End If
            End If

            WriteXmlIADIF(.s_strWebNum, objIADIF)
            If objMMO IsNot Nothing Then
                WriteXmlIADIF(.s_strWebNum, objMMO)
            End If
        End With

    End Sub

    ''' <summary>
    ''' The IADIFCARObject, IADIFMCObject or IADIFBOATObject of the vehicle, filled from BilBrukt,
    ''' the seller and the config as AUTODB_A fills its car. The three are bound late where they
    ''' share property names. The setters look up the legal values and encode, so MAKE comes
    ''' before MODEL, and TOTAL and REGISTRATION before the registration tax attribute.
    ''' </summary>
    Private Function BuildObjFINN(ByVal p_strAdType As String, ByVal p_strOrderNum As String, ByVal p_nBilId As Integer) As Object

        Dim objOdbcCommand As New Odbc.OdbcCommand("SELECT * FROM BilBrukt WHERE ID=?", m_objOdbcConnection)
        objOdbcCommand.Parameters.AddWithValue("?", p_nBilId)
        Dim objReader As Odbc.OdbcDataReader = objOdbcCommand.ExecuteReader()
        objReader.Read()

        Dim dtEndDate As Date = m_dtToday.Date.AddMonths(CType(CONFIG("FINN.AD_ACTIVE_MONTHS"), Integer))
        Dim objSellerDetails As SellerDetails = GetSellerDetails(CStr(objReader("AnsvSelger")), m_strPartnerId, m_objOdbcConnection)
        Dim objAd As Object

        Select Case p_strAdType
            Case "TYPE-CAR"
                objAd = New IADIFCARObject
            Case "TYPE-MC"
                objAd = New IADIFMCObject
            Case Else
                objAd = New IADIFBOATObject
        End Select

        With objAd
            .ORDERNO = p_strOrderNum
            .FROMDATE = m_dtToday.ToString("dd.MM.yyyy")
            .TODATE = dtEndDate.ToString("dd.MM.yyyy")
            .USER_REFERENCE = GetUserReference(CStr(p_nBilId), m_objOdbcConnection)
            .STREETADDRESS = CONFIG_EX(m_strPartnerId & ".STREETADDRESS")
            .ZIPCODE = CONFIG_EX(m_strPartnerId & ".ZIPCODE")
            .COUNTRYCODE = CONFIG_EX(m_strPartnerId & ".COUNTRYCODE")
            .NAME = objSellerDetails.NAME
            .PHONE = objSellerDetails.PHONE
            .MOBILE = objSellerDetails.MOBILE
            .EMAIL = objSellerDetails.EMAIL
            .FAX = CONFIG_EX(m_strPartnerId & ".FAX")
            .URL = CONFIG_EX(m_strPartnerId & ".URL")

            .YEAR_MODEL = CStr(objReader("Aarsmodell"))
            .WEIGHT = CStr(objReader("Vekt"))
            .FUEL = CStr(objReader("Drivstoff"))
            .DESCRIPTION = CStr(objReader("Tekst"))
            ' Only the exact text "True" includes the plate, as in AUTODB_A.
            If CONFIG("COMMON.DISPLAY_REGNO") = "True" Then
                .REGNO = objReader("Regnr") & ""
            End If
            For Each strEquipment As String In CreateEquipmentList(CStr(p_nBilId), m_objOdbcConnection)
                .EquipmentAdd(strEquipment)
            Next

            If p_strAdType = "TYPE-BOAT" Then
                .BOAT_CLASS = CStr(objReader("Karosseri"))
                .BOAT_MAKE = CStr(objReader("Merke"))
                .BOAT_MODEL = CStr(objReader("Modell"))
                .AMOUNT = CStr(objReader("Utsalg"))
                .LENGTH_CM = CStr(objReader("Lengde"))
                .WIDTH = CStr(objReader("Bredde"))
                .DEPTH = CStr(objReader("Dybde"))
                .EXTERIOR_COLOUR_MAIN = CStr(objReader("Farge"))
                .MATERIAL = CStr(objReader("Materiale"))
                .NO_OF_SEATS = CStr(objReader("Antseter"))
                .NO_OF_SLEEPERS = CStr(objReader("Soveplasser"))
                .MOTORMAKE = CStr(objReader("Motormerke"))
                .MOTORTYPE = CStr(objReader("Motortype"))
                .MOTORSIZE = CStr(objReader("Effekt"))
            Else
                .MAKE = CStr(objReader("Merke"))
                .MODEL = CStr(objReader("Modell"))
                .MODEL_SPECIFICATION = CStr(objReader("Motor")) & " " & CStr(objReader("Variant"))
                .MILEAGE = CStr(objReader("Kmstand"))
                .EXTERIOR_COLOUR = CStr(objReader("FargeNavn"))
                .EFFECT = CStr(objReader("Effekt"))
                .VOLUME = CStr(objReader("Motor"))
                .NO_OF_OWNERS = CStr(objReader("AntEiere"))
                .WARRANTY = objReader("GarantiTekst") & ""
                .TOTAL = CStr(objReader("Utsalg"))
                .REGISTRATION = CStr(objReader("Omregavgift"))
                ' FINN turns "yes" into "no" and takes the registration tax out of TOTAL.
                Dim strRegTaxIncluded As String = If(CStr(objReader("InklOmreg")) = "True", "yes", "no")
                Dim strRoadTaxIncluded As String = If(CStr(objReader("InklAarsavg")) = "True", "yes", "no")

                If p_strAdType = "TYPE-MC" Then
                    .MC_MAIN_CATEGORY = CStr(objReader("Kjoretoy"))
                    .MC_SUB_CATEGORY = CStr(objReader("Karosseri"))
                    .att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED = strRegTaxIncluded
                    .att_MOTOR_PRICE__ROADTAX_INCLUDED = strRoadTaxIncluded
                Else
                    .att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED = strRegTaxIncluded
                    .att_MOTOR_PRICE_ROADTAX_INCLUDED = strRoadTaxIncluded
                    .att_MOTOR_PRICE_REREGISTRATION_EXEMPTION = If(CStr(objReader("FritattOmreg")) = "True", "yes", "no")
                    .REGISTRATION_FIRST = Format(objReader("ForsteReg"), "dd.MM.yyyy")
                    .REGISTRATION_CLASS = CStr(objReader("Kjoretoy"))
                    .BODY_TYPE = CStr(objReader("Karosseri"))
                    .EXTERIOR_COLOUR_MAIN = CStr(objReader("Farge"))
                    .INTERIOR_COLOUR = CStr(objReader("InteriorFarge"))
                    .NO_OF_DOORS = CStr(objReader("Antdorer"))
                    .NO_OF_SEATS = CStr(objReader("Antseter"))
                    .TRANSMISSION = CStr(objReader("Girtype"))
                    .att_TRANSMISSION_SEARCHKEY = CStr(objReader("Girtype"))
                    .WHEEL_DRIVE = CStr(objReader("Drivhjul"))
                    .att_WHEEL_DRIVE_SEARCHKEY = CStr(objReader("Drivhjul"))
                    .WARRANTY_DURATION = objReader("GarantiMnd") & ""
                    .WARRANTY_DISTANCE = objReader("GarantiKm") & ""
                End If
            End If
        End With

        objReader.Close()
        Return objAd

    End Function

    ''' <summary>
    ''' Writes one IADIF object as its file (kind = the object's element name), under a root
    ''' IAD.IF.&lt;kind&gt; that carries the IADIFAdHead first.
    ''' </summary>
    Private Sub WriteXmlIADIF(ByVal p_strWebNum As String, ByVal p_objIADIF As Object)

        Dim xObject As XElement = BuildXmlIADIF(p_objIADIF)
        Dim strKind As String = xObject.Name.LocalName
        WriteXmlToFileCommon(p_strWebNum, strKind, _
                             New XDocument(New XElement("IAD.IF." & strKind, BuildXmlIADIF(BuildHeadObjectCommon(p_strWebNum)), xObject)))

    End Sub

    ''' <summary>
    ''' The element of an IADIF object, named by its class without IADIF and Object (CAR, MC,
    ''' BOAT, MMO, MMOMO, STOP, SALESINFO, ADHEAD). Each property that was set becomes, in
    ''' declaration order: a child element of its name; with the prefix att_ an attribute, carried
    ''' by the child element named before a double underscore (created when missing) or else by
    ''' this element; a list one child per entry (EQUIPMENT for colEquipment, an element of its own
    ''' for each IADIFMMOMo). The values are already encoded by the setters.
    ''' </summary>
    Private Function BuildXmlIADIF(ByVal p_objIADIF As Object) As XElement

        Dim xObject As New XElement(p_objIADIF.GetType().Name.Replace("IADIF", "").Replace("Object", "").ToUpper())

        For Each objProperty As Reflection.PropertyInfo In p_objIADIF.GetType().GetProperties()
            Dim strName As String = objProperty.Name
            Dim objValue As Object = objProperty.GetValue(p_objIADIF, Nothing)

            If objValue Is Nothing Then
                ' Not set: left out.
            ElseIf TypeOf objValue Is Collections.IList Then
                For Each objItem As Object In objValue
                    If TypeOf objItem Is String Then
                        xObject.Add(New XElement(strName.Substring(3).ToUpper(), objItem))
                    Else
                        xObject.Add(BuildXmlIADIF(objItem))
                    End If
                Next
            ElseIf strName.StartsWith("att_") Then
                Dim xCarrier As XElement = xObject
                strName = strName.Substring(4)
                Dim nSplit As Integer = strName.IndexOf("__")
                If nSplit > 0 Then
                    xCarrier = xObject.Element(strName.Substring(0, nSplit))
                    If xCarrier Is Nothing Then
                        xCarrier = New XElement(strName.Substring(0, nSplit))
                        xObject.Add(xCarrier)
                    End If
                    strName = strName.Substring(nSplit + 2)
                End If
                xCarrier.SetAttributeValue(strName, objValue)
            Else
                xObject.Add(New XElement(strName, objValue))
            End If
        Next

        Return xObject

    End Function

End Class
