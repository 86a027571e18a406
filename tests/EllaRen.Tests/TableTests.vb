Imports System.Reflection

Public Class TableTests
    Private Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        ' Calls a non-public instance method such as OnMouseDown by reflection, so a test can
        ' drive the grid's or picture box's input handlers without a real mouse; a misspelt name
        ' makes GetMethod return Nothing and the call fails.
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ' A click on a cell, a row header (column -1), a column header (row -1) or the corner.
    Private Shared Sub ClickCell(ByVal map As TableForm, ByVal column As Integer, ByVal row As Integer, Optional ByVal button As MouseButtons = MouseButtons.Left)
        Dim grid As DataGridView = map.DataGridViewUserControl1
        ' A negative index means a header: 5 pixels from the grid's edge falls in the header band,
        ' otherwise the point is 5 pixels inside the shown cell, e.g. a column shown at X 150 is
        ' hit at 155.
        Dim x As Integer = If(column < 0, 5, grid.GetColumnDisplayRectangle(column, False).X + 5)
        Dim y As Integer = If(row < 0, 5, grid.GetRowDisplayRectangle(row, False).Y + 5)
        ' Down then click, the order in which a real click reaches the control, so handlers that
        ' start on mouse-down and finish on click both run.
        For Each method As String In {"OnMouseDown", "OnMouseClick"}
            Raise(grid, method, New MouseEventArgs(button, 1, x, y, 0))
        Next
    End Sub

    Private Shared Sub SelectCells(ByVal map As TableForm, ByVal ParamArray cells As Point())
        ' Clears first, so only the given cells end up selected; each Point is X = column, Y =
        ' row.
        map.DataGridViewUserControl1.ClearSelection()
        For Each c As Point In cells
            map.DataGridViewUserControl1(c.X, c.Y).Selected = True
        Next
    End Sub

    Private Shared Function Cell(ByVal map As TableForm, ByVal column As Integer, ByVal row As Integer) As Decimal
        ' CDec fails on a cell that holds text, such as a monitor cell showing a value and a
        ' bracketed figure.
        Return CDec(map.DataGridViewUserControl1(column, row).Value)
    End Function

    Private Shared Sub MenuClick(ByVal items As ToolStripItemCollection, ByVal text As String)
        ' First throws when no item has exactly this text, so a renamed menu item fails the test
        ' at once.
        items.Cast(Of ToolStripItem)().First(Function(i) i.Text = text).PerformClick()
    End Sub

    <Fact>
    Public Sub Value_edits_clamp_and_undo()
        Ui.Run(Sub()
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) 10D)
                   Dim undoRedo As ToolStripItem() = {map.UndoToolStripButton, map.RedoToolStripButton, map.UndoUToolStripMenuItem, map.RedoRToolStripMenuItem, map.UndoToolStripMenuItem, map.RedoToolStripMenuItem}
                   ' A new map has nothing to undo or redo, so all six undo and redo items,
                   ' toolbar and menus, start disabled.
                   Assert.True(undoRedo.All(Function(i) Not i.Enabled))
                   SelectCells(map, New Point(1, 1), New Point(2, 1))
                   map.ValueSetToolStripComboBox.Text = "20"
                   map.ValuesetToolStripButton.PerformClick()
                   ' The value goes only into the two selected cells; (3,1) keeps its 10, and
                   ' saveFlag is False after the edit.
                   Assert.Equal({20D, 20D, 10D}, {Cell(map, 1, 1), Cell(map, 2, 1), Cell(map, 3, 1)})
                   Assert.False(map.saveFlag)
                   MenuClick(map.IncreaseToolStripDropDownButton.DropDownItems, "+5")
                   MenuClick(map.DecreaseToolStripDropDownButton.DropDownItems, "-0.5")
                   ' +5 then -0.5 act on the same selection: 20 + 5 - 0.5 = 24.5.
                   Assert.Equal(24.5D, Cell(map, 2, 1))
                   For i As Integer = 1 To 3
                       MenuClick(map.IncreaseToolStripDropDownButton.DropDownItems, "+20")
                   Next
                   ' Three +20 steps go 24.5, 44.5, 64.5 and then past VALUE_MAX(2), so the third
                   ' is clamped to that maximum.
                   Assert.Equal(VALUE_MAX(2), Cell(map, 2, 1))
                   map.UndoToolStripButton.PerformClick()
                   map.UndoToolStripButton.PerformClick()
                   ' Each step is its own undo entry: two undos go from the clamped value to 64.5
                   ' and then 44.5, and one redo brings back 64.5.
                   Assert.Equal(44.5D, Cell(map, 2, 1))
                   map.RedoToolStripButton.PerformClick()
                   Assert.Equal(64.5D, Cell(map, 2, 1))
                   map.ValueSetToolStripComboBox.Text = "70"
                   map.ValuesetToolStripButton.PerformClick()
                   ' 70 lies above VALUE_MAX(2), so Set shows only the setting_value_over message,
                   ' which the watcher records, and leaves the cell at 64.5.
                   Assert.Equal({R.setting_value_over}, Ui.Messages)
                   Assert.Equal(64.5D, Cell(map, 2, 1))
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Magnification_and_complement_fill_the_selection()
        Ui.Run(Sub()
                   ' Four corners of a 5 by 3 block with 10 everywhere else; complement fills the
                   ' inside in linear steps both across and down.
                   Dim corners As New Dictionary(Of Point, Decimal) From {{New Point(0, 0), 3000D}, {New Point(4, 0), 2960D}, {New Point(0, 2), 2800D}, {New Point(4, 2), 2760D}}
                   Dim map As TableForm = Ui.NewMap(1, Function(x, y) If(corners.ContainsKey(New Point(x, y)), corners(New Point(x, y)), 10D))
                   SelectCells(map, (From x In Enumerable.Range(0, 5) From y In Enumerable.Range(0, 3) Select New Point(x, y)).ToArray())
                   ' a right click inside the selection keeps it for the cell menu
                   ClickCell(map, 2, 1, MouseButtons.Right)
                   ' Along the top row 3000 to 2960 over four columns is -10 a column, so (1,0) =
                   ' 2990; midway between (2,0) = 2980 and (2,2) = 2780 gives (2,1) = 2880; the
                   ' bottom row gives (3,2) = 2800 - 30 = 2770.
                   MenuClick(map.ContextMenuStrip1.Items, "補完")
                   ' A menu item clicked in code leaves the context menu open, so it is closed
                   ' before the next action.
                   map.ContextMenuStrip1.Close()
                   Assert.Equal({2990D, 2880D, 2770D}, {Cell(map, 1, 0), Cell(map, 2, 1), Cell(map, 3, 2)})
                   MenuClick(map.MagnificationsToolStripDropDownButton.DropDownItems, "x2.0")
                   ' x2.0 doubles only the still-selected block: 2880 becomes 5760, while (5,0)
                   ' outside it stays 10.
                   Assert.Equal({5760D, 10D}, {Cell(map, 2, 1), Cell(map, 5, 0)})
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Header_selection_inserts_and_deletes_rows_and_columns()
        Ui.Run(Sub()
                   ' Each cell holds column + row, so after a shift a cell's value tells which row
                   ' or column its content came from.
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) x + y)
                   ClickCell(map, -1, 5)
                   ' A row header click selects the whole row, 32 cells for this map type.
                   Assert.Equal(32, map.DataGridViewUserControl1.SelectedCells.Count)
                   map.InsertLineToolStripMenuItem.PerformClick()
                   ' Inserting at row 5 puts 0 there and pushes the rows down, so the old row 5
                   ' moves to row 6, the old row 19 lands in row 20 and the old last row is lost.
                   Assert.Equal({0D, 5D, 19D}, {Cell(map, 0, 5), Cell(map, 0, 6), Cell(map, 0, 20)})
                   ClickCell(map, -1, 5)
                   map.DeleteLineToolStripMenuItem.PerformClick()
                   ' Deleting row 5 pulls the rest up: row 5 holds 5 again, row 19 gets the old
                   ' row 20's 19, and the freed last row gets 0.
                   Assert.Equal({5D, 19D, 0D}, {Cell(map, 0, 5), Cell(map, 0, 19), Cell(map, 0, 20)})
                   ClickCell(map, 3, -1)
                   ' A column header click selects that column's 21 cells, rows 0 to 20.
                   Assert.Equal(21, map.DataGridViewUserControl1.SelectedCells.Count)
                   Dim selectCol As Boolean() = GetType(TableForm).GetField("Select_Col", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(map)
                   ' Select_Col flags the columns chosen by header clicks; setting flag 4 by
                   ' reflection makes the choice columns 3 and 4.
                   selectCol(4) = True ' as a shift-click on the next header does
                   map.DeleteColumnToolStripMenuItem.PerformClick()
                   ' With two columns gone, column 3 holds the old column 5's 5, column 29 the old
                   ' 31, and the freed columns at the end get 0.
                   Assert.Equal({5D, 31D, 0D}, {Cell(map, 3, 0), Cell(map, 29, 0), Cell(map, 30, 0)})
                   ClickCell(map, 3, -1)
                   map.InsertColumnToolStripMenuItem.PerformClick()
                   ' Inserting at column 3 puts 0 there and shifts the 5 to column 4.
                   Assert.Equal({0D, 5D}, {Cell(map, 3, 0), Cell(map, 4, 0)})
                   ClickCell(map, -1, -1)
                   ' The corner click selects the whole grid, 32 columns by 21 rows.
                   Assert.Equal(32 * 21, map.DataGridViewUserControl1.SelectedCells.Count)
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Copy_and_paste_a_row()
        Ui.Run(Sub()
                   ' Row 0 holds its column number and every other cell 1, so the pasted row
                   ' stands apart from the rest.
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) If(y = 0, x, 1D))
                   ClickCell(map, -1, 0)
                   map.CopyToolStripButton.PerformClick()
                   ClickCell(map, -1, 7)
                   map.PasteToolStripButton.PerformClick()
                   ' The copied row lands whole in row 7 as 0 to 31, while row 8 below stays 1, so
                   ' the paste fills only the selected row.
                   Assert.Equal(Enumerable.Range(0, 32).Select(Function(x) CDec(x)).ToArray(), Enumerable.Range(0, 32).Select(Function(x) Cell(map, x, 7)).ToArray())
                   Assert.Equal(1D, Cell(map, 5, 8))
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Cell_entry_out_of_range_is_refused()
        Ui.Run(Sub()
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) 10D)
                   Dim grid As DataGridView = map.DataGridViewUserControl1
                   ' 99 lies above the map's maximum and abc is not a number, so both are refused
                   ' and only 12.5 stays in (2,2).
                   For Each entry As String In {"99", "abc", "12.5"}
                       grid.CurrentCell = grid(2, 2)
                       grid.BeginEdit(True)
                       grid.EditingControl.Text = entry
                       grid.EndEdit()
                   Next
                   Assert.Equal(12.5D, CDec(grid(2, 2).Value))
                   grid.CurrentCell = grid(3, 3)
                   grid.BeginEdit(True)
                   grid.EditingControl.Text = "99"
                   grid.EndEdit()
                   ' The refused 99 leaves (3,3) at 10, and the undo that follows still acts on
                   ' the 12.5 typed into (2,2).
                   Assert.Equal(10D, CDec(grid(3, 3).Value))
                   ' the typed entry is undone, redone and undone again
                   For Each button As ToolStripButton In {map.UndoToolStripButton, map.RedoToolStripButton, map.UndoToolStripButton}
                       Assert.True(button.Enabled)
                       button.PerformClick()
                       ' The first undo already brings (2,2) back to 10, and redo brings back
                       ' 12.5.
                       Assert.Equal(If(button Is map.UndoToolStripButton, 10D, 12.5D), CDec(grid(2, 2).Value))
                   Next
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Zoom_hides_columns_and_new_resets_the_map()
        Ui.Run(Sub()
                   Dim map As TableForm = Ui.NewMap(0, Function(x, y) 5D)
                   map.ZoomOutToolStripButton.PerformClick()
                   ' Zoom out narrows column 1 to its minimum width while column 2 stays wider
                   ' than 20 pixels; zoom in widens column 1 again.
                   Assert.Equal(map.DataGridViewUserControl1.Columns(1).MinimumWidth, map.DataGridViewUserControl1.Columns(1).Width)
                   Assert.True(map.DataGridViewUserControl1.Columns(2).Width > 20)
                   map.ZoomInToolStripButton.PerformClick()
                   Assert.True(map.DataGridViewUserControl1.Columns(1).Width > 20)
                   map.FitToolStripButton.PerformClick()
                   ' Fit is a toggle and stays checked after the click.
                   Assert.True(map.FitToolStripButton.Checked)
                   map.NewToolStripButton.PerformClick()
                   ' New refills the grid with INIT_DATA(0), clears filename and puts the new-map
                   ' name in the window title.
                   Assert.Equal(INIT_DATA(0), Cell(map, 10, 10))
                   Assert.Equal("", map.filename)
                   Assert.Contains(R.newmapname, map.Text)
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Properties_edit_the_comment_and_the_graph_follows_edits()
        Ui.Run(Sub()
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) 10D)
                   Dim info As String = Nothing
                   ' The handler is queued before the click because the property dialog is modal;
                   ' the watcher hands the dialog to it once it is shown.
                   Ui.OnShown(Of propertyDialog)(Sub(f)
                                                     info = f.InfoLabel.Text
                                                     f.CommentTextBox.Text = "new comment"
                                                     f.OKButton.PerformClick()
                                                 End Sub)
                   map.InfoToolStripButton.PerformClick()
                   ' NewMap names the map "test", the type number and MAP_EXT, so type 2 is
                   ' expected to show as test2.egi.
                   Assert.Contains("File name: test2.egi", info)
                   Assert.Equal("new comment", map.comment)
                   Assert.Equal("new comment", map.CommentToolStripStatusLabel.Text)
                   ' The comment edit leaves saveFlag False, as a value edit does.
                   Assert.False(map.saveFlag)
                   map.GraphToolStripButton.PerformClick()
                   Dim chart As ChartForm = Ui.Children(Of ChartForm)().Single()
                   ' Pump lets the chart draw before the paint counter is attached, so only paints
                   ' after the edit are counted.
                   Ui.Pump(200)
                   Dim paints As Integer = 0
                   AddHandler chart.PictureBox5.Paint, Sub() paints += 1
                   SelectCells(map, New Point(0, 0))
                   MenuClick(map.IncreaseToolStripDropDownButton.DropDownItems, "+10")
                   Ui.Pump(200)
                   ' A +10 edit on the map repaints PictureBox5 of the open chart.
                   Assert.True(paints > 0)
                   Ui.CloseAll(Of TableForm)()
                   ' Closing the map also closes its chart.
                   Assert.Empty(Ui.Children(Of ChartForm)())
               End Sub)
    End Sub

    <Fact>
    Public Sub Dwell_points_are_chosen_with_the_mouse_and_set()
        Ui.Run(Sub()
                   ' Each of the 32 dwell values starts at 2.
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) 10D, 2D)
                   map.DwellToolStripButton.PerformClick()
                   Dim dwell As dwellForm = Ui.Children(Of dwellForm)().Single()
                   Ui.Pump(200)
                   Dim box As PictureBox = dwell.PictureBox1
                   Dim mouse = Sub(method As String, button As MouseButtons, x As Integer, y As Integer) Raise(box, method, New MouseEventArgs(button, 1, x, y, 0))
                   ' a drag over the whole graph selects every point
                   mouse("OnMouseDown", MouseButtons.Left, 0, 0)
                   mouse("OnMouseMove", MouseButtons.Left, box.Width - 1, box.Height - 1)
                   mouse("OnMouseUp", MouseButtons.Left, box.Width - 1, box.Height - 1)
                   ' The right mouse-up opens the context menu, which is closed again before the
                   ' value is set.
                   mouse("OnMouseUp", MouseButtons.Right, 10, 10)
                   dwell.ContextMenuStrip1.Close()
                   dwell.ValueSetToolStripComboBox.Text = "4.5"
                   dwell.ValueSetToolStripMenuItem.PerformClick()
                   ' Set writes 4.5 into every point the drag chose, all 32.
                   Assert.True(Enumerable.Range(0, 32).All(Function(i) CDec(map.subdata(i)) = 4.5D))
                   ' a click on point 3 selects it alone
                   Dim x3 As Integer = CInt(3 * (box.Width - 10) / 31)
                   Dim y45 As Integer = CInt((box.Height - 15) - 4.5 * (box.Height - 15) / 20)
                   mouse("OnMouseDown", MouseButtons.Left, x3, y45)
                   mouse("OnMouseUp", MouseButtons.Left, x3, y45)
                   Dim longer As ToolStripMenuItem = dwell.ContextMenuStrip1.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = SUB_INCREASEMENU_TEXT(2))
                   MenuClick(longer.DropDownItems, "+1")
                   ' Only point 3 moves to 5.5; its neighbours 2 and 4 stay at 4.5.
                   Assert.Equal({4.5D, 5.5D, 4.5D}, {CDec(map.subdata(2)), CDec(map.subdata(3)), CDec(map.subdata(4))})
                   ' a click away from the points clears the choice
                   mouse("OnMouseDown", MouseButtons.Left, x3, 2)
                   mouse("OnMouseUp", MouseButtons.Left, x3, 2)
                   MenuClick(longer.DropDownItems, "+1")
                   ' With no point chosen, +1 changes nothing and point 3 stays 5.5.
                   Assert.Equal(5.5D, CDec(map.subdata(3)))
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Current_cell_follows_the_ECU_and_monitor_averages_it()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Ecu.Rpm = 3000
                   Ui.Ecu.Throttle = 500
                   Ui.Ecu.Memory(&H2000 + 10 * &H800 + (10 * 32 + 6) * 2 + 1) = 125 ' 12.5 degrees
                   Ui.Connect()
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) 10D)
                   Ui.Pump(800)
                   Dim grid As DataGridView = map.DataGridViewUserControl1
                   ' Rpm 3000 and Throttle 500 fall on column 6 and row 10, whose headers take the
                   ' running colour.
                   Assert.Equal(RunHeaderColor(2), grid.Columns(6).HeaderCell.Style.BackColor)
                   Assert.Equal(RunHeaderColor(2), grid.Rows(10).HeaderCell.Style.BackColor)
                   Ui.Ecu.Rpm = 5000
                   Ui.Pump(800)
                   Assert.Equal(RunHeaderColor(2), grid.Columns(10).HeaderCell.Style.BackColor)
                   ' At 5000 rpm the mark moves to column 10, and column 6 goes back to the plain
                   ' header colour.
                   Assert.Equal(HeaderColor(2), grid.Columns(6).HeaderCell.Style.BackColor)
                   Ui.Ecu.Rpm = 3000
                   map.MonitorToolStripButton.PerformClick()
                   Ui.Pump(1000)
                   ' With monitor on, the cell shows its value, a line break and a bracketed
                   ' figure, so it no longer reads as a plain number.
                   Assert.StartsWith("12.5" & vbLf & "(", CStr(grid(6, 10).Value))
                   ' the averages stay while the link is down and go on while another map is written
                   Ui.Main.Disconnect()
                   Ui.Pump(500)
                   Dim shown As String = CStr(grid(6, 10).Value)
                   Assert.StartsWith("12.5" & vbLf & "(", shown)
                   Ui.Connect()
                   Ui.Main.WriteMapDatagrid(Ui.NewMap(3, Function(x, y) 1D))
                   ' Writing a map reports data_write_complete in a message box, which the watcher
                   ' records and answers with OK.
                   Assert.Equal({R.data_write_complete}, Ui.Messages)
                   Ui.Pump(800)
                   ' The bracketed figure has changed since the link dropped, so the averaging
                   ' went on after the reconnect.
                   Assert.NotEqual(shown, CStr(grid(6, 10).Value))
                   map.MonitorToolStripButton.PerformClick()
                   Assert.Equal(12.5D, CDec(grid(6, 10).Value))
                   Assert.Equal(0D, CDec(grid(5, 10).Value))
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub
    <Fact>
    Public Sub Page_setup_keeps_its_margins_for_the_print_preview()
        Ui.Run(Sub()
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) 10D)
                   Ui.OnDialog(Sub(d)
                                   Ui.DialogControl(Of TextBox)(d, "textbox_left").Text = "30"
                                   Ui.DialogControl(Of RadioButton)(d, "radio_landscape").Checked = True
                                   Ui.DialogControl(Of Button)(d, "button_ok").PerformClick()
                               End Sub)
                   map.PageSettingUToolStripMenuItem.PerformClick()
                   Try
                       ' 30 mm is 30 / 25.4 = 1.18 inches, stored as 118.
                       Assert.Equal(118, Global.EllaRen.My.MySettings.Default.printMarginLeft) ' 30 mm in hundredths of an inch
                       Assert.True(Global.EllaRen.My.MySettings.Default.printLandscape)
                       ' A second map's preview shows the same margin and orientation, so the page
                       ' setup is held in the settings rather than per map.
                       Dim other As TableForm = Ui.NewMap(3, Function(x, y) 1D)
                       Dim settings As Drawing.Printing.PageSettings = Nothing
                       Ui.OnShown(Of PrintPreviewDialog)(Sub(f)
                                                             Ui.Pump(500)
                                                             settings = f.Document.DefaultPageSettings
                                                             f.Close()
                                                         End Sub)
                       other.PreviewVToolStripMenuItem.PerformClick()
                       Assert.Equal(118, settings.Margins.Left)
                       Assert.True(settings.Landscape)
                       ' a print after the preview reaches the printer
                       Dim pdfs As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
                       ' The printer is expected to write each job as a file in the PDF folder
                       ' under the user profile, so one more file there shows the print arrived.
                       Dim count As Func(Of Integer) = Function() If(Directory.Exists(pdfs), Directory.GetFiles(pdfs).Length, 0)
                       Dim before As Integer = count()
                       Ui.OnDialog(Sub(d) Ui.DialogControl(Of Button)(d, "accept_button").PerformClick())
                       other.PrintPToolStripMenuItem.PerformClick()
                       Dim until As Date = Date.Now.AddSeconds(20)
                       ' Waits up to 20 seconds, pumping so the print can run on this thread, for
                       ' the file count to grow.
                       While count() = before And Date.Now < until
                           Ui.Pump(200)
                       End While
                       Assert.Equal(before + 1, count())
                       ' No message box appeared during the preview or the print.
                       Assert.Empty(Ui.Messages)
                   Finally
                       ' Restores the shared margin and orientation even when an assertion fails,
                       ' so later tests start from margin 100 and portrait.
                       Global.EllaRen.My.MySettings.Default.printMarginLeft = 100
                       Global.EllaRen.My.MySettings.Default.printLandscape = False
                       Ui.CloseAll(Of TableForm)()
                   End Try
               End Sub)
    End Sub
End Class
