''' <summary>Rev limit setting: word 0 at offset &amp;H20 of the settings block, in rpm.</summary>
Public Class Form8
    Inherits System.Windows.Forms.Form

    Friend WithEvents RevLimitNumericUpDown As New NumericUpDown
    Friend WithEvents WriteButton As New Button
    ''' <summary>
    ''' The rev limit is word 0 of the block read at this offset.
    ''' </summary>
    Private Const REVLIMIT_OFFSET As Integer = &H20

    Public Sub New()
        Dim Label1 As New Label
        Label1.Text = "Rev limit (rpm)"
        Label1.SetBounds(12, 15, 100, 20)
        RevLimitNumericUpDown.SetBounds(120, 12, 90, 20)
        ' The arrows step by 100 rpm, and the value cannot go past RPM_MAX.
        RevLimitNumericUpDown.Maximum = Form1.RPM_MAX
        RevLimitNumericUpDown.Increment = 100
        WriteButton.SetBounds(220, 10, 90, 26)
        WriteButton.Text = My.Resources.title_data_write
        Me.Controls.AddRange(New Control() {Label1, RevLimitNumericUpDown, WriteButton})
        FixedDialog(Me, "Rev limit", New Size(322, 48))
    End Sub

    Private Sub Form8_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Form1.readword(Me.Text, REVLIMIT_OFFSET) Then
            ' Math.Min keeps a stored value above RPM_MAX from exceeding Maximum, which
            ' NumericUpDown would reject with an exception. Bytes &H2E, &HE0 give 12000.
            RevLimitNumericUpDown.Value = Math.Min(Form1.readTemp(0) * &H100 + Form1.readTemp(1), Form1.RPM_MAX)
        End If
    End Sub

    Private Sub WriteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WriteButton.Click
        ' 12000 splits into 12000 \ 256 = 46 (&H2E) and 12000 Mod 256 = 224 (&HE0), high byte
        ' first.
        Form1.readTemp(0) = RevLimitNumericUpDown.Value \ &H100
        Form1.readTemp(1) = RevLimitNumericUpDown.Value Mod &H100
        ' writeword sends the buffer that readword filled on load, with its first two bytes
        ' replaced here.
        If Form1.writeword(Me.Text, REVLIMIT_OFFSET) Then
            MessageBox.Show(My.Resources.data_write_complete, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
