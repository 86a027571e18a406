' Reads data from a device through a request and reply text protocol, and reports most failures in
' a message box. Each request puts a command in wDATA and its length in dLen, then calls
' write_read_comm with the expected reply size. After that it checks bRet, the E1/E2 error
' prefixes, rLen and the leading reply character, and only then parses rDATA. readdata and
' readword wait for commBusy to clear, show ProgDialog, and fetch 32-byte blocks of hex text into
' readTemp under a 16-bit checksum. readstatus splits a status reply into status_split, and
' readmode decodes two hex words into nowMode and EEPROMMode; every method returns True on success
' and False otherwise.
Imports System.Threading
Imports System.Text

Partial Public Class Form1
    Inherits Form

#Region "Module level declarations"
    ''' <summary>
    ''' Set by readmode from reply characters 1 to 4 as a hex number; if a later character is not
    ''' hex, it keeps the partly built value.
    ''' </summary>
    Public nowMode As Integer
    ''' <summary>
    ''' Set by readmode from reply characters 6 to 9, and partly built on failure in the same way as
    ''' nowMode.
    ''' </summary>
    Public EEPROMMode As Integer
    ''' <summary>
    ''' Outgoing command text; each method here sets dLen to its length right after building it and
    ''' before calling write_read_comm.
    ''' </summary>
    Public wDATA As String
    ''' <summary>
    ''' Reply bytes, read after write_read_comm returns; every check indexes it by fixed positions,
    ''' so rLen must match before content is trusted.
    ''' </summary>
    Public rDATA() As Byte
    Public dLen As Integer
    ''' <summary>
    ''' Compared against the fixed size each command expects: 74 for r, 71 for s and 10 for m.
    ''' </summary>
    Public rLen As Integer
    Public bRet As Boolean
    ''' <summary>
    ''' Number of 1 ms sleeps spent waiting for commBusy to clear, so a timeout is reported only
    ''' after at least about 100 ms.
    ''' </summary>
    Private Const COMM_TIMEOUT As Integer = 100
    ''' <summary>
    ''' Written as two decimal digits after the command letter, so 3 gives "r03:", "s03" or "m03".
    ''' </summary>
    Public socketNo As Integer
    ''' <summary>
    ''' Filled by readstatus with the status reply split on ':', ',', backspace and line feed.
    ''' </summary>
    Public status_split() As String
    '　通信中フラグ
    Public commBusy As Boolean
    ''' <summary>
    ''' True for the whole of readdata and readword, and cleared when either returns, whether it
    ''' succeeds or fails.
    ''' </summary>
    Public commUse As Boolean
#End Region

#Region "READ"
    ''' <summary>
    ''' Reads every 32-byte block of each listed bank in the order given, and returns False at the
    ''' first abort, timeout or bad reply. i keeps counting across banks, so all blocks are packed
    ''' one after another in readTemp.
    ''' </summary>
    Public Function readdata(ByVal formtitle As String, ByVal ParamArray banks() As Integer)
        Dim i, n As Integer
        Dim j As Integer
        Dim tmp1, tmp2 As Byte
        Dim sum, check As Integer
        Dim return_value As Boolean = True

        commUse = True
        Application.UseWaitCursor = True
        ProgDialog.Label2.Text = formtitle & My.Resources.title_data_ing
        ProgDialog.ProgressBar1.Minimum = 0
        ProgDialog.ProgressBar1.Maximum = (FLASHBLOCKSIZE - 1) * banks.Count
        i = 0
        ProgDialog.ProgressBar1.Value = 0
        ' AddOwnedForm keeps the dialog above this form; Show is modeless, so this loop keeps
        ' running and polls the dialog's DialogResult itself.
        AddOwnedForm(ProgDialog)
        ProgDialog.Show()
        For Each selectedBank As Integer In banks
            'それぞれのバンクをリード
            'ASCIIモードは1バイトリードのみなため32Byteループします。
            'まず、ERR0 or ERR1 が返ってきているかの確認。
            'ステータスコード応答は5Byte、データ部応答は74Byte固定なので
            'それを確認して…と。
            '
            'サムの計算は…0～69Byteをカウントだな。(この場合)
            '
            'データ部[70]～[73]がサムなので、

            For n = 0 To (FLASHBLOCKSIZE - 1) Step 32
                ProgDialog.ProgressBar1.Value = i
                ProgDialog.Label1.Text = Int(ProgDialog.ProgressBar1.Value * 100 / ProgDialog.ProgressBar1.Maximum) & "%"
                ' The loop runs on the UI thread, so Update forces the new bar and percentage to
                ' repaint before the blocking request.
                ProgDialog.Update()
                ' Abort is only seen between blocks, so it takes effect before the next request
                ' and never interrupts one in progress.
                If ProgDialog.DialogResult = Windows.Forms.DialogResult.Abort Then
                    MessageBox.Show(formtitle & " " & My.Resources.title_data_abort, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)

                    return_value = False
                    Exit For
                End If

                j = 0
                ' Waits for another exchange to finish, up to COMM_TIMEOUT sleeps, before sending.
                While commBusy And j < COMM_TIMEOUT
                    j = j + 1
                    Thread.Sleep(1)
                End While

                If commBusy Then
                    MessageBox.Show(My.Resources.comm_err_timeout, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    return_value = False
                    Exit For
                End If

                '送信文字列を作る
                wDATA = "r" & socketNo.ToString("D2") & ":" & Microsoft.VisualBasic.Right("000" & Hex((n) + 8192 + (FLASHBLOCKSIZE * selectedBank)), 4)
                dLen = Len(wDATA)

                '送受信
                If write_read_comm(74) = False Then
                    return_value = False
                    Exit For
                End If

                '結果格納クラスの作成
                If bRet = False Then
                    MessageBox.Show(My.Resources.comm_failure & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    return_value = False
                    Exit For
                End If

                ' An E1 or E2 prefix is an error reply rather than data; each gets its own message
                ' before the length is checked.
                If ((rDATA(0) = Asc("E")) And (rDATA(1) = Asc("1"))) Then
                    MessageBox.Show(My.Resources.comm_socket_used, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    return_value = False
                    Exit For
                ElseIf ((rDATA(0) = Asc("E")) And (rDATA(1) = Asc("2"))) Then
                    MessageBox.Show(My.Resources.comm_failure_send, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    return_value = False
                    Exit For
                End If

                '文字列長の確認
                If rLen <> 74 Then
                    MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    return_value = False
                    Exit For
                End If

                'プロトコル確認
                If Not (rDATA(0) = Asc("R")) Or Not Chr(rDATA(1)) & Chr(rDATA(2)) & Chr(rDATA(3)) & Chr(rDATA(4)) = Microsoft.VisualBasic.Right("000" & Hex((n) + 8192 + (FLASHBLOCKSIZE * selectedBank)), 4) Or Not rDATA(5) = Asc(":") Then
                    MessageBox.Show(My.Resources.comm_failure_format & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    return_value = False
                    Exit For
                End If

                'データ部でチェックサム求める。
                sum = 0
                ' Sums bytes 0 to 69, covering the header and the data text; at most 70 × 255 =
                ' 17850, so the 16-bit mask below never changes the sum.
                For c As Integer = 0 To 69
                    sum = sum + rDATA(c)
                Next
                ' Fails if the four characters at 70 to 73 are not hex, or if their value differs
                ' from the sum.
                If Not Integer.TryParse(Chr(rDATA(70)) & Chr(rDATA(71)) & Chr(rDATA(72)) & Chr(rDATA(73)), Globalization.NumberStyles.AllowHexSpecifier, Nothing, check) OrElse (sum And 65535) <> check Then
                    'チェックサムのチェックして
                    MessageBox.Show(My.Resources.comm_failure_checksum & "CHECKSUM:" & sum & vbLf & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    return_value = False
                    Exit For
                Else
                    'チェックサムあっていたら処理
                    '（さらにデータ部のデータの値が0～F以外があってもエラー）
                    For c As Integer = 0 To (4 * 8 - 1)
                        tmp1 = rDATA(c * 2 + 6)
                        tmp2 = rDATA(c * 2 + 7)

                        If ((tmp2 >= Asc("0") And tmp2 <= Asc("9")) Or (tmp2 >= Asc("A") And tmp2 <= Asc("F")) Or (tmp2 >= Asc("a") And tmp2 <= Asc("f"))) And _
                            ((tmp1 >= Asc("0") And tmp1 <= Asc("9")) Or (tmp1 >= Asc("A") And tmp1 <= Asc("F")) Or (tmp1 >= Asc("a") And tmp1 <= Asc("f"))) Then
                            ' Block k of the whole run lands in readTemp(32k) to readTemp(32k+31).
                            readTemp(i + c) = Convert.ToInt32(Chr(tmp1) & Chr(tmp2), 16)
                        Else
                            MessageBox.Show(My.Resources.comm_failure_char & vbLf & "Colum:" & c & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            return_value = False
                            Exit For
                        End If
                        If return_value = False Then Exit For
                    Next
                    ' Exit For leaves only the innermost loop, so these return_value tests climb
                    ' out of the block loop and then the bank loop.
                    If return_value = False Then Exit For
                End If

                ' Advances the readTemp offset and the progress value by one block.
                i = i + 32
            Next
            If return_value = False Then Exit For
        Next
        ' Every failure leaves the loops by Exit For rather than Return, so the dialog is closed
        ' and the cursor and commUse are reset on every path.
        ProgDialog.Close()

        Application.UseWaitCursor = False
        commUse = False
        Return return_value
    End Function

    ''' <summary>
    ''' Reads one 32-byte block at address 8192 + offset into readTemp(0) to readTemp(31), with the
    ''' same checks as readdata. The For n = 0 To 0 loop runs once, and its Exit For statements
    ''' reach the shared cleanup.
    ''' </summary>
    Public Function readword(ByVal formtitle As String, ByVal offset As Integer)
        Dim i, n As Integer
        Dim tmp1, tmp2 As Byte
        Dim sum, check As Integer
        Dim return_value As Boolean = True

        commUse = True
        Application.UseWaitCursor = True
        ProgDialog.Label2.Text = formtitle & My.Resources.title_data_ing
        ProgDialog.ProgressBar1.Minimum = 0
        ProgDialog.ProgressBar1.Maximum = 1
        AddOwnedForm(ProgDialog)
        ProgDialog.Show()
        For n = 0 To 0
            '（格納及びチェックサム確認）
            ProgDialog.ProgressBar1.Value = 0
            ProgDialog.Label1.Text = "0%"
            ProgDialog.Update()
            If ProgDialog.DialogResult = Windows.Forms.DialogResult.Abort Then
                MessageBox.Show(formtitle & " " & My.Resources.title_data_abort, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
                return_value = False
                Exit For
            End If
            Dim j As Integer = 0
            While commBusy And j < COMM_TIMEOUT
                j = j + 1
                Thread.Sleep(1)
            End While
            If commBusy Then
                MessageBox.Show(My.Resources.comm_err_timeout, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                return_value = False
                Exit For
            End If


            '送信文字列を作る
            wDATA = "r" & socketNo.ToString("D2") & ":" & Microsoft.VisualBasic.Right("000" & Hex((n) + 8192 + (offset)), 4)
            dLen = Len(wDATA)

            '送受信
            If write_read_comm(74) = False Then
                return_value = False
                Exit For
            End If


            '結果格納クラスの作成
            If bRet = False Then
                MessageBox.Show(My.Resources.comm_failure & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                return_value = False
                Exit For
            End If


            If (rDATA(0) = Asc("E")) And (rDATA(1) = Asc("1")) Then
                MessageBox.Show(My.Resources.comm_socket_used, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                return_value = False
                Exit For
            ElseIf (rDATA(0) = Asc("E")) And (rDATA(1) = Asc("2")) Then
                MessageBox.Show(My.Resources.comm_failure_send, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                return_value = False
                Exit For
            End If

            '文字列長の確認
            If rLen <> 74 Then
                MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                return_value = False
                Exit For
            End If

            'プロトコル確認
            If Not (rDATA(0) = Asc("R")) Or Not Chr(rDATA(1)) & Chr(rDATA(2)) & Chr(rDATA(3)) & Chr(rDATA(4)) = Microsoft.VisualBasic.Right("000" & Hex((n) + 8192 + (offset)), 4) Or Not rDATA(5) = Asc(":") Then
                MessageBox.Show(My.Resources.comm_failure_format & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                return_value = False
                Exit For
            End If

            'データ部でチェックサム求める。
            sum = 0
            For i = 0 To 69
                sum = sum + rDATA(i)
            Next
            If Not Integer.TryParse(Chr(rDATA(70)) & Chr(rDATA(71)) & Chr(rDATA(72)) & Chr(rDATA(73)), Globalization.NumberStyles.AllowHexSpecifier, Nothing, check) OrElse (sum And 65535) <> check Then
                'チェックサムのチェックして
                MessageBox.Show(My.Resources.comm_failure_checksum & vbLf & "CHECKSUM:" & sum & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                return_value = False
                Exit For
            Else
                'チェックサムあっていたら処理
                '（さらにデータ部のデータの値が0～F以外があってもエラー）
                For i = 0 To (4 * 8 - 1)
                    tmp1 = rDATA(i * 2 + 6)
                    tmp2 = rDATA(i * 2 + 7)
                    If ((tmp2 >= Asc("0") And tmp2 <= Asc("9")) Or (tmp2 >= Asc("A") And tmp2 <= Asc("F")) Or (tmp2 >= Asc("a") And tmp2 <= Asc("f"))) And _
                        ((tmp1 >= Asc("0") And tmp1 <= Asc("9")) Or (tmp1 >= Asc("A") And tmp1 <= Asc("F")) Or (tmp1 >= Asc("a") And tmp1 <= Asc("f"))) Then
                        ' n is always 0 here, so byte pair i goes to readTemp(i).
                        readTemp(n + i) = Convert.ToInt32(Chr(tmp1) & Chr(tmp2), 16)
                    Else
                        MessageBox.Show(My.Resources.comm_failure_char & vbLf & "Colum:" & i & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        return_value = False
                        Exit For
                    End If
                    If return_value = False Then Exit For
                Next

            End If
            ' Shows completion on the bar and label before the dialog closes.
            ProgDialog.ProgressBar1.Value = 1
            ProgDialog.Label1.Text = "100%"
        Next
        ProgDialog.Close()

        Application.UseWaitCursor = False
        commUse = False
        Return return_value
    End Function
#End Region

#Region "Commander c:Control e:Read "
    ''' <summary>
    ''' Requests status with "s" and the socket number, and expects a 71-byte reply starting with
    ''' 'S'. It neither waits on commBusy nor sets commUse, and it shows a message only when the
    ''' length is wrong.
    ''' </summary>
    Public Function readstatus()

        wDATA = "s" & socketNo.ToString("D2")
        dLen = Len(wDATA)

        '送受信XBee
        If write_read_comm(71) = False Then
            Return False 'NG
        End If
        '結果格納クラスの作成
        If bRet = False Then
            '通信失敗
            Return False
        End If

        ' Here, as in readdata and readword, both "E" and "1" must match to count as an error.
        If ((rDATA(0) = Asc("E")) And (rDATA(1) = Asc("1"))) Then
            Return False
        End If

        ' An E2 reply is not trapped above; it fails either this length test or the leading 'S'
        ' test.
        If rLen <> 71 Then
            MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If


        If Not rDATA(0) = Asc("S") Then
            Return False
        End If

        ' The reply is decoded with code page 932 before splitting, so each field is text. vbBack
        ' is the backspace character.
        status_split = Encoding.GetEncoding(932).GetString(rDATA).Split(New Char() {":"c, ","c, vbBack, vbLf})
        ' Replace removes every S in field 0, not only the leading one.
        status_split(0) = status_split(0).Replace("S", "")

        Return True
    End Function

    ''' <summary>
    ''' Requests the mode with "m" and the socket number, and expects exactly 10 bytes, 'M', four
    ''' hex digits, ',', four hex digits; both fields are decoded into the public mode fields.
    ''' </summary>
    Public Function readmode()

        wDATA = "m" & socketNo.ToString("D2")
        dLen = Len(wDATA)

        '送受信XBee
        If write_read_comm(10) = False Then
            Return False 'NG
        End If

        '結果格納クラスの作成
        If bRet = False Then
            Return False
        End If

        '受信データの切りだし
        If ((rDATA(0) = Asc("E")) And (rDATA(1) = Asc("1"))) Then
            MessageBox.Show(My.Resources.comm_socket_used, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        If ((rDATA(0) = Asc("E")) And (rDATA(1) = Asc("2"))) Then
            MessageBox.Show(My.Resources.comm_failure_send, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        '文字列長の確認
        If rLen <> 10 Then
            MessageBox.Show(My.Resources.comm_failure_length & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        If Not rDATA(0) = Asc("M") Or Not rDATA(5) = Asc(",") Then
            MessageBox.Show(My.Resources.comm_failure_format & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' Builds the value one hex digit at a time, multiplying by 16 each step; for "M00A1,0003"
        ' it goes 0, 0, 10, 161, so nowMode = 161.
        nowMode = 0
        For c As Integer = 1 To (4)
            If rDATA(c) >= Asc("0") And rDATA(c) <= Asc("9") Or rDATA(c) >= Asc("A") And rDATA(c) <= Asc("F") Or rDATA(c) >= Asc("a") And rDATA(c) <= Asc("f") Then
                nowMode = ((nowMode * 16) + Convert.ToInt32(Chr(rDATA(c)), 16))
            Else
                MessageBox.Show(My.Resources.comm_failure_char & vbLf & "Colum:" & c & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Next

        ' Decoded only after nowMode succeeds; for the same reply, "0003" gives EEPROMMode = 3.
        EEPROMMode = 0
        For c As Integer = 6 To (9)
            If rDATA(c) >= Asc("0") And rDATA(c) <= Asc("9") Or rDATA(c) >= Asc("A") And rDATA(c) <= Asc("F") Or rDATA(c) >= Asc("a") And rDATA(c) <= Asc("f") Then
                EEPROMMode = ((EEPROMMode * 16) + Convert.ToInt32(Chr(rDATA(c)), 16))
            Else
                MessageBox.Show(My.Resources.comm_failure_char & vbLf & "Colum:" & c & vbLf & "DATA:" & Encoding.GetEncoding(932).GetString(rDATA) & vbLf, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Next

        Return True
    End Function
#End Region

End Class
