' Prints the table held in DataGridViewUserControl1 as a colour-coded grid, and passes CSV export
' on to Form1. pd_PrintPage first picks the block to print: the bounding box of a multi-cell
' selection, or else every column and rows 0 to 20. It then shrinks a Calibri font until a
' full-width header fits the margins, and draws a title with a timestamp, a column header row, a
' percentage label per row, one coloured cell per value and a comment box. Everything goes on a
' single page. myDataGridViewRowHeaderCell is a row header cell that widens its background and
' draws its own text.
Imports System.Windows.Forms

Partial Public Class TableForm
    Inherits System.Windows.Forms.Form

    Private Sub pd_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Dim grid As DataGridViewUserControl = DataGridViewUserControl1
        Dim columnCount As Integer = Appsetting.SPDCOLUM(dataType)
        Dim selectStartColumn As Integer = 0
        Dim selectStartRow As Integer = 0
        ' By default all columns and rows 0 to 20 are printed. That is 21 rows, matching the row
        ' labels 100% down to 0% in 5% steps.
        Dim selectEndColumn As Integer = columnCount - 1
        Dim selectEndRow As Integer = 20
        Dim font As Font

        ' A single selected cell does not count, so the whole table prints. With more cells the
        ' bounding box is taken, so gaps in a ragged selection are printed too. Example: cells at
        ' (column 2, row 3) and (column 5, row 1) give columns 2 to 5, rows 1 to 3 and a
        ' columnCount of 4.
        If grid.SelectedCells.Count > 1 Then
            selectStartColumn = grid.SelectedCells(0).ColumnIndex
            selectStartRow = grid.SelectedCells(0).RowIndex

            selectEndColumn = selectStartColumn
            selectEndRow = selectStartRow
            For i As Integer = 1 To grid.SelectedCells.Count - 1
                If grid.SelectedCells(i).RowIndex < selectStartRow Then selectStartRow = grid.SelectedCells(i).RowIndex
                If grid.SelectedCells(i).ColumnIndex < selectStartColumn Then selectStartColumn = grid.SelectedCells(i).ColumnIndex
                If grid.SelectedCells(i).RowIndex > selectEndRow Then selectEndRow = grid.SelectedCells(i).RowIndex
                If grid.SelectedCells(i).ColumnIndex > selectEndColumn Then selectEndColumn = grid.SelectedCells(i).ColumnIndex
            Next
            ' columnCount feeds cellWidth, so a narrow selection is stretched across the full
            ' printable width.
            columnCount = selectEndColumn - selectStartColumn + 1
        End If


        ' m_font is used for the title, the date and the comment box. The variable font is used
        ' for the grid.
        Dim m_font As New Font(My.Resources.graph_title_fonttype, 10)
        font = New Font("Calibri", 10)

        Dim tmpFactor As Single = 10
        Dim table_W As Single
        Dim strWidth As Single
        Dim cellHeight As Single
        ' The font starts at size 10 and drops by 0.1 until "00000" times (SPDCOLUM + 1) fits the
        ' margin width. The full column count is used even for a selection. If nothing fits, the
        ' loop ends just below size 1 and keeps that last font. The Calibri font created above is
        ' disposed on the first pass.
        Do
            font.Dispose()
            font = New Font("Calibri", tmpFactor)
            Dim strSize As SizeF = e.Graphics.MeasureString("00000", font)
            table_W = strSize.Width * (1 + Appsetting.SPDCOLUM(dataType))
            If table_W <= e.MarginBounds.Width Then
                Exit Do
            Else
                tmpFactor -= 0.1F
            End If
        Loop While tmpFactor >= 1     '充分フィットするまでフォントサイズを細かくしていく

        Dim size As SizeF = e.Graphics.MeasureString("100%", font)
        strWidth = size.Width
        ' "100%" is the widest row label, so its width sets the row-header column. The rest is
        ' split evenly. Example: margin 700 and label 40 with 10 columns gives cellWidth 66.
        Dim cellWidth As Single = (e.MarginBounds.Width - strWidth) / columnCount
        Dim size2 As SizeF = e.Graphics.MeasureString("100%", font)
        cellHeight = size2.Height * 1.5
        Dim topx As Single = e.MarginBounds.Top
        Dim leftx As Single = e.MarginBounds.Left

        e.Graphics.DrawString(Appsetting.MAPFORM_TITLE(dataType) & ":" & Me.filename, m_font, Brushes.Black, leftx, topx)
        Dim date_str As String = DateTime.Now.ToString("yyyy/MM/dd HH:mm")
        Dim newstrSize As SizeF = e.Graphics.MeasureString(date_str, m_font)
        Dim strWidth2 As Single = newstrSize.Width
        ' The date is right-aligned by placing it its own measured width before the right margin.
        e.Graphics.DrawString(date_str, m_font, Brushes.Black, leftx + e.MarginBounds.Width - strWidth2, topx)


        ' Leaves a fixed 40-unit gap below the title line.
        topx += 40
        ' The header row starts right of the row-label column, leaving the corner blank.
        Dim x1 As Single = leftx + strWidth
        Dim x2 As Single = x1 + cellWidth

        For i As Integer = selectStartColumn To selectEndColumn
            Dim pen As New Pen(Color.Black, 0.1)
            Dim brush As New SolidBrush(Color.PaleGoldenrod)
            Dim points(3) As Point
            ' Point takes Integer, so the Single coordinates are rounded to whole units here and
            ' in every cell below.
            points(0) = New Point(x1, topx)
            points(1) = New Point(x2, topx)
            points(2) = New Point(x2, topx + cellHeight)
            points(3) = New Point(x1, topx + cellHeight)
            e.Graphics.FillPolygon(brush, points)
            e.Graphics.DrawPolygon(pen, points)
            ' Each column label is the column index times SPDRESOLUTION, right-aligned in the
            ' cell. Example: index 3 with resolution 500 prints "1500".
            Dim str As String = String.Format("{0,6}", i * Appsetting.SPDRESOLUTION(dataType))
            Dim newSize As SizeF = e.Graphics.MeasureString(str, font)
            Dim strWidth_tmp As Single = newSize.Width
            Dim newSize2 As SizeF = e.Graphics.MeasureString(str, font)
            Dim strHeight_tmp As Single = newSize2.Height
            e.Graphics.DrawString(str, font, Brushes.Black, x1 + (cellWidth - strWidth_tmp), topx + (cellHeight - strHeight_tmp) / 2)

            x1 = x2
            x2 = x1 + cellWidth
            pen.Dispose()
            brush.Dispose()
        Next

        topx += cellHeight

        For j As Integer = selectStartRow To selectEndRow
            x1 = leftx
            x2 = x1 + strWidth
            Dim pen As New Pen(Color.Black, 0.1)
            Dim brush As New SolidBrush(Color.PaleGoldenrod)
            Dim points(3) As Point
            points(0) = New Point(x1, topx)
            points(1) = New Point(x2, topx)
            points(2) = New Point(x2, topx + cellHeight)
            points(3) = New Point(x1, topx + cellHeight)
            e.Graphics.FillPolygon(brush, points)
            e.Graphics.DrawPolygon(pen, points)
            ' The label counts down as the row index rises: j = 0 gives 100%, j = 4 gives 80%, j =
            ' 20 gives 0%.
            Dim str As String = String.Format("{0,3}", (20 - j) * 5) & "%"
            Dim newSize As SizeF = e.Graphics.MeasureString(str, font)
            Dim strWidth_tmp As Single = newSize.Width
            Dim newSize2 As SizeF = e.Graphics.MeasureString(str, font)
            Dim strHeight_tmp As Single = newSize2.Height
            e.Graphics.DrawString(str, font, Brushes.Black, x1 + strWidth - strWidth_tmp, topx + (cellHeight - strHeight_tmp) / 2)
            x1 = x2
            x2 = x1 + cellWidth


            For i As Integer = selectStartColumn To selectEndColumn
                ' The brush is replaced for each cell, so the previous one is disposed first,
                ' starting with the gold label brush. The pen is reused for the whole row.
                brush.Dispose()
                ' The fill colour comes from Appsetting.igtocolor, using the cell value, the
                ' saturation setting and the table type.
                brush = New SolidBrush(Appsetting.igtocolor(grid(i, j).Value, Appsetting.graphColor_saturation, dataType))
                points = New Point(3) {}
                points(0) = New Point(x1, topx)
                points(1) = New Point(x2, topx)
                points(2) = New Point(x2, topx + cellHeight)
                points(3) = New Point(x1, topx + cellHeight)
                e.Graphics.FillPolygon(brush, points)
                e.Graphics.DrawPolygon(pen, points)
                ' Int rounds toward negative infinity, so one decimal is kept by flooring.
                ' Example: 12.37 gives 12.3, and -1.25 gives Int(-12.5) = -13, printed as -1.3.
                str = Int(grid(i, j).Value * 10) / 10
                newSize = e.Graphics.MeasureString(str, font)
                strWidth_tmp = newSize.Width
                newSize2 = e.Graphics.MeasureString(str, font)
                strHeight_tmp = newSize2.Height
                e.Graphics.DrawString(str, font, Brushes.Black, x1 + cellWidth - strWidth_tmp, topx + (cellHeight - strHeight_tmp) / 2)


                x1 = x2
                x2 = x1 + cellWidth
            Next
            pen.Dispose()
            ' This disposes the last cell's brush, or the label brush if no columns were drawn.
            brush.Dispose()

            topx += cellHeight
        Next

        topx += 40
        ' The comment box has a fixed size of 500 by 100. DrawString with a rectangle wraps the
        ' text inside it.
        Dim CommentRect As Rectangle = New Rectangle(CInt(leftx), CInt(topx), 500, 100)
        e.Graphics.DrawRectangle(Pens.Black, CommentRect)
        e.Graphics.DrawString(comment, m_font, Brushes.Black, CommentRect)
        ' Only one page is ever produced. Rows that run past the page bottom are not carried to a
        ' second page.
        e.HasMorePages = False

    End Sub
    '------------------------------CSV変換---------------------------------
    Private Sub ExportCSVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCSVToolStripMenuItem.Click
        ' Export is handed to Form1's default instance, which is passed this form.
        Form1.exportCsvAsfile(Me)

    End Sub

    ''' <summary>
    ''' Row header cell whose background is painted 20 pixels further left than its bounds, and
    ''' whose text is positioned and drawn by hand from the raw value.
    ''' </summary>
    Class myDataGridViewRowHeaderCell
        Inherits DataGridViewRowHeaderCell

        Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
            If (paintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
                ' The background rectangle is moved 20 pixels left and widened by the same amount,
                ' so the right edge stays where it was.
                Dim cellBoundsCopy As Rectangle = New Rectangle(cellBounds.X - 20, cellBounds.Y, cellBounds.Width + 20, cellBounds.Height)
                MyBase.Paint(graphics, clipBounds, cellBoundsCopy, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, DataGridViewPaintParts.Background)
            End If

            ' The base class paints every remaining part except the background and the content.
            ' The text is drawn below instead.
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, (paintParts And Not (DataGridViewPaintParts.Background Or DataGridViewPaintParts.ContentBackground Or DataGridViewPaintParts.ContentForeground)))

            Dim ForeColorBrush As Brush = System.Drawing.SystemBrushes.ControlText
            ' The raw value replaces the formatted value, so any grid format string is ignored.
            ' CStr then converts it.
            formattedValue = value
            If Not (formattedValue Is Nothing) Then
                Dim formattedString As String = CStr(formattedValue)

                Dim formattedStringSize As SizeF = graphics.MeasureString(formattedString, cellStyle.Font)

                Dim textLocation As Point = cellBounds.Location


                ' The mask keeps only the nine alignment bits. NotSet (0) matches no Case, leaving
                ' the text at the cell's top-left.
                Select Case cellStyle.Alignment And (DataGridViewContentAlignment.TopLeft Or DataGridViewContentAlignment.TopCenter Or DataGridViewContentAlignment.TopRight Or _
                    DataGridViewContentAlignment.MiddleLeft Or DataGridViewContentAlignment.MiddleCenter Or DataGridViewContentAlignment.MiddleRight Or _
                    DataGridViewContentAlignment.BottomLeft Or DataGridViewContentAlignment.BottomCenter Or DataGridViewContentAlignment.BottomRight)
                    Case DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.BottomLeft
                        textLocation.X = textLocation.X
                    Case DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.BottomCenter
                        textLocation.X = CInt(cellBounds.Left + (cellBounds.Width - formattedStringSize.Width) / 2)
                    Case DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.BottomRight
                        ' Right alignment keeps a 2-pixel inset from the right edge. Middle
                        ' alignment adds 1 pixel downward.
                        textLocation.X = CInt(cellBounds.Right - formattedStringSize.Width - 2)
                End Select

                Select Case cellStyle.Alignment And (DataGridViewContentAlignment.TopLeft Or DataGridViewContentAlignment.TopCenter Or DataGridViewContentAlignment.TopRight Or _
                    DataGridViewContentAlignment.MiddleLeft Or DataGridViewContentAlignment.MiddleCenter Or DataGridViewContentAlignment.MiddleRight Or _
                    DataGridViewContentAlignment.BottomLeft Or DataGridViewContentAlignment.BottomCenter Or DataGridViewContentAlignment.BottomRight)
                    Case DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopRight
                        textLocation.Y = textLocation.Y
                    Case DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight
                        textLocation.Y = CInt(textLocation.Y + (cellBounds.Height - formattedStringSize.Height) / 2 + 1)
                    Case DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight
                        textLocation.Y = CInt(cellBounds.Bottom - formattedStringSize.Height)
                End Select

                ' The text always uses ControlText, whatever cellStyle.ForeColor or the selection
                ' state is.
                graphics.DrawString(formattedValue.ToString, cellStyle.Font, ForeColorBrush, textLocation)

            End If
        End Sub

    End Class
End Class
