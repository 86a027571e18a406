' Handles the menu and toolbar commands of a table window that shows a 21-row grid of values, with
' a column count that depends on the data type. The commands cover deleting columns, resizing and
' zooming, live monitoring, new, save, write and verify, properties, the chart and dwell companion
' windows, and printing. Most commands change the grid in DataGridViewUserControl1 and then call
' chartForm_PictureBox5_Refresh or dwellForm_refresh so that open companion windows redraw from
' it. datagridresize derives row heights, column widths, fonts, status-bar widths and zoom-button
' states from the window size, zoom_size, tableForm_zoom and the monitor button, so commands that
' change these call it afterwards. saveFlag is False while there are unsaved edits, and the
' FormClosed handlers clear frmMDIchart and frmMDIdwell so that refresh calls skip closed windows.
Partial Public Class TableForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes every selected column by moving the columns to its right one place left across all
    ''' 21 rows, recolouring each moved cell, and filling the freed last column with 0. For example,
    ''' with 4 columns and column 1 selected, columns 2 and 3 move to 1 and 2, and column 3 becomes
    ''' 0.
    ''' </summary>
    Private Sub DeleteColumnToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteColumnToolStripMenuItem.Click
        Dim dgv As DataGridViewUserControl = DataGridViewUserControl1
        Dim x, cx, row As Object

        ' Marks the table as edited, so a later New asks before discarding it.
        saveFlag = False
        ' The snapshot is taken before anything moves, so undo restores the columns as they were.
        saveUndoBuffer()
        ' Keeps SelectionChanged from redrawing the chart while many cells are rewritten.
        refreshDisable = True
        ' Columns are taken from the right, so a selected column shifted into x is never skipped.
        For x = Appsetting.SPDCOLUM(dataType) - 1 To 0 Step -1
            If Select_Col(x) Then
                ' When this loop ends, cx holds the last column index, even when x is already the
                ' last column and the body never runs, so the lines below always clear the
                ' rightmost column.
                For cx = x To (Appsetting.SPDCOLUM(dataType) - 1 - 1)
                    For row = 0 To 20
                        dgv.Item(cx, row).value = dgv.Item(cx + 1, row).value
                        dgv.Item(cx, row).Style.BackColor = Appsetting.igtocolor(dgv.Item(cx, row).Value, Appsetting.tableColor_saturation, dataType)
                    Next row
                    ' Selection flags move with the data, so each flag stays with the column it
                    ' was set on.
                    Select_Col(cx) = Select_Col(cx + 1)
                Next cx
                For row = 0 To 20
                    dgv.Item(cx, row).value = 0
                    dgv.Item(cx, row).Style.BackColor = Appsetting.igtocolor(dgv.Item(cx, row).Value, Appsetting.tableColor_saturation, dataType)
                Next row
                Select_Col(cx) = False
            End If
        Next x
        refreshDisable = False
        cell_color_flag = True
        ' Clears the grid's own selection to match the row and column flags reset below.
        dgv.CurrentCell = Nothing
        dgv.ClearSelection()
        For row = 0 To 20
            Select_Row(row) = False
        Next row
        For x = 0 To Appsetting.SPDCOLUM(dataType) - 1
            Select_Col(x) = False
        Next x

        ' The chart is redrawn once, after refreshDisable is off, so it shows the final columns.
        chartForm_PictureBox5_Refresh()
    End Sub

    Private Sub TableForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        datagridresize()
    End Sub

    ''' <summary>
    ''' Lays out the grid from the client area: the height is split over 21 rows, the width over the
    ''' columns kept visible at zoom_size, and the leftover status-bar width is shared among four
    ''' labels. Returns without doing anything while the grid is not on the form.
    ''' </summary>
    Public Sub datagridresize()
        Dim cell_h As Single
        Dim font_size As Integer
        Dim new_h As Single
        Dim new_w As Single
        Dim dgvtotal_w As Integer

        If Me.Controls.Contains(DataGridViewUserControl1) = False Then
            Return
        End If
        ' Layout is suspended so the many row and column size changes below are applied together
        ' at ResumeLayout.
        DataGridViewUserControl1.SuspendLayout()

        new_h = CSng(Me.ClientSize.Height - Me.ToolStrip1.Height - Me.StatusStrip1.Height)
        ' The space left after the header and a 10-pixel margin is split over 21 rows, less 1
        ' pixel each. For new_h 553 and a header of 23, (553 - 23 - 10) / 21 - 1 is about 23.8,
        ' which rounds to 24.
        cell_h = ((new_h - DataGridViewUserControl1.ColumnHeadersHeight - 10) / 21) - 1
        ' The template gets the height before the 16-pixel floor below, which applies only outside
        ' fit mode.
        DataGridViewUserControl1.RowTemplate.Height = CInt(cell_h)

        ' One column in every 2^zoom_size is shown, so the usable width is divided by SPDCOLUM /
        ' 2^zoom_size, less 2 pixels for each other column in the group. For width 1000, row
        ' headers 50, 16 columns and zoom_size 1: 915 / 8 - 2 = 112.375.
        new_w = CSng((Me.ClientSize.Width - DataGridViewUserControl1.RowHeadersWidth - 35) / (Appsetting.SPDCOLUM(dataType) / (2 ^ zoom_size)) - ((2 ^ zoom_size) - 1) * 2)
        If tableForm_zoom = True Then
            ' In fit mode the font follows the column width at one point per 5 pixels, kept
            ' between 1 and 9, so a 30-pixel column gets 6 points.
            font_size = CInt(new_w / 5)
            If (font_size > 9) Then
                font_size = 9
            End If
            If (font_size < 1) Then
                font_size = 1
            End If
            DataGridViewUserControl1.DefaultCellStyle.Font = New System.Drawing.Font(DataGridViewUserControl1.DefaultCellStyle.Font.FontFamily, font_size, FontStyle.Regular)
            DataGridViewUserControl1.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            DataGridViewUserControl1.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font(DataGridViewUserControl1.DefaultCellStyle.Font.FontFamily, font_size, FontStyle.Regular)

        Else
            ' Outside fit mode, columns keep at least 45 pixels and rows 16, so the grid can end
            ' up larger than the window.
            If (new_w < 45) Then
                new_w = 45
            End If
            If (cell_h < 16) Then
                cell_h = 16
            End If
            ' Data types 0 and 1 use a 7-point cell font; every other type uses 8 points.
            Select Case dataType
                Case 0, 1
                    DataGridViewUserControl1.DefaultCellStyle.Font = New System.Drawing.Font(DataGridViewUserControl1.DefaultCellStyle.Font.FontFamily, 7, FontStyle.Regular)
                Case Else
                    DataGridViewUserControl1.DefaultCellStyle.Font = New System.Drawing.Font(DataGridViewUserControl1.DefaultCellStyle.Font.FontFamily, 8, FontStyle.Regular)
            End Select

            ' While monitoring, a cell holds a value and a count on two lines, so wrapping follows
            ' the monitor button.
            If MonitorToolStripButton.Checked = True Then
                DataGridViewUserControl1.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            Else
                DataGridViewUserControl1.DefaultCellStyle.WrapMode = DataGridViewTriState.False
            End If
            DataGridViewUserControl1.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font(DataGridViewUserControl1.DefaultCellStyle.Font.FontFamily, 7, FontStyle.Regular)
        End If
        ' Existing rows are resized one by one because RowTemplate only affects rows added later.
        For row = 0 To DataGridViewUserControl1.RowCount - 1
            DataGridViewUserControl1.Rows(row).Height = CInt(cell_h)
        Next row
        For col = 0 To DataGridViewUserControl1.ColumnCount - 1
            ' Columns that are not multiples of 2^zoom_size get their minimum width and are hidden,
            ' not removed, so column indexes stay the same at every zoom level.
            Dim mod0 As Double = col Mod (2 ^ zoom_size)
            If mod0 <> 0 Then
                DataGridViewUserControl1.Columns(col).Width = DataGridViewUserControl1.Columns(col).MinimumWidth
            Else
                DataGridViewUserControl1.Columns(col).Width = CInt(new_w)
            End If
        Next col
        DataGridViewUserControl1.ResumeLayout()

        'status bar
        dgvtotal_w = CInt(Me.ClientSize.Width - Me.ToolStripStatusLabel1.Width - Me.ToolStripStatusLabel2.Width - Me.ToolStripStatusLabel3.Width - Me.ToolStripStatusLabel6.Width)
        ' The width left after the four fixed labels is shared: three labels take 20% each, with
        ' at least 150 pixels, and the comment label gets the rest. With 1000 pixels that gives
        ' 200, 200, 200 and 400; with 600, each 120 is raised to 150 and the comment gets 150.
        Me.MapnameToolStripStatusLabel.Width = CInt(dgvtotal_w * 0.2)
        If (Me.MapnameToolStripStatusLabel.Width < 150) Then
            Me.MapnameToolStripStatusLabel.Width = 150
        End If
        Me.SaveDateToolStripStatusLabel.Width = CInt(dgvtotal_w * 0.2)
        If (Me.SaveDateToolStripStatusLabel.Width < 150) Then
            Me.SaveDateToolStripStatusLabel.Width = 150
        End If
        Me.WriteDateToolStripStatusLabel.Width = CInt(dgvtotal_w * 0.2)
        If (Me.WriteDateToolStripStatusLabel.Width < 150) Then
            Me.WriteDateToolStripStatusLabel.Width = 150
        End If
        Me.CommentToolStripStatusLabel.Width = dgvtotal_w - Me.MapnameToolStripStatusLabel.Width - Me.SaveDateToolStripStatusLabel.Width - Me.WriteDateToolStripStatusLabel.Width

        ' At zoom_size 0 every column is shown, so zoom-in is disabled there; zoom-out is disabled
        ' once ZOOM_MAX for the data type is reached.
        If zoom_size <= 0 Then
            ZoomInToolStripButton.Enabled = False
            ZoomOutToolStripButton.Enabled = True
        Else
            ZoomInToolStripButton.Enabled = True
            If zoom_size >= Appsetting.ZOOM_MAX(dataType) Then
                ZoomOutToolStripButton.Enabled = False
            Else
                ZoomOutToolStripButton.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws the chart when the selection changes, except during bulk edits that set
    ''' refreshDisable.
    ''' </summary>
    Private Sub DataGridViewUserControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If refreshDisable = False Then
            chartForm_PictureBox5_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Form1.WriteMapDatagrid does the write, and the label then shows whatever writedate holds
    ''' after that call.
    ''' </summary>
    Private Sub WriteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WriteToolStripMenuItem.Click, WriteToolStripButton.Click
        Form1.WriteMapDatagrid(Me)
        WriteDateToolStripStatusLabel.Text = writedate
    End Sub

    Private Sub VerifyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerifyToolStripMenuItem.Click, VerifyToolStripButton.Click
        Form1.VerifyMapDatagrid(Me)
    End Sub


    ''' <summary>
    ''' Toggles live monitoring. Starting needs Form1.commOK; it zeroes the accumulators, fills each
    ''' cell with a placeholder and adds two 1-pixel marker lines. Stopping puts each cell's average
    ''' into the grid and removes the markers.
    ''' </summary>
    Private Sub MonitorToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonitorToolStripButton.Click
        If MonitorToolStripButton.Checked = True Then
            monitor_flag = False
            For col = 0 To Appsetting.SPDCOLUM(dataType) - 1
                For row = 0 To 20
                    ' Cells with no samples get 0 instead of a division by zero; for example, a
                    ' total of 45 over 3 samples shows 15.
                    If (monitor_count(col, row) <> 0) Then
                        DataGridViewUserControl1.Item(col, row).Value = monitor_total(col, row) / monitor_count(col, row)
                    Else
                        DataGridViewUserControl1.Item(col, row).Value = 0
                    End If
                Next row
            Next col
            MonitorToolStripButton.Checked = False
            ' Outside fit mode, re-laying the grid after unchecking turns cell wrapping off again.
            datagridresize()
            Me.Controls.Remove(label1)
            Me.Controls.Remove(label2)
        Else
            If Form1.commOK = True Then
                ' ReDim without Preserve gives fresh zeroed arrays; because VB bounds are
                ' inclusive, they are SPDCOLUM + 1 by 22, one larger than the grid each way.
                ReDim monitor_count(Appsetting.SPDCOLUM(dataType), 21)
                ReDim monitor_total(Appsetting.SPDCOLUM(dataType), 21)
                MonitorToolStripButton.Checked = True
                monitor_flag = True
                For col = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    For row = 0 To 20
                        ' The placeholder has the two-line monitoring shape: a value, then a count
                        ' in brackets.
                        DataGridViewUserControl1.Item(col, row).Value = "0.0" & vbCr & "(" & 0 & ")"
                    Next row
                Next col
                ' Called after Checked is set so the layout turns wrapping on for the two-line
                ' cells.
                datagridresize()
                label1 = New Label
                label1.Location = New Point(0, 0)
                label1.Size = New Size(DataGridViewUserControl1.Width, 1)
                label1.BorderStyle = BorderStyle.None
                label1.BackColor = Color.Red
                Me.Controls.Add(label1)
                label1.BringToFront()
                label2 = New Label
                label2.Location = New Point(0, 0)
                label2.Size = New Size(1, DataGridViewUserControl1.Height)
                label2.BorderStyle = BorderStyle.None
                Me.Controls.Add(label2)
                label2.BringToFront()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Toggles fit mode, in which the font shrinks to fit the window instead of keeping minimum
    ''' cell sizes; both branches set the flag before re-laying the grid.
    ''' </summary>
    Private Sub FitToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FitToolStripButton.Click
        If FitToolStripButton.Checked = True Then
            FitToolStripButton.Checked = False
            tableForm_zoom = False
            Me.datagridresize()
        Else
            tableForm_zoom = True
            FitToolStripButton.Checked = True
            datagridresize()
        End If
    End Sub

    ''' <summary>
    ''' Maps a count to a fully opaque colour on a hue scale: 0 gives blue, 10 green, and 20 or more
    ''' red. Lower saturation raises the smallest channel toward 255, giving paler colours. Math.Abs
    ''' makes a negative count act like its positive value.
    ''' </summary>
    Private Function counttocolor(ByVal num As Integer, ByVal saturation As Integer) As System.Drawing.Color
        Dim tHue As Single
        Dim temp As Single
        Dim Hi As Integer
        Dim Ls As Single
        Dim d As Integer
        Dim e As Integer
        Dim f As Integer
        Dim dom_min As Integer
        Dim dom_max As Integer
        dom_min = 0
        dom_max = 20
        If num > dom_max Then
            num = dom_max
        End If
        Dim r As Single = 255
        Dim Vmax As Single = 255
        ' Ls is the hue in degrees, from 240 at num 0 down to 0 at num 20; for num 5 it is 240 - 5
        ' / 20 * 240 = 180.
        Ls = CSng(240 - (((Math.Abs(num - dom_min)) / (dom_max - dom_min)) * 240))
        ' Hi is the 60-degree sector of the hue and temp is how far into it the hue lies; for Ls
        ' 180, Hi is 3 and temp is 0.
        Hi = CInt((Int(Math.Floor(Ls / 60)) Mod 6))
        temp = CSng(Ls / 60 - Math.Floor(Ls / 60))
        ' d, e and f are HSV-to-RGB channels at full brightness. With saturation 255 and temp 0, d
        ' is 0, e is 255 and f is 0, so sector 3 returns (0, 255, 255), which is cyan.
        d = CInt(Int(Math.Round(Vmax * (1 - (saturation / 255))))) '最小
        e = CInt(Int(Math.Round(Vmax * (1 - (saturation / 255 * temp))))) '上昇
        f = CInt(Int(Math.Round(Vmax * (1 - (saturation / 255 * (1 - temp)))))) '下降
        Select Case Hi
            Case 0
                Return Color.FromArgb(r, Vmax, f, d)
            Case 1
                Return Color.FromArgb(r, e, Vmax, d)
            Case 2
                Return Color.FromArgb(r, d, Vmax, f)
            Case 3
                Return Color.FromArgb(r, d, e, Vmax)
            Case 4
                Return Color.FromArgb(r, f, d, Vmax)
            Case 5
                Return Color.FromArgb(r, Vmax, d, e)
            Case Else
                Return Color.FromArgb(r, Vmax, f, d)
        End Select
    End Function


    ''' <summary>
    ''' Starts an empty table. It clears the file names, dates and comment, sets version and model
    ''' to the built-in constants, and fills the grid with INIT_DATA and subdata with INIT_SUBDATA
    ''' for the current data type.
    ''' </summary>
    Private Sub NewNToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewNToolStripMenuItem.Click, NewToolStripButton.Click
        Dim row, col As Integer

        ' Unsaved edits must be confirmed with OK; Cancel leaves everything as it was.
        If saveFlag = False Then
            If MessageBox.Show(My.Resources.nosaveopen_message, My.Resources.messagebox_warning, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If
        filename = ""
        fullpathname = ""
        writedate = ""
        savedate = ""
        version = DATAFILEVER
        model = DATAMODEL
        comment = ""
        For row = 0 To 20
            For col = 0 To Appsetting.SPDCOLUM(dataType) - 1
                DataGridViewUserControl1.Item(col, row).Value = Appsetting.INIT_DATA(dataType)
            Next col
        Next row
        For col = 0 To Appsetting.SPDCOLUM(dataType) - 1
            subdata(col) = Appsetting.INIT_SUBDATA(dataType)
        Next col

        ' A fresh table counts as saved, so another New right after does not prompt.
        saveFlag = True

        formTitleSet()
        SaveAsAToolStripMenuItem.Enabled = True
        ' fullpathname was just emptied, so plain Save is disabled here until Save As gives the
        ' table a path.
        If fullpathname <> "" Then
            SaveSToolStripMenuItem.Enabled = True
            SaveToolStripButton.Enabled = True
        Else
            SaveSToolStripMenuItem.Enabled = False
            SaveToolStripButton.Enabled = False
        End If

        ' Both companion windows redraw from the reset grid.
        chartForm_PictureBox5_Refresh()
        dwellForm_refresh()
    End Sub

    ''' <summary>
    ''' The toolbar Save button is wired here too, so it always goes through Save As. Afterwards,
    ''' plain Save is enabled only if fullpathname holds a path.
    ''' </summary>
    Private Sub SaveAsAToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveAsAToolStripMenuItem.Click, SaveToolStripButton.Click
        Form1.saveMapAsfile(Me)
        SaveAsAToolStripMenuItem.Enabled = True
        If fullpathname <> "" Then
            SaveSToolStripMenuItem.Enabled = True
            SaveToolStripButton.Enabled = True
        Else
            SaveSToolStripMenuItem.Enabled = False
            SaveToolStripButton.Enabled = False
        End If
        formTitleSet()
    End Sub

    ''' <summary>
    ''' Saves to the current path; the checks in this file enable this item only while fullpathname
    ''' is not empty.
    ''' </summary>
    Private Sub SaveSToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveSToolStripMenuItem.Click
        Form1.saveMAPfile(fullpathname, Me)
        SaveAsAToolStripMenuItem.Enabled = True
        If fullpathname <> "" Then
            SaveSToolStripMenuItem.Enabled = True
            SaveToolStripButton.Enabled = True
        Else
            SaveSToolStripMenuItem.Enabled = False
            SaveToolStripButton.Enabled = False
        End If
        formTitleSet()
    End Sub

    ''' <summary>
    ''' Opens the property dialog modally with this form as its parent. On OK, the status bar shows
    ''' the first 20 characters of comment with carriage returns removed, so it fits on one line.
    ''' </summary>
    Private Sub PropertyPToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropertyPToolStripMenuItem.Click, InfoToolStripButton.Click
        Dim p As propertyDialog

        p = New propertyDialog
        p.frmParent = Me
        If p.ShowDialog = DialogResult.OK Then
            CommentToolStripStatusLabel.Text = Strings.Left(comment.Replace(vbCr, ""), 20)
        End If
        ' Disposed explicitly because a form shown with ShowDialog is not disposed when it closes.
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Zooming in lowers zoom_size toward 0, and each step halves the spacing between shown
    ''' columns.
    ''' </summary>
    Private Sub ZoomInToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomInToolStripButton.Click
        zoom_size -= 1
        If (zoom_size <= 0) Then
            zoom_size = 0
        End If
        datagridresize()
    End Sub

    ''' <summary>
    ''' Zooming out raises zoom_size up to ZOOM_MAX for the data type; at zoom_size 2, only every
    ''' fourth column keeps its width.
    ''' </summary>
    Private Sub ZoomOutToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomOutToolStripButton.Click
        zoom_size += 1
        If (zoom_size >= Appsetting.ZOOM_MAX(dataType)) Then
            zoom_size = Appsetting.ZOOM_MAX(dataType)
        End If
        datagridresize()
    End Sub

    ''' <summary>
    ''' The menu item and toolbar button share this handler and keep equal Checked states. Opening
    ''' creates a new ChartForm as a sibling MDI child, linked back to this table with its data
    ''' type; closing calls Close, which also runs chartform_closed.
    ''' </summary>
    Private Sub GraphToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphToolStripMenuItem.Click, GraphToolStripButton.Click
        If GraphToolStripMenuItem.Checked = True Then
            GraphToolStripMenuItem.Checked = False
            GraphToolStripButton.Checked = False
            frmMDIchart.Close()
        Else
            GraphToolStripMenuItem.Checked = True
            GraphToolStripButton.Checked = True
            frmMDIchart = New ChartForm
            frmMDIchart.MdiParent = Me.MdiParent
            frmMDIchart.datatype = dataType
            frmMDIchart.frmMDItable = Me
            frmMDIchart.Show()

            ' This handler clears the checks and frmMDIchart however the chart window is closed,
            ' including by the user.
            AddHandler frmMDIchart.FormClosed, AddressOf chartform_closed
        End If
    End Sub

    Public Sub chartForm_PictureBox5_Refresh()
        ' Does nothing while no chart window is open, since frmMDIchart is Nothing before opening
        ' and after closing.
        If frmMDIchart IsNot Nothing = True Then
            frmMDIchart.PictureBox5.Refresh()
        End If
    End Sub

    Private Sub chartform_closed(ByVal sender As Object, ByVal e As EventArgs)
        GraphToolStripMenuItem.Checked = False
        GraphToolStripButton.Checked = False
        frmMDIchart = Nothing
    End Sub

    Private Sub CloseCToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseCToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same toggle as the graph command, for the dwell window; here Close runs only if frmMDIdwell
    ''' is not Nothing.
    ''' </summary>
    Private Sub DwellToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DwellToolStripMenuItem.Click, DwellToolStripButton.Click
        If DwellToolStripMenuItem.Checked = True Then
            DwellToolStripMenuItem.Checked = False
            DwellToolStripButton.Checked = False
            If frmMDIdwell IsNot Nothing = True Then
                frmMDIdwell.Close()
            End If
        Else
            DwellToolStripMenuItem.Checked = True
            DwellToolStripButton.Checked = True
            frmMDIdwell = New dwellForm
            frmMDIdwell.MdiParent = Me.MdiParent
            frmMDIdwell.datatype = dataType
            frmMDIdwell.frmMDItable = Me
            frmMDIdwell.Show()

            AddHandler frmMDIdwell.FormClosed, AddressOf dwellForm_closed
        End If
    End Sub

    Private Sub dwellForm_closed(ByVal sender As Object, ByVal e As EventArgs)
        DwellToolStripMenuItem.Checked = False
        DwellToolStripButton.Checked = False
        frmMDIdwell = Nothing
    End Sub

    ''' <summary>
    ''' Skips the redraw while no dwell window is open.
    ''' </summary>
    Private Sub dwellForm_refresh()
        If frmMDIdwell IsNot Nothing = True Then
            frmMDIdwell.PictureBox1.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Brings forward whichever companion windows are open, then activates this table so it has the
    ''' focus.
    ''' </summary>
    Private Sub childToolStripStatuslabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If frmMDIchart IsNot Nothing Then
            frmMDIchart.BringToFront()
        End If
        If frmMDIdwell IsNot Nothing Then
            frmMDIdwell.BringToFront()
        End If
        Me.Activate()
    End Sub

    '印刷
    Private Sub PreviewVToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviewVToolStripMenuItem.Click
        ' Preview uses the shared pd document, named after the table's file.
        Dim ppd As PrintPreviewDialog = New PrintPreviewDialog

        pd.DocumentName = filename
        ppd.Document = pd
        ' Mono's preview and print dialogs leave their own print controller on pd; Windows puts
        ' the document's back, so here it is put back too.
        Dim controller As Drawing.Printing.PrintController = pd.PrintController
        ppd.ShowDialog()
        pd.PrintController = controller
        ppd.Dispose()
    End Sub

    Private Sub PrintPToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintPToolStripMenuItem.Click
        Dim pDialog As PrintDialog = New PrintDialog

        pd.DocumentName = filename
        pDialog.Document = pd
        ' As in preview, the print controller is saved before the dialog and put back afterwards,
        ' whether or not anything was printed.
        Dim controller As Drawing.Printing.PrintController = pd.PrintController
        If (pDialog.ShowDialog() = DialogResult.OK) Then
            ' Printing happens only on OK, using the settings chosen in the dialog, which are
            ' stored on pd.
            pd.Print()
        End If
        pd.PrintController = controller
    End Sub

    ''' <summary>
    ''' Edits pd's page settings in place; on OK, the margins and orientation are also copied into
    ''' My.Settings so they last between runs.
    ''' </summary>
    Private Sub PageSettingUToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageSettingUToolStripMenuItem.Click
        Dim psdia As PageSetupDialog = New PageSetupDialog()

        ' EnableMetric lets the dialog show millimetres, while the stored Margins values stay in
        ' hundredths of an inch, the unit PageSettings uses.
        psdia.EnableMetric = True
        psdia.Document = pd
        If (psdia.ShowDialog() = DialogResult.OK) Then
            My.Settings.printMarginRight = psdia.PageSettings.Margins.Right
            My.Settings.printMarginLeft = psdia.PageSettings.Margins.Left
            My.Settings.printMarginTop = psdia.PageSettings.Margins.Top
            My.Settings.printMarginBottom = psdia.PageSettings.Margins.Bottom
            My.Settings.printLandscape = psdia.PageSettings.Landscape
        End If
    End Sub
End Class
