Imports System.IO
Imports Xunit
Imports send2eQSLcc

Public Class FormTests

    <Fact>
    Sub RadioButtonChoosesTheQslMessageWriteAdifSends()
        ' The settings are read before the form loads, so Form1_Load checks RadioButton2, and its
        ' CheckedChanged puts "Tnx QSO" into TextBox1.
        Settings("eQScc_QSLMSG=Yes", "QSLMSG_str_1=Thanks", "QSLMSG_str_2=Tnx QSO", "QSLMSG_str_3=CU agn", "QSLMSG_str_Nr=2")
        Dim form = NewForm1()
        form.Show()
        Try
            Assert.True(form.RadioButton2.Checked)
            Assert.Equal("Tnx QSO", form.TextBox1.Text)
            ' Checking button 3 runs CheckedChanged and then TextChanged, so QSLMSG_str becomes
            ' "CU agn", which Write_adif adds as QSLMSG with its length, 6.
            form.RadioButton3.Checked = True
            Write_adif()
            Assert.EndsWith("<QSLMSG:6>CU agn <EOR>", send2eQSL.last_qso_data_adif)
            Assert.Equal("3", QSLMSG_str_Nr)
            ' Without eQScc_QSLMSG = "Yes" no QSLMSG goes out.
            eQScc_QSLMSG = ""
            Write_adif()
            Assert.DoesNotContain("QSLMSG", send2eQSL.last_qso_data_adif)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Sub Form3BackHandsMessage1ToForm1()
        Settings("QSLMSG_str_1=Thanks", "QSLMSG_str_4=73", "QSLMSG_str_Nr=4")
        Dim form = NewForm1()
        form.Show()
        ' This is the default instance, the same one that Form1's menu item shows.
        Dim editor = send2eQSLcc.My.MyProject.Forms.Form3
        Try
            Assert.Equal("73", form.TextBox1.Text)
            form.QSLMSGToolStripMenuItem.PerformClick()
            Assert.True(editor.Visible)
            Assert.Equal("Thanks", editor.TextBox1.Text)
            editor.TextBox1.Text = "Thanks, CU"
            ' Typed in the middle, one character after another.
            editor.TextBox1.Focus()
            ' Selecting at 6 puts the caret just after "Thanks", so typing " fer QSO" one
            ' character at a time gives "Thanks fer QSO, CU".
            editor.TextBox1.Select(6, 0)
            For Each typed In " fer QSO"
                editor.TextBox1.SelectedText = typed
            Next
            editor.BackToolStripMenuItem.PerformClick()
            Assert.False(editor.Visible)
            ' Coming back from Form3 moves the selection from message 4 to message 1 and carries
            ' the edited text through to both TextBox1 and QSLMSG_str.
            Assert.True(form.RadioButton1.Checked)
            Assert.Equal("Thanks fer QSO, CU", form.TextBox1.Text)
            Assert.Equal("Thanks fer QSO, CU", QSLMSG_str)
            Assert.Equal("1", QSLMSG_str_Nr)
        Finally
            editor.Dispose()
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Sub Form3DeletesForm1PositionOnlyAfterAnOlderVersion()
        For Each stored In {"0.09", "0.10"}
            Dim folder = Settings("ver=" & stored)
            Dim form = NewForm1()
            form.Show()
            Dim posi = Path.Combine(folder, "send2eQSLcc_Form1_posi.ini")
            ' The position file is written after Load has run, so only Form3 opening can remove
            ' it.
            File.WriteAllText(posi, "Form1_Top=120")
            Dim editor = send2eQSLcc.My.MyProject.Forms.Form3
            Try
                form.QSLMSGToolStripMenuItem.PerformClick()
                Assert.True(editor.Visible)
                ' The file must stay exactly when the stored version equals ver and must be gone
                ' for the other version.
                Assert.Equal(stored = ver, File.Exists(posi))
            Finally
                editor.Dispose()
                form.Dispose()
            End Try
        Next
    End Sub

    <Fact>
    Sub Form1KeepsItsPositionAndSettingsWhenClosed()
        Dim folder = Settings("end_rec=7")
        Dim form = NewForm1()
        form.Show()
        form.Top = 120
        form.Left = 140
        ' Closing runs FormClosing, which writes both the position file and the settings.
        form.Close()
        Assert.Contains("Form1_Left=140", File.ReadAllText(Path.Combine(folder, "send2eQSLcc_Form1_posi.ini")))
        Assert.Equal("0.10", GetIni("Config", "ver", "", strPath & "send2eQSLcc.ini"))
        ' The closed default instance is disposed, so this returns a new Form1 whose Load reads
        ' both files back.
        form = MainForm()
        form.Show()
        Try
            Assert.Equal(120, form.Top)
            Assert.Equal(140, form.Left)
            Assert.Equal("7", end_rec)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Sub Form1TimerSendsAnAppendedQsoOnce()
        Dim folder = Settings("end_rec=1")
        WriteLog("JA1AAA,24/05/09,12:34U,599,599,7.074,FT8,100110,J")
        ' Saving end_rec=1 against a log of one record means the first ticks find nothing new.
        ini_write()
        Dim form = NewForm1()
        form.Show()
        Try
            Pump(3)
            Assert.Equal("", form.Label4.Text)
            File.AppendAllText(Path.Combine(folder, "hamlog.txt"), "JA5EEE,24/06/05,13:00U,599,599,10.136,FT8,3601,J" & vbLf)
            Pump(10, Function() form.Label4.Text <> "")
            ' The appended record comes through with its date 24/06/05 shown as 20240605 and its
            ' time 13:00U shown as 1300, and end_rec is saved as "2".
            Assert.Equal("JA5EEE,20240605,1300,10.136,FT8", form.Label4.Text)
            Assert.Equal("2", GetIni("Config", "end_rec", "", strPath & "send2eQSLcc.ini"))
            ' After the label is cleared, five more seconds of ticks must not send the same record
            ' again.
            form.Label4.Text = ""
            Pump(5)
            Assert.Equal("", form.Label4.Text)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Sub Form1ShowsAnUploadErrorAndKeepsWatching()
        Settings(EQSLcc)
        WriteLog("JA8III,24/06/06,14:00U,599,599,18.100,FT8,0101,J")
        ini_write()
        Dim form = NewForm1()
        Try
            form.Show()
            ' The eQSL.cc upload fails.
            Offline(Sub() Assert.Equal(1, ClosingDialogs(Sub() Pump(10, Function() form.Label4.Text <> ""))))
            ' end_rec is written as "1" even though the upload failed, and the tick turns the
            ' timer back on afterwards.
            Assert.Equal("1", GetIni("Config", "end_rec", "", strPath & "send2eQSLcc.ini"))
            Assert.True(form.Timer1.Enabled)
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
