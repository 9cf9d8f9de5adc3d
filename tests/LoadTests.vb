Imports avi.NET

Module LoadTests

    Function All() As KeyValuePair(Of String, Action)()
        Return {New KeyValuePair(Of String, Action)("IN: a program stream is indexed, its AC3 track listed and the preview loaded", AddressOf InLoadsProgramStream)}
    End Function

    ''' <summary>
    ''' A few seconds of 16:9 PAL video with an AC3 track, made with ffmpeg.
    ''' </summary>
    Function MakeMovie(ByVal name As String, ByVal audio As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath, "in" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, name)
        Dim p As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i testsrc=size=720x576:rate=25 -f lavfi -i sine=sample_rate=48000 -t 3 -c:v mpeg2video -b:v 2M -aspect 16:9 " & audio & " -f vob """ & file & """") With {.UseShellExecute = False})
        p.WaitForExit()
        Return file
    End Function

    Sub InLoadsProgramStream()
        Dim movieFile As String = MakeMovie("movie.vob", "-c:a ac3 -b:a 192k")
        Dim f As Form1 = OpenForm1()
        AnswerFile(movieFile)
        f.bIN.PerformClick()
        Pump(Function() MovieLoaded, 60)
        Check(File.Exists(MOVIE(c).INPUT_FOLDER_TEMP.Replace("\", "/") & "movie.d2v"), "index written")
        Check(f.comboAUDIO.Items.Count = 1 AndAlso f.comboAUDIO.Items(0).ToString.Contains("AC3"), "AC3 track listed")
        Check(MOVIE(c).INDEX_PICTURESIZE_X = 720 And MOVIE(c).INDEX_ASPECTRATIO = "16:9" And MOVIE(c).INDEX_MOVIE_TYPE = "PAL", "index read")
        Check(MOVIE(c).SCREEN_WIDTH = 640 And MOVIE(c).SCREEN_HEIGHT = 368, "preview size " & MOVIE(c).SCREEN_WIDTH & "x" & MOVIE(c).SCREEN_HEIGHT)
        Check(MOVIE(c).LENGTH = 3000 And MOVIE(c).FPS = 25000, "length and rate " & MOVIE(c).LENGTH & " " & MOVIE(c).FPS)
        Check(f.bADD.Enabled And f.bOUT.Enabled And f.textMPG.Text = " movie.vob", "preview controls on")
        CloseForm1()
    End Sub

End Module
