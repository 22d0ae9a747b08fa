Imports System.IO
Imports System.Windows.Forms
Imports send2eQSLcc

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' The program's state is shared, so the tests run one at a time, each in a folder of its own.
Module Helpers

    ' A new folder as the program's strPath, with its trailing backslash.
    Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "send2eQSLcc-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        strPath = folder & "\"
        Return folder
    End Function

    ' Writes send2eQSLcc.ini's section Config in a new folder and reads it as the program does;
    ' every setting not given reads as "".
    Function Settings(ParamArray lines As String()) As String
        Dim folder = NewFolder()
        File.WriteAllLines(Path.Combine(folder, "send2eQSLcc.ini"), {"[Config]"}.Concat(lines))
        ini_read()
        Return folder
    End Function

    ' Each service's settings, with the upload stand-in's accounts.
    Public ReadOnly EQSLcc As String() = {"auto_sent_to_eqsl=Yes", "login_id=JA1XYZ", "login_password=eqsl-pass", "qth_nickname=Home"}
    Public ReadOnly HRDLOGnet As String() = {"auto_sent_to_HRDLOGnet=Yes", "HRDLOGnet_user=JA1XYZ", "HRDLOGnet_UploadCode=hrdlog-code"}
    Public ReadOnly ClubLog As String() = {"auto_sent_to_ClubLog=Yes", "ClubLog_mailaddress=ja1xyz@example.com", "ClubLog_callsign=JA1XYZ", "ClubLog_password=clublog-pass"}
    Public ReadOnly QRZcom As String() = {"auto_sent_to_QRZcomLogbook=Yes", "QRZcomLogbook_API_key=QRZ-KEY-1234", "QRZcomLogbook_callsign=JA1XYZ"}

    ' lines with the keys of changes set to their new values.
    Function Changed(lines As String(), ParamArray changes As String()) As String()
        Return lines.Select(Function(l) If(changes.FirstOrDefault(Function(c) c.Split("="c)(0) = l.Split("="c)(0)), l)).ToArray()
    End Function

    ' Writes the QSOs as the log at hamlogpath.
    Sub WriteLog(ParamArray qsos As String())
        hamlogpath = strPath & "hamlog.txt"
        File.WriteAllLines(hamlogpath.Replace("\", "/"), qsos)
    End Sub

    ' Writes the QSOs as the log and reads the newest, as Form1's timer does.
    Sub ReadNewest(ParamArray qsos As String())
        WriteLog(qsos)
        read_hdb_rec_sub()
        read_hdb()
    End Sub

    ' What the upload stand-in holds for a service.
    Function Held(service As String) As String
        Dim file = Path.Combine(Environment.GetEnvironmentVariable("UPLOAD_STUB_DATA"), service & ".adi")
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    Function MainForm() As Form1
        Return send2eQSLcc.My.MyProject.Forms.Form1
    End Function

    ' A new Form1 as the program's default instance, not yet loaded.
    Function NewForm1() As Form1
        MainForm().Dispose()
        Return MainForm()
    End Function

    ' Runs action and closes each dialog it opens; returns how many there were.
    Function ClosingDialogs(action As Action) As Integer
        Dim closed = 0
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       dialog.Close()
                                       closed += 1
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return closed
    End Function

    ' Runs action with the network down: the uploads go through a proxy on port 9, where no one
    ' listens.
    Sub Offline(action As Action)
        Dim proxy = Net.WebRequest.DefaultWebProxy
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:9")
        Try
            action()
        Finally
            Net.WebRequest.DefaultWebProxy = proxy
        End Try
    End Sub

    ' Lets the message loop run, with Form1's timer, until done or the seconds pass.
    Sub Pump(seconds As Double, Optional done As Func(Of Boolean) = Nothing)
        Dim until = Now.AddSeconds(seconds)
        Do While Now < until AndAlso (done Is Nothing OrElse Not done())
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

End Module
