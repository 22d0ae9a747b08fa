Option Explicit On

Imports System.Net.Sockets
Imports System
Imports System.Web

Module send2eQSL

    Dim to_send_str As String
    Dim to_from_str As String
    Dim Cc_str As String
    Dim Bcc_str As String
    Dim Subject_str As String
    Dim Body_str As String
    Dim Attachments_str As String

    Public login_id As String
    Public login_password As String
    Public qth_nickname As String
    Public last_qso_data_adif As String
    Public my_gridsquare As String
    Dim wsjtx_n1mm_port As String
    Dim error_log_flag As Integer
    Dim msg_mae As String = ""
    Dim udpClient As System.Net.Sockets.UdpClient = Nothing
    Dim str_adi As String = ""

    ''' <summary>
    ''' This writes the latest record, with the login fields in front, to send_to_eQSLcc.adi, then
    ''' uploads that file to eQSL.
    ''' </summary>
    Public Sub send_to_eQSL_sub()

        '*****************************************************************
        '
        ' 	eQSL.cc へのアップロード
        ' - http://www.eqsl.cc/qslcard/ImportADIF.cfm
        '
        '*****************************************************************

        ' GETパラメーターでADIF形式にしたログデータを送信する。
        '
        ' 例，url2 にLOGを送る場合。
        ' http://www.eqsl.cc/qslcard/importADIF.cfm?ADIFData=upload <eoh> 
        '               <band:3>6M  <mode:3>SSB <qso_date:8>20111013 
        '               <time_on:4>1444 <eor> <eor>
        '
        ' + ADIF の仕様
        ' http://ja.wikipedia.org/wiki/ADIF
        '
        '	LOGインしてる状態だとADIFのログインパラメーターを空にするとPost Fileシンプルに出来る。
        '	http://www.eqsl.cc/qslcard/ImportADIF.cfm
        '	User Name:	???
        '	Password:	???
        '	ADIF Data to Import:(ADIFフォーマットでなくてもよい)
        '<EOH>
        '<EOR>
        '<EOH>
        '<EOR>
        ' 以上の形のデータを１ファイルにしてImportすればよい。
        ' ContentType="multipart/form-data"; の必要無し。
        '	自分のPCのbrowserでLogインしてImportButton押すとその時発生するポストだけを解析すると翻訳出来る。

        Const url2 As String = "https://www.eqsl.cc/qslcard/importADIF.cfm?ADIFData=upload "
        Dim upload_ADIF As String
        Dim fname = strPath & "send_to_eQSLcc.adi"

        Dim len_login_id As Integer = Len(login_id)
        Dim len_login_password As Integer = Len(login_password)
        Dim len_qth_nickname As Integer = Len(qth_nickname)

        ' The ADIF length prefix is the character count of the value. For example, a login "abc"
        ' gives "<EQSL_USER:3>abc".
        Dim login_id_ADIF As String = "<EQSL_USER:" & len_login_id.ToString & ">" & login_id
        Dim login_password_ADIF As String = "<EQSL_PSWD:" & len_login_password.ToString & ">" & login_password
        Dim qth_nicknameADIF As String = "<APP_EQSL_QTH_NICKNAME:" & len_qth_nickname.ToString & ">" & qth_nickname

        Dim eoh_eor_app As String = login_id_ADIF & login_password_ADIF & qth_nicknameADIF & " <eoh>"

        ' In Output mode the file holds only this record, the one uploaded below. fileNo20 must not
        ' already be open elsewhere, or FileOpen fails.
        FileOpen(fileNo20, fname, OpenMode.Output)
        upload_ADIF = login_id_ADIF & login_password_ADIF & qth_nicknameADIF & last_qso_data_adif
        PrintLine(fileNo20, upload_ADIF)
        FileClose({fileNo20})


        ' 今回処理した最後の１件を送る。

        ' The record is URL-encoded so that spaces, "<" and ">" stay intact in the query string.
        Dim encoded_ADIF As String = HttpUtility.UrlEncode(upload_ADIF)
        Dim upload_url As String = url2 & " " & encoded_ADIF

        ' This uploads the file, with a 30000 ms (30 s) timeout and no progress UI. Errors are not
        ' caught here and reach the caller.
        My.Computer.Network.UploadFile(fname, upload_url, login_id, login_password, False, 30000)

    End Sub

End Module
