' Shows one data series from Form1.subdata, picked by datatype, as a line graph in a picture box,
' and lets the user edit the selected points from a context menu. Load restores the window bounds
' from Form1's per-type arrays, reads the axis limits, sizes the marker arrays and builds the
' increase and decrease submenus. Paint draws the frame, grid, labels, series and markers, and
' records each marker's pixel position. The edit handlers change every point whose Marker_Select
' flag is set, clamp it to y_min..y_max and repaint through submenu. On close the bounds go back
' to Form1, so the next Load reopens the window in the same place.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports System.Reflection
Imports EllaRen.My.Resources
Imports System.Drawing.Drawing2D
Imports System.Drawing
Public Class Form16
    Private Beg_P As Point        ''開始位置' 
    Private Mov_P As Point        ''現在位置 
    Private ptFrom As Point        ''開始位置（フォーム座標系） 
    Private ptTo As Point        ''現在位置（フォーム座標系） 
    Private On_Drag As Boolean        ''ドラッグ中ならばtrue 
    Private On_Drag_OutofArea As Boolean
    Private Target_Index As Integer        ''右クリック付近のデータ項目index
    ''' <summary>
    ''' y_max and y_min are the top and bottom of the plot and also the clamp range for every edit.
    ''' Load fills them from ModelSetting.
    ''' </summary>
    Public y_max As Single
    Public y_min As Single
    ''' <summary>
    ''' t_max is the last data index, so the graph has t_max + 1 points, spread evenly across the
    ''' plot width.
    ''' </summary>
    Public t_max As Single
    ''' <summary>
    ''' graph_x and graph_y are the left and top offsets of the plot rectangle inside the picture
    ''' box. Every drawn coordinate and stored marker position includes them.
    ''' </summary>
    Private graph_x As Single
    Private graph_y As Single
    Private tooltip1 As ToolTip
    Private submenu As Object
    Private clickposition As Integer
    Public notchangeflag As Boolean
    Private renderflag As Boolean
    ''' <summary>
    ''' These arrays are indexed by data point. Marker_X and Marker_Y hold the pixel centres written
    ''' by the last Paint. Marker_Select decides which points the edits change and which markers are
    ''' drawn red.
    ''' </summary>
    Private Marker_X() As Single
    Private Marker_Y() As Single
    Private Marker_Select() As Boolean

    ''' <summary>
    ''' Index into every per-type table in Form1, Appsetting and ModelSetting. It must be set before
    ''' the form loads, because Load reads it at once.
    ''' </summary>
    Public Property datatype() As Integer
        Get
            Return _datatype
        End Get
        Set(ByVal value As Integer)
            _datatype = value
        End Set
    End Property

    Private _datatype As Integer

    Private Sub Form16_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Bounds are saved only in the Normal state. A minimized or maximized close leaves the
        ' earlier values in place.
        If Me.WindowState = FormWindowState.Normal Then
            Form1.subForm_x(datatype) = Me.Location.X
            Form1.subForm_y(datatype) = Me.Location.Y
            Form1.subForm_w(datatype) = Me.Size.Width
            Form1.subForm_h(datatype) = Me.Size.Height
        End If
    End Sub

    Public Sub formTitleSet()
        ' With no file name, the title is built from the map name plus newmapname.
        If Form1.filename(datatype) = "" Then
            Me.Text = Appsetting.MAP_NAME(datatype) & newmapname & " - " & Appsetting.SUBFORM_TITLE(datatype)
        Else
            Me.Text = Form1.filename(datatype) & " - " & Appsetting.SUBFORM_TITLE(datatype)
        End If

    End Sub
    Private Sub Form16_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' DoubleBuffered is protected on Control, so it is switched on through reflection to stop
        ' the graph flickering on repaint.
        Dim info As PropertyInfo = GetType(PictureBox).GetProperty("DoubleBuffered", BindingFlags.NonPublic Or BindingFlags.Instance)
        info.SetValue(PictureBox1, True, Nothing)

        Me.Location = New Point(Form1.subForm_x(datatype), Form1.subForm_y(datatype))
        Me.Size = New Size(Form1.subForm_w(datatype), Form1.subForm_h(datatype))
        formTitleSet()

        Me.notchangeflag = False
        ' The menu's handlers repaint the graph through submenu.
        submenu = PictureBox1
        y_max = Convert.ToSingle(ModelSetting.SUBFORM_Y_MAX(datatype))
        y_min = Convert.ToSingle(ModelSetting.SUBFORM_Y_MIN(datatype))
        ' With SPDCOLUM at 11, t_max is 10 and the data indices run 0..10. Each marker array gets
        ' one spare slot above that.
        t_max = CSng(Appsetting.SPDCOLUM(datatype) - 1)
        ReDim Marker_X(CInt(t_max + 1))
        ReDim Marker_Y(CInt(t_max + 1))
        ReDim Marker_Select(CInt(t_max + 1))

        ' Each string in these arrays becomes one submenu item. The click handlers parse the item
        ' text to get the step size.
        Dim test_i() As String = Appsetting.SUB_INCREASEMENU_VALUE(datatype)
        Dim test_d() As String = Appsetting.SUB_DECREASEMENU_VALUE(datatype)

        Dim mitem As ToolStripMenuItem
        Dim ditem As ToolStripMenuItem
        Dim i As Integer
        Dim j As Integer
        Dim increseitem As ToolStripMenuItem
        increseitem = New ToolStripMenuItem
        increseitem.Text = Appsetting.SUB_INCREASEMENU_TEXT(datatype)
        Me.ContextMenuStrip1.Items.Add(increseitem)
        For i = 0 To test_i.Count - 1
            ditem = New ToolStripMenuItem

            ditem.Text = test_i(i)
            AddHandler ditem.Click, AddressOf IncreseToolStripMenuItem_Click
            increseitem.DropDownItems.Add(ditem)
        Next

        mitem = New ToolStripMenuItem
        mitem.Text = Appsetting.SUB_DECREASEMENU_TEXT(datatype)
        Me.ContextMenuStrip1.Items.Add(mitem)


        For j = 0 To test_d.Count - 1
            ditem = New ToolStripMenuItem

            ditem.Text = test_d(j)
            AddHandler ditem.Click, AddressOf DecreseToolStripMenuItem_Click
            mitem.DropDownItems.Add(ditem)
        Next
    End Sub


    Private Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim delta_y As Single
        ' delta_y turns a data value into a pixel height: (value - y_min) * y_height / delta_y.
        delta_y = y_max - y_min
        Dim Graph As Graphics = e.Graphics
        Graph.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        ' The plot keeps 15 px free below it for the x labels and 10 px to its right.
        Dim y_height As Single = PictureBox1.Height - Me.graph_y - 15
        Dim x_height As Single = PictureBox1.Width - Me.graph_x - 10
        Dim drawStringFormat_y_center As New StringFormat()
        Dim drawStringFormat_y_high As New StringFormat()
        Dim drawStringFormat_y_low As New StringFormat()
        drawStringFormat_y_center.Alignment = StringAlignment.Center
        drawStringFormat_y_high.Alignment = StringAlignment.Far
        drawStringFormat_y_low.Alignment = StringAlignment.Near

        Graph.DrawRectangle(New Pen(Color.Black, 1.0F), New Rectangle(Me.graph_x, Me.graph_y, x_height, y_height))
        Graph.DrawString(Appsetting.SUBFORM_GRAPH(datatype), New Font(Resources.graph_title_fonttype, 16, FontStyle.Bold), Brushes.DarkGray, x_height / 2.0F + Me.graph_x, y_height / 2.0F - 14 + Me.graph_y, drawStringFormat_y_center)

        Graph.DrawString(Appsetting.SUBFORM_GRAPH_X(datatype), New Font(Resources.graph_title_fonttype, 9, FontStyle.Regular), Brushes.DarkGray, x_height + Me.graph_x, y_height - 18 + Me.graph_y, drawStringFormat_y_high)
        Graph.DrawString(Appsetting.SUBFORM_GRAPH_Y(datatype), New Font(Resources.graph_title_fonttype, 9, FontStyle.Regular), Brushes.DarkGray, Me.graph_x, Me.graph_y, drawStringFormat_y_low)
        ' The loop steps through ten equal divisions. With y_min 0 and y_max 100 it visits 0, 10,
        ' ... 100; grid lines go at 10..90 and labels at all eleven values. The loop variable is
        ' an Object, so the arithmetic below is late-bound.
        For y As Object = y_min To y_max Step (y_max - y_min) / 10.0F
            If y = y_min Or y = y_max Then
            Else
                Graph.DrawLine(New Pen(Color.LightGray, 1.0F), CSng(Me.graph_x), CSng(y_height - (y - y_min) * y_height / delta_y + Me.graph_y), CSng(x_height + Me.graph_x - 1.0F), CSng(y_height - (y - y_min) * y_height / delta_y + Me.graph_y))

                ' Values that are whole multiples of 2 get a 5 px tick and others a 2 px tick.
                ' With a step of 0.1, the value 0.1 gets the short tick.
                If y Mod 2 = 0 Then
                    Graph.DrawLine(New Pen(Color.Black, 1.0F), Me.graph_x, y_height - (y - y_min) * y_height / delta_y + Me.graph_y, 5.0F + Me.graph_x, y_height - (y - y_min) * y_height / delta_y + Me.graph_y)
                Else
                    Graph.DrawLine(New Pen(Color.Black, 1.0F), Me.graph_x, y_height - (y - y_min) * y_height / delta_y + Me.graph_y, 2.0F + Me.graph_x, y_height - (y - y_min) * y_height / delta_y + Me.graph_y)
                End If
            End If
            ' The label is right-aligned at the plot's left edge and raised 6 px so that it
            ' centres on its grid line.
            Graph.DrawString(y, New Font("Calibri", 9, FontStyle.Regular), Brushes.Black, Me.graph_x, y_height - (y - y_min) * y_height / delta_y + Me.graph_y - 6, drawStringFormat_y_high)
        Next


        Dim t As Object

        ' Interior indices get a vertical grid line and a tick. Labels show the index times
        ' SPDRESOLUTION on even indices, plus the last one.
        For t = 0 To t_max Step 1

            If t > 0 And t < t_max Then
                Graph.DrawLine(New Pen(Color.LightGray, 1.0F), (t * x_height / CSng(t_max)) + Me.graph_x, y_height + Me.graph_y - 1.0F, (t * x_height / CSng(t_max)) + Me.graph_x, Me.graph_y + 1.0F)
                Graph.DrawLine(New Pen(Color.Black, 1.0F), (t * x_height / CSng(t_max)) + Me.graph_x, y_height + Me.graph_y, (t * x_height / CSng(t_max)) + Me.graph_x, y_height + Me.graph_y - 5.0F)
            End If
            ' The final label is nudged 5 px left so it sits closer to the right edge.
            If t = t_max Then
                Graph.DrawString(t * Appsetting.SPDRESOLUTION(datatype), New Font("Calibri", 9, FontStyle.Regular), Brushes.Black, (t * x_height / CSng(t_max)) + graph_x - 5, y_height + graph_y, drawStringFormat_y_center)
            Else
                If t Mod 2 = 0 Then
                    Graph.DrawString(t * Appsetting.SPDRESOLUTION(datatype), New Font("Calibri", 9, FontStyle.Regular), Brushes.Black, (t * x_height / CSng(t_max)) + graph_x, y_height + graph_y, drawStringFormat_y_center)
                End If
            End If
        Next


        ' Each point is joined to the next by a 3 px blue line, then marked with a 6x6 dot centred
        ' on it.
        For t = 0 To t_max Step 1
            Dim xbuf1 As Single = (t * x_height / CSng(t_max)) + Me.graph_x
            ' With y_min 0, y_max 100, y_height 200 and a value of 25, the point sits 150 px below
            ' graph_y.
            Dim ybuf1 As Single = y_height - (Convert.ToSingle(Form1.subdata(datatype)(t)) - y_min) * y_height / delta_y + Me.graph_y
            If t < t_max Then
                Dim xbuf2 As Single = (((t + 1) * x_height) / CSng(t_max)) + Me.graph_x
                Dim ybuf2 As Single = y_height - (Convert.ToSingle(Form1.subdata(datatype)(t + 1)) - y_min) * y_height / delta_y + Me.graph_y
                Graph.DrawLine(New Pen(Color.Blue, 3.0F), xbuf1, ybuf1, xbuf2, ybuf2)
            End If
            If Me.Marker_Select(t) Then
                Graph.FillEllipse(New SolidBrush(Color.Red), xbuf1 - 3, ybuf1 - 3, 6, 6)
            Else
                Graph.FillEllipse(New SolidBrush(Color.Black), xbuf1 - 3, ybuf1 - 3, 6, 6)
            End If
            Me.Marker_X(t) = xbuf1
            Me.Marker_Y(t) = ybuf1

        Next

        ' After any paint, notchangeflag is left True; Load resets it to False.
        Me.notchangeflag = False
        Me.notchangeflag = True

    End Sub

    Private Sub Form16_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Repaints the graph at once so its scale follows the new size.
        Me.PictureBox1.Refresh()

    End Sub


    ''' <summary>
    ''' Draws the dashed frame from ptFrom to ptTo, given in the sender's client coordinates, after
    ''' converting it to screen coordinates.
    ''' </summary>
    Private Sub ReverseRectangle(ByVal sender As Object)
        Dim r As Rectangle = Rectangle.FromLTRB(ptFrom.X, ptFrom.Y, ptTo.X, ptTo.Y)
        Dim screenRect As Rectangle = sender.RectangleToScreen(r)
        r = screenRect
        ' DrawReversibleFrame inverts the screen, so a second call with the same points erases the
        ' frame.
        ControlPaint.DrawReversibleFrame(r, Color.Black, FrameStyle.Dashed)

    End Sub


    Private Sub ValueSetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValueSetToolStripMenuItem.Click
        Dim buffer As Decimal
        ' Text that does not parse as a decimal changes nothing. A value outside the range is
        ' clamped first, so with y_max at 100 an entry of 150 stores 100.
        If ValueSetToolStripComboBox.Text <> "" And Decimal.TryParse(ValueSetToolStripComboBox.Text, buffer) Then
            If Convert.ToSingle(buffer) > Me.y_max Then
                buffer = Convert.ToDecimal(Me.y_max)
            End If
            If Convert.ToSingle(buffer) < Me.y_min Then
                buffer = Convert.ToDecimal(Me.y_min)
            End If

            ' Every selected point receives the same value. With no point selected, the data stays
            ' as it was.
            For t As Single = 0 To t_max Step 1
                If Me.Marker_Select(CInt(t)) Then
                    Form1.subdata(datatype)(CInt(t)) = buffer
                End If
            Next
            ' submenu is PictureBox1, so this redraws the graph through its Paint handler.
            submenu.refresh()
            Dim position As Integer = -1

            ' The history keeps the text as typed, not the clamped value. Starting at -1 searches
            ' the whole list.
            position = ValueSetToolStripComboBox.FindStringExact(ValueSetToolStripComboBox.Text, position)

            If position = -1 Then
                ValueSetToolStripComboBox.Items.Insert(0, ValueSetToolStripComboBox.Text)
                ' A new entry goes to the top, and the ninth item is dropped, so the list holds at
                ' most eight recent values.
                If ValueSetToolStripComboBox.Items.Count = 9 Then
                    ValueSetToolStripComboBox.Items.RemoveAt(8)
                End If

            End If
        End If
    End Sub


    Private Sub IncreseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The first character of the item text is dropped before parsing, so an item labelled "+5"
        ' adds 5.
        Dim increse As Decimal = Convert.ToDecimal(DirectCast(sender, ToolStripMenuItem).Text.Remove(0, 1))
        For t As Single = 0 To t_max Step 1
            If Me.Marker_Select(CInt(t)) Then
                Form1.subdata(datatype)(CInt(t)) = Form1.subdata(datatype)(CInt(t)) + increse
                ' Each sum is clamped to y_min..y_max, so repeated clicks stop at the limit
                ' instead of passing it.
                If Convert.ToSingle(Form1.subdata(datatype)(CInt(t))) > Me.y_max Then
                    Form1.subdata(datatype)(CInt(t)) = Convert.ToDecimal(Me.y_max)
                End If
                If Convert.ToSingle(Form1.subdata(datatype)(CInt(t))) < Me.y_min Then
                    Form1.subdata(datatype)(CInt(t)) = Convert.ToDecimal(Me.y_min)
                End If
            End If
        Next
        submenu.refresh()
    End Sub

    Private Sub DecreseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The text is handled as in the increase handler: "-5" parses to 5, which is then
        ' subtracted and clamped in the same way.
        Dim decrese As Decimal = Convert.ToDecimal(DirectCast(sender, ToolStripMenuItem).Text.Remove(0, 1))
        For t As Single = 0 To t_max Step 1
            If Me.Marker_Select(CInt(t)) Then
                Form1.subdata(datatype)(CInt(t)) = Form1.subdata(datatype)(CInt(t)) - decrese
                If Convert.ToSingle(Form1.subdata(datatype)(CInt(t))) > Me.y_max Then
                    Form1.subdata(datatype)(CInt(t)) = Convert.ToDecimal(Me.y_max)
                End If
                If Convert.ToSingle(Form1.subdata(datatype)(CInt(t))) < Me.y_min Then
                    Form1.subdata(datatype)(CInt(t)) = Convert.ToDecimal(Me.y_min)
                End If
            End If
        Next
        submenu.refresh()
    End Sub

End Class
