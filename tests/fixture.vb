<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Writes the files a test needs, starts the main window as startup.Main does and answers the
''' dialogs that the program opens.
''' </summary>
Public Module fixture
    Public Const license_text As String =
        "# license file of the tests" & vbLf &
        "SERVER testhost 0123456789ab 27000" & vbLf &
        "VENDOR ugslmd" & vbLf &
        "PACKAGE NX13100N ugslmd 31.0 ABCDEF COMPONENTS=""gateway \" & vbLf &
        "  drafting"" OPTIONS=SUITE" & vbLf &
        "INCREMENT NX13100N ugslmd 31.0 permanent 2 SUPERSEDE \" & vbLf &
        "  SN=1" & vbLf &
        "INCREMENT solid ugslmd 31.0 permanent 2 \" & vbLf &
        "  SN=2" & vbLf &
        "FEATURE viewer ugslmd 31.0 permanent uncounted \" & vbLf &
        "  SN=3" & vbLf

    Private ReadOnly timers As New List(Of Timer)

    Sub New()
        ' The window's settings are saved in a folder of the test run.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", new_folder())
    End Sub

    Function new_folder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Writes the license file and a log of the given lines, each ending in CR LF as lmgrd writes
    ''' them, and returns both paths.
    ''' </summary>
    Function write_files(ByVal ParamArray log_lines() As String) As String()
        ' Each test begins here: dialogs that an earlier test waited for and never saw are no
        ' longer answered.
        For Each t As Timer In timers
            t.Stop()
        Next
        timers.Clear()
        Dim folder As String = new_folder()
        Dim files() As String = {Path.Combine(folder, "test.lic"), Path.Combine(folder, "ugslmd.log")}
        File.WriteAllText(files(0), license_text)
        File.WriteAllText(files(1), String.Join("", log_lines.Select(Function(l) l & vbCrLf)))
        Return files
    End Function

    ''' <summary>
    ''' Shows the main window on the files as read_reg hands them on, with OK or choose answering
    ''' the Files to watch dialog.
    ''' </summary>
    Function start(ByVal files() As String, Optional ByVal choose As Action(Of Form) = Nothing) As frm_main
        Dim logfiles As New Stack(Of String)
        Dim licfiles As New Stack(Of String)
        logfiles.Push(files(1))
        licfiles.Push(files(0))
        answer("frm_logs", If(choose, Sub(f) CType(f, frm_logs).btn_ok.PerformClick()))
        main_win = New frm_main(logfiles, licfiles)
        main_win.Show()
        Return main_win
    End Function

    ''' <summary>
    ''' Calls act on the form of the given type as soon as it is shown, also from within a modal
    ''' dialog's loop on this thread.
    ''' </summary>
    Sub answer(ByVal form_type As String, ByVal act As Action(Of Form))
        Dim t As New Timer With {.Interval = 20}
        timers.Add(t)
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.GetType.Name = form_type AndAlso f.Visible Then
                                       t.Stop()
                                       act(f)
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Opens the context menu on list as a right click does: the menu learns its source control
    ''' first.
    ''' </summary>
    Sub open_menu(ByVal w As frm_main, ByVal list As Control)
        w.men_context.GetType.GetMethod("SetSourceControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w.men_context, {list})
        w.men_context.Show(list, Drawing.Point.Empty)
    End Sub

    ''' <summary>
    ''' Answers the next file dialog with path; the name it offered is added to offered.
    ''' </summary>
    Sub answer_file(ByVal path As String, ByVal offered As List(Of String))
        answer("DialogForm", Sub(f)
                                 Dim name As ComboBox = f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                 offered.Add(name.Text)
                                 name.Text = path
                                 CType(f.AcceptButton, Button).PerformClick()
                             End Sub)
    End Sub

    ''' <summary>
    ''' Lets the window handle its messages until done is true or the time is up.
    ''' </summary>
    Sub wait_for(ByVal done As Func(Of Boolean), Optional ByVal milliseconds As Integer = 5000)
        Dim clock As Stopwatch = Stopwatch.StartNew
        While Not done() AndAlso clock.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Function texts(ByVal list As ListBox) As String()
        Return list.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray
    End Function

    Function rows(ByVal list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray
    End Function
End Module
