''' <summary>
''' Starts the program: reads the registry, then runs the main window that the other classes reach
''' as main_win.
''' </summary>
Public Module startup
    Public main_win As frm_main

    Public Sub Main()
        Dim logfiles As Stack(Of String) = Nothing
        Dim licfiles As Stack(Of String) = Nothing
        frm_main.read_reg(logfiles, licfiles)
        main_win = New frm_main(logfiles, licfiles)
        Application.Run(main_win)
    End Sub
End Module
