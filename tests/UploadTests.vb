Imports System.Drawing
Imports System.IO
Imports Xunit
Imports send2eQSLcc

Public Class UploadTests

    <Fact>
    Sub EQslccGetsOnlyTheNewestRecord()
        Dim folder = Settings(EQSLcc)
        ReadNewest("JA6FFF,24/06/03,11:00U,599,599,7.041,CW,4001,J")
        ' The second run reads a two-record log, and only its newest record, JA6GGG, goes into the
        ' one-line file.
        ReadNewest("JA6FFF,24/06/03,11:00U,599,599,7.041,CW,4001,J", "JA6GGG,24/06/03,11:05U,599,599,7.041,CW,4001,J")
        Assert.Contains("<CALL:6>JA6GGG ", Assert.Single(File.ReadAllLines(Path.Combine(folder, "send_to_eQSLcc.adi"))))
        Dim kept = Held("eqsl")
        ' The login fields come before CALL in each record because the eQSL.cc side checks the
        ' login record by record.
        Assert.Contains("<EQSL_USER:6>JA1XYZ<EQSL_PSWD:9>eqsl-pass<APP_EQSL_QTH_NICKNAME:4>Home<CALL:6>JA6FFF ", kept)
        ' JA6FFF is held only once, even though the second log still contained it.
        Assert.Single(kept.Split(CChar(vbLf)), Function(l) l.Contains("JA6FFF"))
        Assert.Contains("<CALL:6>JA6GGG ", kept)
    End Sub

    <Fact>
    Sub HRDLOGnetShowsOkOnlyForAnInsertReply()
        Settings(HRDLOGnet.Concat({"eQScc_QSLMSG=Yes"}).ToArray())
        ' The & and + must arrive unchanged; the form body is parsed as URL-encoded, so unless
        ' they are percent-encoded, & would split the field and + would become a space.
        QSLMSG_str = "Tnx & 73 +GL"
        ReadNewest("JA9JJJ,24/06/07,15:00U,599,599,14.074,FT8,2701,J")
        Assert.Equal("OK", MainForm().Label8.Text)
        Assert.Contains("<CALL:6>JA9JJJ <QSO_DATE:8>20240607 <TIME_ON:4>1500 <BAND:3>20m ", Held("hrdlog"))
        Assert.Contains("<QSLMSG:12>Tnx & 73 +GL<EOR>", Held("hrdlog"))
        Assert.Contains("<STATION_CALLSIGN:6>JA1XYZ ", Held("hrdlog"))
        ' A wrong upload code gets an error reply, and Label8 falls back to "HRDLOGnet" in black.
        Settings(Changed(HRDLOGnet, "HRDLOGnet_UploadCode=wrong"))
        ReadNewest("JA9KKK,24/06/07,15:05U,599,599,14.074,FT8,2701,J")
        Assert.Equal("HRDLOGnet", MainForm().Label8.Text)
        Assert.Equal(Color.Black, MainForm().Label8.ForeColor)
        Assert.DoesNotContain("JA9KKK", Held("hrdlog"))
    End Sub

    <Fact>
    Sub ClubLogTellsOkDupeWrongPasswordAndMissingFieldApart()
        Settings(ClubLog.Concat({"eQScc_QSLMSG=Yes"}).ToArray())
        QSLMSG_str = "Tnx & 73 +GL"
        ' Label8 is set to black first, so the assert can show that a ClubLog result leaves it
        ' untouched.
        MainForm().Label8.ForeColor = Color.Black
        ReadNewest("JA7GGG,24/06/04,12:00U,599,599,50.313,FT8,0701,J")
        Assert.Equal("OK", MainForm().Label9.Text)
        Assert.Equal(Color.Blue, MainForm().Label9.ForeColor)
        Assert.Equal(Color.Black, MainForm().Label8.ForeColor)
        Assert.Contains("<CALL:6>JA7GGG <QSO_DATE:8>20240604 <TIME_ON:4>1200 <BAND:2>6m ", Held("clublog"))
        Assert.Contains("<QSLMSG:12>Tnx & 73 +GL<EOR>", Held("clublog"))
        ' Sending the same call, date, time and band again is answered with Dupe.
        ReadNewest("JA7GGG,24/06/04,12:00U,599,599,50.313,FT8,0701,J")
        Assert.Equal("Dupe", MainForm().Label9.Text)
        Settings(Changed(ClubLog, "ClubLog_password=wrong"))
        ReadNewest("JA7HHH,24/06/04,12:10U,599,599,50.313,FT8,0701,J")
        ' A wrong password gets a 403 reply and shows "error"; a missing e-mail gets a 400 reply
        ' and shows "Rej" in red.
        Assert.Equal("error", MainForm().Label9.Text)
        Settings(Changed(ClubLog, "ClubLog_mailaddress="))
        ReadNewest("JA7HHH,24/06/04,12:10U,599,599,50.313,FT8,0701,J")
        Assert.Equal("Rej", MainForm().Label9.Text)
        Assert.Equal(Color.Red, MainForm().Label9.ForeColor)
        Assert.DoesNotContain("JA7HHH", Held("clublog"))
        ' A network failure after an OK shows error.
        Settings(ClubLog)
        ReadNewest("JA7III,24/06/04,12:20U,599,599,50.313,FT8,0701,J")
        Assert.Equal("OK", MainForm().Label9.Text)
        ' Going offline after an OK turns the label to "error" rather than leaving it at OK.
        Offline(Sub() ReadNewest("JA7JJJ,24/06/04,12:30U,599,599,50.313,FT8,0701,J"))
        Assert.Equal("error", MainForm().Label9.Text)
    End Sub

    <Fact>
    Sub QRZcomKeepsTheQsoAndReportsAFailure()
        Dim folder = Settings(QRZcom)
        ReadNewest("JA0LLL,24/06/08,16:00U,599,599,28.074,FT8,0901,J")
        Assert.Contains("<CALL:6>JA0LLL <QSO_DATE:8>20240608 <TIME_ON:4>1600 <BAND:3>10m ", Held("qrz"))
        Assert.False(File.Exists(Path.Combine(folder, "QRZcomLogbook_error.txt")))
        Settings(Changed(QRZcom, "QRZcomLogbook_API_key=wrong"))
        ' A rejected key raises one dialog and writes the reply, which holds STATUS=, to the error
        ' file.
        Assert.Equal(1, ClosingDialogs(Sub() ReadNewest("JA0MMM,24/06/08,16:05U,599,599,28.074,FT8,0901,J")))
        ' strPath ends in a backslash, so it is trimmed before Path.Combine.
        Assert.Contains("STATUS=", File.ReadAllText(Path.Combine(strPath.TrimEnd("\"c), "QRZcomLogbook_error.txt")))
        Assert.DoesNotContain("JA0MMM", Held("qrz"))
        ' A network failure is reported too.
        Settings(QRZcom)
        ' Going offline also raises one dialog and writes the error file.
        Assert.Equal(1, ClosingDialogs(Sub() Offline(Sub() ReadNewest("JA0NNN,24/06/08,16:10U,599,599,28.074,FT8,0901,J"))))
        Assert.True(File.Exists(Path.Combine(strPath.TrimEnd("\"c), "QRZcomLogbook_error.txt")))
    End Sub

End Class
