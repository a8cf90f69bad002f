''' <summary>
''' FINN's view statistics per partner into WebAdStatus.
''' </summary>
Public Class StatisticsTests

    <Fact>
    Public Sub StatusFiles_AddOneRowPerAdAndStampTheImport()
        TestEnv.FreshDealer()
        Dim strDir As String = Path.Combine(TestEnv.RunFolder, "http", "statistics")
        Directory.CreateDirectory(strDir)
        ' The status file opens with a line holding no XML and some junk before the declaration;
        ' the two rows asserted below show that processing still reads the XML from its
        ' declaration on.
        File.WriteAllText(Path.Combine(strDir, "FINNPARTNER1.xml"),
            "no xml on this line" & vbLf & "junk<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & "<IAD.IF.STATUS>" &
            "<OBJECT><ORDERNO>000005</ORDERNO><COUNTER><NO_OF_VIEWINGS>12</NO_OF_VIEWINGS><NO_OF_EMAILS>3</NO_OF_EMAILS><NO_OF_GENERAL_EMAILS>1</NO_OF_GENERAL_EMAILS></COUNTER></OBJECT>" &
            "<OBJECT><ORDERNO>999999</ORDERNO><COUNTER><NO_OF_VIEWINGS>7</NO_OF_VIEWINGS><NO_OF_EMAILS>0</NO_OF_EMAILS><NO_OF_GENERAL_EMAILS>0</NO_OF_GENERAL_EMAILS></COUNTER></OBJECT>" &
            "</IAD.IF.STATUS>")
        Try
            Utility_ADS_FINN.DownloadStatusXMLFiles()
            Utility_ADS_FINN.ProcessStatusXMLFiles()
        Finally
            ' Deleted in Finally so the file never carries over into a later test's status
            ' download, even when a call throws.
            File.Delete(Path.Combine(strDir, "FINNPARTNER1.xml"))
        End Try

        ' Both OBJECT elements become rows, including the unknown order number: 000005 resolves to
        ' WebAdID 5 with its 12 viewings, while 999999 matches no ad and is stored with a null
        ' WEBADID.
        Assert.Equal(2L, CLng(TestEnv.Scalar("SELECT COUNT(*) FROM WebAdStatus WHERE SYSTEM=? AND PARTNERID=?", "FINN", "FINNPARTNER1")))
        Assert.Equal(5L, CLng(TestEnv.Scalar("SELECT WEBADID FROM WebAdStatus WHERE ORDERNO=?", "000005")))
        Assert.Equal(12L, CLng(TestEnv.Scalar("SELECT NO_OF_VIEWINGS FROM WebAdStatus WHERE ORDERNO=?", "000005")))
        Assert.Equal(DBNull.Value, TestEnv.Scalar("SELECT WEBADID FROM WebAdStatus WHERE ORDERNO=?", "999999"))
        Assert.IsType(Of DateTime)(TestEnv.Scalar("SELECT TS FROM WebAdEvents WHERE SYSTEM=? AND TYPE=?", "FINN", "LastStatusUpdate"))
    End Sub

End Class
