''' <summary>
''' Asks for the number of lines shown in the watch list.
''' </summary>
Public Class watch_context_menu
    Inherits System.Windows.Forms.Form
    Friend WithEvents num_lines As New System.Windows.Forms.NumericUpDown
End Class
