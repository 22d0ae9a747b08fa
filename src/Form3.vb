''' <summary>
''' Edits up to five QSL message texts held in shared fields and remembers this window's position
''' and size between runs. On load, the messages are read from the settings file through ini_read.
''' The saved window geometry is restored when its position file exists. Each text change copies the
''' box into its shared field at once, and Save writes all five to disk through ini_write. Back and
''' closing both store the geometry through save_posi_Form3. Back also passes the first message to
''' Form1 and hides this window.
''' </summary>
Public Class Form3
    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If System.IO.File.Exists(strPath & "send2eQSLcc.ini") = True Then
            ini_read()
            '古いバージョンからアップしたとき posi ファイル削除
            If (Val(get_ver) * 100) < (Val(ver) * 100) Then
                Dim filename As String
                Dim Finfo As System.IO.FileInfo

                filename = strPath & "send2eQSLcc_Form1_posi.ini"
                Finfo = New System.IO.FileInfo(filename)
                Finfo.Delete()
            End If

            ' An empty first message is replaced by a default greeting before the boxes are
            ' filled.
            If QSLMSG_str_1 = "" Then
                QSLMSG_str_1 = "Thank you for QSO TU 73!"
                TextBox1.Select(TextBox1.Text.Length, 0)
            End If

            TextBox1.Text = QSLMSG_str_1
            TextBox2.Text = QSLMSG_str_2
            TextBox3.Text = QSLMSG_str_3
            TextBox4.Text = QSLMSG_str_4
            TextBox5.Text = QSLMSG_str_5
        End If


        ' Without the position file the designer's geometry stays. Val turns each stored string
        ' into a number, so "120" gives 120 and an empty value gives 0.
        If System.IO.File.Exists(strPath & "send2eQSLcc_Form3_posi.ini") = True Then
            load_posi_Form3()
            Me.Top = Val(Form3_Top)
            Me.Left = Val(Form3_Left)
            Me.Height = Val(Form3_Height)
            Me.Width = Val(Form3_Width)
        End If

        ' This puts the caret at the end of each loaded message instead of selecting the whole
        ' text.
        TextBox1.Select(TextBox1.Text.Length, 0)
        TextBox2.Select(TextBox2.Text.Length, 0)
        TextBox3.Select(TextBox3.Text.Length, 0)
        TextBox4.Select(TextBox4.Text.Length, 0)
        TextBox5.Select(TextBox5.Text.Length, 0)
    End Sub

    ''' <summary>
    ''' ini_write persists whatever the five shared fields hold at this moment.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        QSLMSG_str_1 = TextBox1.Text
        QSLMSG_str_2 = TextBox2.Text
        QSLMSG_str_3 = TextBox3.Text
        QSLMSG_str_4 = TextBox4.Text
        QSLMSG_str_5 = TextBox5.Text
        ini_write()
    End Sub

    ''' <summary>
    ''' Hide keeps this form instance and its fields alive, so reopening it shows the same state.
    ''' RadioButton1 on Form1 is checked so that Form1 takes the first message.
    ''' </summary>
    Private Sub BackToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackToolStripMenuItem.Click
        Form3_Top = Me.Top
        Form3_Left = Me.Left
        Form3_Height = Me.Height
        Form3_Width = Me.Width
        save_posi_Form3()

        Form1.TextBox1.Text = QSLMSG_str_1
        Form1.TextBox1.Select(TextBox1.Text.Length, 0)
        Form1.RadioButton1.Checked = True
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Closing stores the geometry the same way Back does.
    ''' </summary>
    Private Sub Form3_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Form3 終了         
        Form3_Top = Me.Top
        Form3_Left = Me.Left
        Form3_Height = Me.Height
        Form3_Width = Me.Width
        save_posi_Form3()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Input reads one field at a time. Each key is found anywhere in the field with InStr and
    ''' removed with Replace, so "Form3_Left=300" leaves "300". A key missing from the file leaves
    ''' its previous value unchanged.
    ''' </summary>
    Private Sub load_posi_Form3()
        fileName5 = strPath & "send2eQSLcc_Form3_posi.ini"
        FileOpen(fileNo5, fileName5, OpenMode.Input)
        Do Until EOF(fileNo5)
            Input(fileNo5, tmp)
            If InStr(tmp, "Form3_Top=") > 0 Then
                Form3_Top = Replace(tmp, "Form3_Top=", "")
            End If
            If InStr(tmp, "Form3_Left=") > 0 Then
                Form3_Left = Replace(tmp, "Form3_Left=", "")
            End If
            If InStr(tmp, "Form3_Height=") > 0 Then
                Form3_Height = Replace(tmp, "Form3_Height=", "")
            End If
            If InStr(tmp, "Form3_Width=") > 0 Then
                Form3_Width = Replace(tmp, "Form3_Width=", "")
            End If
        Loop
        FileClose(fileNo5)
    End Sub
    Private Sub save_posi_Form3()
        Form3_Top = Me.Top.ToString
        Form3_Left = Me.Left.ToString
        Form3_Height = Me.Height.ToString
        Form3_Width = Me.Width.ToString


        fileName5 = strPath & "send2eQSLcc_Form3_posi.ini"
        ' OpenMode.Output creates the file or replaces its contents. The four lines are then
        ' written as key=value pairs, which load_posi_Form3 reads back.
        FileOpen(fileNo5, fileName5, OpenMode.Output)

        PrintLine(fileNo5, "Form3_Top=" & Form3_Top)
        PrintLine(fileNo5, "Form3_Left=" & Form3_Left)
        PrintLine(fileNo5, "Form3_Height=" & Form3_Height)
        PrintLine(fileNo5, "Form3_Width=" & Form3_Width)

        FileClose(fileNo5)
    End Sub


    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Every edit updates the shared value at once, so Back hands unsaved text to Form1; only
        ' Save writes the messages to disk. The caret goes to the end only for text that the program
        ' sets, so the user's typing stays where it is.
        QSLMSG_str_1 = TextBox1.Text
        If Not TextBox1.Focused Then TextBox1.Select(TextBox1.Text.Length, 0)
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        QSLMSG_str_2 = TextBox2.Text
        If Not TextBox2.Focused Then TextBox2.Select(TextBox2.Text.Length, 0)
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        QSLMSG_str_3 = TextBox3.Text
        If Not TextBox3.Focused Then TextBox3.Select(TextBox3.Text.Length, 0)
    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged
        QSLMSG_str_4 = TextBox4.Text
        If Not TextBox4.Focused Then TextBox4.Select(TextBox4.Text.Length, 0)
    End Sub

    ''' <summary>
    ''' This is the last of the five message slots, and it follows the same sync rule as TextBox1.
    ''' </summary>
    Private Sub TextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged
        QSLMSG_str_5 = TextBox5.Text
        If Not TextBox5.Focused Then TextBox5.Select(TextBox5.Text.Length, 0)
    End Sub
End Class
