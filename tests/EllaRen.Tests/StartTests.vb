Imports System.Diagnostics

Public Class StartTests
    <Fact>
    Public Sub Program_starts_and_stays_up()
        ' Runs the built program under mono as a separate process. The assembly path is quoted so
        ' a path with spaces stays one argument, and UseShellExecute False starts it directly.
        Dim start As New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """")
        start.UseShellExecute = False
        Using p As Process = Process.Start(start)
            ' A program still running after five seconds counts as a pass and is killed so no
            ' process outlives the test; one that exits sooner fails the assertion.
            Dim exited As Boolean = p.WaitForExit(5000)
            If Not exited Then p.Kill()
            Assert.False(exited, "EllaRen.exe ended on its own")
        End Using
    End Sub

    <Fact>
    Public Sub Main_window_holds_menus_and_live_panel()
        Ui.Run(Sub()
                   Assert.True(Ui.Main.IsMdiContainer)
                   ' At start-up exactly one live panel (Form3) is an MDI child, and the four top
                   ' menus come in this order, with their access-key ampersands.
                   Assert.Single(Ui.Children(Of Form3)())
                   Assert.Equal({"&File", "&Edit", "&View", "&ENIGMA"}, Ui.Main.MenuStrip1.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())
               End Sub)
    End Sub
    <Fact>
    Public Sub Live_panel_shows_the_polled_values_in_the_chosen_unit()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Ecu.Rpm = 0
                   Ui.Ecu.Throttle = 300
                   Ui.Ecu.TemperatureSensor = 2000
                   Ui.Connect()
                   Dim panel As Form3 = Ui.Children(Of Form3)().Single()
                   Ui.Main.CelsiusToolStripMenuItem.PerformClick()
                   Ui.Pump(800)
                   Assert.Contains("Throttle     30.0 %", panel.Label1.Text)
                   Assert.Contains("Oil temp.    47.9 C", panel.Label1.Text) ' engine stopped: RS_engineStop
                   Ui.Ecu.Rpm = 2500
                   Ui.Main.FahrenheitToolStripMenuItem.PerformClick()
                   Ui.Pump(800)
                   Assert.True(Ui.Main.FahrenheitToolStripMenuItem.Checked And Not Ui.Main.CelsiusToolStripMenuItem.Checked)
                   ' The chosen unit is kept in the application settings, True for Fahrenheit; the
                   ' last click sets it back to False so later tests start in Celsius.
                   Assert.True(Global.EllaRen.My.MySettings.Default.unitTemperature)
                   Assert.Contains("rpm          2500", panel.Label1.Text)
                   Assert.Contains("Oil temp.    130.6 F", panel.Label1.Text)
                   Ui.Main.CelsiusToolStripMenuItem.PerformClick()
                   Assert.False(Global.EllaRen.My.MySettings.Default.unitTemperature)
               End Sub)
    End Sub

    <Fact>
    Public Sub Layout_reset_and_cascade_place_the_windows()
        Ui.Run(Sub()
                   Dim panel As Form3 = Ui.Children(Of Form3)().Single()
                   panel.Location = New Point(400, 300)
                   Ui.Main.LayoutResetToolStripMenuItem.PerformClick()
                   ' Layout reset moves the panel back to panelform_x, panelform_y, wherever it
                   ' had been moved.
                   Assert.Equal(New Point(Ui.Main.panelform_x, Ui.Main.panelform_y), panel.Location)
                   Ui.NewMap(2, Function(x, y) 1D)
                   Ui.NewMap(3, Function(x, y) 1D)
                   Ui.Main.CascadeToolStripMenuItem.PerformClick()
                   Dim places As Point() = Ui.Main.MdiChildren.Select(Function(f) f.Location).ToArray()
                   ' After cascade every MDI child, the panel and both maps, has its own location
                   ' and its own X, so no two windows start in the same column.
                   Assert.Equal(places.Length, places.Distinct().Count())
                   Assert.Equal(places.Length, places.Select(Function(p) p.X).Distinct().Count())
                   Ui.CloseAll(Of TableForm)()
               End Sub)
    End Sub
End Class
