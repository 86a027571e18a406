' Talks to an ECU over a serial handle with short ASCII commands and keeps the form's live
' readings current. writeword sends an "i" command naming the target address, then two "b" blocks
' of 16 bytes taken from readTemp, then a "w" command; writeMode sends an "m" command and parses
' the two mode values in the reply. Each exchange here goes through write_read_comm, which holds
' commBusy while it writes wDATA and fills the shared rDATA, rLen and bRet. Writers set commUse so
' Timer1_Tick stops polling status, and their wait loops first let any running exchange finish;
' commFail or the normal exit clears commUse again.
Imports System.IO.Ports
Imports System.Threading.Thread
Imports System.Runtime.InteropServices.Marshal

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upper clamp for both the polled rpm and the rev limit read in Timer1_Tick.
    ''' </summary>
    Public Const RPM_MAX As Integer = 16000

    Dim panelform As Form3
    ''' <summary>
    ''' Position and size that LayoutResetToolStripMenuItem_Click restores onto panelform.
    ''' </summary>
    Public panelform_x, panelform_y, panelform_w, panelform_h As Integer
    Public nowstatus As Integer
    Public revlimit As Integer
    Public nowrpm As Integer
    Public nowtps As Integer
    Public nowtemp As Integer
    Public nowfueladd As Integer
    Public nowfuelfull As Integer
    Public nowigniter As Integer
    Public nowEcuInjecterOn As Integer
    Public nowECUigniter As Integer
    Public nowAccelPump As Integer
    Public nowRate As Integer

    ''' <summary>
    ''' Serial handle passed to PurgeComm, WriteFile, ClearCommError and ReadFile in
    ''' write_read_comm.
    ''' </summary>
    Public hComm As Integer '通信ハンドル
    Public wLen As Integer
    Public errno As Integer
    ''' <summary>
    ''' Filled by ClearCommError; its cbInQue count tells write_read_comm whether any reply bytes
    ''' have arrived.
    ''' </summary>
    Dim stCOMSTAT As COMSTAT
    ''' <summary>
    ''' True while connected and not blocked by a writer, and set False again when a status read
    ''' fails.
    ''' </summary>
    Public commOK As Boolean

    Friend WithEvents CelsiusToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FahrenheitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

#Region "ECUと通信する"
    ''' <summary>
    ''' Returns True only when the announce, both blocks and the final write step all get
    ''' well-formed replies. The progress bar runs 0 to 1, so it shows 0% and 50% before each block
    ''' and 100% after a block is confirmed.
    ''' </summary>
    Public Function writeword(ByVal formtitle As String, ByVal offset As Integer)
        Dim i As Integer
        Dim block As Integer
        Dim blocknum As Integer = 16
        Dim j As Byte
        Dim temp, check As Integer
        Dim ret As Boolean = True

        ' commUse is raised before waiting so the polling timer starts no new status read while
        ' this write waits for the line.
        Application.UseWaitCursor = True
        ProgDialog.Label2.Text = formtitle & My.Resources.title_data_ing
        ProgDialog.ProgressBar1.Minimum = 0
        ProgDialog.ProgressBar1.Maximum = 1
        Me.AddOwnedForm(ProgDialog)
        ProgDialog.Show()

        commUse = True
        i = 0
        ' Waits up to COMM_TIMEOUT sleeps of 1 ms for a status read already in progress to release
        ' the line.
        Do While commBusy And i < COMM_TIMEOUT
            i += 1
            Sleep(1)
        Loop
        If commBusy Then
            MessageBox.Show(My.Resources.comm_err_timeout, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return commFail()
        End If
        If ProgDialog.DialogResult = Windows.Forms.DialogResult.Abort Then
            MessageBox.Show(formtitle & " " & My.Resources.title_data_abort, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return commFail()
        End If
        ' Strings.Right("000" & Hex(n), 4) pads to four uppercase hex digits, keeping only the low
        ' four. For socketNo 3 and offset &H10 the command is "i03:2010:".
        wDATA = "i" & socketNo.ToString("D2") & ":" & Strings.Right("000" + Hex(offset + &H2000), 4) + ":"
        dLen = Len(wDATA)
        If write_read_comm(6) = False Then
            Return commFail()
        End If
        ' The announce reply must be exactly 6 bytes.
        If bRet = False Or rLen <> 6 Then
            MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return commFail()
        End If
        ' E1 is reported as the socket already in use and E2 as a send failure, before the format
        ' is checked.
        If rDATA(0) = &H45 And rDATA(1) = &H31 Then
            MessageBox.Show(My.Resources.comm_socket_used, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return commFail()
        ElseIf rDATA(0) = &H45 And rDATA(1) = &H32 Then
            MessageBox.Show(My.Resources.comm_failure_send, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return commFail()
        End If
        ' A good reply is "I" followed by the same four address digits that were sent, e.g.
        ' "I2010" for offset &H10.
        If rDATA(0) <> &H49 Or Chr(rDATA(1)) & Chr(rDATA(2)) & Chr(rDATA(3)) & Chr(rDATA(4)) <> Strings.Right("000" + Hex(offset + &H2000), 4) Then
            MessageBox.Show(My.Resources.comm_failure_format & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return commFail()
        End If

        ' Two blocks of 16 bytes cover 32 bytes, read from readTemp positions 0 to 31.
        For block = 0 To 1
            i = 0
            Do While commBusy And i < COMM_TIMEOUT
                i += 1
                Sleep(1)
            Loop
            If commBusy Then
                MessageBox.Show(My.Resources.comm_err_timeout, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return commFail()
            End If
            ProgDialog.ProgressBar1.Value = block
            ProgDialog.Label1.Text = CStr(block * 50) & "%"
            ProgDialog.Update()
            If ProgDialog.DialogResult = Windows.Forms.DialogResult.Abort Then
                MessageBox.Show(formtitle & " " & My.Resources.title_data_abort, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return commFail()
            End If
            blocknum = 16
            ' Block addresses omit the &H2000 used by the "i" and "w" commands. For offset &H10
            ' and block 1 the address is 1*16 + &H10 = &H20, so the command begins "b03:0020:10:"
            ' and is followed by 32 hex digits.
            wDATA = "b" & socketNo.ToString("D2") & ":" & Strings.Right("000" + Hex(block * blocknum + offset), 4) + ":"
            wDATA &= Strings.Right("0" & Hex(blocknum), 2) & ":"
            temp = block * blocknum + blocknum
            For i = 0 To blocknum - 1
                j = readTemp(block * blocknum + i)
                temp += j
                wDATA &= Strings.Right("0" & Hex(j), 2)
            Next
            ' The checksum compared below is the sum of the ASCII codes of the whole outgoing
            ' block command, masked to 16 bits when checked.
            temp = 0
            For i = 0 To wDATA.Length - 1
                temp += Asc(wDATA(i))
            Next
            dLen = Len(wDATA)
            ' A block reply is 10 bytes: "B", four address digits, ":" and a four-digit hex
            ' checksum.
            If write_read_comm(10) = False Then
                ret = False
                Exit For
            End If
            If bRet = False Then
                MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ret = False
                Exit For
            End If
            If rDATA(0) = &H45 And rDATA(1) = &H31 Then
                MessageBox.Show(My.Resources.comm_socket_used, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ret = False
                Exit For
            End If
            If rDATA(0) = &H45 And rDATA(1) = &H32 Then
                MessageBox.Show(My.Resources.comm_failure_send & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ret = False
                Exit For
            End If
            If rLen <> &HA Then
                MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ret = False
                Exit For
            End If
            If rDATA(0) <> &H42 Or Chr(rDATA(1)) & Chr(rDATA(2)) & Chr(rDATA(3)) & Chr(rDATA(4)) <> Strings.Right("000" + Hex(block * blocknum + offset), 4) _
                Or rDATA(5) <> &H3A Then
                MessageBox.Show(My.Resources.comm_failure_format & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ret = False
                Exit For
            End If
            ' The last four reply bytes are parsed as hex; a non-hex character fails TryParse and
            ' counts as a checksum mismatch. For example a character sum of 3000 must come back as
            ' "0BB8".
            If Not Integer.TryParse(Chr(rDATA(6)) & Chr(rDATA(7)) & Chr(rDATA(8)) & Chr(rDATA(9)), Globalization.NumberStyles.AllowHexSpecifier, Nothing, check) OrElse (temp And &HFFFF) <> check Then
                MessageBox.Show(My.Resources.comm_failure_checksum & vbLf & "CHECKSUM:" & temp & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ret = False
                Exit For
            End If

            If ret = True Then
                ProgDialog.ProgressBar1.Value = 1
                ProgDialog.Label1.Text = "100%"
            Else
                Exit For
            End If
        Next

        ' The "w" step is sent only after every block was accepted, and its reply is a 2-byte code
        ' starting with "W".
        If ret = True Then
            i = 0
            Do While commBusy And i < COMM_TIMEOUT
                i += 1
                Sleep(1)
            Loop
            If commBusy Then
                MessageBox.Show(My.Resources.comm_err_timeout, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ret = False
            Else
                wDATA = "w" & socketNo.ToString("D2") & ":" & Strings.Right("000" + Hex(offset + &H2000), 4)
                dLen = Len(wDATA)
                If write_read_comm(2) = False Then
                    ret = False
                Else
                    If bRet = False Or rLen <> 2 Then
                        MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ret = False
                    ElseIf rDATA(0) = &H45 And rDATA(1) = &H31 Then
                        MessageBox.Show(My.Resources.comm_socket_used, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ret = False
                    ElseIf rDATA(0) = &H45 And rDATA(1) = &H32 Then
                        MessageBox.Show(My.Resources.comm_failure_send, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ret = False
                    ElseIf rDATA(0) <> &H57 Then
                        MessageBox.Show(My.Resources.comm_failure_format & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ret = False
                    End If
                End If
            End If
        End If
        ' Normal exit does the same cleanup as commFail, whatever ret holds.
        ProgDialog.Close()
        commUse = False
        Application.UseWaitCursor = False
        Return ret
    End Function

    ''' <summary>
    ''' Returns True after the ECU echoes "M", four hex digits, "," and four more hex digits. For
    ''' example "M0001,0002" sets nowMode to 1 and EEPROMMode to 2.
    ''' </summary>
    Public Function writeMode(ByVal mode As Integer)
        Dim i As Integer
        Dim ret As Boolean = True

        Application.UseWaitCursor = True
        commUse = True
        i = 0
        Do While commBusy And i < COMM_TIMEOUT
            i += 1
            Sleep(1)
        Loop
        If commBusy Then
            MessageBox.Show(My.Resources.comm_err_timeout, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return commFail()
        End If
        ' Mode is sent as four hex digits, e.g. mode 5 gives "m03:0005" for socket 3.
        wDATA = "m" & socketNo.ToString("D2") & ":" & Strings.Right("000" + Hex(mode), 4)
        dLen = Len(wDATA)
        If write_read_comm(10) = False Then
            Return commFail()
        Else
            ' A failed read ends quietly here, with no message box.
            If bRet = False Then
                Return commFail()
            ElseIf rDATA(0) = &H45 And rDATA(1) = &H31 Then
                MessageBox.Show(My.Resources.comm_socket_used, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return commFail()
            ElseIf rDATA(0) = &H45 And rDATA(1) = &H32 Then
                MessageBox.Show(My.Resources.comm_failure_send, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return commFail()
            ElseIf rLen <> &HA Then
                MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return commFail()
            ElseIf rDATA(0) <> &H4D Or rDATA(5) <> &H2C Then
                MessageBox.Show(My.Resources.comm_failure_format & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return commFail()
            Else
                nowMode = 0
                For i = 1 To 4
                    ' Accepts 0-9, A-F and a-f one character at a time; any other byte aborts with
                    ' the column number of the bad character.
                    If (rDATA(i) >= &H30 And rDATA(i) <= &H39) Or (rDATA(i) >= &H41 And rDATA(i) <= &H46) Or (rDATA(i) >= &H61 And rDATA(i) <= &H66) Then
                        nowMode = nowMode * 16 + Convert.ToInt32(Chr(rDATA(i)), 16)
                    Else
                        MessageBox.Show(My.Resources.comm_failure_char & vbLf & "Colum:" & i & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return commFail()
                    End If
                Next
                EEPROMMode = 0
                For i = 6 To 9
                    If (rDATA(i) >= &H30 And rDATA(i) <= &H39) Or (rDATA(i) >= &H41 And rDATA(i) <= &H46) Or (rDATA(i) >= &H61 And rDATA(i) <= &H66) Then
                        EEPROMMode = EEPROMMode * 16 + Convert.ToInt32(Chr(rDATA(i)), 16)
                    Else
                        MessageBox.Show(My.Resources.comm_failure_char & vbLf & "Colum:" & i & vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return commFail()
                    End If
                Next
            End If
        End If
        commUse = False
        Application.UseWaitCursor = False
        Return True
    End Function

    ' Ends a write that failed before its last step as that step ends it: the progress dialog
    ' closes, polling resumes and the wait cursor goes.
    Private Function commFail() As Boolean
        ProgDialog.Close()
        commUse = False
        Application.UseWaitCursor = False
        Return False
    End Function

    ''' <summary>
    ''' Sends wDATA (dLen characters) and reads up to receivelen bytes into rDATA, leaving the count
    ''' in rLen for the caller to check. commBusy stays True for the whole exchange so Timer1_Tick
    ''' will not poll in between. Returns False only when the user cancels or reconnecting fails.
    ''' </summary>
    Function write_read_comm(ByVal receivelen As Integer)
        commBusy = True
        ' Clears both driver buffers so leftover bytes from an earlier exchange are not read as
        ' this reply.
        bRet = PurgeComm(hComm, PURGE_TXABORT Or PURGE_RXABORT Or PURGE_TXCLEAR Or PURGE_RXCLEAR) 'バッファクリア
        ' Up to 11 attempts; an attempt is repeated only after the user chose Retry and the
        ' reconnect succeeded.
        For retry = 0 To 10
            rLen = 0
            bRet = WriteFile(hComm, wDATA, dLen, wLen, IntPtr.Zero) 'ECUに書き込み
            ' An empty counted loop that only spends time between the write and the first queue
            ' check.
            For j = 0 To COMM_TIMEOUT
            Next
            ' Polls the input queue up to 600001 times and stops at the first byte seen.
            For i = 0 To 600000
                bRet = ClearCommError(hComm, errno, stCOMSTAT)
                rLen = stCOMSTAT.cbInQue
                If rLen <> 0 Then Exit For
            Next
            If rLen <> 0 Then
                ' Zeroes the start of rDATA so bytes left from a longer previous reply cannot pass
                ' the format checks.
                Array.Clear(rDATA, 0, COMM_TIMEOUT)
                bRet = ReadFile(hComm, rDATA, receivelen, rLen, IntPtr.Zero) '受信
                Exit For
            Else
                ' No byte arrived at all, so the port is dropped before asking the user whether to
                ' resync.
                Disconnect()
                Dim res As DialogResult = MessageBox.Show(My.Resources.comm_err, My.Resources.messagebox_error, MessageBoxButtons.RetryCancel)
                If res = Windows.Forms.DialogResult.Retry Then
                    'リトライボタンがクリックされたとき
                    'ECUと再度同期する
                    Dim f4 As New Form4
                    f4.ShowDialog()
                    f4.Dispose()

                    ' Form4 leaves the Connect item checked only when it re-established the link.
                    If ConnectToolStripMenuItem.Checked = False Then
                        'キャンセルボタンがクリックされたとき、またはエラーが発生したとき
                        commBusy = False
                        Return False
                    End If
                Else
                    commBusy = False
                    Return False
                End If
            End If 'resend
        Next
        commBusy = False
        Return True
    End Function
#End Region

    Private Sub LayoutResetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        adjform_init()
        If panelform Is Nothing = False Then
            panelform.Location = New Point(panelform_x, panelform_y)
            panelform.Size = New Size(panelform_w, panelform_h)
        End If
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer

        ' Status is polled only while connected and while no write has claimed the line through
        ' commUse.
        If ConnectToolStripMenuItem.Checked = True And commUse = False Then
            commOK = True
            ' commBusy means an exchange is still running, so this tick reads nothing and keeps
            ' the previous values.
            If commBusy = False Then
                'ECUと現在の通信速度で接続されていることを確認する
                If readstatus() = False Then
                    commOK = False
                    Exit Sub
                End If
                ' status_split holds hex fields filled by readstatus; each value is parsed and
                ' clamped to its range.
                nowstatus = Convert.ToInt32(status_split(0), 16)
                nowrpm = Convert.ToInt32(status_split(1), 16)
                If nowrpm < 0 Then nowrpm = 0
                If nowrpm > RPM_MAX Then nowrpm = RPM_MAX
                nowtps = Convert.ToInt32(status_split(2), 16)
                If nowtps < 0 Then nowtps = 0
                If nowtps > 1000 Then nowtps = 1000

                i = Convert.ToInt32(status_split(5), 16) '水温計
                If i < 10 Then i = 10
                If i > 3799 Then i = 3799
                ' A zero reading seeds the filter with the first sample, then each tick moves the
                ' value 10% of the way toward the new one. For example 1000 with a new reading of
                ' 2000 becomes 1100.
                If Me.nowtemp = 0 Then Me.nowtemp = i
                Me.nowtemp += (i - Me.nowtemp) * 0.1
                If Me.nowtemp < 10 Then Me.nowtemp = 10
                If Me.nowtemp > 3799 Then Me.nowtemp = 3799

                i = Convert.ToInt32(status_split(6), 16) '燃焼率
                If i < 0 Then i = 0
                If i > 1000 Then i = 1000
                nowRate = i
                revlimit = Convert.ToInt32(status_split(7), 16)
                If revlimit < 0 Then revlimit = 0
                If revlimit > RPM_MAX Then revlimit = RPM_MAX
                Me.nowfueladd = Convert.ToInt32(status_split(8), 16)
                If Me.nowfueladd < 0 Then Me.nowfueladd = 0
                ' Values above 32768 are taken as 16-bit two's complement, so &HFFFF becomes -1.
                If Me.nowfueladd > 32768 Then Me.nowfueladd -= 65536
                Me.nowfuelfull = Convert.ToInt32(status_split(9), 16)
                If Me.nowfuelfull < 0 Then Me.nowfuelfull = 0
                If Me.nowfuelfull > 65535 Then Me.nowfuelfull = 65535
                Me.nowigniter = Convert.ToInt32(status_split(10), 16)
                If Me.nowigniter < 0 Then Me.nowigniter = 0
                ' Same 16-bit sign conversion as nowfueladd.
                If Me.nowigniter > 32768 Then Me.nowigniter -= 65536
                Me.nowEcuInjecterOn = Convert.ToInt32(status_split(11), 16)
                If Me.nowEcuInjecterOn < 0 Then Me.nowEcuInjecterOn = 0
                If Me.nowEcuInjecterOn > 65535 Then Me.nowEcuInjecterOn = 65535
                Me.nowECUigniter = Convert.ToInt32(status_split(12), 16)
                If Me.nowECUigniter < 0 Then Me.nowECUigniter = 0
                If Me.nowECUigniter > 900 Then Me.nowECUigniter = 900
                Me.nowAccelPump = Convert.ToInt32(status_split(13), 16)
                If Me.nowAccelPump < 0 Then Me.nowAccelPump = 0
                If Me.nowAccelPump > 65535 Then Me.nowAccelPump = 65535
            End If
        Else
            commOK = False
        End If
    End Sub

    ''' <summary>
    ''' Connects first when needed and opens Form10 only if the Connect item ends up checked.
    ''' </summary>
    Private Sub TestToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ConnectToolStripMenuItem.Checked = False Then
            ConnectToolStripMenuItem_Click(sender, e)
            If ConnectToolStripMenuItem.Checked = False Then
                Exit Sub
            End If
        End If

        Dim f10 As New Form10
        f10.ShowDialog()
        f10.Dispose()
    End Sub

    Private Sub ReplacerSettingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ConnectToolStripMenuItem.Checked = False Then
            ConnectToolStripMenuItem_Click(sender, e)
            If ConnectToolStripMenuItem.Checked = False Then
                Exit Sub
            End If
        End If

        ' Form15 opens only when the hasReplacer setting is on; otherwise an error is shown.
        If My.Settings.hasReplacer = True Then
            Dim f15 As New Form15
            f15.ShowDialog()
            f15.Dispose()
        Else
            MessageBox.Show(My.Resources.noReplacer_message, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub IgnitionModeSettingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ConnectToolStripMenuItem.Checked = False Then
            ' This entry connects through Connect_noModeCheck rather than the usual connect
            ' handler.
            Connect_noModeCheck()
            If ConnectToolStripMenuItem.Checked = False Then
                Exit Sub
            End If
        End If
        IgnitionModeSetting()
    End Sub
    Private Sub IgnitionModeSetting()
        Dim f17 As New Form17
        f17.ShowDialog()
        f17.Dispose()
    End Sub

    Private Sub CelsiusToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' unitTemperature False means Celsius and True means Fahrenheit; the choice is saved
        ' before the menu checks are updated.
        My.Settings.unitTemperature = False
        My.Settings.Save()
        tempmode()
    End Sub

    Private Sub FahrenheitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        My.Settings.unitTemperature = True
        My.Settings.Save()
        tempmode()
    End Sub
    ''' <summary>
    ''' Keeps exactly one of the two unit items checked, matching the saved setting.
    ''' </summary>
    Private Sub tempmode()
        If My.Settings.unitTemperature = True Then
            CelsiusToolStripMenuItem.Checked = False
            FahrenheitToolStripMenuItem.Checked = True
        Else
            CelsiusToolStripMenuItem.Checked = True
            FahrenheitToolStripMenuItem.Checked = False
        End If
    End Sub

    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

End Class
