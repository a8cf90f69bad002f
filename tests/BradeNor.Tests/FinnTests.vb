''' <summary>
''' Publishing to FINN through RUN("FINN") as the worker joins it, on the sample dealer and
''' the stand-ins.
''' </summary>
Public Class FinnTests

    Private Function NewRun() As RUN
        ' With no departments in the sample, this list is {"NO_DEPARTMENTS"}, as ConfigTests
        ' shows.
        Return New RUN("FINNPARTNER1", Utility_CONFIG.FINN_DISTINCT_PARTNERIDS("FINNPARTNER1"), "FINN")
    End Function

    <Fact>
    Public Sub Run_PublishesNewUpdateStopAndSold()
        TestEnv.FreshDealer()
        Dim objRun As RUN = NewRun()
        objRun.CreateAndUploadFilesForPartner()
        Dim strZip As String = TestEnv.WaitForMarketResult("FINN")
        objRun.ProsessResultFilesForPartner()

        ' StandIns decides the FINN status from the last "_" part of each file name. CAR, MC, BOAT
        ' and MMO count as active, while STOP and SALESINFO do not, so 000006_STOP is noted OK
        ' without any field check.
        Using objZip As Compression.ZipArchive = Compression.ZipFile.OpenRead(strZip)
            ' One file per ad and kind; the caravan (WebAd 4) is not taken, the update (5) has no
            ' pictures.
            Assert.Equal({"000001_CAR", "000001_MMO", "000002_MC", "000002_MMO", "000003_BOAT", "000003_MMO",
                          "000005_CAR", "000006_STOP", "000007_SALESINFO"},
                         objZip.Entries.Where(Function(e) e.Name.EndsWith(".xml")).Select(Function(e) String.Join("_", e.Name.Replace(".xml", "").Split("_"c).Skip(3))).OrderBy(Function(s) s).ToArray())
            ' The upload reference is the partner id, "_" and the six-digit web number:
            ' FINNPARTNER1_000001.
            Dim xCar As XElement = XElement.Load(objZip.Entries.Single(Function(e) e.Name.EndsWith("000001_CAR.xml")).Open())
            Assert.Equal("FINNPARTNER1_000001", xCar.Element("ADHEAD").Element("UPLOAD_REFERENCE").Value)
            ' StandIns needs MAKE, MODEL and TOTAL on a CAR entry; the price is sent with the tax
            ' flag "no", as RegistrationTaxIncluded below explains.
            Assert.Equal({"skoda", "octavia", "224500", "no"},
                         {xCar.Element("CAR").Element("MAKE").Value, xCar.Element("CAR").Element("MODEL").Value,
                          xCar.Element("CAR").Element("TOTAL").Value, xCar.Element("CAR").Attribute("MOTOR_PRICE_REGISTRATIONTAX_INCLUDED").Value})
            Dim xMC As XElement = XElement.Load(objZip.Entries.Single(Function(e) e.Name.EndsWith("000002_MC.xml")).Open())
            ' On a motorcycle the tax flag is an attribute of MOTOR_PRICE, while on a car it sits
            ' on the CAR element.
            Assert.Equal("no", xMC.Element("MC").Element("MOTOR_PRICE").Attribute("REGISTRATIONTAX_INCLUDED").Value)
            Dim xMMO As XElement = XElement.Load(objZip.Entries.Single(Function(e) e.Name.EndsWith("000001_MMO.xml")).Open())
            Assert.Equal("INSERT", xMMO.Element("MMO").Attribute("OVERWRITE_MMO_MODUS").Value)
            ' The MO values name picture entries in the same zip; a .jpg name missing from the zip
            ' would make StandIns report WARNING.
            Assert.Equal({"000001_1.jpg", "000001_2.jpg"}, xMMO.Descendants("MO").Select(Function(x) x.Value).ToArray())
            Using objImage As Drawing.Image = Drawing.Image.FromStream(objZip.GetEntry("000001_1.jpg").Open())
                Assert.True(objImage.Width <= 800 AndAlso objImage.Height <= 600)
            End Using
        End Using

        For Each intWebAdID As Integer In {1, 2, 3}
            Assert.IsType(Of DateTime)(TestEnv.WebAd("PublisertDato", intWebAdID))
            Assert.IsType(Of DateTime)(TestEnv.WebAd("BilderOppdatertDato", intWebAdID))
            Assert.Equal("http://www.finn.example/ad/00000" & intWebAdID, TestEnv.WebAd("Url", intWebAdID))
        Next
        Assert.True(CDate(TestEnv.WebAd("AnnonseOppdatertDato", 5)) > #1/1/2026#)
        Assert.IsType(Of DateTime)(TestEnv.WebAd("StoppetDato", 6))
        Assert.IsType(Of DateTime)(TestEnv.WebAd("StoppetDato", 7))
        ' The caravan (WebAd 4) is never sent, so it stays unpublished.
        Assert.Equal(DBNull.Value, TestEnv.WebAd("PublisertDato", 4))
        Assert.Equal(0L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE AnnonseHvor=? AND TilProsess=1", "FINN")))
    End Sub

    ' The user reference is the internal nr and the seller's user name; a NULL Nr, a NULL
    ' responsible seller or a missing car leaves those parts out.
    <Fact>
    Public Sub GetUserReference_LeavesOutWhatIsMissing()
        TestEnv.FreshDealer()
        ' Car 1 loses both its internal nr and its responsible seller; car 2 is left as the sample
        ' has it.
        TestEnv.Exec("UPDATE BilBrukt SET Nr=NULL, AnsvSelger=NULL WHERE ID=?", 1)
        Using objConn As New OdbcConnection(Utility_CONFIG.CONN_STRING)
            objConn.Open()
            ' Car 2 keeps both parts, nr 1002 and the seller's user name, joined by "_".
            Assert.Equal("1002_kari", Utility_ADS_GENERAL.GetUserReference("2", objConn))
            ' With both parts missing, the result is "" and no bare "_" is left.
            Assert.Equal("", Utility_ADS_GENERAL.GetUserReference("1", objConn))
            ' A car id with no row also gives "".
            Assert.Equal("", Utility_ADS_GENERAL.GetUserReference("99", objConn))
        End Using
    End Sub

    ' With the registration tax included, a numeric TOTAL loses the tax, an empty tax counts as 0
    ' and an empty TOTAL stays empty.
    <Fact>
    Public Sub RegistrationTaxIncluded_TakesTheTaxOutOfANumericTotal()
        ' Setting the flag to "yes" reads back as "no", and an empty REGISTRATION counts as 0, so
        ' TOTAL stays 229000 - 0 = 229000.
        Dim objCar As New IADIFCARObject With {.TOTAL = "229000", .REGISTRATION = ""}
        objCar.att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED = "yes"
        Assert.Equal({"229000", "no"}, {objCar.TOTAL, objCar.att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED})
        ' A TOTAL that is empty is not a number, so it stays "" even though the tax here is 4500.
        Dim objMC As New IADIFMCObject With {.TOTAL = "", .REGISTRATION = "4500"}
        objMC.att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED = "yes"
        Assert.Equal({"", "no"}, {objMC.TOTAL, objMC.att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED})
    End Sub

End Class
