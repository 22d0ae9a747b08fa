' Keeps the program settings in send2eQSLcc.ini in the startup folder, in one "Config" section,
' through the Windows profile functions in KERNEL32. GetIni and PutIni wrap those calls for a
' single key. ini_write saves the shared globals key by key and ini_read loads the same keys back,
' so a new setting must be added to both to persist. The globals come from Module1, send2eQSL and
' send2ClubLog, and they hold no setting until ini_read has run.
Option Explicit On
Imports System

Module ini

    ' INIファイル用 API の宣言

    Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias "WritePrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' The "A" aliases take ANSI strings. Declare passes each ByVal String as ANSI text, and
    ''' lpReturnedString is a buffer the function writes into.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer


    ''''''''''''''''''''''''''''''''''''''''''''''''
    '           INIファイル読み込み                '
    '             出力 = String                    '
    '             入力 = セクション                '
    '             入力 = キー                      '
    '             入力 = Defaults（初期値）        '
    '             入力 = ファイル名                '
    ''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function GetIni(ApName As String, KeyName As String, Defaults As String, Filename As String) As String

        ' The API writes the value and a closing NUL into this 255-character buffer, so at most
        ' 254 characters come back and a longer value is cut short.
        Dim BufString As String = Space(255) '受け取り用バッファ

        ' When the key or the file is missing, the API copies Defaults into the buffer instead.
        Call GetPrivateProfileString(ApName, KeyName, Defaults, BufString, Len(BufString), Filename)

        ' InStr gives the 1-based position of the NUL, and Left keeps the characters before it. A
        ' value "JA1" has its NUL at 4 and yields 3 characters, and the buffer's leftover spaces
        ' after the NUL are dropped.
        GetIni = Microsoft.VisualBasic.Left(BufString, InStr(BufString, vbNullChar) - 1)

    End Function


    ''''''''''''''''''''''''''''''''''''''''''''''''
    '           INIファイル書き込み                '
    '             入力 = セクション                '
    '             入力 = キー                      '
    '             入力 = 書き込む内容              '
    '             入力 = FileName                  '
    ''''''''''''''''''''''''''''''''''''''''''''''''

    Public Sub PutIni(ApName As String, KeyName As String, Param As String, Filename As String)

        ' WritePrivateProfileString creates the file, section or key when missing and replaces an
        ' existing value. Its result is not checked here.
        Call WritePrivateProfileString(ApName, KeyName, Param, Filename)

    End Sub

    Public Sub ini_write()

        ' Every key goes to the same path, strPath & "send2eQSLcc.ini". ver is saved so that
        ' ini_read can load the stored version into get_ver.
        Call PutIni("Config", "ver", ver, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "hamlogpath", hamlogpath, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "end_rec", end_rec, strPath & "send2eQSLcc.ini")
        ' login_id, login_password and qth_nickname are Public fields of send2eQSL. The Clublog
        ' fields belong to send2ClubLog.
        Call PutIni("Config", "login_id", login_id, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "login_password", login_password, strPath & "send2eQSLcc.ini")

        Call PutIni("Config", "qth_nickname", qth_nickname, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "tensou_jyogai_mode", tensou_jyogai_mode, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "auto_sent_to_eqsl", auto_sent_to_eqsl, strPath & "send2eQSLcc.ini")

        Call PutIni("Config", "HRDLOGnet_user", HRDLOGnet_user, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "HRDLOGnet_UploadCode", HRDLOGnet_UploadCode, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "auto_sent_to_HRDLOGnet", auto_sent_to_HRDLOGnet, strPath & "send2eQSLcc.ini")

        ' The keys are spelled "ClubLog" while the fields are spelled Clublog. ini_read uses the
        ' same key text, so each pair stays matched.
        Call PutIni("Config", "ClubLog_callsign", Clublog_callsign, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "ClubLog_password", Clublog_password, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "ClubLog_mailaddress", Clublog_mailaddress, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "auto_sent_to_ClubLog", auto_sent_to_ClubLog, strPath & "send2eQSLcc.ini")

        Call PutIni("Config", "eQScc_QSLMSG", eQScc_QSLMSG, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "QSLMSG_str_1", QSLMSG_str_1, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "QSLMSG_str_2", QSLMSG_str_2, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "QSLMSG_str_3", QSLMSG_str_3, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "QSLMSG_str_4", QSLMSG_str_4, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "QSLMSG_str_5", QSLMSG_str_5, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "QSLMSG_str_Nr", QSLMSG_str_Nr, strPath & "send2eQSLcc.ini")

        ' QRZcomLogbook_last_qso_data_adif is not among the saved keys, so only the switch, the
        ' API key and the callsign persist.
        Call PutIni("Config", "auto_sent_to_QRZcomLogbook", auto_sent_to_QRZcomLogbook, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "QRZcomLogbook_API_key", QRZcomLogbook_API_key, strPath & "send2eQSLcc.ini")
        Call PutIni("Config", "QRZcomLogbook_callsign", QRZcomLogbook_callsign, strPath & "send2eQSLcc.ini")

    End Sub

    Public Sub ini_read()

        ' The stored version goes to get_ver, not ver, so the running version in ver stays
        ' unchanged and the two can be compared.
        get_ver = GetIni("Config", "ver", "", strPath & "send2eQSLcc.ini")
        ' Every default is "", so a missing key or file leaves the field an empty string rather
        ' than Nothing.
        hamlogpath = GetIni("Config", "hamlogpath", "", strPath & "send2eQSLcc.ini")
        end_rec = GetIni("Config", "end_rec", "", strPath & "send2eQSLcc.ini")
        login_id = GetIni("Config", "login_id", "", strPath & "send2eQSLcc.ini")
        login_password = GetIni("Config", "login_password", "", strPath & "send2eQSLcc.ini")

        qth_nickname = GetIni("Config", "qth_nickname", "", strPath & "send2eQSLcc.ini")
        tensou_jyogai_mode = GetIni("Config", "tensou_jyogai_mode", "", strPath & "send2eQSLcc.ini")
        auto_sent_to_eqsl = GetIni("Config", "auto_sent_to_eqsl", "", strPath & "send2eQSLcc.ini")

        HRDLOGnet_user = GetIni("Config", "HRDLOGnet_user", "", strPath & "send2eQSLcc.ini")
        HRDLOGnet_UploadCode = GetIni("Config", "HRDLOGnet_UploadCode", "", strPath & "send2eQSLcc.ini")
        auto_sent_to_HRDLOGnet = GetIni("Config", "auto_sent_to_HRDLOGnet", "", strPath & "send2eQSLcc.ini")

        Clublog_callsign = GetIni("Config", "ClubLog_callsign", "", strPath & "send2eQSLcc.ini")
        Clublog_password = GetIni("Config", "ClubLog_password", "", strPath & "send2eQSLcc.ini")
        Clublog_mailaddress = GetIni("Config", "ClubLog_mailaddress", "", strPath & "send2eQSLcc.ini")
        auto_sent_to_ClubLog = GetIni("Config", "auto_sent_to_ClubLog", "", strPath & "send2eQSLcc.ini")

        eQScc_QSLMSG = GetIni("Config", "eQScc_QSLMSG", "", strPath & "send2eQSLcc.ini")
        QSLMSG_str_1 = GetIni("Config", "QSLMSG_str_1", "", strPath & "send2eQSLcc.ini")
        QSLMSG_str_2 = GetIni("Config", "QSLMSG_str_2", "", strPath & "send2eQSLcc.ini")
        QSLMSG_str_3 = GetIni("Config", "QSLMSG_str_3", "", strPath & "send2eQSLcc.ini")
        QSLMSG_str_4 = GetIni("Config", "QSLMSG_str_4", "", strPath & "send2eQSLcc.ini")
        QSLMSG_str_5 = GetIni("Config", "QSLMSG_str_5", "", strPath & "send2eQSLcc.ini")
        QSLMSG_str_Nr = GetIni("Config", "QSLMSG_str_Nr", "", strPath & "send2eQSLcc.ini")

        auto_sent_to_QRZcomLogbook = GetIni("Config", "auto_sent_to_QRZcomLogbook", "", strPath & "send2eQSLcc.ini")
        QRZcomLogbook_API_key = GetIni("Config", "QRZcomLogbook_API_key", "", strPath & "send2eQSLcc.ini")
        QRZcomLogbook_callsign = GetIni("Config", "QRZcomLogbook_callsign", "", strPath & "send2eQSLcc.ini")

    End Sub

End Module
