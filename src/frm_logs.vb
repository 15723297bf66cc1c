''' <summary>
''' Lets the user edit a log-file stack that the caller owns: each path starts as a checked entry,
''' Add appends a checked file picked in the dialog, and OK clears that same stack object and pushes
''' back only the checked paths, so closing any other way leaves it unchanged.
''' </summary>
Public Class frm_logs

    Private logfiles As Stack(Of String)
    Public Sub New(ByVal logfiles As Stack(Of String))

        ' Dit aanroep is vereist voor de Windows-formulierontwerper.
        InitializeComponent()

        ' Voeg eventuele initialisaties toe na de InitializeComponent() aanroep.
        For Each f As String In logfiles
            Me.clst_logs.Items.Add(f, True)
        Next
        Me.logfiles = logfiles
    End Sub


    Private Sub btn_ok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        Me.logfiles.Clear()
        For Each f As String In Me.clst_logs.CheckedItems
            Me.logfiles.Push(f)
        Next
        Me.Close()
    End Sub

    Private Sub btn_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_add.Click
        Dim result As DialogResult = Me.dlg_add.ShowDialog
        If result <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        Me.clst_logs.Items.Add(Me.dlg_add.FileName, True)
    End Sub
End Class
