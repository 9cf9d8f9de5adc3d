Imports avi.NET

Module ConvertTests

    Function All() As KeyValuePair(Of String, Action)()
        Return {New KeyValuePair(Of String, Action)("START: AC3 kept, XviD one pass at a quantiser, temp removed", AddressOf Ac3KeptXvidQuant),
                New KeyValuePair(Of String, Action)("START: two jobs, MPA and LPCM to MP3, DivX quantiser and two-pass", AddressOf TwoJobsDivx),
                New KeyValuePair(Of String, Action)("START: AC3 to normalised MP3, XviD two-pass, external subtitles", AddressOf Ac3ToMp3XvidTwoPass),
                New KeyValuePair(Of String, Action)("START: a job without audio is moved, not muxed", AddressOf NoAudioMoved),
                New KeyValuePair(Of String, Action)("START: STOP while encoding removes the truncated files", AddressOf StopWhileEncoding)}
    End Function

    ''' <summary>
    ''' Loads a movie (unless one is loaded: file Nothing), lets choose set its settings and adds
    ''' it to the job list.
    ''' </summary>
    Sub AddJob(ByVal f As Form1, ByVal file As String, ByVal choose As Action)
        If file IsNot Nothing Then LoadMovie(f, file)
        choose()
        ' The QF that ADD checks is worked out by the display timer.
        Pump(Function() f.lQF.Text = MOVIE(c).QUALITY_FACTOR And (MOVIE(c).CONVERSION_MODE <> "QUANT" Or f.lQF.Text = "N/A"))
        ' The count is read only after the wait, so c is the index of the job being set up. ADD
        ' must raise it by exactly one: 0 before the first job and 1 after, so a second AddJob
        ' sets up MOVIE(1).
        Dim jobs As Integer = c
        ' ADD sits on the first tab, which loading a movie leaves for the options tab.
        f.TabControl1.SelectedIndex = 0
        f.bADD.PerformClick()
        Check(c = jobs + 1, "job added")
    End Sub

    ''' <summary>
    ''' Presses START and waits for the closing message of the batch.
    ''' </summary>
    Sub RunBatch(ByVal f As Form1)
        Dim shown As New List(Of String)
        ' The answer is queued before START because the harness timer only answers a dialog_INFO
        ' that already has a pending answer. It records the message text and presses OK to close
        ' the modal box.
        Answer(Of dialog_INFO)(Sub(d)
                                   shown.Add(d.Label1.Text)
                                   d.OK.PerformClick()
                               End Sub)
        f.bSTART.PerformClick()
        ' The whole batch encodes here, hence 300 seconds. Pump throws on timeout, so shown(0)
        ' below always exists.
        Pump(Function() shown.Count = 1, 300)
        Check(shown(0) = "All your selected jobs have finished...", shown(0))
        Check(Not f.ListBox1.Items.Cast(Of String).Any(Function(l) l.StartsWith("PROCESS HAS BEEN STOPPED")), "batch stopped")
    End Sub

    ''' <summary>
    ''' What ffprobe says of the output: FourCC, frame size, audio codec and bitrate, lengths.
    ''' </summary>
    Function Probe(ByVal file As String) As String
        ' With -of compact each stream prints as one line of key=value fields joined by "|". The
        ' checks below match codec_tag_string, width and height as one substring, so they rely on
        ' those fields being adjacent. The path is quoted so a name with spaces stays one
        ' argument.
        Dim info As New ProcessStartInfo("ffprobe", "-v error -show_entries stream=codec_type,codec_name,codec_tag_string,width,height,bit_rate,duration:format=duration -of compact """ & file & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            ' ReadToEnd blocks until ffprobe ends its output. Only standard output is redirected.
            Return p.StandardOutput.ReadToEnd
        End Using
    End Function

    Function Seconds(ByVal probed As String) As Double
        ' Match takes the first "duration=" in the text, and compact output lists streams before
        ' the format line, so this is the first stream's length. InvariantCulture reads "3.000000"
        ' with a dot in any locale. If nothing matches, Parse throws and the test fails.
        Return Double.Parse(Text.RegularExpressions.Regex.Match(probed, "duration=([\d.]+)").Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    Sub Ac3KeptXvidQuant()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3 -b:a 192k")
        Dim f As Form1 = OpenForm1()
        ' The screensaver flag is set first so the check after the batch can show that it was
        ' given back as "1".
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "ScreenSaveActive", "1")
        AddJob(f, movieFile, Sub()
                                 f.radioXVID.PerformClick()
                                 f.comboAUDIOTYPE.SelectedIndex = 3
                                 f.comboQUANT.SelectedIndex = 4
                             End Sub)
        RunBatch(f)
        Dim probed As String = Probe(Path.ChangeExtension(movieFile, "avi"))
        ' Width and height are those the program worked out for job 0. MOVIE(0) still holds them
        ' after the batch, although c is back to 0.
        Check(probed.Contains("codec_tag_string=XVID|width=" & MOVIE(0).SCREEN_WIDTH & "|height=" & MOVIE(0).SCREEN_HEIGHT) And probed.Contains("codec_name=ac3"), probed)
        ' The source lasts 3 seconds with 0.3 s of slack, so 2.75 passes and 3.31 fails.
        Check(Math.Abs(Seconds(probed) - 3) < 0.3, "length " & probed)
        Check(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "ScreenSaveActive", "") = "1", "screensaver setting given back")
        Check(Not Directory.Exists(movieFile & ".TEMP") And f.ListBox1.Items.Contains("AUDIO: Copying AC3 File...") = False, "temp removed")
        ' c = 0 and an empty batch list show that the queue was emptied once the job finished.
        Check(f.ListBox1.Items.Cast(Of String).Any(Function(l) l.StartsWith("VIDEO: Completed")) And c = 0 And f.listBATCH.Items.Count = 0, "log and list")
        CloseForm1()
    End Sub

    Sub TwoJobsDivx()
        Dim first As String = MakeMovie("first.vob", "-map 1 -c:a mp2 -b:a 224k -ac 2")
        ' pcm_s16be is 16-bit big-endian PCM, the LPCM form this job feeds in.
        Dim second As String = MakeMovie("second.vob", "-map 1 -c:a pcm_s16be -ac 2")
        Dim f As Form1 = OpenForm1()
        AddJob(f, first, Sub()
                             f.radioDIVX.PerformClick()
                             f.comboAUDIOTYPE.SelectedIndex = 1
                             f.comboQUANT.SelectedIndex = 3
                         End Sub)
        ' No codec is clicked here; the DIVX choice from the first job carries over, which the
        ' second probe confirms.
        AddJob(f, second, Sub()
                              f.comboAUDIOTYPE.SelectedIndex = 2
                              f.comboBITRATE.SelectedIndex = 6
                          End Sub)
        Check(MOVIE(0).VIDEO_FOURCC = "DIVX" And MOVIE(1).CONVERSION_MODE = "BITRATE", "jobs queued")
        RunBatch(f)
        Dim probed As String = Probe(Path.ChangeExtension(first, "avi"))
        Check(probed.Contains("codec_tag_string=DIVX|width=" & MOVIE(0).SCREEN_WIDTH & "|height=" & MOVIE(0).SCREEN_HEIGHT) And probed.Contains("codec_name=mp3") And probed.Contains("bit_rate=160000"), probed)
        ' The text is cut at the MP3 stream so Seconds reads the audio length, not the video
        ' stream's.
        Check(Math.Abs(Seconds(probed.Substring(probed.IndexOf("codec_name=mp3"))) - 3) < 0.3, "MP3 length " & probed)
        probed = Probe(Path.ChangeExtension(second, "avi"))
        Check(probed.Contains("codec_tag_string=DIVX") And probed.Contains("codec_name=mp3") And probed.Contains("bit_rate=192000"), probed)
        ' One "   IN: " log line per job proves both jobs ran.
        Check(f.ListBox1.Items.Cast(Of String).Count(Function(l) l.StartsWith("   IN: ")) = 2, "both jobs logged")
        CloseForm1()
    End Sub

    Sub Ac3ToMp3XvidTwoPass()
        Dim vob As String = MakeDvd()
        Dim f As Form1 = OpenForm1()
        AddJob(f, vob, Sub()
                           f.radioXVID.PerformClick()
                           f.comboSUBS.SelectedIndex = 1
                           f.comboSUBSTYPE.SelectedIndex = 2
                           f.comboBITRATE.SelectedIndex = 6
                       End Sub)
        Check(MOVIE(0).SUBS_TYPE = "EXT" And MOVIE(0).CONVERSION_MODE = "BITRATE", "external subtitles chosen")
        Dim progress As New List(Of String)
        ' Every label change is collected because later stages overwrite the text; reading it at
        ' the end would only show the last stage.
        AddHandler f.labelPROGRESS.TextChanged, Sub() progress.Add(f.labelPROGRESS.Text)
        RunBatch(f)
        ' Each stage must have shown 100% at some point. StartsWith allows trailing text, and the
        ' double space in the normalising text has to match the label exactly.
        For Each done As String In {"Decompressing and downmixing audio: 100%", "Normalising audio file (maximising volume):  100%", "Compressing and encoding audio file: 100%", "Encoding Video: 100%"}
            Check(progress.Any(Function(l) l.StartsWith(done)), "progress " & done)
        Next
        Dim probed As String = Probe(Path.ChangeExtension(vob, "avi"))
        Check(probed.Contains("codec_tag_string=XVID") And probed.Contains("codec_name=mp3") And probed.Contains("bit_rate=128000"), probed)
        ' SUBS_TYPE "EXT" puts the idx and sub files beside the AVI, named after the source.
        Check(File.Exists(Path.ChangeExtension(vob, "idx")) And File.Exists(Path.ChangeExtension(vob, "sub")), "subtitles beside the AVI")
        Check(f.ListBox1.Items.Cast(Of String).Any(Function(l) l.StartsWith("AUDIO: Completed")), "audio logged")
        CloseForm1()
    End Sub

    Sub NoAudioMoved()
        Dim movieFile As String = MakeMovie("silent.vob", "")
        Dim f As Form1 = OpenForm1()
        AddJob(f, movieFile, Sub() f.comboQUANT.SelectedIndex = 4)
        ' The source was made with no audio options, and the job must see it as having no audio.
        Check(Not MOVIE(0).AUDIO_PRESENT, "no audio")
        RunBatch(f)
        Dim probed As String = Probe(Path.ChangeExtension(movieFile, "avi"))
        ' The output must hold a video stream and no audio stream.
        Check(probed.Contains("codec_type=video") And Not probed.Contains("codec_type=audio"), probed)
        CloseForm1()
    End Sub

    Sub StopWhileEncoding()
        ' A 60-second source keeps video encoding running long enough for STOP to land mid-encode.
        Dim movieFile As String = MakeMovie("long.vob", "-map 1 -c:a ac3", seconds:=60)
        Dim f As Form1 = OpenForm1()
        AddJob(f, movieFile, Sub()
                                 f.comboAUDIOTYPE.SelectedIndex = 3
                                 f.comboBITRATE.SelectedIndex = 6
                             End Sub)
        ' START is pressed directly rather than through RunBatch, since no closing message is
        ' expected when the batch is stopped.
        f.bSTART.PerformClick()
        Pump(Function() f.labelPROGRESS.Text.StartsWith("Encoding Video:"), 120)
        ' The same button now acts as STOP; the last check expects its text back as "START".
        f.bSTART.PerformClick()
        ' IN being enabled again marks the program as idle after stopping.
        Pump(Function() f.bIN.Enabled, 60)
        Dim temp As String = movieFile & ".TEMP/"
        ' The partial video and audio files in the job's temp folder must be gone.
        Check(f.ListBox1.Items.Contains("PROCESS HAS BEEN STOPPED") And Not File.Exists(temp & "_V.avi") And Not File.Exists(temp & "_A.ac3"), "truncated files removed")
        Check(Not File.Exists(Path.ChangeExtension(movieFile, "avi")) And c = 0 And f.listBATCH.Items.Count = 0 And f.bSTART.Text = "START", "idle again")
        CloseForm1()
    End Sub

End Module
