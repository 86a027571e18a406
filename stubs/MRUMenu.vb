''' <summary>
''' Stand-in for the outside CMRmedia.MRUMenu: keeps the recent-files list, newest first, as the
''' drop-down items of a menu item.
''' </summary>
Namespace Global.CMRmedia
    Public Class MRUMenu
        Private ReadOnly menu As ToolStripMenuItem
        Private Const maxItems As Integer = 4

        Public Sub New(ByVal recentFileMenuItem As ToolStripMenuItem)
            menu = recentFileMenuItem
            menu.Enabled = False
        End Sub

        Public Sub AddItem(ByVal file As String)
            For Each item As ToolStripItem In menu.DropDownItems
                If String.Equals(item.Tag, file) Then
                    menu.DropDownItems.Remove(item)
                    Exit For
                End If
            Next
            Dim entry As New ToolStripMenuItem(file)
            entry.Tag = file
            menu.DropDownItems.Insert(0, entry)
            While menu.DropDownItems.Count > maxItems
                menu.DropDownItems.RemoveAt(maxItems)
            End While
            menu.Enabled = True
        End Sub
    End Class
End Namespace
