' Menu handlers that insert or delete whole rows and insert whole columns in the 21-row grid (rows
' 0 to 20), driven by the Select_Row and Select_Col flag arrays. Each handler marks the table
' unsaved and calls saveUndoBuffer before changing anything. It sets refreshDisable while cells
' are moved, and recolours every cell it writes with igtocolor. Afterwards it clears the grid
' selection and every row and column flag, then calls chartForm_PictureBox5_Refresh so the chart
' matches the table.
Partial Public Class TableForm
    Inherits Form

#Region "テーブル編集ルーチン"
	''' <summary>
	''' Inserts a zeroed row at each flagged row and pushes the rows below it down by one. The old
	''' contents of row 20 drop off the bottom.
	''' </summary>
	Private Sub InsertLineToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertLineToolStripMenuItem.Click
        Dim DataGridViewUserControl1 As DataGridViewUserControl = Me.DataGridViewUserControl1
        Me.saveFlag = False
        saveUndoBuffer()

		refreshDisable = True

        Dim y As Object
        Dim x As Object
        Dim c As Object

        ' The flag is cleared before shifting, so the blank row created at y is not handled again
        ' when the loop moves on to y + 1.
        For y = 0 To 20
            If Select_Row(y) Then
                Select_Row(y) = False
                ' Copies run from the bottom up, so each row is read before it is overwritten. For
                ' example, with y = 5, row 20 takes row 19 and so on, and row 6 takes row 5 last.
                For x = 20 To y + 1 Step -1
                    For c = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        DataGridViewUserControl1.Item(c, x).value = DataGridViewUserControl1.Item(c, x - 1).value
                        DataGridViewUserControl1.Item(c, x).Style.BackColor = igtocolor(DataGridViewUserControl1.Item(c, x).Value, tableColor_saturation, dataType)
                    Next
                Next
                ' Row y still holds its old values, now duplicated in row y + 1, so it is zeroed
                ' to become the inserted row.
                For c = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    DataGridViewUserControl1.Item(c, y).value = 0
                    DataGridViewUserControl1.Item(c, y).Style.BackColor = igtocolor(DataGridViewUserControl1.Item(c, y).Value, tableColor_saturation, dataType)
                Next
            End If
        Next
        refreshDisable = False
        cell_color_flag = True    'trick... tableColor_saturationは変動しないのでS,Vが不変と仮定し、Hを参照して色を復元する。

        DataGridViewUserControl1.CurrentCell = Nothing
        DataGridViewUserControl1.ClearSelection()

        For y = 0 To 20
            Select_Row(y) = False
        Next
        For c = 0 To Appsetting.SPDCOLUM(dataType) - 1
            Select_Col(c) = False
        Next

        chartForm_PictureBox5_Refresh()

	End Sub

    ''' <summary>
    ''' Removes each flagged row by pulling the rows below it up by one and zeroing row 20.
    ''' </summary>
    Private Sub DeleteLineToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteLineToolStripMenuItem.Click

        Dim y, x, c As Object
        Dim DataGridViewUserControl1 As DataGridViewUserControl = Me.DataGridViewUserControl1
        Me.saveFlag = False
        saveUndoBuffer()

        refreshDisable = True

        For y = 0 To 20
' Label target: after a delete, the row that moved into y is tested again without advancing y.
AgainL:
            If Select_Row(y) Then
                For x = y To 19
                    For c = 0 To Appsetting.SPDCOLUM(dataType) - 1
                        DataGridViewUserControl1.Item(c, x).value = DataGridViewUserControl1.Item(c, x + 1).value
                        DataGridViewUserControl1.Item(c, x).Style.BackColor = igtocolor(DataGridViewUserControl1.Item(c, x).Value, tableColor_saturation, dataType)
                    Next
                    ' The flags move with the data, so a flagged row that moves up keeps its flag.
                    Select_Row(x) = Select_Row(x + 1)
                Next
                ' When the For loop ends, x is 20, so this zeroes the last row. When y = 20 the
                ' copy loop is skipped and row 20 is simply cleared.
                For c = 0 To Appsetting.SPDCOLUM(dataType) - 1
                    DataGridViewUserControl1.Item(c, x).value = 0
                    DataGridViewUserControl1.Item(c, x).Style.BackColor = igtocolor(DataGridViewUserControl1.Item(c, x).Value, tableColor_saturation, dataType)
                Next
                Select_Row(x) = False
                ' If rows 3 and 4 are both flagged, deleting row 3 moves the old row 4 and its
                ' flag into row 3, and this jump deletes it too. The loop ends because each pass
                ' leaves one fewer true flag.
                GoTo AgainL
            End If
        Next

        refreshDisable = False
        cell_color_flag = True    'trick... tableColor_saturationは変動しないのでS,Vが不変と仮定し、Hを参照して色を復元する。

        DataGridViewUserControl1.CurrentCell = Nothing
        DataGridViewUserControl1.ClearSelection()

        For y = 0 To 20
            Select_Row(y) = False
        Next
        For c = 0 To Appsetting.SPDCOLUM(dataType) - 1
            Select_Col(c) = False
        Next

        chartForm_PictureBox5_Refresh()

    End Sub

    ''' <summary>
    ''' The column version of row insertion. It works across Appsetting.SPDCOLUM(dataType) columns,
    ''' and the contents of the last column are lost.
    ''' </summary>
    Private Sub InsertColumnToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InsertColumnToolStripMenuItem.Click
        Dim y As Object
        Dim x As Object
        Dim c As Object
        Dim DataGridViewUserControl1 As DataGridViewUserControl = Me.DataGridViewUserControl1
        Me.saveFlag = False
        saveUndoBuffer()

        refreshDisable = True

        For c = 0 To Appsetting.SPDCOLUM(dataType) - 1
            If Select_Col(c) Then
                Select_Col(c) = False
                ' Shifts right-to-left so each column is read before it is overwritten.
                For x = Appsetting.SPDCOLUM(dataType) - 1 To c + 1 Step -1
                    For y = 0 To 20
                        DataGridViewUserControl1.Item(x, y).value = DataGridViewUserControl1.Item(x - 1, y).value
                        DataGridViewUserControl1.Item(x, y).Style.BackColor = igtocolor(DataGridViewUserControl1.Item(x, y).Value, tableColor_saturation, dataType)
                    Next
                Next
                ' Blanks the flagged column, which is now a copy of its right neighbour.
                For y = 0 To 20
                    DataGridViewUserControl1.Item(c, y).value = 0
                    DataGridViewUserControl1.Item(c, y).Style.BackColor = igtocolor(DataGridViewUserControl1.Item(c, y).Value, tableColor_saturation, dataType)
                Next
            End If
        Next

        refreshDisable = False
        cell_color_flag = True    'trick... tableColor_saturationは変動しないのでS,Vが不変と仮定し、Hを参照して色を復元する。
        DataGridViewUserControl1.CurrentCell = Nothing
        DataGridViewUserControl1.ClearSelection()

        For y = 0 To 20
            Select_Row(y) = False
        Next

        For c = 0 To Appsetting.SPDCOLUM(dataType) - 1
            Select_Col(c) = False
        Next

        chartForm_PictureBox5_Refresh()

    End Sub
#End Region

End Class
