Imports System.Diagnostics

Public Class StartTests
    <Fact>
    Public Sub Program_starts_and_stays_up()
        Dim start As New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """")
        start.UseShellExecute = False
        Using p As Process = Process.Start(start)
            Dim exited As Boolean = p.WaitForExit(5000)
            If Not exited Then p.Kill()
            Assert.False(exited, "EllaRen.exe ended on its own")
        End Using
    End Sub

    <Fact>
    Public Sub Main_window_holds_menus_and_live_panel()
        Ui.Run(Sub()
                   Assert.True(Ui.Main.IsMdiContainer)
                   Assert.Single(Ui.Children(Of Form3)())
                   Assert.Equal({"&File", "&Edit", "&View", "&ENIGMA"}, Ui.Main.MenuStrip1.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())
               End Sub)
    End Sub
End Class
