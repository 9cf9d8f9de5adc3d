Imports avi.NET

''' <summary>
''' Checks the main window's refusals: too many jobs, a source not on a fixed drive, a missing
''' source at START, and an output name already taken. Jobs are queued with WindowTests.QueueJobs.
''' InfoAnswer answers the info dialogs and records each message, so the checks can match its text.
''' </summary>
Module MainRulesTests

    Function All() As KeyValuePair(Of String, Action)()
        Return {New KeyValuePair(Of String, Action)("program: IN refuses a 33rd job; a network path is refused", AddressOf InRefusesThirtyThirdJob),
                New KeyValuePair(Of String, Action)("program: START stops on a missing source", AddressOf StartStopsOnMissingSource),
                New KeyValuePair(Of String, Action)("program: ADD refuses an output that exists or is queued", AddressOf AddRefusesTakenOutput)}
    End Function

    ''' <summary>
    ''' One list is shared across answers, so messages from several dialogs are kept in the order
    ''' they appeared.
    ''' </summary>
    Function InfoAnswer(ByVal shown As List(Of String)) As Action(Of dialog_INFO)
        Return Sub(d)
                   shown.Add(d.Label1.Text)
                   d.OK.PerformClick()
               End Sub
    End Function

    Sub InRefusesThirtyThirdJob()
        Dim f As Form1 = OpenForm1()
        Dim shown As New List(Of String)
        Check(Not mod_MAIN.MAXIMUM_FILES_COUNT(MAXIMUM_INPUT_FILES - 1), "the 32nd job is accepted")
        ' Setting c to MAXIMUM_INPUT_FILES makes IN refuse at once, without queuing 32 real jobs.
        ' It is set back to 0 afterwards so the later steps start from no jobs.
        c = MAXIMUM_INPUT_FILES
        Answer(InfoAnswer(shown))
        f.bIN.PerformClick()
        Pump(Function() shown.Count = 1)
        Check(shown(0).Contains("too many"), shown(0))
        Check(c = MAXIMUM_INPUT_FILES And f.textMPG.Text = "", "nothing was loaded")
        c = 0

        ' Only a fixed local drive is accepted: here every file under /, not a network share.
        Answer(InfoAnswer(shown))
        Check(Not mod_MAIN.SOURCE_HDD("\\server\share\movie.vob") And shown(1).Contains("NETWORK"), "network path refused")
        ' GetTempFileName creates a real local file, and that file is accepted.
        Check(mod_MAIN.SOURCE_HDD(Path.GetTempFileName), "a local file is accepted")
        CloseForm1()
    End Sub

    Sub StartStopsOnMissingSource()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim f As Form1 = OpenForm1()
        WindowTests.QueueJobs(f, movieFile, "movie")
        ' The source is deleted after it is queued so that START finds it missing. The screensaver
        ' value is set to 1 so the check below can see it restored after the stop.
        File.Delete(movieFile)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "ScreenSaveActive", "1")
        f.bSTART.PerformClick()
        Check(f.ListBox1.Items(f.ListBox1.Items.Count - 1).ToString.Contains("SOURCE FILE DOES NOT EXISTS"), "stop not logged")
        Check(c = 0 And f.listBATCH.Items.Count = 0 And f.bSTART.Text = "START", "batch cleared")
        Check(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "ScreenSaveActive", "") = "1", "screensaver setting given back")
        CloseForm1()
    End Sub

    Sub AddRefusesTakenOutput()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim output As String = Path.ChangeExtension(movieFile, "avi")
        Dim f As Form1 = OpenForm1()
        Dim shown As New List(Of String)
        File.WriteAllText(output, "")
        LoadMovie(f, movieFile)
        Answer(InfoAnswer(shown))
        f.TabControl1.SelectedIndex = 0
        f.bADD.PerformClick()
        Check(shown(0).Contains("already exists") And c = 0 And f.listBATCH.Items.Count = 0, "existing output: " & shown(0))

        ' A second job writing the same new file as the first is refused too.
        File.Delete(output)
        ' The old file is removed and a job named MOVIE is queued. Adding movie.avi is then
        ' refused, so the name comparison ignores case.
        WindowTests.QueueJobs(f, movieFile, "MOVIE")
        LoadMovie(f, movieFile)
        Answer(InfoAnswer(shown))
        f.TabControl1.SelectedIndex = 0
        f.bADD.PerformClick()
        Check(shown(1).Contains("already been chosen") And c = 1, "queued output: " & shown(1))
        CloseForm1()
    End Sub

End Module
