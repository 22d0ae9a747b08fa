' Reads one QSO record from a Hamlog log through native DLL calls, converts its date and time to
' UTC, and turns it into a CSV line and an ADIF record for the upload routines. read_hdb_rec_sub
' puts the record count in recno_new, and read_hdb then reads record number recno_new. read_hdb
' copies that record's text fields into module-level variables shared with Write_adif,
' freq_to_band and the senders. The mode-exclusion check sets out_put_flag, and that flag gates
' every upload. Write_adif must run after the UTC values are set, because it reads ymd_utc and
' hhmm_utc as they stand.
Imports System.Runtime.InteropServices
Imports System.Text
Module Hamlog
    Private ss As String
    Public Rno As Integer
    Public success As Integer
    Public datastring As String
    Public index As Integer
    Public th As TDBFh
    Public log As TThLog
    Public THindx As TIDXh

    Private ymd_jst As String
    Private hhmm_jst As String
    Private qsl_r As String
    Public ymd_utc As String
    Public hhmm_utc As String
    Public Hwnd1 As Integer
#Region " 構造体 "

    ''' <summary>
    ''' Passed by reference to the Hamlog50.dll dbf_ functions. The MarshalAs size constants fix the
    ''' byte layout of the two array fields, and Initialize allocates those arrays.
    ''' </summary>
    Public Structure TDBFh
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4), VBFixedArray(4)> _
                 Dim lupdt() As Byte 'update date(1Log ver 2)
        Dim Rcount As Integer         'レコード件数
        Dim hsize As Integer          'ヘッダーサイズ
        Dim recnm As Integer          'レコード長
        Dim fHdl As Integer           'ファイルハンドラ
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260), VBFixedArray(260)> _
                 Dim Temp() As Byte
        Public Sub Initialize()
            ReDim lupdt(4)
            ReDim Temp(260)
        End Sub

    End Structure

    ''' <summary>
    ''' A single byte buffer that ThwString takes by reference as one log record.
    ''' </summary>
    Public Structure TThLog
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3927), VBFixedArray(3927)> _
        Dim Qso() As Byte
        Public Sub Initialize()
            ReDim Qso(3927)
        End Sub
    End Structure
    '
    '    p  = pointer
    '    fHdl = handler of file
    Public Structure TIDXh
        Public p As Integer
        Public fHdl As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260), VBFixedArray(260)> _
        Dim Temp() As Byte
        Public Sub Initialize()
            ReDim Temp(260)
        End Sub
    End Structure

    Public Structure TJccgMas
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=55), VBFixedArray(55)> _
           Dim buff() As Byte
        Public Sub Initialize()
            ReDim buff(55)
        End Sub
    End Structure

#End Region
    ''' <summary>
    ''' Opens the DBF at the given path and fills the TDBFh passed by reference. read_hdb_rec_sub
    ''' keeps the result in sd.
    ''' </summary>
    Public Declare Function dbf_open Lib "Hamlog50.dll" (<MarshalAs(UnmanagedType.LPStr)> ByRef s As String, ByRef d As TDBFh) As Integer
    Public Declare Sub dbf_close Lib "Hamlog50.dll" (ByRef d As TDBFh)
    ''' <summary>
    ''' Two dbf_rcount declarations exist. VB picks this Hamlog50.dll one when the argument is a
    ''' TDBFh, and picks the THW2VBNET.dll one when the arguments are an Integer handle and a
    ''' Boolean.
    ''' </summary>
    Public Declare Function dbf_rcount Lib "Hamlog50.dll" (ByRef d As TDBFh) As Integer
    Public Declare Function dbf_read Lib "Hamlog50.dll" (ByRef d As TDBFh, ByVal n As Integer, ByRef s As String) As Integer
    '
    Public Declare Function InitHamlogDLL Lib "THW2VBNET.dll" () As Integer
    Public Declare Sub DoneHamlogDLL Lib "THW2VBNET.dll" ()
    ''' <summary>
    ''' read_hdb passes Th1 (0) as the handle. The same number then identifies the open log in
    ''' THW_read, THWVB_ReadBuffer and HamlogClose.
    ''' </summary>
    Public Declare Function HamlogOpen Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal f As String, ByVal v As Integer) As Integer
    Public Declare Sub HamlogClose Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal i As Integer)

    Public Declare Function THW_update Lib "THW2VBNET.dll" (ByVal handle1 As Integer, ByVal handle2 As Integer, ByVal r As Integer, ByVal p As Integer, ByRef m As Integer) As Integer
    Public Declare Function THW_read Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_append Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal n As Integer, ByRef i As Integer) As Integer
    Public Declare Function THW_skip Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_seek Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal s As String, ByVal i As Integer) As Integer
    Public Declare Function THW_top Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_btm Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_flush Lib "THW2VBNET.dll" (ByVal handle As Integer) As Integer
    Public Declare Function dbf_read_Master Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    Public Declare Function dbf_rcount Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal isQSO As Boolean) As Integer
    ''' <summary>
    ''' Copies field number index of the record last read on handle into s. read_hdb passes 1000 as
    ''' buffersize, which matches the capacity readbuffer is created with.
    ''' </summary>
    Public Declare Function THWVB_ReadBuffer Lib "THW2VBNET.dll" (ByVal s As StringBuilder, ByVal buffersize As Integer, ByVal handle As Integer, ByVal index As Integer) As Integer
    Public Declare Function THWVB_SetBuffer Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal s As String, ByVal i As Short) As Integer
    Public Declare Function THWVB_CopyBuffer Lib "THW2VBNET.dll" (ByVal handle_dst As Integer, ByVal handle_src As Integer) As Integer

    Public Declare Function ThwString Lib "Thdll2Vb.dll" (ByRef s As String, ByRef th As TThLog, ByVal n As Short) As Integer
    ''' <summary>
    ''' Reused for every field read, so each value must be copied out with ToString before the next
    ''' call.
    ''' </summary>
    Public readbuffer As New StringBuilder(1000)
    Public strBuffer As New StringBuilder
    '   THWVB_ReadMasterBuffer
    Public Declare Function THWVB_ReadMasterBuffer Lib "THW2VBNET.dll" (ByVal s As StringBuilder, ByVal buffersize As Integer, ByVal handle As Integer, ByVal index As Integer) As Integer
    '2004/05/09読込ファイル識別

    Public Th1 As Integer = 0
    ''' <summary>
    ''' Handle numbers for two logs that can be open at once. Only Th1 is used in this module.
    ''' </summary>
    Public Th2 As Integer = 1
    ''' <summary>
    ''' Indexes 0 to 17 exist. read_hdb fills 1 to 16: 1 call, 2 date as yy/mm/dd, 3 time, 4 and 5
    ''' the two reports, 6 frequency, 7 mode, 8 code, 9 QSL.
    ''' </summary>
    Dim hdb_dat(17) As String

    Public sd As Integer
    ''' <summary>
    ''' Set by read_hdb_rec_sub to the record count, and used by read_hdb as the record number to
    ''' read.
    ''' </summary>
    Public recno_new As Integer
    Public recno_old As Integer
    Public rd As Integer

    Private Vsd As Integer
    Private Vrecno As Integer

    Public f As String
    Private c As Integer
    Private cc As Integer
    Private sc As Integer

    Private key_ As String

    Private get_calls As String
    Private cc_mae As Integer

    Private Hamlog_dx0_path As String
    Private Hamlog_hdb_path As String
    Private Hamlog_mst_path As String

    Private OnlineDXCC_qsl_need_ary() As String
    Private OnlineDXCC_qsl_need_ary_rec As Integer
    Private ProgressBar1_fp As Integer
    Private out_put_flag As Integer

    ''' <summary>
    ''' Each holds one ADIF field as built by Write_adif, such as "&lt;CALL:6&gt;JA1ABC ", or ""
    ''' after Write_adif_clear.
    ''' </summary>
    Public CALL_a, BAND_a, FREQ_a, MODE_a As String
    Public QSO_DATE_a, TIME_ON_a, RST_RCVD_a, RST_SENT_a As String
    Public COMMENT_a As String
    Public FREQ_RX_a, BAND_RX_a As String
    Public SAT_NAME_a As String
    Public PROP_MODE_a As String

    Public ymd_utc_a As String
    Public hhmm_utc_a As String
    Public send_csv As String
    Public adif_tmp1 As String
    Public adif_tmp2 As String
    'LOG50のメモリマップ名（"MemMapDbsShare"）を使用して、DBF同時アクセス制御をON/OFFするという意味で、OnOff = True(-1)とすれば、同時アクセス制御をONにします。 
    Public Declare Function SetDbsShare Lib "Hamlog50.dll" (ByVal i As Integer) As Boolean
    Private hdb As Hamlog_hdb()

    <DllImport("user32.dll")> _
    Public Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    Dim sss As New String(" "c, 256)
    Dim ssss As New String(" "c, 256)

    Dim wstr As New String(" "c, 56)
    ''' <summary>
    ''' InitHamlogDLL and HamlogOpen come first, and HamlogClose and DoneHamlogDLL run last, so the
    ''' log is released after the uploads finish.
    ''' </summary>
    Public Sub read_hdb()
        Call InitHamlogDLL()
        sd = HamlogOpen(Th1, hamlogpath, 0)

        '読込開始
        Call Write_adif_clear()
        ' Loads record recno_new into the DLL's buffer for Th1. The field reads below then take
        ' their values from that buffer.
        rd = THW_read(Th1, recno_new, 2)
        Dim j As Integer
        For j = 1 To 16
            Call THWVB_ReadBuffer(readbuffer, 1000, Th1, j)
            hdb_dat(j) = readbuffer.ToString
        Next j
        Calls_c = hdb_dat(1)
        calls_chk = hdb_dat(1)
        mode_c = hdb_dat(7)
        Form1.Label11.Text = mode_c
        ' Starts as 1, meaning upload. It drops to 0 only when the record's mode is in the
        ' exclusion list.
        out_put_flag = 1
        If Trim(tensou_jyogai_mode) <> "" Then
            ' Appending ",AA" makes sure the list always contains a comma, so a single excluded
            ' mode still goes through the split below. The setting itself is left as it is.
            Dim hairetu As String = tensou_jyogai_mode & ",AA"
            If InStr(hairetu, ",") > 0 Then
                Dim sArray As String() = {","} '配列を宣言してカンマを代入
                '配列で区切って変数に代入
                Dim tensoukinsi_mode As String() = hairetu.Split(sArray, StringSplitOptions.None)
                ' Upper bound of the split list. "CW" becomes "CW,AA", which splits into two
                ' entries, so fp is 1.
                fp = tensoukinsi_mode.GetUpperBound(0)
                Dim i As Integer
                For i = 0 To fp
                    ' The match is exact and case-sensitive after spaces around the entry are
                    ' trimmed. With "CW, FT8", the entry " FT8" matches a mode of "FT8".
                    If Trim(tensoukinsi_mode(i)) = mode_c Then
                        out_put_flag = 0
                        Exit For
                    End If
                Next
            End If
        End If
        ' The label shows whether this record will be uploaded, before any sender runs.
        If out_put_flag = 1 Then
            Form1.Label12.Text = "転送するモード"
            Form1.Label12.ForeColor = Color.Green
        Else
            Form1.Label12.Text = "転送しないモード"
            Form1.Label12.ForeColor = Color.Red
        End If
        thw_call = hdb_dat(1)
        ymd_c = hdb_dat(2)
        hhmm_c = hdb_dat(3)
        his_c = hdb_dat(4)
        my_c = hdb_dat(5)
        freq_c = hdb_dat(6)
        mode_c = hdb_dat(7)
        code_c = hdb_dat(8)
        qsl_c = hdb_dat(9)

        Dim ymd_ay() As String
        ymd_ay = Split(hdb_dat(2), "/")
        ' Two-digit year pivot: 51 to 99 become 19xx and 00 to 50 become 20xx. Only yy_c is used
        ' later, so "23/05/01" gives yy_c "20".
        If Val(ymd_ay(0)) > 50 Then
            ymd_ay(0) = "19" & ymd_ay(0)
            yy_c = "19"
        Else
            ymd_ay(0) = "20" & ymd_ay(0)
            yy_c = "20"
        End If
        ' A time ending in "J" is JST and goes through JST_to_UTC. Any other time is taken
        ' as UTC, and only ":" and "U" are stripped, so "12:34U" becomes "1234".
        If Right(hdb_dat(3), 1) = "J" Then
            ymd_jst = hdb_dat(2)
            ' Keeps "hh:mm" and drops the trailing J, so "08:30J" gives "08:30", which JST_to_UTC
            ' then splits on ":".
            hhmm_jst = Left(hdb_dat(3), 5)
            Call JST_to_UTC()
            ' "2011/10/31" becomes "20111031", the 8 characters that Write_adif's QSO_DATE length
            ' assumes.
            ymd_utc = Replace(ymd_utc, "/", "")
        Else
            ' yy_c & ymd_c gives "2023/05/01" for "23/05/01", and removing the slashes gives
            ' "20230501".
            ymd_utc = yy_c & ymd_c
            ymd_utc = Replace(ymd_utc, "/", "")
            hhmm_utc = hhmm_c
            hhmm_utc = Replace(hhmm_utc, ":", "")
            hhmm_utc = Replace(hhmm_utc, "U", "")
        End If
        ' Built before Write_adif runs, so freq_c here is still the record's own value.
        ' freq_to_band may clear it later.
        send_csv = thw_call & "," & ymd_utc & "," & hhmm_utc & "," & freq_c & "," & mode_c
        Call Write_adif()
        Form1.Label4.Text = send_csv
        ' Each sender runs only when its setting is exactly "Yes" and the mode was not excluded.
        ' The senders run in the order written here.
        If auto_sent_to_eqsl = "Yes" And out_put_flag = 1 Then
            Call send2eQSL.send_to_eQSL_sub()
        End If
        If auto_sent_to_HRDLOGnet = "Yes" And out_put_flag = 1 Then
            Call send2HRDLOGnet.send_to_HRDLOGnet_sub()
        End If
        '2020/01/24 Club_Log 転送ルーチン　ここから
        If auto_sent_to_ClubLog = "Yes" And out_put_flag = 1 Then
            Call send2ClubLog.send_to_ClubLog_sub()
        End If
        '2020/01/24 Club_Log 転送ルーチン ここまで
        '2018/08/30 QRZcomLogbook 転送ルーチン追加　ここから
        If auto_sent_to_QRZcomLogbook = "Yes" And out_put_flag = 1 Then
            Call send_to_QRZcom.send_to_QRZcomLogbook_sub()
        End If
        '2018/08/30 QRZcomLogbook 転送ルーチン追加　ここまで
        Call HamlogClose(Th1, 0)
        Call DoneHamlogDLL()
        Zenkai_saisyu_rec = end_rec
    End Sub
    '-----------------------------------------------------------
    '   UTC 変換
    Private Sub JST_to_UTC()
        Dim ymd As Date
        Dim ymd_time As Integer()
        ReDim ymd_time(3)

        Dim time As Date
        Dim hhmm_time As Integer()
        ReDim hhmm_time(3)
        'ymd_utc yyyy/mm/dd  例2011/11/01
        '力まかせにやります　
        Dim ymd_ay() As String
        ymd_ay = Split(ymd_jst, "/")
        ymd_time(0) = Val(ymd_ay(0))
        If ymd_time(0) > 50 Then
            ymd_time(0) = 1900 + ymd_time(0)
        Else
            ymd_time(0) = 2000 + ymd_time(0)
        End If
        ymd_time(1) = Val(ymd_ay(1))
        ymd_time(2) = Val(ymd_ay(2))
        Dim hhmm_ay As String()
        hhmm_ay = Split(hhmm_jst, ":")
        hhmm_time(0) = Val(hhmm_ay(0))
        hhmm_time(1) = Val(hhmm_ay(1))
        ' Seconds are always 0, since Hamlog times carry only hours and minutes.
        hhmm_time(2) = 0

        ymd = New System.DateTime(ymd_time(0), ymd_time(1), ymd_time(2), hhmm_time(0), hhmm_time(1), hhmm_time(2))

        ' JST is UTC+9 all year, whatever the PC's own time zone. 2011/11/01 08:30 becomes
        ' 2011/10/31 and 2330, so the date can roll back a day.
        time = ymd.AddHours(-9)
        ymd_utc = Format$(time, "yyyy/MM/dd")
        hhmm_utc = Format$(time, "HHmm")

    End Sub
    '-------------------- ADIF 出力サブ -------------------------------------
    Public Structure Hamlog_hdb
        Dim Calls As String
        Dim ymd As String
        Dim hhmm As String
        Dim his As String
        Dim my As String
        Dim freq As String
        Dim mode As String
        Dim code As String
        Dim gl As String
        Dim qsl As String
        Dim qra As String
        Dim qth As String
        Dim rmks1 As String
        Dim rmks2 As String
        Dim dx As String
    End Structure

    ''' <summary>
    ''' read_hdb calls this before reading, so no fragment or band from the previous record survives
    ''' into the next one.
    ''' </summary>
    Public Sub Write_adif_clear()
        CALL_a = ""
        ymd_utc_a = ""
        hhmm_utc_a = ""
        BAND_a = ""
        FREQ_a = ""
        MODE_a = ""
        QSO_DATE_a = ""
        QSLMSG_a = ""
        TIME_ON_a = ""
        RST_RCVD_a = ""
        RST_SENT_a = ""
        COMMENT_a = ""
        FREQ_RX_a = ""
        BAND_RX_a = ""
        SAT_NAME_a = ""
        PROP_MODE_a = ""
        band_c = ""
    End Sub
    ''' <summary>
    ''' Each field takes the form &lt;NAME:length&gt;value, where length is the character count from
    ''' Len. For example, a mode of "SSB" gives "&lt;MODE:3&gt;SSB ". QSO_DATE and TIME_ON use fixed
    ''' lengths of 8 and 4, which rely on the formats produced by read_hdb.
    ''' </summary>
    Public Sub Write_adif()
        CALL_a = "<CALL:" & Len(Calls_c).ToString & ">" & Calls_c & " "
        QSO_DATE_a = "<QSO_DATE:8>" & ymd_utc & " "
        TIME_ON_a = "<TIME_ON:4>" & hhmm_utc & " "
        ' Called before BAND and FREQ are built, because an out-of-range frequency blanks freq_c
        ' here. That frequency then gives "<BAND:0> " and "<FREQ:0> ".
        Call freq_to_band()
        BAND_a = "<BAND:" & Len(band_c).ToString & ">" & band_c & " "
        FREQ_a = "<FREQ:" & Len(freq_c).ToString & ">" & freq_c & " "
        MODE_a = "<MODE:" & Len(mode_c).ToString & ">" & mode_c & " "
        RST_SENT_a = "<RST_SENT:" & Len(his_c).ToString & ">" & his_c & " "
        RST_RCVD_a = "<RST_RCVD:" & Len(my_c).ToString & ">" & my_c & " "
        adif_tmp1 = CALL_a & QSO_DATE_a & TIME_ON_a & BAND_a & FREQ_a & MODE_a
        ' QSLMSG is added only when the setting is "Yes". Otherwise the record goes straight from
        ' RST_RCVD to <EOR>.
        If eQScc_QSLMSG = "Yes" Then
            QSLMSG_a = "<QSLMSG:" & Len(QSLMSG_str).ToString & ">" & QSLMSG_str & " "
            adif_tmp2 = RST_SENT_a & RST_RCVD_a & QSLMSG_a & "<EOR>"
        Else
            QSLMSG_a = ""
            adif_tmp2 = RST_SENT_a & RST_RCVD_a & "<EOR>"
        End If

        ' The finished record is stored in send2eQSL.last_qso_data_adif rather than returned.
        send2eQSL.last_qso_data_adif = adif_tmp1 & adif_tmp2
    End Sub
    '-----------------------------------------------------------
    Public Sub freq_to_band()
        Dim freq_mhz As Double
        freq_mhz = Val(freq_c)

        If freq_mhz >= 1 And freq_mhz <= 2 Then
            band_c = "160m"
        ElseIf freq_mhz >= 3 And freq_mhz <= 4 Then
            band_c = "80m"
        ElseIf freq_mhz >= 7 And freq_mhz <= 8 Then
            band_c = "40m"
        ElseIf freq_mhz >= 10 And freq_mhz <= 11 Then
            band_c = "30m"
        ElseIf freq_mhz >= 14 And freq_mhz <= 15 Then
            band_c = "20m"
        ElseIf freq_mhz >= 18 And freq_mhz <= 19 Then
            band_c = "17m"
        ElseIf freq_mhz >= 21 And freq_mhz <= 22 Then    ' 2 -> 22 2019/5/7
            band_c = "15m"
        ElseIf freq_mhz >= 24 And freq_mhz <= 25 Then
            band_c = "12m"
        ElseIf freq_mhz >= 28 And freq_mhz <= 30 Then
            band_c = "10m"
        ElseIf freq_mhz >= 50 And freq_mhz <= 54 Then
            band_c = "6m"
        ElseIf freq_mhz >= 144 And freq_mhz <= 146 Then
            band_c = "2m"
        ElseIf freq_mhz >= 430 And freq_mhz <= 440 Then
            band_c = "70cm"
        ElseIf freq_mhz >= 1200 And freq_mhz <= 1300 Then
            band_c = "23cm"
        ElseIf freq_mhz >= 2300 And freq_mhz <= 2450 Then
            band_c = "13cm"
        ElseIf freq_mhz >= 5600 And freq_mhz <= 5850 Then
            band_c = "6cm"
        Else
            band_c = ""
            freq_c = ""
        End If
    End Sub
    ''' <summary>
    ''' Sets recno_new for read_hdb through the Hamlog50.dll path, with shared access turned on. It
    ''' opens and closes the file in the same call, so nothing stays open. read_hdb overwrites sd
    ''' later.
    ''' </summary>
    Public Sub read_hdb_rec_sub()
        Call SetDbsShare(1)
        sd = dbf_open(hamlogpath, th)
        recno_new = dbf_rcount(th)
        Call dbf_close(th)
    End Sub

End Module
