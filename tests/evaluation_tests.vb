''' <summary>
''' Tests the evaluation views of the main window against a fixed log of two days. Each test starts
''' a window on the files that the field writes for its own test instance, clicks Reread, picks a
''' view from the context menu buttons and compares the list's rows, their cells joined by "|", with
''' durations worked out by hand. The save tests open the context menu on a list and let a fixture
''' timer answer the file dialog, then check the name the dialog offered and the lines that were
''' written.
''' </summary>
Public Class evaluation_tests
    ' Two days of use, dated by the TIMESTAMP lines when the log is reread.
    Private ReadOnly files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026",
                                                     " 8:00:00 (ugslmd) OUT: ""NX13100N"" joe@pc1",
                                                     " 0:00:00 (lmgrd) TIMESTAMP 12/2/2026",
                                                     " 9:00:00 (ugslmd) OUT: ""gateway"" ann@pc2",
                                                     "10:30:00 (ugslmd) IN: ""NX13100N"" joe@pc1",
                                                     "11:00:00 (ugslmd) OUT: ""NX13100N"" joe@pc1",
                                                     "11:00:00 (ugslmd) OUT: ""NX13100N"" bob@pc3",
                                                     "11:30:00 (ugslmd) IN: ""NX13100N"" joe@pc1",
                                                     "12:00:00 (ugslmd) IN: ""NX13100N"" bob@pc3")

    ''' <summary>
    ''' Clicking Reread reads the whole log in, so the evaluation lists have data before a view is
    ''' chosen.
    ''' </summary>
    Private Function reread() As frm_main
        Dim w As frm_main = start(files)
        w.btn_reread.PerformClick()
        Return w
    End Function

    ''' <summary>
    ''' Builds the expected start or finish cell with Date.ToString in the current culture, as the
    ''' lists show times; month and year are those of the test log, so only the day and time vary.
    ''' </summary>
    Private Shared Function at(ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer) As String
        Return New Date(2026, 12, day, hour, minute, 0).ToString
    End Function

    ''' <summary>
    ''' Saves the list through the context menu, answering the save dialog with path, and returns
    ''' the file name the dialog offered.
    ''' </summary>
    Private Shared Function save(ByVal w As frm_main, ByVal list As Control, ByVal path As String) As String
        Dim offered As New List(Of String)
        ' The answer must be set up before the click, because Save shows a modal file dialog; the
        ' fixture's timer still ticks in that dialog's message loop and fills in path.
        answer_file(path, offered)
        open_menu(w, list)
        w.men_btn_save.PerformClick()
        ' Closes the menu that open_menu showed, so the next open starts fresh.
        w.men_context.Close()
        ' Single fails the test unless exactly one dialog was answered.
        Return offered.Single
    End Function

    <Fact>
    Public Sub detailed_usage_lists_each_period()
        Dim w As frm_main = reread()
        w.men_btn_det.PerformClick()
        Dim listed() As String = rows(w.lsv_log)
        ' The pc1 checkout runs from 8:00 on day 1 to the IN at 10:30 on day 2, so 24 h + 2:30
        ' gives 26:30:00. Its second checkout, 11:00 to 11:30, gives 00:30:00, and pc3's, 11:00 to
        ' 12:00, gives 01:00:00. Only the first row of a license carries the server and license
        ' names.
        Assert.Equal({"ugslmd|NX13100N|joe|pc1|" & at(1, 8, 0) & "|" & at(2, 10, 30) & "|26:30:00|",
                      "||joe|pc1|" & at(2, 11, 0) & "|" & at(2, 11, 30) & "|00:30:00|",
                      "||bob|pc3|" & at(2, 11, 0) & "|" & at(2, 12, 0) & "|01:00:00|"}, listed.Take(3))
        ' gateway was never checked in, so its row shows "in use" in place of a finish, and its
        ' later cells depend on the clock; only the start of the row is compared.
        Assert.StartsWith("|gateway|ann|pc2|" & at(2, 9, 0) & "|in use|", listed(3))
        w.Close()
    End Sub

    <Fact>
    Public Sub detailed_usage_finishes_each_of_two_checkouts_of_one_user()
        Dim w As frm_main = start(write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026",
                                              " 9:00:00 (ugslmd) OUT: ""solid"" joe@pc1",
                                              " 9:10:00 (ugslmd) OUT: ""solid"" joe@pc1",
                                              " 9:20:00 (ugslmd) IN: ""solid"" joe@pc1",
                                              " 9:30:00 (ugslmd) IN: ""solid"" joe@pc1"))
        w.btn_reread.PerformClick()
        w.men_btn_det.PerformClick()
        ' The IN at 9:20 finishes the later checkout of 9:10 and the IN at 9:30 the one of 9:00,
        ' so the periods come out nested: 30 and 10 minutes.
        Assert.Equal({"ugslmd|solid|joe|pc1|" & at(1, 9, 0) & "|" & at(1, 9, 30) & "|00:30:00|",
                      "||joe|pc1|" & at(1, 9, 10) & "|" & at(1, 9, 20) & "|00:10:00|"}, rows(w.lsv_log))
        w.Close()
    End Sub

    <Fact>
    Public Sub usage_summary_sums_the_periods_of_each_user()
        Dim w As frm_main = reread()
        w.men_btn_sum.PerformClick()
        Dim listed() As String = rows(w.lsv_log)
        ' Summary adds each user's periods, 26:30 + 0:30 = 27:00:00 for pc1 and 01:00:00 for pc3,
        ' and leaves the start and finish cells blank.
        Assert.Equal({"ugslmd|NX13100N|joe|pc1|||27:00:00|", "||bob|pc3|||01:00:00|"}, listed.Take(2))
        Assert.StartsWith("|gateway|ann|pc2|||", listed(2))
        Assert.Equal(3, listed.Length)
        w.Close()
    End Sub

    <Fact>
    Public Sub total_usage_leaves_out_unused_licenses()
        Dim w As frm_main = reread()
        w.men_btn_total.PerformClick()
        Dim listed() As String = rows(w.lsv_log)
        ' Total adds all users of a license: 27:00 + 1:00 = 28:00:00.
        Assert.Equal("ugslmd|NX13100N|||||28:00:00", listed(0))
        Assert.StartsWith("|gateway|||||", listed(1))
        ' drafting, solid and viewer had no checkout, so only two rows remain.
        Assert.Equal(2, listed.Length)
        w.Close()
    End Sub

    <Fact>
    Public Sub available_licenses_show_in_use_and_max_used()
        Dim w As frm_main = reread()
        w.men_btn_list_lic.PerformClick()
        Assert.True(w.lsv_lic.Visible)
        ' The cells are server, license, number in use and most in use at once. NX13100N is back
        ' to 0 but reached 2 at 11:00 on day 2, and gateway is still out once. Licenses follow the
        ' license file, each package's components right after it, and unused ones are listed too.
        Assert.Equal({"ugslmd|NX13100N|0|2", "ugslmd|gateway|1|1", "ugslmd|drafting|0|0", "ugslmd|solid|0|0", "ugslmd|viewer|0|0"}, rows(w.lsv_lic))
        w.Close()
    End Sub

    <Fact>
    Public Sub save_writes_heading_blank_line_and_rows()
        Dim w As frm_main = reread()
        w.men_btn_det.PerformClick()
        Dim path As String = IO.Path.Combine(new_folder(), "details.csv")
        ' The offered name joins the server with the kind of list.
        Assert.Equal("ugslmd_evaluation_details.csv", save(w, w.lsv_log, path))
        Dim lines() As String = File.ReadAllLines(path)
        Assert.Equal({"Server,License,User,Host,started,finished,Duration,Comment,", "",
                      "ugslmd,NX13100N,joe,pc1," & at(1, 8, 0) & "," & at(2, 10, 30) & ",26:30:00,"}, lines.Take(3))
        ' The heading, the empty line and the four rows of the detailed view.
        Assert.Equal(6, lines.Length)
        w.Close()
    End Sub

    <Fact>
    Public Sub save_chooses_name_and_columns_by_the_list()
        Dim w As frm_main = reread()
        Dim folder As String = new_folder()
        w.men_btn_sum.PerformClick()
        Assert.Equal("ugslmd_evaluation_summary.csv", save(w, w.lsv_log, IO.Path.Combine(folder, "s.csv")))
        Assert.Equal({"Server,License,User,Host,Duration,", "", "ugslmd,NX13100N,joe,pc1,27:00:00,"}, File.ReadAllLines(IO.Path.Combine(folder, "s.csv")).Take(3))
        w.men_btn_total.PerformClick()
        Assert.Equal("ugslmd_evaluation_total.csv", save(w, w.lsv_log, IO.Path.Combine(folder, "t.csv")))
        Assert.Equal({"Server,License,Duration,", "", "ugslmd,NX13100N,28:00:00"}, File.ReadAllLines(IO.Path.Combine(folder, "t.csv")).Take(3))
        w.men_btn_list_lic.PerformClick()
        Assert.Equal("ugslmd_licenses.csv", save(w, w.lsv_lic, IO.Path.Combine(folder, "l.csv")))
        ' Index 2 skips the heading and the empty line.
        Assert.Equal("ugslmd,NX13100N,0,2", File.ReadAllLines(IO.Path.Combine(folder, "l.csv"))(2))
        ' The watch list is saved with its own heading under a fixed name.
        Assert.Equal("watch.csv", save(w, w.lsv_watch, IO.Path.Combine(folder, "w.csv")))
        Assert.Equal("Date,Time,Server,License,Event,User,Host,Comment,,", File.ReadAllLines(IO.Path.Combine(folder, "w.csv"))(0))
        ' The text log is saved one item per line.
        Assert.Equal("evaluation_log.txt", save(w, w.lst_log, IO.Path.Combine(folder, "log.txt")))
        Assert.Equal(texts(w.lst_log), File.ReadAllLines(IO.Path.Combine(folder, "log.txt")))
        w.Close()
    End Sub

    <Fact>
    Public Sub save_of_an_empty_list_says_so()
        ' Without Reread the evaluation list is empty, so Save shows no file dialog and reports
        ' the fact as the last item of lst_log.
        Dim w As frm_main = start(files)
        open_menu(w, w.lsv_log)
        w.men_btn_save.PerformClick()
        w.men_context.Close()
        Assert.Equal("No content to save", w.lst_log.Items(w.lst_log.Items.Count - 1))
        w.Close()
    End Sub
End Class
