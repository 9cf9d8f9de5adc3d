' Converts the audio track of MOVIE(c) by choosing a routine from the file extension, then running
' each mod_CLI step on a worker thread while the UI thread polls it. ConvertAudio dispatches to
' inputAC3, inputMPA or inputPCM. Each routine logs an "IN PROGRESS" line to MainForm.ListBox1,
' swaps it for "DONE" when the step finishes, and records the elapsed time in DURATION_AUDIO. The
' shared flags StopPressed and _Error are checked after every step, and either one aborts the
' remaining steps. MainForm must be assigned before ConvertAudio runs.
Imports System.Threading
Imports System.IO
Module mod__AUDIO
    ''' <summary>
    ''' Every input routine writes to this form's ListBox1, and inputAC3 also writes to bSTART, so a
    ''' Nothing here throws inside their Try blocks.
    ''' </summary>
    Public MainForm As Form1
    ''' <summary>
    ''' Holds only the worker for the step now running, and is reset to Nothing after each wait so
    ''' the next step gets a new thread.
    ''' </summary>
    Private AUDIO_THREAD As Threading.Thread
    Public Sub ConvertAudio()
      
        ' When there is no audio, AUDIO_DELAY and DURATION_AUDIO keep whatever values they already
        ' had.
        If Not MOVIE(c).AUDIO_PRESENT Then Exit Sub

        Try

            ' The extension is lower-cased, so ".AC3" converts too. Any other extension matches no
            ' case, so nothing is converted and no error is raised.
            Select Case Path.GetExtension(MOVIE(c).AUDIO_FILENAME).ToLower

                Case ".ac3"
                    Call inputAC3()

                Case ".mpa"
                    Call inputMPA()

                Case ".wav"
                    Call inputPCM()

            End Select

        Catch ex As Exception
            ' A Nothing AUDIO_FILENAME makes GetExtension return Nothing, so ToLower throws and
            ' the error is reported here rather than in an input routine.
            MessageBox.Show(ex.Message, " Error [MAIN AUDIO LOOP]", MessageBoxButtons.OK)
            _Error = True
        End Try


    End Sub
    Private Sub inputAC3()
        Try

            ' The delay comes from the file name, which holds " DELAY " followed by the value.
            ' For example, "track DELAY -120ms" leaves "-120". The +7 skips the seven characters
            ' of " DELAY ". A name without it has no delay.
            MOVIE(c).AUDIO_DELAY = Path.GetFileNameWithoutExtension(MOVIE(c).AUDIO_FILENAME)
            ' IndexOf finds the first " DELAY ", and everything after it is kept, so "a DELAY 40ms
            ' x" gives "40ms x" and then "40 x".
            MOVIE(c).AUDIO_DELAY = If(MOVIE(c).AUDIO_DELAY.Contains(" DELAY "), MOVIE(c).AUDIO_DELAY.Substring(MOVIE(c).AUDIO_DELAY.IndexOf(" DELAY ") + 7), "0")
            ' The result stays a string, and only the "ms" unit is removed.
            MOVIE(c).AUDIO_DELAY = MOVIE(c).AUDIO_DELAY.Replace("ms", String.Empty)

            ' This check comes before any temp file is deleted, so a stop or an earlier error
            ' leaves previous outputs on disk.
            If StopPressed Or _Error Then Exit Sub

            ' AUDIO_AC3 chooses a straight copy of the AC3 stream instead of the WAV, normalise
            ' and MP3 chain, and this branch records no timing or DURATION_AUDIO.
            If MOVIE(c).AUDIO_AC3 Then
                MainForm.ListBox1.Items.Add("Copying AC3 Audio : IN PROGRESS...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()

                ' Deleting the old _A.ac3 first means a leftover from an earlier run cannot stand
                ' in for this copy.
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
                '_______________________________________________________________________________________
                MainForm.bSTART.Text = "WAIT!" : MainForm.bSTART.Enabled = False
                ' The start button was disabled just above so it cannot be pressed during the
                ' copy; this loop checks every 25 ms and uses DoEvents to keep the window
                ' repainting while it waits.
                AUDIO_THREAD = New Thread(AddressOf mod_CLI.CopyAC3_AC3) : AUDIO_THREAD.Start()
                While AUDIO_THREAD.ThreadState <> Threading.ThreadState.Stopped : Thread.Sleep(25) : Application.DoEvents() : End While
                ' The button comes back as "STOP!" before the stop or error check, so it is
                ' re-enabled even when the copy failed.
                MainForm.bSTART.Text = "STOP!" : MainForm.bSTART.Enabled = True : AUDIO_THREAD = Nothing
                ' On a stop or error, the "IN PROGRESS" line stays as the last log entry.
                If StopPressed Or _Error Then Exit Sub
                '_______________________________________________________________________________________
                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                ' The RemoveAt above assumes the "IN PROGRESS" line is still the last item in the
                ' list.
                MainForm.ListBox1.Items.Add("Copying AC3 Audio : DONE")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()


                ' A blank line closes this movie's log block, and Exit Sub skips the conversion
                ' chain below.
                MainForm.ListBox1.Items.Add(String.Empty)
                Exit Sub
            End If


            ' The old WAV is removed before decoding so a stale file cannot pass as the new
            ' output.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav")

            MainForm.ListBox1.Items.Add("[AUDIO CONVERSION]")
            'ConvertAC3_WAV @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
            MainForm.ListBox1.Items.Add("Convert AC3 To WAV: IN PROGRESS...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            ' The start time is set here and the end time only after the MP3 step, so
            ' DURATION_AUDIO spans decoding, normalising and encoding together.
            _sTimeA = DateTime.Now
            AUDIO_THREAD = New Thread(AddressOf mod_CLI.ConvertAC3_WAV) : AUDIO_THREAD.Start()
            While AUDIO_THREAD.ThreadState <> Threading.ThreadState.Stopped : Thread.Sleep(25) : Application.DoEvents() : End While
            AUDIO_THREAD = Nothing
            ' Any stop or error ends the chain here, leaving DURATION_AUDIO unchanged.
            If StopPressed Or _Error Then Exit Sub
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Convert AC3 To WAV: DONE")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

            'NormaliseWAV @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
            MainForm.ListBox1.Items.Add("Normalising WAV   : IN PROGRESS...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            ' Each step begins only after the previous worker has reached Stopped, so decode,
            ' normalise and encode run strictly one after another.
            AUDIO_THREAD = New Thread(AddressOf mod_CLI.NormaliseWAV) : AUDIO_THREAD.Start()
            While AUDIO_THREAD.ThreadState <> Threading.ThreadState.Stopped : Thread.Sleep(25) : Application.DoEvents() : End While
            AUDIO_THREAD = Nothing
            If StopPressed Or _Error Then Exit Sub
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Normalising WAV   : DONE")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

            'ConvertWAV_MP3 @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")

            ' The old _A.mp3 was deleted just above, before the encode starts.
            MainForm.ListBox1.Items.Add("Convert WAV To MP3: IN PROGRESS...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            AUDIO_THREAD = New Thread(AddressOf mod_CLI.ConvertWAV_MP3) : AUDIO_THREAD.Start()
            While AUDIO_THREAD.ThreadState <> Threading.ThreadState.Stopped : Thread.Sleep(25) : Application.DoEvents() : End While
            AUDIO_THREAD = Nothing
            If StopPressed Or _Error Then Exit Sub
            _eTimeA = DateTime.Now
            ' The span is formatted below from Hours, Minutes and Seconds, so 90 seconds gives
            ' "00:01:30" and any whole days are dropped.
            _dTime = _eTimeA.Subtract(_sTimeA)
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Convert WAV To MP3: DONE")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

            MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
            MainForm.ListBox1.Items.Add("Time Taken [AUDIO]: " & MOVIE(c).DURATION_AUDIO)
            MainForm.ListBox1.Items.Add(String.Empty)
            ' The list is scrolled to the end with no DoEvents call, so it repaints when control
            ' returns to the message loop.
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1

        Catch ex As Exception
            ' The caption names the stage that failed, and setting _Error makes later flag checks
            ' exit early.
            MessageBox.Show(ex.Message, " Error [INPUT AC3]", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub
    Private Sub inputMPA()
        Try

            MOVIE(c).AUDIO_DELAY = Path.GetFileNameWithoutExtension(MOVIE(c).AUDIO_FILENAME)
            ' The delay is parsed the same way as in inputAC3, from " DELAY " in the file name.
            MOVIE(c).AUDIO_DELAY = If(MOVIE(c).AUDIO_DELAY.Contains(" DELAY "), MOVIE(c).AUDIO_DELAY.Substring(MOVIE(c).AUDIO_DELAY.IndexOf(" DELAY ") + 7), "0")
            MOVIE(c).AUDIO_DELAY = MOVIE(c).AUDIO_DELAY.Replace("ms", String.Empty)
            If StopPressed Or _Error Then Exit Sub

            ' MPA input is converted straight to MP3 in one step, with no WAV or normalise stage,
            ' so only _A.mp3 needs clearing.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")

            MainForm.ListBox1.Items.Add("[AUDIO CONVERSION]")

            'ConvertMPA_MP3       ----    @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
            MainForm.ListBox1.Items.Add("Convert MPA To MP3: IN PROGRESS...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            ' The timing here covers only the single MPA-to-MP3 step.
            _sTimeA = DateTime.Now
            AUDIO_THREAD = New Thread(AddressOf mod_CLI.ConvertMPA_MP3) : AUDIO_THREAD.Start()
            While AUDIO_THREAD.ThreadState <> Threading.ThreadState.Stopped : Thread.Sleep(25) : Application.DoEvents() : End While
            AUDIO_THREAD = Nothing
            ' On a stop or error the end time and DURATION_AUDIO are not updated.
            If StopPressed Or _Error Then Exit Sub
            _eTimeA = DateTime.Now
            _dTime = _eTimeA.Subtract(_sTimeA)
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Convert MPA To MP3: DONE")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

            MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
            MainForm.ListBox1.Items.Add("Time Taken [AUDIO]: " & MOVIE(c).DURATION_AUDIO)
            MainForm.ListBox1.Items.Add(String.Empty)
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1

        Catch ex As Exception
            ' Setting _Error makes later flag checks exit early, as in the other routines.
            MessageBox.Show(ex.Message, " Error [INPUT MPA]", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub
    Private Sub inputPCM()
        Try

            ' The file name of a WAV input is not searched for " DELAY ", so the delay is always
            ' "0".
            MOVIE(c).AUDIO_DELAY = "0"
            If StopPressed Or _Error Then Exit Sub

            ' Any earlier _A.mp3 is removed so a stale file cannot pass as this conversion's
            ' output.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")

            MainForm.ListBox1.Items.Add("[AUDIO CONVERSION]")

            'ConvertPCM_MP3       ----    @@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
            MainForm.ListBox1.Items.Add("Convert PCM To MP3: IN PROGRESS...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            ' The timing covers only the single PCM-to-MP3 step.
            _sTimeA = DateTime.Now
            AUDIO_THREAD = New Thread(AddressOf mod_CLI.ConvertPCM_MP3) : AUDIO_THREAD.Start()
            While AUDIO_THREAD.ThreadState <> Threading.ThreadState.Stopped : Thread.Sleep(25) : Application.DoEvents() : End While
            AUDIO_THREAD = Nothing
            ' The "IN PROGRESS" line stays in the log when the step is stopped or fails.
            If StopPressed Or _Error Then Exit Sub
            _eTimeA = DateTime.Now
            _dTime = _eTimeA.Subtract(_sTimeA)
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Convert PCM To MP3: DONE")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1 : Application.DoEvents()
            '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@

            MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
            MainForm.ListBox1.Items.Add("Time Taken [AUDIO]: " & MOVIE(c).DURATION_AUDIO)
            MainForm.ListBox1.Items.Add(String.Empty)
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1

        Catch ex As Exception
            ' Setting _Error makes later flag checks exit early, as in the other routines.
            MessageBox.Show(ex.Message, " Error [INPUT PCM]", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub
End Module
