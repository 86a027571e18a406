Public Class PumpTests
    Private Shared Function NewPump() As pumpForm
        ' data(2, 16) holds 3 by 17 entries; only rows 0 and 1, points 0 to 15, are filled, and
        ' the rest stay 0.
        Dim data(2, 16) As Decimal
        For point As Integer = 0 To 15
            data(0, point) = point * 10
            data(1, point) = 1000 + point
        Next
        Ui.Main.pumpForm_Create(data, True, 0.25D, "ACCELPUMP", "pump.egp", "", "", "", "2.0", DATAMODEL, "pump comment")
        Return Ui.Children(Of pumpForm)().Last()
    End Function

    <Fact>
    Public Sub Pump_data_written_is_read_back_and_verified()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Dim written As pumpForm = NewPump()
                   written.DataGridView1(3, 1).Value = 77D
                   Assert.False(written.saveFlag)
                   Assert.True(Ui.Main.WritePumpData(written))
                   Assert.True(Ui.Main.readPumpdata())
                   Dim read As pumpForm = Ui.Children(Of pumpForm)().Last()
                   Assert.NotSame(written, read)
                   Assert.True(read.SwitchCheckBox.Checked)
                   Assert.Equal(0.25D, read.BetweenNumericUpDown.Value)
                   ' Cell (3, 1) comes back as the edited 77 and pumpdata(0, 15) as 15 * 10 = 150,
                   ' so both edited and untouched points survive the round trip.
                   Assert.Equal(77D, CDec(read.DataGridView1(3, 1).Value))
                   Assert.Equal(150D, read.pumpdata(0, 15))
                   Assert.Equal({"2.0", DATAMODEL, written.writedate, "pump.egp", "pump comment"}, _
                                {read.version, read.model, read.writedate, read.filename, read.comment})
                   Ui.Messages.Clear()
                   Ui.Main.VerifyPumpData(read)
                   Assert.Equal({R.data_verify_complete}, Ui.Messages)
                   read.DataGridView1(4, 0).Value = 5D
                   Ui.Messages.Clear()
                   Ui.Main.VerifyPumpData(read)
                   ' Grid column 4 of row 0 was 4 * 10 = 40 when written; after it is set to 5,
                   ' the verify report names map 0, point 4, grid value 5 and ECU value 40.
                   Assert.Contains("Data: Map =0 Rpm=4 Data=5 Read=40", Ui.Messages.Single())
                   Ui.CloseAll(Of pumpForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Pump_read_keeps_the_interval_band_and_refuses_points_out_of_range()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Dim pump As Integer = &H2000 + 4 * &H800
                   Ui.Ecu.Memory(pump + 3) = 50 ' interval 0.05 is kept at 0.1
                   Assert.True(Ui.Main.readPumpdata())
                   Assert.Equal(0.1D, Ui.Children(Of pumpForm)().Last().accelpumpBetween)
                   Assert.False(Ui.Children(Of pumpForm)().Last().accelpumpSwitch)
                   Ui.Ecu.Memory(pump + &H40) = &HFF ' map 1 point 0 above y_max
                   Ui.Messages.Clear()
                   ' &HFF in the byte &H40 past the pump block's start is refused; readPumpdata
                   ' fails with comm_failure_num, just as the map read does for its own range.
                   Assert.False(Ui.Main.readPumpdata())
                   Assert.StartsWith(R.comm_failure_num, Ui.Messages.Single())
                   Ui.CloseAll(Of pumpForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Pump_save_as_writes_its_file_and_close_asks_first()
        Ui.Run(Sub()
                   Dim file As String = Path.Combine(Path.GetTempPath(), "pump-" & Guid.NewGuid().ToString("N"))
                   Dim pump As pumpForm = NewPump()
                   For Each entry As String In {"5000", "-300"} ' above y_max, below 0
                       pump.DataGridView1.CurrentCell = pump.DataGridView1(2, 0)
                       pump.DataGridView1.BeginEdit(True)
                       pump.DataGridView1.EditingControl.Text = entry
                       pump.DataGridView1.EndEdit()
                   Next
                   ' Both entries are refused, so cell (2, 0) keeps its value of 2 * 10 = 20 in
                   ' pumpdata.
                   Assert.Equal(20D, pump.pumpdata(0, 2))
                   Ui.SaveAs(file)
                   pump.SaveAsToolStripButton.PerformClick()
                   Dim lines As String() = IO.File.ReadAllLines(file & ".egp")
                   ' File rows 5 and 6 hold the switch as 1 and the interval with three decimals;
                   ' row 8 holds the 1000 + point values.
                   Assert.Equal({"""Switch"",1", """Between"",0.250"}, lines.Skip(5).Take(2).ToArray())
                   Assert.StartsWith("""MAP1"",1000.0,1001.0", lines(8))
                   Assert.True(pump.saveFlag)
                   pump.SwitchCheckBox.Checked = False
                   ' With the switch changed, closing asks first: Cancel keeps the form open with
                   ' nosaveopen_message shown, and OK lets it close and be disposed.
                   Ui.Answer(DialogResult.Cancel)
                   pump.Close()
                   Assert.Contains(R.nosaveopen_message, Ui.Messages)
                   Assert.False(pump.IsDisposed)
                   Ui.Answer(DialogResult.OK)
                   pump.Close()
                   Assert.True(pump.IsDisposed)
               End Sub)
    End Sub
End Class
