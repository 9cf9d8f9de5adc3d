Imports avi.NET

''' <summary>
''' Loads generated movies through the main window's IN path and checks what indexing leaves behind:
''' the .d2v index in the movie's TEMP folder, the index fields read into MOVIE(c), the audio and
''' subtitle combo boxes, the generated AviSynth script and the MCI preview. Each test opens Form1
''' and builds its input with the Inputs module. It then sets controls directly or raises their
''' protected On… handlers through Raise, and closes the form at the end. Settings written to
''' MySettings.Default in one step are read back by later checks in the same test.
''' </summary>
Module LoadTests

    Function All() As KeyValuePair(Of String, Action)()
        Return {New KeyValuePair(Of String, Action)("IN: a program stream's AC3, MPA and LPCM tracks, audio types and the preview", AddressOf InLoadsProgramStream),
                New KeyValuePair(Of String, Action)("IN: a transport stream's PID track and its delay", AddressOf InLoadsTransportStream),
                New KeyValuePair(Of String, Action)("IN: soft-telecined NTSC is indexed as FILM, its pulldown undone", AddressOf InReadsTelecineAsFilm),
                New KeyValuePair(Of String, Action)("IN: an index already in TEMP is used again", AddressOf InReusesIndex),
                New KeyValuePair(Of String, Action)("IN: STOP while indexing removes the truncated files", AddressOf StopWhileIndexing),
                New KeyValuePair(Of String, Action)("IN: a DVD title's subtitles, track and type; per-PGC VOBs share its IFO", AddressOf SubtitlesFromDvd),
                New KeyValuePair(Of String, Action)("picture: width, height, trims, autocrop and smooth", AddressOf PictureSettings),
                New KeyValuePair(Of String, Action)("picture: deinterlace, asked for a FILM source", AddressOf Deinterlace),
                New KeyValuePair(Of String, Action)("picture: forced aspect ratio", AddressOf ForcedRatio),
                New KeyValuePair(Of String, Action)("size, bitrate and quantiser boxes clamp and re-estimate", AddressOf RateBoxes),
                New KeyValuePair(Of String, Action)("preview: play, pause, seek, volume and time", AddressOf PreviewControls)}
    End Function

    Sub InLoadsProgramStream()
        Dim f As Form1 = OpenForm1()
        ' Three audio streams come from the one sine input: AC3 at 192k, MP2 at 224k, and
        ' big-endian 16-bit stereo PCM, which the DVD program stream carries as LPCM. The combo
        ' lists them by stream id in that order, and the first one, the AC3 track, is the one
        ' picked at load.
        LoadMovie(f, MakeMovie("movie.vob", "-map 1 -map 1 -map 1 -c:a:0 ac3 -b:a:0 192k -c:a:1 mp2 -b:a:1 224k -c:a:2 pcm_s16be -ac:a:2 2"))
        ' INPUT_FOLDER_TEMP is built with backslashes; swapping them for slashes gives a path the
        ' test process can open directly.
        Check(File.Exists(MOVIE(c).INPUT_FOLDER_TEMP.Replace("\", "/") & "movie.d2v"), "index written")
        Check(String.Join("|", f.comboAUDIO.Items.Cast(Of String)) = " T80 1_0ch 192K AC3| TC0 1ch 224K MPA| TA0 LPCM 48k 2ch WAV", String.Join("|", f.comboAUDIO.Items.Cast(Of String)))
        Check(MOVIE(c).INDEX_PICTURESIZE_X = 720 And MOVIE(c).INDEX_ASPECTRATIO = "16:9" And MOVIE(c).INDEX_MOVIE_TYPE = "PAL" And MOVIE(c).INDEX_ENDTYPE = "VIDEO", "index read")
        ' 640x368 is the preview of this 16:9 picture at the default width, and the preview
        ' control's own height must match it.
        Check(MOVIE(c).SCREEN_WIDTH = 640 And MOVIE(c).SCREEN_HEIGHT = 368 And f.previewSCREEN.Height = 368, "preview size " & MOVIE(c).SCREEN_WIDTH & "x" & MOVIE(c).SCREEN_HEIGHT)
        ' LENGTH is in milliseconds and FPS in thousandths, so 3 seconds at 25 fps gives 3000 and
        ' 25000; the delay comes from the index for the chosen track.
        Check(MOVIE(c).LENGTH = 3000 And MOVIE(c).FPS = 25000 And MOVIE(c).AUDIO_TRACK = "80" And MOVIE(c).AUDIO_DELAY = "-5", "length, rate and track")
        Check(f.bADD.Enabled And f.bOUT.Enabled And f.textMPG.Text = " movie.vob" And f.MenuPreview_MUTE.Enabled, "preview controls on")

        ' The AC3 track can be kept at its own bitrate; the MP3 choices set their own.
        Check(f.comboAUDIOTYPE.Items.Count = 4, "AC3 kept offered")
        ' Index 3 is the fourth entry, which is only offered when the chosen track is AC3; the
        ' MPA-only transport stream has three entries.
        f.comboAUDIOTYPE.SelectedIndex = 3
        Check(MOVIE(c).AUDIO_AC3 And MOVIE(c).AUDIO_BITRATE = 192 And f.textAUDIOTYPE.Text = "192", "AC3 kept")
        ' The current estimate is kept so the next check can show that it changes when the audio
        ' drops from 192 to 128.
        Dim bitrate As String = f.textBITRATE.Text
        f.comboAUDIOTYPE.SelectedIndex = 0
        Check(Not MOVIE(c).AUDIO_AC3 And MOVIE(c).AUDIO_BITRATE = 128 And f.textBITRATE.Text <> bitrate, "MP3 128 and a new estimate")
        ' Switching tracks changes the audio file's extension, the track id, the delay and the
        ' script's audio source filter together.
        f.comboAUDIO.SelectedIndex = 1
        Check(MOVIE(c).AUDIO_FILENAME.EndsWith(".mpa") And MOVIE(c).AUDIO_TRACK = "c0" And MOVIE(c).AUDIO_DELAY = "-10" And Script.Contains("NicMPG123Source"), "MPA track chosen")
        f.comboAUDIO.SelectedIndex = 2
        Check(MOVIE(c).AUDIO_FILENAME.EndsWith(".wav") And MOVIE(c).AUDIO_DELAY = "0" And Script.Contains("WAVSource"), "LPCM track chosen")
        CloseForm1()
    End Sub

    Sub InLoadsTransportStream()
        Dim f As Form1 = OpenForm1()
        ' A transport stream names its audio by PID, so the track here is 101 rather than a
        ' program stream id such as 80.
        LoadMovie(f, MakeMovie("movie.ts", "-map 1 -c:a mp2 -b:a 224k"))
        Check(MOVIE(c).INDEX_STREAMTYPE = 2 And MOVIE(c).INDEX_PICTURESIZE_Y = 576 And MOVIE(c).INDEX_FRAMERATE = 25, "transport index read " & MOVIE(c).INDEX_STREAMTYPE & " " & MOVIE(c).INDEX_PICTURESIZE_Y & " " & MOVIE(c).INDEX_FRAMERATE)
        Check(f.comboAUDIO.Items(0).ToString = " 101 1ch 224K MPA" And MOVIE(c).AUDIO_TRACK = "101", f.comboAUDIO.Items(0).ToString)
        ' With no AC3 track, the keep-AC3 entry is left out and three choices remain.
        Check(f.comboAUDIOTYPE.Items.Count = 3, "no AC3 to keep")
        CloseForm1()
    End Sub

    Sub InReadsTelecineAsFilm()
        Dim f As Form1 = OpenForm1()
        ' The source is 23.976 fps pictures carrying pulldown flags. It must be indexed as FILM
        ' with ENDVALUE 100, and the .d2v must record the field operation and a 24000/1001 rate,
        ' so FPS reads 23976 rather than the 29970 of telecined NTSC.
        LoadMovie(f, MakeTelecine())
        Dim index As String = File.ReadAllText(MOVIE(c).INPUT_FOLDER_TEMP.Replace("\", "/") & "telecine.d2v")
        Check(MOVIE(c).INDEX_ENDTYPE = "FILM" And MOVIE(c).INDEX_ENDVALUE = 100 And MOVIE(c).INDEX_MOVIE_TYPE = "FILM", "FILM share read")
        Check(index.Contains("Field_Operation=1") And index.Contains("Frame_Rate=23976 (24000/1001)") And MOVIE(c).FPS = 23976, "pulldown undone")
        CloseForm1()
    End Sub

    Sub InReusesIndex()
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3")
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, movieFile)
        Dim index As String = MOVIE(c).INPUT_FOLDER_TEMP.Replace("\", "/") & "movie.d2v"
        ' Write times are compared in UTC. The sleep of more than a second ensures that a
        ' rewritten index would show a later time, even on a file system with one-second
        ' timestamps.
        Dim written As Date = File.GetLastWriteTimeUtc(index)
        Threading.Thread.Sleep(1100)
        LoadMovie(f, movieFile)
        ' One audio entry after the second load also shows the combo is cleared before it is
        ' refilled, not appended to.
        Check(File.GetLastWriteTimeUtc(index) = written And f.comboAUDIO.Items.Count = 1, "index kept")
        CloseForm1()
    End Sub

    Sub StopWhileIndexing()
        ' Twenty seconds gives the indexer enough work that STOP can be pressed while it is still
        ' running.
        Dim movieFile As String = MakeMovie("movie.vob", "-map 1 -c:a ac3", seconds:=20)
        Dim f As Form1 = OpenForm1()
        AnswerFile(movieFile)
        f.bIN.PerformClick()
        ' bSTART reads STOP! only while the job runs, which is the cue to press it.
        Pump(Function() f.bSTART.Text = "STOP!")
        f.bSTART.PerformClick()
        ' bIN being enabled again marks the window as idle; at that point the movie's whole .TEMP
        ' folder must be gone.
        Pump(Function() f.bIN.Enabled)
        Check(Not Directory.Exists(movieFile & ".TEMP") And Not MovieLoaded And Not f.bADD.Enabled, "truncated index removed, idle again")
        CloseForm1()
    End Sub

    Sub SubtitlesFromDvd()
        Dim vob As String = MakeDvd()
        Dim f As Form1 = OpenForm1()
        ' The TEMP folder sits beside the VOB and is named after it with .TEMP added.
        Dim temp As String = vob & ".TEMP/"

        ' STOP while the subtitles are extracted removes what was written.
        AnswerFile(vob)
        f.bIN.PerformClick()
        ' Waiting for both the label and the STOP! caption makes sure the click below lands during
        ' subtitle extraction and not during another step.
        Pump(Function() f.labelPROGRESS.Text = "Extracting subtitles..." And f.bSTART.Text = "STOP!")
        f.bSTART.PerformClick()
        Pump(Function() f.bIN.Enabled)
        Check(Not File.Exists(temp & "subs.idx") And Not File.Exists(temp & "subs.temp") And Not MovieLoaded, "extraction stopped")

        LoadMovie(f, vob)
        ' The first entry is the no-subtitles choice, so the French stream, 01, sits at index 2.
        Check(String.Join("|", f.comboSUBS.Items.Cast(Of String)) = " No Subtitles Selected| Subtitle: 00 English [EN]| Subtitle: 01 French [FR]", String.Join("|", f.comboSUBS.Items.Cast(Of String)))
        f.comboSUBS.SelectedIndex = 2
        ' Choosing a subtitle track rebuilds the preview, so the test waits until the movie is
        ' loaded and shown again.
        Pump(Function() MovieLoaded And f.previewSCREEN.Visible)
        ' langidx in subs.idx holds the chosen stream, 1 for French, and the script gains a VobSub
        ' call.
        Check(MOVIE(c).SUBS_PRESENT And File.ReadAllText(temp & "subs.idx").Contains("langidx: 1") And Script.Contains("VobSub("), "French track chosen")
        ' Type index 1 is FORCE, and it is written into subs.idx as forced subs ON.
        f.comboSUBSTYPE.SelectedIndex = 1
        Check(MOVIE(c).SUBS_TYPE = "FORCE" And File.ReadAllText(temp & "subs.idx").Contains("forced subs: ON"), "forced subtitles")
        ' Index 0 turns subtitles off: the forced flag in subs.idx goes back to OFF and VobSub
        ' leaves the script.
        f.comboSUBS.SelectedIndex = 0
        Check(Not MOVIE(c).SUBS_PRESENT And File.ReadAllText(temp & "subs.idx").Contains("forced subs: OFF") And Not Script.Contains("VobSub("), "no subtitles")

        ' Per-PGC VOB files of one title set each find its IFO, which stays under its own name.
        Dim folder As String = Path.GetDirectoryName(vob)
        ' The title set's only VOB is renamed and copied to two per-PGC names. Both must find
        ' VTS_01_0.IFO, and loading them must neither rename nor remove it.
        File.Move(vob, Path.Combine(folder, "VTS_01_PGC_01_1.VOB"))
        File.Copy(Path.Combine(folder, "VTS_01_PGC_01_1.VOB"), Path.Combine(folder, "VTS_01_PGC_02_1.VOB"))
        For Each pgc As String In {"VTS_01_PGC_01_1.VOB", "VTS_01_PGC_02_1.VOB"}
            LoadMovie(f, Path.Combine(folder, pgc))
            Check(f.comboSUBS.Items.Count = 3, pgc & ": " & String.Join("|", f.comboSUBS.Items.Cast(Of String)))
        Next
        Check(File.Exists(Path.Combine(folder, "VTS_01_0.IFO")), "the title set's IFO kept")
        CloseForm1()
    End Sub

    Sub PictureSettings()
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, MakeMovie("movie.vob", "-map 1 -c:a ac3"))
        ' Width index 3 is 480, which gives a height of 272 for this 16:9 picture and is saved to
        ' the settings.
        f.comboWIDTH.SelectedIndex = 3
        Check(MOVIE(c).SCREEN_WIDTH = 480 And MOVIE(c).SCREEN_HEIGHT = 272 And f.previewSCREEN.Width = 480 And avi.NET.My.MySettings.Default.SCREEN_WIDTH = 480, "width 480: " & MOVIE(c).SCREEN_HEIGHT)
        ' pAR_MORE and pAR_LESS step the height by 8: 272 goes to 280, then down twice to 264.
        ' Meanwhile MCI's destination rectangle still reads 480 by 272.
        Raise(f.pAR_MORE, "OnMouseClick", Click)
        Check(MOVIE(c).SCREEN_HEIGHT = 280 And f.previewSCREEN.Height = 280 And Mci("WHERE MOVIE DESTINATION") = "0 0 480 272", "height up")
        Raise(f.pAR_LESS, "OnMouseClick", Click)
        Raise(f.pAR_LESS, "OnMouseClick", Click)
        Check(MOVIE(c).SCREEN_HEIGHT = 264 And f.previewSCREEN.Height = 264, "height down")
        ' The trims reach the script as padding values; leftadd follows the vertical trim, 12 at a
        ' trim of 8 and 8 at a trim of 4.
        Raise(f.pCUT_H_MORE, "OnMouseClick", Click)
        Raise(f.pCUT_V_MORE, "OnMouseClick", Click)
        Raise(f.pCUT_V_MORE, "OnMouseClick", Click)
        Check(f.lTrimH.Text = "4" And f.lTrimV.Text = "8" And Script.Contains("leftadd=12,rightadd=12,topadd=6,bottomadd=6"), "trims")
        Raise(f.pCUT_V_LESS, "OnMouseClick", Click)
        Check(f.lTrimV.Text = "4" And Script.Contains("leftadd=8"), "trim back")
        ' The slider value is multiplied by ten for UnFilter's first argument and for the saved
        ' setting, so 4 gives 40.
        f.tbSMOOTH.Value = 4
        Raise(f.tbSMOOTH, "OnMouseUp", Click)
        Check(Script.Contains("UnFilter(40,20)") And avi.NET.My.MySettings.Default.FILTER_SMOOTH = 40, "sharpen")
        ' A slider value of 0 still gives a threshold of 8 in the script and on the movie, and the
        ' height comes back to 272 from 264.
        f.tbAUTOCROP.Value = 0
        Raise(f.tbAUTOCROP, "OnMouseUp", Click)
        Check(Script.Contains("threshold=8,") And MOVIE(c).FILTER_AUTOCROP = 8 And MOVIE(c).SCREEN_HEIGHT = 272, "autocrop threshold")
        CloseForm1()
    End Sub

    Sub Deinterlace()
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, MakeMovie("movie.vob", "-map 1 -c:a ac3"))
        ' For a PAL source, ticking the box turns FieldDeinterlace on without asking anything.
        Raise(f.checkINTERLACED, "OnClick", EventArgs.Empty)
        Check(MOVIE(c).FILTER_DEINTERLACE And Script.Contains("FieldDeinterlace()"), "PAL deinterlaced without a question")

        ' A 24000/1001 program stream is indexed as FILM, so deinterlacing asks first; answering
        ' No leaves the box unticked and the filter off.
        LoadMovie(f, MakeMovie("film.vob", "-map 1 -c:a ac3", rate:="24000/1001"))
        Check(MOVIE(c).INDEX_MOVIE_TYPE = "FILM" And MOVIE(c).FPS = 23976, "FILM source")
        Dim asked As String = Nothing
        Answer(Of dialog_QUESTION)(Sub(d)
                                        asked = d.Label1.Text
                                        d.NO_Button.PerformClick()
                                    End Sub)
        Raise(f.checkINTERLACED, "OnClick", EventArgs.Empty)
        Check(asked.Contains("FILM") And Not f.checkINTERLACED.Checked And Not MOVIE(c).FILTER_DEINTERLACE, "FILM left alone on No")
        CloseForm1()
    End Sub

    Sub ForcedRatio()
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, MakeMovie("movie.vob", "-map 1 -c:a ac3"))
        Check(f.MenuPreview_RATIO.Text = "Force 16:9 input to 4:3", f.MenuPreview_RATIO.Text)
        Dim wide As Integer = MOVIE(c).SCREEN_HEIGHT
        ' Forcing 4:3 rewrites INDEX_ASPECTRATIO itself, so the preview grows taller. A second
        ' click restores 16:9, the original height and the menu text.
        f.MenuPreview_RATIO.PerformClick()
        Check(MOVIE(c).INDEX_ASPECTRATIO = "4:3" And MOVIE(c).SCREEN_HEIGHT > wide And f.previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT, "4:3 forced: " & wide & " " & MOVIE(c).SCREEN_HEIGHT)
        f.MenuPreview_RATIO.PerformClick()
        Check(MOVIE(c).INDEX_ASPECTRATIO = "16:9" And MOVIE(c).SCREEN_HEIGHT = wide And f.MenuPreview_RATIO.Text = "Force 16:9 input to 4:3", "16:9 again")
        CloseForm1()
    End Sub

    Sub RateBoxes()
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, MakeMovie("movie.vob", "-map 1 -c:a ac3", seconds:=20))
        ' Size index 1 is 350 MB. After it is picked the combo falls back to index 0, and the
        ' bitrate box shows 5120 as the estimate for this 20-second clip.
        f.comboSIZE.SelectedIndex = 1
        Check(f.textSIZE.Text = "350" And MOVIE(c).VIDEO_SIZE = 350 And MOVIE(c).CONVERSION_MODE = "SIZE" And f.textBITRATE.Text = "5120" And f.comboSIZE.SelectedIndex = 0, "350 MB")
        ' Leaving the box commits a typed size, and so does Enter (character 13); 9999 is clamped
        ' to 2040.
        f.textSIZE.Text = "5"
        Raise(f.textSIZE, "OnLeave", EventArgs.Empty)
        Check(MOVIE(c).VIDEO_SIZE = 5 And f.textBITRATE.Text = "1964", "5 MB re-estimated: " & f.textBITRATE.Text)
        f.textSIZE.Text = "9999"
        Raise(f.textSIZE, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Check(f.textSIZE.Text = "2040" And MOVIE(c).VIDEO_SIZE = 2040, "size clamped")
        ' Bitrate mode enables the bitrate box and disables the size box; a typed 50 is raised to
        ' 128.
        f.comboBITRATE.SelectedIndex = 2
        Check(MOVIE(c).VIDEO_BITRATE = 256 And MOVIE(c).CONVERSION_MODE = "BITRATE" And f.textBITRATE.Enabled And Not f.textSIZE.Enabled, "bitrate mode")
        f.textBITRATE.Text = "50"
        Raise(f.textBITRATE, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Check(f.textBITRATE.Text = "128" And MOVIE(c).VIDEO_BITRATE = 128, "bitrate clamped")
        ' Quantiser index 5 is 3.5, stored as 350 in hundredths, and this mode disables the
        ' bitrate box.
        f.comboQUANT.SelectedIndex = 5
        Check(f.textQUANT.Text = "3.5" And MOVIE(c).VIDEO_QUANT_XVID = 350 And MOVIE(c).CONVERSION_MODE = "QUANT" And Not f.textBITRATE.Enabled, "quantiser mode")
        CloseForm1()
    End Sub

    Sub PreviewControls()
        Dim f As Form1 = OpenForm1()
        LoadMovie(f, MakeMovie("movie.vob", "-map 1 -c:a ac3", seconds:=20))
        Check(Mci("STATUS MOVIE MODE") = "playing" And f.MenuPreview_PAUSE.Enabled And Not f.MenuPreview_PLAY.Enabled, "playing after load")
        f.MenuPreview_PAUSE.PerformClick()
        Check(Mci("STATUS MOVIE MODE") = "paused" And f.MenuPreview_PLAY.Enabled, "paused")
        f.MenuPreview_PLAY.PerformClick()
        Check(Mci("STATUS MOVIE MODE") = "playing" And f.MenuPreview_PAUSE.Enabled, "playing again")
        ' The position is in milliseconds; the check allows at or past 12000 because the movie
        ' keeps playing after the seek.
        f.tbPOSITION.Value = 12000
        Raise(f.tbPOSITION, "OnMouseUp", Click)
        Check(CInt(Mci("STATUS MOVIE POSITION")) >= 12000, "seek")
        f.MenuPreview_MIN.PerformClick()
        ' MCI volume runs from 0 to 1000; MIN gives 250 and MAX gives 1000, and the MAX value is
        ' also saved to the settings.
        Check(Mci("STATUS MOVIE VOLUME") = "250", "volume min")
        f.MenuPreview_MUTE.PerformClick()
        Check(Mci("STATUS MOVIE VOLUME") = "0", "mute")
        ' Changing the width rebuilds the preview, and the mute must carry over to the new MCI
        ' device.
        f.comboWIDTH.SelectedIndex = 3
        Check(Mci("STATUS MOVIE VOLUME") = "0", "mute kept by the rebuilt preview")
        f.MenuPreview_MAX.PerformClick()
        Check(Mci("STATUS MOVIE VOLUME") = "1000" And avi.NET.My.MySettings.Default.VOLUME = 1000, "volume max")
        ' lTIME is polled until it reads past ten seconds; the display then shows the length,
        ' source type, preview size and a quality factor.
        Pump(Function() f.lTIME.Text.StartsWith("0:00:1"))
        Check(f.lLENGTH.Text = "0:00:20" And f.lTYPE.Text = " PAL" And f.lSIZE.Text = MOVIE(c).SCREEN_WIDTH & "x" & MOVIE(c).SCREEN_HEIGHT And f.lQF.Text <> "", "movie display " & f.lLENGTH.Text & "|" & f.lTYPE.Text & "|" & f.lSIZE.Text & "|" & f.lQF.Text & "|" & f.lTIME.Text)
        CloseForm1()
    End Sub

End Module
