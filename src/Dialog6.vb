''' <summary>Map confirm: the text fields of the three blocks Form1 read into confirm_*.</summary>
Public Class Dialog6
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As New TextBox

    Public Sub New()
        TextBox1.Multiline = True
        TextBox1.ReadOnly = True
        TextBox1.ScrollBars = ScrollBars.Vertical
        TextBox1.SetBounds(12, 12, 460, 380)
        Dim CloseButton As New Button
        CloseButton.SetBounds(382, 400, 90, 26)
        CloseButton.Text = "Close"
        ' Cancel as both the button's result and the form's CancelButton lets Esc and the button
        ' close the dialog the same way.
        CloseButton.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Controls.AddRange(New Control() {TextBox1, CloseButton})
        Me.CancelButton = CloseButton
        ' FixedDialog gives the title, the client size and a fixed, centred, non-resizable frame.
        FixedDialog(Me, "Map confirm", New Size(484, 438))
    End Sub

    Private Sub Dialog6_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim lines As New List(Of String)
        ' One block per index 0 to 2, each six lines then a blank line; an entry left Nothing
        ' shows as an empty value after its label.
        For i As Integer = 0 To 2
            lines.Add("Version: " & Form1.confirm_version(i))
            lines.Add("Model: " & Form1.confirm_model(i))
            lines.Add("Write date: " & Form1.confirm_writedate(i))
            lines.Add("Data type: " & Form1.confirm_datatypestr(i))
            lines.Add("File name: " & Form1.confirm_filename(i))
            lines.Add("Comment: " & Form1.confirm_comment(i))
            lines.Add("")
        Next
        TextBox1.Text = String.Join(vbCrLf, lines)
    End Sub
End Class
