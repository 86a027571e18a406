''' <summary>Shown while Form4 searches for serial ports.</summary>
Public Class SplashScreen1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Dim Label1 As New Label
        Label1.Text = "Searching for ports..."
        ' The label fills the borderless form, so the text stays centred in the 240x60 box.
        Label1.Dock = DockStyle.Fill
        Label1.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(Label1)
        Me.ClientSize = New Size(240, 60)
        ' No border or title bar, and no taskbar entry, so it can only close from code.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub
End Class
