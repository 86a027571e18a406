Imports System.Reflection

''' <summary>The grid TableForm shows a map in.</summary>
Public Class DataGridViewUserControl
    Inherits DataGridView

    ' Windows raises CellMouseClick for the headers too, with -1 for the header's index; Mono
    ' raises it for data cells only, so there the header clicks are handed on here. Set only
    ' under Mono.
    Private Shared ReadOnly cellMouseClickKey As FieldInfo = If(Type.GetType("Mono.Runtime") Is Nothing, Nothing, _
        GetType(DataGridView).GetField("CellMouseClickEvent", BindingFlags.NonPublic Or BindingFlags.Static))

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        If cellMouseClickKey Is Nothing Then Exit Sub
        Dim hit As HitTestInfo = HitTest(e.X, e.Y)
        If hit.Type = DataGridViewHitTestType.RowHeader Or hit.Type = DataGridViewHitTestType.ColumnHeader Or hit.Type = DataGridViewHitTestType.TopLeftHeader Then
            ' The event's point is within the header cell.
            Dim x As Integer = e.X, y As Integer = e.Y
            If hit.ColumnIndex >= 0 Then x -= GetColumnDisplayRectangle(hit.ColumnIndex, False).X
            If hit.RowIndex >= 0 Then y -= GetRowDisplayRectangle(hit.RowIndex, False).Y
            Dim handler As DataGridViewCellMouseEventHandler = Events(cellMouseClickKey.GetValue(Nothing))
            If handler IsNot Nothing Then handler(Me, New DataGridViewCellMouseEventArgs(hit.ColumnIndex, hit.RowIndex, x, y, e))
        End If
    End Sub

    ' Windows leaves the selection and the current cell as they are on a right-button press;
    ' Mono selects the cell pressed.
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If cellMouseClickKey Is Nothing Or e.Button <> MouseButtons.Right Then MyBase.OnMouseDown(e)
    End Sub

    ' Windows raises CellParsing for an accepted, changed entry before it stores the value; Mono
    ' stores it straight after CellValidating and never marks the cell changed, so there it is
    ' raised here when the entry differs from what the cell shows.
    Protected Overrides Sub OnCellValidating(ByVal e As DataGridViewCellValidatingEventArgs)
        MyBase.OnCellValidating(e)
        If cellMouseClickKey IsNot Nothing AndAlso Not e.Cancel AndAlso CStr(e.FormattedValue) <> CStr(CurrentCell.FormattedValue) Then
            OnCellParsing(New DataGridViewCellParsingEventArgs(e.RowIndex, e.ColumnIndex, e.FormattedValue, Columns(e.ColumnIndex).ValueType, CurrentCell.InheritedStyle))
        End If
    End Sub
End Class
