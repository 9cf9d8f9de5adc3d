Imports avi.NET

Module MainRulesTests

    Function All() As KeyValuePair(Of String, Action)()
        Return {New KeyValuePair(Of String, Action)("program: IN refuses a 33rd job; a network path is refused", AddressOf InRefusesThirtyThirdJob),
                New KeyValuePair(Of String, Action)("program: START stops on a missing source", AddressOf StartStopsOnMissingSource),
                New KeyValuePair(Of String, Action)("program: ADD refuses an output that exists or is queued", AddressOf AddRefusesTakenOutput)}
    End Function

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
        Check(mod_MAIN.SOURCE_HDD(Path.GetTempFileName), "a local file is accepted")
        CloseForm1()
    End Sub

    Sub StartStopsOnMissingSource()
        Dim f As Form1 = OpenForm1()
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "ScreenSaveActive", "1")
        MOVIE(0).INPUT_FOLDER = Path.Combine(Path.GetTempPath, "gone") & "/"
        MOVIE(0).INPUT_FILE_MPG = "movie.vob"
        MOVIE(0).OUTPUT_FILE_AVI = "movie.avi"
        f.listBATCH.Items.Add("movie.avi")
        c = 1
        f.bSTART.Enabled = True
        f.bSTART.PerformClick()
        Check(f.ListBox1.Items(f.ListBox1.Items.Count - 1).ToString.Contains("SOURCE FILE DOES NOT EXISTS"), "stop not logged")
        Check(c = 0 And f.listBATCH.Items.Count = 0 And f.bSTART.Text = "START", "batch cleared")
        Check(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "ScreenSaveActive", "") = "1", "screensaver setting given back")
        CloseForm1()
    End Sub

    Sub AddRefusesTakenOutput()
        Dim f As Form1 = OpenForm1()
        Dim shown As New List(Of String)
        Dim folder As String = Path.Combine(Path.GetTempPath, "out") & "/"
        Directory.CreateDirectory(folder)
        File.WriteAllText(folder & "exists.avi", "")
        MOVIE(0).OUTPUT_FOLDER = folder : MOVIE(0).OUTPUT_FILE_AVI = "exists.avi"
        Answer(InfoAnswer(shown))
        f.bADD.Enabled = True
        f.bADD.PerformClick()
        Pump(Function() shown.Count = 1)
        Check(shown(0).Contains("already exists") And c = 0 And f.listBATCH.Items.Count = 0, "existing output: " & shown(0))

        ' A second job writing the same new file as the first is refused too.
        MOVIE(0).OUTPUT_FILE_AVI = "new.avi"
        MOVIE(1).OUTPUT_FOLDER = folder : MOVIE(1).OUTPUT_FILE_AVI = "NEW.avi"
        c = 1
        Answer(InfoAnswer(shown))
        f.bADD.PerformClick()
        Pump(Function() shown.Count = 2)
        Check(shown(1).Contains("already been chosen") And c = 1, "queued output: " & shown(1))
        c = 0
        CloseForm1()
    End Sub

End Module
