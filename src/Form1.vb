''' <summary>
''' Watches the log in the background and shows the QSL message that goes out with each upload. Load
''' reads the settings and the window position, checks the radio button for the stored message
''' number, and only then starts Timer1. Each tick asks for the log's newest record number and, when
''' that number passes end_rec, hands the record to read_hdb and saves the settings. The radio
''' buttons and TextBox1 keep QSLMSG_str_Nr and QSLMSG_str, which the rest of the program shares, in
''' step with the chosen message. Closing writes the position file and the settings back.
''' </summary>
Public Class Form1
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without the settings file, the shared settings keep whatever values they already hold.
        If System.IO.File.Exists(strPath & "send2eQSLcc.ini") = True Then
            ini_read()
        End If

        ' Checking the button raises CheckedChanged, which puts its message into TextBox1.
        If QSLMSG_str_Nr = "" Then QSLMSG_str_Nr = "1"
        Select Case QSLMSG_str_Nr
            Case "2" : RadioButton2.Checked = True
            Case "3" : RadioButton3.Checked = True
            Case "4" : RadioButton4.Checked = True
            Case "5" : RadioButton5.Checked = True
            ' Case Else covers "1" and any other value: a stored "7" checks RadioButton1, whose
            ' handler then sets QSLMSG_str_Nr back to "1".
            Case Else : RadioButton1.Checked = True
        End Select

        If System.IO.File.Exists(strPath & "send2eQSLcc_Form1_posi.ini") = True Then
            load_posi_Form1()
            ' Val gives 0 for a key missing from the file, so that dimension becomes 0.
            Me.Top = Val(Form1_Top)
            Me.Left = Val(Form1_Left)
            Me.Height = Val(Form1_Height)
            Me.Width = Val(Form1_Width)
        End If

        ' The timer starts last, so its first tick compares against the end_rec just read from the
        ' settings.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer stays off while a tick is at work, so a slow upload or a dialog does not start
        ' another tick.
        Timer1.Enabled = False
        Try
            read_hdb_rec_sub()
            ' Only a record number above the last one handled counts: with end_rec "1", a log that
            ' grows to record 2 gives one read_hdb call and end_rec "2"; while the log stays at
            ' record 1, nothing happens.
            If recno_new > Val(end_rec) Then
                end_rec = recno_new.ToString
                Try
                    read_hdb()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                ' end_rec is kept even when an upload failed, so a restart does not send it again.
                ini_write()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Timer1.Enabled = True
    End Sub

    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged, RadioButton5.CheckedChanged
        ' CheckedChanged fires both for the button losing the check and for the one gaining it;
        ' because the loop looks for whichever button is checked, both calls end the same way.
        Dim buttons = {RadioButton1, RadioButton2, RadioButton3, RadioButton4, RadioButton5}
        ' The messages are read again on each event, so texts edited elsewhere since load show up
        ' the next time a button changes.
        Dim messages = {QSLMSG_str_1, QSLMSG_str_2, QSLMSG_str_3, QSLMSG_str_4, QSLMSG_str_5}
        For i = 0 To 4
            If buttons(i).Checked = True Then
                QSLMSG_str_Nr = (i + 1).ToString
                ' Setting the text raises TextChanged, which copies it to QSLMSG_str, so choosing
                ' a button also chooses what is sent.
                TextBox1.Text = messages(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Typing here changes only the message that is sent, not the stored QSLMSG_str_1 to
    ''' QSLMSG_str_5.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Write_adif sends QSLMSG_str as QSLMSG.
        QSLMSG_str = TextBox1.Text
    End Sub

    Private Sub QSLMSGToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QSLMSGToolStripMenuItem.Click
        Form3.Show()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Form1 終了
        save_posi_Form1()
        ini_write()
    End Sub

    Private Sub load_posi_Form1()
        fileName4 = strPath & "send2eQSLcc_Form1_posi.ini"
        FileOpen(fileNo4, fileName4, OpenMode.Input)
        ' Input reads comma-delimited fields, so each key=value line arrives as one field; the
        ' keys may come in any order.
        Do Until EOF(fileNo4)
            Input(fileNo4, tmp)
            If InStr(tmp, "Form1_Top=") > 0 Then
                Form1_Top = Replace(tmp, "Form1_Top=", "")
            End If
            If InStr(tmp, "Form1_Left=") > 0 Then
                Form1_Left = Replace(tmp, "Form1_Left=", "")
            End If
            If InStr(tmp, "Form1_Height=") > 0 Then
                Form1_Height = Replace(tmp, "Form1_Height=", "")
            End If
            If InStr(tmp, "Form1_Width=") > 0 Then
                Form1_Width = Replace(tmp, "Form1_Width=", "")
            End If
        Loop
        ' fileNo4 is a shared file number; closing it here leaves it free for save_posi_Form1.
        FileClose(fileNo4)
    End Sub

    Private Sub save_posi_Form1()
        Form1_Top = Me.Top.ToString
        Form1_Left = Me.Left.ToString
        Form1_Height = Me.Height.ToString
        Form1_Width = Me.Width.ToString

        fileName4 = strPath & "send2eQSLcc_Form1_posi.ini"
        ' Output mode truncates the file, so all four keys are rewritten on each save.
        FileOpen(fileNo4, fileName4, OpenMode.Output)

        PrintLine(fileNo4, "Form1_Top=" & Form1_Top)
        PrintLine(fileNo4, "Form1_Left=" & Form1_Left)
        PrintLine(fileNo4, "Form1_Height=" & Form1_Height)
        PrintLine(fileNo4, "Form1_Width=" & Form1_Width)

        FileClose(fileNo4)
    End Sub
End Class
