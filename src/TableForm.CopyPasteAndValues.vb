' Keeps a numeric grid edited through menus and the clipboard. Displayed values are rounded down
' to half or tenth steps by dataType, and typed keys are filtered. Clipboard text is pasted as
' rows, columns or a block. Selected cells can be multiplied, raised, lowered or set. Each editing
' path saves an undo snapshot before writing, raises refreshDisable while it writes cells, clamps
' values to ModelSetting.VALUE_MIN/VALUE_MAX for the current dataType and recolours each changed
' cell with Appsetting.igtocolor; completed edits end with chartForm_PictureBox5_Refresh.
Imports System.Windows.Forms.DataGridViewCell

Partial Public Class TableForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the displayed value changes; the cell's Value keeps full precision. With the monitor
    ''' button unchecked the value is cast to Single and truncated toward zero. For dataType 0 or 1
    ''' this gives half steps: 3.74 becomes Truncate(7.48)/2 = 3.5. For dataType 2 or 3 it gives
    ''' tenths: 3.74 becomes 37/10 = 3.7. Negative values move toward zero, so -3.74 shows as -3.5
    ''' or -3.7. Other dataType values are shown as a Single without rounding.
    ''' </summary>
    Private Sub DataGridViewUserControl1_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)

        ' Empty cells are left as they are instead of being converted to a number.
        If e.Value Is Nothing Then
            Exit Sub
        End If

        If MonitorToolStripButton.Checked = False Then
            e.Value = CType(e.Value, Single)
            If dataType = 0 Or dataType = 1 Then
                e.Value = Math.Truncate(e.Value * 2) / 2
            ElseIf dataType = 2 Or dataType = 3 Then
                e.Value = Math.Truncate(e.Value * 10) / 10
            End If
        End If
    End Sub

    Private Sub DataGridViewUserControl1_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs)
        'DataGridViewのセル編集時にキーが押されたときのイベントハンドラを設定する
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            Dim dgv As DataGridView = CType(sender, DataGridView)
            'TextBox列の場合のイベントハンドラを設定する
            Dim tb As DataGridViewTextBoxEditingControl = _
                CType(e.Control, DataGridViewTextBoxEditingControl)
            ' The grid reuses one editing control for every edit, so the handler is removed before
            ' it is added; otherwise each edit would attach another copy.
            RemoveHandler tb.KeyPress, AddressOf dataGridViewTextBox_KeyPress
            AddHandler tb.KeyPress, AddressOf dataGridViewTextBox_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' Only the single key character is tested, not its position, so '.' and '-' may be typed
    ''' anywhere and more than once; values are checked when they are parsed elsewhere.
    ''' </summary>
    Private Sub dataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        'DataGridViewのセルの編集時にテキスト ボックスでキーが押されたときのイベントハンドラ
        '|--> 数値のみ入力を許す
        If _
            (e.KeyChar >= "0"c And e.KeyChar <= "9"c) Or _
            e.KeyChar = ControlChars.Back Or _
            (e.KeyChar = "."c) Or _
            e.KeyChar = "-" Then
        Else
            '押されたキーが 0～9、バックスペースでない場合は、イベントをキャンセルする
            e.Handled = True
        End If
    End Sub

    Private Sub CopyCToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripButton.Click, CopyToolStripMenuItem.Click, CopyCToolStripMenuItem.Click, CopyToolStripMenuItem2.Click, CopyToolStripMenuItem3.Click
        ' Uses the grid's own clipboard content for the selected cells, which includes
        ' tab-separated text that the paste handler below can read back.
        Clipboard.SetDataObject(DataGridViewUserControl1.GetClipboardContent)
    End Sub

    ''' <summary>
    ''' Pastes clipboard text split into lines by newline and into cells by tab. The first branch
    ''' runs with a selection. It fills fully selected rows, fills fully selected columns, or writes
    ''' a block from the top-left selected cell. The other branch runs when nothing is selected but
    ''' a current cell exists and writes whole rows downward from it. The grid is assumed to have
    ''' rows 0 to 20 and Appsetting.SPDCOLUM(dataType) columns.
    ''' </summary>
    Private Sub PasteVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripButton.Click, PastePToolStripMenuItem.Click, PasteToolStripMenuItem.Click, PasteToolStripMenuItem2.Click, PasteToolStripMenuItem3.Click
        Dim buf_decimal As Decimal
        Dim table As DataGridView
        Dim selects As Boolean()
        ' Indexed by row 0 to 20; an entry is True when every column of that row is selected.
        Dim select_colum(20) As Boolean
        Dim select_all_row As Integer = 0
        Dim select_all_colum As Integer = 0
        Dim buf_line As String()
        Dim i, j As Object
        Dim line_max, colum_max, colum_count, pasteCol, pasteRow As Integer
        Dim select_count_row, select_count_colum As Integer
        Dim buf_linetext As String
        Dim buf_coltext As String()

        ' Indexed by column; its upper bound SPDCOLUM gives one more element than there are
        ' columns.
        selects = New Boolean(Appsetting.SPDCOLUM(dataType)) {}
        Dim get_string As String = Clipboard.GetText()

        If String.IsNullOrEmpty(get_string) Then
            Exit Sub
        End If

        ' CRLF must be replaced before lone CR; in the other order each CRLF would become two LFs
        ' and create empty lines.
        get_string = get_string.Replace(vbCrLf, vbLf)
        get_string = get_string.Replace(vbCr, vbLf)

        ' Drops trailing newlines, such as the one spreadsheets add after the last row, so no
        ' empty final line is pasted.
        get_string = get_string.TrimEnd(New Char() {Microsoft.VisualBasic.ControlChars.Lf})
        buf_line = get_string.Split(New Char() {Microsoft.VisualBasic.ControlChars.Lf})

        buf_decimal = Nothing
        table = DataGridViewUserControl1

        ' The snapshot is taken before validation, so the early exits below still leave it saved
        ' even though nothing was pasted.
        saveUndoBuffer()

        If table.SelectedCells.Count >= 1 Or table.CurrentCell Is Nothing Then '連続複数選択

            ' Reached when there is neither a selection nor a current cell.
            If table.SelectedCells.Count = 0 Then
                MessageBox.Show(My.Resources.paste_notselect, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'ペースト開始位置を取得
            pasteCol = -1
            pasteRow = 0
            ' Scans rows 0 to 20, then columns, so the anchor is the top-most selected row and its
            ' left-most selected cell.
            For j = 0 To 20
                For i = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    If table.Item(i, j).selected Then
                        pasteCol = i
                        pasteRow = j
                        Exit For
                    End If
                Next
                If pasteCol >= 0 Then
                    Exit For
                End If
            Next

            'クリップボードの行列数とテキスト取得
            colum_max = 0
            ' colum_max totals the cells over all lines, while colum_count holds only the last
            ' line's count. For "1\t2\n3\t4" this gives colum_max 4, colum_count 2 and line_max 2.
            line_max = 0
            colum_count = 0
            For Each buf_linetext In buf_line
                buf_coltext = buf_linetext.Split(ControlChars.Tab)
                colum_count = 0
                For Each coltext In buf_coltext
                    colum_max = colum_max + 1
                    ' Empty cells are allowed. Any other unparsable cell stops the whole paste
                    ' before anything is written. Parsing uses the current culture and accepts
                    ' thousands separators and exponents, so "1,234.5" and "1e2" both pass.
                    If coltext = "" Then
                    ElseIf Decimal.TryParse(coltext, Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowTrailingWhite Or Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowThousands Or Globalization.NumberStyles.AllowExponent, Nothing, buf_decimal) = False Then

                        MessageBox.Show(My.Resources.paste_invaliddata + "(" + coltext + ")", My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub

                    End If
                    colum_count = colum_count + 1
                Next
                line_max = line_max + 1
            Next

            ' Row mode needs exactly one line holding SPDCOLUM cells. Column mode needs 21 cells
            ' in total with one cell on the last line, as with 21 single-value lines. Any other
            ' shape skips both checks and leaves both counters at 0, which selects block mode
            ' below.
            If (colum_max = Appsetting.SPDCOLUM(dataType)) And (line_max = 1) Then
                '縦で貼り付け
                For j = 0 To 20
                    ' A row counts as selected only when all SPDCOLUM of its cells are selected; a
                    ' partly selected row is ignored.
                    select_count_row = 0
                    For i = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        If table.Item(i, j).selected Then
                            select_count_row = select_count_row + 1
                        End If
                    Next
                    If select_count_row = Appsetting.SPDCOLUM(dataType) Then
                        select_colum(j) = True
                        select_all_row = select_all_row + 1
                    Else
                        select_colum(j) = False
                    End If
                Next
                ' A one-line paste of full width needs at least one fully selected row; otherwise
                ' nothing is written.
                If select_all_row = 0 Then
                    MessageBox.Show(My.Resources.paste_notline, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            ElseIf (colum_max = 21) And (colum_count = 1) Then
                '横で貼り付け
                For i = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    select_count_colum = 0

                    For j = 0 To 20
                        If table.Item(i, j).selected Then
                            select_count_colum = select_count_colum + 1
                        End If
                    Next
                    ' A column counts only when all 21 of its rows are selected.
                    If select_count_colum = 21 Then
                        selects(i) = True
                        select_all_colum = select_all_colum + 1
                    Else
                        selects(i) = False
                    End If
                Next
                If select_all_colum = 0 Then
                    MessageBox.Show(My.Resources.paste_notcolum, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            ' line_max and colum_max are reused from here on as the line and cell offsets within
            ' the clipboard text.
            line_max = 0
            ' refreshDisable is raised for the duration of the cell writes and lowered afterwards,
            ' the same bracket the other editing methods here use.
            refreshDisable = True

            For Each linetext In buf_line

                buf_coltext = linetext.Split(Microsoft.VisualBasic.ControlChars.Tab)
                colum_max = 0

                For Each coltext In buf_coltext

                    If coltext = "" Then
                    ElseIf Decimal.TryParse(coltext, Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowTrailingWhite Or Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowThousands Or Globalization.NumberStyles.AllowExponent, Nothing, buf_decimal) Then
                        ' Out-of-range values are clamped rather than rejected; if VALUE_MAX were
                        ' 100, a pasted 150 would be written as 100.
                        If buf_decimal < ModelSetting.VALUE_MIN(dataType) Then
                            buf_decimal = ModelSetting.VALUE_MIN(dataType)
                        End If
                        If buf_decimal > ModelSetting.VALUE_MAX(dataType) Then
                            buf_decimal = ModelSetting.VALUE_MAX(dataType)
                        End If
                        ' Row mode: the value at position colum_max in the single line goes into
                        ' column colum_max of every fully selected row, so one line is copied to
                        ' each of those rows.
                        If select_all_row > 0 Then
                            For i = 0 To 20
                                If select_colum(i) Then
                                    table.Item(colum_max, i).Value = buf_decimal
                                    table.Item(colum_max, i).Style.BackColor = Appsetting.igtocolor(buf_decimal, Appsetting.tableColor_saturation, dataType)
                                End If
                            Next

                        ElseIf select_all_colum > 0 Then

                            ' Column mode: the value from line line_max goes into row line_max of
                            ' every fully selected column.
                            For j = 0 To Appsetting.SPDCOLUM(dataType) - 1
                                If selects(j) Then
                                    table.Item(j, line_max).value = buf_decimal
                                    table.Item(j, line_max).style.backcolor = Appsetting.igtocolor(buf_decimal, Appsetting.tableColor_saturation, dataType)
                                End If
                            Next
                        Else

                            ' Block mode clips at the last column (SPDCOLUM - 1) and row 20. With
                            ' the anchor at row 19, a three-line paste writes only its first two
                            ' lines.
                            If (pasteCol + colum_max <= Appsetting.SPDCOLUM(dataType) - 1) And (pasteRow + line_max <= 20) Then
                                table(pasteCol + colum_max, pasteRow + line_max).Value = buf_decimal
                                table(pasteCol + colum_max, pasteRow + line_max).Style.BackColor = Appsetting.igtocolor(buf_decimal, Appsetting.tableColor_saturation, dataType)
                            End If
                        End If
                    End If
                    ' The offset also advances past empty cells, so an empty cell leaves its
                    ' target unchanged and later cells stay aligned.
                    colum_max = colum_max + 1
                Next

                line_max = line_max + 1
            Next

            refreshDisable = False

        Else 'シングルセルを選択している場合

            ' Single-cell branch: each line must hold exactly ColumnCount cells and fills a whole
            ' row, starting at the current row and moving down.
            pasteRow = table.CurrentCell.RowIndex

            For Each bufline In buf_line

                buf_coltext = bufline.Split(ControlChars.Tab)
                If buf_coltext.Length <> table.ColumnCount Then
                    'データの列数と貼付先のカラム数が異なるため、貼付が行えない場合
                    MessageBox.Show(My.Resources.paste_notcolum, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                Dim dataGridViewRow As DataGridViewRow = table.Rows(pasteRow)

                ' Only the first cell of a line is required to parse. A failure stops the paste
                ' here, but rows already written stay changed and the chart refresh at the end is
                ' not reached.
                If (Decimal.TryParse(buf_coltext(0), Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowTrailingWhite Or Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowThousands Or Globalization.NumberStyles.AllowExponent, Nothing, buf_decimal)) = False Then
                    MessageBox.Show(My.Resources.paste_invaliddata, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub

                Else

                    refreshDisable = True

                    For pasteCol = 0 To dataGridViewRow.Cells.Count - 1

                        ' After the first cell, any cell that fails to parse, empty ones included,
                        ' is written as 0 instead of stopping the paste.
                        If Decimal.TryParse(buf_coltext(pasteCol), Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowTrailingWhite Or Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowThousands Or Globalization.NumberStyles.AllowExponent, Nothing, buf_decimal) Then

                            If buf_decimal < ModelSetting.VALUE_MIN(dataType) Then
                                buf_decimal = ModelSetting.VALUE_MIN(dataType)
                            End If
                            If buf_decimal > ModelSetting.VALUE_MAX(dataType) Then
                                buf_decimal = ModelSetting.VALUE_MAX(dataType)
                            End If
                        Else
                            buf_decimal = 0
                        End If
                        dataGridViewRow.Cells(pasteCol).Value = buf_decimal
                        dataGridViewRow.Cells(pasteCol).Style.BackColor = Appsetting.igtocolor(buf_decimal, Appsetting.tableColor_saturation, dataType)
                    Next

                    refreshDisable = False

                    pasteRow = pasteRow + 1
                    ' Lines beyond the last grid row are dropped.
                    If (pasteRow >= table.RowCount) Then
                        Exit For
                    End If

                End If

            Next

        End If

        chartForm_PictureBox5_Refresh()

    End Sub

    ''' <summary>
    ''' The clicked item's text carries the factor, so one handler serves every magnification item.
    ''' </summary>
    Private Sub sub倍率変更_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim menu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        magnifications(menu)
    End Sub
    ''' <summary>
    ''' Multiplies every selected cell by the number in the menu text after its first character; a
    ''' text such as "*1.5" yields 1.5. The conversion uses the current culture. Values are clamped
    ''' to the dataType range after multiplying, and the colour is taken from the clamped value.
    ''' saveFlag is cleared before the undo snapshot, and cell_color_flag is set once all cells are
    ''' written.
    ''' </summary>
    Public Sub magnifications(ByVal menu As ToolStripMenuItem)

        Dim i As Object
        Dim dgv As DataGridView
        Dim min_value As Decimal = ModelSetting.VALUE_MIN(dataType)
        Dim max_value As Decimal = ModelSetting.VALUE_MAX(dataType)

        dgv = DataGridViewUserControl1
        saveFlag = False
        Call saveUndoBuffer()
        refreshDisable = True
        For i = 0 To dgv.SelectedCells.Count() - 1
            dgv.SelectedCells(i).Value = dgv.SelectedCells(i).Value * Convert.ToDecimal(menu.Text.Remove(0, 1))
            If dgv.SelectedCells(i).Value > max_value Then
                dgv.SelectedCells(i).Value = max_value
            End If
            If dgv.SelectedCells(i).Value < min_value Then
                dgv.SelectedCells(i).Value = min_value
            End If
            dgv.SelectedCells(i).Style.BackColor = Appsetting.igtocolor(dgv.SelectedCells(i).Value, Appsetting.tableColor_saturation, dataType)
        Next
        refreshDisable = False
        cell_color_flag = True
        chartForm_PictureBox5_Refresh()

    End Sub

    Private Sub sub増_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim menu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        increase(menu)
    End Sub

    ''' <summary>
    ''' Adds the number after the menu text's first character to every selected cell, then clamps
    ''' it. With VALUE_MAX 100, adding 0.5 to 99.8 stores 100.
    ''' </summary>
    Public Sub increase(ByVal menu As ToolStripMenuItem)
        saveFlag = False
        Call saveUndoBuffer()
        Dim i As Object
        Dim dgv As DataGridView
        Dim min_value As Decimal = ModelSetting.VALUE_MIN(dataType)
        Dim max_value As Decimal = ModelSetting.VALUE_MAX(dataType)

        dgv = DataGridViewUserControl1
        refreshDisable = True

        For i = 0 To dgv.SelectedCells.Count() - 1
            dgv.SelectedCells(i).Value = dgv.SelectedCells(i).Value + Convert.ToDecimal(menu.Text.Remove(0, 1))

            If dgv.SelectedCells(i).Value > max_value Then
                dgv.SelectedCells(i).Value = max_value
            End If
            If dgv.SelectedCells(i).Value < min_value Then
                dgv.SelectedCells(i).Value = min_value
            End If
            dgv.SelectedCells(i).Style.BackColor = Appsetting.igtocolor(dgv.SelectedCells(i).Value, Appsetting.tableColor_saturation, dataType)

        Next

        refreshDisable = False
        cell_color_flag = True

        chartForm_PictureBox5_Refresh()

    End Sub
    Private Sub sub減_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim menu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        decrease(menu)
    End Sub

    ''' <summary>
    ''' Subtracts the number after the menu text's first character from every selected cell. The
    ''' colour is set once from the unclamped result and set again after clamping, so the final
    ''' colour matches the stored value.
    ''' </summary>
    Public Sub decrease(ByVal menu As ToolStripMenuItem)

        Dim i As Object
        Dim dgv As DataGridView
        Dim min_value As Decimal = ModelSetting.VALUE_MIN(dataType)
        Dim max_value As Decimal = ModelSetting.VALUE_MAX(dataType)

        dgv = DataGridViewUserControl1
        saveFlag = False
        Call saveUndoBuffer()
        refreshDisable = True

        For i = 0 To dgv.SelectedCells.Count() - 1
            dgv.SelectedCells(i).Value = dgv.SelectedCells(i).Value - Convert.ToDecimal(menu.Text.Remove(0, 1))
            dgv.SelectedCells(i).Style.BackColor = Appsetting.igtocolor(dgv.SelectedCells(i).Value, Appsetting.tableColor_saturation, dataType)
            If dgv.SelectedCells(i).Value > max_value Then
                dgv.SelectedCells(i).Value = max_value
            End If
            If dgv.SelectedCells(i).Value < min_value Then
                dgv.SelectedCells(i).Value = min_value
            End If
            dgv.SelectedCells(i).Style.BackColor = Appsetting.igtocolor(dgv.SelectedCells(i).Value, Appsetting.tableColor_saturation, dataType)
        Next

        refreshDisable = False
        cell_color_flag = True

        chartForm_PictureBox5_Refresh()

    End Sub

    ''' <summary>
    ''' Sets every selected cell to the parsed text. A value outside the dataType range shows a
    ''' message and returns False before any undo snapshot or change. Text that fails to parse
    ''' returns True without changing anything.
    ''' </summary>
    Public Function ValueSet(ByVal valtext As String) As Boolean
        '値設定
        Dim numericValue As Decimal
        Dim i As Object
        Dim dgv As DataGridView
        Dim min_value As Decimal = ModelSetting.VALUE_MIN(dataType)
        Dim max_value As Decimal = ModelSetting.VALUE_MAX(dataType)

        If Decimal.TryParse(valtext, numericValue) Then

            dgv = DataGridViewUserControl1
            If numericValue > max_value Then
                numericValue = max_value
                MessageBox.Show(My.Resources.setting_value_over, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            ElseIf numericValue < min_value Then
                numericValue = min_value
                MessageBox.Show(My.Resources.setting_value_under, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            saveFlag = False
            Call saveUndoBuffer()
            refreshDisable = True

            For i = 0 To dgv.SelectedCells.Count() - 1
                dgv.SelectedCells(i).Value = numericValue
                dgv.SelectedCells(i).Style.BackColor = Appsetting.igtocolor(numericValue, Appsetting.tableColor_saturation, dataType)
            Next

            refreshDisable = False
            cell_color_flag = True

            chartForm_PictureBox5_Refresh()

        End If

        Return True
    End Function

End Class
