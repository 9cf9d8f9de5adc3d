Imports avi.NET

''' <summary>
''' Drives the main window's output naming, option boxes, job queue, job list file, shutdown
''' countdown, tray icon, About box and closing rules. A job is built by loading a movie, naming its
''' output through ChooseOutput and adding it with ConvertTests.AddJob; QueueJobs repeats this for
''' several names. Outputs puts the listBATCH captions beside MOVIE(0) to MOVIE(c-1), so one
''' comparison shows whether the list and the array stay in step. Setting returns the shared
''' MySettings.Default, so Save followed by Reload shows what survives a restart.
''' </summary>
Module WindowTests

    Function All() As KeyValuePair(Of String, Action)()
        Return {New KeyValuePair(Of String, Action)("OUT: the save dialog names the output; the file boxes' tooltips", AddressOf OutNamesOutput),
                New KeyValuePair(Of String, Action)("options: codec, HQ and delete-temp kept over a restart; a missing codec's choice disabled", AddressOf OptionBoxes),
                New KeyValuePair(Of String, Action)("ADD: an extreme QF is asked about; the job, its tooltip and the idle window", AddressOf AddAsksAndQueues),
                New KeyValuePair(Of String, Action)("job list: Move Up, Move Down and Delete keep the jobs in step", AddressOf MoveAndDelete),
                New KeyValuePair(Of String, Action)("SAVE and LOAD: the job list round-trips and its refusals", AddressOf SaveAndLoad),
                New KeyValuePair(Of String, Action)("shutdown: CANCEL stops the countdown, zero asks the shutdown stand-in", AddressOf ShutdownCountdown),
                New KeyValuePair(Of String, Action)("tray: minimise to the icon and back", AddressOf Tray),
                New KeyValuePair(Of String, Action)("About from both menus, with its three links", AddressOf About),
                New KeyValuePair(Of String, Action)("closing removes the temp files, and is refused while converting, leaving the job alone", AddressOf Closing)}
    End Function

    ''' <summary>
    ''' Returns the shared default instance, so every call sees and changes the same values.
    ''' </summary>
    Function Setting() As avi.NET.My.MySettings
        Return avi.NET.My.MySettings.Default
    End Function

    ''' <summary>
    ''' AnswerFile is queued before OUT is pressed, so the save dialog returns this path.
    ''' </summary>
    Sub ChooseOutput(ByVal f As Form1, ByVal file As String)
        f.TabControl1.SelectedIndex = 0
        AnswerFile(file)
        f.bOUT.PerformClick()
    End Sub

    Sub OutNamesOutput()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim folder As String = NewFolder()
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, movieFile)
        ' The output is named without an extension: .avi is appended, the folder gets a trailing
        ' slash, and the folder is saved as the default.
        ChooseOutput(f, Path.Combine(folder, "film"))
        Check(MOVIE(c).OUTPUT_FILE_AVI = "film.avi" And MOVIE(c).OUTPUT_FOLDER = folder & "/" And f.textAVI.Text = " film.avi" And Setting.OUTPUT_FOLDER = folder, MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI)
        ' Tooltips are filled in on hover: the output shows its folder and file, and the input
        ' shows its full path.
        Raise(f.textAVI, "OnMouseHover", EventArgs.Empty)
        Raise(f.textMPG, "OnMouseHover", EventArgs.Empty)
        Check(f.ToolTip1.GetToolTip(f.textAVI) = folder & "/film.avi" And f.ToolTip1.GetToolTip(f.textMPG) = movieFile, f.ToolTip1.GetToolTip(f.textMPG))
        CloseForm1()
    End Sub

    Sub OptionBoxes()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, movieFile)
        ' DivX, HQ and delete-temp are toggled, then saved and reloaded as if restarting. The new
        ' window must show all three and carry HQ onto the new MOVIE entry before any movie is
        ' loaded.
        f.radioDIVX.PerformClick()
        Raise(f.checkHQ, "OnClick", EventArgs.Empty)
        Raise(f.checkDELETE, "OnClick", EventArgs.Empty)
        Check(MOVIE(c).VIDEO_FOURCC = "DIVX" And MOVIE(c).HQ And Setting.HQ And Not Setting.DELETE_TEMP, "options set")
        CloseForm1()
        Setting.Save()
        Setting.Reload()
        f = OpenForm1()
        Check(f.radioDIVX.Checked And f.checkHQ.Checked And Not f.checkDELETE.Checked And MOVIE(c).HQ, "options kept")
        LoadMovie(f, movieFile)
        f.radioXVID.PerformClick()
        Raise(f.checkHQ, "OnClick", EventArgs.Empty)
        Raise(f.checkDELETE, "OnClick", EventArgs.Empty)
        Check(Setting.VIDEO_FOURCC = "XVID" And Not Setting.HQ And Setting.DELETE_TEMP, "options back")

        ' Without DivX registered only XviD can be chosen (the key named as the program names it).
        Dim drivers As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\Drivers32\", True)
        ' Removing the vidc.DIVX entry makes the next load disable DivX and fall back to XviD.
        ' Finally puts the entry back so the tests that follow still find the codec.
        drivers.DeleteValue("vidc.DIVX")
        Try
            LoadMovie(f, movieFile)
            Check(Not f.radioDIVX.Enabled And f.radioXVID.Checked And MOVIE(c).VIDEO_FOURCC = "XVID", "DivX disabled")
        Finally
            drivers.SetValue("vidc.DIVX", "divx.dll")
            drivers.Close()
        End Try
        CloseForm1()
    End Sub

    Sub AddAsksAndQueues()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, movieFile)
        ' A few seconds fill even the smallest size at a bitrate far above what the QF allows.
        Pump(Function() f.lQF.Text = MOVIE(c).QUALITY_FACTOR And Val(f.lQF.Text) > 0.4)
        Dim asked As New List(Of String)
        ' No leaves the movie loaded with nothing queued; the Yes answered next queues movie.avi
        ' and returns the window to idle.
        Answer(Of dialog_QUESTION)(Sub(d)
                                        asked.Add(d.Label1.Text)
                                        d.NO_Button.PerformClick()
                                    End Sub)
        f.TabControl1.SelectedIndex = 0
        f.bADD.PerformClick()
        Check(asked.Count = 1 AndAlso asked(0).Contains("very high") And c = 0 And f.listBATCH.Items.Count = 0, "No keeps the movie")
        Answer(Of dialog_QUESTION)(Sub(d) d.YES_Button.PerformClick())
        f.bADD.PerformClick()
        Check(c = 1 And f.listBATCH.Items(0).ToString = "movie.avi" And f.bIN.Enabled And Not f.bADD.Enabled And f.bSTART.Enabled And Not MovieLoaded, "job added, window idle")
        f.listBATCH.SelectedIndex = 0
        ' Clicking the job puts its settings into a tooltip: input, codec, size with its QF, and
        ' audio.
        Raise(f.listBATCH, "OnMouseUp", Click)
        Dim tip As String = f.ToolTip1.GetToolTip(f.listBATCH)
        Check(tip.Contains("Input: " & movieFile) And tip.Contains("Codec: XVID") And tip.Contains("Size: " & MOVIE(0).VIDEO_SIZE & "MB (" & MOVIE(0).QUALITY_FACTOR & ")") And tip.Contains("Audio MP3 (128Kbps)"), tip)
        CloseForm1()
    End Sub

    ''' <summary>
    ''' Queues the movie once for each output name, as a user loading it again for each job.
    ''' </summary>
    Sub QueueJobs(ByVal f As Form1, ByVal movieFile As String, ByVal ParamArray names() As String)
        For Each name As String In names
            LoadMovie(f, movieFile)
            ChooseOutput(f, Path.Combine(Path.GetDirectoryName(movieFile), name))
            ' Each job is put into quantiser mode through comboQUANT index 4 before it is added.
            ConvertTests.AddJob(f, Nothing, Sub() f.comboQUANT.SelectedIndex = 4)
        Next
    End Sub

    ''' <summary>
    ''' Joins the list captions and the MOVIE output names with a bar between them, for example
    ''' a.avi,b.avi|a.avi,b.avi, so one string comparison checks that both agree.
    ''' </summary>
    Function Outputs(ByVal f As Form1) As String
        Return String.Join(",", f.listBATCH.Items.Cast(Of String)) & "|" & String.Join(",", Enumerable.Range(0, c).Select(Function(i) MOVIE(i).OUTPUT_FILE_AVI))
    End Function

    Sub MoveAndDelete()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim f As Form1 = OpenForm1()
        QueueJobs(f, movieFile, "a", "b", "c")
        Check(Outputs(f) = "a.avi,b.avi,c.avi|a.avi,b.avi,c.avi", Outputs(f))
        ' Moving index 2 up swaps it with index 1 and keeps it selected there. Down on index 0 and
        ' Delete on index 1 then reorder and shrink the list and MOVIE together, leaving c at 2.
        f.listBATCH.SelectedIndex = 2
        f.MenuBatch_UP.PerformClick()
        Check(Outputs(f) = "a.avi,c.avi,b.avi|a.avi,c.avi,b.avi" And f.listBATCH.SelectedIndex = 1, "up: " & Outputs(f))
        f.listBATCH.SelectedIndex = 0
        f.MenuBatch_DOWN.PerformClick()
        Check(Outputs(f) = "c.avi,a.avi,b.avi|c.avi,a.avi,b.avi", "down: " & Outputs(f))
        f.listBATCH.SelectedIndex = 1
        f.MenuBatch_DELETE.PerformClick()
        Check(Outputs(f) = "c.avi,b.avi|c.avi,b.avi" And c = 2, "delete: " & Outputs(f))
        CloseForm1()
    End Sub

    Sub SaveAndLoad()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim f As Form1 = OpenForm1()
        ' The job list is avi.NET.joblist in PROGRAM_DATA; deleting it first makes LOAD's refusal
        ' of a missing list testable.
        Dim list As String = PROGRAM_DATA.Replace("\", "/") & "/avi.NET.joblist"
        If File.Exists(list) Then File.Delete(list)
        Dim told As New List(Of String)
        Dim info As Action(Of dialog_INFO) = Sub(d)
                                                 told.Add(d.Label1.Text)
                                                 d.OK.PerformClick()
                                             End Sub
        Answer(info)
        f.bLOAD.PerformClick()
        Check(told(0).StartsWith("No jobs list exists"), "missing list refused")

        QueueJobs(f, movieFile, "a", "b")
        ' The two entries are held in saved so they can be compared after LOAD puts new entries
        ' into MOVIE(0) and MOVIE(1).
        Dim saved() As CURRENT_FILE = {MOVIE(0), MOVIE(1)}
        f.bSAVE.PerformClick()
        Check(File.Exists(list), "list saved")
        Dim asked As New List(Of String)
        Answer(Of dialog_QUESTION)(Sub(d)
                                        asked.Add(d.Label1.Text)
                                        d.YES_Button.PerformClick()
                                    End Sub)
        ' Saving again over a list that already holds 2 jobs asks before clearing it.
        f.bSAVE.PerformClick()
        Check(asked(0) = "You already have 2 jobs saved which will be cleared...", asked(0))

        Answer(Of dialog_QUESTION)(Sub(d) d.NO_Button.PerformClick())
        ' MOVIE(0) is blanked so it shows whether LOAD replaced it; answering No must leave the
        ' queued jobs alone.
        MOVIE(0) = New CURRENT_FILE
        f.bLOAD.PerformClick()
        Check(MOVIE(0).OUTPUT_FILE_AVI Is Nothing, "No keeps the waiting jobs")
        MOVIE(1) = New CURRENT_FILE
        Answer(Of dialog_QUESTION)(Sub(d) d.YES_Button.PerformClick())
        f.bLOAD.PerformClick()
        Check(c = 2 And f.listBATCH.Items.Count = 2 And f.bSTART.Enabled, "two jobs loaded")
        ' Every field the list holds comes back; the IFO and the durations are not kept.
        For Each field In GetType(CURRENT_FILE).GetFields().Where(Function(x) x.Name <> "INPUT_FILE_IFO" And Not x.Name.StartsWith("DURATION"))
            For i As Integer = 0 To 1
                Check(Equals(field.GetValue(saved(i)), field.GetValue(MOVIE(i))), field.Name & " of job " & i)
            Next
        Next

        ' The file's second line is checked as the version and its third as the job count; a wrong
        ' version and a count of 0 are each refused with their own message.
        Dim lines() As String = File.ReadAllLines(list)
        File.WriteAllLines(list, {lines(0), "0.0.0.1", lines(2)})
        Answer(info)
        f.bLOAD.PerformClick()
        File.WriteAllLines(list, {lines(0), lines(1), "0"})
        Answer(info)
        f.bLOAD.PerformClick()
        Check(told.Count = 3 AndAlso told(1).StartsWith("Jobs list shows a version mismatch") AndAlso told(2).StartsWith("No jobs have yet been saved"), String.Join("|", told))
        CloseForm1()
    End Sub

    Sub ShutdownCountdown()
        ' The shutdown command is recorded in shutdown.log in the AVINET_HOST folder, which the
        ' test reads back.
        Dim record As String = Path.Combine(Environment.GetEnvironmentVariable("AVINET_HOST"), "shutdown.log")
        If File.Exists(record) Then File.Delete(record)
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim f As Form1 = OpenForm1()
        Dim told As New List(Of String)
        ' The first pass cancels the countdown and expects no record; the second lets it reach
        ' zero and expects shutdown /s /t 1 to be recorded.
        For Each cancel As Boolean In {True, False}
            QueueJobs(f, movieFile, If(cancel, "cancelled", "zero"))
            f.TabControl1.SelectedIndex = 1
            If Not f.checkSHUTDOWN.Checked Then Raise(f.checkSHUTDOWN, "OnClick", EventArgs.Empty)
            ' CANCEL is the countdown's OK button; without it the dialog closes itself at zero.
            Answer(Of dialog_INFO)(Sub(d)
                                       told.Add(d.Label1.Text)
                                       If cancel Then d.OK.PerformClick()
                                   End Sub)
            ' The second answer takes the all-jobs-finished message that follows the countdown.
            Answer(Of dialog_INFO)(Sub(d)
                                       told.Add(d.Label1.Text)
                                       d.OK.PerformClick()
                                   End Sub)
            f.TabControl1.SelectedIndex = 0
            f.bSTART.PerformClick()
            ' The wait, with a limit of 120, ends when an even, non-zero number of messages has
            ' been seen and the window is idle, meaning both dialogs of this pass were handled.
            Pump(Function() told.Count Mod 2 = 0 And told.Count > 0 And Not f.bSTART.Text = "STOP!" And f.bIN.Enabled, 120)
            Check(told(told.Count - 2) = "This computer will shutdown in 10 seconds..." And told(told.Count - 1) = "All your selected jobs have finished...", String.Join("|", told))
            Check(File.Exists(record) = Not cancel And f.Visible, "shutdown asked: " & Not cancel)
        Next
        Check(File.ReadAllText(record).Trim = "shutdown /s /t 1", File.ReadAllText(record))
        ' Unticks the shutdown box so that it is not left set after the test.
        Raise(f.checkSHUTDOWN, "OnClick", EventArgs.Empty)
        CloseForm1()
    End Sub

    Sub Tray()
        Dim f As Form1 = OpenForm1()
        ' MINIMISE hides the form and shows the tray icon, and clicking the icon reverses both.
        f.MenuConvert_MINIMISE.PerformClick()
        Check(Not f.Visible And f.NotifyIcon1.Visible, "in the tray")
        Raise(f.NotifyIcon1, "OnMouseClick", Click)
        Check(f.Visible And Not f.NotifyIcon1.Visible, "back from the tray")
        CloseForm1()
    End Sub

    Sub About()
        Dim opened As String = Path.Combine(Environment.GetEnvironmentVariable("AVINET_HOST"), "opened.log")
        If File.Exists(opened) Then File.Delete(opened)
        Dim f As Form1 = OpenForm1()
        Dim shown As New List(Of String)
        ' The first About is opened from the Convert menu with no movie loaded, the second from
        ' the Preview menu after a load; both must show the same product and release text.
        Answer(Of dialog_ABOUT)(Sub(d)
                                    shown.Add(d.Label1.Text & "|" & d.Label2.Text)
                                    Raise(d.picWWW, "OnMouseClick", Click)
                                    Raise(d.picEMAIL, "OnMouseClick", Click)
                                    Raise(d.picDONATE, "OnMouseClick", Click)
                                    d.Button1.PerformClick()
                                End Sub)
        f.MenuConvert_ABOUT.PerformClick()
        LoadMovie(f, MakeMovie("movie.vob", "-map 1 -c:a ac3"))
        Answer(Of dialog_ABOUT)(Sub(d)
                                    shown.Add(d.Label1.Text & "|" & d.Label2.Text)
                                    d.Button1.PerformClick()
                                End Sub)
        f.MenuPreview_ABOUT.PerformClick()
        Check(shown.Count = 2 And shown.All(Function(s) s = "Product:    avi.NET v1.0.0.0|Released:  22nd August 2010"), String.Join("|", shown))
        ' The browser and mail stand-ins run on their own; each records its address when it starts.
        Pump(Function() File.Exists(opened) AndAlso File.ReadAllLines(opened).Length = 3)
        Check(String.Join(" ", File.ReadAllLines(opened).OrderBy(Function(l) l.Length)) = "http://www.vendor.example mailto:contact@vendor.example https://www.paypal.com/xclick/business=contact%40vendor.example&no_note=1&tax=0&currency_code=GBP", File.ReadAllText(opened))
        CloseForm1()
    End Sub

    Sub Closing()
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, MakeMovie("movie.vob", "-map 1 -c:a ac3"))
        Dim temp As String = MOVIE(c).INPUT_FOLDER_TEMP.Replace("\", "/")
        ' INPUT_FILE_AVS is checked but never created here, so it too must be absent after
        ' closing.
        Dim names() As String = {"_V.avi", "_A.mp3", "_A.ac3", MOVIE(c).INPUT_FILE_AVS}
        For Each name As String In names.Take(3)
            File.WriteAllText(temp & name, "")
        Next
        ' Closing with no job running deletes the temporary video, audio and script files but
        ' keeps the .d2v index for reuse.
        CloseForm1()
        Check(Not names.Any(Function(n) File.Exists(temp & n)) And File.Exists(temp & "movie.d2v"), "temp files removed, index kept")

        f = OpenForm1()
        ' A 60-second movie at bitrate index 6 keeps encoding long enough to try closing in the
        ' middle of the job.
        ConvertTests.AddJob(f, MakeMovie("long.vob", "-map 1 -c:a ac3", seconds:=60), Sub() f.comboBITRATE.SelectedIndex = 6)
        f.bSTART.PerformClick()
        Pump(Function() f.labelPROGRESS.Text.StartsWith("Encoding Video:"), 120)
        Dim running As String = MOVIE(c).INPUT_FOLDER_TEMP.Replace("\", "/") & "_V.avi"
        Pump(Function() File.Exists(running))
        ' Closing while encoding is refused; DoEvents lets the close request be handled before the
        ' checks run.
        f.Close()
        Application.DoEvents()
        Check(f.Visible And Not f.IsDisposed And f.bSTART.Text = "STOP!", "close refused while converting")
        Check(File.Exists(running) And f.panelPROGRESS.Visible, "the running job keeps its files and progress")
        ' STOP ends the job, after which the form can be closed normally.
        f.bSTART.PerformClick()
        Pump(Function() f.bIN.Enabled, 60)
        CloseForm1()
    End Sub

End Module
