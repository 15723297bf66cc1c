Public Class frm_about

    Private Sub frm_about_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Name and version are those of the assembly.
        Me.Text = "About " & My.Application.Info.ProductName
        Me.lbl_name.Text = My.Application.Info.ProductName
        Me.lbl_version.Text = "Version " & My.Application.Info.Version.ToString
    End Sub
End Class
