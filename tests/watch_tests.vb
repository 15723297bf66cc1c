''' <summary>
''' Tests the watching of log files: which files are watched, how appended lines become rows of the
''' watch list, and how Reread dates and counts the entries. The test thread appends lines, and
''' wait_for lets the window handle its file change events until the expected state appears or the
''' time runs out.
''' </summary>
Public Class watch_tests
    <Fact>
    Public Sub files_to_watch_are_the_checked_ones_each_watched_once()
        Dim files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026")
        Dim added As String = Path.Combine(Path.GetDirectoryName(files(1)), "added.log")
        File.WriteAllText(added, "")
        Dim listed As String = Nothing
        Dim offered As New List(Of String)
        ' Runs inside the Files to watch dialog: it reads the checked entry, adds one file twice
        ' through the file dialog, unchecks the registry's log and confirms.
        Dim w As frm_main = start(files, Sub(f)
                                             Dim logs As frm_logs = CType(f, frm_logs)
                                             listed = logs.clst_logs.CheckedItems(0)
                                             ' The same file added twice, then the registry's log unchecked.
                                             answer_file(added, offered)
                                             logs.btn_add.PerformClick()
                                             answer_file(added, offered)
                                             logs.btn_add.PerformClick()
                                             logs.clst_logs.SetItemChecked(0, False)
                                             logs.btn_ok.PerformClick()
                                         End Sub)
        ' At first the registry's log is the only checked file.
        Assert.Equal(files(1), listed)
        ' Both adds showed a file dialog; the second add is turned down as already controlled.
        Assert.Equal(2, offered.Count)
        Assert.Contains(added & " already controlled", texts(w.lst_log))

        File.AppendAllText(files(1), " 9:00:00 (ugslmd) OUT: ""NX13100N"" joe@pc1" & vbCrLf)
        File.AppendAllText(added, "x" & vbCrLf)
        ' Waits for the added file's change to be reported, then one second more, so that a late
        ' event for the unchecked log would still show.
        wait_for(Function() texts(w.lst_log).Contains("File " & added & " has changed"))
        wait_for(Function() False, 1000)
        Assert.DoesNotContain("File " & files(1) & " has changed", texts(w.lst_log))
        ' "x" is no entry and the unchecked log is not read, so the watch list stays empty.
        Assert.Empty(w.lsv_watch.Items)
        w.Close()
    End Sub

    <Fact>
    Public Sub new_entries_of_a_growing_log_are_listed_once()
        Dim files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026")
        Dim w As frm_main = start(files)
        ' Written a line at a time, as the license manager does.
        File.AppendAllText(files(1), " 9:00:00 (ugslmd) OUT: ""NX13100N"" joe@pc1" & vbCrLf)
        File.AppendAllText(files(1), " 9:00:00 (ugslmd) OUT: ""NX13100N"" bob@pc3" & vbCrLf)
        ' Waits until both checkouts are listed before more lines are appended.
        wait_for(Function() w.lsv_watch.Items.Count = 2)
        File.AppendAllText(files(1), " 9:30:00 (ugslmd) IN: ""NX13100N"" joe@pc1" & vbCrLf)
        File.AppendAllText(files(1), " 9:30:00 (ugslmd) IN: ""gateway"" ann@pc2" & vbCrLf)
        ' This wait is meant to run out: exactly four rows show that no line was listed twice.
        wait_for(Function() w.lsv_watch.Items.Count > 4, 1000)

        ' Entries read as the log grows carry today's date, not the date of the log's TIMESTAMP
        ' line.
        Dim today As String = Date.Today.ToShortDateString
        Assert.Equal({today & "|09:00:00|ugslmd|NX13100N|OUT|joe|pc1|",
                      today & "|09:00:00|ugslmd|NX13100N|OUT|bob|pc3|",
                      today & "|09:30:00|ugslmd|NX13100N|IN|joe|pc1|",
                      today & "|09:30:00|ugslmd|gateway|IN|ann|pc2|"}, rows(w.lsv_watch))
        Dim log() As String = texts(w.lst_log)
        Assert.Single(log, Function(l) l.EndsWith("IN: ""NX13100N"" joe@pc1"))
        ' gateway had no checkout, so its IN is reported once and not counted.
        Assert.Single(log, Function(l) l = "Cannot check in license gateway")
        w.men_btn_list_lic.PerformClick()
        ' The pc3 checkout is still out, so one is in use; two were out at once.
        Assert.Equal("ugslmd|NX13100N|1|2", rows(w.lsv_lic)(0))
        w.Close()
    End Sub

    <Fact>
    Public Sub reread_dates_entries_from_the_timestamps_and_counts_once()
        ' The day changes between 23:50 and 0:10; the next day's TIMESTAMP line follows.
        Dim files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026",
                                            "23:50:00 (ugslmd) OUT: ""NX13100N"" joe@pc1",
                                            " 0:10:00 (ugslmd) OUT: ""solid"" ann@pc2",
                                            " 0:10:00 (lmgrd) TIMESTAMP 12/2/2026",
                                            " 1:00:00 (ugslmd) IN: ""solid"" ann@pc2")
        Dim w As frm_main = start(files)
        ' Clicking twice checks that a second reread replaces the first result instead of adding
        ' to it.
        w.btn_reread.PerformClick()
        w.btn_reread.PerformClick()

        Dim day1 As String = New Date(2026, 12, 1).ToShortDateString
        Dim day2 As String = New Date(2026, 12, 2).ToShortDateString
        ' The 0:10 entry comes before the second day's TIMESTAMP line, yet it is dated on the
        ' second day.
        Assert.Equal({day1 & "|23:50:00|ugslmd|NX13100N|OUT|joe|pc1|", day2 & "|00:10:00|ugslmd|solid|OUT|ann|pc2|", day2 & "|01:00:00|ugslmd|solid|IN|ann|pc2|"}, rows(w.lsv_watch))
        w.men_btn_list_lic.PerformClick()
        ' The counts are those of a single read: NX13100N is still out once, and solid was out
        ' once and is back.
        Assert.Equal({"ugslmd|NX13100N|1|1", "ugslmd|solid|0|1"}, rows(w.lsv_lic).Where(Function(r) Not r.EndsWith("|0|0")))
        w.Close()
    End Sub

    <Fact>
    Public Sub reread_is_not_cut_short_by_a_change_of_the_log()
        Dim files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026",
                                            " 9:00:00 (ugslmd) OUT: ""NX13100N"" joe@pc1")
        Dim w As frm_main = start(files)
        ' The change event waits on the window's thread while Reread runs.
        File.AppendAllText(files(1), " 9:10:00 (ugslmd) OUT: ""solid"" ann@pc2" & vbCrLf)
        ' The pause lets the change event be raised; it waits for the window's thread, so it runs
        ' only after Reread.
        Threading.Thread.Sleep(500)
        w.btn_reread.PerformClick()
        ' Lets the window handle the change event that was held back.
        wait_for(Function() False, 500)

        Dim day1 As String = New Date(2026, 12, 1).ToShortDateString
        ' Each line appears exactly once: the late event neither drops the 9:10 entry nor lists it
        ' again.
        Assert.Equal({day1 & "|09:00:00|ugslmd|NX13100N|OUT|joe|pc1|", day1 & "|09:10:00|ugslmd|solid|OUT|ann|pc2|"}, rows(w.lsv_watch))
        w.Close()
    End Sub

    <Fact>
    Public Sub reread_reports_an_entry_it_cannot_read_and_does_not_count_it()
        Dim files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026",
                                            " 9:00:00 (ugslmd) OUT: ""NX13100N"" joe",
                                            " 9:10:00 (ugslmd) OUT: ""solid"" ann@pc2")
        Dim w As frm_main = start(files)
        w.btn_reread.PerformClick()
        Assert.Contains("Error evaluating line:" & vbCr & " 9:00:00 (ugslmd) OUT: ""NX13100N"" joe", texts(w.lst_log))
        w.men_btn_list_lic.PerformClick()
        ' Only solid is counted; the unreadable checkout of NX13100N adds nothing.
        Assert.Equal({"ugslmd|solid|1|1"}, rows(w.lsv_lic).Where(Function(r) Not r.EndsWith("|0|0")))
        w.Close()
    End Sub
End Class
