''' <summary>
''' The graph of a TableForm's map: one line per throttle row across the speed columns, redrawn
''' whenever the table calls chartForm_PictureBox5_Refresh.
''' </summary>
Public Class ChartForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents PictureBox5 As New PictureBox
    ''' <summary>
    ''' Left margin of the plot box; the y labels are right-aligned at this x, so they sit in the
    ''' margin to its left.
    ''' </summary>
    Private graph_x As Single = 50
    Private graph_y As Single = 30

    Public Property datatype() As Integer
    Public Property frmMDItable() As TableForm

    Public Sub New()
        PictureBox5.Dock = DockStyle.Fill
        PictureBox5.BackColor = Color.White
        Me.Controls.Add(PictureBox5)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
    End Sub

    Private Sub ChartForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Position and size come from the owning TableForm and go back to it on close, so
        ' frmMDItable must be set before the form is shown.
        Me.Location = New Point(frmMDItable.chartForm_x, frmMDItable.chartForm_y)
        Me.Size = New Size(frmMDItable.chartForm_w, frmMDItable.chartForm_h)
        formTitleSet()
    End Sub

    Private Sub ChartForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Only a normal window's bounds are stored, so closing while minimized or maximized keeps
        ' the last restored bounds.
        If Me.WindowState = FormWindowState.Normal Then
            frmMDItable.chartForm_x = Me.Location.X
            frmMDItable.chartForm_y = Me.Location.Y
            frmMDItable.chartForm_w = Me.Size.Width
            frmMDItable.chartForm_h = Me.Size.Height
        End If
    End Sub

    Public Sub formTitleSet()
        ' An empty file name marks an unsaved map, so the map name and the new-map text stand in
        ' for it.
        If frmMDItable.filename = "" Then '新規作成の場合
            Me.Text = MAP_NAME(datatype) & My.Resources.newmapname & " - " & GRAPHFORM_TITLE(datatype)
        Else
            Me.Text = frmMDItable.filename & " - " & GRAPHFORM_TITLE(datatype)
        End If
    End Sub

    Private Sub ChartForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' The plot is scaled to the box's current size, so any resize repaints it.
        PictureBox5.Refresh()
    End Sub

    ' Monitor cells hold text such as "12.6" & vbLf & "(2)"; Val takes the number in front.
    Private Function cellValue(ByVal x As Integer, ByVal y As Integer) As Single
        Dim v As Object = frmMDItable.DataGridViewUserControl1(x, y).Value
        If TypeOf v Is String Then Return CSng(Val(v))
        Return CSng(v)
    End Function

    Private Sub PictureBox5_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles PictureBox5.Paint
        Dim g As Graphics = e.Graphics
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        Dim y_max As Single = VALUE_MAX(datatype)
        Dim y_min As Single = VALUE_MIN(datatype)
        Dim y_dist As Single = y_max - y_min
        Dim t_max As Integer = SPDCOLUM(datatype) - 1
        Dim y_width As Single = PictureBox5.Height - graph_y - 15
        Dim x_width As Single = PictureBox5.Width - graph_x - 10
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        Dim sfTitleY As New StringFormat
        sfTitleY.Alignment = StringAlignment.Far
        Dim labelFont As New Font("Calibri", 9, FontStyle.Regular)

        g.DrawRectangle(Pens.Black, New Rectangle(CInt(graph_x), CInt(graph_y), CInt(x_width), CInt(y_width)))
        g.DrawString(GRAPH_TITLE(datatype), New Font(My.Resources.graph_title_fonttype, 16, FontStyle.Bold), Brushes.DarkGray, x_width / 2 + graph_x, y_width / 2 - 14 + graph_y, sf)

        'y軸
        For i As Integer = 0 To 10
            Dim y As Single = y_width - i * y_width / 10 + graph_y
            If i > 0 And i < 10 Then g.DrawLine(Pens.LightGray, graph_x, y, x_width + graph_x - 1, y)
            g.DrawString(y_min + i * y_dist / 10, labelFont, Brushes.Black, graph_x, y - 6, sfTitleY)
        Next
        'x軸
        For i As Integer = 0 To t_max
            ' Columns are spaced x_width / t_max apart, from column 0 on the left edge to column
            ' t_max on the right.
            Dim x As Single = i * x_width / t_max + graph_x
            If i > 0 And i < t_max Then g.DrawLine(Pens.LightGray, x, y_width + graph_y - 1, x, graph_y + 1)
            ' Every fourth column and the last are labelled with index times SPDRESOLUTION, so
            ' with a resolution of 500 column 8 reads 4000.
            If i Mod 4 = 0 Or i = t_max Then g.DrawString(i * SPDRESOLUTION(datatype), labelFont, Brushes.Black, x, y_width + graph_y, sf)
        Next

        'データプロット: 各スロットル行を1本の線で
        For row As Integer = 0 To 20
            For i As Integer = 0 To t_max
                Dim x1 As Single = i * x_width / t_max + graph_x
                ' The vertical scale is fixed per data type, not taken from the cells: for y_min
                ' 0, y_max 50 and a 245-pixel box, y_width is 200 and a value of 25 gives y = 200
                ' - 100 + 30 = 130.
                Dim y1 As Single = y_width - (cellValue(i, row) - y_min) * y_width / y_dist + graph_y
                If i < t_max Then
                    Dim x2 As Single = (i + 1) * x_width / t_max + graph_x
                    Dim y2 As Single = y_width - (cellValue(i + 1, row) - y_min) * y_width / y_dist + graph_y
                    ' Each segment takes its colour from its left point's value; the last column
                    ' starts no segment.
                    g.DrawLine(New Pen(igtocolor(cellValue(i, row), graphColor_saturation, datatype), 2), x1, y1, x2, y2)
                End If
                ' A cell selected in the table gets a red dot 6 pixels across, centred on its
                ' point.
                If frmMDItable.DataGridViewUserControl1(i, row).Selected Then
                    g.FillEllipse(Brushes.Red, x1 - 3, y1 - 3, 6, 6)
                End If
            Next
        Next
    End Sub
End Class
