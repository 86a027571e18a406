''' <summary>
''' Progress of a transfer: Label2 holds the title, Label1 the percent. Cancel sets the
''' DialogResult to Abort, which the transfer loops check between requests.
''' </summary>
Public Class ProgDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As New Label
    Friend WithEvents Label2 As New Label
    Friend WithEvents ProgressBar1 As New ProgressBar
    Friend WithEvents CancelButton1 As New Button

    Public Sub New()
        Label2.SetBounds(12, 12, 300, 20)
        ProgressBar1.SetBounds(12, 40, 300, 20)
        Label1.SetBounds(12, 68, 80, 20)
        CancelButton1.SetBounds(232, 66, 80, 26)
        CancelButton1.Text = "Cancel"
        CancelButton1.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Controls.AddRange(New Control() {Label2, ProgressBar1, Label1, CancelButton1})
        Me.ClientSize = New Size(324, 102)
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    ' The transfers run on the UI thread and call Update between requests, so the Cancel click
    ' is taken here.
    Public Shadows Sub Update()
        MyBase.Update()
        Application.DoEvents()
    End Sub
End Class
