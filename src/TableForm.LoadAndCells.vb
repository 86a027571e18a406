' Builds and drives an editable map grid of 21 throttle rows (100% down to 0% in 5% steps) by
' `Appsetting.SPDCOLUM(dataType)` rpm columns, and ties it to chart and dwell windows whose
' positions it works out from its own. The load routine styles the grid and fills it from
' `maindata`, coloring each cell. It also sets up the undo buffer, menu states, a status-strip
' label on `Form1` and the print settings. The click handler keeps the `Select_Row` and
' `Select_Col` flag arrays as the record of header selections and rebuilds the grid's selection
' from them. The value-change handler recolors a cell and redraws the chart only while
' `refreshDisable` is False, and every edit path is switched off while `MonitorToolStripButton` is
' checked. Typed values are checked before they are committed, and the undo buffer is saved just
' before each typed value is stored.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Partial Public Class TableForm
    Inherits System.Windows.Forms.Form

    '****************************************************************************
    '                            TABLE FORM   LOAD
    '****************************************************************************

    Private Sub TableForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' `DoubleBuffered` is a protected property of DataGridView, so it is looked up by
        ' reflection with NonPublic and Instance flags. It is switched on once the grid is
        ' configured, which cuts flicker when many cells are recolored at once.
        Dim doubleBufferedProperty As Reflection.PropertyInfo = GetType(DataGridView).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim gridLeft As Single
        Dim gridTop As Single
        Dim gridWidth As Single
        Dim gridHeight As Single
        Dim columnRpm As Integer
        Dim rowThrottle As Integer
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim dgvc As DataGridViewColumn
        Dim dgvr As DataGridViewRow

        ' Both undo and redo history start at zero, and the edit-gating flags start cleared.
        ' `refreshDisable` must be False here, or the CellValueChanged handler would ignore every
        ' change.
        tableUndoHistory = 0    'tableUNDO履歴
        tableRedoHistory = 0    'tableUNDO履歴
        r_old = 0
        t_old = 0
        cell_color_flag = False
        monitor_flag = False
        refreshDisable = False
        tableForm_zoom = False
        zoom_size = 0

        '' データグリッドビューの設定
        DataGridViewUserControl1 = New DataGridViewUserControl
        ' Several of these settings (resizing, adding and deleting rows, row header sizing) are
        ' applied again in the second With block further down, and the later values are the ones
        ' that last.
        With Me.DataGridViewUserControl1
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .BorderStyle = BorderStyle.None
            ' Three separate styles are used: bold, wrapping text for column headers; a plain
            ' style for data cells; and a pale style for row headers.
            Dim DataGridViewCellStyle11 As New DataGridViewCellStyle
            Dim DataGridViewCellStyle22 As New DataGridViewCellStyle
            Dim DataGridViewCellStyle33 As New DataGridViewCellStyle

            DataGridViewCellStyle11.Alignment = DataGridViewContentAlignment.MiddleLeft
            DataGridViewCellStyle11.BackColor = Color.PaleGoldenrod
            DataGridViewCellStyle11.Font = New Font("Calibri", 10, FontStyle.Bold)
            DataGridViewCellStyle11.ForeColor = SystemColors.WindowText
            DataGridViewCellStyle11.SelectionBackColor = Color.Black
            DataGridViewCellStyle11.SelectionForeColor = SystemColors.HighlightText
            DataGridViewCellStyle11.WrapMode = DataGridViewTriState.[True]
            .ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            DataGridViewCellStyle22.Alignment = DataGridViewContentAlignment.MiddleLeft
            DataGridViewCellStyle22.BackColor = SystemColors.Window
            DataGridViewCellStyle22.Font = New Font("Calibri", 10)
            DataGridViewCellStyle22.ForeColor = SystemColors.ControlText
            DataGridViewCellStyle22.SelectionBackColor = Color.LightBlue
            DataGridViewCellStyle22.SelectionForeColor = SystemColors.ControlText
            DataGridViewCellStyle22.WrapMode = DataGridViewTriState.[False]
            .DefaultCellStyle = DataGridViewCellStyle22
            .EnableHeadersVisualStyles = False
            .GridColor = SystemColors.ControlLight
            .Name = "DataGridViewUserControl1"
            DataGridViewCellStyle33.Alignment = DataGridViewContentAlignment.MiddleLeft
            DataGridViewCellStyle33.BackColor = Color.PaleGoldenrod
            DataGridViewCellStyle33.Font = New Font("Calibri", 10)
            DataGridViewCellStyle33.ForeColor = SystemColors.WindowText
            DataGridViewCellStyle33.SelectionBackColor = SystemColors.Highlight
            DataGridViewCellStyle33.SelectionForeColor = SystemColors.HighlightText
            .RowHeadersDefaultCellStyle = DataGridViewCellStyle33
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .RowTemplate.Height = 21
            .SelectionMode = DataGridViewSelectionMode.CellSelect

            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
            ' The CellValueChanged handler is attached before the grid is filled, so it also runs
            ' for every value assigned during load.
            AddHandler .CellPainting, AddressOf DataGridView1_CellPainting
            AddHandler .CellMouseClick, AddressOf DataGridViewUserControl1_CellMouseClick
            AddHandler .CellValueChanged, AddressOf DataGridViewUserControl1_CellValueChanged
            AddHandler .DataError, AddressOf DataGridViewUserControl1_DataError
            AddHandler DataGridViewUserControl1.CellValidating, AddressOf Me.DataGridViewUserControl1_CellValidating
            AddHandler DataGridViewUserControl1.CellParsing, AddressOf Me.DataGridViewUserControl1_CellParsing
            AddHandler DataGridViewUserControl1.CellValidated, AddressOf Me.DataGridViewUserControl1_CellValidated
            AddHandler DataGridViewUserControl1.CellFormatting, AddressOf Me.DataGridViewUserControl1_CellFormatting
            AddHandler DataGridViewUserControl1.EditingControlShowing, AddressOf Me.DataGridViewUserControl1_EditingControlShowing
            AddHandler DataGridViewUserControl1.KeyPress, AddressOf dataGridViewTextBox_KeyPress
            AddHandler DataGridViewUserControl1.SelectionChanged, AddressOf DataGridViewUserControl1_SelectionChanged
        End With
        'データグリッドビューにパラメータを渡す
        doubleBufferedProperty.SetValue(DataGridViewUserControl1, True, Nothing)
        ' The grid sits between the ToolStrip and the StatusStrip. For example, a client area 500
        ' pixels high with a 25-pixel ToolStrip and a 22-pixel StatusStrip gives a grid 453 pixels
        ' high. Because the grid is anchored on all four sides, it keeps these margins when the
        ' form is resized just below.
        gridLeft = 0
        gridTop = ToolStrip1.Height
        gridWidth = Me.ClientSize.Width
        gridHeight = Me.ClientSize.Height - ToolStrip1.Height - StatusStrip1.Height
        Me.DataGridViewUserControl1.Location = New System.Drawing.Point(gridLeft, gridTop)
        Me.DataGridViewUserControl1.Size = New System.Drawing.Size(gridWidth, gridHeight)
        Me.Controls.Add(DataGridViewUserControl1)
        CType(DataGridViewUserControl1, System.ComponentModel.ISupportInitialize).EndInit()

        'TABLEFROMの画面サイズをセット
        Me.Location = New Point(Form1.tableForm_x(dataType), Form1.tableForm_y(dataType))
        ' The form's own position and size come from `Form1`'s per-`dataType` arrays. The chart
        ' and dwell geometry below is derived from these values, so they must be set first.
        Me.Size = New Size(Form1.tableForm_w(dataType), Form1.tableForm_h(dataType))

        'CHARTFROMの画面サイズセット
        Me.chartForm_x = Me.Location.X + Me.Size.Width
        Me.chartForm_y = Me.Location.Y
        Me.chartForm_w = Form1.graphForm_w(dataType)
        Me.chartForm_h = Form1.graphForm_h(dataType)

        'DWELLFROMの画面サイズセット
        Me.dwellForm_x = Me.Location.X
        ' The dwell window goes directly under the table, with the same left edge and width: y is
        ' the table's top plus its height.
        Me.dwellForm_y = Me.Location.Y + Me.Size.Height
        Me.dwellForm_w = Me.Size.Width
        Me.dwellForm_h = Form1.subForm_h(dataType)
        'INJECTIONのxファイルならSHUDOUTIMEをOFF
        If (dataType = 2) Or (dataType = 3) Then
            ' The dwell menu item and button are shown only for `dataType` 2 or 3, the same values
            ' that select the ignition icons further down.
            DwellToolStripMenuItem.Visible = True
            DwellToolStripButton.Visible = True
        Else
            DwellToolStripMenuItem.Visible = False
            DwellToolStripButton.Visible = False
        End If

        Me.Icon = Appsetting.FormIcon(dataType)

        formTitleSet()
        editMenuSet()
        enigmaMenuSet()

        'アンドゥバッファの初期化
        ReDim tableUndo(10)
        ' `ReDim tableUndo(10)` makes slots 0 to 10, and this loop gives slots 0 to 9 each a 2-D
        ' array of (SPDCOLUM + 1) by 22 elements, one larger in each direction than the grid.
        For y = 0 To 9
            ReDim tableUndo(y)(Appsetting.SPDCOLUM(dataType), 21)
        Next
        ' This pass sets the grid-sized part of slots 0 to 9 to Nothing, covering columns 0 to
        ' SPDCOLUM-1 and rows 0 to 20.
        For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
            For z = 0 To 20
                For y = 0 To 9
                    tableUndo(y)(x, z) = Nothing
                Next
            Next
        Next

        ' With the history at zero, nothing can be undone or redone yet, so both the menu and
        ' toolbar entries for undo and redo start disabled.
        tableUndoHistory = 0
        UndoUToolStripMenuItem.Enabled = False
        UndoToolStripMenuItem.Enabled = False
        RedoRToolStripMenuItem.Enabled = False
        RedoToolStripMenuItem.Enabled = False

        ToolStrip1.BackColor = Appsetting.ToolStrpColor(dataType)

        'DATAGRIDVIEWのセット
        With DataGridViewUserControl1
            ' The row template's header cell is replaced before `RowCount` is set, so each of the
            ' 21 rows created below gets the right-aligned header cell type.
            .RowTemplate.HeaderCell = New myDataGridViewRowHeaderCell  'rowの文字を右寄せにする
            'DataGridViewの編集可不可
            .ReadOnly = False
            '列・行ヘッダーの表示
            .ColumnHeadersVisible = True
            '行ヘッダーを表示
            .RowHeadersVisible = True
            'レイアウト設定
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .RowHeadersWidth = 53
            'ROW　HEADERの文字、配置設定
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .TopLeftHeaderCell.Value = "TPS/rpm"
            ' Copying to the clipboard leaves out header text, so a copied block holds only the
            ' cell values.
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
            'テーブル　HEADERの色設定
            .ColumnHeadersDefaultCellStyle.BackColor = Appsetting.HeaderColor(dataType)
            .RowHeadersDefaultCellStyle.BackColor = Appsetting.HeaderColor(dataType)
            'テーブル選択時の色
            .DefaultCellStyle.Padding = New Padding(0, 0, 0, 0)
            .DefaultCellStyle.SelectionBackColor = Appsetting.tableSelectColor
            ' The display format depends on `dataType`, so the same stored value can show with
            ' different decimals for different map types.
            .DefaultCellStyle.Format = Appsetting.cellFormat(Me.dataType)
            'テーブルヘッダー（項目名）の選択時も背景色を変えない
            .ColumnHeadersDefaultCellStyle.Padding = New Padding(0, 0, 0, 0)
            'データグリッドビューの列と行数を設定。
            .ColumnCount = Appsetting.SPDCOLUM(dataType)
            ' The 21 rows are fixed and match the 0 to 20 loops used throughout this code. Each
            ' row stands for one 5% throttle step.
            .RowCount = 21
            .VirtualMode = False 'スプレッドシートモード化
            .ScrollBars = ScrollBars.Both
            ' `Select_Col` gets SPDCOLUM + 1 entries and `Select_Row` gets 21. They hold which
            ' whole columns or rows were chosen through their headers.
            ReDim Select_Col(Appsetting.SPDCOLUM(dataType))
            ReDim Select_Row(20)
            '列ヘッダーに項目名を設定。
            columnRpm = 0
            ' Column headers count up in rpm from 0 by `SPDRESOLUTION(dataType)`; a resolution of
            ' 500 gives 0, 500, 1000 and so on. The number is also used as the column Name,
            ' converted to text implicitly.
            For Each dgvc In .Columns
                'tableformのcell右寄せ
                dgvc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                dgvc.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                dgvc.HeaderCell.SortGlyphDirection = SortOrder.None
                dgvc.SortMode = DataGridViewColumnSortMode.NotSortable
                dgvc.HeaderText = columnRpm
                dgvc.Name = columnRpm
                dgvc.Width = 45
                dgvc.Frozen = False
                columnRpm = columnRpm + Appsetting.SPDRESOLUTION(dataType)
            Next
            '行ヘッダーに項目名を設定。
            rowThrottle = 100
            For Each dgvr In .Rows
                ' The label is padded on the left and cut to four characters. 100 gives "100%", 50
                ' gives " 50%" and 5 gives "  5%", so the top row is 100% and row 20 is 0%.
                dgvr.HeaderCell.Value = Strings.Right("   " & rowThrottle & "%", 4)
                rowThrottle = rowThrottle - 5
            Next
            '列名が中央寄せで表示されしまうのを避けるため再表示
            .Invalidate()

            '隙間を０にする
            '数値にカラー背景をつける
            For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                ' `maindata` is indexed (column, row), the same order as `Item(x, y)`. The minimum
                ' width of 2 lets later resizing narrow columns a long way.
                .Columns(x).MinimumWidth = 2
                For y = 0 To 20
                    ' Each assignment raises CellValueChanged, whose handler clears `saveFlag`.
                    ' `saveFlag` is set back to True after this loop, so a freshly loaded map does
                    ' not count as changed.
                    .Item(x, y).Value = maindata(x, y)  'maindataの数字をDATAGRIDVIEW1に代入する
                    ' The background color is set here as well, so every cell is colored whether
                    ' or not the change handler ran.
                    .Item(x, y).Style.BackColor = Appsetting.igtocolor(.Item(x, y).Value, Appsetting.tableColor_saturation, dataType)
                Next
            Next
        End With


        '新規作成直後はＳＡＶＥ不可
        saveFlag = True
        ' Save As is always enabled. Plain Save is enabled only when the map already has a full
        ' path to write back to.
        SaveAsAToolStripMenuItem.Enabled = True
        If fullpathname = "" Then
            SaveSToolStripMenuItem.Enabled = False
            SaveToolStripButton.Enabled = False
        Else
            SaveSToolStripMenuItem.Enabled = True
            SaveToolStripButton.Enabled = True
        End If
        WriteToolStripMenuItem.Enabled = True   'pfc転送可能
        VerifyToolStripMenuItem.Enabled = True  'pfc転送可能
        WriteToolStripButton.Enabled = True   'pfc転送可能
        VerifyToolStripButton.Enabled = True  'pfc転送可能

        cell_color_flag = False     '色変更操作不可解除
        Timer1.Enabled = True       'TIMERを動かす

        Application.DoEvents()  'DATAGRIDVIEWのROWのWIDTHを自動調整するために実行

        datagridresize()

        'STRIPステータスにパネル追加
        childToolStripStatuslabel = New ToolStripStatusLabel
        childToolStripStatuslabel.AutoSize = True
        childToolStripStatuslabel.BorderSides = ToolStripStatusLabelBorderSides.All
        childToolStripStatuslabel.BorderStyle = Border3DStyle.RaisedInner
        childToolStripStatuslabel.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText

        Dim image_pc As System.Drawing.Icon

        ' The injection_sub icon is assigned before the Select, so any `dataType` outside 0 to 3
        ' keeps it.
        image_pc = My.Resources.injection_sub
        Select Case dataType
            Case 0
                image_pc = My.Resources.injection_sub
            Case 1
                image_pc = My.Resources.injection_full
            Case 2
                image_pc = My.Resources.ignition_pro
            Case 3
                image_pc = My.Resources.ignition_regurer
        End Select

        '新規作成や開いた場所において新規保存の場合にはNoname状態になるのを避ける
        childToolStripStatuslabel.Image = image_pc.ToBitmap

        ' A map with no file name is labeled with its map-type name plus the new-map suffix.
        ' Otherwise the label shows the file name.
        If filename = "" Then
            childToolStripStatuslabel.Text = Appsetting.MAP_NAME(dataType) & My.Resources.newmapname
        Else
            childToolStripStatuslabel.Text = filename
        End If
        childToolStripStatuslabel.BackColor = Appsetting.ToolStrpColor(dataType)

        AddHandler childToolStripStatuslabel.Click, AddressOf Me.childToolStripStatuslabel_Click
        ' The label is added to the main form's status strip, not to this form's own strip.
        Form1.StatusStrip1.Items.Add(childToolStripStatuslabel)

        ' The Margins constructor takes left, right, top and bottom in that order, which matches
        ' the order of the saved settings.
        pd.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(My.Settings.printMarginLeft, My.Settings.printMarginRight, My.Settings.printMarginTop, My.Settings.printMarginBottom)
        pd.DefaultPageSettings.Landscape = My.Settings.printLandscape

        'プリントイベントハンドラ作成
        AddHandler pd.PrintPage, AddressOf pd_PrintPage


    End Sub

    '****************************************************************************
    '                  TABLE FORM DATAGRIDVIEW1 CELL ON CLICK   
    '****************************************************************************
    'datagrid cell 選択操作
    Private Sub DataGridViewUserControl1_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        Dim selectstate_col As Boolean
        Dim selectstate_row As Boolean
        Dim i As Integer
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim cc As Integer
        Dim ss As Integer
        Dim s As Integer
        Dim c As Integer

        '編集禁止中なら操作無効
        If MonitorToolStripButton.Checked Then
            Exit Sub
        End If

        ' Single-cell handlers stay quiet while this handler changes selection and colors. The
        ' chart is redrawn once at the end instead. The Monitor check comes before this line, so
        ' an early exit never leaves the flag set.
        refreshDisable = True   '「TableForm_DataGridView1_CellValueChanged」からRefresh命令が来ないようにする

        ' A column index of -1 means the row-header column. The four cases are: (-1, -1) the
        ' top-left corner, (-1, r) a row header, (c, -1) a column header, and (c, r) a data cell.
        If e.ColumnIndex < 0 Then   '列ヘッダー

            If e.RowIndex < 0 Then  '左上のヘッダー部分

                '行がすべて選択されていればfalse、されていなければtrue
                selectstate_row = True
                ' A corner click toggles everything. If all 21 row flags or all column flags are
                ' set, everything is cleared; otherwise everything is selected. For example, after
                ' Select All both arrays are fully True, so the next corner click clears both.
                For i = 0 To 20
                    If Select_Row(i) = False Then
                        selectstate_row = False
                        Exit For
                    End If
                Next
                '列がすべて選択されていればfalse、されていなければtrue
                selectstate_col = True
                For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    If Select_Col(x) = False Then
                        selectstate_col = False
                        Exit For
                    End If
                Next

                'テーブル選択時の色に戻す
                For y = 0 To 20
                    For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        ' Every cell's selection color is reset to the map type's color before
                        ' selecting or clearing, so colors from an earlier mode do not linger.
                        Me.DataGridViewUserControl1(x, y).Style.SelectionBackColor = Appsetting.SelectedCellColor(dataType)
                    Next
                Next

                If selectstate_row Or selectstate_col Then  'すべて選択されていれば選択解除
                    'すべて解除するときはdatagridviewのカレントセル情報を消さないと失敗する
                    DataGridViewUserControl1.CurrentCell = Nothing
                    ' `CurrentCell` is cleared first, and the flag arrays are then updated to
                    ' match, so later header clicks see the new state.
                    DataGridViewUserControl1.ClearSelection()
                    For y = 0 To 20
                        Select_Row(y) = False
                    Next
                    For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        Select_Col(x) = False
                    Next
                Else
                    'すべて選択
                    'すべて解除するときはdatagridviewのカレントセル情報を消さないと失敗する
                    DataGridViewUserControl1.CurrentCell = Nothing
                    DataGridViewUserControl1.SelectAll()
                    For y = 0 To 20
                        Select_Row(y) = True
                    Next
                    For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        Select_Col(x) = True
                    Next
                End If

            Else    'e.RowIndex >= 0 行ヘッダーの選択

                ' Choosing rows clears every column flag, so at any time either rows or columns
                ' are tracked as header selections, never both.
                For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    Select_Col(x) = False
                Next

                ' For a Shift-click, `cc` is the first flagged row and `ss` the last; with none
                ' flagged, `cc` = -1 and `ss` = 21. With rows 5 to 8 flagged, Shift-clicking row 2
                ' adds 2 to 5, Shift-clicking 6 adds 5 to 6, and Shift-clicking 12 adds 8 to 12.
                ' Existing flags are never cleared here, and with nothing flagged none of the
                ' three tests matches. The Shift test is an exact match, so Shift together with
                ' Ctrl falls through to the plain-click branch.
                If Control.ModifierKeys = Keys.Shift And e.Button <> Windows.Forms.MouseButtons.Right Then

                    '現在選択されている領域を探す
                    cc = -1
                    ss = 21
                    For s = 0 To 20
                        If Select_Row(s) Then
                            If (cc < 0) Then
                                cc = s
                            End If
                            If (cc >= 0) Then
                                ss = s
                            End If
                        End If
                    Next

                    If e.RowIndex < cc Then
                        For c = e.RowIndex To cc
                            Select_Row(c) = True
                        Next
                    End If
                    If e.RowIndex > cc And cc >= 0 And e.RowIndex < ss Then
                        For c = cc To e.RowIndex
                            Select_Row(c) = True
                        Next
                    End If
                    If e.RowIndex > ss Then
                        For c = ss To e.RowIndex
                            Select_Row(c) = True
                        Next
                    End If
                ElseIf Control.ModifierKeys = Keys.Control And e.Button <> Windows.Forms.MouseButtons.Right Then  'Ctrlキーを押している場合
                    '行ヘッダー選択状態の反転
                    Select_Row(e.RowIndex) = Not Select_Row(e.RowIndex)

                Else
                    '単独クリックの処理
                    If e.Button = Windows.Forms.MouseButtons.Right And Select_Row(e.RowIndex) = True Then
                        '右クリックでセル群が選択されている場合は選択状態の解除をしない
                    Else
                        ' A plain click leaves only the clicked row flagged. A right-click on a
                        ' row that is already flagged keeps the whole selection, so the context
                        ' menu acts on all of it.
                        For y = 0 To 20
                            Select_Row(y) = False
                        Next
                        Select_Row(e.RowIndex) = True
                    End If
                End If

                'すべて解除するときはdatagridviewのカレントセル情報を消さないと失敗する
                DataGridViewUserControl1.CurrentCell = Nothing
                ' The grid's selection is rebuilt from the flags: each cell's Selected value
                ' copies its row's flag.
                DataGridViewUserControl1.ClearSelection()
                For y = 0 To 20
                    For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        'テーブル選択時の色に変更
                        Me.DataGridViewUserControl1(x, y).Style.SelectionBackColor = Appsetting.SelectedCellColor(dataType)
                        Me.DataGridViewUserControl1(x, y).Selected = Select_Row(y)
                    Next
                Next

                'コンテキストメニュー表示
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' `e.X` and `e.Y` are relative to the clicked cell, so adding the cell's
                    ' display rectangle gives the point in grid coordinates. Row headers open
                    ' `ContextMenuStrip3`.
                    Me.ContextMenuStrip3.Show(DataGridViewUserControl1, DataGridViewUserControl1.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).X + e.X, DataGridViewUserControl1.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).Y + e.Y)
                End If

            End If

        Else    'e.ColumnIndex >= 0
            If e.RowIndex < 0 Then  '列ヘッダーの選択

                For y = 0 To 20
                    Select_Row(y) = False
                Next

                ' For columns, a Shift-click only extends outward. With columns 3 to 6 flagged,
                ' clicking 1 flags 1 to 6 and clicking 9 flags 6 to 9, while clicking 4 changes
                ' nothing. With none flagged, `ss` starts at SPDCOLUM and nothing is added.
                If Control.ModifierKeys = Keys.Shift And e.Button <> Windows.Forms.MouseButtons.Right Then

                    '現在選択されている領域を探す
                    cc = -1
                    ss = Appsetting.SPDCOLUM(dataType)
                    For z = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        If Select_Col(z) Then
                            If (cc < 0) Then
                                cc = z
                            End If
                            If (cc >= 0) Then
                                ss = z
                            End If
                        End If
                    Next

                    If e.ColumnIndex < cc Then
                        For c = e.ColumnIndex To cc
                            Select_Col(c) = True
                        Next
                    End If

                    If e.ColumnIndex > ss Then
                        For c = ss To e.ColumnIndex
                            Select_Col(c) = True
                        Next
                    End If

                ElseIf Control.ModifierKeys = Keys.Control And e.Button <> Windows.Forms.MouseButtons.Right Then 'Ctrlキーを押している場合
                    '列ヘッダー選択状態の反転
                    Select_Col(e.ColumnIndex) = Not Select_Col(e.ColumnIndex)
                Else
                    '単独クリックの処理
                    If e.Button = Windows.Forms.MouseButtons.Right And Select_Col(e.ColumnIndex) = True Then
                        '右クリックでセル群が選択されている場合は選択状態の解除をしない
                    Else
                        For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                            Select_Col(x) = False
                        Next
                        Select_Col(e.ColumnIndex) = True
                    End If
                End If
                'すべて解除するときはdatagridviewのカレントセル情報を消さないと失敗する
                DataGridViewUserControl1.CurrentCell = Nothing
                DataGridViewUserControl1.ClearSelection()
                For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    For y = 0 To 20
                        'テーブル選択時の色に変更
                        Me.DataGridViewUserControl1(x, y).Style.SelectionBackColor = Appsetting.SelectedCellColor(dataType)
                        ' Each cell copies its column's flag, the column counterpart of the row
                        ' rebuild above.
                        Me.DataGridViewUserControl1(x, y).Selected = Select_Col(x)
                    Next
                Next

                'コンテキストメニュー表示
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Column headers open `ContextMenuStrip2`.
                    Me.ContextMenuStrip2.Show(DataGridViewUserControl1, DataGridViewUserControl1.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).X + e.X, DataGridViewUserControl1.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).Y + e.Y)
                End If

            Else    'e.rowIndex >= 0  通常のセル領域の選択

                ' A click on a data cell drops both header modes. The grid's own cell selection
                ' then stands on its own, without the flag arrays.
                For y = 0 To 20
                    Select_Row(y) = False
                Next
                For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    Select_Col(x) = False
                Next

                'コンテキストメニュー表示
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Right-clicking an unselected cell makes it the current cell before the menu
                    ' opens. Right-clicking a selected cell leaves the existing selection as it
                    ' is, and the cell menu opens in both cases.
                    If DataGridViewUserControl1(e.ColumnIndex, e.RowIndex).Selected = False Then
                        Me.DataGridViewUserControl1.CurrentCell = Me.DataGridViewUserControl1(e.ColumnIndex, e.RowIndex)
                    End If
                    Me.ContextMenuStrip1.Show(DataGridViewUserControl1, DataGridViewUserControl1.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).X + e.X, DataGridViewUserControl1.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).Y + e.Y)
                End If
            End If
        End If

        refreshDisable = False          '再度Refresh(リフレッシュ)を許可する
        ' This is the single chart redraw that stands in for the per-cell refreshes suppressed
        ' above.
        chartForm_PictureBox5_Refresh() 'グラフ更新

    End Sub

    '****************************************************************************
    '                   TABLE FORM DATAGRIDVIEW1 CELL CHANGE
    '****************************************************************************
    'datagrid下記をreadonlyに設定しCELL COLORをここで変更するためここで色を変化させる
    Private Sub DataGridViewUserControl1_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        '編集禁止中なら操作無効
        If MonitorToolStripButton.Checked Then
            Exit Sub
        End If

        ' While the flag is set, a changed cell is neither recolored nor marked unsaved by this
        ' handler.
        If refreshDisable Then  'もし一度にまとめて値を増減されるのなら、この中で値を計算してから更新されるよう、最後に下の「chartForm_PictureBox5_Refresh()」を一度だけ実行する
            Exit Sub
        End If

        ' Header cells report negative indexes and are ignored. Any real cell change marks the map
        ' unsaved, recolors that one cell and redraws the chart.
        If (e.ColumnIndex >= 0) And (e.RowIndex >= 0) Then
            saveFlag = False
            DataGridViewUserControl1(e.ColumnIndex, e.RowIndex).Style.BackColor = Appsetting.igtocolor(DataGridViewUserControl1(e.ColumnIndex, e.RowIndex).Value, Appsetting.tableColor_saturation, dataType)
            chartForm_PictureBox5_Refresh() 'グラフ更新
        End If

    End Sub

    '****************************************************************************
    '                   TABLE FORM DATAGRIDVIEW1 CELL DATA ERROR
    '****************************************************************************
    'エラーメッセージが表示されないよう消すために追加
    Private Sub DataGridViewUserControl1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs)
        ' Attaching a handler to DataError stops the grid from showing its default error dialog
        ' for values it cannot convert.
        e.Cancel = False
    End Sub

    Private Sub DataGridViewUserControl1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)

        ' A rejected entry is handled in two steps: `CancelEdit` puts back the cell's previous
        ' text, and `e.Cancel` keeps focus in the cell.
        Dim dataGridView As DataGridView = CType(sender, DataGridView)

        Try
            ' Empty input is refused, so a cell can never be emptied by typing.
            If e.FormattedValue.ToString() = "" Then
                dataGridView.CancelEdit()
                e.Cancel = True
                Exit Sub
            End If
            ' The length limit counts characters, signs and points included. For example,
            ' "-12.3456" has 8 and is refused.
            If e.FormattedValue.ToString.Length > 7 Then
                dataGridView.CancelEdit()
                e.Cancel = True
                Exit Sub
            End If
            ' Visual Basic converts the text to Double for each comparison. With a minimum of 0
            ' and a maximum of 100, "120" is refused, and text that is not a number throws, which
            ' the Catch below treats as a refusal.
            If e.FormattedValue.ToString < Convert.ToDouble(ModelSetting.VALUE_MIN(dataType)) Or e.FormattedValue.ToString > Convert.ToDouble(ModelSetting.VALUE_MAX(dataType)) Then
                dataGridView.CancelEdit()
                e.Cancel = True
                Exit Sub
            End If
            ' The chart is redrawn once the typed value passes every check.
            chartForm_PictureBox5_Refresh()
        Catch ex As Exception
            dataGridView.CancelEdit()
            e.Cancel = True
        End Try

    End Sub


    Private Sub DataGridViewUserControl1_CellParsing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs)
        ' CellParsing runs for typed edits only, when the text is turned into the cell value and
        ' before that value is stored. The undo snapshot therefore holds the table as it was
        ' before the edit.
        saveUndoBuffer()    '現状のバッファ値をアンドゥ・バッファに保存する

    End Sub

    Private Sub DataGridViewUserControl1_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim dataGridView As DataGridView = CType(sender, DataGridView)
        ' Only the error text of the edited cell's row is cleared; errors on other rows are left
        ' unchanged.
        dataGridView.Rows(e.RowIndex).ErrorText = Nothing

    End Sub

End Class
