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
        FixedDialog(Me, "Replacer setting", New Size(290, 50))
    End Sub
End Class
