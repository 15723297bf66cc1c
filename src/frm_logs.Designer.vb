<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_logs
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_logs))
        Me.clst_logs = New System.Windows.Forms.CheckedListBox
        Me.btn_add = New System.Windows.Forms.Button
        Me.btn_ok = New System.Windows.Forms.Button
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.dlg_add = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'clst_logs
        '
        Me.clst_logs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.clst_logs.CheckOnClick = True
        Me.clst_logs.FormattingEnabled = True
        Me.clst_logs.HorizontalScrollbar = True
        Me.clst_logs.IntegralHeight = False
        Me.clst_logs.Location = New System.Drawing.Point(0, 1)
        Me.clst_logs.Name = "clst_logs"
        Me.clst_logs.Size = New System.Drawing.Size(393, 66)
        Me.clst_logs.TabIndex = 0
        '
        'btn_add
        '
        Me.btn_add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_add.Location = New System.Drawing.Point(318, 70)
        Me.btn_add.Name = "btn_add"
        Me.btn_add.Size = New System.Drawing.Size(75, 23)
        Me.btn_add.TabIndex = 1
        Me.btn_add.Text = "Add new"
        Me.ToolTips.SetToolTip(Me.btn_add, "Add an additional file to watch")
        Me.btn_add.UseVisualStyleBackColor = True
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btn_ok.Location = New System.Drawing.Point(0, 70)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(75, 23)
        Me.btn_ok.TabIndex = 2
        Me.btn_ok.Text = "OK"
        Me.ToolTips.SetToolTip(Me.btn_ok, "Press OK when your file selection is finished")
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'dlg_add
        '
        Me.dlg_add.DefaultExt = "log"
        Me.dlg_add.Filter = "Logfiles|*.log|All Files|*.*"
        '
        'frm_logs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(393, 94)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.btn_add)
        Me.Controls.Add(Me.clst_logs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_logs"
        Me.Text = "Files to watch"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents clst_logs As System.Windows.Forms.CheckedListBox
    Friend WithEvents btn_add As System.Windows.Forms.Button
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents dlg_add As System.Windows.Forms.OpenFileDialog
End Class
