' Monitors license-server logs and turns their check-out and check-in lines into per-license usage
' periods. read_reg collects paired log and license file paths from the registry, and the
' constructor takes such stacks. Load parses each license file with get_lics into licservers and
' puts one FileSystemWatcher on each log the user picks. Each change event, or Reread through a
' Nothing sender, has lf_changed copy the log, split it into lines and hand every unread line to
' eval_line, which updates that server's licenses and the watch list; Reread also attaches dates.
' The menu handlers render details, summaries, totals or license lists from that state.
Imports System.IO
Imports System.Math

Public Class frm_main
    ''' <summary>
    ''' Separator for every word split in this form; with RemoveEmptyEntries a run of blanks counts
    ''' as one break.
    ''' </summary>
    Private sprt() As Char = {" "}
    ''' <summary>
    ''' Divider line of 80 dashes, written to lst_log after the start-up pairing and after each pass
    ''' over a log.
    ''' </summary>
    Private lstsprt As String = StrDup(80, "-")
    Private datapath As String
    ''' <summary>
    ''' Starting value of the dialog opened by men_watch_Opening.
    ''' </summary>
    Friend nlines_in_watch As Integer = 10
    ''' <summary>
    ''' Back colour of the scroll menu item while auto-scroll is on for the list the menu was opened
    ''' on.
    ''' </summary>
    Private autocolor As Drawing.Color = Drawing.Color.DarkGray
    ''' <summary>
    ''' Designed widths of the lsv_log columns, taken in Load; the details view restores them after
    ''' the summary and total views set some of them to 0.
    ''' </summary>
    Private lsv_log_colwidth() As Integer
    ''' <summary>
    ''' When True, Load shows a start window for about three seconds and clears the save dialog's
    ''' start folder.
    ''' </summary>
    Private demo As Boolean = False

    ''' <summary>
    ''' Full paths already watched, checked by watch_logfile before it creates a watcher.
    ''' </summary>
    Private watched As Stack(Of String) = New Stack(Of String)
    ''' <summary>
    ''' Every watcher created, kept so FormClosing can dispose them.
    ''' </summary>
    Private watchers As Stack(Of FileSystemWatcher) = New Stack(Of FileSystemWatcher)
    ''' <summary>
    ''' One entry per SERVER line of the license files. For Each over a Stack runs from the last
    ''' pushed item to the first, so lookups by log path or service name find the most recently
    ''' parsed match first.
    ''' </summary>
    Private licservers As Stack(Of licserver) = New Stack(Of licserver)
    ''' <summary>
    ''' Auto-scroll flag per list control, keyed by the control itself; Load sets all four to True
    ''' and men_btn_scroll toggles them.
    ''' </summary>
    Private scrollstate As Hashtable = New Hashtable(4)
    ''' <summary>
    ''' Paths handed in by the constructor; Load pops both stacks empty.
    ''' </summary>
    Private logfiles As Stack(Of String)
    Private licfiles As Stack(Of String)
    ''' <summary>
    ''' True while Reread reads a log. A change event that the DoEvents in checktimestamps lets in
    ''' meanwhile is left out: Reread reads the whole log, and what is written after its copy is
    ''' read at the next change.
    ''' </summary>
    Private rereading As Boolean

    ''' <summary>
    ''' The two stacks must hold log and license paths pushed in matching pairs, as read_reg fills
    ''' them, because Load pairs them by position.
    ''' </summary>
    Public Sub New(ByVal logfiles As Stack(Of String), ByVal licfiles As Stack(Of String))
        InitializeComponent()
        Me.logfiles = logfiles
        Me.licfiles = licfiles
    End Sub

    Friend Sub frm_main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Application.DoEvents lets the start window paint before Sleep blocks the UI thread for
        ' 3000 ms.
        If demo Then
            dlg_save.InitialDirectory = Nothing
            Dim start As start_info = New start_info
            start.Show()
            Application.DoEvents()
            Threading.Thread.Sleep(3000)
            start.Close()
        End If

        Me.Text = Me.Text & ", started at " & Date.Now.ToString

        ' Taken before the loop below empties logfiles. read_reg pushes log and license paths in
        ' pairs, and ToArray lists items in Pop order, so logs(i) is the log file of the i-th
        ' popped license file.
        Dim logs() As String = logfiles.ToArray
        Dim i As Integer = 0
        While licfiles.Count > 0
            get_lics(licfiles.Pop, logs(i))
            i += 1
        End While
        ' Divider after the "using licensefile" messages written by get_lics.
        lst_log.Items.Add(lstsprt)
        ' The user chooses the files to watch. Shown only after the pairing above, as OK refills
        ' logfiles with the checked files alone.
        Dim choice As frm_logs = New frm_logs(logfiles)
        choice.ShowDialog()
        While logfiles.Count > 0
            ' Each popped path gets its own watcher; a path listed twice is reported in lst_log
            ' instead.
            watch_logfile(logfiles.Pop)
        End While

        ' Every list men_context can open on needs a key here, since the scroll and menu handlers
        ' look their flag up by control.
        scrollstate.Add(lsv_watch, True)
        scrollstate.Add(lsv_log, True)
        scrollstate.Add(lst_log, True)
        scrollstate.Add(lsv_lic, True)

        ' Servers are listed in licservers order, most recent first, and the first is selected so
        ' the evaluation handlers have a SelectedItem to match.
        For Each srv As licserver In licservers
            men_cmb_srv.Items.Add(srv.service)
        Next
        If men_cmb_srv.Items.Count > 0 Then
            men_cmb_srv.SelectedIndex = 0
        End If
        ' Taken before any view handler zeroes a width; n columns give indices 0 to n - 1.
        ReDim lsv_log_colwidth(lsv_log.Columns.Count - 1)
        For i = 0 To lsv_log.Columns.Count - 1
            lsv_log_colwidth(i) = lsv_log.Columns(i).Width
        Next

        ' Comparing with Nothing compares with the type's default, so a saved Point(0, 0), an
        ' empty Size or a splitter distance of 0 counts as not saved and the designer value stays.
        If My.Settings.position <> Nothing Then
            Me.Location = My.Settings.position
        End If
        If My.Settings.size <> Nothing Then
            Me.Size = My.Settings.size
        End If
        If My.Settings.split_dist_1 <> Nothing Then
            pnl_1.SplitterDistance = My.Settings.split_dist_1
        End If
        If My.Settings.split_dist_2 <> Nothing Then
            pnl_2.SplitterDistance = My.Settings.split_dist_2
        End If
    End Sub

    ''' <summary>
    ''' Looks up HKLM\SOFTWARE, then the license-manager key under it, then two named service
    ''' subkeys. Each service subkey found adds its LMGRD_LOG_FILE value to logfiles and its License
    ''' value to licfiles, so both stacks grow in step. Both ByRef stacks are replaced with new
    ''' empty ones first, so a missing SOFTWARE or license-manager key ends with two empty stacks
    ''' after an error box, while a missing service subkey skips only that pair after a plain
    ''' message.
    ''' </summary>
    Friend Shared Sub read_reg(ByRef logfiles As Stack(Of String), ByRef licfiles As Stack(Of String))
        logfiles = New Stack(Of String)
        licfiles = New Stack(Of String)

        With My.Computer.Registry.LocalMachine
            Dim subkeys() As String = .GetSubKeyNames
            Dim keyName As String = "SOFTWARE"
            ' Array.IndexOf tests for the subkey with exact, case-sensitive string matching before
            ' OpenSubKey is called.
            If Array.IndexOf(subkeys, keyName) = -1 Then
                MessageBox.Show("Registry Key " & .Name & "\" & keyName & " not found", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim sw As Microsoft.Win32.RegistryKey = .OpenSubKey(keyName)

            subkeys = sw.GetSubKeyNames
            keyName = "FLEXlm License Manager"
            If Array.IndexOf(subkeys, keyName) = -1 Then
                MessageBox.Show("Registry Key " & sw.Name & "\" & keyName & " not found", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim fl As Microsoft.Win32.RegistryKey = sw.OpenSubKey(keyName)

            subkeys = fl.GetSubKeyNames
            Dim keyName_ugslmd As String = "UGS License Server (ugslmd)"
            Dim keyName_uglmd As String = "Unigraphics License Server (uglmd)"
            If Array.IndexOf(subkeys, keyName_ugslmd) = -1 Then
                MessageBox.Show(keyName_ugslmd & " not found in " & fl.Name)
            Else
                ' The log path is pushed before the license path for each service, and the first
                ' service's pair is pushed first, so it is popped last.
                logfiles.Push(fl.OpenSubKey(keyName_ugslmd).GetValue("LMGRD_LOG_FILE").ToString)
                licfiles.Push(fl.OpenSubKey(keyName_ugslmd).GetValue("License").ToString)
            End If
            If Array.IndexOf(subkeys, keyName_uglmd) = -1 Then
                MessageBox.Show(keyName_uglmd & " not found in " & fl.Name)
            Else
                logfiles.Push(fl.OpenSubKey(keyName_uglmd).GetValue("LMGRD_LOG_FILE").ToString)
                licfiles.Push(fl.OpenSubKey(keyName_uglmd).GetValue("License").ToString)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Duplicates are found by exact path string. The form is the watcher's SynchronizingObject,
    ''' so lf_changed runs on the form's thread, one change event at a time. Reading the log is an
    ''' access itself, so LastAccess is not watched.
    ''' </summary>
    Public Sub watch_logfile(ByVal lf As String)
        If watched.Contains(lf) Then
            lst_log.Items.Add(lf & " already controlled")
        Else
            watched.Push(lf)
            Dim dir As String = Path.GetDirectoryName(lf)
            lf = Path.GetFileName(lf)
            ' The file name serves as the filter, so only events for that one file in its folder
            ' are raised.
            Dim watcher As FileSystemWatcher = New FileSystemWatcher(dir, lf)
            watcher.NotifyFilter = NotifyFilters.Size Or NotifyFilters.LastWrite
            watcher.SynchronizingObject = Me
            AddHandler watcher.Changed, AddressOf lf_changed

            ' Raising is switched on only after the handler and the synchronizing object are set.
            watcher.EnableRaisingEvents = True
            watchers.Push(watcher)
        End If
    End Sub

    ''' <summary>
    ''' VENDOR, PACKAGE, INCREMENT and FEATURE lines apply to the most recent SERVER line, so a
    ''' SERVER line must come first. Lines starting with "#" and blank lines are skipped.
    ''' </summary>
    Public Sub get_lics(ByVal lic_file As String, ByVal log_file As String)
        lst_log.Items.Add("using licensefile " & lic_file)
        ' The file is opened read-only and read line by line; reader and stream are closed after
        ' the loop.
        Dim fs As IO.FileStream = New IO.FileStream(lic_file, IO.FileMode.Open, IO.FileAccess.Read)
        Dim sr As IO.StreamReader = New IO.StreamReader(fs)
        Dim line As String
        Dim lastserver As licserver = Nothing
        Dim entry As String
        Dim number As Integer

        Do
            line = sr.ReadLine()
            ' Both tests use the raw line, so a "#" after leading blanks is not taken as a
            ' comment.
            If Not (line.StartsWith("#") Or line.Trim.Length = 0) Then
                Dim words() As String = line.Split(sprt, StringSplitOptions.RemoveEmptyEntries)
                ' Only the first word chooses the case; a line with any other first word is
                ' ignored, including continuation text of a SERVER or VENDOR line, which is not
                ' joined.
                Select Case words(0)
                    Case "SERVER"
                        ' Each SERVER line starts a new licserver that is pushed at once; later
                        ' entries extend it through lastserver until the next SERVER line.
                        ' words(3) must convert to Integer or CType throws.
                        lastserver = New licserver(words(1), words(2), CType(words(3), Integer), lic_file, log_file)
                        licservers.Push(lastserver)
                    Case "VENDOR"
                        lastserver.setservice(words(1))
                    Case "PACKAGE"
                        ' Continuation lines are joined first, so words index the whole entry:
                        ' words(1) names the package, words(2) to words(4) are set on
                        ' packages.Peek, the top of that stack, and words(3) must convert to
                        ' Double.
                        entry = readline2end(line, sr)
                        words = entry.Split(sprt, StringSplitOptions.RemoveEmptyEntries)
                        lastserver.addpackage(words(1))
                        lastserver.packages.Peek.service = words(2)
                        lastserver.packages.Peek.version = CType(words(3), Double)
                        lastserver.packages.Peek.code = words(4)
                        ' Takes the text between the first two quotes after COMPONENTS. E.g. the
                        ' lines COMPONENTS="a b \ and   c" are joined into COMPONENTS="a b \  c",
                        ' the split gives a, b, \ and c, and the loop below drops the \ token.
                        Dim strt As Integer = entry.IndexOf("""", entry.IndexOf("COMPONENTS")) + 1
                        Dim ln As Integer = entry.IndexOf("""", strt) - strt
                        Dim val As String = entry.Substring(strt, ln)
                        words = val.Split(sprt, StringSplitOptions.RemoveEmptyEntries)

                        For i As Integer = 0 To words.Length - 1
                            If Not words(i) = "\" Then
                                lastserver.packages.Peek.addcomponent(words(i))
                            End If
                        Next
                        ' Called after the last component is added, so it sees the package's full
                        ' component list.
                        lastserver.addcomponents2licenses()
                    Case "INCREMENT"
                        entry = readline2end(line, sr)
                        words = entry.Split(sprt, StringSplitOptions.RemoveEmptyEntries)
                        lastserver.addincrement(words(1))
                        lastserver.increments.Peek.service = words(2)
                        lastserver.increments.Peek.version = CType(words(3), Double)
                        lastserver.increments.Peek.enddate = words(4)
                        ' Unlike the FEATURE count below, this count must convert to Integer or
                        ' CType throws.
                        lastserver.increments.Peek.number = CType(words(5), Integer)
                    Case "FEATURE"
                        entry = readline2end(line, sr)
                        words = entry.Split(sprt, StringSplitOptions.RemoveEmptyEntries)
                        lastserver.addfeature(words(1))
                        lastserver.features.Peek.service = words(2)
                        lastserver.features.Peek.version = CType(words(3), Double)
                        lastserver.features.Peek.enddate = words(4)
                        ' A count word that is not an integer is stored as 999.
                        If Integer.TryParse(words(5), number) Then
                            lastserver.features.Peek.number = number
                        Else
                            lastserver.features.Peek.number = 999
                        End If
                End Select
            End If
        Loop While Not sr.EndOfStream
        sr.Close()
        fs.Close()
    End Sub

    ''' <summary>
    ''' Appends following lines until one whose last word is not "\", with no separator. Backslashes
    ''' and leading blanks stay in the result, e.g. "A b \" and "  c" give "A b \  c". A line that
    ''' does not end in "\" is returned as it is. linenr grows by one per line read; callers that
    ''' omit it get the -1 default.
    ''' </summary>
    Public Function readline2end(ByVal line As String, ByVal sr As System.IO.StreamReader, Optional ByRef linenr As Long = -1) As String
        Dim val As String
        Dim total As String = line
        ' Joining starts only when the first line ends in a backslash; continuation lines are
        ' tested by their last word instead, so "x \ " with a trailing blank still continues
        ' there.
        If Not line.EndsWith("\") Then Return total
        Do
            line = sr.ReadLine
            ' Advanced per physical line, so the counter in lf_changed keeps matching the physical
            ' lines of its copy.
            linenr += 1
            total &= line
            Dim words() As String = line.Split(sprt, StringSplitOptions.RemoveEmptyEntries)
            val = words(words.Length - 1)
        Loop While val = "\"

        Return total
    End Function

    ''' <summary>
    ''' Reads the log of the licserver whose logfile equals e.FullPath and evaluates each line past
    ''' its lastloggedline. With a Nothing sender, as from Reread, it first builds date markers for
    ''' the whole log through lastserver.timestamps and checktimestamps; watcher events skip that,
    ''' so their lines get getdate's fallback, today's date. Lines are counted on a rewritten
    ''' temporary copy in which mid-line time fields start new lines, and lastloggedline moves to
    ''' each line that eval_line accepts.
    ''' </summary>
    Public Sub lf_changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        Dim linenr As Long
        Dim last_timeofday As TimeSpan
        Dim text1 As String = "File "
        Dim text2 As String = " has changed"
        Dim tempFile As String = Nothing
        Dim lfs As FileStream = Nothing
        If rereading AndAlso Not sender Is Nothing Then Exit Sub

        Try
            ' Reread passes a Created event; this changes only the wording of the first message.
            If e.ChangeType = IO.WatcherChangeTypes.Created Then
                text1 = "reading file "
                text2 = ""
            End If
            write2lstlog(text1 & e.FullPath & text2)

            Dim lastserver As licserver = Nothing
            ' Only the first server with this exact log path is updated, taken in licservers
            ' order.
            For Each srv As licserver In licservers
                If srv.logfile = e.FullPath Then
                    lastserver = srv
                    Exit For
                End If
            Next
            ' No copy exists yet, so leaving here needs no clean-up; the closing divider and the
            ' scrolling are skipped.
            If lastserver Is Nothing Then Exit Sub

            'Create copy of logfile
            tempFile = Path.GetTempFileName
            ' All work is done on a fresh temp copy that is then overwritten with the split lines,
            ' so the log itself is only read.
            IO.File.Copy(e.FullPath, tempFile, True)

            lfs = New FileStream(tempFile, FileMode.Open, FileAccess.ReadWrite)
            Dim lsr As System.IO.StreamReader = New System.IO.StreamReader(lfs)
            Dim lines_arr() As licserver.timestamp = {}

            'Split all lines that (on the same line) start with TIMESTAMP with a linebreak
            Dim allLines As System.Text.StringBuilder = New System.Text.StringBuilder(lsr.ReadToEnd)
            ' Matches a time h:mm:ss or hh:mm:ss followed by white space, with one character
            ' before it that is not a line feed, so a time that begins a line is not matched.
            Dim rElement As New Text.RegularExpressions.Regex("[^\n][0-9, ][0-9]:[0-9]{2}:[0-9]{2}\s")
            Dim allMatches As Text.RegularExpressions.MatchCollection = rElement.Matches(allLines.ToString)
            For i = 0 To allMatches.Count - 1
                ' Matches were found on the text before any insert, so each earlier CR LF shifts
                ' later positions by 2, and + 1 puts the break after the leading character. E.g.
                ' matches at 40 and 90 give inserts at 41 and 93.
                allLines.Insert(allMatches(i).Index + (2 * i) + 1, vbNewLine)
            Next
            ' The rewritten text only gains characters, so writing it from position 0 replaces the
            ' whole copy.
            lfs.Position = 0
            Dim writer As StreamWriter = New StreamWriter(lfs)
            writer.Write(allLines.ToString)
            writer.Flush()

            Dim lineBreak As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("\r\n")

            'On startup create timestamp for all lines (dates)
            If sender Is Nothing Then
                ' After Reread lastloggedline is -1, so this first pass visits every line of the
                ' copy.
                lfs.Position = 0
                Do
                    Dim line As String = lsr.ReadLine
                    If line.EndsWith("\") Then
                        ' readline2end has already advanced linenr over the extra physical lines,
                        ' so a joined line is numbered by its last physical line.
                        line = readline2end(line, lsr, linenr)
                    End If
                    If linenr > lastserver.lastloggedline Then
                        Dim words() As String = line.Split(sprt, StringSplitOptions.RemoveEmptyEntries)
                        Dim e_time As Date
                        Dim parse As Boolean
                        ' words(0) holds the time of day; only its TimeOfDay is used. A line whose
                        ' first word does not parse is skipped and leaves last_timeofday
                        ' unchanged.
                        parse = Date.TryParse(words(0), e_time)

                        If parse Then
                            Dim timeofday As TimeSpan = e_time.TimeOfDay
                            ' A TIMESTAMP line carries its date as words(3) in month/day/year
                            ' order; the hour, minute and second come from words(0).
                            If (words.Length > 2) AndAlso (words(2) = "TIMESTAMP") Then
                                Dim split() As String = words(3).Split("/")
                                Dim cur_date As Date = New Date(CType(split(2), Integer), CType(split(0), Integer), CType(split(1), Integer), e_time.Hour, e_time.Minute, e_time.Second)
                                lastserver.timestamps.Push(New licserver.timestamp(cur_date, linenr, False))
                            End If
                            ' A time earlier than the previous line's, e.g. 23:59:58 followed by
                            ' 0:00:03, means midnight has passed. The marker pushed then holds
                            ' only that time on the first day of year 1, with isnewday True.
                            ' last_timeofday starts at zero, so the first timed line never counts,
                            ' and no marker is added while timestamps is still empty.
                            If timeofday < last_timeofday Then
                                Dim new_time As Date = New Date
                                new_time = new_time.Add(timeofday)
                                If (lastserver.timestamps.Count > 0) Then
                                    If linenr > lastserver.timestamps.Peek.linenr Then
                                        lastserver.timestamps.Push(New licserver.timestamp(new_time, linenr, True))
                                    ElseIf linenr = lastserver.timestamps.Peek.linenr Then
                                        lastserver.timestamps.Peek.isnewday = True
                                    End If
                                End If
                            End If
                            last_timeofday = timeofday
                        End If
                        ' Counted only inside the If; with lastloggedline at -1 that If holds for
                        ' every line.
                        linenr += 1
                    End If
                Loop While Not lsr.EndOfStream

                write2lstlog("Trying to attach dates to entries in logfile")
                write2lstlog("Date".PadRight(26) & "Entry")

                ' checktimestamps turns the collected markers into the array getdate searches;
                ' linenr restarts at 0 for the second pass over the same copy.
                lines_arr = lastserver.checktimestamps
                linenr = 0
            End If

            'Find the first line of the logfile to be parsed (not a blank line)
            lfs.Position = 0
            ' Breaks are counted on the same rewritten text, so their positions match the lines
            ' read below.
            allMatches = lineBreak.Matches(allLines.ToString)
            Dim line_cnt As Integer = 1
            ' With the text ending in CR LF, Count - 2 is the break before the last line, so
            ' posStart is where that line begins; with no break before it, the line starts at 0.
            ' 8 characters cover the time field, e.g. "10:15:30" or " 9:15:30".
            Dim itr As Integer = allMatches.Count - 2
            Dim posStart As Integer = If(itr < 0, 0, allMatches(itr).Index + allMatches(itr).Length)
            Dim start_string As String = allLines.ToString.Substring(posStart, 8)
            Dim end_string As String = ""
            ' Walks back over lines that start with the same 8 characters. line_cnt counts them
            ' plus the first line that differs. Running past the first line sets lastloggedline to
            ' -1. The first line has no break before it and starts at 0.
            Do
                itr -= 1
                If itr < -1 Then
                    lastserver.lastloggedline = -1
                    Exit Do
                End If
                posStart = If(itr = -1, 0, allMatches(itr).Index + allMatches(itr).Length)
                end_string = allLines.ToString.Substring(posStart, 8)
                line_cnt += 1
            Loop While end_string = start_string


            If lastserver.lastloggedline = -1 AndAlso Not sender Is Nothing Then
                lastserver.lastloggedline = lineBreak.Matches(allLines.ToString).Count - line_cnt
            End If

            'Parse every line in the logfile, if it has not been read before
            Do

                ' Second pass over the copy from its start; every line is read so that linenr
                ' stays aligned, but only those after lastloggedline are evaluated.
                Dim line As String = lsr.ReadLine
                If line.EndsWith("\") Then
                    line = readline2end(line, lsr, linenr)
                End If
                If linenr > lastserver.lastloggedline Then
                    ' Watcher events pass an empty lines_arr, so getdate returns today's date.
                    Dim etime As Date = getdate(lines_arr, linenr)
                    Dim newEvaluation As Boolean = eval_line(lastserver, line, etime)
                    ' A rejected line leaves lastloggedline where it is, but any later accepted
                    ' line moves it past the rejected one, so that line is not tried again on the
                    ' next event.
                    If Not newEvaluation Then
                        write2lstlog("Error evaluating line:" & vbCr & line)
                    Else
                        lastserver.lastloggedline = linenr
                    End If
                End If
                linenr += 1
            Loop While Not lsr.EndOfStream
            lsr.Close()
            lfs.Close()
            ' The copy is deleted only after the reader and its stream are closed; Delete fails on
            ' a file still held open.
            IO.File.Delete(tempFile)
        Catch exc As Exception
            ' The copy is closed and deleted after an error too.
            If Not lfs Is Nothing Then lfs.Close()
            If Not tempFile Is Nothing Then IO.File.Delete(tempFile)
            MessageBox.Show(exc.Message)
        End Try

        ' Runs after an error too, since the Catch does not leave the method.
        write2lstlog(lstsprt)
        ' scrollstate holds Objects used as Booleans; each list scrolls to its end only while its
        ' flag is on.
        If scrollstate(lsv_watch) Then
            scrolldown_lsv(lsv_watch)
        End If
        If scrollstate(lst_log) Then
            scrolldown_lst(lst_log)
        End If
    End Sub

    Public Function getdate(ByVal lines_arr() As licserver.timestamp, ByVal linenr As Long) As Date
        Dim result As Date = Date.Now.Date

        ' Length - 2 keeps i + 1 in range; with fewer than two markers the loop does not run.
        For i As Integer = 0 To lines_arr.Length - 2
            If (linenr >= lines_arr(i).linenr) AndAlso (linenr < lines_arr(i + 1).linenr) Then
                Return lines_arr(i).tsdate.Date
            ElseIf (i = lines_arr.Length - 2) AndAlso (linenr >= lines_arr(i + 1).linenr) Then
                Return lines_arr(i + 1).tsdate.Date
            End If
        Next
        ' The last (or only) marker covers every line from it on.
        If lines_arr.Length > 0 AndAlso linenr >= lines_arr(lines_arr.Length - 1).linenr Then
            Return lines_arr(lines_arr.Length - 1).tsdate.Date
        End If

        Return result
    End Function

    ''' <summary>
    ''' Splits a log line into time, service, keyword and the rest, and for IN and OUT updates the
    ''' matching license at ldate plus the line's time of day and adds a row to the watch list.
    ''' Returns False when the time does not parse or an exception is not recognised; a line of
    ''' fewer than three words or with another keyword returns True without changing any license.
    ''' lf_changed moves lastloggedline only on True.
    ''' </summary>
    Public Function eval_line(ByVal srv As licserver, ByVal line As String, ByVal ldate As Date) As Boolean
        Dim words() As String = line.Split(sprt, StringSplitOptions.RemoveEmptyEntries)
        ' Too short to hold time, service and keyword, but still counted as handled.
        If words.Length < 3 Then
            Return True
        End If
        ' E.g. the words 10:15:30, (svc) and OUT: give service svc and keywrd OUT.
        Dim service As String = words(1).Replace("(", "").Replace(")", "")
        Dim keywrd As String = words(2).Replace(":", "")
        Dim item As String = ""
        Dim user As String = ""
        Dim host As String = ""
        Dim notice As String = ""
        Dim sep As Char() = {""""}
        Dim a_date As Date
        Dim parse As Boolean
        Try
            parse = Date.TryParse(words(0), a_date)
            If Not parse Then Return False
            ' ldate is a bare date (getdate returns .Date), so adding the parsed time of day gives
            ' the full event time.
            Dim n_date As Date = ldate.Add(a_date.TimeOfDay)

            Select Case keywrd
                Case "IN"
                    write2lstlog(ldate.Date.ToShortDateString.PadRight(20) & line)
                    ' words(3) is the quoted item and words(4) is user@host, e.g. "feat" and u1@h1
                    ' give item feat, user u1 and host h1. Without "@" IndexOf gives -1, Substring
                    ' throws and the Catch returns False. Only words(5) is kept as notice; later
                    ' words are dropped.
                    item = words(3).Trim(sep)
                    user = words(4).Substring(0, words(4).IndexOf("@"))
                    host = words(4).Substring(words(4).IndexOf("@") + 1)
                    If words.Length > 5 Then
                        notice = words(5)
                    End If

                    ' When getlicense returns Nothing, no license is updated, but the event still
                    ' goes to the watch list.
                    Dim li As licserver.license = srv.getlicense(item)
                    If Not li Is Nothing Then
                        li.check_in(n_date, user, host, notice, item)
                    End If
                    write2watch(n_date, service, item, keywrd, user, host, notice)
                ' Same word layout as IN; check_out is not given the item.
                Case "OUT"
                    write2lstlog(ldate.Date.ToShortDateString.PadRight(20) & line)
                    item = words(3).Trim(sep)
                    user = words(4).Substring(0, words(4).IndexOf("@"))
                    host = words(4).Substring(words(4).IndexOf("@") + 1)
                    If words.Length > 5 Then
                        notice = words(5)
                    End If

                    Dim li As licserver.license = srv.getlicense(item)
                    If Not li Is Nothing Then
                        li.check_out(n_date, user, host, notice)
                    End If
                    write2watch(n_date, service, item, keywrd, user, host, notice)
                Case "TIMESTAMP"
                    write2lstlog(ldate.Date.ToShortDateString.PadRight(20) & line)
            End Select
        Catch e As System.InvalidOperationException
            ' An InvalidOperationException "Stack empty." from a Stack inside check_in, called
            ' from here, is recognised by message, source and the frames at positions 1 to 3 of
            ' the trace; Substring(6) skips the "   at " that begins each trace line. Only that
            ' case is logged as a warning and counts as handled, so lastloggedline still moves on.
            If e.Message = "Stack empty." AndAlso e.Source = "System" Then
                Dim ST As String = e.StackTrace
                Dim stackLines() As String = ST.Split(New Char() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If _
                stackLines(1).Substring(6).StartsWith("System.Collections.Generic.Stack") AndAlso _
                stackLines(2).Substring(6).StartsWith("license_log.licserver.license.check_in") AndAlso _
                stackLines(3).Substring(6).StartsWith("license_log.frm_main.eval_line") Then
                    write2lstlog("Cannot check in license " & item & " (No previous checkout registered)")
                    Return True
                End If
            End If
            write2lstlog(e.Message)
            ' Any other InvalidOperationException is logged and the line counts as failed, as for
            ' the exceptions below.
            Return False
        Catch e As ArgumentOutOfRangeException
            write2lstlog(e.Message)
            Return False
        Catch e As Exception
            write2lstlog(e.Message)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Watchers are disposed first, so no change event is raised while the form closes.
    ''' </summary>
    Private Sub frm_main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        While watchers.Count > 0
            watchers.Pop.Dispose()
        End While

        ' Size and Location of a maximized or minimized window are not its normal bounds, so the
        ' state is reset before they are saved.
        If Not Me.WindowState = FormWindowState.Normal Then
            Me.WindowState = FormWindowState.Normal
        End If
        My.Settings.size = Me.Size
        My.Settings.position = Me.Location
        My.Settings.split_dist_1 = pnl_1.SplitterDistance
        My.Settings.split_dist_2 = pnl_2.SplitterDistance
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Rebuilds all usage data. For each server it clears the license periods and counters, sets
    ''' lastloggedline to -1 and clears the timestamps, then has lf_changed read the whole log with
    ''' a Nothing sender so that dates are attached. The watch list is cleared once at the start,
    ''' while lst_log keeps its lines.
    ''' </summary>
    Private Sub btn_reread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_reread.Click
        lsv_watch.Items.Clear()
        For Each srv As licserver In startup.main_win.licservers
            Dim file As String = srv.logfile
            Dim path As String = IO.Path.GetDirectoryName(file)
            Dim name As String = IO.Path.GetFileName(file)

            ' Built from the server's own log path, so lf_changed finds a server by this FullPath.
            Dim arg As IO.FileSystemEventArgs = New IO.FileSystemEventArgs(IO.WatcherChangeTypes.Created, path, name)
            For Each lic As licserver.license In srv.getlicenses
                lic.removeperiods()
                lic.ischeckedout = 0
                lic.max_check_out = 0
            Next
            srv.lastloggedline = -1
            srv.timestamps.Clear()
            ' BeginUpdate holds redrawing of both lists until the whole log is evaluated.
            lsv_watch.BeginUpdate()
            lst_log.BeginUpdate()
            rereading = True
            lf_changed(Nothing, arg)
            rereading = False
            lsv_watch.EndUpdate()
            lst_log.EndUpdate()
        Next

    End Sub

    ''' <summary>
    ''' Lists every usage period of the server chosen in men_cmb_srv, one row per period with start,
    ''' end and duration; the server name appears only on the first row and each license name only
    ''' on that license's first row.
    ''' </summary>
    Private Sub men_btn_det_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles men_btn_det.Click
        lsv_log.Items.Clear()
        lsv_log.Visible = True
        lsv_lic.Visible = False
        ' Restores the widths saved in Load, undoing the zero widths set by the summary and total
        ' views.
        For i = 0 To lsv_log.Columns.Count - 1
            lsv_log.Columns(i).Width = lsv_log_colwidth(i)
        Next

        Dim lastserver As licserver = Nothing
        For Each srv As licserver In licservers
            ' Servers are matched by service name, so of two servers with the same name the first
            ' in licservers order is shown; the summary, total and license views match the same
            ' way.
            If srv.service = men_cmb_srv.SelectedItem.ToString Then
                lastserver = srv
                Exit For
            End If
        Next
        If lastserver Is Nothing Then Exit Sub
        Dim serv As String = lastserver.service

        For Each lic As licserver.license In lastserver.getlicenses
            Dim name As String = lic.name

            For Each per As licserver.license.period In lic.getperiods
                Dim dat As licserver.license.period.period_data = per.getdata
                Dim p_time As String = dat.time.ToString
                Dim p_end As String = dat.p_end.ToString
                ' TimeSpan.ToString writes 24 hours or more with days, e.g. "1.02:05:07", so such
                ' durations show total hours instead, e.g. "26:05:07". p_time holds this duration
                ' text for the Duration column.
                If dat.time.TotalHours >= 24 Then
                    Dim hrs As String = Truncate(dat.time.TotalHours).ToString.PadLeft(2, "0")
                    Dim min As String = dat.time.Minutes.ToString.PadLeft(2, "0")
                    Dim sec As String = dat.time.Seconds.ToString.PadLeft(2, "0")
                    p_time = hrs & ":" & min & ":" & sec
                End If
                ' An end equal to the Date default marks a period still open, shown as in use; its
                ' duration text is shown as it is.
                If dat.p_end = Nothing Then p_end = "in use"
                Dim words() As String = {serv, name, dat.user, dat.host, dat.p_start.ToString, p_end, p_time, dat.notice}
                serv = ""
                name = ""
                Dim itm As Windows.Forms.ListViewItem = New ListViewItem(words)
                lsv_log.Items.Add(itm)
            Next
        Next
        If scrollstate(lsv_log) Then
            scrolldown_lsv(lsv_log)
        End If
    End Sub

    ''' <summary>
    ''' Shows the rows lic.evaluate returns for each license of the chosen server, with user, host,
    ''' duration and notice; the start, end and notice columns are hidden by zero width.
    ''' </summary>
    Private Sub men_btn_sum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles men_btn_sum.Click
        lsv_log.Items.Clear()
        lsv_log.Visible = True
        lsv_lic.Visible = False
        ' Columns 2 and 3 come back in case the total view zeroed them; columns 0, 1 and 6 are
        ' never zeroed.
        lsv_log.Columns(2).Width = lsv_log_colwidth(2)
        lsv_log.Columns(3).Width = lsv_log_colwidth(3)
        lsv_log.Columns(4).Width = 0
        lsv_log.Columns(5).Width = 0
        lsv_log.Columns(7).Width = 0

        Dim lastserver As licserver = Nothing
        For Each srv As licserver In licservers
            If srv.service = men_cmb_srv.SelectedItem.ToString Then
                lastserver = srv
                Exit For
            End If
        Next
        If lastserver Is Nothing Then Exit Sub
        Dim serv As String = lastserver.service

        For Each lic As licserver.license In lastserver.getlicenses
            Dim name As String = lic.name
            Dim dat() As licserver.license.period.period_data = lic.evaluate

            For i = 0 To dat.Length - 1
                Dim p_time As String
                ' Same 24-hour formatting as the details view; shorter durations use
                ' TimeSpan.ToString, e.g. 02:05:07.
                If dat(i).time.TotalHours >= 24 Then
                    Dim hrs As String = Truncate(dat(i).time.TotalHours).ToString.PadLeft(2, "0")
                    Dim min As String = dat(i).time.Minutes.ToString.PadLeft(2, "0")
                    Dim sec As String = dat(i).time.Seconds.ToString.PadLeft(2, "0")
                    p_time = hrs & ":" & min & ":" & sec
                Else
                    p_time = dat(i).time.ToString
                End If
                Dim words() As String = {serv, name, dat(i).user, dat(i).host, "", "", p_time, dat(i).notice}
                serv = ""
                name = ""
                Dim itm As Windows.Forms.ListViewItem = New ListViewItem(words)
                lsv_log.Items.Add(itm)
            Next
        Next
        If scrollstate(lsv_log) Then
            scrolldown_lsv(lsv_log)
        End If
    End Sub

    ''' <summary>
    ''' One row per license of the chosen server, holding the sum of all durations lic.evaluate
    ''' returns; a license whose sum is not positive gets no row. Rows have seven fields, and only
    ''' the server name is blanked after the first row, since each license has one row.
    ''' </summary>
    Private Sub men_btn_total_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles men_btn_total.Click
        lsv_log.Items.Clear()
        lsv_log.Visible = True
        lsv_lic.Visible = False
        lsv_log.Columns(2).Width = 0
        lsv_log.Columns(3).Width = 0
        lsv_log.Columns(4).Width = 0
        lsv_log.Columns(5).Width = 0
        lsv_log.Columns(7).Width = 0

        Dim lastserver As licserver = Nothing
        For Each srv As licserver In licservers
            If srv.service = men_cmb_srv.SelectedItem.ToString Then
                lastserver = srv
                Exit For
            End If
        Next
        If lastserver Is Nothing Then Exit Sub
        Dim serv As String = lastserver.service

        For Each lic As licserver.license In lastserver.getlicenses
            Dim name As String = lic.name
            Dim dat() As licserver.license.period.period_data = lic.evaluate
            ' Starts at zero; e.g. 20 h and 5 h 30 min sum to 25.5 total hours, shown below as
            ' 25:30:00.
            Dim sum As TimeSpan = New TimeSpan

            For i = 0 To dat.Length - 1
                sum = sum.Add(dat(i).time)
            Next

            If sum.TotalHours > 0 Then
                Dim p_time As String
                If sum.TotalHours >= 24 Then
                    Dim hrs As String = Truncate(sum.TotalHours).ToString.PadLeft(2, "0")
                    Dim min As String = sum.Minutes.ToString.PadLeft(2, "0")
                    Dim sec As String = sum.Seconds.ToString.PadLeft(2, "0")
                    p_time = hrs & ":" & min & ":" & sec
                Else
                    p_time = sum.ToString
                End If
                Dim words() As String = {serv, name, "", "", "", "", p_time}
                serv = ""
                Dim itm As Windows.Forms.ListViewItem = New ListViewItem(words)
                lsv_log.Items.Add(itm)
            End If
        Next
        If scrollstate(lsv_log) Then
            scrolldown_lsv(lsv_log)
        End If
    End Sub

    ''' <summary>
    ''' Shows lsv_lic in place of lsv_log, clears it and calls listlicenses on the chosen server.
    ''' The sender check makes only a click on the menu item act.
    ''' </summary>
    Private Sub men_btn_list_lic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles men_btn_list_lic.Click
        If sender.GetType.Equals(GetType(ToolStripMenuItem)) Then
            Dim lastserver As licserver = Nothing
            For Each srv As licserver In licservers
                If srv.service = men_cmb_srv.SelectedItem.ToString Then
                    lastserver = srv
                    Exit For
                End If
            Next
            If lastserver Is Nothing Then Exit Sub
            lsv_log.Visible = False
            lsv_lic.Visible = True
            lsv_lic.Items.Clear()
            lastserver.listlicenses()
            If scrollstate(lsv_lic) Then
                scrolldown_lsv(lsv_lic)
            End If
        End If
    End Sub

    Private Sub btn_reset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_reset.Click
        ' Restart closes this instance and starts the program anew, so no parsed state carries
        ' over.
        Application.Restart()
    End Sub

    ''' <summary>
    ''' CSV layout men_btn_save writes, chosen from the list's name and the content of its first
    ''' row.
    ''' </summary>
    Public Enum csv_type
        summary = 0
        total = 1
        details = 2
        watch = 3
        licenses = 4
    End Enum

    ''' <summary>
    ''' Saves the list the context menu was opened on: a ListBox as plain lines, a ListView as
    ''' comma-separated rows after a heading line and an empty line. Cell texts are written as shown
    ''' in the list.
    ''' </summary>
    Private Sub men_btn_save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles men_btn_save.Click
        If sender.GetType.Equals(GetType(ToolStripMenuItem)) Then
            Dim lb As ListBox = Nothing
            Dim lv As ListView = Nothing
            Dim csv As csv_type
            If men_context.SourceControl.GetType.Equals(GetType(ListBox)) Then
                lb = CType(men_context.SourceControl, ListBox)
                If lb.Items.Count = 0 Then
                    write2lstlog("No content to save")
                    If scrollstate(lst_log) Then
                        scrolldown_lst(lst_log)
                    End If
                    Exit Sub
                End If
                dlg_save.FileName = "evaluation_log.txt"
                dlg_save.FilterIndex = 1
                dlg_save.DefaultExt = "txt"
            ElseIf men_context.SourceControl.GetType.Equals(GetType(ListView)) Then
                ' The first row's text, the server name in the evaluation views, is the base of
                ' the proposed file name.
                lv = CType(men_context.SourceControl, ListView)
                Dim file As String
                If lv.Items.Count > 0 Then
                    file = lv.Items(0).Text
                Else
                    write2lstlog("No content to save")
                    If scrollstate(lst_log) Then
                        scrolldown_lst(lst_log)
                    End If
                    Exit Sub
                End If
                ' A ListView whose name has none of these endings keeps the first row's text as
                ' file name and the summary layout, the enum's default value.
                If lv.Name.EndsWith("_watch") Then
                    file = "watch.csv"
                    csv = csv_type.watch
                ElseIf lv.Name.EndsWith("_log") Then
                    ' The layout is read from the first row: an empty start column (4) with a user
                    ' (2) means summary, empty start and empty user mean total, anything else
                    ' means details. E.g. a total row of service, license, four empty fields and
                    ' 25:30:00 gives total.
                    If lv.Items(0).SubItems.Item(4).Text.Length = 0 Then
                        If lv.Items(0).SubItems.Item(2).Text.Length = 0 Then
                            file = file & "_evaluation_total.csv"
                            csv = csv_type.total
                        Else
                            file = file & "_evaluation_summary.csv"
                            csv = csv_type.summary
                        End If
                    Else
                        file = file & "_evaluation_details.csv"
                        csv = csv_type.details
                    End If
                ElseIf lv.Name.EndsWith("_lic") Then
                    file = file & "_licenses.csv"
                    csv = csv_type.licenses
                End If
                dlg_save.FileName = file
                dlg_save.FilterIndex = 2
                dlg_save.DefaultExt = "csv"
            End If
            Dim result As DialogResult = dlg_save.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
                Try
                    Dim fs As FileStream = New FileStream(dlg_save.FileName, FileMode.Create, FileAccess.Write)
                    Dim sw As StreamWriter = New StreamWriter(fs)
                    If Not lb Is Nothing Then
                        For Each itm As String In lb.Items
                            sw.WriteLine(itm)
                        Next
                    End If
                    If Not lv Is Nothing Then
                        ' The builders start at 1024 characters and may grow to 8196; a longer
                        ' heading or row makes Append throw, which the general Catch reports.
                        Dim heading As Text.StringBuilder = New Text.StringBuilder(1024, 8196)
                        If csv = csv_type.summary Then
                            ' Summary and total headings leave out the hidden columns and stop
                            ' before the last column.
                            For i = 0 To lv.Columns.Count - 2
                                If Not (i = 4 Or i = 5) Then
                                    heading.Append(lv.Columns(i).Text & ",")
                                End If
                            Next
                        ElseIf csv = csv_type.total Then
                            For i = 0 To lv.Columns.Count - 2
                                If Not (i = 2 Or i = 3 Or i = 4 Or i = 5) Then
                                    heading.Append(lv.Columns(i).Text & ",")
                                End If
                            Next
                        ElseIf csv = csv_type.details Then
                            For Each col As ColumnHeader In lv.Columns
                                heading.Append(col.Text & ",")
                            Next
                        ElseIf csv = csv_type.watch Then
                            For Each col As ColumnHeader In lv.Columns
                                heading.Append(col.Text & ",")
                            Next
                        ElseIf csv = csv_type.licenses Then
                            For Each col As ColumnHeader In lv.Columns
                                heading.Append(col.Text & ",")
                            Next
                        End If
                        ' The heading keeps its trailing comma and is followed by an empty line.
                        sw.WriteLine(heading)
                        sw.WriteLine()
                        For Each lvitm As ListViewItem In lv.Items
                            Dim row As Text.StringBuilder = New Text.StringBuilder(1024, 8196)
                            If csv = csv_type.summary Then
                                For i = 0 To lvitm.SubItems.Count - 1
                                    If Not (i = 4 Or i = 5) Then
                                        row.Append(lvitm.SubItems.Item(i).Text & ",")
                                    End If
                                Next
                            ElseIf csv = csv_type.total Then
                                For i = 0 To lvitm.SubItems.Count - 1
                                    If Not (i = 2 Or i = 3 Or i = 4 Or i = 5) Then
                                        row.Append(lvitm.SubItems.Item(i).Text & ",")
                                    End If
                                Next
                            ElseIf csv = csv_type.details Then
                                For Each sitm As ListViewItem.ListViewSubItem In lvitm.SubItems
                                    row.Append(sitm.Text & ",")
                                Next
                            ElseIf csv = csv_type.watch Then
                                For Each sitm As ListViewItem.ListViewSubItem In lvitm.SubItems
                                    row.Append(sitm.Text & ",")
                                Next
                            ElseIf csv = csv_type.licenses Then
                                For Each sitm As ListViewItem.ListViewSubItem In lvitm.SubItems
                                    row.Append(sitm.Text & ",")
                                Next
                            End If
                            ' Drops the trailing comma of each row.
                            If row.Length > 0 Then
                                row.Remove(row.Length - 1, 1)
                            End If
                            sw.WriteLine(row)
                        Next
                    End If
                    sw.Close()
                    fs.Close()

                Catch exio As IO.IOException
                    write2lstlog(exio.Message)
                    MessageBox.Show(exio.Message, "Error creating File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch exc As Exception
                    write2lstlog(exc.Message)
                    MessageBox.Show(exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one item to lst_log from any thread.
    ''' </summary>
    Public Sub write2lstlog(ByVal item As Object)
        If lst_log.InvokeRequired Then
            ' Calls from another thread are marshalled to the UI thread. Invoke waits until
            ' the item is added.
            Dim d As SetListBoxCallback = New SetListBoxCallback(AddressOf add_safe_item2lst)
            Me.Invoke(d, New Object() {item})
        Else
            lst_log.Items.Add(item)
        End If
    End Sub

    Private Sub add_safe_item2lst(ByVal new_item As Object)
        lst_log.Items.Add(new_item)
    End Sub

    ''' <summary>
    ''' Adds one row to the watch list with eight columns: date, time of day, service, item,
    ''' keyword, user, host and notice. It uses the same Invoke marshalling as write2lstlog.
    ''' </summary>
    Private Sub write2watch(ByVal e_date As Date, ByVal e_service As String, ByVal e_item As String, ByVal e_keywrd As String, ByVal e_user As String, ByVal e_host As String, ByVal e_notice As String)
        Dim words(7) As String
        words(0) = e_date.Date.ToShortDateString
        words(1) = e_date.TimeOfDay.ToString
        words(2) = e_service
        words(3) = e_item
        words(4) = e_keywrd
        words(5) = e_user
        words(6) = e_host
        words(7) = e_notice
        Dim itm As Windows.Forms.ListViewItem = New ListViewItem(words)
        If Me.lsv_watch.InvokeRequired Then
            Dim x As SetListViewCallback = New SetListViewCallback(AddressOf add_safe_item2lsv)
            Me.Invoke(x, New Object() {itm})
        Else
            lsv_watch.Items.Add(itm)
        End If
    End Sub

    Private Sub rm_safe_itemfromlsv(ByVal item As ListViewItem)
        lsv_watch.Items.RemoveAt(0)
    End Sub

    Private Sub add_safe_item2lsv(ByVal new_item As ListViewItem)
        lsv_watch.Items.Add(new_item)
    End Sub

    Public Delegate Sub SetListBoxCallback(ByVal item As Object)
    Public Delegate Sub SetListViewCallback(ByVal item As ListViewItem)

    Public Delegate Sub lsv_scroll(ByVal lsv As ListView)
    ''' <summary>
    ''' Each scroll helper marshals to the UI thread when needed, then shows the last row (down) or
    ''' the first row (up).
    ''' </summary>
    Private Sub scrolldown_lsv(ByVal lsv As ListView)
        If lsv.InvokeRequired Then
            Dim d As lsv_scroll = New lsv_scroll(AddressOf safe_scrolldown_lsv)
            Me.Invoke(d, New Object() {lsv})
        Else
            safe_scrolldown_lsv(lsv)
        End If
    End Sub

    Private Sub scrollup_lsv(ByVal lsv As ListView)
        If lsv.InvokeRequired Then
            Dim d As lsv_scroll = New lsv_scroll(AddressOf safe_scrollup_lsv)
            Me.Invoke(d, New Object() {lsv})
        Else
            safe_scrollup_lsv(lsv)
        End If
    End Sub

    Private Sub safe_scrolldown_lsv(ByVal lsv As ListView)
        Dim itms As Integer = lsv.Items.Count
        ' Does nothing on an empty list.
        If itms > 0 Then lsv.Items(itms - 1).EnsureVisible()
    End Sub

    Private Sub safe_scrollup_lsv(ByVal lsv As ListView)
        Dim itms As Integer = lsv.Items.Count
        If itms > 0 Then lsv.Items(0).EnsureVisible()
    End Sub

    Public Delegate Sub lst_scroll(ByVal lst As ListBox)
    Private Sub scrolldown_lst(ByVal lst As ListBox)
        If lst.InvokeRequired Then
            Dim d As lst_scroll = New lst_scroll(AddressOf safe_scrolldown_lst)
            Me.Invoke(d, New Object() {lst})
        Else
            safe_scrolldown_lst(lst)
        End If
    End Sub

    Private Sub scrollup_lst(ByVal lst As ListBox)
        If lst.InvokeRequired Then
            Dim d As lst_scroll = New lst_scroll(AddressOf safe_scrollup_lst)
            Me.Invoke(d, New Object() {lst})
        Else
            safe_scrollup_lst(lst)
        End If
    End Sub

    Private Sub safe_scrolldown_lst(ByVal lst As ListBox)
        ' Setting TopIndex to the last item scrolls the ListBox as far down as it goes.
        lst.TopIndex = lst.Items.Count - 1
    End Sub

    Private Sub safe_scrollup_lst(ByVal lst As ListBox)
        lst.TopIndex = 0
    End Sub

    ''' <summary>
    ''' Keeps the main window above other windows while the box is checked.
    ''' </summary>
    Private Sub chk_top_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_top.CheckedChanged
        If chk_top.Checked Then
            startup.main_win.TopMost = True
        Else
            startup.main_win.TopMost = False
        End If
    End Sub

    ''' <summary>
    ''' Redraws the list whenever the mouse rests on a row; the two handlers below do the same for
    ''' their lists.
    ''' </summary>
    Private Sub lsv_log_ItemMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemMouseHoverEventArgs) Handles lsv_log.ItemMouseHover
        lsv_log.Refresh()
    End Sub
    Private Sub lsv_watch_ItemMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemMouseHoverEventArgs) Handles lsv_watch.ItemMouseHover
        lsv_watch.Refresh()
    End Sub

    Private Sub lsv_lic_ItemMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemMouseHoverEventArgs) Handles lsv_lic.ItemMouseHover
        lsv_lic.Refresh()
    End Sub

    Private Sub btn_exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_exit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears only the list the context menu was opened on; parsed license data stays.
    ''' </summary>
    Private Sub men_btn_clear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles men_btn_clear.Click
        If sender.GetType.Equals(GetType(ToolStripMenuItem)) Then
            If men_context.SourceControl.GetType.Equals(GetType(ListBox)) Then
                Dim lb As ListBox = CType(men_context.SourceControl, ListBox)
                lb.Items.Clear()
            ElseIf men_context.SourceControl.GetType.Equals(GetType(ListView)) Then
                Dim lv As ListView = CType(men_context.SourceControl, ListView)
                lv.Items.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles auto-scroll for the list the menu was opened on, jumping to the end when turning it
    ''' on and to the top when turning it off.
    ''' </summary>
    Private Sub men_btn_scroll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles men_btn_scroll.Click
        If sender.GetType.Equals(GetType(ToolStripMenuItem)) Then
            If men_context.SourceControl.GetType.Equals(GetType(ListBox)) Then
                Dim lb As ListBox = CType(men_context.SourceControl, ListBox)
                Dim state As Boolean = scrollstate(lb)
                If state = True Then
                    scrollstate(lb) = False
                    scrollup_lst(lb)
                Else
                    scrollstate(lb) = True
                    scrolldown_lst(lb)
                End If
            ElseIf men_context.SourceControl.GetType.Equals(GetType(ListView)) Then
                Dim lv As ListView = CType(men_context.SourceControl, ListView)
                Dim state As Boolean = scrollstate(lv)
                If state = True Then
                    scrollstate(lv) = False
                    scrollup_lsv(lv)
                Else
                    scrollstate(lv) = True
                    scrolldown_lsv(lv)
                End If
                ' lsv_log and lsv_lic take turns in the same place, as the views swap their
                ' Visible flags, so they share one flag: the other one gets the new value.
                If lv.Equals(lsv_log) Then
                    scrollstate.Item(lsv_lic) = scrollstate.Item(lsv_log)
                ElseIf lv.Equals(lsv_lic) Then
                    scrollstate.Item(lsv_log) = scrollstate.Item(lsv_lic)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the scroll item's text and colour from the current flag and shows the evaluation item
    ''' only for lsv_log and lsv_lic; the menu is 20 pixels taller while that item is visible.
    ''' </summary>
    Private Sub men_context_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles men_context.Opening
        Dim menu_height As Integer = 84
        Dim menu_height_eva As Integer = menu_height + 20
        If sender.GetType.Equals(GetType(ContextMenuStrip)) Then
            Dim cms As ContextMenuStrip = CType(sender, ContextMenuStrip)
            Dim itm As ToolStripItem = cms.Items.Item("men_btn_scroll")
            If men_context.SourceControl.GetType.Equals(GetType(ListBox)) Then
                Dim lb As ListBox = CType(men_context.SourceControl, ListBox)
                Dim state As Boolean = scrollstate(lb)
                ' With auto-scroll on, the item offers to scroll up, which turns auto-scroll off,
                ' and is highlighted with autocolor.
                If state Then
                    itm.BackColor = autocolor
                    itm.Text = "Scroll up"
                Else
                    itm.BackColor = Drawing.Color.Empty
                    itm.Text = "Scroll down"
                End If
                men_btn_eva.Visible = False
                men_context.Height = menu_height
            ElseIf men_context.SourceControl.GetType.Equals(GetType(ListView)) Then
                Dim lv As ListView = CType(men_context.SourceControl, ListView)
                Dim state As Boolean = scrollstate(lv)
                If state Then
                    itm.BackColor = autocolor
                    itm.Text = "Scroll up"
                Else
                    itm.BackColor = Drawing.Color.Empty
                    itm.Text = "Scroll down"
                End If
                If lv.Equals(lsv_watch) Then
                    men_btn_eva.Visible = False
                    men_context.Height = menu_height
                ElseIf lv.Equals(lsv_log) Or lv.Equals(lsv_lic) Then
                    men_btn_eva.Visible = True
                    men_context.Height = menu_height_eva
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears all four lists; the parsed license data stays, so the views can be filled again.
    ''' </summary>
    Private Sub men_btn_clear_all_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles men_btn_clear_all.Click
        lsv_watch.Items.Clear()
        lsv_log.Items.Clear()
        lst_log.Items.Clear()
        lsv_lic.Items.Clear()
    End Sub

    Private Sub btn_about_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_about.Click
        Dim about As frm_about = New frm_about
        about.ShowDialog()
    End Sub

    ''' <summary>
    ''' Has each server list its licenses, with a divider line after each server.
    ''' </summary>
    Private Sub btn_lst_lics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        For Each srv As licserver In licservers
            srv.listlicenses()
            write2lstlog(lstsprt)
        Next
        If scrollstate(lst_log) Then
            scrolldown_lst(lst_log)
        End If
    End Sub

    ''' <summary>
    ''' Fills lsv_log with every period of every server, a blank row after each server, then a
    ''' Summary row and the lic.evaluate rows of all servers. Durations here use plain
    ''' TimeSpan.ToString, so 24 hours or more show with days, e.g. 1.02:05:07.
    ''' </summary>
    Private Sub btn_eval_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        lsv_log.Items.Clear()
        For Each srv As licserver In licservers
            Dim serv As String = srv.service
            For Each lic As licserver.license In srv.getlicenses
                Dim name As String = lic.name
                For Each per As licserver.license.period In lic.getperiods
                    Dim dat As licserver.license.period.period_data = per.getdata
                    Dim words() As String = {serv, name, dat.user, dat.host, dat.p_start.ToString, dat.p_end.ToString, _
                                             dat.time.ToString, dat.notice}
                    serv = ""
                    name = ""
                    Dim itm As Windows.Forms.ListViewItem = New ListViewItem(words)
                    lsv_log.Items.Add(itm)
                Next
            Next
            lsv_log.Items.Add("")
        Next
        If lsv_log.Items.Count > 0 Then
            ' Added only if a row exists above, and the blank row after each server counts as one.
            lsv_log.Items.Add("Summary")
        End If
        For Each srv As licserver In licservers
            Dim serv As String = srv.service
            For Each lic As licserver.license In srv.getlicenses
                Dim name As String = lic.name
                Dim dat() As licserver.license.period.period_data = lic.evaluate
                For i = 0 To dat.Length - 1
                    Dim words() As String = {serv, name, dat(i).user, dat(i).host, "", "", _
                                             dat(i).time.ToString, dat(i).notice}
                    serv = ""
                    name = ""
                    Dim itm As Windows.Forms.ListViewItem = New ListViewItem(words)
                    lsv_log.Items.Add(itm)
                Next
            Next
        Next
        If scrollstate(lsv_log) Then
            scrolldown_lsv(lsv_log)
        End If
    End Sub
    ''' <summary>
    ''' Opens the watch-menu dialog modally at the mouse position, with nlines_in_watch as its
    ''' starting value.
    ''' </summary>
    Private Sub men_watch_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim watch_menu As watch_context_menu = New watch_context_menu
        watch_menu.Location = System.Windows.Forms.Control.MousePosition
        watch_menu.num_lines.Value = nlines_in_watch
        watch_menu.ShowDialog()
    End Sub
End Class
