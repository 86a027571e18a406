''' <summary>
''' The live panel: the values Form1.Timer1_Tick polls from the ECU, refreshed by its own timer
''' while Form1.commOK.
''' </summary>
Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A monospaced font keeps the 13-character padded names lined up in one column.
    ''' </summary>
    Friend WithEvents Label1 As New Label
    Friend WithEvents Timer1 As New Timer

    Public Sub New()
        Label1.Dock = DockStyle.Fill
        Label1.Font = New Font(FontFamily.GenericMonospace, 10)
        Me.Controls.Add(Label1)
        Me.Text = ENIGMA_NAME
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        ' Every 200 ms the panel only reads fields that Form1 has already polled. It never talks
        ' to the ECU itself.
        Timer1.Interval = 200
        Timer1.Enabled = True
    End Sub

    ' The sensor is a thermistor under a series resistor on the 0 to Vmax scale:
    ' R = RS * raw / (Vmax - raw), then 1/T = 1/(T0 + 25) + ln(R / R25) / B.
    Private Function temperature(ByVal raw As Integer, ByVal rpm As Integer) As Single
        Dim series As Single = RS
        ' A stopped engine (rpm 0) uses RS_engineStop as the series resistance instead of RS.
        If rpm = 0 Then series = RS_engineStop
        ' With raw at half of Vmax, the thermistor's resistance equals the series resistance.
        Dim resistance As Single = series * raw / (Vmax - raw)
        ' Subtracting T0 turns the absolute temperature back into Celsius. It is the same offset
        ' that makes T0 + 25 the reference point.
        Dim celsius As Single = 1 / (1 / (T0 + 25) + Math.Log(resistance / R25) / B) - T0
        ' Fahrenheit conversion, for example 25 C gives 77 F.
        If My.Settings.unitTemperature Then Return celsius * 9 / 5 + 32
        Return celsius
    End Function

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Dim f As Form1 = My.Forms.Form1
        If Not f.commOK Then
            Label1.Text = My.Resources.status_connect_disconnect
            Exit Sub
        End If
        ' Throttle, rate and both ignition values arrive in tenths, and the injector value in
        ' halves. A nowtps of 455 shows 45.5 %, and an injector value of 7 shows 3.5.
        Dim lines As String = _
            "rpm          " & f.nowrpm & vbLf & _
            "Throttle     " & (f.nowtps / 10).ToString("F1") & " %" & vbLf
        If My.Settings.hasTemperature Then
            ' PadRight(13) matches the width of the fixed labels. This line appears only when the
            ' temperature setting is on.
            lines &= (TEMPERATURE_TYPE & " temp.").PadRight(13) & temperature(f.nowtemp, f.nowrpm).ToString("F1") & _
                    If(My.Settings.unitTemperature, " F", " C") & vbLf
        End If
        lines &= "Rate         " & (f.nowRate / 10).ToString("F1") & " %" & vbLf & _
                "Rev limit    " & f.revlimit & vbLf & _
                "Fuel adjust  " & f.nowfueladd & vbLf & _
                "Fuel full    " & f.nowfuelfull & vbLf & _
                "Ign. adjust  " & (f.nowigniter / 10).ToString("F1") & vbLf & _
                "Injector     " & (f.nowEcuInjecterOn / 2).ToString("F1") & vbLf & _
                "ECU ignition " & (f.nowECUigniter / 10).ToString("F1") & vbLf & _
                "Accel pump   " & f.nowAccelPump
        Label1.Text = lines
    End Sub
End Class
