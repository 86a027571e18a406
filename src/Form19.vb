''' <summary>The Read menu's dialog: the data type to read, left in result.</summary>
Public Class Form19
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stays Nothing unless OK is clicked. After that it holds the Tag of the checked button, which
    ''' is one of the five type strings in the constructor.
    ''' </summary>
    Public result As String
    Private ReadOnly choices As New List(Of RadioButton)

    Public Sub New()
        ' types and titles are parallel arrays, so index i pairs a type tag with the caption shown
        ' for it.
        Dim types As String() = {"INJECTIONADJ", "INJECTION", "IGNITION", "IGNITIONADJ", "ACCELPUMP"}
        Dim titles As Object() = {MAP_NAME(0), MAP_NAME(1), MAP_NAME(2), MAP_NAME(3), PUMP_NAME}
        For i As Integer = 0 To types.Length - 1
            Dim choice As New RadioButton
            choice.SetBounds(12, 12 + i * 26, 250, 22)
            choice.Text = titles(i)
            choice.Tag = types(i)
            ' The first choice starts checked. Since all five buttons share one container,
            ' WinForms keeps exactly one checked, so the OK handler always finds one.
            choice.Checked = (i = 0)
            choices.Add(choice)
            Me.Controls.Add(choice)
        Next
        Dim OKButton As New Button, CancelButton1 As New Button
        OKButton.SetBounds(76, 146, 90, 26)
        CancelButton1.SetBounds(172, 146, 90, 26)
        OKButton.Text = "OK"
        CancelButton1.Text = "Cancel"
        ' The button's DialogResult closes the dialog after its Click handler has run, so result
        ' is already set when ShowDialog returns OK.
        OKButton.DialogResult = Windows.Forms.DialogResult.OK
        CancelButton1.DialogResult = Windows.Forms.DialogResult.Cancel
        AddHandler OKButton.Click, AddressOf OKButton_Click
        Me.Controls.AddRange(New Control() {OKButton, CancelButton1})
        Me.AcceptButton = OKButton
        Me.CancelButton = CancelButton1
        FixedDialog(Me, My.Resources.title_data_read, New Size(274, 184))
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        For Each choice As RadioButton In choices
            ' Tag is an Object, converted to String on assignment.
            If choice.Checked Then result = choice.Tag
        Next
    End Sub
End Class
