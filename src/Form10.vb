''' <summary>Communication test: reads the ECU's status and shows each field.</summary>
Public Class Form10
    Inherits System.Windows.Forms.Form

    Friend WithEvents TestButton As New Button
    Friend WithEvents StatusListBox As New ListBox
    ''' <summary>
    ''' Index i of this list names entry i of Form1.status_split. The display loop reads exactly
    ''' fieldNames.Length (14) entries, so status_split must hold at least that many.
    ''' </summary>
    Private ReadOnly fieldNames As String() = {"status", "rpm", "throttle", "throttle sensor", "spare", _
        "temperature sensor", "rate", "rev limit", "fuel adjust", "fuel full", "ignition adjust", _
        "injector", "ECU ignition", "accel pump"}

    Public Sub New()
        TestButton.SetBounds(12, 12, 120, 26)
        TestButton.Text = "Read status"
        StatusListBox.SetBounds(12, 46, 300, 220)
        Me.Controls.AddRange(New Control() {TestButton, StatusListBox})
        FixedDialog(Me, "Communication test", New Size(324, 278))
    End Sub

    Private Sub TestButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TestButton.Click
        ' The list is cleared before the read, so a failed read leaves it empty rather than
        ' showing the previous results.
        StatusListBox.Items.Clear()
        ' readstatus leaves most failures to its caller.
        If Form1.readstatus() = False Then
            MessageBox.Show(My.Resources.comm_failure, My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        For i As Integer = 0 To fieldNames.Length - 1
            ' Each field is parsed as hexadecimal text, so "1F" is listed as "rpm: 31".
            StatusListBox.Items.Add(fieldNames(i) & ": " & Convert.ToInt32(Form1.status_split(i), 16))
        Next
    End Sub
End Class
