' A stand-in for the FLEXlm License Manager (lmgrd and its vendor daemon), which can't run here.
' It does their part for the program and nothing more: it registers the vendor daemon in Mono's
' registry as FLEXlm's installer does on Windows, starts the debug log as lmgrd does, and appends
' the vendor daemon's OUT and IN lines for the requests it reads on standard input.
'
' Use: flexlm_standin.exe <license file> <log file> [ugslmd|uglmd]
' Requests, one a line: OUT feature user@host   or   IN feature user@host
Imports System.IO
Imports Microsoft.Win32

Module flexlm_standin
    <Runtime.InteropServices.DllImport("libc", SetLastError:=True)>
    Private Function symlink(ByVal target As String, ByVal linkpath As String) As Integer
    End Function

    Private logfile As String
    Private daemon As String
    Private lastdate As Date

    Function Main(ByVal args() As String) As Integer
        Dim store As String = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")
        If args.Length < 2 OrElse String.IsNullOrEmpty(store) Then
            Console.Error.WriteLine("Use: MONO_REGISTRY_PATH=<folder> flexlm_standin.exe <license file> <log file> [ugslmd|uglmd]")
            Return 2
        End If
        Dim licfile As String = Path.GetFullPath(args(0))
        logfile = Path.GetFullPath(args(1))
        daemon = If(args.Length > 2, args(2), "ugslmd")
        Dim server As String = If(daemon = "uglmd", "Unigraphics License Server (uglmd)", "UGS License Server (ugslmd)")

        ' lmgrd starts a new log with a TIMESTAMP line.
        lastdate = Date.Now.Date
        File.WriteAllText(logfile, timestamp(Date.Now))

        ' Mono keeps a key as a lower-case folder; a link named as the key lets the program find it
        ' among the subkey names, as on Windows.
        Dim keys() As String = {"SOFTWARE", "FLEXlm License Manager", server}
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(String.Join("\", keys))
            key.SetValue("License", licfile)
            key.SetValue("LMGRD_LOG_FILE", logfile)
        End Using
        Dim folder As String = Path.Combine(store, "LocalMachine")
        For Each k As String In keys
            If Not Directory.Exists(Path.Combine(folder, k)) Then
                symlink(k.ToLower, Path.Combine(folder, k))
            End If
            folder = Path.Combine(folder, k.ToLower)
        Next
        Console.WriteLine("{0} registered: License {1}, LMGRD_LOG_FILE {2}", server, licfile, logfile)
        Console.WriteLine("Requests, one a line: OUT feature user@host or IN feature user@host")

        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            Dim words() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 3 AndAlso (words(0) = "OUT" OrElse words(0) = "IN") Then
                append(String.Format("{0} ({1}) {2}: ""{3}"" {4}", clock(Date.Now).PadLeft(8), daemon, words(0), words(1), words(2)))
            ElseIf words.Length > 0 Then
                Console.Error.WriteLine("Not a request: " & line)
            End If
        Loop
        Return 0
    End Function

    ''' <summary>
    ''' Appends one line, ending in CR LF, after a TIMESTAMP line when the date has changed.
    ''' </summary>
    Private Sub append(ByVal line As String)
        Dim now As Date = Date.Now
        Dim text As String = line & vbCrLf
        If now.Date <> lastdate Then
            text = timestamp(now) & text
            lastdate = now.Date
        End If
        File.AppendAllText(logfile, text)
    End Sub

    Private Function clock(ByVal t As Date) As String
        Return t.Hour & ":" & t.Minute.ToString("00") & ":" & t.Second.ToString("00")
    End Function

    Private Function timestamp(ByVal t As Date) As String
        Return clock(t) & " (lmgrd) TIMESTAMP " & t.Month & "/" & t.Day & "/" & t.Year & vbCrLf
    End Function
End Module
