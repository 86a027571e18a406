''' <summary>
''' Ignition mode: 0 regular (the ignition adjust map), 1 pro (the full ignition map). Shows the
''' running and stored modes and stores the chosen one.
''' </summary>
Public Class Form17
    Inherits System.Windows.Forms.Form

    Friend WithEvents ModeLabel As New Label
    Friend WithEvents RegularRadioButton As New RadioButton
    Friend WithEvents ProRadioButton As New RadioButton
    Friend WithEvents OKButton As New Button

    Public Sub New()
        ModeLabel.SetBounds(12, 12, 300, 20)
        RegularRadioButton.SetBounds(12, 40, 200, 22)
        ProRadioButton.SetBounds(12, 66, 200, 22)
        RegularRadioButton.Text = "0: regular (ignition adjust)"
        ProRadioButton.Text = "1: pro (ignition)"
        OKButton.SetBounds(222, 94, 90, 26)
        OKButton.Text = "OK"
        Dim CancelButton1 As New Button
        CancelButton1.SetBounds(126, 94, 90, 26)
        CancelButton1.Text = "Cancel"
        CancelButton1.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Controls.AddRange(New Control() {ModeLabel, RegularRadioButton, ProRadioButton, OKButton, CancelButton1})
        Me.CancelButton = CancelButton1
        FixedDialog(Me, "Ignition mode", New Size(324, 132))
    End Sub

    Private Sub Form17_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' nowMode and EEPROMMode are shown only after readmode succeeds. On failure the label
        ' stays blank and neither option is checked, so OK does nothing until the user picks one.
        If Form1.readmode() Then
            ModeLabel.Text = "Running mode: " & Form1.nowMode & "   Stored mode: " & Form1.EEPROMMode
            ' A stored mode other than 0 or 1 leaves both buttons unchecked.
            RegularRadioButton.Checked = (Form1.EEPROMMode = 0)
            ProRadioButton.Checked = (Form1.EEPROMMode = 1)
        End If
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        ' With neither option chosen there is no mode to store, so the click is ignored.
        If Not RegularRadioButton.Checked And Not ProRadioButton.Checked Then Exit Sub
        If Form1.writeMode(If(ProRadioButton.Checked, 1, 0)) Then
            ' appMode follows nowMode, the running mode, not the value just stored.
            Form1.appMode = (Form1.nowMode = 1)
            ' The dialog closes with OK only when writeMode succeeds. Otherwise it stays open.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
End Class
