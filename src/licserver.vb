' Holds what has been read about one license server: its identity, its files, and stacks of
' packages, increments, features, licenses and timestamps, which callers fill in reading order.
' Each license counts its current and peak checkouts and keeps one period per checkout, keyed by
' user@host, which check_in closes and evaluate sums per user. The stacks keep the newest item on
' top, so the getters and listers reverse their arrays to return reading order. checktimestamps
' turns the recorded stamps into markers for the lines where a new day starts, and listlicenses
' writes one row per license into the main window's list view.
Imports System
Public Class licserver
    Implements IDisposable

    ''' <summary>
    ''' Set by setservice and written as the first column of every row in listlicenses.
    ''' </summary>
    Protected Friend service As String
    Public ReadOnly host As String
    Private ReadOnly id As String
    Private ReadOnly port As Integer
    Public ReadOnly licfile As String
    Public ReadOnly logfile As String
    Public lastloggedline As Long
    Public packages As New Stack(Of package)
    Public increments As New Stack(Of increment)
    Public features As New Stack(Of feature)
    ''' <summary>
    ''' Filled by addpackage, addfeature, addincrement and addcomponents2licenses. Only addincrement
    ''' checks for an existing name, so duplicates can occur, and getlicense then returns the one
    ''' pushed last.
    ''' </summary>
    Protected licenses As New Stack(Of license)
    Public timestamps As New Stack(Of timestamp)
    Public Sub New(ByVal serv_name As String, ByVal id As String, ByVal port As Integer, ByVal lic_file As String, ByVal log_file As String)
        Me.host = serv_name
        Me.id = id
        Me.port = port
        Me.licfile = lic_file
        Me.logfile = log_file
        Me.lastloggedline = -1
    End Sub

    Public Sub setservice(ByVal name As String)
        Me.service = name
    End Sub
    Public Sub addpackage(ByVal p_name As String)
        Me.packages.Push(New package(p_name))
        Me.licenses.Push(New license(p_name))
    End Sub
    ''' <summary>
    ''' The increment is always recorded, but its license is added only once. Reading increment X
    ''' twice gives two increments and one license X.
    ''' </summary>
    Public Sub addincrement(ByVal i_name As String)
        Me.increments.Push(New increment(i_name))
        Dim l_names() As String = Me.getlicensenames()
        If Array.IndexOf(l_names, i_name) <> -1 Then
            Exit Sub
        End If
        Me.licenses.Push(New license(i_name))
    End Sub
    Public Sub addfeature(ByVal f_name As String)
        Me.features.Push(New feature(f_name))
        Me.licenses.Push(New license(f_name))
    End Sub
    ''' <summary>
    ''' Precondition: at least one package has been added, since Peek throws
    ''' InvalidOperationException on an empty stack.
    ''' </summary>
    Public Sub addcomponents2licenses()
        ' Only the package just read: the earlier ones have added theirs already.
        Dim components() As String = Me.packages.Peek.components.ToArray
        ' The component stack yields the newest first. After reversing, the licenses are pushed in
        ' the order the components were added.
        Array.Reverse(components)
        For Each comp As String In components
            Me.licenses.Push(New license(comp))
        Next
    End Sub
    ''' <summary>
    ''' Rows appear in the order the licenses were created. The columns are service, license name,
    ''' current checkout count and peak count.
    ''' </summary>
    Public Sub listlicenses()

        Dim l_list() As license = Me.licenses.ToArray
        Array.Reverse(l_list)
        For Each lic As license In l_list
            Dim row() As String = {Me.service, lic.name, lic.ischeckedout.ToString, lic.max_check_out.ToString}
            Dim itm As New System.Windows.Forms.ListViewItem(row)
            main_win.lsv_lic.Items.Add(itm)
        Next

    End Sub
    Protected Function getlicensenames() As String()
        ' A VB array bound is the upper index, so this holds Count + 1 slots and the last one
        ' stays Nothing.
        Dim licnames(Me.licenses.Count) As String
        Dim i As Integer
        For Each lic As license In Me.licenses
            licnames(i) = lic.name
            i += 1
        Next
        Return licnames
    End Function
    ''' <summary>
    ''' The stack is searched from the top, so the most recently added license with this name wins.
    ''' Returns Nothing when there is no match.
    ''' </summary>
    Public Function getlicense(ByVal i_name As String) As license
        For Each lic As license In licenses
            If i_name = lic.name Then
                Return lic
            End If
        Next
        Return Nothing
    End Function
    Public Function getlicenses() As license()
        Dim l_list() As license = Me.licenses.ToArray
        Array.Reverse(l_list)
        Return l_list
    End Function
    ''' <summary>
    ''' d_diff is the previous stamp's date minus this one's, so a later day is negative. With a
    ''' previous stamp on 3 Jan, a stamp on 5 Jan gives -2 and is always a new day. A stamp on 4 Jan
    ''' gives -1 and counts only when the previous stamp was itself a day start. A stamp earlier
    ''' than the previous one adds no marker.
    ''' </summary>
    Public Function checktimestamps() As timestamp()
        Dim ts_list() As timestamp = Me.timestamps.ToArray
        Dim ts_result As New Stack(Of timestamp)
        ' Working in log order makes l - 1 the previous stamp.
        Array.Reverse(ts_list)

        For l As Integer = 0 To ts_list.Length - 1
            Dim ts As timestamp = ts_list(l)
            Dim ts_last As timestamp = Nothing
            Dim d_diff As TimeSpan

            If l > 0 Then
                ts_last = ts_list(l - 1)
                d_diff = ts_last.tsdate.Date.Subtract(ts.tsdate.Date)
            End If
            ' Keeps the form responsive while a long stamp list is processed.
            Application.DoEvents()

            ' A new-day stamp with no date part takes the previous stamp's date plus one day. For
            ' example, a previous stamp of 3 Jan 22:10 and a time of 00:05 give 4 Jan 00:05. The
            ' stamp is changed in place, so the next comparison uses the filled-in date. Such a
            ' stamp at the start of the list yields no marker.
            If ts.isnewday = True Then
                If ts.tsdate.Date = Nothing Then
                    If ts_last IsNot Nothing Then
                        ts.tsdate = ts_last.tsdate.Date.AddDays(1).Add(ts.tsdate.TimeOfDay)
                        ts_result.Push(New timestamp(ts.tsdate, ts.linenr, True))
                    End If
                Else
                    ts_result.Push(New timestamp(ts.tsdate, ts.linenr, True))
                End If
            Else
                ' A stamp of the previous one's day adds no marker. For the first stamp d_diff
                ' stays zero.
                If d_diff.TotalDays = 0 Then
                ElseIf d_diff.TotalDays = -1 Then
                    If ts_last IsNot Nothing AndAlso ts_last.isnewday = True Then
                        ' Setting the flag on the stored stamp lets the next consecutive day, at
                        ' -1, also count as a day start.
                        ts.isnewday = True
                        ts_result.Push(New timestamp(ts.tsdate, ts.linenr, True))
                    End If
                ElseIf d_diff.TotalDays < -1 Then
                    If ts_last IsNot Nothing Then
                        ts.isnewday = True
                        ts_result.Push(New timestamp(ts.tsdate, ts.linenr, True))
                    End If
                End If

                ' The first stamp dates the lines from the start of the log.
                If ts_last Is Nothing Then
                    ' Only a first stamp without the new-day flag produces this line-0 marker.
                    ts_result.Push(New timestamp(ts.tsdate, 0, True))
                End If

            End If

        Next
        Dim result() As timestamp = ts_result.ToArray
        ' Markers were pushed in log order, so reversing the stack's array restores that order.
        Array.Reverse(result)
        Return result
    End Function
    ''' <summary>
    ''' Its component stack is filled by addcomponent and read by addcomponents2licenses once the
    ''' package is complete.
    ''' </summary>
    Public Class package
        Private ReadOnly pkg_name As String
        Public service As String
        Public version As Double
        Public code As String
        Public components As New Stack(Of String)
        Public Sub New(ByVal p_name As String)
            Me.pkg_name = p_name
        End Sub
        Public Sub addcomponent(ByVal c_name As String)
            Me.components.Push(c_name)
        End Sub
    End Class
    Public Class feature
        Private ReadOnly feat_name As String
        Public service As String
        Public version As Double
        Public enddate As String
        Public number As Integer
        Public Sub New(ByVal f_name As String)
            Me.feat_name = f_name
        End Sub
    End Class
    Public Class increment
        Private ReadOnly inc_name As String
        Public service As String
        Public version As Double
        Public enddate As String
        Public number As Integer
        Public Sub New(ByVal i_name As String)
            Me.inc_name = i_name
        End Sub
    End Class
    Public Class license
        Public ReadOnly name As String
        Protected Friend ischeckedout As Integer
        Friend max_check_out As Integer
        Private periods As New Stack(Of period)
        Public Sub New(ByVal i_name As String)
            Me.name = i_name
        End Sub
        Public Sub check_out(ByVal e_date As Date, ByVal e_user As String, ByVal e_host As String, ByVal e_notice As String)
            ' The peak tracks the highest concurrent count. Three checkouts, one check-in and one
            ' more checkout give counts 3, 2, 3 and a peak of 3.
            Me.ischeckedout += 1
            Me.max_check_out = Math.Max(Me.ischeckedout, Me.max_check_out)
            Me.periods.Push(New period(e_date, e_user, e_host, e_notice))
        End Sub
        ''' <summary>
        ''' Acts only when e_item names this license. The count drops before the search, so it falls
        ''' even when no period matches and only a message is written. Periods are searched newest
        ''' first, so the latest open one for user@host is the one finished.
        ''' </summary>
        Public Sub check_in(ByVal e_date As Date, ByVal e_user As String, ByVal e_host As String, ByRef e_notice As String, ByVal e_item As String)
            If Me.name = e_item Then
                Me.ischeckedout -= 1
                For Each p As period In Me.periods
                    ' An end date still equal to the default Date marks an open period. e_notice
                    ' passes ByRef, so a notice added by finish reaches the caller.
                    If p.id = (e_user & "@" & e_host) AndAlso p.getdata.p_end = Nothing Then
                        p.finish(e_date, e_user, e_host, e_notice)
                        Exit Sub
                    End If
                Next
                main_win.write2lstlog("Cannot check in license " & Me.name)
            End If
        End Sub

        Public Function getperiods() As period()
            Dim periodlist() As period = Me.periods.ToArray
            Array.Reverse(periodlist)
            Return periodlist
        End Function
        ''' <summary>
        ''' Only the history is cleared. The current and peak counts keep their values.
        ''' </summary>
        Public Sub removeperiods()
            Me.periods.Clear()
        End Sub
        ''' <summary>
        ''' One entry per user@host, in the order of each one's first checkout, holding the time of
        ''' all its periods summed. Start, end and notice stay empty.
        ''' </summary>
        Public Function evaluate() As period.period_data()
            Dim ids As New List(Of String)
            Dim result As New List(Of period.period_data)
            ' Open periods count up to now through getdata. For example, alice@pc1 2:00, bob@pc2
            ' 1:00 and alice@pc1 0:30 give two entries: alice 2:30 and bob 1:00.
            For Each p As period In Me.getperiods
                Dim dat As period.period_data = p.getdata
                Dim i As Integer = ids.IndexOf(p.id)
                If i = -1 Then
                    ids.Add(p.id)
                    result.Add(New period.period_data(dat.user, dat.host, Nothing, Nothing, dat.time, ""))
                Else
                    ' period_data is a structure, so the list returns a copy. The sum must be
                    ' written back, or the list keeps the old time.
                    Dim sum As period.period_data = result(i)
                    sum.time = sum.time.Add(dat.time)
                    result(i) = sum
                End If
            Next
            Return result.ToArray
        End Function
        Public Class period
            Private p_start As New Date
            ''' <summary>
            ''' Stays at the default Date until finish runs, which getdata and check_in read as
            ''' "still open".
            ''' </summary>
            Private p_end As New Date
            Private user As String
            Private host As String
            Public ReadOnly id As String
            Private notice As String
            Protected time As TimeSpan
            Public Sub New(ByVal e_date As Date, ByVal e_user As String, ByVal e_host As String, ByVal e_notice As String)
                Me.p_start = e_date
                Me.user = e_user
                Me.host = e_host
                Me.id = Me.user & "@" & Me.host
                Me.notice = e_notice
            End Sub

            ''' <summary>
            ''' Acts only when user and host match this period. Notices are joined with " / ". An
            ''' end before the start, such as 10:00 to 09:30, gives zero time and appends "Error in
            ''' time interval", and only in that case is the combined notice returned through
            ''' e_notice.
            ''' </summary>
            Public Sub finish(ByVal e_date As Date, ByVal e_user As String, ByVal e_host As String, ByRef e_notice As String)
                If e_user = Me.user And e_host = Me.host Then
                    Me.p_end = e_date
                    Me.time = Me.p_end.Subtract(Me.p_start)
                    If e_notice.Length > 0 Then
                        If Me.notice.Length > 0 Then
                            Me.notice &= " / " & e_notice
                        Else
                            Me.notice &= e_notice
                        End If
                    End If
                    If Me.time.TotalHours < 0 Then
                        Me.time = TimeSpan.Zero
                        If Me.notice.Length > 0 Then
                            Me.notice &= " / "
                        End If
                        Me.notice &= "Error in time interval"
                        e_notice = Me.notice
                    End If
                End If
            End Sub

            Public Function getdata() As period_data
                Dim time As TimeSpan = Me.time
                'Determine time when not finished yet
                If Me.p_end = Nothing Then
                    ' Going through the default string form drops the fraction of a second from
                    ' the current time.
                    Dim now As Date = DateTime.Parse(Date.Now.ToString)
                    time = now.Subtract(Me.p_start)
                End If
                Return New period_data(Me.user, Me.host, Me.p_start, Me.p_end, time, Me.notice)
            End Function

            ''' <summary>
            ''' A value type. Callers get copies and cannot change the period through them.
            ''' </summary>
            Public Structure period_data
                Dim user As String
                Dim host As String
                Dim p_start As Date
                Dim p_end As Date
                Dim time As TimeSpan
                Dim notice As String
                Public Sub New(ByVal user As String, ByVal host As String, ByVal p_start As Date, ByVal p_end As Date, ByVal time As TimeSpan, ByVal notice As String)
                    Me.user = user
                    Me.host = host
                    Me.p_start = p_start
                    Me.p_end = p_end
                    Me.time = time
                    Me.notice = notice
                End Sub
            End Structure
        End Class

    End Class

    Public Class timestamp
        ''' <summary>
        ''' For a new-day stamp this may hold only a time of day. checktimestamps then fills in the
        ''' date from the previous stamp.
        ''' </summary>
        Protected Friend tsdate As Date
        Public ReadOnly linenr As Long
        Public isnewday As Boolean

        Public Sub New(ByVal ldate As Date, ByVal linenr As Long, ByVal isnew As Boolean)
            Me.tsdate = ldate
            Me.linenr = linenr
            Me.isnewday = isnew
        End Sub
    End Class


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' Only the flag changes, and a repeated call does nothing more.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
