<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&File")
        Me.RecentFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Recent files")
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Edit")
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&View")
        Me.CelsiusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Celsius")
        Me.FahrenheitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Fahrenheit")
        Me.LayoutResetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Layout reset")
        Me.CascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Cascade")
        Me.EnigmaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&ENIGMA")
        Me.ConnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Connect")
        Me.DisconnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Disconnect")
        Me.ReadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Read...")
        Me.MapConfirmToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Map confirm")
        Me.TPSSettingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("TPS setting...")
        Me.RevLimitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Rev limit...")
        Me.ReplacerSettingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Replacer setting...")
        Me.IgnitionModeSettingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Ignition mode...")
        Me.TestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Communication test...")
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ConnectToolStripButton = New System.Windows.Forms.ToolStripButton("Connect")
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ConnectToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1: TableForm's File, Edit, View and ENIGMA menus merge into these top items.
        '
        Me.FileToolStripMenuItem.DropDownItems.Add(Me.RecentFilesToolStripMenuItem)
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CelsiusToolStripMenuItem, Me.FahrenheitToolStripMenuItem, New System.Windows.Forms.ToolStripSeparator(), Me.LayoutResetToolStripMenuItem, Me.CascadeToolStripMenuItem})
        Me.EnigmaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectToolStripMenuItem, Me.DisconnectToolStripMenuItem, New System.Windows.Forms.ToolStripSeparator(), Me.ReadToolStripMenuItem, Me.MapConfirmToolStripMenuItem, New System.Windows.Forms.ToolStripSeparator(), Me.TPSSettingToolStripMenuItem, Me.RevLimitToolStripMenuItem, Me.ReplacerSettingToolStripMenuItem, Me.IgnitionModeSettingToolStripMenuItem, Me.TestToolStripMenuItem})
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ViewToolStripMenuItem, Me.EnigmaToolStripMenuItem})
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.DisconnectToolStripMenuItem.Enabled = False
        Me.ReadToolStripMenuItem.Enabled = False
        Me.TPSSettingToolStripMenuItem.Enabled = False
        Me.RevLimitToolStripMenuItem.Enabled = False
        '
        'ToolStrip1
        '
        Me.ConnectToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStrip1.Items.Add(Me.ConnectToolStripButton)
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'StatusStrip1
        '
        Me.ConnectToolStripStatusLabel.Text = My.Resources.status_connect_disconnect
        Me.StatusStrip1.Items.Add(Me.ConnectToolStripStatusLabel)
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'Timer1: polls the ECU's status while connected; Form4 starts it.
        '
        Me.Timer1.Interval = 200
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 880)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Text = "EllaRen - " & ENIGMA_NAME
        AddHandler Me.ConnectToolStripMenuItem.Click, AddressOf Me.ConnectToolStripMenuItem_Click
        AddHandler Me.ConnectToolStripButton.Click, AddressOf Me.ConnectToolStripMenuItem_Click
        AddHandler Me.DisconnectToolStripMenuItem.Click, AddressOf Me.DisconnectToolStripMenuItem_Click
        AddHandler Me.ReadToolStripMenuItem.Click, AddressOf Me.ReadToolStripMenuItem_Click
        AddHandler Me.MapConfirmToolStripMenuItem.Click, AddressOf Me.MapConfirmToolStripMenuItem_Click
        AddHandler Me.TPSSettingToolStripMenuItem.Click, AddressOf Me.TPSSettingToolStripMenuItem_Click
        AddHandler Me.RevLimitToolStripMenuItem.Click, AddressOf Me.RevLimitToolStripMenuItem_Click
        AddHandler Me.ReplacerSettingToolStripMenuItem.Click, AddressOf Me.ReplacerSettingToolStripMenuItem_Click
        AddHandler Me.IgnitionModeSettingToolStripMenuItem.Click, AddressOf Me.IgnitionModeSettingToolStripMenuItem_Click
        AddHandler Me.TestToolStripMenuItem.Click, AddressOf Me.TestToolStripMenuItem_Click
        AddHandler Me.CelsiusToolStripMenuItem.Click, AddressOf Me.CelsiusToolStripMenuItem_Click
        AddHandler Me.FahrenheitToolStripMenuItem.Click, AddressOf Me.FahrenheitToolStripMenuItem_Click
        AddHandler Me.LayoutResetToolStripMenuItem.Click, AddressOf Me.LayoutResetToolStripMenuItem_Click
        AddHandler Me.CascadeToolStripMenuItem.Click, AddressOf Me.CascadeToolStripMenuItem_Click
        AddHandler Me.Timer1.Tick, AddressOf Me.Timer1_Tick
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LayoutResetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnigmaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MapConfirmToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TPSSettingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RevLimitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReplacerSettingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IgnitionModeSettingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ConnectToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ConnectToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
