Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' 2048 bytes a flash block: readdata and writedata move one block for each bank.
    Public Const FLASHBLOCKSIZE As Integer = 2048

    '通信設定
    Public PortsTable As New Dictionary(Of String, String) 'ポート表示名 -> デバイスID
    Public CommName As String = ""
    Public password As String = ""
    Public programdate As String = ""
    Public enigmaVersion As String = ""
    Public connectmode As Boolean

    'フォームの位置と大きさ(データ種類ごと)
    Public tableForm_x(3), tableForm_y(3), tableForm_w(3), tableForm_h(3) As Integer
    ''' <summary>
    ''' Each array holds four entries, indexes 0 to 3, one per data type; adjform_init fills them.
    ''' </summary>
    Public graphForm_w(3), graphForm_h(3) As Integer
    Public subForm_x(3), subForm_y(3), subForm_w(3), subForm_h(3) As Integer

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Two flash blocks, 4096 bytes: enough for a two-bank readdata and the whole buffer
        ' WriteMapDatagrid clears.
        readTemp = New Byte(2 * FLASHBLOCKSIZE - 1) {}
        rDATA = New Byte(99) {}
        ' Three entries, one per block that Dialog6 lists.
        confirm_version = New String(2) {}
        confirm_model = New String(2) {}
        confirm_writedate = New String(2) {}
        confirm_datatypestr = New String(2) {}
        confirm_filename = New String(2) {}
        confirm_comment = New String(2) {}
        ' adjform_init must run before the panel form is placed below, since it sets panelform_x,
        ' _y, _w and _h.
        adjform_init()
        tempmode()
        mruList = New CMRmedia.MRUMenu(RecentFilesToolStripMenuItem)

        panelform = New Form3
        panelform.MdiParent = Me
        panelform.Show()
        ' Location and size are set after Show, so the panel ends at the stored bounds.
        panelform.Location = New Point(panelform_x, panelform_y)
        panelform.Size = New Size(panelform_w, panelform_h)
    End Sub

    ' A child's menu merges into MenuStrip1, so its own strip is hidden, as Windows does.
    Private Sub Form1_MdiChildActivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MdiChildActivate
        ' ActiveMdiChild is Nothing once the last child closes, hence the check.
        If ActiveMdiChild IsNot Nothing AndAlso ActiveMdiChild.MainMenuStrip IsNot Nothing Then
            ActiveMdiChild.MainMenuStrip.Visible = False
        End If
    End Sub

    '画面配置の初期値
    Public Sub adjform_init()
        panelform_w = 220
        panelform_h = 300
        panelform_x = 0
        panelform_y = 0
        ' Each data type's windows cascade 20 pixels further: for i = 2 the table sits at (260,
        ' 40), 600 by 520, and its sub form right below at (260, 560), 600 by 230.
        For i As Integer = 0 To 3
            tableForm_x(i) = panelform_w + i * 20
            tableForm_y(i) = i * 20
            tableForm_w(i) = 600
            tableForm_h(i) = 520
            graphForm_w(i) = 400
            graphForm_h(i) = 520
            subForm_x(i) = tableForm_x(i)
            subForm_y(i) = tableForm_y(i) + tableForm_h(i)
            subForm_w(i) = tableForm_w(i)
            subForm_h(i) = 230
        Next
    End Sub

    Public Sub Connect_noModeCheck()
        ' Form4 runs modally; Connect then reads the outcome from ConnectToolStripMenuItem.Checked
        ' rather than from a return value.
        Dim f4 As New Form4
        f4.ShowDialog()
        f4.Dispose()
    End Sub

    ' Connects, then checks the ignition mode: mode 1 runs the pro (full ignition) map. A stored
    ' mode that is neither 0 nor 1 has to be set first.
    Public Sub Connect()
        Connect_noModeCheck()
        If ConnectToolStripMenuItem.Checked = False Then Exit Sub
        ' nowMode and EEPROMMode are set by readmode, so appMode is only updated after a
        ' successful read.
        If readmode() = False Then Exit Sub
        appMode = (nowMode = 1)
        If EEPROMMode <> 0 And EEPROMMode <> 1 Then
            IgnitionModeSetting()
        End If
    End Sub

    Private Sub ConnectToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Connect()
    End Sub

    Private Sub DisconnectToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Disconnect()
    End Sub

    ' Ends the session and puts the menus back as they were before the connect. wDATA is left
    ' alone, since write_read_comm sends it again after a reconnect.
    Public Sub Disconnect()
        If hComm <> 0 Then
            ' Quit command: "q" and the two-digit socket, e.g. "q03" for socket 3.
            Dim quit As String = "q" & socketNo.ToString("D2")
            WriteFile(hComm, quit, quit.Length, wLen, IntPtr.Zero)
            CloseHandle(hComm)
            ' Zeroing the handle makes a second Disconnect skip the close.
            hComm = 0
        End If
        Timer1.Enabled = False
        commOK = False
        ConnectToolStripMenuItem.Checked = False
        ConnectToolStripMenuItem.Enabled = True
        DisconnectToolStripMenuItem.Enabled = False
        ConnectToolStripButton.BackColor = SystemColors.Control
        ReadToolStripMenuItem.Enabled = False
        TPSSettingToolStripMenuItem.Enabled = False
        RevLimitToolStripMenuItem.Enabled = False
        ConnectToolStripStatusLabel.Text = My.Resources.status_connect_disconnect
        ConnectToolStripStatusLabel.ForeColor = SystemColors.ControlText
        ConnectToolStripStatusLabel.BackColor = SystemColors.Control
    End Sub

    Public Sub tableForm_Create(ByVal maindata As System.Array, ByVal subdata As System.Array, ByVal dataType As Integer, ByVal typestring As String, ByVal filename As String, ByVal fullpathname As String, ByVal writedate As String, ByVal savedate As String, ByVal version As String, ByVal model As String, ByVal comment As String)
        Dim childFrm As New TableForm
        ' All values are set before Show, so they are in place when the child loads.
        childFrm.maindata = maindata
        childFrm.subdata = subdata
        childFrm.dataType = dataType
        childFrm.typestring = typestring
        childFrm.filename = filename
        childFrm.fullpathname = fullpathname
        childFrm.writedate = writedate
        childFrm.savedate = savedate
        childFrm.version = version
        childFrm.model = model
        childFrm.comment = comment
        childFrm.MdiParent = Me
        childFrm.Show()
    End Sub

    Public Sub pumpForm_Create(ByVal pumpdata As Decimal(,), ByVal accelpumpSwitch As Boolean, ByVal accelpumpBetween As Decimal, ByVal typestring As String, ByVal filename As String, ByVal fullpathname As String, ByVal writedate As String, ByVal savedate As String, ByVal version As String, ByVal model As String, ByVal comment As String)
        Dim childFrm As New pumpForm
        childFrm.pumpdata = pumpdata
        childFrm.accelpumpSwitch = accelpumpSwitch
        childFrm.accelpumpBetween = accelpumpBetween
        childFrm.filename = filename
        childFrm.fullpathname = fullpathname
        childFrm.writedate = writedate
        childFrm.savedate = savedate
        childFrm.version = version
        childFrm.model = model
        childFrm.comment = comment
        childFrm.MdiParent = Me
        childFrm.Show()
    End Sub

    'データ書き込み共通部分(MAP)
    Public Function WriteMapDatagrid(ByVal childFrm As TableForm) As Boolean

        'シリアルポート未接続なら再接続
        If ConnectToolStripMenuItem.Checked = False Then
            ' Connect may show the connect dialog; if the user still ends up unconnected, nothing
            ' is written.
            Connect()
            If ConnectToolStripMenuItem.Checked = False Then
                Return False
            End If
        End If

        Dim DataValue As Integer
        Dim address As Integer

        'readTempを初期化
        For i As Integer = 0 To &HFFF
            ' Clearing the whole 4096-byte buffer leaves zeros in every byte no field below
            ' writes.
            readTemp(i) = &H0
        Next i

        ' The grid shows 100% throttle at row 0, so throttle step iThr is grid row &H14 - iThr.
        ' Columns from 32 on go to the second bank at &H800, as VerifyMapDatagrid reads them.
        For iSpd As Integer = 0 To SPDCOLUM(childFrm.dataType) - 1
            For iThr As Integer = 0 To 20
                ' Grid rows run upward in throttle: iThr 0 reads row 20 and iThr 20 reads row 0.
                ' The cell is scaled by MAP_POINTADJUST and rounded by CInt, e.g. 12.5 with a
                ' factor of 10 gives 125.
                DataValue = CInt(childFrm.DataGridViewUserControl1(iSpd, &H14 - iThr).Value * MAP_POINTADJUST(childFrm.dataType))
                ' When MAP_SIGNFLAG is set for the data type, negative values are kept as 16-bit
                ' two's complement: -5 becomes 65531, stored as &HFF, &HFB.
                If MAP_SIGNFLAG(childFrm.dataType) And DataValue < 0 Then
                    DataValue += &H10000
                End If
                ' Each throttle row takes 64 bytes, so the 21 rows end at 1344. For iThr 3 and
                ' iSpd 40 the address is (96 + 8) * 2 = 208, plus &H800 = 2256.
                address = ((iThr * 32) + (iSpd Mod 32)) * 2
                If iSpd >= 32 Then address += &H800
                readTemp(address) = DataValue \ &H100      'Hi Byte
                readTemp(address + 1) = DataValue And &HFF 'Low Byte
            Next iThr
        Next iSpd

        ' The sub (dwell) row follows the table at 1344, signed and in tenths.
        For i As Integer = 0 To SPDCOLUM(childFrm.dataType) - 1
            ' Tenths: 3.5 becomes 35 and -1.2 becomes -12, stored as 65524.
            DataValue = CInt(childFrm.subdata(i) * 10)
            If DataValue < 0 Then DataValue += &H10000
            readTemp((i * 2) + 1344) = DataValue \ &H100
            readTemp((i * 2) + 1344 + 1) = DataValue And &HFF
        Next i

        '確認用データ書き込み
        StringToByte(&H600, childFrm.version, &H20)
        StringToByte(&H620, childFrm.model, &H20)
        ' The form's write date changes before the write, so it holds the new time even if the
        ' write then fails.
        childFrm.writedate = System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") '現在時刻
        StringToByte(&H640, childFrm.writedate, &H20)
        StringToByte(&H660, DATATYPE_CONST(childFrm.dataType), &H20)
        StringToByte(&H680, childFrm.filename, &H80)
        StringToByte(&H700, childFrm.comment, &H100)

        '書き込み実行
        Dim banks As Integer() = {MAP_BANK(childFrm.dataType)}
        If SPDCOLUM(childFrm.dataType) > 32 Then
            banks = {MAP_BANK(childFrm.dataType), MAP_BANK(childFrm.dataType) + &H8}
        End If
        ' On failure no completion message is shown and False is returned.
        If writedata(My.Resources.title_data_write, banks) = False Then
            Return False
        End If

        '完了を知らせる
        System.Windows.Forms.MessageBox.Show(My.Resources.data_write_complete, _
           My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True

    End Function

    Sub saveMapAsfile(ByVal childFrm As TableForm)
        ' Name and extension depend on the data type and build the dialog's filter.
        Dim Writename As String = MAP_NAME(childFrm.dataType)
        Dim Writeext As String = MAP_EXT(childFrm.dataType)

        Dim saveFileDlg As New SaveFileDialog
        saveFileDlg.Title = My.Resources.savefileform_title
        saveFileDlg.Filter = "ENIGMA Fire+ " & Writename & " MAP data file(*" & Writeext & ")|*" & Writeext
        saveFileDlg.FilterIndex = 1
        saveFileDlg.RestoreDirectory = True
        saveFileDlg.FileName = childFrm.filename

        If saveFileDlg.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
            ' The extension is appended when the last four characters differ from it, e.g. "run1"
            ' becomes "run1" plus the extension.
            If Microsoft.VisualBasic.Right(saveFileDlg.FileName, 4) <> Writeext Then
                saveFileDlg.FileName += Writeext
            End If

            ' Only a confirmed save writes the file and adds it to the recent-files menu; Cancel
            ' does nothing.
            saveMAPfile(saveFileDlg.FileName, childFrm)

            mruList.AddItem(saveFileDlg.FileName)
        End If
    End Sub

End Class
