' Writes buffered data to flash blocks over a text command protocol while showing a progress
' dialog that the user can abort. For each entry in banks, the matching slice of readTemp is sent
' as 16-byte "b" records, and each record must be acknowledged with its echoed offset and a
' checksum. A "w" command then names the destination address, which is derived from that bank
' number. Every exchange waits for commBusy to clear, fills wDATA and dLen, calls write_read_comm,
' and then inspects bRet, rLen and rDATA. The first failure shows a message and ends the whole
' write.
Imports System
Imports System.Threading
Imports System.IO.Ports


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False on a timeout, an abort, or any rejected or malformed reply, and True
    ''' otherwise. Each value in banks is a destination bank, while its position in the array
    ''' selects the source slice of readTemp.
    ''' </summary>
    Function writedata(ByVal formtitle As String, ByVal banks() As Integer)
        Dim i As Integer, j As Integer
        Dim k As Integer
        Dim bankNo As Integer, writeBuff As Integer
        Dim charCode As Byte
        Dim dataUnit As Integer
        Dim checkSum, check As Integer
        Dim ret As Boolean = True

        commUse = True

        System.Windows.Forms.Application.UseWaitCursor = True

        ProgDialog.Label2.Text = formtitle & My.Resources.title_data_ing

        ProgDialog.ProgressBar1.Minimum = 0
        ' The bar is counted in bytes across all banks, and it advances by 16 per record.
        ProgDialog.ProgressBar1.Maximum = (FLASHBLOCKSIZE - 1) * banks.Count()
        ProgDialog.ProgressBar1.Value = 0

        Me.AddOwnedForm(ProgDialog)
        ProgDialog.Show()

        bankNo = 0
        ' bankNo counts the position within banks, so that readTemp is read sequentially whatever
        ' destination numbers banks holds.
        For Each writeBuff In banks
            For i = 0 To FLASHBLOCKSIZE - 1 Step 16

                ' Polls up to COMM_TIMEOUT times with 1 ms sleeps, so the wait is about
                ' COMM_TIMEOUT milliseconds before a timeout is reported.
                For j = 0 To COMM_TIMEOUT - 1
                    If commBusy = False Then Exit For
                    System.Threading.Thread.Sleep(1)
                Next
                If commBusy = True Then
                    MessageBox.Show(My.Resources.comm_err_timeout _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    ' This Exit For leaves only the record loop, and the ret check after the
                    ' commit block then leaves the bank loop.
                    Exit For
                End If

                ProgDialog.ProgressBar1.Value = bankNo * FLASHBLOCKSIZE + i
                ProgDialog.Label1.Text = CStr(Int((ProgDialog.ProgressBar1.Value * 100) / ProgDialog.ProgressBar1.Maximum)) & "%"
                ' The loop runs on the UI thread, so Update forces the dialog to repaint before
                ' the abort state is read.
                ProgDialog.Update()

                ' The dialog's abort result is checked once per record, so an abort takes effect
                ' before the next record is sent.
                If ProgDialog.DialogResult = Windows.Forms.DialogResult.Abort Then

                    MessageBox.Show(formtitle & " " & My.Resources.title_data_abort _
                        , My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ret = False
                    Exit For
                End If

                ' Builds "b<socket>:<offset>:"; for example, socket 3 and offset &H30 give
                ' "b03:0030:", because Right keeps the last four hex digits.
                wDATA = "b" & socketNo.ToString("D2") & ":" & Strings.Right("000" & Hex(i), 4) & ":"

                dataUnit = 16
                wDATA = wDATA & Strings.Right("0" & Hex(dataUnit), 2) & ":"

                checkSum = i + dataUnit

                For k = 0 To dataUnit - 1
                    ' The source index combines the bank position with the offset; for example,
                    ' bank position 1, offset 32 and byte 5 read readTemp(FLASHBLOCKSIZE + 37).
                    charCode = (readTemp(i + k + FLASHBLOCKSIZE * bankNo))
                    checkSum = checkSum + charCode
                    wDATA = wDATA & Strings.Right("0" & Hex(charCode), 2)
                Next

                ' The checksum that is compared is the sum of the character codes of the whole
                ' record text, including the "b", the colons and the hex digits.
                checkSum = 0
                For k = 0 To wDATA.Length - 1
                    checkSum = checkSum + Strings.Asc(wDATA(k))
                Next

                dLen = Len(wDATA)

                ' The expected reply is 10 bytes: "B", the four-digit echoed offset, ":", and four
                ' hex checksum digits.
                If write_read_comm(10) = False Then
                    ret = False
                    Exit For
                End If

                If bRet = False Then
                    MessageBox.Show(My.Resources.comm_failure_length _
                        & Constants.vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & Constants.vbLf + Constants.vbLf _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                End If

                ' The codes 69/49 and 69/50 are the characters "E1" and "E2". They are tested
                ' before the length check, so these short error replies get their own messages.
                If rDATA(0) = 69 And rDATA(1) = 49 Then
                    MessageBox.Show(My.Resources.comm_socket_used _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                ElseIf rDATA(0) = 69 And rDATA(1) = 50 Then
                    MessageBox.Show(My.Resources.comm_failure_send _
                        & Constants.vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & Constants.vbLf + Constants.vbLf _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                ElseIf rLen <> 10 Then
                    MessageBox.Show(My.Resources.comm_failure_length _
                        & Constants.vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & Constants.vbLf + Constants.vbLf _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                ElseIf rDATA(0) <> 66 _
                    Or Chr(rDATA(1)) & Chr(rDATA(2)) & Chr(rDATA(3)) & Chr(rDATA(4)) <> Strings.Right("000" & Hex(i), 4) _
                    Or rDATA(5) <> 58 Then
                    MessageBox.Show(My.Resources.comm_failure_format _
                        & Constants.vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & Constants.vbLf + Constants.vbLf _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                ElseIf Not Integer.TryParse(Chr(rDATA(6)) & Chr(rDATA(7)) & Chr(rDATA(8)) & Chr(rDATA(9)), Globalization.NumberStyles.AllowHexSpecifier, Nothing, check) OrElse (checkSum And &HFFFF) <> check Then

                    MessageBox.Show(My.Resources.comm_failure_checksum _
                        & Constants.vbLf & "CHECKSUM:" & CStr(checkSum) _
                        & Constants.vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & Constants.vbLf + Constants.vbLf _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                End If
                If ret = False Then Exit For
            Next

            ' The commit command for a bank is sent only after every one of its records has been
            ' acknowledged.
            If ret = True Then
                For j = 0 To COMM_TIMEOUT - 1
                    If commBusy = False Then Exit For
                    System.Threading.Thread.Sleep(1)
                Next
                If commBusy = True Then
                    MessageBox.Show(My.Resources.comm_err_timeout _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                End If

                ' w<2桁通信番号>:<書き込み位置>
                wDATA = "w" & socketNo.ToString("D2") & ":" & Strings.Right("000" & Hex(FLASHBLOCKSIZE * writeBuff + &H2000), 4)

                dLen = Len(wDATA)
                ' A 6-byte reply is expected, and the echoed address sits in bytes 1 to 4 after
                ' the leading "W" (code 87).
                If write_read_comm(6) = False Then
                    ret = False
                    Exit For
                ElseIf bRet = False Or rLen <> 6 Then
                    MessageBox.Show(My.Resources.comm_failure_length _
                        & Constants.vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & Constants.vbLf + Constants.vbLf _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                ElseIf rDATA(0) = 69 And rDATA(1) = 49 Then
                    MessageBox.Show(My.Resources.comm_socket_used,
                        My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                ElseIf rDATA(0) = 69 And rDATA(1) = 50 Then
                    MessageBox.Show(My.Resources.comm_failure_send,
                        My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                ElseIf rDATA(0) = 87 And Chr(rDATA(1)) & Chr(rDATA(2)) & Chr(rDATA(3)) & Chr(rDATA(4)) = Strings.Right("000" & Hex(&H2400), 4) Then
                    MessageBox.Show(My.Resources.information_powerdown, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf rDATA(0) <> 87 _
                    Or Chr(rDATA(1)) & Chr(rDATA(2)) & Chr(rDATA(3)) & Chr(rDATA(4)) <> Strings.Right("000" & Hex(FLASHBLOCKSIZE * writeBuff + &H2000), 4) Then
                    MessageBox.Show(My.Resources.comm_failure_format _
                        & Constants.vbLf & "DATA:" & System.Text.Encoding.GetEncoding(932).GetString(rDATA) & Constants.vbLf + Constants.vbLf _
                        , My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ret = False
                    Exit For
                End If
            End If

            If ret = False Then Exit For
            bankNo = bankNo + 1
        Next

        ' Every exit from the loops falls through to here, so the dialog, commUse and the wait
        ' cursor are reset on both success and failure.
        ProgDialog.Close()

        commUse = False

        System.Windows.Forms.Application.UseWaitCursor = False

        Return ret

    End Function

End Class
