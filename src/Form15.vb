''' <summary>Replacer setting. Only models with a replacer open it; this one has none.</summary>
Public Class Form15
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Dim CloseButton As New Button
        CloseButton.SetBounds(100, 12, 90, 26)
        CloseButton.Text = "Close"
        CloseButton.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Controls.Add(CloseButton)
        Me.CancelButton = CloseButton
        Me.Text = "Replacer setting"
        Me.ClientSize = New Size(290, 50)
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub
End Class
