Public Class SettingTests
    Private Shared Function Word(ByVal address As Integer) As Integer
        ' For bytes &H04 and &HB0 this gives 4 * 256 + 176 = 1200.
        Return Ui.Ecu.Memory(address) * 256 + Ui.Ecu.Memory(address + 1)
    End Function

    <Fact>
    Public Sub TPS_points_come_from_the_sensor_within_their_bands()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Ecu.ThrottleSensor = 1200
                   Ui.Connect()
                   Ui.Pump(500)
                   Ui.OnShown(Of Form6)(Sub(f)
                                            f.LowButton.PerformClick()
                                            f.HighButton.PerformClick() ' 1200 is outside the high band
                                            Ui.Ecu.ThrottleSensor = 3000
                                            Dim until As Date = Date.Now.AddSeconds(5) ' until a poll has read it
                                            ' The new sensor value only counts once the main form
                                            ' has read it; status_split(3) is parsed as hex, so
                                            ' 3000 appears as BB8. After five seconds the loop
                                            ' stops waiting either way.
                                            While Convert.ToInt32(Ui.Main.status_split(3), 16) <> 3000 And Date.Now < until
                                                Ui.Pump(100)
                                            End While
                                            f.LowButton.PerformClick()  ' 3000 is outside the low band
                                            f.HighButton.PerformClick()
                                            f.WriteButton.PerformClick()
                                            f.Close()
                                        End Sub)
                   Ui.Main.TPSSettingToolStripMenuItem.PerformClick()
                   ' Each out-of-band click left its point unchanged and added one tps_out_of_band
                   ' message, so the stored points are the in-band readings 1200 and 3000 and
                   ' exactly two such messages appear.
                   Assert.Equal({1200, 3000}, {Word(&H2000), Word(&H2002)})
                   Assert.Equal(2, Ui.Messages.Where(Function(m) m.StartsWith(R.tps_out_of_band)).Count())
                   Dim shown As Decimal() = Nothing
                   Ui.OnShown(Of Form6)(Sub(f)
                                            ' Read before InitButton, so shown holds the points
                                            ' the form opened with, not the initial ones.
                                            shown = {f.LowNumericUpDown.Value, f.HighNumericUpDown.Value}
                                            f.InitButton.PerformClick()
                                            f.WriteButton.PerformClick()
                                            f.Close()
                                        End Sub)
                   Ui.Main.TPSSettingToolStripMenuItem.PerformClick()
                   Assert.Equal({1200D, 3000D}, shown)
                   ' InitButton followed by WriteButton stores INIT_TPS_LOW and INIT_TPS_HIGH at
                   ' the same two addresses.
                   Assert.Equal({INIT_TPS_LOW, INIT_TPS_HIGH}, {Word(&H2000), Word(&H2002)})
               End Sub)
    End Sub

    <Fact>
    Public Sub Rev_limit_is_written_and_reported_back()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Ui.OnShown(Of Form8)(Sub(f)
                                            f.RevLimitNumericUpDown.Value = 9500
                                            f.WriteButton.PerformClick()
                                            f.Close()
                                        End Sub)
                   Ui.Main.RevLimitToolStripMenuItem.PerformClick()
                   Assert.Equal(9500, Word(&H2020))
                   Ui.Pump(600)
                   ' The written value shows in memory at once, but Ui.Main.revlimit is only
                   ' checked after Ui.Pump(600).
                   Assert.Equal(9500, Ui.Main.revlimit)
                   ' a bad checksum, a send failure and a wrong opening reply: each says so and polling goes on
                   Ui.Messages.Clear()
                   Ui.Ecu.Fault("R"c, Function(r) r.Substring(0, 70) & "ZZZZ")
                   ' readword is called directly while the R replies end in ZZZZ, which makes the
                   ' checksum message the first of the three.
                   Assert.False(Ui.Main.readword("Rev limit", &H20))
                   Ui.OnShown(Of Form8)(Sub(f)
                                            Ui.Ecu.Fault("B"c, Function(r) "E2".PadRight(10))
                                            f.WriteButton.PerformClick()
                                            Ui.Ecu.Fault("I"c, Function(r) "X" & r.Substring(1))
                                            f.WriteButton.PerformClick()
                                            f.Close()
                                        End Sub)
                   Ui.Main.RevLimitToolStripMenuItem.PerformClick()
                   Assert.Equal(3, Ui.Messages.Count)
                   Assert.StartsWith(R.comm_failure_checksum, Ui.Messages(0))
                   Assert.StartsWith(R.comm_failure_send, Ui.Messages(1))
                   Assert.StartsWith(R.comm_failure_format, Ui.Messages(2))
                   Assert.False(Ui.Main.commUse Or Application.UseWaitCursor)
                   Ui.Ecu.Rpm = 5000
                   Ui.Pump(600)
                   ' The rpm is changed to 5000 only after all three failures, so nowrpm can match
                   ' only through a reading taken after them.
                   Assert.Equal(5000, Ui.Main.nowrpm)
               End Sub)
    End Sub

    <Fact>
    Public Sub Communication_test_shows_the_fields_or_its_failure()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Ecu.Rpm = 6100
                   Ui.Connect()
                   Dim items As String() = Nothing
                   Ui.OnShown(Of Form10)(Sub(f)
                                             f.TestButton.PerformClick()
                                             items = f.StatusListBox.Items.Cast(Of String)().ToArray()
                                             Ui.Ecu.Stop()
                                             f.TestButton.PerformClick()
                                             f.Close()
                                         End Sub)
                   Ui.Main.TestToolStripMenuItem.PerformClick()
                   Assert.Equal(14, items.Length)
                   Assert.Equal("rpm: 6100", items(1))
                   Assert.Contains(R.comm_failure, Ui.Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub Ignition_mode_is_stored_and_chooses_the_confirmed_block()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Ecu.StoredMode = 7
                   Dim asked As Boolean = False
                   Ui.OnShown(Of Form17)(Sub(f)
                                             asked = True
                                             f.ProRadioButton.Checked = True
                                             f.OKButton.PerformClick()
                                         End Sub)
                   Ui.Connect() ' a stored mode other than 0 and 1 is asked for
                   Assert.True(asked)
                   ' Choosing Pro sets both the running and the stored mode to 1 and turns appMode
                   ' True.
                   Assert.Equal({1, 1}, {Ui.Ecu.RunningMode, Ui.Ecu.StoredMode})
                   Assert.True(Ui.Main.appMode)
                   Dim label As String = Nothing
                   Ui.OnShown(Of Form17)(Sub(f)
                                             ' Captured before Regular is chosen, so the label
                                             ' shows the modes left by the Pro choice.
                                             label = f.ModeLabel.Text
                                             f.RegularRadioButton.Checked = True
                                             f.OKButton.PerformClick()
                                         End Sub)
                   Ui.Main.IgnitionModeSettingToolStripMenuItem.PerformClick()
                   Assert.Equal("Running mode: 1   Stored mode: 1", label)
                   Assert.False(Ui.Main.appMode)
                   Ui.OnShown(Of Form17)(Sub(f)
                                             ' The M lambda replaces the reply with E2 padded to
                                             ' ten characters; unlike the two earlier handlers,
                                             ' this one closes the form itself after OK.
                                             Ui.Ecu.Fault("M"c, Function(r) "E2".PadRight(10))
                                             f.OKButton.PerformClick()
                                             f.Close()
                                         End Sub)
                   Ui.Main.IgnitionModeSettingToolStripMenuItem.PerformClick()
                   Assert.Contains(R.comm_failure_send, Ui.Messages)
                   Assert.False(Ui.Main.commUse Or Application.UseWaitCursor)
                   ' After the failed mode write, a type 3 map still confirms as IGNITION ADJUST.
                   Ui.Main.WriteMapDatagrid(Ui.NewMap(3, Function(x, y) 0D))
                   Dim shown As String = Ui.MapConfirmText()
                   Assert.Contains("Data type: IGNITION ADJUST", shown)
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Replacer_menu_says_there_is_none()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.OnShown(Of Form4)(Sub(f) f.ConnectButton.PerformClick())
                   Ui.Main.ReplacerSettingToolStripMenuItem.PerformClick() ' connects first
                   Assert.Equal({R.noReplacer_message}, Ui.Messages)
                   Assert.False(Ui.Main.ReplacerSettingToolStripMenuItem.Available) ' hidden on this model
               End Sub)
    End Sub
End Class
