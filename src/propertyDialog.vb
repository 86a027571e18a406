''' <summary>A map's information; the comment can be edited.</summary>
Public Class propertyDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be set before the dialog is shown, because Load reads its properties and OK writes back
    ''' to it without a null check.
    ''' </summary>
    Public frmParent As TableForm
    Friend WithEvents InfoLabel As New Label
    Friend WithEvents CommentTextBox As New TextBox
    Friend WithEvents OKButton As New Button

    Public Sub New()
        InfoLabel.SetBounds(12, 12, 400, 110)
        Dim commentLabel As New Label
        commentLabel.Text = "Comment"
        commentLabel.SetBounds(12, 126, 400, 20)
        CommentTextBox.Multiline = True
        CommentTextBox.SetBounds(12, 148, 400, 100)
        OKButton.SetBounds(226, 256, 90, 26)
        OKButton.Text = "OK"
        Dim CancelButton1 As New Button
        CancelButton1.SetBounds(322, 256, 90, 26)
        CancelButton1.Text = "Cancel"
        ' For a dialog opened with ShowDialog, a button with a DialogResult closes the form with
        ' that result. Setting CancelButton below also makes Escape close it as Cancel.
        CancelButton1.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Controls.AddRange(New Control() {InfoLabel, commentLabel, CommentTextBox, OKButton, CancelButton1})
        Me.CancelButton = CancelButton1
        FixedDialog(Me, "Properties", New Size(424, 294))
    End Sub

    Private Sub propertyDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' frmParent.dataType must be a valid index into MAP_NAME. The fields are joined with vbLf,
        ' so each one appears on its own line in the label.
        InfoLabel.Text = "File name: " & frmParent.filename & vbLf & _
                         "Type: " & MAP_NAME(frmParent.dataType) & vbLf & _
                         "Version: " & frmParent.version & vbLf & _
                         "Model: " & frmParent.model & vbLf & _
                         "Write date: " & frmParent.writedate & vbLf & _
                         "Save date: " & frmParent.savedate
        CommentTextBox.Text = frmParent.comment
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        ' OK always marks the table unsaved, even when the text is unchanged, so closing TableForm
        ' will then ask for confirmation. Setting DialogResult to OK closes the modal dialog.
        frmParent.comment = CommentTextBox.Text
        frmParent.saveFlag = False
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
