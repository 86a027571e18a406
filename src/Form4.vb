' Lets the user pick a serial port and opens a checked connection to the device on it. port_search
' asks WMI for Plug and Play devices whose caption names a COM port and stores them in
' Form1.PortsTable, which both the load handler and Button1 turn into the combo box list.
' ConnectButton_Click opens the chosen port and sets line parameters and timeouts. It then sends a
' login frame and validates the fixed 30-byte reply. On success it flips Form1's menus, status
' label and timer into connected state; on any failure it sends a quit frame and closes the
' handle.
Imports System.Management
Imports System.Text.RegularExpressions

Public Class Form4
    Private stDCB As DCB
    Private stCOMSTAT As COMSTAT
    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = String.Format(Me.Text, ENIGMA_NAME)
        Me.ConnectButton.Enabled = False
        Me.ConnectButton.BackColor = System.Drawing.Color.Gray

        ' The WMI scan runs only on the first open; later opens reuse the cached table, and only
        ' Button1 forces a rescan.
        If Form1.PortsTable.Count = 0 Then
            Call port_search()
        End If

        Me.ComboBox1.Items.Clear()
        For Each p As String In Form1.PortsTable.Keys
            ' Only entries whose key contains a port name such as "COM3" are listed, so
            ' ConnectButton_Click can always extract one.
            Dim reg As New System.Text.RegularExpressions.Regex("COM\d+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim m As System.Text.RegularExpressions.Match = reg.Match(p)
            If Not m.Value = "" Then
                Me.ComboBox1.Items.Add(p)
            End If

        Next

        If Not Me.ComboBox1.Items.Count = 0 Then
            ' With no remembered port, the last listed port is preselected. A remembered port that
            ' is no longer present leaves nothing selected.
            If Form1.CommName = "" Then
                Me.ComboBox1.SelectedIndex = Me.ComboBox1.Items.Count - 1

            Else
                Dim i As Integer = 0

                For Each item As String In Me.ComboBox1.Items
                    If item = Form1.CommName Then
                        Me.ComboBox1.SelectedIndex = i
                        Exit For
                    End If
                    i = i + 1
                Next
            End If
        End If

        Me.ConnectButton.Enabled = True
        Me.ConnectButton.BackColor = System.Drawing.Color.SkyBlue
    End Sub

    Private Sub port_search()
        ' Enumerates every Plug and Play device and keeps those whose caption contains "(COM"
        ' after its second character, e.g. "USB Serial Port (COM4)". Each is keyed by caption with
        ' its DeviceID as value.
        Dim wmi_class As New ManagementClass("Win32_PnPEntity")

        ' The splash screen and wait cursor cover the enumeration, which blocks the UI thread
        ' until all instances are read.
        Application.UseWaitCursor = True
        SplashScreen1.Show()
        Form1.PortsTable.Clear()

        For Each mo As ManagementObject In wmi_class.GetInstances
            Dim s As String = mo.GetPropertyValue("Caption")
            If Not s = "" Then
                Dim i As Integer = s.IndexOf("(COM")
                If i > 1 Then
                    Form1.PortsTable.Add(DirectCast(mo.GetPropertyValue("Caption"), String), DirectCast(mo.GetPropertyValue("DeviceID"), String))
                End If
            End If
        Next

        SplashScreen1.Close()
        Application.UseWaitCursor = False

    End Sub

    Private Sub ConnectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectButton.Click
        Dim errmessage As String = ""

        ' An existing connection is left untouched; the click does nothing.
        If Form1.ConnectToolStripMenuItem.Checked = True Then

            Exit Sub
        End If

        If Me.ComboBox1.Text = "" Then
            MessageBox.Show(My.Resources.comm_not_port)
            Exit Sub
        End If

        ' The button stays off while connecting, so a second click cannot open the port again.
        Me.ConnectButton.Enabled = False
        Form1.CommName = Me.ComboBox1.Text
        ' Pulls the bare port name out of the displayed caption, e.g. "USB Serial Port (COM12)"
        ' gives "COM12". The "\\.\" device prefix is then added so ports above COM9 open too.
        Dim reg As New System.Text.RegularExpressions.Regex("COM\d+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim m As System.Text.RegularExpressions.Match = reg.Match(Form1.CommName)

        ' Requests read and write access with share mode 0, so the open fails if another program
        ' holds the port.
        Form1.hComm = CreateFile("\\.\" + m.Value, &HC0000000, 0&, IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, IntPtr.Zero)
        If Form1.hComm = INVALID_HANDLE_VALUE Then
            errmessage = My.Resources.comm_not_create
            GoTo errend
        End If

        ' Discards anything pending in the driver queues so the reply read below starts with this
        ' session's data.
        If Not PurgeComm(Form1.hComm, PURGE_TXABORT Or PURGE_RXABORT Or PURGE_TXCLEAR Or PURGE_RXCLEAR) Then
            errmessage = My.Resources.comm_ignore_device + "Purge"
            GoTo errend
        End If
        Application.DoEvents()

        ' Clears the receive buffer so bytes from an earlier session cannot be mistaken for parts
        ' of this reply.
        For i As Integer = 0 To 99
            Form1.rDATA(i) = 0
        Next
        stDCB.BaudRate = 115200              '速度
        ' Sets only the lowest DCB bit field, binary mode; all other flow-control flags stay zero.
        stDCB.fBitFields = 1                 '制御フラグ
        stDCB.ByteSize = 8                   'データ幅 8bit
        stDCB.Parity = NOPARITY              'パリティ

        stDCB.StopBits = ONESTOPBIT          'ストップビット 1bit

        Form1.bRet = SetCommState(Form1.hComm, stDCB)
        If Form1.bRet = False Then
            errmessage = My.Resources.comm_ignore_device + "notOK"
            GoTo errend
        End If

        Dim cto As COMMTIMEOUTS

        If GetCommTimeouts(CType(Form1.hComm, IntPtr), cto) = False Then
            errmessage = My.Resources.comm_ignore_device + "Timeoutget"
            GoTo errend

        End If
        ' With no per-byte multiplier, a read gives up after 1000 ms total or after a 500 ms gap
        ' between bytes, whichever comes first.
        cto.ReadIntervalTimeout = 500    '読込み間隔タイムアウト
        cto.ReadTotalTimeoutConstant = 1000 '読込み固定タイムアウト
        cto.ReadTotalTimeoutMultiplier = 0 '読込みデータあたりのタイムアウト
        cto.WriteTotalTimeoutConstant = 1000  '書込み固定タイムアウト
        cto.WriteTotalTimeoutMultiplier = 0 '書込みデータあたりのタイムアウト

        If SetCommTimeouts(Form1.hComm, cto) = False Then
            errmessage = My.Resources.comm_ignore_device + "Timeoutset"
            GoTo errend
        End If
        Application.DoEvents()


        Dim rnd As New Random
        ' Random socket number from 1 to 98, sent as two digits. With 7 and password "abc" the
        ' frame is "v07 En0 abc" followed by 13 spaces, 24 characters.
        Form1.socketNo = rnd.Next(1, 99)
        Dim sData As String = "v" + Form1.socketNo.ToString("D2") + " En0 " + Form1.password.PadRight(16)

        Dim dw_len As Integer = sData.Length
        Form1.bRet = WriteFile(Form1.hComm, sData, dw_len, Form1.wLen, IntPtr.Zero)
        ' The reply must fill exactly 30 bytes within the timeouts; a short read is treated as no
        ' answer below.
        Form1.bRet = ReadFile(Form1.hComm, Form1.rDATA, 30, Form1.rLen, IntPtr.Zero)

        Try

            If (Form1.bRet = False) Or (Form1.rLen <> 30) Then
                errmessage = My.Resources.comm_ignore_answer
                GoTo errend
            End If

            ' Two specific first-byte pairs are device error replies, for a socket in use and for
            ' a wrong password. They are checked before the generic header test, so they get their
            ' own messages.
            If Form1.rDATA(0) = &H45 And Form1.rDATA(1) = &H31 Then
                errmessage = My.Resources.comm_socket_used
                GoTo errend
            End If

            If Form1.rDATA(0) = &H45 And Form1.rDATA(1) = &H32 Then
                errmessage = My.Resources.comm_password_error
                GoTo errend
            End If
            If (Form1.rDATA(0) <> &H56) Or (Form1.rDATA(1) <> &H3A) Then
                errmessage = My.Resources.comm_ignore_answer
                GoTo errend
            End If

            ' Bytes 7 to 10 must equal CONNECTSTRING to accept the model.
            If Chr(Form1.rDATA(7)) + Chr(Form1.rDATA(8)) + Chr(Form1.rDATA(9)) + Chr(Form1.rDATA(10)) <> CONNECTSTRING Then
                errmessage = My.Resources.comm_ignore_model
                GoTo errend
            End If

            ' Bytes 2 to 6 must have the form "dd.dd". Because of this check the Decimal.Parse
            ' below only sees valid digits.
            If (Form1.rDATA(2) < Asc("0")) Or (Form1.rDATA(2) > Asc("9")) Or (Form1.rDATA(3) < Asc("0")) Or (Form1.rDATA(3) > Asc("9")) _
                Or (Form1.rDATA(4) <> Asc(".")) Or (Form1.rDATA(5) < Asc("0")) Or (Form1.rDATA(5) > Asc("9")) Or (Form1.rDATA(6) < Asc("0")) Or (Form1.rDATA(6) > Asc("9")) Then
                errmessage = My.Resources.comm_err_version
                GoTo errend
            End If

            ' Byte 11 must be one of three accepted values; anything else is reported as an
            ' unsupported method.
            If Form1.rDATA(11) = &H55 Or Form1.rDATA(11) = &H42 Or Form1.rDATA(11) = &H4C Then

                ' The version text times 100 gives an integer, e.g. "02.50" becomes 250. That
                ' version turns hasTemperature on, while "03.20" (320) is rejected.
                Dim version As Integer = System.Convert.ToInt32(Decimal.Parse(Chr(Form1.rDATA(2)) & Chr(Form1.rDATA(3)) & Chr(Form1.rDATA(4)) & Chr(Form1.rDATA(5)) & Chr(Form1.rDATA(6)), Globalization.CultureInfo.InvariantCulture) * 100)
                If version > 310 Then
                    errmessage = My.Resources.comm_ignore_version
                Else
                    My.Settings.hasTemperature = False
                    If version >= 200 Then
                        My.Settings.hasTemperature = True
                    End If
                    If version >= 999 Then
                        My.Settings.hasReplacer = True
                        Form1.ReplacerSettingToolStripMenuItem.Visible = True
                    Else
                        My.Settings.hasReplacer = False
                        Form1.ReplacerSettingToolStripMenuItem.Visible = False
                    End If
                    My.Settings.Save()
                    ' Bytes 13 to 20 are taken as an eight-character program date, stored only for
                    ' an accepted version.
                    Form1.programdate = Chr(Form1.rDATA(13)) & Chr(Form1.rDATA(14)) & Chr(Form1.rDATA(15)) & Chr(Form1.rDATA(16)) & Chr(Form1.rDATA(17)) & Chr(Form1.rDATA(18)) & Chr(Form1.rDATA(19)) & Chr(Form1.rDATA(20))
                End If
                ' Connect mode is set from byte 12 even when the version was rejected. The pending
                ' error message still aborts the connection below.
                Dim pmethod As String = Chr(Form1.rDATA(12))

                If pmethod = "P" Then
                    Form1.connectmode = True

                Else
                    Form1.connectmode = False

                End If

            Else
                errmessage = My.Resources.comm_ignore_method

            End If

            Exit Try

        Catch ex As SystemException
            errmessage = My.Resources.comm_ignore_method

            Exit Try
        End Try

errend:
        ' Every failure path lands here. The device gets a "q" frame with the same socket number
        ' before the handle is closed and zeroed, and the button is re-enabled for another try.
        If Not errmessage = "" Then
            Dim qData As String = "q" + Form1.socketNo.ToString("D2")
            Dim q_len As Integer = qData.Length
            Form1.bRet = WriteFile(Form1.hComm, qData, q_len, Form1.wLen, IntPtr.Zero)
            MessageBox.Show(errmessage, "Connect Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CloseHandle(Form1.hComm)
            Form1.hComm = 0
            Me.ConnectButton.Enabled = True

        Else
            Form1.ConnectToolStripMenuItem.Checked = True
            Form1.ConnectToolStripMenuItem.Enabled = False
            Form1.DisconnectToolStripMenuItem.Enabled = True

            Form1.ConnectToolStripButton.BackColor = Color.Blue
            Form1.ReadToolStripMenuItem.Enabled = True
            Form1.TPSSettingToolStripMenuItem.Enabled = True
            Form1.RevLimitToolStripMenuItem.Enabled = True
            Form1.ConnectToolStripStatusLabel.Text = My.Resources.status_connect_connect
            Form1.ConnectToolStripStatusLabel.ForeColor = Color.White
            Form1.ConnectToolStripStatusLabel.BackColor = Color.Blue
            ' Starting Form1's timer after the menus are switched marks the start of the connected
            ' session.
            Form1.Timer1.Enabled = True
            ' Decodes the whole 100-byte buffer, so the string holds the 30 reply bytes plus the
            ' zeroed remainder.
            Form1.enigmaVersion = System.Text.Encoding.UTF8.GetString(Form1.rDATA)
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Always rescans WMI, replacing the cached table, and then selects the last port found. The
    ''' connect button stays grey and disabled while the scan runs.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.ConnectButton.Enabled = False
        Me.ConnectButton.BackColor = System.Drawing.Color.Gray
        Call port_search()

        Me.ComboBox1.Items.Clear()
        For Each p As String In Form1.PortsTable.Keys
            Dim reg As New System.Text.RegularExpressions.Regex("COM\d+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim m As System.Text.RegularExpressions.Match = reg.Match(p)
            If Not m.Value = "" Then
                Me.ComboBox1.Items.Add(p)
            End If

        Next
        If Not Me.ComboBox1.Items.Count = 0 Then
            Me.ComboBox1.SelectedIndex = Me.ComboBox1.Items.Count - 1
        End If
        Me.ConnectButton.Enabled = True
        Me.ConnectButton.BackColor = System.Drawing.Color.SkyBlue
    End Sub
End Class
