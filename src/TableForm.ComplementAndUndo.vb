' Handles the editing side of a map grid: a list of recently applied values, interpolation of a
' selected block, a timer that marks the cell matching the live nowrpm and nowtps readings, and a
' ten-slot undo/redo history. Every whole-grid loop covers SPDCOLUM(dataType) columns by rows 0 to
' 20. Edits call saveUndoBuffer before they write, and Undo and Redo copy whole grid snapshots in
' and out of tableUndo at slot tableUndoHistory, with tableRedoHistory as the upper limit for
' Redo. Bulk writes run with refreshDisable set, and afterwards cell_color_flag is set so the next
' Timer1 tick repaints the cell colors.
Partial Public Class TableForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applies the combo box text through ValueSet and, if it is accepted, records it as a recent
    ''' value at the front of the combo list and of both menus. The three lists are kept at matching
    ''' positions so that the same index is removed from each.
    ''' </summary>
    Private Sub ValuesetToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValuesetToolStripButton.Click, ChangeValueToolStripMenuItem.Click, SetValueToolStripMenuItem.Click
        Dim dselected As Decimal

        If ValueSetToolStripComboBox.Text = "" Then Exit Sub

        If Decimal.TryParse(ValueSetToolStripComboBox.Text, dselected) = False Then Exit Sub '数値でない
        ' A value that is not numeric, or that ValueSet refuses, is not added to the recent list.
        If ValueSet(ValueSetToolStripComboBox.Text) = False Then Exit Sub '範囲外の入力がされてる

        Dim index As Integer = -1
        ' A start index of -1 searches from the first item. The match compares text, not numbers,
        ' so "1" and "1.0" become separate entries.
        index = ValueSetToolStripComboBox.FindStringExact(ValueSetToolStripComboBox.Text, index)

        If index <> -1 Then Exit Sub 'すでに同じ値がある場合はリストに追加しない

        ValueSetToolStripComboBox.Items.Insert(0, ValueSetToolStripComboBox.Text)

        Dim sindex As New ToolStripMenuItem
        sindex.Text = ValueSetToolStripComboBox.Text
        Me.SetValueToolStripMenuItem.DropDownItems.Insert(0, sindex)
        ' Both new menu items share one handler, which applies the clicked item's own text.
        AddHandler sindex.Click, AddressOf ValuSetToolStripMenuItem_Click

        Dim cindex As New ToolStripMenuItem
        cindex.Text = ValueSetToolStripComboBox.Text
        Me.ChangeValueToolStripMenuItem.DropDownItems.Insert(0, cindex)
        AddHandler cindex.Click, AddressOf ValuSetToolStripMenuItem_Click

        ' Each call adds at most one entry, so the count can reach 9 only here. Removing index 8
        ' drops the oldest entry from all three lists and keeps eight.
        If ValueSetToolStripComboBox.Items.Count = 9 Then
            ValueSetToolStripComboBox.Items.RemoveAt(8)
            SetValueToolStripMenuItem.DropDownItems.RemoveAt(8)
            ChangeValueToolStripMenuItem.DropDownItems.RemoveAt(8)
        End If

    End Sub
    ''' <summary>
    ''' Applies a recent value. If the sender is a menu item its text is used, otherwise the combo
    ''' box text. The result of ValueSet is ignored here and the history list is not changed.
    ''' </summary>
    Private Sub ValuSetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim selected As String = ValueSetToolStripComboBox.Text
        Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        If item IsNot Nothing Then selected = item.Text
        Dim dselected As Decimal

        If selected = "" Then Exit Sub
        If Decimal.TryParse(selected, dselected) = False Then Exit Sub
        ValueSet(selected)
    End Sub

    ''' <summary>
    ''' Fills the selected cells by bilinear interpolation between the four corner cells of the
    ''' selection's bounding box. Those corners are read even if they are not part of the selection.
    ''' </summary>
    Private Sub ComplementToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With DataGridViewUserControl1
            Dim i As Object
            Dim maxy, minx, maxx, miny As Integer
            Dim x1, y1 As Integer

            Dim y10, y11, y1m As Decimal
            Dim x10, x11, z As Decimal
            Dim y0 As Decimal

            Dim VALUE_MIN As Decimal = ModelSetting.VALUE_MIN(dataType)
            Dim VALUE_MAX As Decimal = ModelSetting.VALUE_MAX(dataType)

            saveFlag = False
            ' The snapshot is taken before any cell changes, so Undo brings back the grid as it
            ' was before the interpolation.
            saveUndoBuffer()

            refreshDisable = True

            ' An empty selection makes Item(0) throw.
            miny = .SelectedCells.Item(0).RowIndex '選択範囲内の y max,min
            minx = .SelectedCells.Item(0).ColumnIndex '選択範囲内の x max,min
            maxy = miny
            maxx = minx
            For i = 1 To .SelectedCells.Count - 1 '選択範囲左上端のセルを特定
                If .SelectedCells.Item(i).RowIndex < miny Then miny = .SelectedCells.Item(i).RowIndex
                If .SelectedCells.Item(i).ColumnIndex < minx Then minx = .SelectedCells.Item(i).ColumnIndex
                If .SelectedCells.Item(i).RowIndex > maxy Then maxy = .SelectedCells.Item(i).RowIndex
                If .SelectedCells.Item(i).ColumnIndex > maxx Then maxx = .SelectedCells.Item(i).ColumnIndex
            Next

            y0 = .Item(minx, miny).Value
            y10 = .Item(maxx, miny).Value
            y1m = .Item(minx, maxy).Value
            y11 = .Item(maxx, maxy).Value

            For i = 0 To .SelectedCells.Count - 1 '選択範囲内のy値 補らん数値
                y1 = .SelectedCells.Item(i).RowIndex
                x1 = .SelectedCells.Item(i).ColumnIndex '選択範囲内の行列番号
                ' The four corner cells are the anchors, so they keep their values.
                If y1 = miny And x1 = minx Then
                    Continue For '! 端のセルは飛ばす
                ElseIf y1 = miny And x1 = maxx Then
                    Continue For
                ElseIf y1 = maxy And x1 = minx Then
                    Continue For
                ElseIf y1 = maxy And x1 = maxx Then
                    Continue For
                End If
                ' For a single column the left and right corners are the same cell, so each edge
                ' value is just that corner.
                If minx = maxx Then
                    x10 = y0
                    x11 = y1m
                Else
                    ' Linear interpolation along a row. For example, with minx=2, maxx=6, y0=10,
                    ' y10=18 and x1=4: 8/4*2+10 gives 14.
                    x10 = (y10 - y0) / (maxx - minx) * (x1 - minx) + y0 ' 補完計算
                    x11 = (y11 - y1m) / (maxx - minx) * (x1 - minx) + y1m
                End If
                If miny = maxy Then
                    z = x10
                Else
                    ' Interpolates between the top and bottom edge values. With x10=14, x11=22,
                    ' miny=0, maxy=4 and y1=1: 8/4*1+14 gives 16.
                    z = (x11 - x10) / (maxy - miny) * (y1 - miny) + x10
                End If


                ' Rounds to steps of 1/MAP_POINTADJUST. With a factor of 10, z=16.37 becomes
                ' CInt(163.7)=164 and so 16.4. CInt rounds halves to even, so 16.25 becomes 162
                ' and so 16.2.
                .SelectedCells.Item(i).Value = CInt(z * Appsetting.MAP_POINTADJUST(dataType)) / Appsetting.MAP_POINTADJUST(dataType)
                ' The color comes from the unrounded z.
                .SelectedCells.Item(i).Style.BackColor = Appsetting.igtocolor(z, Appsetting.tableColor_saturation, dataType)
            Next
            refreshDisable = False

            cell_color_flag = True
            chartForm_PictureBox5_Refresh()
        End With
    End Sub

    ''' <summary>
    ''' While commOK is set, maps the live readings to a cell and highlights its column, its row and
    ''' the cell itself. In monitor mode it also builds per-cell averages. When the link is down it
    ''' restores the plain table colors once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If My.Forms.Form1.commOK Then
            ' Rounds nowrpm to the nearest column. With a resolution of 500 and nowrpm of 1240:
            ' 1490\500 gives column 2.
            Dim x As Integer = (My.Forms.Form1.nowrpm + Appsetting.SPDRESOLUTION(dataType) / 2) \ Appsetting.SPDRESOLUTION(dataType)
            ' Higher nowtps gives a lower row index. Values 0 to 24 map to row 20, 25 to 74 to row
            ' 19, and 1000 to row 0.
            Dim y As Integer = 20 - (My.Forms.Form1.nowtps + 25) \ 50
            Dim igniter As Decimal

            If x > Appsetting.SPDCOLUM(dataType) - 1 Then x = Appsetting.SPDCOLUM(dataType) - 1
            If x < 0 Then x = 0
            If y > 20 Then y = 20
            If y < 0 Then y = 0

            If monitor_flag Then
                If dataType = 1 Then
                    ' Any dataType other than 1, 2 or 3 leaves igniter at 0, so nothing is
                    ' accumulated.
                    igniter = My.Forms.Form1.nowEcuInjecterOn / 2
                ElseIf dataType = 2 Then
                    igniter = My.Forms.Form1.nowECUigniter / 10
                    ' Scaled readings of 90 or more are set to 0 before clamping.
                    If igniter >= 90 Then igniter = 0
                ElseIf dataType = 3 Then
                    igniter = My.Forms.Form1.nowigniter / 10
                    If igniter >= 90 Then igniter = 0
                End If
                If igniter > ModelSetting.VALUE_MAX(dataType) Then igniter = ModelSetting.VALUE_MAX(dataType)
                If igniter < ModelSetting.VALUE_MIN(dataType) Then igniter = ModelSetting.VALUE_MIN(dataType)
                ' Samples are counted only when igniter is positive and nowrpm lies within 100 of
                ' x*500.
                If igniter > 0 And My.Forms.Form1.nowrpm < x * 500 + 100 And My.Forms.Form1.nowrpm > x * 500 - 100 Then '現在位置セル色替
                    monitor_count(x, y) += 1
                    monitor_total(x, y) += igniter
                    ' Shows the average truncated to one decimal, then the sample count. A total
                    ' of 45.37 over 3 samples gives 15.12, which is shown as "15.1" and, on the
                    ' next line, "(3)".
                    DataGridViewUserControl1.Item(x, y).Value = (Math.Truncate(monitor_total(x, y) / monitor_count(x, y) * 10) / 10).ToString("F1") & vbLf _
                     & "(" & monitor_count(x, y) & ")"
                    DataGridViewUserControl1.SuspendLayout()
                    chartForm_PictureBox5_Refresh()

                End If
                ' The paint order matters because later writes overwrite earlier ones: all cells
                ' are colored by count, then the current row and column, then the current cell.
                For i As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    For j As Integer = 0 To 20
                        DataGridViewUserControl1.Item(i, j).Style.BackColor = counttocolor(monitor_count(i, j), Appsetting.tableColor_saturation)
                    Next
                Next
                For j As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    If j = x Then
                        DataGridViewUserControl1.Columns.Item(j).HeaderCell.Style.BackColor = Appsetting.RunHeaderColor(dataType)
                    Else
                        DataGridViewUserControl1.Columns.Item(j).HeaderCell.Style.BackColor = Appsetting.HeaderColor(dataType)
                    End If
                    DataGridViewUserControl1.Item(j, y).Style.BackColor = counttocolor(monitor_count(j, y), Appsetting.statusColor_saturation)
                Next
                For j As Integer = 0 To 20
                    If j = y Then
                        DataGridViewUserControl1.Rows.Item(j).HeaderCell.Style.BackColor = Appsetting.RunHeaderColor(dataType)
                    Else
                        DataGridViewUserControl1.Rows.Item(j).HeaderCell.Style.BackColor = Appsetting.HeaderColor(dataType)
                    End If
                    DataGridViewUserControl1.Item(x, j).Style.BackColor = counttocolor(monitor_count(x, j), Appsetting.statusColor_saturation)
                Next
                DataGridViewUserControl1.Item(x, y).Style.BackColor = counttocolor(monitor_count(x, y), Appsetting.nowColor_saturation)
                DataGridViewUserControl1.ResumeLayout()

                Dim rect As Rectangle = DataGridViewUserControl1.GetCellDisplayRectangle(x, y, False)
                Dim cx As Integer = DataGridViewUserControl1.Location.X + DataGridViewUserControl1.RowHeadersWidth
                Dim cy As Integer = DataGridViewUserControl1.Location.Y + DataGridViewUserControl1.ColumnHeadersHeight
                Dim cw As Integer = DataGridViewUserControl1.Width - cx
                Dim rect2 As Rectangle = DataGridViewUserControl1.GetCellDisplayRectangle(x, y, False)
                Dim yt As Integer = (My.Forms.Form1.nowtps + 25) Mod 50
                Dim cey As Double = rect2.Y + rect2.Height - rect2.Height * yt / 50
                ' Keeps the marker within the grid area below the column headers.
                If cey < DataGridViewUserControl1.ColumnHeadersHeight Then cey = DataGridViewUserControl1.ColumnHeadersHeight
                If cey > DataGridViewUserControl1.Height Then cey = DataGridViewUserControl1.Height
                label1.Location = New Point(cx, cey + DataGridViewUserControl1.Location.Y)
                label1.Size = New Size(cw, 1)
                label1.BackColor = System.Drawing.Color.White

                ' The same offset worked out horizontally. With a resolution of 500 and nowrpm of
                ' 1240, xt is 490, which places the vertical line at 98% of the cell width.
                Dim xt As Double = (My.Forms.Form1.nowrpm + Appsetting.SPDRESOLUTION(dataType) / 2) Mod Appsetting.SPDRESOLUTION(dataType)
                Dim cex As Double = rect2.X + rect2.Width * xt / Appsetting.SPDRESOLUTION(dataType)
                If cex < DataGridViewUserControl1.RowHeadersWidth Then cex = DataGridViewUserControl1.RowHeadersWidth
                If cex > DataGridViewUserControl1.Width Then cex = DataGridViewUserControl1.Width
                label2.Location = New Point(cex, cy)
                label2.Size = New Size(1, DataGridViewUserControl1.Height - cy)
                ' The vertical line is white only inside the same ±100 window used for
                ' accumulating samples.
                If My.Forms.Form1.nowrpm < x * 500 + 100 And My.Forms.Form1.nowrpm < x * 500 + 100 And My.Forms.Form1.nowrpm > x * 500 - 100 Then
                    label2.BackColor = Drawing.Color.White
                Else
                    label2.BackColor = Drawing.Color.Black
                End If

            Else
                ' Outside monitor mode the repaint runs only when the cell has changed or an edit
                ' has set cell_color_flag. r_old and t_old hold the last highlighted cell.
                If x <> r_old Or y <> t_old Or cell_color_flag Then
                    DataGridViewUserControl1.SuspendLayout()
                    For i As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        For j As Integer = 0 To 20
                            DataGridViewUserControl1.Item(i, j).Style.BackColor = Appsetting.igtocolor(DataGridViewUserControl1.Item(i, j).Value, Appsetting.tableColor_saturation, dataType)
                        Next
                    Next
                    For j As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        If j = x Then
                            DataGridViewUserControl1.Columns.Item(j).HeaderCell.Style.BackColor = Appsetting.RunHeaderColor(dataType)
                        Else
                            DataGridViewUserControl1.Columns.Item(j).HeaderCell.Style.BackColor = Appsetting.HeaderColor(dataType)
                        End If
                        DataGridViewUserControl1.Item(j, y).Style.BackColor = Appsetting.igtocolor(DataGridViewUserControl1.Item(j, y).Value, Appsetting.statusColor_saturation, dataType)
                    Next
                    For j As Integer = 0 To 20
                        If j = y Then
                            DataGridViewUserControl1.Rows.Item(j).HeaderCell.Style.BackColor = Appsetting.RunHeaderColor(dataType)
                        Else
                            DataGridViewUserControl1.Rows.Item(j).HeaderCell.Style.BackColor = Appsetting.HeaderColor(dataType)
                        End If
                        DataGridViewUserControl1.Item(x, j).Style.BackColor = Appsetting.igtocolor(DataGridViewUserControl1.Item(x, j).Value, Appsetting.statusColor_saturation, dataType)
                    Next
                    DataGridViewUserControl1.Item(x, y).Style.BackColor = Appsetting.igtocolor(DataGridViewUserControl1.Item(x, y).Value, Appsetting.nowColor_saturation, dataType)
                    DataGridViewUserControl1.ResumeLayout()

                    r_old = x
                    t_old = y
                End If
            End If
            ' Cleared on every connected tick, so the disconnected branch repaints once after the
            ' link drops.
            cell_color_flag = False
        Else
            ' A monitoring map holds its averages as text and keeps them while the link is down.
            If cell_color_flag = False And Not monitor_flag Then
                For i As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    For j As Integer = 0 To 20
                        DataGridViewUserControl1.Item(i, j).Style.BackColor = Appsetting.igtocolor(DataGridViewUserControl1.Item(i, j).Value, Appsetting.tableColor_saturation, dataType)
                    Next
                Next
                For j As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    DataGridViewUserControl1.Columns.Item(j).HeaderCell.Style.BackColor = Appsetting.HeaderColor(dataType)
                Next
                For j As Integer = 0 To 20
                    DataGridViewUserControl1.Rows.Item(j).HeaderCell.Style.BackColor = Appsetting.HeaderColor(dataType)
                Next
                ' Stops the repaint from repeating on later disconnected ticks until the flag is
                ' cleared again.
                cell_color_flag = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the grid at the current slot and advances. tableUndo must have slots 0 to 9. From 0:
    ''' save into slot 0, redo limit 0, history 1. Undo then stores into slot 1 and restores slot 0.
    ''' Redo goes back to slot 1.
    ''' </summary>
    Public Sub saveUndoBuffer()
        With DataGridViewUserControl1

            For i As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                For j As Integer = 0 To 20
                    tableUndo(tableUndoHistory)(i, j) = .Item(i, j).Value
                Next
            Next
            ' When the history is full at slot 9, every slot moves down one and the oldest is
            ' lost. tableUndoHistory stays at 9, so slots 8 and 9 hold the same state until the
            ' next Undo overwrites slot 9.
            If tableUndoHistory + 1 > 9 Then
                For i As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    For j As Integer = 0 To 20
                        For k As Integer = 0 To 8
                            tableUndo(k)(i, j) = tableUndo(k + 1)(i, j)
                        Next
                    Next
                Next
            Else
                tableRedoHistory = tableUndoHistory
                tableUndoHistory += 1
            End If
        End With
        UndoUToolStripMenuItem.Enabled = True
        UndoToolStripMenuItem.Enabled = True
        ' A new edit starts a new branch of history, so the old redo states are no longer
        ' reachable.
        RedoRToolStripMenuItem.Enabled = False
        RedoToolStripMenuItem.Enabled = False
    End Sub

    ' The tool bar's Undo and Redo follow the Edit menu's.
    Private Sub UndoUToolStripMenuItem_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoUToolStripMenuItem.EnabledChanged, RedoRToolStripMenuItem.EnabledChanged
        UndoToolStripButton.Enabled = UndoUToolStripMenuItem.Enabled
        RedoToolStripButton.Enabled = RedoRToolStripMenuItem.Enabled
    End Sub

    ''' <summary>
    ''' Saves the current grid into its slot before stepping back so Redo can return to it. Undo is
    ''' disabled at slot 0, which keeps the index from going below zero.
    ''' </summary>
    Private Sub UndoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoToolStripMenuItem.Click, UndoUToolStripMenuItem.Click, UndoToolStripButton.Click

        With DataGridViewUserControl1
            For i As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                For j As Integer = 0 To 20
                    tableUndo(tableUndoHistory)(i, j) = .Item(i, j).Value
                Next
            Next
            tableUndoHistory -= 1
            refreshDisable = True
            For i As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                For j As Integer = 0 To 20
                    .Item(i, j).Value = tableUndo(tableUndoHistory)(i, j)
                    .Item(i, j).Style.BackColor = Appsetting.igtocolor(.Item(i, j).Value, Appsetting.tableColor_saturation, dataType)
                Next
            Next
            refreshDisable = False
            cell_color_flag = True
            chartForm_PictureBox5_Refresh()


            ' Redo remains possible while the slot is at or below the recorded redo limit.
            If tableUndoHistory <= tableRedoHistory Then
                RedoRToolStripMenuItem.Enabled = True
                RedoToolStripMenuItem.Enabled = True
            Else
                RedoRToolStripMenuItem.Enabled = False
                RedoToolStripMenuItem.Enabled = False
            End If

            If tableUndoHistory = 0 Then
                UndoUToolStripMenuItem.Enabled = False
                UndoToolStripMenuItem.Enabled = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Steps forward to the slot that Undo filled. The current grid is not saved first, because
    ''' that slot already holds it.
    ''' </summary>
    Private Sub RedoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RedoToolStripMenuItem.Click, RedoRToolStripMenuItem.Click, RedoToolStripButton.Click

        With DataGridViewUserControl1
            saveFlag = False
            tableUndoHistory += 1
            UndoUToolStripMenuItem.Enabled = True
            UndoToolStripMenuItem.Enabled = True
            refreshDisable = True
            For i As Integer = 0 To Appsetting.SPDCOLUM(dataType) - 1
                For j As Integer = 0 To 20
                    .Item(i, j).Value = tableUndo(tableUndoHistory)(i, j)
                    .Item(i, j).Style.BackColor = Appsetting.igtocolor(.Item(i, j).Value, Appsetting.tableColor_saturation, dataType)
                Next
            Next
            refreshDisable = False
            cell_color_flag = True
            chartForm_PictureBox5_Refresh()

            ' Once the slot passes tableRedoHistory, there is nothing newer to restore.
            If tableUndoHistory <= tableRedoHistory Then
                RedoRToolStripMenuItem.Enabled = True
                RedoToolStripMenuItem.Enabled = True
            Else
                RedoRToolStripMenuItem.Enabled = False
                RedoToolStripMenuItem.Enabled = False
            End If
        End With

    End Sub

    Private Sub TableForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Clears the current cell, so no cell is selected when the form first appears.
        DataGridViewUserControl1.CurrentCell = Nothing
    End Sub
End Class
