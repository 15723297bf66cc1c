<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_main
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_main))
        Me.btn_exit = New System.Windows.Forms.Button()
        Me.lst_log = New System.Windows.Forms.ListBox()
        Me.men_context = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.men_btn_clear = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_btn_clear_all = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_btn_scroll = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_btn_eva = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_eva = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.men_cmb_srv = New System.Windows.Forms.ToolStripComboBox()
        Me.men_btn_det = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_btn_sum = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_btn_total = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_btn_list_lic = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_btn_save = New System.Windows.Forms.ToolStripMenuItem()
        Me.men_watch = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.fs_watch = New System.IO.FileSystemWatcher()
        Me.chk_top = New System.Windows.Forms.CheckBox()
        Me.lsv_log = New System.Windows.Forms.ListView()
        Me.col_server = New System.Windows.Forms.ColumnHeader()
        Me.col_lic = New System.Windows.Forms.ColumnHeader()
        Me.col_user = New System.Windows.Forms.ColumnHeader()
        Me.col_host = New System.Windows.Forms.ColumnHeader()
        Me.col_start = New System.Windows.Forms.ColumnHeader()
        Me.col_end = New System.Windows.Forms.ColumnHeader()
        Me.col_hours = New System.Windows.Forms.ColumnHeader()
        Me.col_inf = New System.Windows.Forms.ColumnHeader()
        Me.pnl_1 = New System.Windows.Forms.SplitContainer()
        Me.pnl_2 = New System.Windows.Forms.SplitContainer()
        Me.lsv_watch = New System.Windows.Forms.ListView()
        Me.col_date = New System.Windows.Forms.ColumnHeader()
        Me.col_time = New System.Windows.Forms.ColumnHeader()
        Me.col_srv = New System.Windows.Forms.ColumnHeader()
        Me.col_license = New System.Windows.Forms.ColumnHeader()
        Me.col_event = New System.Windows.Forms.ColumnHeader()
        Me.col__user = New System.Windows.Forms.ColumnHeader()
        Me.col__host = New System.Windows.Forms.ColumnHeader()
        Me.col_comment = New System.Windows.Forms.ColumnHeader()
        Me.col_empty = New System.Windows.Forms.ColumnHeader()
        Me.lsv_lic = New System.Windows.Forms.ListView()
        Me.col_lst_srv = New System.Windows.Forms.ColumnHeader()
        Me.col_lst_lic = New System.Windows.Forms.ColumnHeader()
        Me.col_used = New System.Windows.Forms.ColumnHeader()
        Me.col_max_used = New System.Windows.Forms.ColumnHeader()
        Me.btn_reread = New System.Windows.Forms.Button()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.btn_reset = New System.Windows.Forms.Button()
        Me.btn_about = New System.Windows.Forms.Button()
        Me.dlg_save = New System.Windows.Forms.SaveFileDialog()
        Me.men_context.SuspendLayout()
        Me.men_eva.SuspendLayout()
        CType(Me.fs_watch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl_1.Panel1.SuspendLayout()
        Me.pnl_1.Panel2.SuspendLayout()
        Me.pnl_1.SuspendLayout()
        Me.pnl_2.Panel1.SuspendLayout()
        Me.pnl_2.Panel2.SuspendLayout()
        Me.pnl_2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_exit
        '
        Me.btn_exit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_exit.Location = New System.Drawing.Point(731, 555)
        Me.btn_exit.Name = "btn_exit"
        Me.btn_exit.Size = New System.Drawing.Size(60, 20)
        Me.btn_exit.TabIndex = 4
        Me.btn_exit.Text = "Exit"
        Me.ToolTips.SetToolTip(Me.btn_exit, "Exit the application")
        Me.btn_exit.UseVisualStyleBackColor = True
        '
        'lst_log
        '
        Me.lst_log.ContextMenuStrip = Me.men_context
        Me.lst_log.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lst_log.FormattingEnabled = True
        Me.lst_log.IntegralHeight = False
        Me.lst_log.Location = New System.Drawing.Point(0, 0)
        Me.lst_log.Name = "lst_log"
        Me.lst_log.Size = New System.Drawing.Size(791, 180)
        Me.lst_log.TabIndex = 0
        Me.lst_log.TabStop = False
        Me.ToolTips.SetToolTip(Me.lst_log, "Log program events")
        '
        'men_context
        '
        Me.men_context.AllowMerge = False
        Me.men_context.AutoSize = False
        Me.men_context.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.men_btn_clear, Me.men_btn_clear_all, Me.men_btn_scroll, Me.men_btn_eva, Me.men_btn_save})
        Me.men_context.Name = "men_context"
        Me.men_context.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.men_context.ShowImageMargin = False
        Me.men_context.Size = New System.Drawing.Size(72, 148)
        Me.men_context.Text = "Textproperty"
        '
        'men_btn_clear
        '
        Me.men_btn_clear.AutoSize = False
        Me.men_btn_clear.Name = "men_btn_clear"
        Me.men_btn_clear.Size = New System.Drawing.Size(72, 20)
        Me.men_btn_clear.Text = "Clear"
        Me.men_btn_clear.ToolTipText = "Clear this window"
        '
        'men_btn_clear_all
        '
        Me.men_btn_clear_all.AutoSize = False
        Me.men_btn_clear_all.Name = "men_btn_clear_all"
        Me.men_btn_clear_all.Size = New System.Drawing.Size(72, 20)
        Me.men_btn_clear_all.Text = "Clear all"
        Me.men_btn_clear_all.ToolTipText = "Clear all windows"
        '
        'men_btn_scroll
        '
        Me.men_btn_scroll.AutoSize = False
        Me.men_btn_scroll.Name = "men_btn_scroll"
        Me.men_btn_scroll.Size = New System.Drawing.Size(72, 20)
        Me.men_btn_scroll.Text = "Scroll"
        Me.men_btn_scroll.ToolTipText = "Select automatic scroll direction"
        '
        'men_btn_eva
        '
        Me.men_btn_eva.AutoSize = False
        Me.men_btn_eva.AutoToolTip = True
        Me.men_btn_eva.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.men_btn_eva.DropDown = Me.men_eva
        Me.men_btn_eva.Name = "men_btn_eva"
        Me.men_btn_eva.Size = New System.Drawing.Size(72, 20)
        Me.men_btn_eva.Text = "Evaluate"
        Me.men_btn_eva.ToolTipText = "Evaluate collected information"
        '
        'men_eva
        '
        Me.men_eva.AutoSize = False
        Me.men_eva.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.men_cmb_srv, Me.men_btn_det, Me.men_btn_sum, Me.men_btn_total, Me.men_btn_list_lic})
        Me.men_eva.Name = "men_eva"
        Me.men_eva.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.men_eva.ShowImageMargin = False
        Me.men_eva.Size = New System.Drawing.Size(100, 116)
        '
        'men_cmb_srv
        '
        Me.men_cmb_srv.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.men_cmb_srv.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.men_cmb_srv.Name = "men_cmb_srv"
        Me.men_cmb_srv.Size = New System.Drawing.Size(80, 21)
        Me.men_cmb_srv.ToolTipText = "Select a license server"
        '
        'men_btn_det
        '
        Me.men_btn_det.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.men_btn_det.Name = "men_btn_det"
        Me.men_btn_det.Size = New System.Drawing.Size(143, 22)
        Me.men_btn_det.Text = "Detailed usage"
        Me.men_btn_det.ToolTipText = "List Details of selected server"
        '
        'men_btn_sum
        '
        Me.men_btn_sum.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.men_btn_sum.Name = "men_btn_sum"
        Me.men_btn_sum.Size = New System.Drawing.Size(143, 22)
        Me.men_btn_sum.Text = "Usage summary"
        Me.men_btn_sum.ToolTipText = "List a summary of selected server"
        '
        'men_btn_total
        '
        Me.men_btn_total.Name = "men_btn_total"
        Me.men_btn_total.Size = New System.Drawing.Size(143, 22)
        Me.men_btn_total.Text = "Total usage"
        Me.men_btn_total.ToolTipText = "List the total usage times of selected server"
        '
        'men_btn_list_lic
        '
        Me.men_btn_list_lic.Name = "men_btn_list_lic"
        Me.men_btn_list_lic.Size = New System.Drawing.Size(143, 22)
        Me.men_btn_list_lic.Text = "Available licenses"
        Me.men_btn_list_lic.ToolTipText = "List the licenses avalilable on the selected server"
        '
        'men_btn_save
        '
        Me.men_btn_save.AutoSize = False
        Me.men_btn_save.Name = "men_btn_save"
        Me.men_btn_save.Size = New System.Drawing.Size(72, 20)
        Me.men_btn_save.Text = "Save"
        Me.men_btn_save.ToolTipText = "Save window contents in a file"
        '
        'men_watch
        '
        Me.men_watch.AutoSize = False
        Me.men_watch.Name = "men_context"
        Me.men_watch.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.men_watch.ShowImageMargin = False
        Me.men_watch.Size = New System.Drawing.Size(60, 25)
        Me.men_watch.Text = "Textproperty"
        '
        'fs_watch
        '
        Me.fs_watch.EnableRaisingEvents = True
        Me.fs_watch.SynchronizingObject = Me
        '
        'chk_top
        '
        Me.chk_top.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chk_top.AutoSize = True
        Me.chk_top.Location = New System.Drawing.Point(620, 557)
        Me.chk_top.Name = "chk_top"
        Me.chk_top.Size = New System.Drawing.Size(88, 17)
        Me.chk_top.TabIndex = 3
        Me.chk_top.Text = "Keep on Top"
        Me.ToolTips.SetToolTip(Me.chk_top, "Check to keep window on top of all")
        Me.chk_top.UseVisualStyleBackColor = True
        '
        'lsv_log
        '
        Me.lsv_log.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col_server, Me.col_lic, Me.col_user, Me.col_host, Me.col_start, Me.col_end, Me.col_hours, Me.col_inf})
        Me.lsv_log.ContextMenuStrip = Me.men_context
        Me.lsv_log.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsv_log.FullRowSelect = True
        Me.lsv_log.GridLines = True
        Me.lsv_log.Location = New System.Drawing.Point(0, 0)
        Me.lsv_log.Name = "lsv_log"
        Me.lsv_log.Size = New System.Drawing.Size(791, 180)
        Me.lsv_log.TabIndex = 0
        Me.lsv_log.TabStop = False
        Me.ToolTips.SetToolTip(Me.lsv_log, "Evaluate license usage")
        Me.lsv_log.UseCompatibleStateImageBehavior = False
        Me.lsv_log.View = System.Windows.Forms.View.Details
        '
        'col_server
        '
        Me.col_server.Text = "Server"
        '
        'col_lic
        '
        Me.col_lic.Text = "License"
        Me.col_lic.Width = 140
        '
        'col_user
        '
        Me.col_user.Text = "User"
        Me.col_user.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'col_host
        '
        Me.col_host.Text = "Host"
        Me.col_host.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'col_start
        '
        Me.col_start.Text = "started"
        Me.col_start.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.col_start.Width = 130
        '
        'col_end
        '
        Me.col_end.Text = "finished"
        Me.col_end.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.col_end.Width = 130
        '
        'col_hours
        '
        Me.col_hours.Text = "Duration"
        Me.col_hours.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.col_hours.Width = 75
        '
        'col_inf
        '
        Me.col_inf.Text = "Comment"
        Me.col_inf.Width = 116
        '
        'pnl_1
        '
        Me.pnl_1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnl_1.Location = New System.Drawing.Point(0, 3)
        Me.pnl_1.Name = "pnl_1"
        Me.pnl_1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'pnl_1.Panel1
        '
        Me.pnl_1.Panel1.Controls.Add(Me.pnl_2)
        Me.pnl_1.Panel1MinSize = 5
        '
        'pnl_1.Panel2
        '
        Me.pnl_1.Panel2.Controls.Add(Me.lst_log)
        Me.pnl_1.Panel2MinSize = 5
        Me.pnl_1.Size = New System.Drawing.Size(791, 546)
        Me.pnl_1.SplitterDistance = My.MySettings.Default.split_dist_1
        Me.pnl_1.SplitterWidth = 3
        Me.pnl_1.TabIndex = 8
        Me.pnl_1.TabStop = False
        '
        'pnl_2
        '
        Me.pnl_2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_2.Location = New System.Drawing.Point(0, 0)
        Me.pnl_2.Name = "pnl_2"
        Me.pnl_2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'pnl_2.Panel1
        '
        Me.pnl_2.Panel1.Controls.Add(Me.lsv_watch)
        Me.pnl_2.Panel1MinSize = 5
        '
        'pnl_2.Panel2
        '
        Me.pnl_2.Panel2.Controls.Add(Me.lsv_log)
        Me.pnl_2.Panel2.Controls.Add(Me.lsv_lic)
        Me.pnl_2.Panel2MinSize = 5
        Me.pnl_2.Size = New System.Drawing.Size(791, 363)
        Me.pnl_2.SplitterDistance = My.MySettings.Default.split_dist_2
        Me.pnl_2.SplitterWidth = 3
        Me.pnl_2.TabIndex = 7
        Me.pnl_2.TabStop = False
        '
        'lsv_watch
        '
        Me.lsv_watch.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col_date, Me.col_time, Me.col_srv, Me.col_license, Me.col_event, Me.col__user, Me.col__host, Me.col_comment, Me.col_empty})
        Me.lsv_watch.ContextMenuStrip = Me.men_context
        Me.lsv_watch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsv_watch.FullRowSelect = True
        Me.lsv_watch.GridLines = True
        Me.lsv_watch.Location = New System.Drawing.Point(0, 0)
        Me.lsv_watch.Name = "lsv_watch"
        Me.lsv_watch.Size = New System.Drawing.Size(791, 180)
        Me.lsv_watch.TabIndex = 0
        Me.lsv_watch.TabStop = False
        Me.ToolTips.SetToolTip(Me.lsv_watch, "Log IN/OUT Events")
        Me.lsv_watch.UseCompatibleStateImageBehavior = False
        Me.lsv_watch.View = System.Windows.Forms.View.Details
        '
        'col_date
        '
        Me.col_date.Text = "Date"
        Me.col_date.Width = 80
        '
        'col_time
        '
        Me.col_time.Text = "Time"
        Me.col_time.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'col_srv
        '
        Me.col_srv.Text = "Server"
        Me.col_srv.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'col_license
        '
        Me.col_license.Text = "License"
        Me.col_license.Width = 140
        '
        'col_event
        '
        Me.col_event.Text = "Event"
        Me.col_event.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'col__user
        '
        Me.col__user.Text = "User"
        Me.col__user.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'col__host
        '
        Me.col__host.Text = "Host"
        Me.col__host.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'col_comment
        '
        Me.col_comment.Text = "Comment"
        Me.col_comment.Width = 150
        '
        'col_empty
        '
        Me.col_empty.Text = ""
        Me.col_empty.Width = 100
        '
        'lsv_lic
        '
        Me.lsv_lic.AllowColumnReorder = True
        Me.lsv_lic.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col_lst_srv, Me.col_lst_lic, Me.col_used, Me.col_max_used})
        Me.lsv_lic.ContextMenuStrip = Me.men_context
        Me.lsv_lic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsv_lic.FullRowSelect = True
        Me.lsv_lic.GridLines = True
        Me.lsv_lic.Location = New System.Drawing.Point(0, 0)
        Me.lsv_lic.Name = "lsv_lic"
        Me.lsv_lic.Size = New System.Drawing.Size(791, 180)
        Me.lsv_lic.TabIndex = 7
        Me.lsv_lic.UseCompatibleStateImageBehavior = False
        Me.lsv_lic.View = System.Windows.Forms.View.Details
        '
        'col_lst_srv
        '
        Me.col_lst_srv.Text = "Server"
        '
        'col_lst_lic
        '
        Me.col_lst_lic.Text = "License"
        Me.col_lst_lic.Width = 140
        '
        'col_used
        '
        Me.col_used.Text = "In use"
        Me.col_used.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'col_max_used
        '
        Me.col_max_used.Text = "Max used"
        Me.col_max_used.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btn_reread
        '
        Me.btn_reread.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_reread.Location = New System.Drawing.Point(89, 555)
        Me.btn_reread.Name = "btn_reread"
        Me.btn_reread.Size = New System.Drawing.Size(60, 20)
        Me.btn_reread.TabIndex = 1
        Me.btn_reread.Text = "Reread"
        Me.ToolTips.SetToolTip(Me.btn_reread, "Reread logfiles. The date of older entries may not" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "be correct when rereading several days")
        Me.btn_reread.UseVisualStyleBackColor = True
        '
        'btn_reset
        '
        Me.btn_reset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_reset.Location = New System.Drawing.Point(0, 555)
        Me.btn_reset.Name = "btn_reset"
        Me.btn_reset.Size = New System.Drawing.Size(60, 20)
        Me.btn_reset.TabIndex = 0
        Me.btn_reset.Text = "Restart"
        Me.ToolTips.SetToolTip(Me.btn_reset, "Restart program")
        Me.btn_reset.UseVisualStyleBackColor = True
        '
        'btn_about
        '
        Me.btn_about.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_about.Location = New System.Drawing.Point(537, 555)
        Me.btn_about.Name = "btn_about"
        Me.btn_about.Size = New System.Drawing.Size(60, 20)
        Me.btn_about.TabIndex = 2
        Me.btn_about.Text = "About"
        Me.ToolTips.SetToolTip(Me.btn_about, "Program information")
        Me.btn_about.UseVisualStyleBackColor = True
        '
        'dlg_save
        '
        Me.dlg_save.Filter = "Text Files *.txt| *.txt|Excel csv Files  *.csv| *.csv| All Files *.*| *.*"
        Me.dlg_save.InitialDirectory = "C:\WINDOWS\Temp"
        Me.dlg_save.RestoreDirectory = True
        Me.dlg_save.Title = "Save File"
        '
        'frm_main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 576)
        Me.Controls.Add(Me.btn_about)
        Me.Controls.Add(Me.btn_reset)
        Me.Controls.Add(Me.pnl_1)
        Me.Controls.Add(Me.btn_exit)
        Me.Controls.Add(Me.chk_top)
        Me.Controls.Add(Me.btn_reread)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "position", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = My.MySettings.Default.position
        Me.Name = "frm_main"
        Me.Text = "Evaluate NX License Logs"
        Me.men_context.ResumeLayout(False)
        Me.men_eva.ResumeLayout(False)
        CType(Me.fs_watch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl_1.Panel1.ResumeLayout(False)
        Me.pnl_1.Panel2.ResumeLayout(False)
        Me.pnl_1.ResumeLayout(False)
        Me.pnl_2.Panel1.ResumeLayout(False)
        Me.pnl_2.Panel2.ResumeLayout(False)
        Me.pnl_2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_exit As System.Windows.Forms.Button
    Friend WithEvents lst_log As System.Windows.Forms.ListBox
    Friend WithEvents fs_watch As System.IO.FileSystemWatcher
    Friend WithEvents chk_top As System.Windows.Forms.CheckBox
    Friend WithEvents lsv_log As System.Windows.Forms.ListView
    Friend WithEvents pnl_1 As System.Windows.Forms.SplitContainer
    Friend WithEvents col_lic As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_user As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_host As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_start As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_end As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_inf As System.Windows.Forms.ColumnHeader
    Friend WithEvents btn_reread As System.Windows.Forms.Button
    Friend WithEvents col_server As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_hours As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnl_2 As System.Windows.Forms.SplitContainer
    Friend WithEvents col_date As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_time As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_srv As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_license As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_event As System.Windows.Forms.ColumnHeader
    Friend WithEvents col__user As System.Windows.Forms.ColumnHeader
    Friend WithEvents col__host As System.Windows.Forms.ColumnHeader
    Friend WithEvents men_watch As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents col_comment As System.Windows.Forms.ColumnHeader
    Friend WithEvents men_context As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents men_btn_clear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lsv_watch As System.Windows.Forms.ListView
    Friend WithEvents men_btn_scroll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents men_btn_eva As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents men_eva As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents men_btn_det As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents men_btn_sum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents men_cmb_srv As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents men_btn_clear_all As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents lsv_lic As System.Windows.Forms.ListView
    Friend WithEvents col_lst_srv As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_lst_lic As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_used As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_empty As System.Windows.Forms.ColumnHeader
    Friend WithEvents btn_reset As System.Windows.Forms.Button
    Friend WithEvents men_btn_list_lic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents men_btn_save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dlg_save As System.Windows.Forms.SaveFileDialog
    Friend WithEvents men_btn_total As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btn_about As System.Windows.Forms.Button
    Friend WithEvents col_max_used As System.Windows.Forms.ColumnHeader

End Class
