''' <summary>The grid TableForm shows a map in.</summary>
Public Class DataGridViewUserControl
    Inherits DataGridView
End Class
