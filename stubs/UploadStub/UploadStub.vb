' Stand-in for the four upload services, eQSL.cc, HRDLOG.net, ClubLog and the QRZ.com Logbook, for
' runs on this machine: a proxy on 127.0.0.1 that answers CONNECT for their hosts, speaks TLS as
' them with a self-signed certificate, checks each upload against the accounts it is given, and
' keeps each accepted QSO in one file a service (eqsl.adi, hrdlog.adi, clublog.adi, qrz.adi).
' Usage: mono UploadStub.exe port certificate.pfx accounts.txt data_folder
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

Module UploadStub

    Dim certificate As X509Certificate2
    Dim accounts As New List(Of String())
    Dim dataFolder As String
    ' Per service, the QSOs held, as call|date|time|band.
    Dim held As New Dictionary(Of String, HashSet(Of String))
    ReadOnly hosts As String() = {"www.eqsl.cc", "robot.hrdlog.net", "clublog.org", "logbook.qrz.com"}

    Sub Main(args As String())
        certificate = New X509Certificate2(args(1), "")
        ' One account a line: service,field,field... as the service checks them.
        For Each line In File.ReadAllLines(args(2))
            If line.Trim() <> "" And Not line.StartsWith("#") Then accounts.Add(line.Trim().Split(","c))
        Next
        dataFolder = args(3)
        Directory.CreateDirectory(dataFolder)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("UploadStub listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Using client
            Try
                Dim net = client.GetStream()
                Dim target = ReadHead(net)(0).Split(" "c)
                Dim host = target(1).Split(":"c)(0).ToLowerInvariant()
                If target(0) <> "CONNECT" OrElse Not hosts.Contains(host) Then
                    Send(net, 403, "Forbidden", "This proxy serves " & String.Join(", ", hosts))
                    Return
                End If
                Send(net, 200, "Connection established", Nothing)
                Using tls As New SslStream(net)
                    tls.AuthenticateAsServer(certificate, False, SslProtocols.Tls12, False)
                    ' One request after another on the connection, until the program closes it.
                    Do
                        Dim head = ReadHead(tls)
                        If head Is Nothing Then Exit Do
                        Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        For Each line In head.Skip(1)
                            Dim colon = line.IndexOf(":"c)
                            If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                        Next
                        Dim body(-1) As Byte
                        ' Only a Content-Length body is read, so a chunked request body arrives
                        ' here as empty, although HTTP/1.1 servers must accept chunked bodies;
                        ' such an upload then meets the missing-field or no-QSO replies.
                        If headers.ContainsKey("Content-Length") Then body = ReadBytes(tls, CInt(headers("Content-Length")))
                        Dim request = head(0).Split(" "c)
                        Dim path = request(1).Split("?"c)(0).ToLowerInvariant()
                        Dim status = 200
                        Dim reply As String
                        If request(0) <> "POST" Then
                            status = 405
                            reply = "POST only"
                        Else
                            Select Case host & path
                                Case "clublog.org/realtime.php" : reply = ClubLog(HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body)), status)
                                Case "robot.hrdlog.net/newentry.aspx" : reply = HRDLOGnet(HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body)))
                                Case "logbook.qrz.com/api" : reply = QRZcom(HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body)))
                                Case "www.eqsl.cc/qslcard/importadif.cfm" : reply = EQSLcc(MultipartFile(headers("Content-Type"), Encoding.UTF8.GetString(body)))
                                Case Else
                                    status = 404
                                    reply = "No such page"
                            End Select
                        End If
                        Console.WriteLine(host & path & " " & status & " " & reply)
                        Send(tls, status, If(status = 200, "OK", If(status = 400, "Bad Request", If(status = 403, "Forbidden", "Error"))), reply)
                    Loop
                End Using
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Using
    End Sub

    ' ClubLog's realtime upload: OK when kept, Dupe when held, 400 for a missing field and 403 for an
    ' account that does not match.
    Function ClubLog(form As Specialized.NameValueCollection, ByRef status As Integer) As String
        Dim qso = Records(form("adif")).FirstOrDefault()
        If {"email", "password", "callsign", "api"}.Any(Function(n) String.IsNullOrEmpty(form(n))) OrElse qso Is Nothing Then
            status = 400
            Return "Missing field"
        ElseIf Not Known("clublog", form("email"), form("callsign"), form("password")) Then
            status = 403
            Return "Login rejected"
        End If
        Return If(Keep("clublog", qso), "OK", "Dupe")
    End Function

    Function HRDLOGnet(form As Specialized.NameValueCollection) As String
        Dim qso = Records(form("ADIFData")).FirstOrDefault()
        If Not Known("hrdlog", form("Callsign"), form("Code")) Then
            Return "<RobotResponse><error>Unknown callsign or upload code</error></RobotResponse>"
        ElseIf qso Is Nothing Then
            Return "<RobotResponse><error>No QSO in ADIFData</error></RobotResponse>"
        ElseIf Keep("hrdlog", qso) Then
            Return "<RobotResponse><insert>1</insert></RobotResponse>"
        End If
        Return "<RobotResponse><error>QSO already in the log</error></RobotResponse>"
    End Function

    Function QRZcom(form As Specialized.NameValueCollection) As String
        Dim qso = Records(form("ADIF")).FirstOrDefault()
        If Not Known("qrz", form("KEY")) Then
            Return "RESULT=AUTH&STATUS=FAIL&REASON=invalid api key"
        ElseIf form("ACTION") <> "INSERT" OrElse qso Is Nothing Then
            Return "RESULT=FAIL&STATUS=FAIL&REASON=nothing to insert"
        ElseIf Keep("qrz", qso) Then
            Return "RESULT=OK&COUNT=1"
        End If
        Return "RESULT=FAIL&STATUS=FAIL&REASON=duplicate QSO"
    End Function

    ' eQSL.cc's import: each record carries its login; the new ones of a right login are kept.
    Function EQSLcc(file As String) As String
        Dim all = Records(file)
        Dim added = 0
        Dim refused = 0
        For Each qso In all
            Dim f = AdifFields(qso)
            If Not Known("eqsl", Field(f, "EQSL_USER"), Field(f, "EQSL_PSWD")) Then
                refused += 1
            ElseIf Keep("eqsl", qso) Then
                added += 1
            End If
        Next
        Dim reply = "Result: " & added & " out of " & all.Count & " records added"
        If refused > 0 Then reply &= vbCrLf & "Error: " & refused & " records with a wrong EQSL_USER or EQSL_PSWD"
        Return reply
    End Function

    Function Known(ParamArray fields As String()) As Boolean
        Return accounts.Any(Function(a) a.SequenceEqual(fields))
    End Function

    ' Keeps qso in the service's file unless one with the same call, date, time and band is held.
    Function Keep(service As String, qso As String) As Boolean
        Dim file = Path.Combine(dataFolder, service & ".adi")
        SyncLock held
            If Not held.ContainsKey(service) Then
                held(service) = New HashSet(Of String)
                If IO.File.Exists(file) Then
                    For Each line In IO.File.ReadAllLines(file)
                        held(service).Add(QsoKey(line))
                    Next
                End If
            End If
            If Not held(service).Add(QsoKey(qso)) Then Return False
            IO.File.AppendAllText(file, qso & vbLf)
        End SyncLock
        Return True
    End Function

    Function QsoKey(qso As String) As String
        Dim f = AdifFields(qso)
        Return String.Join("|", {"CALL", "QSO_DATE", "TIME_ON", "BAND"}.Select(Function(n) Field(f, n).ToUpperInvariant()))
    End Function

    ' The records of an ADIF text that hold a call, each ending in <EOR>.
    Function Records(text As String) As List(Of String)
        If text Is Nothing Then Return New List(Of String)
        Return Regex.Split(text, "<eor>", RegexOptions.IgnoreCase).Select(Function(r) r.Trim()) _
            .Where(Function(r) AdifFields(r).ContainsKey("CALL")).Select(Function(r) r & "<EOR>").ToList()
    End Function

    ' The fields <NAME:length>value of one record, names in capitals.
    Function AdifFields(record As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(record, "<([A-Za-z_]+):(\d+)[^>]*>")
            Dim start = m.Index + m.Length
            fields(m.Groups(1).Value.ToUpperInvariant()) = record.Substring(start, Math.Min(CInt(m.Groups(2).Value), record.Length - start))
        Next
        Return fields
    End Function

    Function Field(fields As Dictionary(Of String, String), name As String) As String
        Return If(fields.ContainsKey(name), fields(name), "")
    End Function

    ' The first file part of a multipart/form-data body.
    Function MultipartFile(contentType As String, body As String) As String
        Dim boundary = "--" & contentType.Substring(contentType.IndexOf("boundary=") + 9).Trim(""""c)
        Dim start = body.IndexOf(vbCrLf & vbCrLf, body.IndexOf(boundary)) + 4
        Return body.Substring(start, body.IndexOf(vbCrLf & boundary, start) - start)
    End Function

    ' The request or CONNECT line and the header lines, read up to the empty line; Nothing when the
    ' connection closes before a request.
    Function ReadHead(stream As Stream) As List(Of String)
        Dim bytes As New List(Of Byte)
        Do
            Dim b = stream.ReadByte()
            If b < 0 And bytes.Count = 0 Then Return Nothing
            If b < 0 Then Throw New IOException("connection closed")
            bytes.Add(CByte(b))
        Loop Until bytes.Count >= 4 AndAlso bytes(bytes.Count - 1) = 10 AndAlso bytes(bytes.Count - 3) = 10
        Return Encoding.UTF8.GetString(bytes.ToArray()).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
    End Function

    Function ReadBytes(stream As Stream, count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim done = 0
        Do While done < count
            Dim n = stream.Read(data, done, count - done)
            If n <= 0 Then Throw New IOException("connection closed")
            done += n
        Loop
        Return data
    End Function

    Sub Send(stream As Stream, status As Integer, reason As String, body As String)
        Dim text = "HTTP/1.1 " & status & " " & reason & vbCrLf
        If body IsNot Nothing Then
            text &= "Content-Type: text/plain; charset=utf-8" & vbCrLf & "Content-Length: " & Encoding.UTF8.GetByteCount(body) & vbCrLf & vbCrLf & body
        Else
            text &= vbCrLf
        End If
        Dim bytes = Encoding.UTF8.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
        stream.Flush()
    End Sub

End Module
