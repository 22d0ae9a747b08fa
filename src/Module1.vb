''' <summary>
''' Holds the program-wide state the other modules share: settings that ini_read loads and ini_write
''' saves, upload switches and credentials for each service, scratch strings, file numbers and form
''' positions. These are Public members of a Module, so any code uses them unqualified, and each
''' holds whatever its last writer left. A caller must therefore set a global such as calls_chk
''' before calling the routine that reads it. The functions here format text: fStrCut fits a string
''' to a fixed Shift_JIS byte width, fNullCut drops everything from the first NUL, and
''' JA_or_DX_check_sub sets dx_ja_str to "ja" or "dx".
''' </summary>
Module Module1

    Public ver As String = "0.10"
    Public auto_sent_to_QRZcomLogbook As String
    Public QRZcomLogbook_API_key As String
    Public QRZcomLogbook_callsign As String
    Public QRZcomLogbook_last_qso_data_adif As String
    ''' <summary>
    ''' Application.StartupPath has no trailing backslash, so one is added here and file names such
    ''' as send2eQSLcc.ini are appended straight to strPath.
    ''' </summary>
    Public strPath As String = Application.StartupPath & "\"
    Public QSLMSG_str_Nr As String

    Public QSLMSG_str As String
    Public QSLMSG_a As String
    Public eQScc_QSLMSG As String
    Public QSLMSG_str_1 As String
    Public QSLMSG_str_2 As String
    Public QSLMSG_str_3 As String
    Public QSLMSG_str_4 As String
    Public QSLMSG_str_5 As String


    Public LineCount As Integer = 0
    Public get_ver As String
    Public start_rec As String
    Public end_rec As String
    Public Zenkai_saisyu_rec As String
    Public tensou_jyogai_mode As String

    Public auto_sent_to_eqsl As String
    Public auto_sent_to_HRDLOGnet As String
    Public auto_sent_to_ClubLog As String

    Public Sts As Short
    Public Param As String
    Public in_file As String
    Public in_file_hdb As String
    Public in_file_adi As String
    Public in_file_disp As String
    Public out_filename As String
    Public Pending_flag As Integer

    Public today_str As String
    Public dx_out_flag As String
    Public in_file_hdb_rec As Integer
    Public in_file_adi_rec As Integer
    Public rec As Integer

    Public hamlogpath As String
    Public sakini_hamlog_kidou_flag As Integer
    Public get_code As String

    Public sTime0 As Date
    Public sTime1 As Single
    Public eTime0 As Date
    Public eTime1 As Single
    Public s_Time0 As Date
    Public s_Time1 As Single
    Public e_Time0 As Date
    Public e_Time1 As Single

    Public count_file_rec As Integer
    Public buf As String
    Public key_mae As String
    Public tmp_mae As String
    Public mode_c As String
    Public freq_c As String
    Public mode As String
    Public band As String
    Public band_c As String
    Public qsl_c As String
    Public cty As String
    Public dxcc As String
    Public thw_call As String
    Public Calls_c As String
    Public ymd_c As String
    Public hhmm_c As String
    Public yy_c As String
    Public call_c As String
    Public code_c As String
    Public date_c As String
    Public time_c As String
    Public his_c As String
    Public my_c As String
    Public qsl_rcvd_c As String
    Public dxcc_c As String

    Public fileName1 As String
    Public fileName2 As String
    Public fileName3 As String
    Public fileName4 As String
    Public fileName5 As String
    Public fileName6 As String
    Public fileName7 As String
    Public fileName8 As String
    Public fileName9 As String
    Public fileName10 As String
    Public fileName11 As String
    Public fileName12 As String
    Public fileName13 As String
    Public fileName20 As String
    Public fileName40 As String
    Public tmp As String
    Public tmp0 As String
    Public tmp1 As String
    Public tmp2 As String
    Public tmp3 As String
    Public tmp4 As String
    Public tmp5 As String
    Public tmp6 As String
    Public tmp7 As String
    Public tmp8 As String
    Public tmp9 As String
    Public freq_thw As String
    Public buf0 As String
    Public buf1 As String
    Public buf2 As String
    Public buf3 As String
    Public buf4 As String
    Public buf5 As String
    Public buf6 As String

    ''' <summary>
    ''' VB bounds are upper indexes starting from 0, so this array is 346 by 26 and LoTW_app_mas_ary
    ''' is 346 by 6.
    ''' </summary>
    Public Matrix_ary(345, 25) As String
    Public LoTW_app_mas_ary(345, 5) As String
    Public band_fp_ary(20) As String
    Public mode_fp_ary(10) As String
    Public fp As Integer
    Public fp1 As Integer
    Public fp2 As Integer
    Public fp3 As Integer
    Public fp4 As Integer
    Public ffp5 As Integer

    Public Matrix_ary_rec As Integer
    Public LoTW_app_mas_ary_rec As Integer
    Public error_log_flag As Integer
    Public MyCheck
    Public MyCheck_fp As Integer
    Public calls_chk As String
    Public dx_ja_str As String
    ''' <summary>
    ''' FreeFile runs once, when the module starts, and returns the next unused file number without
    ''' reserving it. With no file open yet it returns 1 each time, so these fields become 1 to 13,
    ''' then 21 for fileNo20 and 41 for fileNo40.
    ''' </summary>
    Public fileNo1 As Integer = FreeFile()
    Public fileNo2 As Integer = FreeFile() + 1
    Public fileNo3 As Integer = FreeFile() + 2
    Public fileNo4 As Integer = FreeFile() + 3
    Public fileNo5 As Integer = FreeFile() + 4
    Public fileNo6 As Integer = FreeFile() + 5
    Public fileNo7 As Integer = FreeFile() + 6
    Public fileNo8 As Integer = FreeFile() + 7
    Public fileNo9 As Integer = FreeFile() + 8
    Public fileNo10 As Integer = FreeFile() + 9

    Public fileNo11 As Integer = FreeFile() + 10
    Public fileNo12 As Integer = FreeFile() + 11
    Public fileNo13 As Integer = FreeFile() + 12
    Public fileNo20 As Integer = FreeFile() + 20
    Public fileNo40 As Integer = FreeFile() + 40

    Public Form1_Top As String
    Public Form1_Left As String
    Public Form1_Height As String
    Public Form1_Width As String

    Public Form2_Top As String
    Public Form2_Left As String
    Public Form2_Height As String
    Public Form2_Width As String
    Public Form3_Top As String
    Public Form3_Left As String
    Public Form3_Height As String
    Public Form3_Width As String

    ''' <summary>
    ''' Returns Mystring fitted to exactly nLen bytes in Shift_JIS, where a double-byte character
    ''' takes two columns. Short text is padded with spaces and long text is cut at the byte limit.
    ''' </summary>
    Function fStrCut(ByVal Mystring As String, ByVal nLen As Integer) As String

        Dim sTmp As String

        If Mystring Is Nothing Then Mystring = "---- "
        If nLen < 1 Or Mystring.Length < 1 Then Mystring = "---- "
        Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim sLen As Integer = encoding.GetByteCount(Mystring)
        ' PadRight counts characters, so the width is reduced by the extra bytes. A two-character
        ' text of 4 bytes with nLen 6 gives PadRight(6 - (4 - 2)) = PadRight(4): two characters
        ' plus two spaces, 6 bytes.
        If sLen <= nLen Then Return Mystring.PadRight(nLen - (sLen - Mystring.Length), " "c)
        Dim [sByte] As Byte() = encoding.GetBytes(Mystring)
        sTmp = encoding.GetString([sByte], 0, nLen)
        ' The code treats a decoded tail of NUL or "・" as a double-byte character split by the
        ' cut. It then decodes one byte less and adds a space, so the width stays nLen bytes.
        If sTmp.EndsWith(Chr(0)) Or sTmp.EndsWith("・") Then sTmp = encoding.GetString([sByte], 0, nLen - 1) & " "
        Return sTmp

    End Function

    ''' <summary>
    ''' Returns the text before the first NUL, or the text unchanged if it has none. InStr is
    ''' 1-based, so "AB" &amp; NUL &amp; "xx" gives position 3 and Left keeps 2 characters. myString
    ''' is not changed although it is passed ByRef.
    ''' </summary>
    Function fNullCut(ByRef myString As String) As String

        Dim nLen As Integer = InStr(myString, vbNullChar)

        If nLen > 0 Then
            Return Left(myString, nLen - 1)
        Else
            Return myString
        End If

    End Function

    ''' <summary>
    ''' Reads calls_chk and sets dx_ja_str. MyCheck_fp is only ever added to here and never reset,
    ''' so the caller must set it to 0 first; otherwise one earlier match makes every later result
    ''' "ja".
    ''' </summary>
    Public Sub JA_or_DX_check_sub()

        ' In Like, "#" matches one digit and "*" matches any rest. For example, "FP/N0CALL" matches
        ' none of the three patterns, so its result is "dx".
        MyCheck = calls_chk Like "7[J-N]#*"
        If MyCheck = True Then MyCheck_fp = MyCheck_fp + 1

        MyCheck = calls_chk Like "8[J-N]#*"
        If MyCheck = True Then MyCheck_fp = MyCheck_fp + 1
        MyCheck = calls_chk Like "J[A-S]#*"
        If MyCheck = True Then MyCheck_fp = MyCheck_fp + 1
        ' One match is enough. "JA1ABC" matches "J[A-S]#*" and "7K1XYZ" matches "7[J-N]#*", so
        ' both give "ja".
        If MyCheck_fp > 0 Then dx_ja_str = "ja" Else dx_ja_str = "dx"

    End Sub

End Module
