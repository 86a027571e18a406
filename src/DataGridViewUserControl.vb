Imports System.Reflection

''' <summary>The grid TableForm shows a map in.</summary>
Public Class DataGridViewUserControl
    Inherits DataGridView

    ' Windows raises CellMouseClick for the headers too, with -1 for the header's index; Mono
    ' raises it for data cells only, so there the header clicks are handed on here.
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
End Class
