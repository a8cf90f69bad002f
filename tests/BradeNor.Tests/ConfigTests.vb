''' <summary>
''' Finding the database, upgrading its schema and loading the settings.
''' </summary>
Public Class ConfigTests

    ' config.xml two folders above the program folder names the dealer folder under the unc
    ' element called Belvevo, and the connection string opens the database under either spelling.
    <Fact>
    Public Sub SetUNCPathAndConnString_FindsConfigAndDatabase()
        TestEnv.FreshDealer()
        ' GetMyDir's backslashes are turned into "/" so that Directory.GetParent can walk up the
        ' path on Unix as well; config.xml sits two folders above the program folder.
        Dim strConfig As String = Path.Combine(Directory.GetParent(Directory.GetParent(Utility_GENERAL.GetMyDir().Replace("\", "/")).FullName).FullName, "config.xml")
        ' The real config.xml is kept here and written back in the Finally block, so later tests
        ' still find the database.
        Dim strOriginal As String = File.ReadAllText(strConfig)
        Dim strDb As String = Path.Combine(TestEnv.DataFolder, "Belvevo.mdb")
        Try
            ' The first unc entry points to a folder that does not exist, so passing the test
            ' needs the entry named Belvevo to be picked, not simply the first one.
            File.WriteAllText(strConfig, "<config><unc><navn>Annet</navn><path>/nowhere</path></unc>" &
                              "<unc><navn>Belvevo</navn><path>" & TestEnv.DataFolder & "</path></unc></config>")
            For Each strName As String In {"Belvevo.mdb", "belvevo.mdb"}
                ' The rename goes through a .tmp name because a move to the same name, or to a
                ' name that differs only in case, cannot be done in one step on a file system that
                ' ignores case.
                File.Move(strDb, strDb & ".tmp")
                File.Move(strDb & ".tmp", Path.Combine(TestEnv.DataFolder, strName))
                strDb = Path.Combine(TestEnv.DataFolder, strName)

                ' The call is repeated for each spelling, so UNC_PATH and the connection string
                ' are worked out again from the renamed file.
                Utility_CONFIG.SetUNCPathAndConnString()

                Assert.Equal(TestEnv.DataFolder, Utility_CONFIG.UNC_PATH)
                ' A row from Lisens shows that the new connection string really opens the database
                ' file under its current spelling.
                Assert.Equal("Bil-Ås AS", TestEnv.Scalar("SELECT Navn FROM Lisens"))
            Next
        Finally
            File.WriteAllText(strConfig, strOriginal)
            ' strDb holds the last spelling tried, so this move brings the file back to
            ' Belvevo.mdb.
            File.Move(strDb, Path.Combine(TestEnv.DataFolder, "Belvevo.mdb"))
        End Try
    End Sub

    ' An old database gets the 1.5.5, 1.5.7 and 1.5.9 steps; a second run changes nothing.
    <Fact>
    Public Sub UpdateDBSchema_UpgradesAnOldDatabaseOnce()
        TestEnv.FreshDealer()
        ' Dropping these tables and columns and deleting the AUTODB, ZETT and SYSTEM settings
        ' makes the database look as it did before the upgrade steps.
        TestEnv.Exec("DROP TABLE WebAdEvents")
        TestEnv.Exec("DROP TABLE WebAdStatus")
        TestEnv.Exec("ALTER TABLE CarWEBAvd DROP COLUMN AutodbPartnerID")
        TestEnv.Exec("ALTER TABLE CarWEBAvd DROP COLUMN ZettPartnerID")
        TestEnv.Exec("DELETE FROM WebAdConfig WHERE Gjelder IN (?, ?, ?)", "AUTODB", "ZETT", "SYSTEM")

        Utility_DATABASE_UPDATE.UpdateDBSchema()

        ' The upgrade records exactly one ServiceLastRun event from the Service system.
        Assert.Equal(1L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAdEvents WHERE SYSTEM=? AND TYPE=?", "Service", "ServiceLastRun")))
        Assert.Equal(0L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAdStatus")))
        ' COUNT of a column counts only non-NULL values, so 0 means both new columns came back
        ' empty on every department row.
        Assert.Equal(0L, CLng(TestEnv.Scalar("SELECT COUNT(AutodbPartnerID) + COUNT(ZettPartnerID) FROM CarWEBAvd")))
        Assert.Equal("ftp://import.zett.no/", TestEnv.Scalar("SELECT Verdi FROM WebAdConfig WHERE Gjelder=? AND Navn=?", "ZETT", "FTP_URL_PROD"))
        Assert.Equal("False", TestEnv.Scalar("SELECT Verdi FROM WebAdConfig WHERE Gjelder=? AND Navn=?", "AUTODB", "RUN_ADS"))
        Assert.Equal("12", TestEnv.Scalar("SELECT Verdi FROM WebAdConfig WHERE Gjelder=? AND Navn=?", "COMMON", "SLEEP_WAIT_RESULT"))
        Assert.Equal("3", TestEnv.Scalar("SELECT Verdi FROM WebAdConfig WHERE Gjelder=? AND Navn=?", "COMMON", "SLEEP_MAIN_RUN"))
        Assert.Equal("1.5.9", TestEnv.Scalar("SELECT Verdi FROM WebAdConfig WHERE Gjelder=? AND Navn=?", "SYSTEM", "DB_SCHEMA_VERSION"))

        ' A setting changed by hand must survive, which shows that the second run does not write
        ' its default over an existing value.
        TestEnv.Exec("UPDATE WebAdConfig SET Verdi=? WHERE Gjelder=? AND Navn=?", "1", "COMMON", "SLEEP_WAIT_RESULT")
        Dim lngRows As Long = CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAdConfig"))
        Utility_DATABASE_UPDATE.UpdateDBSchema()
        Assert.Equal(lngRows, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAdConfig")))
        ' The second run adds no settings, yet the event count grows from 1 to 2.
        Assert.Equal(2L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAdEvents")))
        Assert.Equal("1", TestEnv.Scalar("SELECT Verdi FROM WebAdConfig WHERE Gjelder=? AND Navn=?", "COMMON", "SLEEP_WAIT_RESULT"))
    End Sub

    ' Settings, DEFAULT fallback, company name, and partner ids without and with departments.
    <Fact>
    Public Sub Refresh_LoadsSettingsPartnersAndCompany()
        TestEnv.FreshDealer()

        Assert.Equal("True", Utility_CONFIG.CONFIG("FINN.RUN_ADS"))
        ' CONFIG_RET_BLANK gives "" for a key that does not exist instead of failing.
        Assert.Equal("", Utility_CONFIG.CONFIG_RET_BLANK("FINN.NO_SUCH_KEY"))
        Assert.Equal("http://www.bil-aas.example/finn", Utility_CONFIG.CONFIG_EX("FINNPARTNER1.URL"))
        Assert.Equal("0155", Utility_CONFIG.CONFIG_EX("FINNPARTNER1.ZIPCODE"))
        Assert.Equal("Bil_AAs_AS", Utility_CONFIG.COMPANY_NAME)
        Assert.Equal("3.2.15", Utility_CONFIG.TBVersion)
        Assert.False(Utility_CONFIG.FINN_USE_DEPARTMENTS)
        ' Without departments, the partner's only id is the marker "NO_DEPARTMENTS".
        Assert.Equal({"NO_DEPARTMENTS"}, Utility_CONFIG.FINN_DISTINCT_PARTNERIDS("FINNPARTNER1").ToArray())

        ' Departments 1 and 3 get partner P1 and department 2 gets P2; the settings hold nothing
        ' new until Refresh reloads them.
        TestEnv.Exec("UPDATE CarWEBAvd SET FinnPartnerID=? WHERE Nr=?", "P1", 1)
        TestEnv.Exec("UPDATE CarWEBAvd SET FinnPartnerID=? WHERE Nr=?", "P2", 2)
        TestEnv.Exec("INSERT INTO CarWEBAvd (Nr, FinnPartnerID) VALUES (?, ?)", 3, "P1")
        Utility_CONFIG.Refresh()

        Assert.True(Utility_CONFIG.FINN_USE_DEPARTMENTS)
        Assert.False(Utility_CONFIG.AUTODB_USE_DEPARTMENTS)
        ' Each partner id maps to the department numbers that carry it, in order: P1 to 1 and 3,
        ' P2 to 2. The log form joins the distinct partner ids with "_".
        Assert.Equal({"1", "3"}, Utility_CONFIG.FINN_DISTINCT_PARTNERIDS("P1").ToArray())
        Assert.Equal({"2"}, Utility_CONFIG.FINN_DISTINCT_PARTNERIDS("P2").ToArray())
        Assert.Equal("P1_P2", Utility_CONFIG.Log_FINN_partnerids)
    End Sub

    ' The legal values come from the maker's site and the lookups answer.
    <Fact>
    Public Sub DownloadAndTestLegalXML_LoadsTheLegalValues()
        TestEnv.FreshDealer()
        ' The download goes through the http_proxy to StandIns on port 8089, which serves the
        ' run's own LEGAL_VALUES.xml when there is one and the stubs copy otherwise.
        Utility_CONFIG.DownloadAndTestLegalXML()

        Assert.Equal("skoda", Utility_ADS_GENERAL.GetValueFromXML("finn_ad", "/LEGALVALUES/CAR/CAR_MAKE/M[@name='Skoda']", "M", Nothing, True))
        Assert.Equal("red", Utility_ADS_GENERAL.GetValueFromXML("finn_ad", "/LEGALVALUES/CAR/CAR_EXTERIOR_COLOURMAIN/COLOURMAIN[@name='Rød']", "COLOURMAIN", Nothing, True))
        ' A make that has no entry in the legal values gives "".
        Assert.Equal("", Utility_ADS_GENERAL.GetValueFromXML("finn_ad", "/LEGALVALUES/CAR/CAR_MAKE/M[@name='Lada']", "M", Nothing, False))
        ' The lookup also works in reverse: it finds the element by its finn_ad attribute and
        ' returns its name.
        Assert.Equal("Rød", Utility_ADS_GENERAL.GetValueFromXML("name", "/LEGALVALUES/CAR/CAR_EXTERIOR_COLOURMAIN/COLOURMAIN[@finn_ad='red']", "COLOURMAIN", Nothing, True))
        ' With "name='Lada'" as the fourth argument, no element matches and the answer is "".
        Assert.Equal("", Utility_ADS_GENERAL.GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_MAKE/M[@name='Skoda']", "M", "name='Lada'", False))
    End Sub

End Class
