' Holds a table form's document metadata (data type, file names, comment, dates, version, model)
' and two data arrays as properties over private fields, and builds the form's title and
' type-specific menus. `dataType` is the shared key: `formTitleSet`, `editMenuSet` and
' `enigmaMenuSet` all index `Appsetting` tables with it, so it must be set to a valid index before
' any of them runs. On closing, an unsaved form asks for confirmation. If closing goes ahead, the
' chart and dwell child forms are closed, this form's label is removed from Form1's status strip,
' and the timer stops. The cell painting handler fills each data cell with its normal back color
' and marks a selected cell with a border in the configured selection color.
Partial Public Class TableForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used as an index into the per-type `Appsetting` arrays (`MAP_NAME`, `MAPFORM_TITLE`,
    ''' `INCREASEMENU_VALUE` and others), so it must lie within their bounds; values 2 and 3 also
    ''' suppress the magnification menus in `editMenuSet`.
    ''' </summary>
    Public Property dataType() As Integer
        Get
            Return Me._dataType
        End Get
        Set(ByVal value As Integer)
            Me._dataType = value
        End Set
    End Property


    ''' <summary>
    ''' While False, closing the form shows an OK/Cancel prompt that can stop the close.
    ''' </summary>
    Public Property saveFlag() As Boolean
        Get
            Return Me._saveFlag
        End Get
        Set(ByVal value As Boolean)
            Me._saveFlag = value
        End Set
    End Property

    Public Property typestring() As String
        Get
            Return Me._typestring
        End Get
        Set(ByVal value As String)
            Me._typestring = value
        End Set
    End Property

    ''' <summary>
    ''' An empty string marks a new, unnamed map: `formTitleSet` then builds the title and layer
    ''' label from `MAP_NAME` plus the new-map resource text instead of this name.
    ''' </summary>
    Public Property filename() As String
        Get
            Return Me._filename
        End Get
        Set(ByVal value As String)
            Me._filename = value
        End Set
    End Property

    Public Property fullpathname() As String
        Get
            Return Me._fullpathname
        End Get
        Set(ByVal value As String)
            Me._fullpathname = value
        End Set
    End Property

    ''' <summary>
    ''' `formTitleSet` calls `Replace` on this value, so it must not be Nothing when the title is
    ''' refreshed.
    ''' </summary>
    Public Property comment() As String
        Get
            Return Me._comment
        End Get
        Set(ByVal value As String)
            Me._comment = value
        End Set
    End Property

    Public Property writedate() As String
        Get
            Return Me._writedate
        End Get
        Set(ByVal value As String)
            Me._writedate = value
        End Set
    End Property

    Public Property savedate() As String
        Get
            Return Me._savedate
        End Get
        Set(ByVal value As String)
            Me._savedate = value
        End Set
    End Property

    Public Property version() As String
        Get
            Return Me._version
        End Get
        Set(ByVal value As String)
            Me._version = value
        End Set
    End Property

    Public Property model() As String
        Get
            Return Me._model
        End Get
        Set(ByVal value As String)
            Me._model = value
        End Set
    End Property

    Public Property maindata() As System.Array
        Get
            Return Me._maindata
        End Get
        Set(ByVal value As System.Array)
            Me._maindata = value
        End Set
    End Property

    Public Property subdata() As System.Array
        Get
            Return Me._subdata
        End Get
        Set(ByVal value As System.Array)
            Me._subdata = value

        End Set
    End Property

    '閉じられるイベント処理
    Private Sub TableForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Choosing Cancel returns before the child forms are closed, so they stay open along with
        ' this form.
        If Me.saveFlag = False Then
            If MessageBox.Show(My.Resources.nosaveopen_message, _
                               My.Resources.messagebox_warning, _
                               MessageBoxButtons.OKCancel, _
                               MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
                Return
            End If
            ' ユーザーが[いいえ]フォームが閉じないようにする
        End If
        '子フォームを閉じる
        If Not (frmMDIchart Is Nothing) Then
            ' Child forms are closed only when a reference exists; each null check avoids calling
            ' `Close` on Nothing.
            frmMDIchart.Close()
        End If
        If Not (frmMDIdwell Is Nothing) Then
            frmMDIdwell.Close()
        End If
        ' Removes this form's label from the main window's status strip so it does not remain
        ' after the form is gone; the timer is stopped so it cannot fire against a closing form.
        Form1.StatusStrip1.Items.Remove(Me.childToolStripStatuslabel)
        Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Only data cells are custom painted (header cells have index -1 and keep default painting),
    ''' and only when the background part is being drawn.
    ''' </summary>
    Private Sub DataGridView1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        '據出セルがあれば
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 Then
            'セルの背景色を描画する必要がある時
            If (e.PaintParts And DataGridViewPaintParts.Background) = _
                DataGridViewPaintParts.Background Then
                '背景色を自分で描画する
                Using brush As New SolidBrush(e.CellStyle.BackColor)
                    ' The cell's normal back color is used even for a selected cell, so selection
                    ' appears as a border rather than as a filled background.
                    e.Graphics.FillRectangle(brush, e.CellBounds)
                End Using
                '選択されている時は目的の色（テーブルセル選択色）で塗る
                If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = _
                    DataGridViewPaintParts.SelectionBackground AndAlso _
                    (e.State And DataGridViewElementStates.Selected) = _
                        DataGridViewElementStates.Selected Then
                    ' The 2-pixel pen draws a rectangle inset from the cell edges so the stroke
                    ' stays inside the cell. For a 100x20 cell at (0,0), the rectangle is at (1,1)
                    ' with size 97x17.
                    Using pen As New Pen(Appsetting.tableSelectColor, 2)
                        e.Graphics.DrawRectangle(pen, _
                            e.CellBounds.X + 1, _
                            e.CellBounds.Y + 1, _
                            e.CellBounds.Width - 3, _
                            e.CellBounds.Height - 3)
                    End Using
                End If
                'セルの中身以外を描画する
                Dim paintParts As DataGridViewPaintParts = _
                    e.PaintParts And Not DataGridViewPaintParts.Background
                ' Paints the remaining parts, such as content and borders, with the `Background`
                ' bit cleared so the fill and border drawn above are not overwritten; setting
                ' `Handled` then stops the grid from painting the cell again.
                e.Paint(e.ClipBounds, paintParts)
                '描画が完了したことを知らせる
                e.Handled = True
            End If
        End If
    End Sub

    '新しいマップタイトル設定
    Public Sub formTitleSet()
        ' An empty filename means a new map, so the title is the type's map name plus the new-map
        ' text.
        If Me.filename = "" Then
            Me.Text = Appsetting.MAP_NAME(Me.dataType) & My.Resources.newmapname & " - " & _
                                Appsetting.MAPFORM_TITLE(Me.dataType)
        Else
            Me.Text = filename & " - " & Appsetting.MAPFORM_TITLE(Me.dataType)
        End If
        MapnameToolStripStatusLabel.Text = filename
        WriteDateToolStripStatusLabel.Text = Me.writedate
        SaveDateToolStripStatusLabel.Text = Me.savedate
        ' Carriage returns are removed but line feeds are kept, and `Strings.Left` returns at most
        ' 20 characters (shorter text is returned whole). For example, "ab" & vbCrLf & "cd"
        ' becomes "ab" & vbLf & "cd".
        CommentToolStripStatusLabel.Text = Strings.Left(Me.comment.Replace(vbCr, ""), 20)
        ' Checking the `My.Forms` backing field rather than the `ChartForm` default instance
        ' avoids creating the chart form just to refresh its title; the dwell check below follows
        ' the same pattern.
        If Not (My.Forms.m_ChartForm Is Nothing) Then
            ChartForm.formTitleSet()
        End If
        If Not (My.Forms.m_dwellForm Is Nothing) Then
            dwellForm.formTitleSet()
        End If
        'レイヤー
        If Not (Me.childToolStripStatuslabel Is Nothing) Then
            If Me.filename = "" Then
                Me.childToolStripStatuslabel.Text = Appsetting.MAP_NAME(Me.dataType) & My.Resources.newmapname
            Else
                Me.childToolStripStatuslabel.Text = filename
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each menu entry is created three times, for the Edit menu, the context menu and the toolbar
    ''' dropdown, because a `ToolStripItem` can belong to only one owner at a time. Items are
    ''' appended and never cleared, so each call adds another full set.
    ''' </summary>
    Public Sub editMenuSet()
        ' These arrays supply the child item texts for this data type; an empty array leaves each
        ' parent item with no children.
        Dim INCREASEMENU As String() = Appsetting.INCREASEMENU_VALUE(dataType)
        Dim DECREASEMENU As String() = Appsetting.DECREASEMENU_VALUE(dataType)

        '増加メニュー
        '親項目を定義               
        Dim IncreaseToolStripMenuItem As New System.Windows.Forms.ToolStripMenuItem
        IncreaseToolStripMenuItem.Text = Appsetting.INCREASEMENU_TEXT(dataType)
        EditEToolStripMenuItem.DropDownItems.Add(IncreaseToolStripMenuItem)
        For i As Integer = 0 To INCREASEMENU.Count - 1
            '子項目を作成
            Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
            NewMenu.Text = INCREASEMENU(i)
            ' Every increase child, in all three places, shares the one `sub増_Click` handler.
            AddHandler NewMenu.Click, AddressOf sub増_Click
            IncreaseToolStripMenuItem.DropDownItems.Add(NewMenu)
        Next
        '親項目をコンテキストメニューに登録
        Dim ContextIncreaseToolStripMenuItem As New System.Windows.Forms.ToolStripMenuItem
        ContextIncreaseToolStripMenuItem.Text = Appsetting.INCREASEMENU_TEXT(dataType)
        ContextMenuStrip1.Items.Add(ContextIncreaseToolStripMenuItem)
        For i As Integer = 0 To INCREASEMENU.Count - 1
            '子項目を作成
            Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
            NewMenu.Text = INCREASEMENU(i)
            AddHandler NewMenu.Click, AddressOf sub増_Click
            ContextIncreaseToolStripMenuItem.DropDownItems.Add(NewMenu)
        Next
        IncreaseToolStripDropDownButton.Text = Appsetting.INCREASEMENU_TEXT(dataType)
        'ツールバーにメニューを登録
        For i As Integer = 0 To INCREASEMENU.Count - 1
            '子項目を作成
            Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
            NewMenu.Text = INCREASEMENU(i)
            AddHandler NewMenu.Click, AddressOf sub増_Click
            IncreaseToolStripDropDownButton.DropDownItems.Add(NewMenu)
        Next
        '減少メニュー
        '親項目を定義            
        Dim DecreaseToolStripMenuItem As New System.Windows.Forms.ToolStripMenuItem
        DecreaseToolStripMenuItem.Text = Appsetting.DECREASEMENU_TEXT(dataType)
        EditEToolStripMenuItem.DropDownItems.Add(DecreaseToolStripMenuItem)
        For i As Integer = 0 To DECREASEMENU.Count - 1
            '子項目を作成
            Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
            NewMenu.Text = DECREASEMENU(i)
            AddHandler NewMenu.Click, AddressOf sub減_Click
            DecreaseToolStripMenuItem.DropDownItems.Add(NewMenu)
        Next
        '親項目をコンテキストメニューに登録
        Dim ContextDecreaseToolStripMenuItem As New System.Windows.Forms.ToolStripMenuItem
        ContextDecreaseToolStripMenuItem.Text = Appsetting.DECREASEMENU_TEXT(dataType)
        ContextMenuStrip1.Items.Add(ContextDecreaseToolStripMenuItem)
        For i As Integer = 0 To DECREASEMENU.Count - 1
            '子項目を作成
            Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
            NewMenu.Text = DECREASEMENU(i)
            AddHandler NewMenu.Click, AddressOf sub減_Click
            ContextDecreaseToolStripMenuItem.DropDownItems.Add(NewMenu)
        Next
        DecreaseToolStripDropDownButton.Text = Appsetting.DECREASEMENU_TEXT(dataType)
        'ツールバーにメニューを登録
        For i As Integer = 0 To DECREASEMENU.Count - 1
            '子項目を作成
            Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
            NewMenu.Text = DECREASEMENU(i)
            AddHandler NewMenu.Click, AddressOf sub減_Click
            DecreaseToolStripDropDownButton.DropDownItems.Add(NewMenu)
        Next

        ' For data types 2 and 3 the toolbar magnification button is hidden, and no magnification
        ' entries are added to the Edit or context menus.
        If dataType = 2 OrElse dataType = 3 Then
            MagnificationsToolStripDropDownButton.Visible = False
        Else
            '倍率メニュー
            '倍率は一度実行したら使用不可に
            '親項目を定義               
            Dim MagnificationsToolStripMenuItem As New System.Windows.Forms.ToolStripMenuItem
            MagnificationsToolStripMenuItem.Text = My.Resources.menu_magnification
            EditEToolStripMenuItem.DropDownItems.Add(MagnificationsToolStripMenuItem)
            For i As Integer = 0 To Appsetting.magnificationsMenu.Count - 1
                '子項目を作成
                Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
                NewMenu.Text = Appsetting.magnificationsMenu(i)
                AddHandler NewMenu.Click, AddressOf sub倍率変更_Click
                MagnificationsToolStripMenuItem.DropDownItems.Add(NewMenu)
            Next
            '親項目をコンテキストメニューに登録
            Dim ContextMagnificationsToolStripMenuItem As New System.Windows.Forms.ToolStripMenuItem
            ContextMagnificationsToolStripMenuItem.Text = My.Resources.menu_magnification
            ContextMenuStrip1.Items.Add(ContextMagnificationsToolStripMenuItem)
            For i As Integer = 0 To Appsetting.magnificationsMenu.Count - 1
                '子項目を作成
                Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
                NewMenu.Text = Appsetting.magnificationsMenu(i)
                AddHandler NewMenu.Click, AddressOf sub倍率変更_Click
                ContextMagnificationsToolStripMenuItem.DropDownItems.Add(NewMenu)
            Next
            'ツールバーにメニューを登録
            MagnificationsToolStripDropDownButton.Text = My.Resources.menu_magnification
            ' The button is set enabled and visible every time this runs, which undoes any earlier
            ' disabling or hiding.
            MagnificationsToolStripDropDownButton.Enabled = True
            MagnificationsToolStripDropDownButton.Visible = True
            For i As Integer = 0 To Appsetting.magnificationsMenu.Count - 1
                '子項目を作成
                Dim NewMenu As New System.Windows.Forms.ToolStripMenuItem
                NewMenu.Text = Appsetting.magnificationsMenu(i)
                AddHandler NewMenu.Click, AddressOf sub倍率変更_Click
                MagnificationsToolStripDropDownButton.DropDownItems.Add(NewMenu)
            Next
        End If
        '補完メニュー
        Dim ContextComplementToolStripMenuItem As New System.Windows.Forms.ToolStripMenuItem
        ' The complement item has no children; clicking it runs the same handler as the toolbar
        ' complement button. Its text is a literal string rather than a resource.
        ContextComplementToolStripMenuItem.Text = "補完"
        AddHandler ContextComplementToolStripMenuItem.Click, AddressOf ComplementToolStripButton_Click
        ContextMenuStrip1.Items.Add(ContextComplementToolStripMenuItem)
    End Sub

    'エニグマに関するメニューの設定
    Public Sub enigmaMenuSet()
        ' Each caption joins the type-specific prefix with a write or verify resource suffix, and
        ' the menu item and toolbar button receive identical text.
        WriteToolStripMenuItem.Text = Appsetting.ENIGMAMENU_TITLE(dataType) + My.Resources.title_data_write
        WriteToolStripButton.Text = Appsetting.ENIGMAMENU_TITLE(dataType) + My.Resources.title_data_write
        VerifyToolStripMenuItem.Text = Appsetting.ENIGMAMENU_TITLE(dataType) + My.Resources.title_data_verify
        VerifyToolStripButton.Text = Appsetting.ENIGMAMENU_TITLE(dataType) + My.Resources.title_data_verify
    End Sub

End Class
