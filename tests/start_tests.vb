''' <summary>
''' Tests the start-up path: reading the FLEXlm keys from Mono's registry, loading the license file,
''' and the About dialog. The first test runs startup.Main itself and answers each window it opens
''' with chained fixture answers; the other tests start the window through the fixture.
''' </summary>
Public Class start_tests
    <Fact>
    Public Sub start_reads_the_registry_and_goes_on_past_a_missing_key()
        Dim files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026")
        Dim store As String = new_folder()
        ' Points Mono's registry at an empty folder of this test, so only the keys written here
        ' exist.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", store)
        ' Only the ugslmd server is registered; the uglmd key is left missing on purpose.
        Dim keys() As String = {"SOFTWARE", "FLEXlm License Manager", "UGS License Server (ugslmd)"}
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(String.Join("\", keys))
            key.SetValue("License", files(0))
            key.SetValue("LMGRD_LOG_FILE", files(1))
        End Using
        ' Mono opens a key by its lower-case folder but lists the folders as they are named.
        Dim folder As String = Path.Combine(store, "LocalMachine")
        For Each k As String In keys
            ' Beside each lower-case folder that CreateSubKey wrote, a folder in the key's own
            ' case is made, so the subkey names are listed in that case.
            Directory.CreateDirectory(Path.Combine(folder, k))
            folder = Path.Combine(folder, k.ToLower)
        Next

        Dim message As String = Nothing
        Dim title As String = Nothing
        ' Each answer registers the next only once its own window has been handled, in the order
        ' Main shows them: the missing-key message box, the Files to watch dialog, then the main
        ' window, whose closing ends Application.Run so that Main returns.
        answer("MessageBoxForm", Sub(box)
                                     ' The box's text is read by reflection from a private field
                                     ' of Mono's MessageBoxForm.
                                     message = box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                                     box.Close()
                                     answer("frm_logs", Sub(f)
                                                            CType(f, frm_logs).btn_ok.PerformClick()
                                                            answer("frm_main", Sub(w)
                                                                                   title = w.Text
                                                                                   w.Close()
                                                                               End Sub)
                                                        End Sub)
                                 End Sub)
        startup.Main()

        ' The key path in the message is in lower case, as Mono opens it.
        Assert.Equal("Unigraphics License Server (uglmd) not found in HKEY_LOCAL_MACHINE\software\flexlm license manager", message)
        Assert.StartsWith("Evaluate NX License Logs, started at ", title)
        ' main_win stays set after its window has closed, so its log list can still be read.
        Assert.Contains("using licensefile " & files(0), texts(main_win.lst_log))
    End Sub

    <Fact>
    Public Sub load_makes_each_license_of_the_file_a_license_of_its_server()
        Dim files() As String = write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026")
        ' A second package, whose components are added once, after the first package's; a line of
        ' spaces, and entries on a single line, the last one ending the file.
        File.AppendAllText(files(0), "   " & vbLf & "FEATURE single ugslmd 31.0 permanent 1" & vbLf &
                           "PACKAGE NX13200N ugslmd 31.0 ABCDEF COMPONENTS=""cam_base \" & vbLf & "  cam_expert"" OPTIONS=SUITE" & vbLf &
                           "FEATURE last ugslmd 31.0 permanent 1" & vbLf)
        ' The license file is read as the window starts, before any reread.
        Dim w As frm_main = start(files)
        Assert.Equal("using licensefile " & files(0), w.lst_log.Items(0))
        Assert.Equal("ugslmd", w.men_cmb_srv.SelectedItem)

        w.men_btn_list_lic.PerformClick()
        ' Licenses come in file order, each package followed by its components; the line of spaces
        ' adds nothing, and the last entry is read although it ends the file.
        Assert.Equal({"NX13100N", "gateway", "drafting", "solid", "viewer", "single", "NX13200N", "cam_base", "cam_expert", "last"}, w.lsv_lic.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
        w.Close()
    End Sub

    <Fact>
    Public Sub about_shows_name_and_version()
        Dim w As frm_main = start(write_files(" 8:00:00 (lmgrd) TIMESTAMP 12/1/2026"))
        Dim shown As String = Nothing
        answer("frm_about", Sub(f)
                                Dim about As frm_about = CType(f, frm_about)
                                shown = about.lbl_name.Text & " " & about.lbl_version.Text
                                about.btn_ok.PerformClick()
                            End Sub)
        w.btn_about.PerformClick()
        ' Name and version come from the assembly information of the test build.
        Assert.Equal("Evaluate NX License Logs Version 1.0.0.0", shown)
        w.Close()
    End Sub
End Class
