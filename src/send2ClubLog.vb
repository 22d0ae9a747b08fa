' Sends one QSO record to the ClubLog realtime service as a URL-encoded form POST and shows the
' outcome in Form1.Label9. The ADIF text joins adif_tmp1, a STATION_CALLSIGN field built from
' Clublog_callsign, and adif_tmp2, which must be filled before send_to_ClubLog_sub runs. The inner
' Try turns any request failure into its message text, so the same status checks run on replies
' and on errors. The outer Try discards any other exception.
Option Explicit On
Imports System
Imports System.Text
Imports System.Net


Module send2ClubLog

    Dim postData As String
    Public PostDataADIF As String
    Dim strUrl As String

    Public Clublog_mailaddress As String
    Public Clublog_callsign As String
    Public Clublog_password As String
    Public Clublog_API_key As String = "YOUR_CLUBLOG_API_KEY"

    Sub send_to_ClubLog_sub()

        Dim Str_res As String
        Dim PostDataByte() As Byte
        Dim Http As System.Net.HttpWebRequest
        Dim HttpRes As System.Net.HttpWebResponse
        Dim ResText As String

        Try

            Try

                ' This setting is process-wide: the body goes out without waiting for a
                ' 100-Continue reply, for this request and for later ones.
                System.Net.ServicePointManager.Expect100Continue = False

                Http = CType(WebRequest.Create("https://clublog.org/realtime.php"), HttpWebRequest)

                Dim mailaddressadif = "email=" & WebUtility.UrlEncode(Clublog_mailaddress) & "&"
                Dim Passwordadif = "password=" & WebUtility.UrlEncode(Clublog_password) & "&"
                Dim Callsignadif = "callsign=" & WebUtility.UrlEncode(Clublog_callsign) & "&"
                Dim ClublogAPIKeyadif = "api=" & Clublog_API_key & "&"

                ' The ADIF length prefix is the callsign's character count, so "JA1ABC" gives
                ' "<STATION_CALLSIGN:6>JA1ABC ".
                tmp3 = "<STATION_CALLSIGN:" & Len(Clublog_callsign).ToString & ">" & Clublog_callsign & " "

                PostDataADIF = "adif=" & WebUtility.UrlEncode(adif_tmp1 & tmp3 & adif_tmp2)

                ' ポストデータ作成
                postData = mailaddressadif & Passwordadif & Callsignadif & ClublogAPIKeyadif & _
                           PostDataADIF & vbCrLf

                ' ASCIIテキストエンコード（ポストデータ）
                PostDataByte = System.Text.Encoding.ASCII.GetBytes(postData)

                ' リクエスト設定
                Http.Method = "POST"
                ' The field values are URL-encoded above, so the body is plain ASCII.
                Http.ContentType = "application/x-www-form-urlencoded"
                ' ContentLength must equal the number of bytes written below, or the request
                ' fails.
                Http.ContentLength = PostDataByte.Length

                ' ストリームにポストデータ設定
                Using PostStream As System.IO.Stream = Http.GetRequestStream
                    PostStream.Write(PostDataByte, 0, PostDataByte.Length)
                End Using

                ' リクエスト
                HttpRes = CType(Http.GetResponse(), HttpWebResponse)
                ResText = New System.IO.StreamReader(HttpRes.GetResponseStream).ReadToEnd
                Str_res = ResText
                HttpRes.Close()
                Http = Nothing
                HttpRes = Nothing
                ResText = Nothing
                ' "OK" is shown as soon as a reply is read; the checks below may replace it.
                Form1.Label9.Text = "OK"
                Form1.Label9.ForeColor = Color.Blue
                postData = ""

            Catch ex As Exception
                Str_res = ex.Message

            End Try

            ' The checks run in this order and match substrings. GetResponse throws for 4xx and
            ' 5xx statuses, and the exception message carries the code, such as "(403) Forbidden",
            ' which the "403" branch catches. A reply containing both "OK" and "Dupe" shows as OK.
            If InStr(Str_res, "OK") > 0 Then

                Form1.Label9.ForeColor = Color.Blue
                postData = ""

            ElseIf InStr(Str_res, "Dupe") > 0 Then
                '	同じデータが送信されて来ています。

                Form1.Label9.Text = "Dupe"
                Form1.Label9.ForeColor = Color.Red

            ElseIf InStr(Str_res, "400") > 0 Then
                '	(INVALID) The information is invalid. なんらかの情報が欠けています。

                Form1.Label9.Text = "Rej"
                Form1.Label9.ForeColor = Color.Red

            ElseIf InStr(Str_res, "403") > 0 Then
                '	(AUTHENTICATION FAIL) 認証に失敗しました。アップロードデータの情報にエラーが無いか再度御確認下さい。

                Form1.Label9.Text = "error"
                Form1.Label9.ForeColor = Color.Red

            ElseIf InStr(Str_res, "500") > 0 Then
                '	(Internal error) ServerにTemporary errorが発生しています。少し時間がたった後に、再度アップロードの試行をして下さい。

                Form1.Label9.Text = "Int. err"
                Form1.Label9.ForeColor = Color.Red

            Else
                ' A network failure or any other error, so an earlier "OK" is not left showing.

                Form1.Label9.Text = "error"
                Form1.Label9.ForeColor = Color.Red

            End If

        Catch ex2 As Exception

        End Try

    End Sub

End Module
