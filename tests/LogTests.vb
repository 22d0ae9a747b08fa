Imports System.IO
Imports Xunit
Imports send2eQSLcc

Public Class LogTests

    <Fact>
    Sub SettingsSavedByForm3ComeBackFromIniRead()
        Dim folder = Settings("hamlogpath=C:\Hamlog\Hamlog.hdb", "QSLMSG_str_2=old")
        Dim editor = send2eQSLcc.My.MyProject.Forms.Form3
        Try
            editor.Show()
            editor.TextBox2.Text = "Tnx fer QSO"
            editor.SaveToolStripMenuItem.PerformClick()
        Finally
            editor.Dispose()
        End Try
        ' Clearing the variables first makes sure the asserts see values read from the file, not
        ' values left over.
        QSLMSG_str_2 = ""
        hamlogpath = ""
        ini_read()
        Assert.Equal("Tnx fer QSO", QSLMSG_str_2)
        Assert.Equal("C:\Hamlog\Hamlog.hdb", hamlogpath)
        ' Saving must rewrite the key in place rather than add a second QSLMSG_str_2 line.
        Assert.Single(File.ReadAllLines(Path.Combine(folder, "send2eQSLcc.ini")), Function(l) l.StartsWith("QSLMSG_str_2="))
    End Sub

    <Fact>
    Sub NewestQsoIsReadIntoLabel4AndTheAdifRecord()
        Settings()
        ' A J time is Japan's and becomes UTC, whatever the machine's time zone.
        ReadNewest("JA1AAA,24/05/09,12:34U,599,599,7.074,FT8,100110,J", "JA2BBB,11/11/01,08:30J,59,57,14.200,SSB,2001,J")
        ' Japan time is UTC+9, so 08:30 on 2011-11-01 becomes 23:30 on 2011-10-31, and 14.200
        ' falls in 20m.
        Assert.Equal("JA2BBB,20111031,2330,14.200,SSB", MainForm().Label4.Text)
        Assert.Equal("<CALL:6>JA2BBB <QSO_DATE:8>20111031 <TIME_ON:4>2330 <BAND:3>20m <FREQ:6>14.200 <MODE:3>SSB <RST_SENT:2>59 <RST_RCVD:2>57 <EOR>", send2eQSL.last_qso_data_adif)
        ' The call read is checked as it is.
        MyCheck_fp = 0
        JA_or_DX_check_sub()
        Assert.Equal("ja", dx_ja_str)
        ' A U time is kept; a frequency outside every band leaves BAND and FREQ empty.
        ReadNewest("JA1AAA,24/05/09,12:34U,599,599,7.074,FT8,100110,J", "JA3CCC,99/12/31,23:59U,599,599,2.5,CW,2501,J", "")
        Assert.Equal("JA3CCC,19991231,2359,2.5,CW", MainForm().Label4.Text)
        Assert.Contains("<QSO_DATE:8>19991231 <TIME_ON:4>2359 <BAND:0> <FREQ:0> <MODE:2>CW ", send2eQSL.last_qso_data_adif)
    End Sub

    <Fact>
    Sub ExcludedModeIsShownAndNotSent()
        Dim folder = Settings(EQSLcc.Concat(HRDLOGnet).Concat(ClubLog).Concat(QRZcom).Concat({"tensou_jyogai_mode=CW,FT8"}).ToArray())
        ReadNewest("JA4DDD,24/06/02,10:00U,599,599,7.074,FT8,2801,J")
        Assert.Equal("転送しないモード", MainForm().Label12.Text)
        ' No eQSL file is written and none of the four services holds the call, because FT8 is in
        ' the excluded list.
        Assert.False(File.Exists(Path.Combine(folder, "send_to_eQSLcc.adi")))
        For Each service In {"eqsl", "hrdlog", "clublog", "qrz"}
            Assert.DoesNotContain("JA4DDD", Held(service))
        Next
        ' These settings turn no service on, so only the mode label is checked for SSB, which is
        ' not excluded.
        Settings("tensou_jyogai_mode=CW,FT8")
        ReadNewest("JA4DDD,24/06/02,10:05U,59,59,7.100,SSB,2801,J")
        Assert.Equal("転送するモード", MainForm().Label12.Text)
    End Sub

End Class
