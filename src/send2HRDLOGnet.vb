' Uploads one QSO record to the HRDLOG.net NewEntry endpoint as a URL-encoded form POST and shows
' the outcome in a status label on Form1. The ADIF text is built from adif_tmp1 and adif_tmp2,
' which must be filled before the call, with a STATION_CALLSIGN field inserted between them. The
' reply is then searched for an insert tag. The module-level fields keep the credentials and the
' last record that was built.
Imports System
Imports System.IO
Imports System.Net
Imports System.Text

Module send2HRDLOGnet
    Public QSOADIF As String
    Public Indicativo As String
    Public UploadCode As String
    Public HRDLOGnet_user As String
    Public HRDLOGnet_UploadCode As String

    ''' <summary>
    ''' Network errors from GetRequestStream or GetResponse are not caught here, so they propagate
    ''' to the caller.
    ''' </summary>
    Public Sub send_to_HRDLOGnet_sub()
        Dim resStr As String
        Dim data As Byte()
        Dim enc As UTF8Encoding
        Dim postdata As String
        Dim webReq As HttpWebRequest
        Dim sr As StreamReader
        Dim myres As HttpWebResponse
        Dim reqStream As Stream
        Dim app As String

        Form1.Label8.Text = "HRDLOGnet"
        Form1.Label8.ForeColor = Color.Black
        Form1.Label8.Refresh()


        app = "send2eQSLcc ver " & ver

        Indicativo = HRDLOGnet_user
        UploadCode = HRDLOGnet_UploadCode

        ' The ADIF length prefix is the character count of the callsign, so "JA1ABC" gives
        ' "<STATION_CALLSIGN:6>JA1ABC " ahead of adif_tmp2.
        QSOADIF = adif_tmp1 & "<STATION_CALLSIGN:" & Strings.Len(HRDLOGnet_user).ToString & ">" & HRDLOGnet_user & " " & _
                     adif_tmp2

        postdata = "Callsign=" & WebUtility.UrlEncode(HRDLOGnet_user) & "&Code=" & WebUtility.UrlEncode(HRDLOGnet_UploadCode) & _
                     "&App=" & WebUtility.UrlEncode(app) & "&ADIFData=" & WebUtility.UrlEncode(QSOADIF)


        Dim uri As String = "https://robot.hrdLog.net/NewEntry.aspx"

        ' Or-ing keeps any protocols already enabled and adds TLS 1.2 for the https endpoint.
        ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12

        Dim cc As CookieContainer
        cc = New CookieContainer()
        enc = New UTF8Encoding()
        data = enc.GetBytes(postdata)

        webReq = WebRequest.Create(uri)
        webReq.Method = "POST"
        webReq.KeepAlive = True
        webReq.CookieContainer = cc
        webReq.ContentType = "application/x-www-form-urlencoded"
        webReq.Referer = uri
        webReq.UserAgent = app
        webReq.ContentLength = data.Length

        reqStream = webReq.GetRequestStream()
        reqStream.Write(data, 0, data.Length)
        reqStream.Close()

        myres = CType(webReq.GetResponse(), HttpWebResponse)
        cc.Add(myres.Cookies)

        sr = New StreamReader(myres.GetResponseStream())
        resStr = sr.ReadToEnd()
        myres.Close()

        ' Removing CRLF pairs lets the tag search below match even when the reply spans several
        ' lines.
        buf = Replace(resStr, vbCrLf, "")


        ' A reply with no "<insert>" leaves the label reading "HRDLOGnet". If the reply has the
        ' opening tag but no closing tag, the label shows NG in red.
        If InStr(buf, "<insert>") > 0 Then
            If InStr(buf, "</insert") > 0 Then
                Form1.Label8.Text = "OK"
                Form1.Label8.ForeColor = Color.Blue
                Form1.Label8.Refresh()
            Else
                Form1.Label8.Text = "NG"
                Form1.Label8.ForeColor = Color.Red
                Form1.Label8.Refresh()
            End If

        End If

    End Sub
End Module
