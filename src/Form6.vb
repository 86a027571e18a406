''' <summary>
''' TPS setting: the throttle sensor's low and high points (words 0 and 1 at offset 0 of the
''' settings block), taken from the sensor's raw reading within their bands.
''' </summary>
Public Class Form6
    Inherits System.Windows.Forms.Form

    Friend WithEvents LowNumericUpDown As New NumericUpDown
    Friend WithEvents HighNumericUpDown As New NumericUpDown
    Friend WithEvents LowButton As New Button
    Friend WithEvents HighButton As New Button
    Friend WithEvents InitButton As New Button
    Friend WithEvents WriteButton As New Button
    ''' <summary>
    ''' The offset that readword and writeword use for the TPS pair. Words 0 and 1 there are the low
    ''' and high points.
    ''' </summary>
    Private Const TPS_OFFSET As Integer = 0

    Public Sub New()
        Dim lowLabel As New Label, highLabel As New Label
        lowLabel.Text = "Low point"
        highLabel.Text = "High point"
        lowLabel.SetBounds(12, 15, 80, 20)
        highLabel.SetBounds(12, 45, 80, 20)
        LowNumericUpDown.SetBounds(100, 12, 80, 20)
        HighNumericUpDown.SetBounds(100, 42, 80, 20)
        ' Each point is one 16-bit word, so any value up to &HFFFF must fit.
        LowNumericUpDown.Maximum = &HFFFF
        HighNumericUpDown.Maximum = &HFFFF
        LowButton.SetBounds(190, 10, 140, 26)
        HighButton.SetBounds(190, 40, 140, 26)
        InitButton.SetBounds(12, 80, 140, 26)
        WriteButton.SetBounds(190, 80, 140, 26)
        LowButton.Text = "Set low from sensor"
        HighButton.Text = "Set high from sensor"
        InitButton.Text = "Initial values"
        WriteButton.Text = My.Resources.title_data_write
        Me.Controls.AddRange(New Control() {lowLabel, highLabel, LowNumericUpDown, HighNumericUpDown, LowButton, HighButton, InitButton, WriteButton})
        FixedDialog(Me, "TPS setting", New Size(344, 118))
    End Sub

    Private Sub Form6_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' If readword returns False, both boxes keep their previous values.
        If Form1.readword(Me.Text, TPS_OFFSET) Then
            ' The high byte comes first. Bytes &H01, &H2C give 1 * 256 + 44 = 300.
            LowNumericUpDown.Value = Form1.readTemp(0) * &H100 + Form1.readTemp(1)
            HighNumericUpDown.Value = Form1.readTemp(2) * &H100 + Form1.readTemp(3)
        End If
    End Sub

    ' The sensor's raw reading (status field 3) becomes the point only within its band.
    Private Sub takeSensor(ByVal under As Integer, ByVal upper As Integer, ByVal point As NumericUpDown)
        ' Field 3 of the status line is hexadecimal text, so "1A" gives 26.
        Dim raw As Integer = Convert.ToInt32(Form1.status_split(3), 16)
        ' The band is inclusive. A reading equal to either bound is accepted.
        If raw < under Or raw > upper Then
            MessageBox.Show(My.Resources.tps_out_of_band & " (" & under & " - " & upper & ": " & raw & ")", My.Resources.messagebox_error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' This is reached only inside the band. An out-of-band reading shows the message and
        ' leaves the box as it was.
        point.Value = raw
    End Sub

    Private Sub LowButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LowButton.Click
        takeSensor(TPS_LOW_UNDER, TPS_LOW_UPPER, LowNumericUpDown)
    End Sub

    Private Sub HighButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HighButton.Click
        takeSensor(TPS_HI_UNDER, TPS_HI_UPPER, HighNumericUpDown)
    End Sub

    Private Sub InitButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InitButton.Click
        ' Initial values only change the boxes. Nothing goes to the ECU until Write is clicked.
        LowNumericUpDown.Value = INIT_TPS_LOW
        HighNumericUpDown.Value = INIT_TPS_HIGH
    End Sub

    ' writeword sends readTemp(0) to readTemp(31), which readword filled on load.
    Private Sub WriteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WriteButton.Click
        ' Each point is split back into high and low bytes. 300 \ 256 = 1 and 300 Mod 256 = 44,
        ' which matches the order the load step reads.
        Form1.readTemp(0) = LowNumericUpDown.Value \ &H100
        Form1.readTemp(1) = LowNumericUpDown.Value Mod &H100
        Form1.readTemp(2) = HighNumericUpDown.Value \ &H100
        Form1.readTemp(3) = HighNumericUpDown.Value Mod &H100
        ' The completion message appears only when writeword reports success.
        If Form1.writeword(Me.Text, TPS_OFFSET) Then
            MessageBox.Show(My.Resources.data_write_complete, My.Resources.messagebox_infomation, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
