Public Class MapTests
    ' ADJUST: signed, halves, 64 columns over two blocks.
    Private Shared Function adjust(ByVal x As Integer, ByVal y As Integer) As Decimal
        ' Column 0 of row 20 gives (0 - 20) * 10 + 20 * 0.5 = -190, and column 31 of row 0 gives
        ' 110; the range runs from -200 to 440, so both negative values and half steps are
        ' exercised.
        Return (x - 20) * 10 + y * 0.5D
    End Function

    <Fact>
    Public Sub Map_written_is_read_back_into_a_new_table()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Dim written As TableForm = Ui.NewMap(0, AddressOf adjust)
                   Assert.True(Ui.Main.WriteMapDatagrid(written))
                   Assert.Contains(R.data_write_complete, Ui.Messages)
                   Assert.True(Ui.Main.readMap1(0))
                   Dim read As TableForm = Ui.Children(Of TableForm)().Last()
                   Assert.NotSame(written, read)
                   For x As Integer = 0 To 63
                       For y As Integer = 0 To 20
                           Assert.Equal(adjust(x, y), CDec(read.DataGridViewUserControl1(x, y).Value))
                       Next
                   Next
                   ' Besides the cells, the header fields written with the map must come back on
                   ' the new form, including the very writedate of the written one.
                   Assert.Equal({"2.0", DATAMODEL, written.writedate, "test0.egm", "comment 0", "ADJUST"}, _
                                {read.version, read.model, read.writedate, read.filename, read.comment, read.typestring})
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Written_map_takes_the_ECU_layout()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   ' grid row 20 is 0 % throttle, the first row in the block
                   Ui.Main.WriteMapDatagrid(Ui.NewMap(0, AddressOf adjust))
                   Dim word = Function(address As Integer) Ui.Ecu.Memory(address) * 256 + Ui.Ecu.Memory(address + 1)
                   ' Block 1 starts at &H2800 and block 9 at &H6800; columns 0 to 31 lie in block
                   ' 1, and since column 40 is word 8 of block 9, columns 32 to 63 lie in block 9.
                   Dim bank1 As Integer = &H2000 + 1 * &H800, bank9 As Integer = &H2000 + 9 * &H800
                   ' adjust(0, 20) * 2 = -380 is stored as the unsigned word 65536 - 380 = 65156,
                   ' hence the &H10000 added to the expected value.
                   Assert.Equal(&H10000 + CInt(adjust(0, 20) * 2), word(bank1))            ' -190 signed, x2
                   ' Grid row 0 is block row 20: 20 * 32 + 31 = 671 words in, at byte offset 1342,
                   ' holding 110 * 2 = 220.
                   Assert.Equal(CInt(adjust(31, 0) * 2), word(bank1 + (20 * 32 + 31) * 2))  ' 100 % row
                   Assert.Equal(CInt(adjust(40, 20) * 2), word(bank9 + 8 * 2))             ' column 40 in block 9
                   ' The type text sits &H660 bytes into block 1, past the 21 * 32 words (1344
                   ' bytes) of cells.
                   Assert.Equal("DAUJTS", Text.Encoding.ASCII.GetString(Ui.Ecu.Memory, bank1 + &H660, 6)) ' bytes swapped in pairs
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Verify_reports_OK_then_a_changed_cell_and_dwell()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) x + y / 10D, 3.5D)
                   Ui.Main.WriteMapDatagrid(map)
                   Ui.Messages.Clear()
                   Ui.Main.VerifyMapDatagrid(map)
                   Assert.Equal({R.data_verify_complete}, Ui.Messages)
                   map.DataGridViewUserControl1(5, 3).Value = 40D
                   map.subdata(7) = 2.5D
                   Ui.Messages.Clear()
                   Ui.Main.VerifyMapDatagrid(map)
                   ' Cell (5, 3) held 5 + 3 / 10 = 5.3 when written; the report names it as 85 %
                   ' throttle and 2500 rpm, and sub value 7 as 4500 rpm. Both must appear in the
                   ' single message that Single requires.
                   Assert.Contains("Map Data: Th=85% Rpm=2500 Data=40 Read=", Ui.Messages.Single())
                   Assert.Contains("DWELL Data: Rpm=4500 Data=2.5 Read=3.5", Ui.Messages.Single())
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Map_confirm_shows_the_three_blocks()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Ui.Main.WriteMapDatagrid(Ui.NewMap(3, Function(x, y) 1D))
                   Dim shown As String = Ui.MapConfirmText()
                   Assert.Contains("Data type: IGNITION ADJUST", shown)
                   Assert.Contains("Comment: comment 3", shown)
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub

    <Fact>
    Public Sub Read_stops_at_a_value_out_of_range()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Ui.Ecu.Memory(&H2000 + 10 * &H800 + 100) = &HFF ' ignition above 65 degrees
                   Assert.False(Ui.Main.readMap1(2))
                   Assert.StartsWith(R.comm_failure_num, Ui.Messages.Single())
                   Assert.Empty(Ui.Children(Of TableForm)())
                   ' The lambda keeps the first 70 characters of an R reply and appends ZZZZ. The
                   ' &HFF byte is still in memory, so getting the checksum message rather than
                   ' comm_failure_num shows the checksum is tested before the values.
                   Ui.Ecu.Fault("R"c, Function(r) r.Substring(0, 70) & "ZZZZ")
                   Ui.Messages.Clear()
                   Assert.False(Ui.Main.readMap1(2))
                   Assert.StartsWith(R.comm_failure_checksum, Ui.Messages.Single())
                   Assert.False(Ui.Main.commUse)
               End Sub)
    End Sub

    <Fact>
    Public Sub Save_as_save_and_export_write_their_files()
        Ui.Run(Sub()
                   ' A fresh folder per run, so that files left by earlier runs cannot satisfy the
                   ' reads below.
                   Dim dir As String = Path.Combine(Path.GetTempPath(), "ellaren-" & Guid.NewGuid().ToString("N"))
                   Directory.CreateDirectory(dir)
                   Dim map As TableForm = Ui.NewMap(2, Function(x, y) x, 3.8D)
                   Ui.SaveAs(Path.Combine(dir, "first"))
                   Ui.Main.saveMapAsfile(map)
                   Dim saved As String = Path.Combine(dir, "first.egi")
                   Dim lines As String() = File.ReadAllLines(saved)
                   Assert.Equal("""Version"",""Enigma"",""2.0"",""CYGNUS_SED8J"",""IGNITION""", lines(0))
                   ' Row 6 is the 0 % row, and since each value is its column number its first
                   ' cells read 0.0, 1.0, 2.0; the SUB row repeats the 3.8 given to NewMap.
                   Assert.Equal("""0%"",0.0,1.0,2.0", String.Join(",", lines(6).Split(","c).Take(4)))
                   Assert.StartsWith("""SUB"",3.8,3.8", lines(27))
                   Assert.True(map.saveFlag)
                   map.comment = "changed"
                   ' Saving again under map.fullpathname must overwrite first.egi in place, which
                   ' the changed Comment row in that file shows.
                   Ui.Main.saveMAPfile(map.fullpathname, map)
                   Assert.Equal("""Comment"",changed", File.ReadAllLines(saved)(4))
                   Ui.SaveAs(Path.Combine(dir, "table"))
                   Ui.Main.exportCsvAsfile(map)
                   Dim csv As String() = File.ReadAllLines(Path.Combine(dir, "table.csv"))
                   ' The CSV scales by ten: 0.0, 1.0 and 2.0 become 0, 10 and 20, and the 3.8 sub
                   ' value in row 22 becomes 38.
                   Assert.StartsWith(vbTab & "{0,10,20,", csv(0))
                   Assert.StartsWith(vbTab & "{38,38,", csv(22))
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub
End Class
