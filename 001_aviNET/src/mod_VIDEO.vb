''' <summary>
''' Encodes the current MOVIE(c) entry's video and then joins it with its audio, by running the
''' external tools avs2avi.exe and DivXMux.exe on worker threads while the UI thread polls each
''' thread and keeps pumping messages. ConvertVideo picks one or two passes. Each pass calls
''' SynthCONVERT, then the codec setup for the pass, then ConvertVideo_THREAD, which writes the
''' temporary "_V.avi" and stores the elapsed time in _dTime. MuxAV then moves that file to the
''' output, or muxes it with "_A.mp3" or "_A.ac3" on a second thread. StopPressed and _Error are
''' checked after every step, and any set flag ends the run early.
''' </summary>
Module mod_VIDEO

    '#######################################################################
    ' VIDEO Management 
    '#######################################################################

    Public MainForm As Form1
    ''' <summary>
    ''' Each holds the worker thread that the UI thread is polling and is reset to Nothing once that
    ''' thread reaches Stopped.
    ''' </summary>
    Private VIDEO_THREAD, MUX_THREAD As Threading.Thread
    
    ''' <summary>
    ''' Overwritten on every read, so it holds only the latest line avs2avi wrote to standard
    ''' output.
    ''' </summary>
    Public ReDirectText As String

    ''' <summary>
    ''' A CODEC_ONEPASS of False selects the two-pass path.
    ''' </summary>
    Public Sub ConvertVideo()
        Select Case MOVIE(c).CODEC_ONEPASS
            Case False : VideoConvert_MULTIPASS()
            Case True : VideoConvert_SINGLEPASS()
        End Select
    End Sub

    ''' <summary>
    ''' Runs one encoder pass, then records its duration and speed in MOVIE(c).
    ''' </summary>
    Private Sub VideoConvert_SINGLEPASS()
        Try
            '------------------------------------------------------- Generate AVS
            SynthCONVERT()
            ' If SynthCONVERT raised a flag, nothing is launched and the list gets no pass entry.
            If StopPressed Or _Error Then Exit Sub
            '------------------------------------------------------- PASS 1
            MainForm.ListBox1.Items.Add("VIDEO: Encoding Pass 1/1...")
            ' Setting TopIndex to the last item scrolls the list so the newest message is visible.
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            ' Only "XVID" and "DIVX" get codec setup; any other FOURCC skips setup but is still
            ' passed to avs2avi by the worker thread.
            Select Case MOVIE(c).FOURCC
                Case "XVID" : XVID_SINGLEPASS(MOVIE(c).ADVANCED)
                Case "DIVX" : DIVX_SINGLEPASS(MOVIE(c).ADVANCED)
            End Select
            If StopPressed Or _Error Then Exit Sub
            '------------------------------------------------------- Start convert thread
            VIDEO_THREAD = New Threading.Thread(AddressOf ConvertVideo_THREAD)
            VIDEO_THREAD.Start()
            '------------------------------------------------------- Referesh process info 
            MainForm.TMprogress.Interval = 2000
            ' The timer and panel show progress while the worker runs and are switched off once it
            ' stops.
            MainForm.TMprogress.Enabled = True
            MainForm.labelPROGRESS.Text = "Initialising 'Single Pass' Video Encode"
            MainForm.panelPROGRESS.Visible = True
            '------------------------------------------------------- Wait for threads to finish...
            While VIDEO_THREAD.ThreadState <> Threading.ThreadState.Stopped
                ' Blocks this sub until the worker stops, while the 25 ms sleep plus DoEvents
                ' keeps the form repainting and the progress timer ticking.
                Threading.Thread.Sleep(25) : Application.DoEvents()
            End While
            MainForm.panelPROGRESS.Visible = False
            MainForm.TMprogress.Enabled = False
            VIDEO_THREAD = Nothing
            '-------------------------------------------------------
            If StopPressed Or _Error Then Exit Sub
            '------------------------------------------------------- update fileinfo
            With MOVIE(c)
                ' Uses the Hours, Minutes and Seconds parts of the time measured by
                ' ConvertVideo_THREAD, so 1 h 2 min 5 s gives "01:02:05".
                .DURATION_VIDEO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
            End With
            ' The single pass stores FPS, whereas the two-pass path computes its rate from FRAMES
            ' and _dTime.
            MOVIE(c).DURATION_FPS0 = FPS
            '------------------------------------------------------- update output info
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            ' The RemoveAt above drops the newest list item, normally the "Encoding Pass" entry,
            ' so this completion line takes its place.
            MainForm.ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "] SPEED: " & MOVIE(c).DURATION_FPS0 & "FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            '-------------------------------------------------------
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs two encoder passes in turn, each with its own codec setup and worker thread. Pass 1's
    ''' speed is kept in DURATION_FPS1 and pass 2's in DURATION_FPS2, while DURATION_VIDEO ends up
    ''' holding pass 2's time.
    ''' </summary>
    Private Sub VideoConvert_MULTIPASS()
        Try
            '------------------------------------------------------- Generate AVS
            SynthCONVERT()
            ' A flag raised by SynthCONVERT stops the run before either pass starts.
            If StopPressed Or _Error Then Exit Sub
            '------------------------------------------------------- PASS 1
            MainForm.ListBox1.Items.Add("VIDEO: Encoding Pass 1/2...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            Select Case MOVIE(c).FOURCC
                Case "XVID" : XVID_MULTIPASS_1(MOVIE(c).ADVANCED)
                Case "DIVX" : DIVX_MULTIPASS_1(MOVIE(c).ADVANCED)
            End Select
            ' A flag raised during pass 1 setup exits before the panel has been shown, so nothing
            ' needs hiding.
            If StopPressed Or _Error Then Exit Sub
            '------------------------------------------------------- Start convert thread
            VIDEO_THREAD = New Threading.Thread(AddressOf ConvertVideo_THREAD)
            VIDEO_THREAD.Start()
            '------------------------------------------------------- Referesh process info 
            MainForm.TMprogress.Interval = 2000
            MainForm.TMprogress.Enabled = True
            MainForm.labelPROGRESS.Text = "Initialising First Pass of Video Encode"
            MainForm.panelPROGRESS.Visible = True
            '------------------------------------------------------- Wait for threads to finish...
            While VIDEO_THREAD.ThreadState <> Threading.ThreadState.Stopped
                Threading.Thread.Sleep(25) : Application.DoEvents()
            End While
            MainForm.TMprogress.Enabled = False
            ' The progress panel stays visible between passes and is hidden after pass 2, or here
            ' when the run stops.
            MainForm.labelPROGRESS.Text = "Initialising Second Pass of Video Encode"
            VIDEO_THREAD = Nothing
            '-------------------------------------------------------
            If StopPressed Or _Error Then MainForm.panelPROGRESS.Visible = False : Exit Sub
            '------------------------------------------------------- update fileinfo
            With MOVIE(c)
                .DURATION_VIDEO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
            End With
            ' Rate is frames / (seconds - 1) + 1, e.g. 3000 frames over 61 s gives 3000/60 + 1 =
            ' 51. A pass of two seconds or less counts as one second, so the divisor is never zero.
            MOVIE(c).DURATION_FPS1 = CInt(MOVIE(c).FRAMES / Math.Max(_dTime.TotalSeconds - 1, 1) + 1)
            '------------------------------------------------------- update output info
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "] SPEED: " & MOVIE(c).DURATION_FPS1 & "FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            '-------------------------------------------------------
            '------------------------------------------------------- PASS 2
            MainForm.ListBox1.Items.Add("VIDEO: Encoding Pass 2/2...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            ' Pass 2 setup is chosen by FOURCC in the same way as pass 1, and an unknown FOURCC
            ' again gets no setup.
            Select Case MOVIE(c).FOURCC
                Case "XVID" : XVID_MULTIPASS_2(MOVIE(c).ADVANCED)
                Case "DIVX" : DIVX_MULTIPASS_2(MOVIE(c).ADVANCED)
            End Select
            ' The panel left visible after pass 1 must be hidden on this early exit.
            If StopPressed Or _Error Then MainForm.panelPROGRESS.Visible = False : Exit Sub
            '------------------------------------------------------- Start convert thread
            VIDEO_THREAD = New Threading.Thread(AddressOf ConvertVideo_THREAD)
            VIDEO_THREAD.Start()
            '------------------------------------------------------- Referesh process info 
            MainForm.TMprogress.Interval = 2000
            ' The label is not reset, so it keeps the "Second Pass" text set after pass 1.
            MainForm.TMprogress.Enabled = True
            '------------------------------------------------------- Wait for threads to finish...
            While VIDEO_THREAD.ThreadState <> Threading.ThreadState.Stopped
                Threading.Thread.Sleep(25) : Application.DoEvents()
            End While
            MainForm.panelPROGRESS.Visible = False
            MainForm.TMprogress.Enabled = False
            VIDEO_THREAD = Nothing
            '--------------------------------------------------------------------- update fileinfo
            If StopPressed Or _Error Then Exit Sub
            With MOVIE(c)
                .DURATION_VIDEO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
            End With
            ' Stored apart from DURATION_FPS1, so both passes' speeds are kept.
            MOVIE(c).DURATION_FPS2 = CInt(MOVIE(c).FRAMES / Math.Max(_dTime.TotalSeconds - 1, 1) + 1)
            '------------------------------------------------------- update output info
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "] SPEED: " & MOVIE(c).DURATION_FPS2 & "FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            '---------------------------------------------------------------------
            '
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
        '
    End Sub

    ''' <summary>
    ''' Runs avs2avi on the script named by INPUT_FILE_AVS, writing the temporary "_V.avi" with the
    ''' FOURCC codec, and times the run into _dTime for the caller to read. Both paths are wrapped
    ''' in Chr(34) quotes so that spaces survive in the argument string.
    ''' </summary>
    Public Sub ConvertVideo_THREAD()
        Try
            '-------------------------------------------
            Dim sFILE As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS & Chr(34)
            ' INPUT_FOLDER_TEMP is joined to the names with no separator added, so it must already
            ' end in whatever separator or prefix the names need. MuxAV builds the same "_V.avi"
            ' path.
            Dim dFILE As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & Chr(34)
            '-------------------------------------------
            Dim cAVS2AVI As New Process
            '-------------------------------------------
            cAVS2AVI.StartInfo.FileName = "Files\avs2avi.exe"
            cAVS2AVI.StartInfo.WorkingDirectory = Application.StartupPath
            cAVS2AVI.StartInfo.Arguments = (sFILE & " " & dFILE & " -p 0 -c " & MOVIE(c).FOURCC & " -f -w")
            cAVS2AVI.StartInfo.CreateNoWindow = True
            ' UseShellExecute must be False for RedirectStandardOutput to be allowed.
            cAVS2AVI.StartInfo.UseShellExecute = False
            cAVS2AVI.StartInfo.RedirectStandardOutput = True
            cAVS2AVI.Start()
            '-------------------------------------------
            'REDIRECT THE OUTPUT TO the few stuff we're after
            '-------------------------------------------
            '-------- Set StartTime
            cAVS2AVI.WaitForExit(1000)
            ' The up-to-one-second wait plus 100 ms falls before _sTimeV is set, so this start-up
            ' time is left out of _dTime.
            Threading.Thread.Sleep(100) : Application.DoEvents()
            '
            _sTimeV = Date.Now
            ' Each turn reads one output line and then sleeps 50 ms, and a stop or error leaves
            ' the loop while the tool may still be running.
            Do Until cAVS2AVI.HasExited = True
                ' ReadLine waits until the tool writes a line or closes its output, and returns
                ' Nothing at end of stream.
                ReDirectText = cAVS2AVI.StandardOutput.ReadLine
                Application.DoEvents()
                Threading.Thread.Sleep(50)
                Application.DoEvents()
                If StopPressed Or _Error Then Exit Do
            Loop
            '-------- Set EndTime
            _eTimeV = Date.Now
            ' After a stop this holds only the partial time, which the callers do not use because
            ' they exit on the flags.
            _dTime = _eTimeV.Subtract(_sTimeV)
            '-------------------------------------------------------
            If (StopPressed Or _Error) Then
                ' The tool is killed only on stop or error and only if it is still running.
                If cAVS2AVI.HasExited = False Then cAVS2AVI.Kill()
            End If
            '------------------------------------------------------- release
            cAVS2AVI.Dispose()
            sFILE = Nothing : dFILE = Nothing : cAVS2AVI = Nothing
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the encoded video at OUTPUT_FOLDER &amp; OUTPUT_FILE_AVI. ConvertVideo must already
    ''' have produced "_V.avi".
    ''' </summary>
    Public Sub MuxAV()
        Try
            '-------------------------------------------------------
            If MOVIE(c).AUDIO_PRESENT = False Then
                ' File.Move throws if the target exists, so any earlier output is deleted first.
                If System.IO.File.Exists(MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI) Then System.IO.File.Delete(MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI)
                ' With no audio, the temporary video is moved to the output without muxing.
                System.IO.File.Move(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi", MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI)
            Else
                '------------------------------------------------------- Referesh process info 
                MainForm.ListBox1.Items.Add("MOVIE: Interleaving A/V...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()

                '------------------------------------------------------- Start Mux thread
                MUX_THREAD = New Threading.Thread(AddressOf MuxAV_THREAD)
                ' MUX_THREAD is polled the same way as VIDEO_THREAD, so the UI stays responsive
                ' while DivXMux runs.
                MUX_THREAD.Start()
                '------------------------------------------------------- Wait for threads to finish...
                While MUX_THREAD.ThreadState <> Threading.ThreadState.Stopped
                    Threading.Thread.Sleep(25)
                    Application.DoEvents()
                End While
                MUX_THREAD = Nothing
                '-------------------------------------------
                '-------- Set EndTime
                _eTimeV = Date.Now
                ' _sTimeV was last set by ConvertVideo_THREAD, so this span covers the last encode
                ' pass plus the mux.
                _dTime = _eTimeV.Subtract(_sTimeV)
                ' On stop or error the "Interleaving" entry and the temporary files are left in
                ' place.
                If (StopPressed Or _Error) Then Exit Sub
                '------------------------------------------------------- Reset Info
                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                '------------------------------------------------------- Remove Temporary VideoFile
                If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi") Then System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi")
                ' Both audio names are tried, and each is deleted only if it exists.
                If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
                If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
            End If
            '-------------------------------------------------------
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs DivXMux.exe to join "_V.avi" with the temporary audio into the output file, passing
    ''' AUDIO_DELAY with the audio track.
    ''' </summary>
    Public Sub MuxAV_THREAD()
        Try
            '------------------------------------------------------- 
            Dim AudioArg As String
            ' ================================= SET MP3 AUDIO PLUS DELAY
            AudioArg = "--audio o" & MOVIE(c).AUDIO_DELAY & " " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & Chr(34)
            ' AUDIO_DELAY is appended straight after "--audio o", so a delay of 120 yields --audio
            ' o120 followed by the quoted audio path.
            Dim VideoArg As String = "--video " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & Chr(34)
            Dim OutputArg As String = "-o " & Chr(34) & MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI & Chr(34)
            ' ================================= IF AUDIO IS AC3 NOT MP3
            If MOVIE(c).AUDIO_AC3 = True Then AudioArg = "--audio o" & MOVIE(c).AUDIO_DELAY & " " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3" & Chr(34)
            '
            Dim cDivX As New Process
            '-------------------------------------------
            cDivX.StartInfo.FileName = "Files\DivXMux.exe"
            cDivX.StartInfo.WorkingDirectory = Application.StartupPath
            cDivX.StartInfo.Arguments = (AudioArg & " " & VideoArg & " " & OutputArg)
            cDivX.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            ' With UseShellExecute True no output can be redirected, so the hidden window style is
            ' what keeps the tool out of view.
            cDivX.StartInfo.UseShellExecute = True
            cDivX.StartInfo.RedirectStandardOutput = False
            cDivX.Start()
            '-------------------------------------------
            Threading.Thread.Sleep(100) : Application.DoEvents()
            ' Only HasExited and the flags are polled every 50 ms, because no output is read here.
            Do Until cDivX.HasExited = True
                Threading.Thread.Sleep(50)
                Application.DoEvents()
                If StopPressed Or _Error Then Exit Do
            Loop
            '-------------------------------------------------------
            If (StopPressed Or _Error) Then
                ' As in ConvertVideo_THREAD, the tool is killed only on stop or error and only
                ' while it is still running.
                If cDivX.HasExited = False Then cDivX.Kill()
            End If
            '------------------------------------------------------- release
            cDivX.Dispose()
            AudioArg = Nothing : VideoArg = Nothing : OutputArg = Nothing : cDivX = Nothing
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

End Module
