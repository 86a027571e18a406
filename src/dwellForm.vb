' A graph editor form that draws the row of values in frmMDItable.subdata (indexes 0 to t_max) as
' a polyline over a grid, and lets the user select points and change their values. Load reads the
' Y range, the point count and the increase/decrease menu entries from per-datatype tables. Paint
' maps values to pixels and records each point's pixel centre in Marker_X/Marker_Y; the mouse
' handlers hit-test against those positions to fill Marker_Select. The menu handlers write clamped
' values into subdata for the selected points, clear saveFlag and repaint through submenu. Window
' position and size are read from the TableForm on load and written back to it on close.
Imports System.Windows.Forms
Public Class dwellForm
    ''' <summary>
    ''' Beg_P is the press point, used for the 3-pixel dead zone and as one corner of the final
    ''' selection rectangle; Mov_P is the last drag point.
    ''' </summary>
    Private Beg_P As Point
    Private Mov_P As Point
    ''' <summary>
    ''' ptFrom and ptTo are the corners, in PictureBox coordinates, of the dashed frame currently
    ''' drawn on screen.
    ''' </summary>
    Private ptFrom, ptTo As Point
    ''' <summary>
    ''' On_Drag is true from a left press until release. On_Drag_OutofArea becomes true once the
    ''' pointer leaves the dead zone, which is what separates a drag from a click.
    ''' </summary>
    Private On_Drag, On_Drag_OutofArea As Boolean
    ''' <summary>
    ''' Index of the point whose value the hover tooltip shows, so the tip is only replaced when the
    ''' index changes.
    ''' </summary>
    Private Target_Index As Integer

    ''' <summary>
    ''' The Y range both scales the plot and clamps every edited value.
    ''' </summary>
    Public y_max As Single
    Public y_min As Single
    ''' <summary>
    ''' t_max is the last valid index into subdata and the marker arrays, one less than the SPDCOLUM
    ''' count.
    ''' </summary>
    Public t_max As Single
    ''' <summary>
    ''' Left and top offset of the plot rectangle; every plot and hit-test calculation adds them.
    ''' </summary>
    Private graph_x As Single
    Private graph_y As Single
    Private tooltip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Control that the menu handlers repaint after an edit. It is set on right-button release,
    ''' before the context menu opens.
    ''' </summary>
    Private submenu As Object
    ''' <summary>
    ''' Index of the point hit by the last plain click, or -1 when empty space was clicked.
    ''' </summary>
    Private clickposition As Integer
    Public notchangeflag As Boolean
    Private renderflag As Boolean
    ''' <summary>
    ''' Pixel centres from the last paint, plus the selection state of each point.
    ''' </summary>
    Private Marker_X() As Single
    Private Marker_Y() As Single
    Private Marker_Select() As Boolean

    'Properties-----------------------------------------------------------------
    Public Property datatype() As Integer
    Public Property frmMDItable() As TableForm

    '----------------------------------------------------------------------------
    Private Sub dwellForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Only normal-state bounds are saved, so minimized or maximized geometry never reaches the
        ' values that Load restores.
        If Me.WindowState = FormWindowState.Normal Then
            frmMDItable.dwellForm_x = Me.Location.X
            frmMDItable.dwellForm_y = Me.Location.Y
            frmMDItable.dwellForm_w = Me.Size.Width
            frmMDItable.dwellForm_h = Me.Size.Height
        End If
    End Sub


    Public Sub formTitleSet()
        ' An empty file name marks a new map, so the title uses the per-datatype map name plus the
        ' new-map resource text.
        If frmMDItable.filename = "" Then '新規作成の場合
            Me.Text = MAP_NAME(datatype) & My.Resources.newmapname & " - " & SUBFORM_TITLE(datatype)
        Else
            Me.Text = frmMDItable.filename & " - " & SUBFORM_TITLE(datatype)
        End If
    End Sub

    Private Sub dwellForm_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        'Pictureboxのダブルバッファリング
        Dim t As Type = GetType(PictureBox)
        Dim p As System.Reflection.PropertyInfo = t.GetProperty( _
            "DoubleBuffered", _
            System.Reflection.BindingFlags.NonPublic _
            Or System.Reflection.BindingFlags.Instance)
        p.SetValue(Me.PictureBox1, True, Nothing)

        Me.Location = New System.Drawing.Point(frmMDItable.dwellForm_x, frmMDItable.dwellForm_y)
        Me.Size = New System.Drawing.Size(frmMDItable.dwellForm_w, frmMDItable.dwellForm_h)
        formTitleSet()

        notchangeflag = False
        tooltip1 = New System.Windows.Forms.ToolTip

        y_max = Convert.ToSingle(SUBFORM_Y_MAX(datatype))
        y_min = Convert.ToSingle(SUBFORM_Y_MIN(datatype))
        t_max = SPDCOLUM(datatype) - 1
        ' The upper bound t_max+1 gives one more element than the indexes 0..t_max that the code
        ' uses.
        ReDim Marker_X(t_max + 1)
        ReDim Marker_Y(t_max + 1)
        ReDim Marker_Select(t_max + 1)

        'Inc Decメニュー作成
        Dim incvalues() As String = DirectCast(SUB_INCREASEMENU_VALUE(datatype), String())
        Dim decvalues() As String = DirectCast(SUB_DECREASEMENU_VALUE(datatype), String())
        '増加
        Dim createmenu1 As New ToolStripMenuItem
        createmenu1.Text = SUB_INCREASEMENU_TEXT(datatype)
        ContextMenuStrip1.Items.Add(createmenu1)
        For i As Integer = 0 To incvalues.Count - 1
            Dim submenu3 As New ToolStripMenuItem
            submenu3.Text = incvalues(i)
            AddHandler submenu3.Click, AddressOf Me.IncreseToolStripMenuItem_Click
            createmenu1.DropDownItems.Add(submenu3)
        Next
        '減少
        Dim createmenu2 As New ToolStripMenuItem
        createmenu2.Text = SUB_DECREASEMENU_TEXT(datatype)
        ContextMenuStrip1.Items.Add(createmenu2)
        For i As Integer = 0 To decvalues.Count - 1
            Dim submenu4 As New ToolStripMenuItem
            submenu4.Text = decvalues(i)
            AddHandler submenu4.Click, AddressOf Me.DecreseToolStripMenuItem_Click
            createmenu2.DropDownItems.Add(submenu4)
        Next
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        ' Value-to-pixel mapping used below: y = graph_y + y_width - (v - y_min) * y_width /
        ' y_dist. For example, a range of 0..100, y_width 200 and v 25 give graph_y + 150.
        Dim y_dist As Single = y_max - y_min 'y軸の範囲を求める
        Dim g As Graphics
        g = e.Graphics
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        ' Leaves 15 px below the plot for the X labels and 10 px on the right.
        Dim y_width As Single = PictureBox1.Height - graph_y - 15
        Dim x_width As Single = PictureBox1.Width - graph_x - 10
        'グラフエリア
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        Dim sfTitleY As New StringFormat
        sfTitleY.Alignment = StringAlignment.Far
        Dim sfTitleX As New StringFormat
        sfTitleX.Alignment = StringAlignment.Near
        g.DrawRectangle(New Pen(Color.Black, 1), New Rectangle(CInt(graph_x), CInt(graph_y), CInt(x_width), CInt(y_width))) 'grapharea描画
        g.DrawString(SUBFORM_GRAPH(datatype), New System.Drawing.Font(My.Resources.graph_title_fonttype, 16, System.Drawing.FontStyle.Bold), System.Drawing.Brushes.DarkGray, x_width / 2 + graph_x, y_width / 2 - 14 + graph_y, sf) 'グラフタイトル描画
        g.DrawString(SUBFORM_GRAPH_X(datatype), New System.Drawing.Font(My.Resources.graph_title_fonttype, 9, System.Drawing.FontStyle.Regular), System.Drawing.Brushes.DarkGray, x_width + graph_x, y_width - 18 + graph_y, sfTitleY)
        g.DrawString(SUBFORM_GRAPH_Y(datatype), New System.Drawing.Font(My.Resources.graph_title_fonttype, 9, System.Drawing.FontStyle.Regular), System.Drawing.Brushes.DarkGray, graph_x, graph_y, sfTitleX)

        'y軸
        For i As Object = y_min To y_max Step (y_max - y_min) / 10
            If (i = y_min Or i = y_max) Then

            Else
                g.DrawLine(New Pen(Color.LightGray, 1), graph_x, (y_width - (((i - y_min) * y_width) / y_dist) + graph_y), x_width + graph_x - 1, (y_width - (((i - y_min) * y_width) / y_dist) + graph_y))
                If (i Mod 2 = 0) Then
                    g.DrawLine(New Pen(Color.Black, 1), graph_x, (y_width - (((i - y_min) * y_width) / y_dist) + graph_y), (5 + graph_x), (y_width - (((i - y_min) * y_width) / y_dist) + graph_y))
                Else
                    g.DrawLine(New Pen(Color.Black, 1), graph_x, (y_width - (((i - y_min) * y_width) / y_dist) + graph_y), (2 + graph_x), (y_width - (((i - y_min) * y_width) / y_dist) + graph_y))
                End If

            End If
            g.DrawString(i, New System.Drawing.Font("Calibri", 9, System.Drawing.FontStyle.Regular), System.Drawing.Brushes.Black, graph_x, (y_width - (((i - y_min) * y_width) / y_dist) + graph_y - 6), sfTitleY)
        Next
        'x軸
        For i As Object = 0 To t_max
            If (i > 0 And i < t_max) Then
                g.DrawLine(New Pen(Color.LightGray, 1), ((i * x_width) / t_max + graph_x), y_width + graph_y - 1, (i * x_width) / t_max + graph_x, graph_y + 1)
                g.DrawLine(New Pen(Color.Black, 1), (i * x_width) / t_max + graph_x, y_width + graph_y, (i * x_width) / t_max + graph_x, (y_width + graph_y - 5))
            End If
            If (i = t_max) Then
                g.DrawString(i * SPDRESOLUTION(datatype), New System.Drawing.Font("Calibri", 9, System.Drawing.FontStyle.Regular), System.Drawing.Brushes.Black, ((i * x_width) / t_max + graph_x) - 5, y_width + graph_y, sf)
            ElseIf (i Mod 2 = 0) Then
                g.DrawString(i * SPDRESOLUTION(datatype), New System.Drawing.Font("Calibri", 9, System.Drawing.FontStyle.Regular), System.Drawing.Brushes.Black, ((i * x_width) / t_max + graph_x), y_width + graph_y, sf)
            End If
        Next
        'データプロット
        Dim x1, x2, y1, y2 As Single
        ' Draws the segment to point i+1, then the marker, red if selected. The stored centres
        ' mean hit-testing always uses the last painted layout.
        For i As Object = 0 To t_max
            x1 = (i * x_width) / t_max + graph_x
            y1 = y_width - (((DirectCast(frmMDItable.subdata, Array)(i) - y_min) * y_width) / y_dist) + graph_y
            If (i < t_max) Then
                x2 = ((i + 1) * x_width) / t_max + graph_x
                y2 = y_width - (((DirectCast(frmMDItable.subdata, Array)(i + 1) - y_min) * y_width) / y_dist) + graph_y
                g.DrawLine(New Pen(Color.Blue, 3), x1, y1, x2, y2)
            End If
            If Marker_Select(i) Then
                g.FillEllipse(New SolidBrush(Color.Red), x1 - 3, y1 - 3, 6, 6)
            Else
                g.FillEllipse(New SolidBrush(Color.Black), x1 - 3, y1 - 3, 6, 6)
            End If
            Marker_X(i) = x1
            Marker_Y(i) = y1
        Next
        notchangeflag = False
        ' The flag always ends True after a paint.
        notchangeflag = True
    End Sub

    Private Sub dwellForm_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' The plot layout depends on the PictureBox size, so every resize repaints.
        PictureBox1.Refresh()
    End Sub
    Private Sub ReverseRectangle(sender As Object)	 '矩形を描画する
        ' DrawReversibleFrame inverts screen pixels, so drawing the same rectangle twice erases
        ' it. Calls must come in pairs with unchanged ptFrom and ptTo.
        Dim rc As Rectangle = Rectangle.FromLTRB(ptFrom.X, ptFrom.Y, ptTo.X, ptTo.Y)	  'スクリーン座標に置き換える
        rc = sender.RectangleToScreen(rc)	 '矩形の描画
        ControlPaint.DrawReversibleFrame(rc, Color.Black, FrameStyle.Dashed)
    End Sub

    Private Sub ValueSetToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ValueSetToolStripMenuItem.Click
        Dim setvalue As Decimal
        ' The text must parse as a decimal and is clamped to the Y range; for example, 150 typed
        ' with y_max 100 stores 100 at every selected point.
        If ValueSetToolStripComboBox.Text <> "" And Decimal.TryParse(ValueSetToolStripComboBox.Text, setvalue) Then
            If Convert.ToSingle(setvalue) > y_max Then
                setvalue = Convert.ToSingle(y_max)
            End If
            If Convert.ToSingle(setvalue) < y_min Then
                setvalue = Convert.ToSingle(y_min)
            End If

            For i As Single = 0 To t_max
                If Marker_Select(i) Then
                    DirectCast(frmMDItable.subdata, Array)(i) = setvalue
                    frmMDItable.saveFlag = False
                End If
            Next

            submenu.refresh()
            '同じコードが無ければ、コンボボックスの先頭に挿入
            Dim idx As Integer = -1
            ' Starting index -1 searches the whole list; a miss inserts the text at the top, and
            ' the list is capped at 8 entries.
            idx = ValueSetToolStripComboBox.FindStringExact(ValueSetToolStripComboBox.Text, idx)
            If idx = -1 Then
                ValueSetToolStripComboBox.Items.Insert(0, ValueSetToolStripComboBox.Text)
                '要素数が9になったら、最後の項目を削除する
                If ValueSetToolStripComboBox.Items.Count = 9 Then
                    ValueSetToolStripComboBox.Items.RemoveAt(8)
                End If
            End If
        End If
    End Sub
    Private Sub IncreseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim X As Decimal
        ' Adds the amount to each selected value and then clamps it; for example, 98 + 5 with
        ' y_max 100 gives 100.
        X = Convert.ToDecimal(tmi.Text.Remove(0, 1))
        For i As Single = 0 To t_max
            If Marker_Select(i) Then
                DirectCast(frmMDItable.subdata, Array)(i) = DirectCast(frmMDItable.subdata, Array)(i) + X
                If DirectCast(frmMDItable.subdata, Array)(i) > y_max Then
                    DirectCast(frmMDItable.subdata, Array)(i) = y_max
                End If
                If DirectCast(frmMDItable.subdata, Array)(i) < y_min Then
                    DirectCast(frmMDItable.subdata, Array)(i) = y_min
                End If
                frmMDItable.saveFlag = False
            End If
        Next

        submenu.refresh()
    End Sub

    Private Sub DecreseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim X As Decimal
        ' Same as the increase handler but subtracts; clamping on both sides keeps results at or
        ' above y_min.
        X = Convert.ToDecimal(tmi.Text.Remove(0, 1))
        For i As Single = 0 To t_max
            If Marker_Select(i) Then
                DirectCast(frmMDItable.subdata, Array)(i) = DirectCast(frmMDItable.subdata, Array)(i) - X
                If DirectCast(frmMDItable.subdata, Array)(i) > y_max Then
                    DirectCast(frmMDItable.subdata, Array)(i) = y_max
                End If
                If DirectCast(frmMDItable.subdata, Array)(i) < y_min Then
                    DirectCast(frmMDItable.subdata, Array)(i) = y_min
                End If
                frmMDItable.saveFlag = False
            End If
        Next

        submenu.refresh()
    End Sub

    '点の選択: ドラッグで枠内の点、クリックでその点だけ、空いた所のクリックで解除
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' Only the left button starts a selection; the right button is handled on release.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Beg_P = e.Location
        Mov_P = e.Location
        ptFrom = e.Location
        ptTo = e.Location
        On_Drag = True
        On_Drag_OutofArea = False
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If On_Drag Then
            ' The frame is drawn once the pointer leaves a few pixels around the start; each
            ' move erases the last frame by drawing it again.
            If On_Drag_OutofArea Then
                ReverseRectangle(PictureBox1)
            ElseIf Math.Abs(e.X - Beg_P.X) <= 3 And Math.Abs(e.Y - Beg_P.Y) <= 3 Then
                Exit Sub
            End If
            ' After the first frame, each move erases the old frame above and draws the new one
            ' here.
            On_Drag_OutofArea = True
            Mov_P = e.Location
            ptTo = e.Location
            ReverseRectangle(PictureBox1)
        ElseIf t_max > 0 Then
            '値のツールチップ
            Dim x_width As Single = PictureBox1.Width - graph_x - 10
            Dim index As Integer = CInt((e.X - graph_x) * t_max / x_width)
            If index < 0 Then index = 0
            If index > t_max Then index = t_max
            ' Resetting the tooltip only on a new index, or when none is set, avoids restarting it
            ' on every move.
            If index <> Target_Index Or tooltip1.GetToolTip(PictureBox1) = "" Then
                Target_Index = index
                tooltip1.SetToolTip(PictureBox1, (index * SPDRESOLUTION(datatype)) & "rpm: " & DirectCast(frmMDItable.subdata, Array)(index))
            End If
        End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The menu's handlers repaint through submenu.
            submenu = PictureBox1
            ContextMenuStrip1.Show(PictureBox1, e.Location)
            Exit Sub
        End If
        If Not On_Drag Then Exit Sub
        On_Drag = False
        If On_Drag_OutofArea Then
            ' Erases the last frame and then normalises the corners so the drag direction does not
            ' matter. Points inside become selected and all others are deselected.
            ReverseRectangle(PictureBox1)
            Dim rc As Rectangle = Rectangle.FromLTRB(Math.Min(Beg_P.X, Mov_P.X), Math.Min(Beg_P.Y, Mov_P.Y), Math.Max(Beg_P.X, Mov_P.X), Math.Max(Beg_P.Y, Mov_P.Y))
            For i As Integer = 0 To t_max
                Marker_Select(i) = rc.Contains(CInt(Marker_X(i)), CInt(Marker_Y(i)))
            Next
        Else
            clickposition = -1
            For i As Integer = 0 To t_max
                ' Hit test within 4 px on each axis. When markers overlap, the loop keeps the
                ' highest index; no hit leaves -1, which clears the whole selection.
                If Math.Abs(Marker_X(i) - e.X) <= 4 And Math.Abs(Marker_Y(i) - e.Y) <= 4 Then clickposition = i
            Next
            For i As Integer = 0 To t_max
                Marker_Select(i) = (i = clickposition)
            Next
        End If
        ' Repaints so the new selection shows as red markers.
        PictureBox1.Refresh()
    End Sub

End Class
