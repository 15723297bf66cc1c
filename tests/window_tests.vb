''' <summary>
''' Tests the window's own controls: clearing lists from the context menu, the scroll toggle, keep
''' on top, and saving the layout on exit. Each test starts a window on the one-entry log that the
''' field writes for its own test instance.
''' </summary>
Public Class window_tests
    Private ReadOnly files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026",
                                                     " 9:00:00 (ugslmd) OUT: ""NX13100N"" joe@pc1")

    <Fact>
    Public Sub clear_clears_its_list_and_clear_all_every_list()
        Dim w As frm_main = start(files)
        w.btn_reread.PerformClick()
        w.men_btn_list_lic.PerformClick()
        open_menu(w, w.lst_log)
        ' Clear empties only the list the menu was opened on.
        w.men_btn_clear.PerformClick()
        Assert.Empty(w.lst_log.Items)
        Assert.NotEmpty(w.lsv_watch.Items)

        w.men_btn_det.PerformClick()
        open_menu(w, w.lsv_watch)
        ' Clear all empties the watch list and both evaluation lists, whichever list the menu was
        ' opened on.
        w.men_btn_clear_all.PerformClick()
        Assert.Empty(w.lsv_watch.Items)
        Assert.Empty(w.lsv_log.Items)
        Assert.Empty(w.lsv_lic.Items)
        w.men_context.Close()
        w.Close()
    End Sub

    <Fact>
    Public Sub scroll_turns_automatic_scrolling_off_and_on()
        Dim w As frm_main = start(files)
        open_menu(w, w.lsv_log)
        ' The button's text names the action that the next click takes.
        Assert.Equal("Scroll up", w.men_btn_scroll.Text)
        Assert.True(w.men_btn_eva.Visible)
        w.men_btn_scroll.PerformClick()
        w.men_context.Close()
        ' The evaluation lists share one setting.
        open_menu(w, w.lsv_lic)
        Assert.Equal("Scroll down", w.men_btn_scroll.Text)
        w.men_btn_scroll.PerformClick()
        w.men_context.Close()
        open_menu(w, w.lsv_log)
        Assert.Equal("Scroll up", w.men_btn_scroll.Text)
        w.men_context.Close()

        open_menu(w, w.lst_log)
        ' The evaluation buttons are hidden when the menu is opened on the text log.
        Assert.False(w.men_btn_eva.Visible)
        w.men_btn_scroll.PerformClick()
        w.men_context.Close()
        ' With automatic scrolling off, the text log shows its first item.
        Assert.Equal(0, w.lst_log.TopIndex)
        open_menu(w, w.lst_log)
        Assert.Equal("Scroll down", w.men_btn_scroll.Text)
        w.men_context.Close()
        w.Close()
    End Sub

    <Fact>
    Public Sub keep_on_top_follows_the_check_box()
        Dim w As frm_main = start(files)
        w.chk_top.Checked = True
        Assert.True(w.TopMost)
        w.chk_top.Checked = False
        Assert.False(w.TopMost)
        w.Close()
    End Sub

    <Fact>
    Public Sub exit_saves_the_window_and_the_next_start_restores_it()
        Dim w As frm_main = start(files)
        w.Location = New Drawing.Point(40, 30)
        w.Size = New Drawing.Size(700, 520)
        w.pnl_1.SplitterDistance = 300
        w.pnl_2.SplitterDistance = 120
        w.btn_exit.PerformClick()
        ' Exit closes the window and disposes of it.
        Assert.True(w.IsDisposed)

        ' Reload drops the settings held in memory, so the next window restores what Exit saved in
        ' the folder the fixture chose.
        Global.license_log.My.MySettings.Default.Reload()
        w = start(files)
        Assert.Equal(New Drawing.Point(40, 30), w.Location)
        Assert.Equal(New Drawing.Size(700, 520), w.Size)
        Assert.Equal(300, w.pnl_1.SplitterDistance)
        Assert.Equal(120, w.pnl_2.SplitterDistance)
        w.Close()
    End Sub
End Class
