' Posts the latest QSO to the QRZ.com Logbook API as an INSERT action authenticated by an API key,
' then checks the reply. The ADIF record is assembled from adif_tmp1, the RST fields and a
' STATION_CALLSIGN field, and is kept in QRZcomLogbook_last_qso_data_adif. Any exception, or a
' reply that contains "STATUS=", shows a message box and writes an error file under strPath.
Imports System
Imports System.IO
Imports System.Net
Imports System.Text

Module send_to_QRZcom
    Public Sub send_to_QRZcomLogbook_sub()
        Dim strbuf As String
        Dim postString As String
        Dim byteArray As Byte()
        Dim postData As String
        Dim failed As Boolean = False
        Try
            ' Disabling Expect100Continue sends the body together with the headers instead of
            ' waiting for a 100 Continue reply.
            ServicePointManager.Expect100Continue = False
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            ' Create a request using a URL that can receive a post. 
            Dim request As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create("https://logbook.qrz.com/api"), System.Net.HttpWebRequest)

            ' パラメータを設定します。(ADIF形式の場合)
            tmp2 = adif_tmp1 & RST_SENT_a & RST_RCVD_a

            ' The length prefix is the callsign's character count, for example
            ' "<STATION_CALLSIGN:5>W1ABC ".
            tmp3 = "<STATION_CALLSIGN:" & Strings.Len(QRZcomLogbook_callsign).ToString & ">" & QRZcomLogbook_callsign & " "

            QRZcomLogbook_last_qso_data_adif = tmp2 & tmp3 & "<EOR>"


            ' Only the ADIF value is URL-encoded, while ACTION and KEY are sent as literal text.
            PostDataADIF = "ACTION=INSERT" & "&ADIF=" & WebUtility.UrlEncode(QRZcomLogbook_last_qso_data_adif & "<eor>")
            ' The form body is KEY, ACTION and ADIF joined with "&", followed by a trailing CRLF.
            postData = "KEY=" & QRZcomLogbook_API_key & "&" & PostDataADIF & vbCrLf


            ' POSTメソッドとデータのタイプ(今回はASCII)を指定します。


            byteArray = System.Text.Encoding.ASCII.GetBytes(postData)

            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            ' ASCII encodes every character as one byte, so the length equals the string length.
            ' Non-ASCII characters in the ADIF have already become percent escapes through
            ' UrlEncode.
            request.ContentLength = byteArray.Length


            ' POSTデータを送信するためのStreamを取得します。 
            Using newStream As System.IO.Stream = request.GetRequestStream()
                newStream.Write(byteArray, 0, byteArray.Length)
                ' Close the Stream object.
            End Using

            ' レスポンスを受信する
            Dim response As System.Net.HttpWebResponse = CType(request.GetResponse(), System.Net.HttpWebResponse)

            ' Get the stream containing content returned by the server.
            Dim dataStream As System.IO.Stream = response.GetResponseStream()

            Dim reader As New System.IO.StreamReader(dataStream)
            postString = reader.ReadToEnd()

            ' strbuf takes the server text so the check after the Try block can search it.
            strbuf = postString
            response.Close()


            request = Nothing
            response = Nothing
            postString = Nothing
            postData = ""

        Catch ex As Exception
            ' A network or HTTP error is reported below with its message.
            strbuf = ex.Message
            ' failed marks the exception path, because strbuf then holds the exception message and
            ' not a server reply.
            failed = True
        End Try


        ' An error, or any reply that contains STATUS=, shows the dialog and writes the error file.
        If failed Or InStr(strbuf, "STATUS=") > 0 Then

            ' The Japanese message reports that the automatic transfer failed, shows the reply or
            ' error, and asks for the error file to be sent by mail.
            tmp2 = "QRZ.com Logbook 自動転送に失敗しました。" & vbCrLf
            tmp2 = tmp2 & vbCrLf
            tmp2 = tmp2 & strbuf & vbCrLf
            tmp2 = tmp2 & vbCrLf
            tmp2 = tmp2 & strPath & "QRZcomLogbook_error.txt　を" & vbCrLf
            tmp2 = tmp2 & "メールで developer@mail.example 宛に連絡下さい。" & vbCrLf
            MsgBox(tmp2)


            ' OpenMode.Output overwrites any earlier error file, so the file holds only the latest
            ' failure.
            FileOpen(fileNo13, strPath & "QRZcomLogbook_error.txt", OpenMode.Output)
            PrintLine(fileNo13, "メールで developer@mail.example 宛に連絡下さい。")
            PrintLine(fileNo13, strbuf)
            FileClose(fileNo13)

        End If

    End Sub
End Module
