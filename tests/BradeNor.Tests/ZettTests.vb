''' <summary>
''' RUN with "ZETT" (ZETT_A) on the sample dealer and the stand-ins. The sample's ZETT ads:
''' 13 car, 14 motorcycle, 15 boat, 16 caravan (all new, pictures changed), 17 update, 18 stop,
''' 19 sold.
''' </summary>
Public Class ZettTests

    ' One element per ad named by its class, pictures in the zip, and the result's dates and Url.
    <Fact>
    Public Sub Run_PublishesAdsAndRecordsResult()
        TestEnv.FreshDealer()
        Dim strZip As String = PublishZett()

        Using objZip As Compression.ZipArchive = Compression.ZipFile.OpenRead(strZip)
            Dim xFeed As XElement
            Using objReader As New StreamReader(objZip.Entries.Single(Function(e) e.Name.EndsWith(".xml")).Open())
                xFeed = XElement.Parse(objReader.ReadToEnd())
            End Using
            Dim xAds As XElement() = xFeed.Elements().Where(Function(x) x.Element("AdReference") IsNot Nothing).ToArray()

            ' The caravan is not taken by ZETT; stop and sold both withdraw the ad.
            Assert.Equal({"000013 ZETTCAR", "000014 ZETTMC", "000015 ZETTBOAT", "000017 ZETTCAR", "000018 ZETTSTOP", "000019 ZETTSTOP"},
                         xAds.Select(Function(x) x.Element("AdReference").Value & " " & x.Name.LocalName))
            Assert.Equal({"Skoda", "Octavia", "229000", "AB12345", "689", "Plast"},
                         {xAds(0).Element("make").Value, xAds(0).Element("model").Value, xAds(0).Element("price").Value,
                          xAds(0).Element("registrationnumber").Value, xAds(1).Element("cylindercapacity").Value, xAds(2).Element("material").Value})
            ' Only the new ads send pictures, and each one named is in the zip.
            Dim arrJpg As String() = {"000013_1.jpg", "000013_2.jpg", "000014_1.jpg", "000014_2.jpg", "000015_1.jpg", "000015_2.jpg"}
            Assert.Equal(arrJpg, xFeed.Descendants("Image").Select(Function(x) x.Value))
            Assert.Equal(arrJpg, objZip.Entries.Select(Function(e) e.Name).Where(Function(n) n.EndsWith(".jpg")).OrderBy(Function(n) n))
        End Using

        Assert.Equal("13 PUI http://www.zett.example/ad/000013|14 PUI http://www.zett.example/ad/000014|" &
                     "15 PUI http://www.zett.example/ad/000015|16  |17 U http://www.zett.example/ad/000017|18 S |19 S ", Outcomes())
    End Sub

    ''' <summary>
    ''' Runs ZETT for the sample partner as the worker does, with the stand-in's result between
    ''' upload and processing, and returns the zip the stand-in took in.
    ''' </summary>
    Private Function PublishZett() As String
        Dim kvpPartner As KeyValuePair(Of String, List(Of String)) = Utility_CONFIG.ZETT_DISTINCT_PARTNERIDS.First()
        Dim objRun As New RUN(kvpPartner.Key, kvpPartner.Value, "ZETT")
        objRun.CreateAndUploadFilesForPartner()
        Dim strZip As String = TestEnv.WaitForMarketResult("ZETT")
        objRun.ProsessResultFilesForPartner()
        Return strZip
    End Function

    ''' <summary>
    ''' Per ZETT ad, "|"-separated: WebAdID, the dates set today (P published, U updated, I pictures,
    ''' S stopped, F failed, E pictures failed) and the Url.
    ''' </summary>
    Private Function Outcomes() As String
        Return TestEnv.Scalar("SELECT group_concat(WebAdID || ' ' || " &
            "CASE WHEN PublisertDato >= t.d THEN 'P' ELSE '' END || CASE WHEN AnnonseOppdatertDato >= t.d THEN 'U' ELSE '' END || " &
            "CASE WHEN BilderOppdatertDato >= t.d THEN 'I' ELSE '' END || CASE WHEN StoppetDato >= t.d THEN 'S' ELSE '' END || " &
            "CASE WHEN AnnonseFeiletDato >= t.d THEN 'F' ELSE '' END || CASE WHEN BilderFeiletDato >= t.d THEN 'E' ELSE '' END || " &
            "' ' || IFNULL(Url, ''), '|') FROM WebAd, (SELECT ? AS d) t WHERE AnnonseHvor=?", Date.Today.ToString("yyyy-MM-dd"), "ZETT")
    End Function

End Class
