' Writes and verifies controller data over a serial link, using readTemp as a shared byte image of
' one bank. To write, WritePumpData builds a pump image in readTemp and hands it to writedata. The
' image holds big-endian 16-bit words for the switch, the interval and two 16-point curves, plus a
' text header at &H600–&H7FF. To verify, a routine calls readdata to fill readTemp from one or two
' banks, then compares the words and header text with a child form's values. Header text is stored
' with the two bytes of each word swapped, so StringToByte and ByteToString must be used as a
' pair. Every entry point checks the connect item's Checked state, tries to connect, and stops if
' it stays unchecked.
Imports System
Imports System.IO
Imports System.Drawing.Printing
Imports System.Text
Imports System.Math
Imports System.IO.Ports
Imports System.Threading.Thread
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its Checked state serves as the connection flag: each routine here tests it, calls a connect
    ''' routine, and tests it again, aborting if it is still unchecked.
    ''' </summary>
    Friend WithEvents ConnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Picks which map bank the confirm handler reads as its second entry: True reads MAP_BANK(2),
    ''' False reads MAP_BANK(3).
    ''' </summary>
    Public appMode As Boolean


    'メインフォーム定義変数

    '個別データ値
    Public filename As String()
    ''' <summary>
    ''' Must hold at least &amp;H1000 bytes, because WritePumpData clears indices 0 through
    ''' &amp;HFFF. Callers take values out of it right after each readdata call, before the next
    ''' read.
    ''' </summary>
    Public readTemp As Byte()
    'アクセルポンプ設定
    Public accelpumpSwitch As Boolean
    Public accelpumpBetween As Decimal
    '確認用データバックアップ
    Public confirm_version As String()      'マップバージョン記録用
    Public confirm_model As String()        'モデル名称
    Public confirm_writedate As String()    '書き込み日時
    Public confirm_datatypestr As String()  'データベースの名前(FUEL等表記)
    Public confirm_filename As String()     '書き込んだファイルの場所
    Public confirm_comment As String()      'そのCPUに書かれていたファイル名


    'データ書き込み共通部分

    Public Function WritePumpData(ByVal childFrm As pumpForm) As Boolean

        'シリアルポート未接続なら再接続
        If ConnectToolStripMenuItem.Checked = False Then
            ' Connect can leave the item unchecked when it fails, hence the second check.
            Connect()
            If ConnectToolStripMenuItem.Checked = False Then
                Return False
            End If
        End If

        Dim DataValue As Decimal

        'readTempを初期化
        For i As Integer = 0 To &HFFF
            ' Clearing first means gaps, and header bytes past a short string, are written as zero
            ' rather than left over from an earlier read.
            readTemp(i) = &H0
        Next i

        'アクセルポンプスイッチ変換
        If childFrm.accelpumpSwitch Then
            ' The switch is stored as the word 1 or 0; VerifyPumpData accepts only these two
            ' values.
            DataValue = 1
        Else
            DataValue = 0
        End If

        ' Big-endian: integer division by &H100 gives the high byte and And &HFF the low byte. A
        ' value outside 0..65535 does not fit a Byte, and the assignment raises an overflow.
        readTemp(&H0) = CInt(DataValue \ (&H100))      'Hi Byte
        readTemp(&H1) = CInt(DataValue And &HFF)      'Low Byte


        'アクセルポンプ間隔
        DataValue = childFrm.accelpumpBetween * 1000
        ' The interval is stored in thousandths: 1.5 becomes 1500 = &H05DC, giving bytes &H05 and
        ' &HDC. VerifyPumpData divides by 1000 on the way back.
        readTemp(&H2) = CInt(DataValue \ (&H100))      'Hi Byte
        readTemp(&H3) = CInt(DataValue And &HFF)      'Low Byte


        '個別データ設定変換
        For MapNumber As Integer = 0 To 1
            ' Map 0 fills &H20–&H3F and map 1 fills &H40–&H5F, two bytes per point. For example,
            ' map 1 at rpm 3 lands at 2 * &H20 + 6 = &H46, the same offset VerifyPumpData computes
            ' as (&H20 + 3) * 2.
            For Rpm As Integer = 0 To 15
                DataValue = childFrm.pumpdata(MapNumber, Rpm)
                readTemp(((MapNumber + 1) * &H20) + (Rpm * 2) + &H0) = CInt(DataValue \ (&H100))      'Hi Byte
                readTemp(((MapNumber + 1) * &H20) + (Rpm * 2) + &H1) = CInt(DataValue And &HFF)      'Low Byte
            Next

        Next

        '確認用データ書き込み
        StringToByte(&H600, childFrm.version, &H20)
        ' The header spans &H600–&H7FF. Version, model, date and data type take &H20 bytes each
        ' from &H600, the file name &H80 from &H680, and the comment &H100 from &H700. Both verify
        ' routines read back the same offsets and widths.
        StringToByte(&H620, childFrm.model, &H20)
        ' The timestamp is stored in the child form, so a later VerifyPumpData on that form
        ' compares against exactly the string written.
        childFrm.writedate = System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") '現在時刻
        StringToByte(&H640, childFrm.writedate, &H20)
        StringToByte(&H660, DATATYPE_ACCELPUMP, &H20)
        StringToByte(&H680, childFrm.filename, &H80)
        StringToByte(&H700, childFrm.comment, &H100)

        '書き込み実行
        If writedata(My.Resources.title_data_write, {PUMP_BANK}) = False Then
            ' A failed transfer returns False before the completion message.
            Return False
        End If

        '完了を知らせる
        System.Windows.Forms.MessageBox.Show(My.Resources.data_write_complete, _
           My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True

    End Function

    'readTempのデータを文字列に変換
    '上位/下位バイトを入れ替えて読む
    Public Function ByteToString(ByVal startaddress As Integer, ByVal max As Integer) As String
        ' conver has max + 1 elements but only 0..max-1 are filled. For max = &H20 the loop runs i
        ' = 0 to 15, covering bytes 0..31, so the string ends in a NUL that callers strip.
        Dim conver(max) As Byte

        'データを文字列に変換
        For i = 0 To (max - 1) / 2
            'Bin reverse
            If readTemp(startaddress + ((i * 2) + 1)) = &HFF And readTemp(startaddress + ((i * 2) + 0)) = &HFF Then
                ' A word of &HFF &HFF, as in erased memory, becomes two spaces, which callers trim
                ' away.
                conver((i * 2) + 0) = &H20
                conver((i * 2) + 1) = &H20
            Else
                ' Each stored word keeps its characters in swapped order, so the odd byte comes
                ' first: stored &H42 &H41 reads back as "AB".
                conver((i * 2) + 0) = readTemp((startaddress + ((i * 2) + 1)))
                conver((i * 2) + 1) = readTemp((startaddress + ((i * 2) + 0)))
            End If
        Next

        ' Decoded as UTF-8, the same encoding StringToByte uses.
        Return System.Text.Encoding.UTF8.GetString(conver)
    End Function

    '文字列を文字コードに変換してreadTempに反映
    '上位/下位バイトを入れ替えて書く
    Public Sub StringToByte(ByVal startaddress As Integer, ByVal str As String, ByVal max As Integer)
        Dim datacode As Byte() = System.Text.Encoding.UTF8.GetBytes(str)

        Dim datamax As Integer = datacode.Length
        ' The limit counts UTF-8 bytes, not characters, so text longer than max bytes is cut at
        ' exactly max bytes.
        If datamax > max Then
            datamax = max
        End If

        ' For "ABC" (bytes 41 42 43, datamax 3) the loop runs i = 0 and 1 and writes 42 41, then
        ' 00 43, so an odd last byte is paired with a zero. An empty string gives an upper bound
        ' of -0.5 and writes nothing. Bytes past the written length keep whatever readTemp held.
        For i = 0 To (datamax - 1) / 2
            'Bin reverse
            If ((i * 2) + 1) >= datamax Then
                readTemp(startaddress + ((i * 2) + 0)) = 0
            Else
                readTemp((startaddress + ((i * 2) + 0))) = datacode((i * 2) + 1)
            End If
            readTemp((startaddress + ((i * 2) + 1))) = datacode(i * 2)
        Next

    End Sub

    'データ比較共通部分(MAP)
    Public Function VerifyMapDatagrid(ByVal childFrm As TableForm) As Boolean

        'シリアルポート未接続なら再接続
        If ConnectToolStripMenuItem.Checked = False Then
            Connect()
            If ConnectToolStripMenuItem.Checked = False Then
                Return False
            End If
        End If

        '	データチェック用テンポラリ
        Dim RevCompareText As String
        ' Mismatch lines collect in RevCompareText and passed checks in RevCompleteText. Any text
        ' in RevCompareText marks the verify as failed.
        Dim RevCompleteText As String
        Dim compareString As String
        Dim DataValue As Object

        'データ比較用テンポラリ
        Dim tempDecimal1 As Decimal
        Dim tempDecimal2 As Decimal

        '	readTempへCPUに書き込まれたデータを所定の場所から読み込む
        If SPDCOLUM(childFrm.dataType) > 32 Then
            ' Maps wider than 32 rpm columns span two banks, MAP_BANK and MAP_BANK + &H8. The
            ' second bank's data is read FLASHBLOCKSIZE bytes past the first block in readTemp.
            If readdata(My.Resources.title_data_verify, {MAP_BANK(childFrm.dataType), MAP_BANK(childFrm.dataType) + &H8}) = False Then
                Return False
            End If
        Else
            If readdata(My.Resources.title_data_verify, {MAP_BANK(childFrm.dataType)}) = False Then
                Return False
            End If
        End If

        '	マップデータチェック
        RevCompareText = ""
        RevCompleteText = ""

        ' Each block holds 21 throttle rows (0 to 100% in 5% steps) of 32 words. The word index is
        ' iThr * 32 + column, so iThr 2 with iSpd 5 reads bytes 138 and 139.
        For iSpd = 0 To SPDCOLUM(childFrm.dataType) - 1
            For iThr = 0 To 20
                If iSpd < 32 Then
                    DataValue = (readTemp(((iThr * 32) + (iSpd)) * 2 + &H0) * &H100) + readTemp(((iThr * 32) + (iSpd)) * 2 + &H1)
                Else
                    ' Columns 32 and above restart at column 0 of the second block.
                    DataValue = (readTemp(((iThr * 32) + (iSpd - 32)) * 2 + &H0 + FLASHBLOCKSIZE) * &H100) + readTemp(((iThr * 32) + (iSpd - 32)) * 2 + &H1 + FLASHBLOCKSIZE)
                End If

                'マイナス値
                If MAP_SIGNFLAG(childFrm.dataType) Then
                    ' Two's complement: &HFFF6 (65526) becomes -10 before scaling.
                    If DataValue >= &H8000 Then
                        DataValue -= &H10000
                    End If
                End If
                ' Scales the raw count to the grid's units; with a divisor of 10, 125 becomes
                ' 12.5.
                DataValue /= MAP_POINTADJUST(childFrm.dataType)

                '物理的なデータ範囲外
                If DataValue > VALUE_MAX(childFrm.dataType) Or DataValue < VALUE_MIN(childFrm.dataType) Then
                    ' Exit For leaves only the throttle loop, and the check after the inner loop
                    ' stops the rpm loop, so at most one map mismatch is reported.
                    RevCompareText = RevCompareText & vbLf & "Data Value: Th=" & iThr * 5 & "% Rpm=" & _
                                     iSpd * SPDRESOLUTION(childFrm.dataType) & " Read=" & DataValue
                    Exit For
                End If

                ' Grid rows run the other way: row &H14 - iThr puts 100% throttle (iThr 20) in row
                ' 0.
                tempDecimal1 = childFrm.DataGridViewUserControl1(iSpd, &H14 - iThr).Value
                If tempDecimal1 <> DataValue Then
                    RevCompareText = RevCompareText & vbLf & "Map Data: Th=" & iThr * 5 & "% Rpm=" & _
                                     iSpd * SPDRESOLUTION(childFrm.dataType) & " Data=" & tempDecimal1 & " Read=" & DataValue
                    Exit For
                End If
            Next iThr
            If RevCompareText <> "" Then Exit For
        Next iSpd

        If RevCompareText = "" Then RevCompleteText = "Map Data: OK"

        'DWELLフラグがある場合
        If SUBFORM_FLAG(childFrm.dataType) Then

            ' Dwell words start at byte 1344 (&H540), one signed word per rpm column, in tenths.
            ' The reported rpm is 1000 + 500 per column, so column 2 shows 2000.
            For i = 0 To SPDCOLUM(childFrm.dataType) - 1
                '/* プラグ点火時間 */
                tempDecimal1 = (readTemp((i * 2) + 1344) * &H100) + readTemp((i * 2) + 1344 + &H1)

                If tempDecimal1 >= &H8000 Then
                    tempDecimal1 -= &H10000
                End If
                tempDecimal1 /= 10

                '個別データ読込変換
                tempDecimal2 = childFrm.subdata(i)

                If tempDecimal2 <> tempDecimal1 Then
                    RevCompareText &= vbLf & "DWELL Data: Rpm=" & i * &H1F4 + &H3E8 & " Data=" & tempDecimal2 & " Read=" & tempDecimal1
                    Exit For
                End If
            Next i

            ' "Dwell Data: OK" is added only when map and dwell both passed, since RevCompareText
            ' also holds any map error.
            If RevCompareText = "" Then RevCompleteText &= vbLf & "Dwell Data: OK"
        End If

        '	バージョン
        compareString = ByteToString(&H600, &H20).TrimEnd(ControlChars.NullChar, " ")
        ' Only the read text is trimmed, so trailing spaces or NULs in the form's own value make
        ' the fields differ.
        If childFrm.version <> compareString Then
            RevCompareText &= vbLf & "Version: Data=" & childFrm.version & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Version: OK"
        End If

        '	モデル名
        compareString = ByteToString(&H620, &H20).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.model <> compareString Then
            RevCompareText &= vbLf & "Model: Data=" & childFrm.model & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Model: OK"
        End If

        '	書き込み日時
        compareString = ByteToString(&H640, &H20).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.writedate <> compareString Then
            RevCompareText &= vbLf & "Write Date: Data=" & childFrm.writedate & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Write Date: OK"
        End If

        '	データタイプ
        compareString = ByteToString(&H660, &H20).TrimEnd(ControlChars.NullChar, " ")
        ' The expected type comes from DATATYPE_CONST for this dataType, the value a map write is
        ' expected to store.
        If DATATYPE_CONST(childFrm.dataType) <> compareString Then
            RevCompareText = RevCompareText & vbLf & "Data type: Data=" & DATATYPE_CONST(childFrm.dataType) & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Data type: OK"
        End If

        '	ファイル名
        compareString = ByteToString(&H680, &H80).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.filename <> compareString Then
            RevCompareText &= vbLf & "File Name: Data=" & childFrm.filename & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "File Name: OK"
        End If

        '	コメント
        compareString = ByteToString(&H700, &H100).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.comment <> compareString Then
            RevCompareText &= vbLf & "Comment: Data=" & childFrm.comment & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Comment: OK"
        End If

        'データチェック完了
        If RevCompareText <> "" Then
            'メッセージウィンドウで読込内容を表示
            System.Windows.Forms.MessageBox.Show(String.Concat(RevCompleteText, vbLf & vbLf, _
                                                My.Resources.data_verify_error, RevCompareText), My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            '完了を知らせる
            System.Windows.Forms.MessageBox.Show(My.Resources.data_verify_complete, _
               My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Returns True whenever the read succeeded, even after mismatches were shown; False only
        ' means no connection or a failed read.
        Return True
    End Function


    'データ比較共通部分(Pump)
    Public Function VerifyPumpData(ByVal childFrm As pumpForm) As Boolean

        'シリアルポート未接続なら再接続
        If ConnectToolStripMenuItem.Checked = False Then
            Connect()
            If ConnectToolStripMenuItem.Checked = False Then
                Return False
            End If
        End If

        '	readTempへCPUに書き込まれたデータを所定の場所から読み込む
        If readdata(My.Resources.title_data_verify, {PUMP_BANK}) = False Then
            ' The pump data fits in a single bank.
            Return False
        End If

        '	データチェック用テンポラリ
        Dim RevCompareText As String
        Dim RevCompleteText As String
        Dim compareString As String

        '	データチェック

        RevCompareText = ""
        RevCompleteText = ""

        'アクセルポンプスイッチ
        Dim DataNow As Decimal
        DataNow = (readTemp(&H0) * &H100) + readTemp(&H1)

        ' The word must be exactly 1 with the switch on, or 0 with it off; any other combination
        ' is reported.
        If ((DataNow = 1) And childFrm.accelpumpSwitch) Or ((DataNow = 0) And Not (childFrm.accelpumpSwitch)) Then
        Else
            RevCompareText &= vbLf & "Pump Switch Read = " & DataNow
        End If

        'アクセルポンプ間隔
        DataNow = ((readTemp(&H2) * &H100) + readTemp(&H3)) / 1000

        If (DataNow = childFrm.accelpumpBetween) Then
        Else
            RevCompareText &= vbLf & "Pump Switch Read = " & DataNow
        End If

        'マップ1:2データチェック
        For MapNumber As Integer = 0 To 1
            'rpm0:15データチェック
            For Rpm As Integer = 0 To 15
                ' Raw words are compared unscaled against the form's limits for that map, then
                ' against its stored point.
                DataNow = (readTemp((((MapNumber + 1) * &H10) + (Rpm)) * 2 + &H0) * &H100) + readTemp((((MapNumber + 1) * &H10) + (Rpm)) * 2 + &H1)

                '物理的なデータ範囲外
                If CSng(DataNow) > childFrm.y_max(MapNumber) Or CSng(DataNow) < childFrm.y_min(MapNumber) Then
                    RevCompareText &= vbLf & "Data: Map =" & MapNumber & " Rpm=" & Rpm & " Read=" & DataNow
                    Exit For
                End If

                If childFrm.pumpdata(MapNumber, Rpm) <> DataNow Then
                    RevCompareText = RevCompareText & vbLf & "Data: Map =" & MapNumber & " Rpm=" & Rpm & " Data=" & childFrm.pumpdata(MapNumber, Rpm) & " Read=" & DataNow
                    Exit For
                End If
            Next

            ' Stops at the first mismatching point, even across maps.
            If RevCompareText <> "" Then Exit For
        Next

        ' "Data: OK" is recorded only when the switch, the interval and every point passed.
        If RevCompareText = "" Then RevCompleteText = "Data: OK"


        '	バージョン
        compareString = ByteToString(&H600, &H20).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.version <> compareString Then
            RevCompareText &= vbLf & "Version: Data=" & childFrm.version & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Version: OK"
        End If

        '	モデル名
        compareString = ByteToString(&H620, &H20).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.model <> compareString Then
            RevCompareText &= vbLf & "Model: Data=" & childFrm.model & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Model: OK"
        End If

        '	書き込み日時
        compareString = ByteToString(&H640, &H20).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.writedate <> compareString Then
            RevCompareText &= vbLf & "Write Date: Data=" & childFrm.writedate & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Write Date: OK"
        End If

        '	データタイプ
        compareString = ByteToString(&H660, &H20).TrimEnd(ControlChars.NullChar, " ")
        If DATATYPE_ACCELPUMP <> compareString Then
            RevCompareText &= vbLf & "Data type: Data=" & DATATYPE_ACCELPUMP & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Data type: OK"
        End If

        '	ファイル名
        compareString = ByteToString(&H680, &H80).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.filename <> compareString Then
            RevCompareText &= vbLf & "File Name: Data=" & childFrm.filename & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "File Name: OK"
        End If

        '	コメント
        compareString = ByteToString(&H700, &H100).TrimEnd(ControlChars.NullChar, " ")
        If childFrm.comment <> compareString Then
            RevCompareText &= vbLf & "Comment: Data=" & childFrm.comment & " Read=" & compareString
        Else
            RevCompleteText &= vbLf & "Comment: OK"
        End If

        'データチェック完了
        If RevCompareText <> "" Then
            'メッセージウィンドウで読込内容を表示
            System.Windows.Forms.MessageBox.Show(String.Concat(RevCompleteText, vbLf & vbLf, _
                                                My.Resources.data_verify_error, RevCompareText), My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            '完了を知らせる
            System.Windows.Forms.MessageBox.Show(My.Resources.data_verify_complete, _
               My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Follows the same return rule as VerifyMapDatagrid.
        Return True

    End Function


    '内容確認
    Private Sub MapConfirmToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)

        'シリアルポート未接続なら再接続
        If ConnectToolStripMenuItem.Checked = False Then
            ' Reconnects through the menu click handler, so the same path runs as when Connect is
            ' chosen from the menu.
            ConnectToolStripMenuItem_Click(sender, e)
            If ConnectToolStripMenuItem.Checked = False Then
                Exit Sub
            End If
        End If

        '	readTempへCPUに書き込まれたデータを所定の場所から読み込む
        Dim i As Integer

        'データ複数
        Dim banks As Integer()

        '読込準備
        banks = {MAP_BANK(0), 0, PUMP_BANK}
        ' The three banks are read one at a time, and the header strings are extracted inside the
        ' loop right after each read, before the next read fills readTemp.
        If appMode Then
            banks(1) = MAP_BANK(2)
        Else
            banks(1) = MAP_BANK(3)
        End If


        '読込開始
        For i = 0 To 2
            ' If a read fails, entries already stored keep the new text, later ones keep their
            ' previous values, and the dialog is not shown.
            If readdata(My.Resources.title_data_read, {banks(i)}) = False Then
                Exit Sub
            End If
            '		確認バックアップに書き込んでおく
            ' NUL is trimmed from both ends and then trailing whitespace, which also drops spaces
            ' made from &HFF pairs.
            confirm_version(i) = ByteToString(&H600, &H20).Trim(ControlChars.NullChar).TrimEnd()
            confirm_model(i) = ByteToString(&H620, &H20).Trim(ControlChars.NullChar).TrimEnd()

            confirm_writedate(i) = ByteToString(&H640, &H20).Trim(ControlChars.NullChar).TrimEnd()

            confirm_datatypestr(i) = ByteToString(&H660, &H20).Trim(ControlChars.NullChar).TrimEnd()

            confirm_filename(i) = ByteToString(&H680, &H80).Trim(ControlChars.NullChar).TrimEnd()

            confirm_comment(i) = ByteToString(&H700, &H100).Trim(ControlChars.NullChar).TrimEnd()
        Next

        ' The confirm_ arrays are filled before the dialog opens. It is shown modally and disposed
        ' when closed.
        Dim Dialog6F As New Dialog6
        Dialog6F.ShowDialog()
        Dialog6F.Dispose()

    End Sub

    'TPS設定
    Private Sub TPSSettingToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        'シリアルポート未接続なら再接続
        If ConnectToolStripMenuItem.Checked = False Then
            ConnectToolStripMenuItem_Click(sender, e)
            If ConnectToolStripMenuItem.Checked = False Then
                Exit Sub
            End If
        End If

        ' Opens only when a connection exists; the form is modal and disposed after it closes.
        Dim Form6F As New Form6
        Form6F.ShowDialog()
        Form6F.Dispose()
    End Sub

    'リブリミッター設定
    Private Sub RevLimitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        'シリアルポート未接続なら再接続
        If ConnectToolStripMenuItem.Checked = False Then
            ConnectToolStripMenuItem_Click(sender, e)
            If ConnectToolStripMenuItem.Checked = False Then
                Exit Sub
            End If
        End If

        ' As with the TPS form, this opens only when connected and is disposed after closing.
        Dim Form8F As New Form8
        Form8F.ShowDialog()
        Form8F.Dispose()
    End Sub

End Class
