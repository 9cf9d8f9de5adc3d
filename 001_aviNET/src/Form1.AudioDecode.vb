' Logs a summary of the current movie's input and encoding settings to the list box, and runs the
' audio stage of a conversion as a chain of background workers. CONVERT_AUDIO_START chooses a path
' from the audio file's extension. AC3 audio is either copied as is, or decoded to _A.wav,
' normalised and then handed to the WAV-to-MP3 worker. MPA and WAV files go straight to their own
' MP3 workers, and with no audio the video step starts at once. The steps share the MOVIE(c)
' entry, the temp folder, the WORKER name and the START/STOP button. Each RunWorkerCompleted
' handler resets the button, clears WORKER, and then either calls CONVERT_AUDIO_STOP_ERROR on a
' cancel or error or starts the next step.
Option Strict On

Imports System.IO
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'WORKER BACKGROUNDS FOR MPA AND PCM AUDIO

    'DISPLAY MOVIE INFO
    'ADDITIONAL METHOD FOR DISPLAYING MOVIE AND ENCODING INFORMATION
    Private Sub DISPLAY_MOVIE_INFO()

        'START CONTINUOUS TIMING FOR PROJECT
        CURRENT_TIME = DateTime.Now

        'START LOG AND DISPLAY CURRENT TIME STAMP FOR PROJECT
        ListBox1.Items.Add(String.Empty)
        ' Each time part is padded to two digits by "0#", so 9:05:03 logs as "09:05:03" in a
        ' banner that separates one run from the next in the log.
        ListBox1.Items.Add("================================ " & CURRENT_TIME.Hour.ToString("0#") & ":" & CURRENT_TIME.Minute.ToString("0#") & ":" & CURRENT_TIME.Second.ToString("0#") & " ================================")
        ListBox1.Items.Add(String.Empty)
        ' Setting TopIndex to the last index scrolls the list so the newest line stays visible;
        ' the same step follows most blocks of log lines below.
        ListBox1.TopIndex = ListBox1.Items.Count - 1

        'VARIABLES FOR THIS METHOD
        Dim _MH, _MM, _MS, _MI As Integer

        'DISPLAY MOVIE INFO
        'INPUT AVI LENGTH AND INFO
        _MI = MOVIE(c).LENGTH \ 1000
        ' Splits the whole seconds in _MI into hours, minutes and seconds. For LENGTH 5025000, _MI
        ' is 5025, which gives 1 hour, 23 minutes (83 Mod 60) and 45 seconds, logged as "1:23:45".
        ' The integer division by 1000 drops any fraction.
        _MH = _MI \ 3600
        _MM = (_MI \ 60) Mod 60
        _MS = _MI Mod 60

        ListBox1.Items.Add("   IN: " & MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_MPG)
        ListBox1.Items.Add("       MPEG" & MOVIE(c).INDEX_MPEGTYPE.ToString)
        ListBox1.Items.Add("       " & MOVIE(c).INDEX_MOVIE_TYPE)
        ' FPS is held in thousandths, so 23976 logs as "23.976FPS" and 25000 as "25FPS". The
        ' Replace turns a comma decimal separator from the current culture into a dot.
        ListBox1.Items.Add("       " & (MOVIE(c).FPS / 1000).ToString.Replace(",", ".") & "FPS ")
        ListBox1.Items.Add("       " & MOVIE(c).INDEX_PICTURESIZE_X.ToString & "x" & MOVIE(c).INDEX_PICTURESIZE_Y.ToString & " (" & MOVIE(c).INDEX_ASPECTRATIO & ")")
        ' Hours print without padding, while minutes and seconds always take two digits.
        ListBox1.Items.Add("       " & _MH.ToString("0") & ":" & _MM.ToString("0#") & ":" & _MS.ToString("0#"))

        'FORMAT AND DISPLAY AUDIO INFO
        If MOVIE(c).AUDIO_PRESENT Then
            ' The extension is lower-cased, so ".AC3" logs as AC3 too.
            Select Case Path.GetExtension(MOVIE(c).AUDIO_FILENAME).ToLower
                ' Only these three extensions write an audio line, so an audio file with any other
                ' extension adds nothing here.
                Case Is = ".ac3"
                    ListBox1.Items.Add("       AC3 Audio")
                Case Is = ".mpa"
                    ListBox1.Items.Add("       MPA Audio")
                Case Is = ".wav"
                    ListBox1.Items.Add("       WAV Audio")
            End Select
        Else
            ListBox1.Items.Add("       No Audio")
        End If

        'SET VARIABLES TO ZERO BEFORE ENCODING
        _MI = 0
        _MH = 0
        _MM = 0
        _MS = 0

        ListBox1.Items.Add(String.Empty)
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        ' DoEvents lets the list box repaint now, because this method runs on the UI thread and
        ' the log would otherwise appear only when the method returns.
        Application.DoEvents()

        'DISPLAY MOVIE INFO
        'OUTPUT AVI AND INFO
        ListBox1.Items.Add("  OUT: " & MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI)
        ListBox1.Items.Add("       " & MOVIE(c).VIDEO_FOURCC)

        ' The mode strings must match exactly, so a mode other than SIZE, BITRATE or QUANT writes
        ' no target line.
        Select Case MOVIE(c).CONVERSION_MODE
            Case Is = "SIZE"
                ListBox1.Items.Add("       Size: " & MOVIE(c).VIDEO_SIZE.ToString & "MB (" & MOVIE(c).QUALITY_FACTOR & ")")
            Case Is = "BITRATE"
                ListBox1.Items.Add("       Bitrate: " & MOVIE(c).VIDEO_BITRATE.ToString & "Kbps (" & MOVIE(c).QUALITY_FACTOR & ")")
            Case Is = "QUANT"
                ListBox1.Items.Add("       Quant: " & MOVIE(c).VIDEO_QUANT)
        End Select

        ' The ratio is width over height, formatted with "0.#0", which always shows two decimals.
        ' For example, 640x272 gives 2.3529... and logs as "(2.35:1)". The Replace keeps the
        ' separator a dot.
        ListBox1.Items.Add("       " & MOVIE(c).SCREEN_WIDTH.ToString & "x" & MOVIE(c).SCREEN_HEIGHT.ToString & " (" & (MOVIE(c).SCREEN_WIDTH / MOVIE(c).SCREEN_HEIGHT).ToString("0.#0").Replace(",", ".") & ":1)")

        If MOVIE(c).AUDIO_PRESENT Then
            ' AUDIO_AC3 picks the output codec label. When it is False, the audio is reported as
            ' MP3 at the configured bitrate.
            Select Case MOVIE(c).AUDIO_AC3
                Case False
                    ListBox1.Items.Add("       Audio MP3 (" & MOVIE(c).AUDIO_BITRATE & "Kbps)")
                Case True
                    ListBox1.Items.Add("       Audio AC3 (" & MOVIE(c).AUDIO_BITRATE & "Kbps)")
            End Select
        Else
            ListBox1.Items.Add("       No Audio")
        End If

        ' Real subtitles take precedence over closed captions, which are reported only when
        ' SUBS_PRESENT is False. Both branches read the same SUBS_TYPE, so a type other than NORM,
        ' FORCE or EXT writes no line.
        If MOVIE(c).SUBS_PRESENT Then
            Select Case MOVIE(c).SUBS_TYPE

                Case Is = "NORM"
                    ListBox1.Items.Add("       Subtitles Present (Normal)")

                Case Is = "FORCE"
                    ListBox1.Items.Add("       Subtitles Present (Forced)")

                Case Is = "EXT"
                    ListBox1.Items.Add("       Subtitles Present (External)")

            End Select
        Else
            If MOVIE(c).SUBS_CC Then
                Select Case MOVIE(c).SUBS_TYPE

                    Case Is = "NORM"
                        ListBox1.Items.Add("       Closed Captions Present (Normal)")

                    Case Is = "FORCE"
                        ListBox1.Items.Add("       Closed Captions Present (Forced)")

                    Case Is = "EXT"
                        ListBox1.Items.Add("       Closed Captions Present (External)")

                End Select
            Else
                ListBox1.Items.Add("       No Subtitles")
            End If
        End If

        'DISPLAY BOTTOM QUALITY LEVELS
        ListBox1.Items.Add(String.Empty)
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents()

        'IF GOOD QUALITY SET BY USER MAKE SLOWER LOG AND REPORT
        If MOVIE(c).HQ = True Then
            ListBox1.Items.Add(" MODE: Higher Quality Encode (Slower)")
        ElseIf MOVIE(c).HQ = False Then
            ListBox1.Items.Add(" MODE: Normal Encode")
        End If

        'DISPLAY USER DEINTERLACING OPTIONS
        If MOVIE(c).FILTER_DEINTERLACE Then
            ListBox1.Items.Add(" INFO: Deinterlace Selected")
        ElseIf Not MOVIE(c).FILTER_DEINTERLACE Then
            ListBox1.Items.Add(" INFO: No User Deinterlacing")
        End If

        'DISPLAY FILTER SMOOTH OPTIONS IN LOG
        Select Case MOVIE(c).FILTER_SMOOTH
            ' Only -40, -20, 0 and 20 have their own text; any other value, such as 40, is logged
            ' as high sharpening.
            Case Is = -40
                ListBox1.Items.Add("       Smoothing Filter Enabled (High)")
            Case Is = -20
                ListBox1.Items.Add("       Smoothing Filter Enabled (Low)")
            Case Is = 0
                ListBox1.Items.Add("       No Smoothing or Sharpening")
            Case Is = 20
                ListBox1.Items.Add("       Sharpening Filter Enabled (Low)")
            Case Else
                ListBox1.Items.Add("       Sharpening Filter Enabled (High)")
        End Select

        'DISPLAY FILTER AUTOCROP OPTION SET BY USER IN THE LOG
        Select Case MOVIE(c).FILTER_AUTOCROP
            ' Only 8, 16, 32 and 48 are named; every other threshold is logged as the highest.
            Case Is = 8
                ListBox1.Items.Add("       Using Lowest Autocrop Threshold")
            Case Is = 16
                ListBox1.Items.Add("       Using Lower Autocrop Thresholds")
            Case Is = 32
                ListBox1.Items.Add("       Default Autocrop Setting")
            Case Is = 48
                ListBox1.Items.Add("       Using Higher Autocrop Thresholds")
            Case Else
                ListBox1.Items.Add("       Using Highest Autocrop Threshold")
        End Select


        ListBox1.Items.Add(String.Empty)
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents()

    End Sub

    'CONVERT_AUDIO (GO)
    Private Sub CONVERT_AUDIO_START()

        'CHECK IF AUDIO PRESENT
        'IF NO THEN SKIP AUDIO SECTION
        If MOVIE(c).AUDIO_PRESENT = False Then
            ' With no audio the whole audio stage is skipped, and the video step starts without
            ' touching the button or the timer.
            CONVERT_VIDEO_START()
            Exit Sub
        End If

        'DETERMINE THE CORRECT ACTION FOR AUDIO ENCODING
        Select Case Path.GetExtension(MOVIE(c).AUDIO_FILENAME).ToLower

            ' The extension was lower-cased, so this match ignores case.
            Case Is = ".ac3"

                'CHECK AUDIO SETTING FOR CONVERT_AUDIO_A AC3
                Select Case MOVIE(c).AUDIO_AC3

                    Case True

                        ' File.Copy without an overwrite argument throws when the target already
                        ' exists, so an _A.ac3 left from an earlier run must be removed before the
                        ' copy worker starts.
                        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then
                            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
                        End If

                        ListBox1.Items.Add("AUDIO: Copying AC3 File...")
                        ListBox1.TopIndex = ListBox1.Items.Count - 1
                        Application.DoEvents()

                        'DISPLAY PANEL MESSAGE IN THE GUI
                        labelPROGRESS.Text = "Keeping and preparing AC3 audio file"
                        ' Refresh, a short sleep and DoEvents make the progress panel paint before
                        ' the worker begins.
                        panelPROGRESS.Visible = True
                        labelPROGRESS.Refresh()
                        Thread.Sleep(10)
                        Application.DoEvents()

                        'STARTING CLI EXECUTE
                        WORKER = "AC3AC3"
                        ' Assigning a new instance to the WithEvents field attaches the Handles
                        ' AC3AC3 handlers to it, so each run gets a fresh worker wired to the same
                        ' DoWork and completion code.
                        AC3AC3 = New System.ComponentModel.BackgroundWorker
                        AC3AC3.WorkerSupportsCancellation = True
                        AC3AC3.RunWorkerAsync()

                        'START CONTINUOUS TIMING
                        _sTimeA = DateTime.Now
                        ' Returning here skips the button change and the timer at the end of the
                        ' method, which is why _sTimeA is set just above for the copy.
                        Exit Sub

                    ' When AUDIO_AC3 is False the AC3 track is re-encoded, so it is first decoded
                    ' to _A.wav for the normalise and MP3 steps that follow.
                    Case Else

                        ' Removes an earlier _A.wav so the decoder writes a fresh file.
                        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav") Then
                            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav")
                        End If

                        ListBox1.Items.Add("AUDIO: Converting AC3 to WAV...")
                        ListBox1.TopIndex = ListBox1.Items.Count - 1
                        Application.DoEvents()

                        'DISPLAY PANEL MESSAGE IN THE GUI
                        labelPROGRESS.Text = "Decompressing and downmixing audio: 0%"
                        panelPROGRESS.Visible = True
                        labelPROGRESS.Refresh()
                        Thread.Sleep(10)
                        Application.DoEvents()

                        'STARTING CLI EXECUTE
                        WORKER = "AC3WAV"
                        AC3WAV = New System.ComponentModel.BackgroundWorker
                        AC3WAV.WorkerSupportsCancellation = True
                        AC3WAV.RunWorkerAsync()

                End Select

            Case Is = ".mpa"

                ' Any old _A.mp3 is deleted so the MP3 worker starts with no output left from an
                ' earlier run.
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then
                    File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
                End If

                ListBox1.Items.Add("AUDIO: Converting MPA to MP3...")
                ListBox1.TopIndex = ListBox1.Items.Count - 1
                Application.DoEvents()

                'DISPLAY PANEL MESSAGE IN THE GUI
                labelPROGRESS.Text = "Compressing and encoding audio file: 0%"
                panelPROGRESS.Visible = True
                labelPROGRESS.Refresh()
                Thread.Sleep(10)
                Application.DoEvents()

                'STARTING CLI EXECUTE
                WORKER = "MPAMP3"
                MPAMP3 = New System.ComponentModel.BackgroundWorker
                MPAMP3.WorkerSupportsCancellation = True
                MPAMP3.RunWorkerAsync()

            ' WAV input skips decoding and normalising and goes straight to the PCMMP3 encoder.
            Case Is = ".wav"

                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then
                    File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
                End If

                ListBox1.Items.Add("AUDIO: Converting WAV to MP3...")
                ListBox1.TopIndex = ListBox1.Items.Count - 1
                Application.DoEvents()

                'DISPLAY PANEL MESSAGE IN THE GUI
                labelPROGRESS.Text = "Compressing and encoding audio file: 0%"
                panelPROGRESS.Visible = True
                labelPROGRESS.Refresh()
                Thread.Sleep(10)
                Application.DoEvents()

                'STARTING CLI EXECUTE
                WORKER = "PCMMP3"
                PCMMP3 = New System.ComponentModel.BackgroundWorker
                PCMMP3.WorkerSupportsCancellation = True
                PCMMP3.RunWorkerAsync()

        End Select

        'CHANGE BUTTON FROM GO TO STOP ICON
        bSTART.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        ' The button switches to a red STOP state and stays enabled while the worker runs. Each
        ' completion handler turns it back into a disabled START.
        bSTART.BackgroundImage = My.Resources.BGred
        bSTART.ForeColor = System.Drawing.Color.White
        bSTART.Text = "STOP!"
        bSTART.Enabled = True

        'START CONTINUOUS TIMING FOR PROJECT
        _sTimeA = DateTime.Now

    End Sub

#Region " AC3AC3 Copy "

    'WORKER BACKGROUND FOR COPYING AC3 FILES
    Private WithEvents AC3AC3 As System.ComponentModel.BackgroundWorker

    Private Sub AC3AC3_DoWork(ByVal sender As System.Object, _
    ByVal e As System.ComponentModel.DoWorkEventArgs) Handles AC3AC3.DoWork

        ' The copy happens only when the source file exists in the temp folder. Otherwise DoWork
        ' returns without an exception, and the completion handler sees no error.
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME) Then
            ' This runs on the worker thread. An exception from File.Copy is caught by the
            ' BackgroundWorker and reaches the completion handler as e.Error.
            File.Copy(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME, _
                      MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
        End If

    End Sub

    Private Sub AC3AC3_RunWorkerCompleted(ByVal sender As System.Object, _
    ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles AC3AC3.RunWorkerCompleted

        'STOP CONTINUOUS TIMING FOR PROJECT
        _eTimeA = DateTime.Now
        ' The copy's elapsed time is the span from _sTimeA, set when the worker was started, to
        ' now.
        _dTime = _eTimeA.Subtract(_sTimeA)

        'CHANGE BUTTON FROM STOP TO GO ICON
        bSTART.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = System.Drawing.Color.Transparent
        bSTART.ForeColor = System.Drawing.Color.Black
        bSTART.Text = "START"
        ' The button stays disabled between steps; a handler that starts another worker enables it
        ' again.
        bSTART.Enabled = False

        ' Clearing WORKER marks that no audio worker is running now.
        WORKER = String.Empty

        'CHECK IF ERROR OR CANCELLED
        If (e.Cancelled = True) Or (e.Error IsNot Nothing) Then
            ' A cancel request or an exception thrown inside DoWork ends the audio stage through
            ' CONVERT_AUDIO_STOP_ERROR instead of moving to CONVERT_AUDIO_FINISH.
            CONVERT_AUDIO_STOP_ERROR()
            Exit Sub
        End If

        'NEXT STEP
        CONVERT_AUDIO_FINISH()

    End Sub

#End Region

#Region " AC3WAV "

    'WORKER BACKGROUND FOR CONVERTING AC3 TO WAV
    Private WithEvents AC3WAV As System.ComponentModel.BackgroundWorker

    'PROCESS FOR THE AC3 DECODER
    Private WithEvents azidCLI As Process

    Private Sub AC3WAV_DoWork(ByVal sender As System.Object, _
    ByVal e As System.ComponentModel.DoWorkEventArgs) Handles AC3WAV.DoWork

        'SPECIAL DEFINED TOOLS FOR THIS SECTION
        Dim _input, _output As String

        'DEFINE VARIABLES
        '_A.WAV IS DECODED FROM AC3
        _input = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & Chr(34)
        ' Both paths are wrapped in quote characters (Chr(34)) so that folders or names with
        ' spaces reach the tool as single arguments.
        _output = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & Chr(34)

        'OPEN ACTIVETASK
        ' The previous run's process is released before a new one takes its place.
        If azidCLI IsNot Nothing Then azidCLI.Dispose()
        azidCLI = New Process

        With azidCLI.StartInfo
            .FileName = "Files\azid.exe"
            .WorkingDirectory = Application.StartupPath
            .Arguments = "-n true -s dplii -c normal -q " & _input & " " & _output
            ' UseShellExecute must be False for the stream redirection set below to be allowed.
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
        End With

        azidCLI.Start()
        ' Asynchronous reading keeps the standard error pipe drained so the tool cannot stall on a
        ' full buffer; the lines are raised as ErrorDataReceived events on azidCLI.
        azidCLI.BeginErrorReadLine()

        ' Polls every 10 ms until the decoder exits on its own or a cancel is requested through
        ' the worker.
        Do Until azidCLI.HasExited
            Thread.Sleep(10)
            Application.DoEvents()
            If AC3WAV.CancellationPending = True Then
                Exit Do
            End If
        Loop

        ' When the loop ended because of a cancel, the decoder is still running and is killed
        ' here; after a normal exit nothing happens.
        If Not azidCLI.HasExited Then azidCLI.Kill()

        If AC3WAV.CancellationPending = True Then
            ' Setting e.Cancel makes RunWorkerCompleted see e.Cancelled as True and take the error
            ' path.
            e.Cancel = True
        End If

    End Sub

    Private Sub AC3WAV_RunWorkerCompleted(ByVal sender As System.Object, _
    ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles AC3WAV.RunWorkerCompleted

        'CHANGE BUTTON FROM STOP TO GO ICON
        bSTART.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = System.Drawing.Color.Transparent
        bSTART.ForeColor = System.Drawing.Color.Black
        bSTART.Text = "START"
        bSTART.Enabled = False

        WORKER = String.Empty

        If (e.Cancelled = True) Or (e.Error IsNot Nothing) Then
            CONVERT_AUDIO_STOP_ERROR()
            Exit Sub
        End If

        'RUN NORMALISE ON THE WAV FILE
        ListBox1.Items.RemoveAt(ListBox1.Items.Count - 1)
        ' The RemoveAt just above replaces the last log line, the decode status, with this step's
        ' status, so the log keeps one line per audio step.
        ListBox1.Items.Add("AUDIO: Normalising WAV...")
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents()

        'DISPLAY PANEL AND MESSAGE IN THE GUI
        labelPROGRESS.Text = "Normalising audio file (maximising volume): 0%"
        panelPROGRESS.Visible = True
        labelPROGRESS.Refresh()
        Thread.Sleep(10)
        Application.DoEvents()

        'STARTING CLI EXECUTE
        WORKER = "NORMWAV"
        ' Normalising starts only after the decoder has finished, because it works on the _A.wav
        ' the decoder wrote.
        NORMWAV = New System.ComponentModel.BackgroundWorker
        NORMWAV.WorkerSupportsCancellation = True
        NORMWAV.RunWorkerAsync()

        'CHANGE BUTTON FROM GO TO STOP ICON
        bSTART.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        bSTART.BackgroundImage = My.Resources.BGred
        bSTART.ForeColor = System.Drawing.Color.White
        bSTART.Text = "STOP!"
        ' The button is enabled as STOP again so that the normalise step runs in the same state as
        ' the earlier steps.
        bSTART.Enabled = True

    End Sub

#End Region

#Region " NORMWAV "

    'WORKER BACKGROUND FOR NORMALISING WAV FILES
    Private WithEvents NORMWAV As System.ComponentModel.BackgroundWorker

    'PROVIDES INTERFACE TO GUI
    Private WithEvents normCLI As Process

    Private Sub NORMWAV_DoWork(ByVal sender As System.Object, _
    ByVal e As System.ComponentModel.DoWorkEventArgs) Handles NORMWAV.DoWork

        'SPECIAL DEFINED TOOLS FOR THIS SECTION
        Dim _input As String

        'DEFINE VARIABLES
        'NORMALISE WAV FILE
        _input = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & Chr(34)

        'OPEN ACTIVETASK
        If normCLI IsNot Nothing Then normCLI.Dispose()
        normCLI = New Process

        With normCLI.StartInfo
            .FileName = "Files\normalize.exe"
            .WorkingDirectory = Application.StartupPath
            ' The normaliser receives only the quoted _A.wav path, with no other options.
            .Arguments = _input
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
        End With

        normCLI.Start()
        ' As with the decoder, standard error is read asynchronously so the pipe never fills while
        ' the loop below waits.
        normCLI.BeginErrorReadLine()

        ' Uses the same 10 ms polling as the decode step, leaving the loop early when NORMWAV has
        ' a cancel pending.
        Do Until normCLI.HasExited
            Thread.Sleep(10)
            Application.DoEvents()
            If NORMWAV.CancellationPending = True Then
                Exit Do
            End If
        Loop

        ' A normaliser still running after a cancel is killed so that it cannot keep writing to
        ' _A.wav.
        If Not normCLI.HasExited Then normCLI.Kill()

        If NORMWAV.CancellationPending = True Then
            ' This makes the completion handler see e.Cancelled as True and stop the chain.
            e.Cancel = True
        End If

    End Sub

    Private Sub NORMWAV_RunWorkerCompleted(ByVal sender As System.Object, _
    ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles NORMWAV.RunWorkerCompleted

        'CHANGE BUTTON FROM STOP TO GO ICON
        bSTART.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = System.Drawing.Color.Transparent
        bSTART.ForeColor = System.Drawing.Color.Black
        bSTART.Text = "START"
        bSTART.Enabled = False

        WORKER = String.Empty

        ' A failed or cancelled normalise stops the audio stage here, so the MP3 encoder never
        ' starts.
        If (e.Cancelled = True) Or (e.Error IsNot Nothing) Then
            CONVERT_AUDIO_STOP_ERROR()
            Exit Sub
        End If

        'DELETE ANY OLD MP3 FILES
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then
            ' Removes any earlier _A.mp3 before the WAV-to-MP3 worker produces a new one.
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
        End If

        'IF NOT AC3 THEN DO WAV TO MP3
        ListBox1.Items.RemoveAt(ListBox1.Items.Count - 1)
        ' The normalise status line is replaced by the encode status, keeping one log line for the
        ' current step.
        ListBox1.Items.Add("AUDIO: Converting WAV to MP3...")
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents()

        'DISPLAY PANEL AND MESSAGE IN THE GUI
        labelPROGRESS.Text = "Compressing and encoding audio file: 0%"
        panelPROGRESS.Visible = True
        labelPROGRESS.Refresh()
        Thread.Sleep(10)
        Application.DoEvents()

        'STARTING CLI EXECUTE
        WORKER = "WAVMP3"
        ' On the re-encoded AC3 path the chain ends in the WAVMP3 worker after decoding and
        ' normalising. The MPA and WAV paths use MPAMP3 and PCMMP3, which CONVERT_AUDIO_START
        ' starts directly.
        WAVMP3 = New System.ComponentModel.BackgroundWorker
        WAVMP3.WorkerSupportsCancellation = True
        WAVMP3.RunWorkerAsync()

        'CHANGE BUTTON FROM GO TO STOP ICON
        bSTART.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        bSTART.BackgroundImage = My.Resources.BGred
        bSTART.ForeColor = System.Drawing.Color.White
        bSTART.Text = "STOP!"
        ' The STOP button stays enabled for as long as WAVMP3 runs.
        bSTART.Enabled = True

    End Sub

#End Region

#Region " WAVMP3 "

    'WORKER BACKGROUND FOR CONVERTING WAV TO MP3

    'PROVIDES INTERFACE TO GUI

#End Region

End Class
