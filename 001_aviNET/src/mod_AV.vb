' Runs one movie's conversion stages: indexing the MPEG source with DGIndex, copying or converting
' its audio, encoding its video through a generated AviSynth script in one or two passes, and
' interleaving audio and video. Each long step runs on a worker thread while the calling thread
' polls the thread's state every 25 ms and calls Application.DoEvents, which keeps the form
' responsive. Every stage reads and writes the MOVIE(c) entry and the shared timing fields, and
' reports in ListBox1 by adding a status line and later replacing it with a completion line. After
' every wait, StopPressed or _Error makes the stage return early. Stages pass work to each other
' through files in INPUT_FOLDER_TEMP: the D2V index feeds the script, and Mux deletes the _V and
' _A intermediates at the end.
Imports System.IO
Imports System.Threading

Module mod_AV

    ''' <summary>
    ''' Form whose ListBox1, bSTART, TMprogress and textDISPLAY every stage updates; it must be
    ''' assigned before any stage runs, or the first access raises NullReferenceException, which the
    ''' Catch blocks pass to GlobalErrorHandler.
    ''' </summary>
    Public MainForm As Form1
    ''' <summary>
    ''' Each thread field holds a worker only while its stage waits on it, and is set back to
    ''' Nothing once the thread reports Stopped.
    ''' </summary>
    Private AUDIO_THREAD As Thread
    Private VIDEO_THREAD As Thread
    Private MUX_THREAD As Thread

    Public ReDirectText As String

    ''' <summary>
    ''' Launches DGIndex on the source MPEG to produce the D2V index in the temp folder, then waits
    ''' for it while watching for Stop or an error.
    ''' </summary>
    Public Sub IndexPreviewTHREAD()
        Try
            ' An index already in the temp folder is reused, so running this again for the same
            ' movie starts no second DGIndex.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V) = True Then Exit Sub

            If Directory.Exists(MOVIE(c).INPUT_FOLDER_TEMP) = False Then Directory.CreateDirectory(MOVIE(c).INPUT_FOLDER_TEMP)

            ' Quotes wrap each path so that spaces in folder or file names survive as one
            ' command-line argument.
            Dim MPG As String = Chr(34) & MOVIE(c).INPUT_FOLDER + MOVIE(c).INPUT_FILE_MPG & Chr(34)
            ' The output name is the D2V file name with its extension removed, placed in the temp
            ' folder.
            Dim OUT As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP + Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & Chr(34)

            Dim pSTART As New Process()
            ' With UseShellExecute True, a relative FileName is looked up in WorkingDirectory, so
            ' the tool must sit in a Files folder under the application's startup path.
            pSTART.StartInfo.FileName = "Files\DGIndex.exe"
            pSTART.StartInfo.WorkingDirectory = Application.StartupPath
            pSTART.StartInfo.Arguments = "-FO=0 -OM=2 -SD=" & Chr(34) & " -AIF=" & MPG & " -OF=" & OUT & " -HIDE -Exit"
            pSTART.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            pSTART.StartInfo.UseShellExecute = True
            pSTART.StartInfo.RedirectStandardOutput = False

            pSTART.Start()
            Thread.Sleep(100)
            Application.DoEvents()

            ' Polls every 100 ms and pumps messages so the form stays live; leaving on Stop or
            ' error does not end DGIndex by itself.
            Do Until pSTART.HasExited = True
                Thread.Sleep(100)
                Application.DoEvents()

                If StopPressed = True Or _Error = True Then Exit Do
            Loop

            Thread.Sleep(100)
            Application.DoEvents()

            ' Only a DGIndex still running after Stop or an error is killed; a process that exited
            ' normally is just disposed.
            If (StopPressed = True Or _Error = True) AndAlso pSTART.HasExited = False Then
                pSTART.Kill()
            End If

            MPG = Nothing
            OUT = Nothing
            pSTART.Dispose()
            pSTART = Nothing
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the audio route from the extension of AUDIO_FILENAME; any other extension, or none,
    ''' leaves the audio untouched.
    ''' </summary>
    Public Sub ConvertAudio()

        If MOVIE(c).AUDIO_PRESENT = False Then Exit Sub

        Select Case Path.GetExtension(MOVIE(c).AUDIO_FILENAME)

            Case ".ac3" : inputAC3()
            Case ".mpa" : inputMPA()
            Case ".wav" : inputPCM()
        End Select
    End Sub

    Private Sub inputAC3()
        Try
            ' AUDIO_AC3 True keeps the AC3 stream as _A.ac3; otherwise it goes through WAV and
            ' normalisation to _A.mp3. Old outputs are deleted first because File.Copy without
            ' overwrite fails if the target exists.
            If MOVIE(c).AUDIO_AC3 = True Then
                'COPY AC3
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "_A.ac3") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "_A.ac3")
                MainForm.ListBox1.Items.Add("AUDIO: Copying AC3 File...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                _sTimeA = DateTime.Now
                ' The start button shows "WAIT!" and is disabled only for the copy, then goes back
                ' to "STOP!" once the copy thread has stopped.
                MainForm.bSTART.Text = "WAIT!"
                MainForm.bSTART.Enabled = False
                AUDIO_THREAD = New Thread(AddressOf CopyAC3_AC3)
                AUDIO_THREAD.Start()
                ' Sleep plus DoEvents keeps the form repainting and handling clicks while the copy
                ' thread works.
                Do Until AUDIO_THREAD.ThreadState = ThreadState.Stopped
                    Thread.Sleep(25)
                    Application.DoEvents()
                Loop
                MainForm.bSTART.Text = "STOP!"
                MainForm.bSTART.Enabled = True
                AUDIO_THREAD = Nothing
                ' On Stop or error the method returns with the "Copying" line still showing and
                ' DURATION_AUDIO left as it was.
                If StopPressed = True Or _Error = True Then Exit Sub
                _eTimeA = DateTime.Now
                _dTime = _eTimeA.Subtract(_sTimeA)
                ' Hours, minutes and seconds are each padded to two digits, e.g. 1 min 5 s gives
                ' "00:01:05"; TimeSpan.Hours drops whole days, so 25 hours shows as "01".
                MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") + ":" + _dTime.Minutes.ToString("0#") + ":" + _dTime.Seconds.ToString("0#")
                ' Removes the in-progress line just added, so each stage leaves one completion
                ' line in the list.
                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                MainForm.ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
            Else
                'CONVERT AC3
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "_A.wav") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "_A.wav")
                MainForm.ListBox1.Items.Add("AUDIO: Converting AC3 to WAV...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                _sTimeA = DateTime.Now
                ' _sTimeA is set once before the first of three chained steps, so the reported
                ' audio time covers the AC3-to-WAV, normalise and WAV-to-MP3 steps together.
                AUDIO_THREAD = New Thread(AddressOf ConvertAC3_WAV)
                AUDIO_THREAD.Start()
                Do Until AUDIO_THREAD.ThreadState = ThreadState.Stopped
                    Thread.Sleep(25)
                    Application.DoEvents()
                Loop
                AUDIO_THREAD = Nothing
                If StopPressed = True Or _Error = True Then Exit Sub

                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                MainForm.ListBox1.Items.Add("AUDIO: Normalising WAV...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                ' Normalisation starts only after the WAV conversion thread has stopped.
                AUDIO_THREAD = New Thread(AddressOf NormaliseWAV)
                AUDIO_THREAD.Start()
                Do Until AUDIO_THREAD.ThreadState = ThreadState.Stopped
                    Thread.Sleep(25)
                    Application.DoEvents()
                Loop
                AUDIO_THREAD = Nothing
                If StopPressed = True Or _Error = True Then Exit Sub

                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                ' The stale MP3 is deleted only here, just before the encoder thread that creates
                ' it starts.
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "_A.mp3") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "_A.mp3")
                MainForm.ListBox1.Items.Add("AUDIO: Converting WAV to MP3...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                AUDIO_THREAD = New Thread(AddressOf ConvertWAV_MP3)
                AUDIO_THREAD.Start()
                Do Until AUDIO_THREAD.ThreadState = ThreadState.Stopped
                    Thread.Sleep(25)
                    Application.DoEvents()
                Loop
                AUDIO_THREAD = Nothing
                If StopPressed = True Or _Error = True Then Exit Sub
                _eTimeA = DateTime.Now
                _dTime = _eTimeA.Subtract(_sTimeA)
                MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") + ":" + _dTime.Minutes.ToString("0#") + ":" + _dTime.Seconds.ToString("0#")
                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                MainForm.ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
            End If
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on AUDIO_THREAD; if the named AC3 is not in the temp folder, nothing is copied and no
    ''' error is reported.
    ''' </summary>
    Private Sub CopyAC3_AC3()
        Try
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).AUDIO_FILENAME) = True Then File.Copy(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).AUDIO_FILENAME, MOVIE(c).INPUT_FOLDER_TEMP + "_A.ac3")
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Single-step route for MPA input: one worker converts it to _A.mp3, and the elapsed time is
    ''' shown as the audio duration.
    ''' </summary>
    Private Sub inputMPA()
        Try
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "_A.mp3") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "_A.mp3")
            MainForm.ListBox1.Items.Add("AUDIO: Converting MPA to MP3...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()

            _sTimeA = DateTime.Now
            AUDIO_THREAD = New Thread(AddressOf ConvertMPA_MP3)
            AUDIO_THREAD.Start()
            Do Until AUDIO_THREAD.ThreadState = ThreadState.Stopped
                Thread.Sleep(25)
                Application.DoEvents()
            Loop
            AUDIO_THREAD = Nothing
            If StopPressed = True Or _Error = True Then Exit Sub
            _eTimeA = DateTime.Now
            _dTime = _eTimeA.Subtract(_sTimeA)
            MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") + ":" + _dTime.Minutes.ToString("0#") + ":" + _dTime.Seconds.ToString("0#")

            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as inputMPA for WAV input, producing _A.mp3 with ConvertPCM_MP3 as the worker.
    ''' </summary>
    Private Sub inputPCM()
        Try
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "_A.mp3") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "_A.mp3")
            MainForm.ListBox1.Items.Add("AUDIO: Converting PCM to MP3...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()

            _sTimeA = DateTime.Now
            AUDIO_THREAD = New Thread(AddressOf ConvertPCM_MP3)
            AUDIO_THREAD.Start()
            Do Until AUDIO_THREAD.ThreadState = ThreadState.Stopped
                Thread.Sleep(25)
                Application.DoEvents()
            Loop
            AUDIO_THREAD = Nothing
            If StopPressed = True Or _Error = True Then Exit Sub
            _eTimeA = DateTime.Now
            _dTime = _eTimeA.Subtract(_sTimeA)
            MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") + ":" + _dTime.Minutes.ToString("0#") + ":" + _dTime.Seconds.ToString("0#")

            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CODEC_ONEPASS True runs one encoding pass; False runs a first and second pass.
    ''' </summary>
    Public Sub ConvertVideo()

        Select Case MOVIE(c).CODEC_ONEPASS

            Case False : VideoConvert_MULTIPASS()
            Case True : VideoConvert_SINGLEPASS()
        End Select

    End Sub

    ''' <summary>
    ''' Writes the AviSynth script, sets up the codec for one pass, then runs the encoder thread and
    ''' records its duration and speed.
    ''' </summary>
    Private Sub VideoConvert_SINGLEPASS()
        Try
            SynthConvert()
            If StopPressed = True Or _Error = True Then Exit Sub

            MainForm.ListBox1.Items.Add("VIDEO: Encoding Pass 1/1...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            ' A FOURCC other than "XVID" or "DIVX" skips codec setup, yet ConvertVideoTHREAD is
            ' still started below.
            Select Case MOVIE(c).FOURCC

                Case "XVID" : XVID_SINGLEPASS(MOVIE(c).ADVANCED)
                Case "DIVX" : DIVX_SINGLEPASS(MOVIE(c).ADVANCED)
            End Select
            If StopPressed = True Or _Error = True Then Exit Sub

            VIDEO_THREAD = New Thread(AddressOf ConvertVideoTHREAD)
            VIDEO_THREAD.Start()
            ' TMprogress fires every 2000 ms while the encoder runs; it is turned off and
            ' textDISPLAY cleared once the thread stops.
            MainForm.TMprogress.Interval = 2000
            MainForm.TMprogress.Enabled = True
            Do Until VIDEO_THREAD.ThreadState = ThreadState.Stopped
                Thread.Sleep(25)
                Application.DoEvents()
            Loop
            MainForm.TMprogress.Enabled = False
            MainForm.textDISPLAY.Text = String.Empty
            VIDEO_THREAD = Nothing
            If StopPressed = True Or _Error = True Then Exit Sub

            ' _dTime and FPS are read here but not assigned in this method, so the figures shown
            ' are whatever the encoding run last left in them.
            MOVIE(c).DURATION_VIDEO = _dTime.Hours.ToString("0#") + ":" + _dTime.Minutes.ToString("0#") + ":" + _dTime.Seconds.ToString("0#")
            MOVIE(c).DURATION_FPS0 = FPS

            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "] SPEED: " & MOVIE(c).DURATION_FPS0 & "FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Two-pass encode: one script, then pass 1 and pass 2, each with its own codec setup, encoder
    ''' thread, duration and speed line.
    ''' </summary>
    Private Sub VideoConvert_MULTIPASS()
        Try
            SynthConvert()
            If StopPressed = True Or _Error = True Then Exit Sub

            MainForm.ListBox1.Items.Add("VIDEO: Encoding Pass 1/2...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            Select Case MOVIE(c).FOURCC

                Case "XVID" : XVID_MULTIPASS_1(MOVIE(c).ADVANCED)
                Case "DIVX" : DIVX_MULTIPASS_1(MOVIE(c).ADVANCED)
            End Select
            If StopPressed = True Or _Error = True Then Exit Sub

            VIDEO_THREAD = New Thread(AddressOf ConvertVideoTHREAD)
            VIDEO_THREAD.Start()
            MainForm.TMprogress.Interval = 2000
            MainForm.TMprogress.Enabled = True
            Do Until VIDEO_THREAD.ThreadState = ThreadState.Stopped
                Thread.Sleep(25)
                Application.DoEvents()
            Loop
            MainForm.TMprogress.Enabled = False
            MainForm.textDISPLAY.Text = String.Empty
            VIDEO_THREAD = Nothing
            If StopPressed = True Or _Error = True Then Exit Sub
            MOVIE(c).DURATION_VIDEO = _dTime.Hours.ToString("0#") + ":" + _dTime.Minutes.ToString("0#") + ":" + _dTime.Seconds.ToString("0#")
            ' Speed is frames over elapsed seconds minus one, plus one, e.g. 3000 frames in 61 s
            ' gives 3000/60+1 = 51 FPS; at exactly 1 s the divisor is zero and CInt raises
            ' OverflowException, handled by the Catch.
            MOVIE(c).DURATION_FPS1 = CInt((MOVIE(c).FRAMES / (_dTime.TotalSeconds - 1)) + 1)

            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "] SPEED: " & MOVIE(c).DURATION_FPS1 & "FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()

            ' Pass 2 starts only after pass 1 completed without Stop or error, and it reuses the
            ' script written by SynthConvert.
            MainForm.ListBox1.Items.Add("VIDEO: Encoding Pass 2/2...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            Select Case MOVIE(c).FOURCC

                Case "XVID" : XVID_MULTIPASS_2(MOVIE(c).ADVANCED)
                Case "DIVX" : DIVX_MULTIPASS_2(MOVIE(c).ADVANCED)
            End Select
            If StopPressed = True Or _Error = True Then Exit Sub

            VIDEO_THREAD = New Thread(AddressOf ConvertVideoTHREAD)
            VIDEO_THREAD.Start()
            MainForm.TMprogress.Interval = 2000
            MainForm.TMprogress.Enabled = True
            Do Until VIDEO_THREAD.ThreadState = ThreadState.Stopped
                Thread.Sleep(25)
                Application.DoEvents()
            Loop
            MainForm.TMprogress.Enabled = False
            MainForm.textDISPLAY.Text = String.Empty
            VIDEO_THREAD = Nothing
            If StopPressed = True Or _Error = True Then Exit Sub

            MOVIE(c).DURATION_VIDEO = _dTime.Hours.ToString("0#") + ":" + _dTime.Minutes.ToString("0#") + ":" + _dTime.Seconds.ToString("0#")
            ' Same speed formula as pass 1, stored separately in DURATION_FPS2 so both passes'
            ' speeds are kept.
            MOVIE(c).DURATION_FPS2 = CInt((MOVIE(c).FRAMES / (_dTime.TotalSeconds - 1)) + 1)

            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "] SPEED: " & MOVIE(c).DURATION_FPS2 & "FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Interleaves the encoded video and audio on MUX_THREAD, then deletes the intermediate files
    ''' in the temp folder.
    ''' </summary>
    Public Sub Mux()
        Try
            MainForm.ListBox1.Items.Add("MOVIE: Interleaving A/V...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()

            MUX_THREAD = New Thread(AddressOf MuxTHREAD)
            MUX_THREAD.Start()
            Do Until MUX_THREAD.ThreadState = ThreadState.Stopped
                Thread.Sleep(25)
                Application.DoEvents()
            Loop
            MUX_THREAD = Nothing
            _eTimeV = DateTime.Now
            ' _dTime is set from _sTimeV before the Stop check, so it holds the time since _sTimeV
            ' even when muxing was stopped.
            _dTime = _eTimeV.Subtract(_sTimeV)
            If StopPressed = True Or _Error = True Then Exit Sub

            ' The "Interleaving" line is removed with no completion line put in its place.
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)

            ' Only _V.avi, _A.mp3 and _A.ac3 are deleted, and each only if it exists.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "_V.avi") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "_V.avi")
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "_A.mp3") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "_A.mp3")
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "_A.ac3") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "_A.ac3")
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the AviSynth script that the encoder reads: it loads the plugins, opens the D2V
    ''' index, then applies optional field selection, deinterlacing, cropping, resizing, smoothing
    ''' and subtitles.
    ''' </summary>
    Private Sub SynthConvert()
        Try
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_AVS) = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_AVS)
            Dim sw As StreamWriter = File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_AVS)
            ' Plugins load at the top because AviSynth needs a plugin loaded before a later line
            ' calls its filter; each optional plugin is loaded under the same condition as the
            ' filter it serves.
            sw.WriteLine("LoadPlugin(" & Chr(34) & Application.StartupPath & "\Files\DGDecode.dll" & Chr(34) & ")")
            sw.WriteLine("LoadPlugin(" & Chr(34) & Application.StartupPath & "\Filters\AutoCrop.dll" & Chr(34) & ")")
            If MOVIE(c).FILTER_DEINTERLACE = True Then sw.WriteLine("LoadPlugin(" & Chr(34) & Application.StartupPath & "\Filters\Decomb.dll" & Chr(34) & ")")
            If MOVIE(c).FILTER_SMOOTH <> 0 Then sw.WriteLine("LoadPlugin(" & Chr(34) & Application.StartupPath & "\Filters\UnFilter.dll" & Chr(34) & ")")
            If MOVIE(c).SUBS_PRESENT = True Then sw.WriteLine("LoadPlugin(" & Chr(34) & Application.StartupPath & "\Filters\VSFilter.dll" & Chr(34) & ")")
            ' Reads the index from the temp folder, so DGIndex must already have written
            ' INPUT_FILE_D2V there.
            sw.WriteLine("MPEG2Source(" & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_D2V & Chr(34) & ")")
            ' SelectEven keeps frames 0, 2, 4 and so on, halving the frame count for double-frame
            ' HDTV sources.
            If MOVIE(c).INDEX_HDTV_DOUBLEFRAME = True Then sw.WriteLine("SelectEven()")
            If MOVIE(c).FILTER_DEINTERLACE = True Then sw.WriteLine("FieldDeinterlace(chroma=true)")
            ' Crop edges snap to multiples of 4, and the horizontal and vertical cut values are
            ' added to both opposite sides equally.
            sw.WriteLine("autocrop(mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(c).FILTER_AUTOCROP.ToString & ",samplestartframe=0,leftadd=" & MOVIE(c).SCREEN_CUT_HORIZONTAL & ",rightadd=" & MOVIE(c).SCREEN_CUT_HORIZONTAL & ",topadd=" & MOVIE(c).SCREEN_CUT_VERTICAL & ",bottomadd=" & MOVIE(c).SCREEN_CUT_VERTICAL & ")")
            ' A target width below the source picture width uses bicubic, anything else uses
            ' Lanczos, e.g. 640 from 720 gives BicubicResize while 720 from 720 gives
            ' LanczosResize.
            Select Case MOVIE(c).SCREEN_WIDTH

                Case Is < MOVIE(c).INDEX_PICTURESIZE_X : sw.WriteLine("BicubicResize(" & MOVIE(c).SCREEN_WIDTH & "," & MOVIE(c).SCREEN_HEIGHT & ")")
                Case Else : sw.WriteLine("LanczosResize(" & MOVIE(c).SCREEN_WIDTH & "," & MOVIE(c).SCREEN_HEIGHT & ")")
            End Select
            ' The second value is half the first in whole numbers: 10 gives "UnFilter(10,5)", 5
            ' gives "UnFilter(5,2)".
            If MOVIE(c).FILTER_SMOOTH <> 0 Then sw.WriteLine("UnFilter(" & MOVIE(c).FILTER_SMOOTH.ToString & "," & (MOVIE(c).FILTER_SMOOTH \ 2).ToString & ")")
            ' Subtitles come from subs.idx in the temp folder and are drawn last, after resizing,
            ' so they are not scaled.
            If MOVIE(c).SUBS_PRESENT = True Then sw.WriteLine("VobSub(" & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx" & Chr(34) & ")")
            ' Flush and Close write the whole script to disk before the encoder thread reads the
            ' file.
            sw.Flush()
            sw.Close()
            sw = Nothing
        Catch ex As Exception
            modCHECKS.GlobalErrorHandler(ex)
        End Try
    End Sub

End Module
