Module FixedDialogLayout
    ''' <summary>The plain fixed dialog that the setting and information windows are, as Form4 is.</summary>
    Public Sub FixedDialog(ByVal dialog As Form, ByVal title As String, ByVal size As Size)
        dialog.Text = title
        dialog.ClientSize = size
        dialog.FormBorderStyle = FormBorderStyle.FixedDialog
        dialog.MaximizeBox = False
        dialog.MinimizeBox = False
        dialog.ShowInTaskbar = False
        dialog.StartPosition = FormStartPosition.CenterParent
    End Sub
End Module
