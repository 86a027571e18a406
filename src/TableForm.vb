' Declares the state of a Windows Forms window that edits a table of Decimal values. It holds the
' designer toolbar and menu items, undo and redo snapshots of the table, and row and column
' selection flags. It also keeps per-cell monitor accumulators, the geometry of a chart window and
' a dwell window, print settings, and file metadata. Dispose releases the designer container
' before the base form.
Imports System.Resources
Imports System.Xml.Serialization
Imports System
Imports System.Threading
Imports System.ComponentModel
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class TableForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if releasing the components throws.
        Try
            ' Components are released only on an explicit Dispose, where disposing is True, and
            ' only if the container was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form call then frees the window handle and the child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to these menu and toolbar items through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents VerifyToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MonitorToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FitToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents InfoToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ZoomInToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ZoomOutToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents CloseCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GraphToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DwellToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GraphToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DwellToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SaveDateToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PreviewVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PageSettingUToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportCSVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ' ユーザーコントロールへの参照
    Public DataGridViewUserControl1 As DataGridViewUserControl
    ''' <summary>
    ''' A jagged array where each element is a whole 2D snapshot of the table, so an undo step
    ''' restores every cell at once.
    ''' </summary>
    Private tableUndo()(,) As Decimal '2次元アンドゥテーブル
    Private tableUndoHistory As Integer 'アンドゥ履歴
    Private tableRedoHistory As Integer 'リドゥ履歴
    ''' <summary>
    ''' Each array holds one Boolean per column or per row, so it must be resized whenever the
    ''' table's dimensions change.
    ''' </summary>
    Private Select_Col() As Boolean '選択列
    Private Select_Row() As Boolean '選択行
    Private r_old As Integer
    Private t_old As Integer
    Public label1, label2 As Label
    Private cell_color_flag As Boolean
    ''' <summary>
    ''' The sum is Decimal and the count is ULong, so a count cannot go negative and has far more
    ''' range than Integer.
    ''' </summary>
    Private monitor_total(,) As Decimal
    Private monitor_count(,) As ULong
    Private monitor_flag As Boolean
    Private refreshDisable As Boolean 'テーブルの再描画禁止
    Private tableForm_zoom As Boolean
    Private zoom_size As Integer
    ''' <summary>
    ''' These start at 0 and are Public, so other code can store and restore where the child chart
    ''' and dwell windows sit.
    ''' </summary>
    Public chartForm_x As Integer = 0
    Public chartForm_y As Integer = 0
    Public chartForm_w As Integer = 0
    Public chartForm_h As Integer = 0
    Public dwellForm_x As Integer = 0
    Public dwellForm_y As Integer = 0
    Public dwellForm_w As Integer = 0
    Public dwellForm_h As Integer = 0
    Private childToolStripStatuslabel As New ToolStripStatusLabel
    Private frmMDIchart As ChartForm = Nothing
    Private frmMDIdwell As dwellForm = Nothing
    ''' <summary>
    ''' The PrintDocument is created with the form, so it exists before any print or page-setup
    ''' command runs.
    ''' </summary>
    Private pd As New Drawing.Printing.PrintDocument
    Private _dataType As Integer
    Private _saveFlag As Boolean
    Private _typestring As String
    Private _filename As String
    Private _fullpathname As String
    Private _comment As String
    Private _writedate As String
    Private _savedate As String
    Private _version As String
    Private _model As String
    ''' <summary>
    ''' Typed as System.Array, these fields accept arrays of any rank and any element type.
    ''' </summary>
    Private _maindata As System.Array
    Private _subdata As System.Array

    ''' <summary>
    ''' InitializeComponent must run first so the WithEvents controls exist before any handler or
    ''' field setup touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
