''' <summary>
''' Publishing to AUTODB through RUN("AUTODB") as the worker joins it, on the sample dealer and
''' the stand-ins.
''' </summary>
Public Class AutodbTests

    ''' <summary>
    ''' The partner ids come from Utility_CONFIG for AUTODBPARTNER1, so every test here sends the
    ''' same set of AUTODB ads.
    ''' </summary>
    Private Function NewRun() As RUN
        Return New RUN("AUTODBPARTNER1", Utility_CONFIG.AUTODB_DISTINCT_PARTNERIDS("AUTODBPARTNER1"), "AUTODB")
    End Function

    ' The new ad's car has no registration number, a Tiptronic gearbox (AUTODB's automatic) and a
    ' seller whose contact has no private phone.
    <Fact>
    Public Sub Run_PublishesNewUpdateStopAndSold()
        TestEnv.FreshDealer()
        TestEnv.Exec("UPDATE BilBrukt SET Regnr=NULL, Girtype=? WHERE ID=?", "Tiptronic", 1)
        TestEnv.Exec("UPDATE Kunde SET TelefonPrivat=NULL WHERE ID=?", 101)
        Dim objRun As RUN = NewRun()
        objRun.CreateAndUploadFilesForPartner()
        ' StandIns checks the AUTODB new/ folder about once a second and writes result/<zip
        ' name>.result.xml before moving the zip to done/, so the results are read only once that
        ' wait has returned.
        Dim strZip As String = TestEnv.WaitForMarketResult("AUTODB")
        objRun.ProsessResultFilesForPartner()

        Using objZip As Compression.ZipArchive = Compression.ZipFile.OpenRead(strZip)
            Dim xFeed As XElement = XElement.Load(objZip.Entries.Single(Function(e) e.Name.EndsWith(".xml")).Open())
            ' The new ad (8) and the update (10) go out as Active, the stopped ad (11) as Delete
            ' and the sold ad (12) as Sold; WebAd 9 is not in the feed at all.
            Assert.Equal({"000008|Active", "000010|Active", "000011|Delete", "000012|Sold"},
                         xFeed.Elements("Ad").Select(Function(a) a.Element("Id").Value.Trim() & "|" & a.Element("Status").Value.Trim()).ToArray())
            ' The picture references use the <web number>_<n>.jpg names that are also entries in
            ' the zip, so StandIns finds no missing picture and gives no WARNING.
            Assert.Equal("000008_1.jpg", xFeed.Elements("Ad").First().Element("Graphics").Elements("Image").First().Attribute("Reference").Value)
            Assert.Equal("2", xFeed.Elements("Ad").First().Element("Car").Element("Transmission").Attribute("id").Value)
            Using objImage As Drawing.Image = Drawing.Image.FromStream(objZip.GetEntry("000008_1.jpg").Open())
                ' Pictures are expected to be scaled to fit within 800 by 600.
                Assert.True(objImage.Width <= 800 AndAlso objImage.Height <= 600)
            End Using
        End Using

        Assert.IsType(Of DateTime)(TestEnv.WebAd("PublisertDato", 8))
        Assert.Equal("http://www.autodb.example/ad/000008", TestEnv.WebAd("Url", 8))
        Assert.IsType(Of DateTime)(TestEnv.WebAd("BilderOppdatertDato", 8))
        Assert.True(CDate(TestEnv.WebAd("AnnonseOppdatertDato", 10)) > #1/1/2026#)
        Assert.IsType(Of DateTime)(TestEnv.WebAd("StoppetDato", 11))
        Assert.IsType(Of DateTime)(TestEnv.WebAd("StoppetDato", 12))
        Assert.Equal(DBNull.Value, TestEnv.WebAd("PublisertDato", 9))
        ' After the results are processed, no AUTODB WebAd row may still be waiting with
        ' TilProsess=1.
        Assert.Equal(0L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE AnnonseHvor=? AND TilProsess=1", "AUTODB")))
    End Sub

    <Fact>
    Public Sub Run_ErrorResultMarksTheAdFailed()
        TestEnv.FreshDealer()
        ' StandIns marks an Active ad ERROR when its Make, Model or Price is empty, and the empty
        ' Merke is expected to end that way for WebAd 8.
        TestEnv.Exec("UPDATE BilBrukt SET Merke=? WHERE ID=?", "", 1)
        Dim objRun As RUN = NewRun()
        objRun.CreateAndUploadFilesForPartner()
        TestEnv.WaitForMarketResult("AUTODB")
        objRun.ProsessResultFilesForPartner()

        Assert.IsType(Of DateTime)(TestEnv.WebAd("AnnonseFeiletDato", 8))
        Assert.IsType(Of DateTime)(TestEnv.WebAd("BilderFeiletDato", 8))
        Assert.Equal(DBNull.Value, TestEnv.WebAd("PublisertDato", 8))
    End Sub

    <Fact>
    Public Sub Run_WithoutResultFileQueuesTheAdsAgain()
        TestEnv.FreshDealer()
        Dim objRun As RUN = NewRun()
        objRun.CreateAndUploadFilesForPartner()
        TestEnv.WaitForMarketResult("AUTODB")
        ' Removing the result files leaves ProsessResultFilesForPartner with nothing to read for
        ' the zip it uploaded.
        For Each strFile As String In Directory.GetFiles(Path.Combine(TestEnv.RunFolder, "ftp", "AUTODB", "result"))
            File.Delete(strFile)
        Next
        objRun.ProsessResultFilesForPartner()

        ' All four ads of the feed (8, 10, 11 and 12) are expected back in the queue with
        ' TilProsess=1, and ad 8 gets its pictures flagged as changed.
        Assert.Equal(4L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAd WHERE AnnonseHvor=? AND TilProsess=1", "AUTODB")))
        Assert.Equal("True", TestEnv.WebAd("BilderEndret", 8).ToString())
        Assert.Equal(DBNull.Value, TestEnv.WebAd("PublisertDato", 8))
    End Sub

End Class
