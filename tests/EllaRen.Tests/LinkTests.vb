Public Class LinkTests
    <Fact>
    Public Sub Connect_signs_on_and_polls()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Ecu.Rpm = 4200
                   Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE") ' a comma for the decimal point
                   Ui.OnShown(Of Form4)(Sub(f)
                                            ' a second click while the first connect runs
                                            f.BeginInvoke(New Action(Sub() If f.ConnectButton.Enabled Then f.ConnectButton.PerformClick()))
                                            ' The click queued with BeginInvoke only fires if the
                                            ' button is enabled when it runs, so it may or may not
                                            ' start a second connect; either way no message may
                                            ' come of it, which the empty Ui.Messages check after
                                            ' Connect asserts.
                                            f.ConnectButton.PerformClick()
                                            f.Close()
                                        End Sub)
                   Ui.Main.Connect()
                   Threading.Thread.CurrentThread.CurrentCulture = culture
                   Assert.Empty(Ui.Messages)
                   Assert.True(Ui.Main.ConnectToolStripMenuItem.Checked)
                   Assert.Equal(R.status_connect_connect, Ui.Main.ConnectToolStripStatusLabel.Text)
                   Assert.True(Ui.Main.ReadToolStripMenuItem.Enabled)
                   Ui.Pump(700)
                   ' The rpm of 4200 set before connecting is only checked after Ui.Pump(700);
                   ' straight after Connect the test checks just the menu, status label and Read
                   ' item.
                   Assert.True(Ui.Main.commOK)
                   Assert.Equal(4200, Ui.Main.nowrpm)
               End Sub)
    End Sub

    <Fact>
    Public Sub Disconnect_puts_the_menus_back()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Ui.Main.Disconnect()
                   ' Disconnect must undo each connect-time change: the Connect item unchecked,
                   ' Timer1 stopped, the Read item disabled again and the status label switched to
                   ' the disconnect text.
                   Assert.False(Ui.Main.ConnectToolStripMenuItem.Checked)
                   Assert.False(Ui.Main.Timer1.Enabled)
                   Assert.False(Ui.Main.ReadToolStripMenuItem.Enabled)
                   Assert.Equal(R.status_connect_disconnect, Ui.Main.ConnectToolStripStatusLabel.Text)
               End Sub)
    End Sub

    <Theory>
    <InlineData("password", "03.10", "Yv06", "comm_password_error")>
    <InlineData("", "03.11", "Yv06", "comm_ignore_version")>
    <InlineData("", "03.10", "Yv07", "comm_ignore_model")>
    <InlineData("", "3.100", "Yv06", "comm_err_version")>
    Public Sub Sign_on_replies_are_checked(ByVal password As String, ByVal version As String, ByVal model As String, ByVal message As String)
        Ui.Run(Sub()
                   Ui.NewEcu(password)
                   Ui.Ecu.Version = version
                   Ui.Ecu.Model = model
                   Ui.Connect()
                   Assert.False(Ui.Main.ConnectToolStripMenuItem.Checked)
                   Assert.Contains(R.ResourceManager.GetString(message), Ui.Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_reply_that_never_comes_offers_a_reconnect()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Connect()
                   Ui.Ecu.Fault("R"c, Function(r) "")
                   Ui.Answer(DialogResult.Retry)
                   Ui.OnShown(Of Form4)(Sub(f) f.Close()) ' the reconnect is given up
                   ' The lambda for 'R' returns an empty string whatever reply r it is given; with
                   ' Retry answered and Form4 then closed unconnected, readMap1(2) must fail and
                   ' leave exactly one comm_err message.
                   Assert.False(Ui.Main.readMap1(2))
                   Assert.Equal({R.comm_err}, Ui.Messages)
                   ' Or on two Booleans, so the assert passes only when commBusy and commUse were
                   ' both cleared after the failed read.
                   Assert.False(Ui.Main.commBusy Or Ui.Main.commUse)
               End Sub)
    End Sub

    <Fact>
    Public Sub Connect_without_an_answer_or_a_port_says_so()
        Ui.Run(Sub()
                   Ui.NewEcu()
                   Ui.Ecu.Stop()
                   Ui.Connect()
                   Assert.Contains(R.comm_ignore_answer, Ui.Messages)
                   Ui.OnShown(Of Form4)(Sub(f)
                                            ' Clearing both SelectedIndex and Text leaves no port
                                            ' name at all, which the connect must report with
                                            ' comm_not_port and leave the Connect item unchecked.
                                            f.ComboBox1.SelectedIndex = -1
                                            f.ComboBox1.Text = ""
                                            f.ConnectButton.PerformClick()
                                            f.Close()
                                        End Sub)
                   Ui.Main.Connect()
                   Assert.Contains(R.comm_not_port, Ui.Messages)
                   Assert.False(Ui.Main.ConnectToolStripMenuItem.Checked)
               End Sub)
    End Sub
End Class
