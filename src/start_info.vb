''' <summary>
''' The window shown for a moment at the start of the demo mode.
''' </summary>
Public Class start_info
    Inherits System.Windows.Forms.Form
End Class
