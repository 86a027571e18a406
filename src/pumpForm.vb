''' <summary>
''' The accel pump data: the switch, the interval and two maps of 16 points, written, verified and
''' saved through Form1.
''' </summary>
Public Class pumpForm
    Inherits System.Windows.Forms.Form

    ' Point limits of map 0 and map 1, from the two accel pump entries of the sub form tables;
    ' the points are unsigned words, so none is below 0.
    Public Shared y_max As Single() = {SUBFORM_Y_MAX(0), SUBFORM_Y_MAX(1)}
    ''' <summary>
    ''' y_max and y_min are indexed by the grid row in CellValidating, so each needs an entry for
    ''' both rows.
    ''' </summary>
    Public Shared y_min As Single() = {0, 0}

    ''' <summary>
    ''' Indexed as (map, point), 2 by 16, while the grid cell is addressed as (point, map), so the
    ''' indices swap between the two. It must be filled before Load, which reads every element.
    ''' While it is Nothing, CellValueChanged ignores edits.
    ''' </summary>
    Public pumpdata As Decimal(,)
    Public accelpumpSwitch As Boolean
    ''' <summary>
    ''' Must be between 0.1 and 5 before Load, because setting NumericUpDown.Value outside Minimum
    ''' and Maximum throws ArgumentOutOfRangeException.
    ''' </summary>
    Public accelpumpBetween As Decimal
    Public version As String = ""
    Public model As String = ""
    Public writedate As String = ""
    Public savedate As String = ""
    Public filename As String = ""
    Public fullpathname As String = ""
    Public comment As String = ""
    ''' <summary>
    ''' True means there are no unsaved changes. False makes FormClosing ask before the form closes.
    ''' </summary>
    Public saveFlag As Boolean = True

    Friend WithEvents ToolStrip1 As New ToolStrip
    Friend WithEvents WriteToolStripButton As New ToolStripButton(My.Resources.title_data_write)
    Friend WithEvents VerifyToolStripButton As New ToolStripButton(My.Resources.title_data_verify)
    Friend WithEvents SaveAsToolStripButton As New ToolStripButton(My.Resources.savefileform_title)
    Friend WithEvents CloseToolStripButton As New ToolStripButton("Close")
    Friend WithEvents SwitchCheckBox As New CheckBox
    Friend WithEvents BetweenNumericUpDown As New NumericUpDown
    Friend WithEvents DataGridView1 As New DataGridView

    Public Sub New()
        ToolStrip1.Items.AddRange(New ToolStripItem() {WriteToolStripButton, VerifyToolStripButton, SaveAsToolStripButton, CloseToolStripButton})
        SwitchCheckBox.Text = "Accel pump on"
        SwitchCheckBox.SetBounds(12, 34, 140, 22)
        Dim betweenLabel As New Label
        betweenLabel.Text = "Interval"
        betweenLabel.SetBounds(170, 37, 60, 20)
        BetweenNumericUpDown.SetBounds(232, 34, 80, 20)
        BetweenNumericUpDown.Minimum = 0.1D
        BetweenNumericUpDown.Maximum = 5D
        ' Three decimal places are shown even though the arrows step by 0.1, so a loaded value
        ' such as 0.125 is displayed in full.
        BetweenNumericUpDown.DecimalPlaces = 3
        BetweenNumericUpDown.Increment = 0.1D
        DataGridView1.SetBounds(12, 64, 760, 90)
        DataGridView1.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        DataGridView1.AllowUserToAddRows = False
        DataGridView1.AllowUserToDeleteRows = False
        DataGridView1.RowHeadersWidth = 160
        DataGridView1.ColumnCount = 16
        DataGridView1.RowCount = 2
        For i As Integer = 0 To 15
            DataGridView1.Columns(i).HeaderText = i
            DataGridView1.Columns(i).Width = 36
            ' Sorting is disabled so a column always stays at the point index that pumpdata uses
            ' for it.
            DataGridView1.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        For i As Integer = 0 To 1
            DataGridView1.Rows(i).HeaderCell.Value = SUBFORM_GRAPH(i)
        Next
        Me.Controls.AddRange(New Control() {ToolStrip1, SwitchCheckBox, betweenLabel, BetweenNumericUpDown, DataGridView1})
        Me.ClientSize = New Size(784, 166)
        Me.ShowInTaskbar = False
    End Sub

    Public Sub formTitleSet()
        If filename = "" Then
            Me.Text = PUMP_NAME & My.Resources.newmapname
        Else
            Me.Text = filename & " - " & PUMP_NAME
        End If
    End Sub

    ''' <summary>
    ''' Setting Checked, Value and the cells raises the change handlers, and each of them sets
    ''' saveFlag to False. That is why saveFlag is reset to True last. Writing each cell also copies
    ''' the same value back into pumpdata through CellValueChanged.
    ''' </summary>
    Private Sub pumpForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SwitchCheckBox.Checked = accelpumpSwitch
        BetweenNumericUpDown.Value = accelpumpBetween
        For map As Integer = 0 To 1
            For point As Integer = 0 To 15
                DataGridView1(point, map).Value = pumpdata(map, point)
            Next
        Next
        formTitleSet()
        saveFlag = True
    End Sub

    Private Sub SwitchCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SwitchCheckBox.CheckedChanged
        accelpumpSwitch = SwitchCheckBox.Checked
        saveFlag = False
    End Sub

    Private Sub BetweenNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BetweenNumericUpDown.ValueChanged
        accelpumpBetween = BetweenNumericUpDown.Value
        saveFlag = False
    End Sub

    ' A point must be a number within its map's y_min and y_max.
    Private Sub DataGridView1_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating
        Dim value As Decimal
        ' Unparsable text, or a value outside the row's limits, is rejected. For example, "-1" or
        ' "abc" in row 1 fails because y_min(1) is 0. CancelEdit puts back the cell's previous
        ' value, and e.Cancel keeps the current cell from moving.
        If Not Decimal.TryParse(e.FormattedValue.ToString(), value) OrElse value > y_max(e.RowIndex) OrElse value < y_min(e.RowIndex) Then
            DataGridView1.CancelEdit()
            e.Cancel = True
        End If
    End Sub

    Private Sub DataGridView1_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
        ' Header cells and edits made before pumpdata exists are skipped.
        If e.RowIndex < 0 Or e.ColumnIndex < 0 Or pumpdata Is Nothing Then Exit Sub
        pumpdata(e.RowIndex, e.ColumnIndex) = CDec(DataGridView1(e.ColumnIndex, e.RowIndex).Value)
        saveFlag = False
    End Sub

    Private Sub WriteToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WriteToolStripButton.Click
        ' EndEdit commits a cell that is still being edited, so it is validated and copied into
        ' pumpdata before Form1 reads this form.
        DataGridView1.EndEdit()
        Form1.WritePumpData(Me)
    End Sub

    Private Sub VerifyToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles VerifyToolStripButton.Click
        DataGridView1.EndEdit()
        Form1.VerifyPumpData(Me)
    End Sub

    Private Sub SaveAsToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveAsToolStripButton.Click
        DataGridView1.EndEdit()
        Form1.savePUMPAsfile(Me)
        ' The title is refreshed after the save, so any file name set during the save is shown.
        formTitleSet()
    End Sub

    Private Sub CloseToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseToolStripButton.Click
        Me.Close()
    End Sub

    Private Sub pumpForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If saveFlag = False Then
            If MessageBox.Show(My.Resources.nosaveopen_message, My.Resources.messagebox_warning, _
                               MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                ' Cancel keeps the form open. OK lets it close and discards the changes.
                e.Cancel = True
            End If
        End If
    End Sub
End Class
