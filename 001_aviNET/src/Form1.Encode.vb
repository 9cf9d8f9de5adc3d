Imports System.Threading
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "INIT"

    'BACKGROUNDWORKER will MULTI-THREAD INTO ANOTHER PROCESS (AND CAPTURE STDOUT STREAM)
    Private WithEvents WAVMP3, MPAMP3, PCMMP3, PASS1_2 As ComponentModel.BackgroundWorker

    'PROCESS TO CAPTURE & REDIRECT STDOUT STREAM
    Private WithEvents lameCLI, lame2CLI, lame3CLI As Process

    'DECLARE THE REGULAR EXPRESSION MATCH OBJECT

#End Region

#Region "AUDIO_CONVERT"

#Region "AUDIO_CONVERT WAV >> MP3"

    ''' <summary>
    ''' Runs on a pool thread and reads MOVIE(c) throughout, so c must not change while the encode
    ''' runs.
    ''' </summary>
    Private Sub WAVMP3_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles WAVMP3.DoWork

        'INITIALISE THE PROCESS USING CHILD THREADS OF "BACKGROUNDWORKER"
        Dim INPUT_FILE, OUTPUT_FILE As String

        'INPUT FILE: SOURCE WAV FILE
        INPUT_FILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav""" 'SOURCE
        OUTPUT_FILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3""" 'DESTINATION

        'EXECUTE CLI PROCESS & CAPTURE STDOUT STREAM
        ' The previous run's process is released before a new one takes its place.
        If lameCLI IsNot Nothing Then lameCLI.Dispose()
        lameCLI = New Process
        With lameCLI.StartInfo
            .FileName = "Files\lame.exe"
            .WorkingDirectory = Application.StartupPath

            ' Both paths arrive already quoted so spaces survive. --disptime 0.25 has lame print a
            ' progress line about every quarter second, and those lines drive lameHandler.
            .Arguments = "--nohist --disptime 0.25 --cbr -b " & MOVIE(c).AUDIO_BITRATE & " -f --priority 0 " & INPUT_FILE & " " & OUTPUT_FILE
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
        End With

        'BEGIN AUDIO PROCESSING
        lameCLI.Start()
        ' lame reports its progress on standard error, so only that stream is read asynchronously.
        ' Each line raises lameHandler.
        lameCLI.BeginErrorReadLine()

        ' Polls every 10 ms until lame exits or Stop is requested. A cancel leaves the loop
        ' without waiting for lame, which is then killed below.
        While lameCLI.HasExited = False 'NOT FINISHED YET
            Threading.Thread.Sleep(10)
            Application.DoEvents()
            If WAVMP3.CancellationPending = True Then
                'WAIT UNTIL FINISHED...IF USER CLICKED 'STOP', DO NOT SHOW WAIT DIALOG PANEL
                Exit While
            End If
        End While

        'EXITED PROCESS [WAS NOT CANCELLED OR COMPLETED]
        If lameCLI.HasExited = False Then lameCLI.Kill()

        'BACKGROUNDWORKER: EXIT THREAD
        If WAVMP3.CancellationPending = True Then e.Cancel = True

    End Sub

    ''' <summary>
    ''' Raised through the synchronization context captured by RunWorkerAsync. Touching controls
    ''' directly here relies on the worker having been started from the UI thread.
    ''' </summary>
    Private Sub WAVMP3_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles WAVMP3.RunWorkerCompleted

        'END TIMER [BM]
        _eTimeA = DateTime.Now
        ' Recomputed in CONVERT_AUDIO_FINISH on the success path.
        _dTime = _eTimeA.Subtract(_sTimeA)

        'CHANGE BUTTON TO NORMAL
        bSTART.BackgroundImageLayout = ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = Color.Transparent
        bSTART.ForeColor = Color.Black
        bSTART.Text = "START"
        ' The button stays disabled through stop or finish. On success, CONVERT_VIDEO_START turns
        ' it back on as "STOP!".
        bSTART.Enabled = False

        'STOP CHILD THREAD
        WORKER = String.Empty

        'KEEP BUTTON LOCKED_OUT WHILE STOPPING 
        If e.Cancelled Or e.Error IsNot Nothing Then 'CANCELLED
            ' Also taken when DoWork threw, for example when lame.exe cannot be started, so
            ' temporary files are removed on errors too.
            CONVERT_AUDIO_STOP_ERROR()
        Else 'COMPLETED
            CONVERT_AUDIO_FINISH()
        End If

    End Sub

#End Region

#Region "AUDIO_CONVERT MP3/AC3 >> MP3"

    Private Sub MPAMP3_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles MPAMP3.DoWork

        'INITIALISE THE PROCESS USING CHILD THREADS OF "BACKGROUNDWORKER"
        Dim INPUT_FILE, OUTPUT_FILE As String

        'INPUT FILE: SOURCE MP3 FILE
        INPUT_FILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & """" 'SOURCE
        ' The source name comes from AUDIO_FILENAME. The output shares the "_A.mp3" name with the
        ' other two audio encoders, which the stop path deletes.
        OUTPUT_FILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3""" 'DESTINATION

        'EXECUTE CLI PROCESS & CAPTURE STDOUT STREAM
        If lame2CLI IsNot Nothing Then lame2CLI.Dispose()
        lame2CLI = New Process
        With lame2CLI.StartInfo
            .FileName = "Files\lame.exe"
            .WorkingDirectory = Application.StartupPath

            .Arguments = "--nohist --disptime 0.25 --mp2input --cbr -b " & MOVIE(c).AUDIO_BITRATE & " -f --priority 0 " & INPUT_FILE & " " & OUTPUT_FILE
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
        End With

        'BEGIN AUDIO PROCESSING
        lame2CLI.Start()
        lame2CLI.BeginErrorReadLine()

        While lame2CLI.HasExited = False 'NOT FINISHED YET
            Threading.Thread.Sleep(10)
            Application.DoEvents()
            If MPAMP3.CancellationPending = True Then
                'WAIT UNTIL FINISHED...IF USER CLICKED 'STOP', DO NOT SHOW WAIT DIALOG PANEL
                Exit While
            End If
        End While

        'EXITED PROCESS [WAS NOT CANCELLED OR COMPLETED]
        If lame2CLI.HasExited = False Then lame2CLI.Kill()

        'BACKGROUNDWORKER: EXIT THREAD
        If MPAMP3.CancellationPending = True Then e.Cancel = True

    End Sub

    Private Sub MPAMP3_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles MPAMP3.RunWorkerCompleted

        'END TIMER [BM]
        _eTimeA = DateTime.Now
        _dTime = _eTimeA.Subtract(_sTimeA)

        'CHANGE BUTTON TO NORMAL
        bSTART.BackgroundImageLayout = ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = Color.Transparent
        bSTART.ForeColor = Color.Black
        bSTART.Text = "START"
        bSTART.Enabled = False

        'STOP CHILD THREAD
        WORKER = String.Empty

        'KEEP BUTTON LOCKED_OUT WHILE STOPPING 
        If e.Cancelled Or e.Error IsNot Nothing Then 'CANCELLED
            CONVERT_AUDIO_STOP_ERROR()
        Else 'COMPLETED
            CONVERT_AUDIO_FINISH()
        End If

    End Sub

#End Region

#Region "AUDIO_CONVERT PCM/MP2 >> MP3"

    Private Sub PCMMP3_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles PCMMP3.DoWork

        'INITIALISE THE PROCESS USING CHILD THREADS OF "BACKGROUNDWORKER"
        Dim INPUT_FILE, OUTPUT_FILE As String

        'INPUT FILE: SOURCE PCM OR MP2 FILE
        INPUT_FILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & """" 'SOURCE
        OUTPUT_FILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3""" 'DESTINATION

        'EXECUTE CLI PROCESS & CAPTURE STDOUT STREAM
        If lame3CLI IsNot Nothing Then lame3CLI.Dispose()
        lame3CLI = New Process
        With lame3CLI.StartInfo
            .FileName = "Files\lame.exe"
            .WorkingDirectory = Application.StartupPath

            .Arguments = "--nohist --disptime 0.25 --cbr -b " & MOVIE(c).AUDIO_BITRATE & " -f --priority 0 " & INPUT_FILE & " " & OUTPUT_FILE
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
        End With

        'BEGIN AUDIO PROCESSING
        lame3CLI.Start()
        lame3CLI.BeginErrorReadLine()

        While lame3CLI.HasExited = False 'NOT FINISHED YET
            Threading.Thread.Sleep(10)
            Application.DoEvents()
            If PCMMP3.CancellationPending = True Then
                'WAIT UNTIL FINISHED...IF USER CLICKED 'STOP', DO NOT SHOW WAIT DIALOG PANEL
                Exit While
            End If
        End While

        'EXITED PROCESS [WAS NOT CANCELLED OR COMPLETED]
        If lame3CLI.HasExited = False Then lame3CLI.Kill()

        'BACKGROUNDWORKER: EXIT THREAD
        If PCMMP3.CancellationPending = True Then e.Cancel = True

    End Sub

    Private Sub PCMMP3_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles PCMMP3.RunWorkerCompleted

        'END TIMER [BM]
        _eTimeA = DateTime.Now
        _dTime = _eTimeA.Subtract(_sTimeA)

        'CHANGE BUTTON TO NORMAL
        bSTART.BackgroundImageLayout = ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = Color.Transparent
        bSTART.ForeColor = Color.Black
        bSTART.Text = "START"
        bSTART.Enabled = False

        'STOP CHILD THREAD
        WORKER = String.Empty

        'KEEP BUTTON LOCKED_OUT WHILE STOPPING 
        If e.Cancelled Or e.Error IsNot Nothing Then 'CANCELLED
            CONVERT_AUDIO_STOP_ERROR()
        Else 'COMPLETED
            CONVERT_AUDIO_FINISH()
        End If

    End Sub

#End Region

#Region "AUDIO_CONVERT HANDLER FUNCTIONS"

    'NORMALISE_AUDIO
    Private Sub azidHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles azidCLI.ErrorDataReceived

        'ACC/AC3/INV/AVC [PASS1] WAV NORMALISATION PROGRESS
        'NOTE: NULLS SOMETIMES RECEIVED
        If String.IsNullOrEmpty(outLine.Data) Then Exit Sub
        ' The parsing below depends on the line shape this pattern accepts. Loosening the pattern
        ' lets through lines that make the index and Substring calls throw.
        If regexazidPERCENT.IsMatch(outLine.Data.Trim) = False Then Exit Sub
        ' True on the thread that reads the redirected stream. False only when the handler is
        ' called on the UI thread itself.
        If labelPROGRESS.InvokeRequired Then 'TWO THREADS ARE RUNNING IN THE VIDEO HEAP [STDOUT+UI THREADS]

            'CROSS_THREAD CALL UI FROM "STDOUT STREAM THREAD"
            Dim txt As New azidCallBackText(AddressOf azidText)

            'EXECUTE [STDOUT TO UI] ON UI THREAD
            Dim myData() As Object = New Object() {outLine.Data}
            ' Invoke is synchronous, so the reading thread waits until the label is set. Progress
            ' lines therefore show in the order the tool wrote them.
            Me.Invoke(txt, myData)


        Else 'NOT IN THE VIDEO HEAP [UI THREADS]

            Dim arr() As String = outLine.Data.Split("["c)

            ' Takes the third "[" piece, cuts it to its first three characters and trims it. For
            ' example, "a[b[ 45%]" gives " 45", then "45". A line with fewer than three pieces, or
            ' with a third piece shorter than three characters, throws.
            labelPROGRESS.Text = "Decompressing and downmixing audio: " & arr(2).Substring(0, 3).Trim & "%"
            Erase arr

        End If

    End Sub
    Private Sub azidText(ByVal consoleTEXT As String)

        Dim arr() As String = consoleTEXT.Split("["c)
        ' Same parsing as azidHandler; keep the two in step.
        labelPROGRESS.Text = "Decompressing and downmixing audio: " & arr(2).Substring(0, 3).Trim & "%"
        Erase arr

    End Sub

    'NORMALISE_AUDIO
    Private Sub normHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles normCLI.ErrorDataReceived

        'LAME [PASS1] NORMALISATION PROGRESS
        'NOTE: NULLS SOMETIMES RECEIVED
        If String.IsNullOrEmpty(outLine.Data) Then Exit Sub
        If regexnormPERCENT.IsMatch(outLine.Data.Trim) = False Then Exit Sub
        If labelPROGRESS.InvokeRequired Then 'TWO THREADS ARE RUNNING IN THE VIDEO HEAP [STDOUT+UI THREADS]

            'CROSS_THREAD CALL UI FROM "STDOUT STREAM THREAD"
            Dim txt As New normCallBackText(AddressOf normText)

            'EXECUTE [STDOUT TO UI] ON UI THREAD
            Dim myData() As Object = New Object() {outLine.Data}
            Me.Invoke(txt, myData)

        Else 'NOT IN THE VIDEO HEAP [UI THREADS]

            'EXTRACT TIME ELAPSED
            If regexnormNUMBER.IsMatch(outLine.Data) = True Then labelPROGRESS.Text = "Normalising audio file (maximising volume): " & outLine.Data

        End If

    End Sub
    ''' <summary>
    ''' Shows the whole line, but only when it also passes regexnormNUMBER.
    ''' </summary>
    Private Sub normText(ByVal consoleTEXT As String)

        'EXTRACT TIME ELAPSED
        If regexnormNUMBER.IsMatch(consoleTEXT) = True Then labelPROGRESS.Text = "Normalising audio file (maximising volume):  " & consoleTEXT

    End Sub

    'COMPRESS_ENCODE_AUDIO
    Private Sub lameHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles lameCLI.ErrorDataReceived

        'LAME [PASS1] ENCODE PROGRESS
        'NOTE: NULLS SOMETIMES RECEIVED
        If String.IsNullOrEmpty(outLine.Data) Then Exit Sub
        ' Only lines passing this pattern reach the "(" and "%" parsing below; all other lines are
        ' dropped silently.
        If regexlamePERCENT.IsMatch(outLine.Data.Trim) = False Then Exit Sub
        If labelPROGRESS.InvokeRequired Then 'TWO THREADS ARE RUNNING IN THE VIDEO HEAP [STDOUT+UI THREADS]

            'CROSS_THREAD CALL UI FROM "STDOUT STREAM THREAD"
            Dim txt As New lameCallBackText(AddressOf lameText)

            'EXECUTE [STDOUT TO UI] ON UI THREAD
            Dim myData() As Object = New Object() {outLine.Data}
            Me.Invoke(txt, myData)

        Else 'NOT IN THE VIDEO HEAP [UI THREADS]

            'EXTRACT TIME ELAPSED
            Dim arr() As String = outLine.Data.Split("|"c)
            ' Takes the text between "(" and "%" in the part before the first "|". For example,
            ' "1200/5000 (24%)| 0:01" gives "24". The "(" must come before the "%" in that part,
            ' or Substring throws.
            labelPROGRESS.Text = "Compressing and encoding audio file: " & arr(0).Trim.Substring(arr(0).Trim.IndexOf("(") + 1, arr(0).Trim.IndexOf("%") - (arr(0).Trim.IndexOf("(") + 1)) & "%"
            Erase arr

        End If

    End Sub
    Private Sub lameText(ByVal consoleTEXT As String)

        Dim arr() As String = consoleTEXT.Split("|"c)
        ' Same parsing as lameHandler; keep the two in step.
        labelPROGRESS.Text = "Compressing and encoding audio file: " & arr(0).Trim.Substring(arr(0).Trim.IndexOf("(") + 1, arr(0).Trim.IndexOf("%") - (arr(0).Trim.IndexOf("(") + 1)) & "%"
        Erase arr

    End Sub

    Private Sub lame2Handler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles lame2CLI.ErrorDataReceived

        'LAME-2 [PASS1] ENCODE PROGRESS
        'NOTE: NULLS SOMETIMES RECEIVED
        If String.IsNullOrEmpty(outLine.Data) Then Exit Sub
        If regexlame2PERCENT.IsMatch(outLine.Data.Trim) = False Then Exit Sub
        If labelPROGRESS.InvokeRequired Then 'TWO THREADS ARE RUNNING IN THE VIDEO HEAP [STDOUT+UI THREADS]

            'CROSS_THREAD CALL UI FROM "STDOUT STREAM THREAD"
            Dim txt As New lame2CallBackText(AddressOf lame2Text)

            'EXECUTE [STDOUT TO UI] ON UI THREAD
            Dim myData() As Object = New Object() {outLine.Data}
            Me.Invoke(txt, myData)

        Else 'NOT IN THE VIDEO HEAP [UI THREADS]

            'EXTRACT TIME ELAPSED
            Dim arr() As String = outLine.Data.Split("|"c)
            ' Same parsing as lameHandler; keep in step.
            labelPROGRESS.Text = "Compressing and encoding audio file: " & arr(0).Trim.Substring(arr(0).Trim.IndexOf("(") + 1, arr(0).Trim.IndexOf("%") - (arr(0).Trim.IndexOf("(") + 1)) & "%"
            Erase arr

        End If

    End Sub
    Private Sub lame2Text(ByVal consoleTEXT As String)

        'EXTRACT TIME ELAPSED
        Dim arr() As String = consoleTEXT.Split("|"c)
        labelPROGRESS.Text = "Compressing and encoding audio file: " & arr(0).Trim.Substring(arr(0).Trim.IndexOf("(") + 1, arr(0).Trim.IndexOf("%") - (arr(0).Trim.IndexOf("(") + 1)) & "%"
        Erase arr

    End Sub

    Private Sub lame3Handler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles lame3CLI.ErrorDataReceived

        'LAME-3 [PASS1] ENCODE PROGRESS
        'NOTE: NULLS SOMETIMES RECEIVED
        If String.IsNullOrEmpty(outLine.Data) Then Exit Sub
        If regexlame3PERCENT.IsMatch(outLine.Data.Trim) = False Then Exit Sub
        If labelPROGRESS.InvokeRequired Then 'TWO THREADS ARE RUNNING IN THE VIDEO HEAP [STDOUT+UI THREADS]

            'CROSS_THREAD CALL UI FROM "STDOUT STREAM THREAD"
            Dim txt As New lameCallBackText(AddressOf lame3Text)

            'EXECUTE [STDOUT TO UI] ON UI THREAD
            Dim myData() As Object = New Object() {outLine.Data}
            Me.Invoke(txt, myData)

        Else 'NOT IN THE VIDEO HEAP [UI THREADS]

            'EXTRACT TIME ELAPSED
            Dim arr() As String = outLine.Data.Split("|"c)
            ' Same parsing as lameHandler; keep in step.
            labelPROGRESS.Text = "Compressing and encoding audio file: " & arr(0).Trim.Substring(arr(0).Trim.IndexOf("(") + 1, arr(0).Trim.IndexOf("%") - (arr(0).Trim.IndexOf("(") + 1)) & "%"
            Erase arr

        End If

    End Sub
    Private Sub lame3Text(ByVal consoleTEXT As String)

        'EXTRACT TIME ELAPSED
        Dim arr() As String = consoleTEXT.Split("|"c)
        labelPROGRESS.Text = "Compressing and encoding audio file: " & arr(0).Trim.Substring(arr(0).Trim.IndexOf("(") + 1, arr(0).Trim.IndexOf("%") - (arr(0).Trim.IndexOf("(") + 1)) & "%"
        Erase arr

    End Sub

#End Region

#Region "CONVERT_AUDIO START/STOP/FINISH"

    ''' <summary>
    ''' Stop and error path. Removes every temporary audio file and the AVS script of the current
    ''' movie, then abandons the whole batch, not only this movie.
    ''' </summary>
    Private Sub CONVERT_AUDIO_STOP_ERROR()

        'DELETE TRUNCATED AUDIO FILE
        labelPROGRESS.Text = "Deleting temporary and truncated audio files..."
        labelPROGRESS.Refresh()
        ' Refresh paints the message at once, and the one-second pause keeps it readable before
        ' deletion starts.
        Threading.Thread.Sleep(1000)
        Application.DoEvents()

        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav")
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS) Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)

        labelPROGRESS.Text = "Deleting temporary and truncated audio files..."
        labelPROGRESS.Refresh()
        Threading.Thread.Sleep(1000)
        Application.DoEvents()

        'WRITE PROCESS STOPPED MESSAGE IN UI
        ListBox1.Items.Add(String.Empty)
        ListBox1.Items.Add("PROCESS HAS BEEN STOPPED")
        ' Scrolls so the newest line is visible.
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents()

        'RE-ENABLE SCREENSAVER [NOT ALLOWED DURING EXEC]
        SCREENSAVER_RESTORE()

        'REVERT TO 1ST ITEM
        c = 0

        'CLEAR LIST
        listBATCH.Items.Clear()

        'CONTROLS: IDLE
        CONTROLS_IDLE()

        ListBox1.Visible = True

    End Sub

    ''' <summary>
    ''' Success path. Records the audio duration, removes the intermediate WAV and hands over to
    ''' video encoding. _A.mp3 is kept here, while the stop path deletes it.
    ''' </summary>
    Private Sub CONVERT_AUDIO_FINISH()

        'AUDIO [PASS1] HAS CONVERTED/DECODED
        'SHOW DURATION FOR AUDIO
        _eTimeA = DateTime.Now
        _dTime = _eTimeA.Subtract(_sTimeA)

        ' TimeSpan.Hours drops whole days, so a run longer than 24 hours wraps. For example, 1 h 5
        ' min 9 s gives "01:05:09".
        MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")

        'REPLACE "AUDIO COMMENCED" OUTPUT TEXT WITH FINISH MESSAGE
        ListBox1.Items.RemoveAt(ListBox1.Items.Count - 1)
        ' The entry removed above must be the "audio commenced" line. An empty list makes RemoveAt
        ' throw.
        ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents()

        'DELETE REDUNDANT AUDIO FILE
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav")

        'HIDE PROGRESS
        panelPROGRESS.Visible = False

        'INITIALISE VIDEO_HEAP
        CONVERT_VIDEO_START()

    End Sub

#End Region

#End Region

#Region "VIDEO_CONVERT"

#Region "VIDEO_CONVERT START/STOP/FINISH/" 

    ''' <summary>
    ''' Runs SynthCONVERT before any encoder command is built, then starts exactly one background
    ''' pass. The video timer starts only after that worker is running.
    ''' </summary>
    Private Sub CONVERT_VIDEO_START()

        'SYNTHESIS AUGMENTATION [AVISYNTH SCRIPT]
        SynthCONVERT()

        'LETS DELETE ANY RESIDUALS/REDUNANTS TO MAKE LIFE EASIER
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi")

        'ENCODE PASS1/PASS2
        Select Case MOVIE(c).CONVERSION_MODE

            ' Only "QUANT" gives a single pass. Every other value, including an empty one, goes to
            ' the two-pass branch.
            Case "QUANT" 'ENCODE PASS (1/1) [SINGLE_PASS]

                ListBox1.Items.Add("VIDEO: Encoding Pass 1/1...") 'DEMARCATION
                ListBox1.TopIndex = ListBox1.Items.Count - 1
                Application.DoEvents()

                'UPDATE AND DISPLAY PROGRESS
                labelPROGRESS.Text = "Initialising 'single pass' video encode"
                panelPROGRESS.Visible = True
                labelPROGRESS.Refresh()
                Threading.Thread.Sleep(10)
                Application.DoEvents()

                'GENERATE COMMAND-LINE STRING
                Select Case MOVIE(c).VIDEO_FOURCC

                    ' Any FOURCC other than XVID or DIVX builds no command here, yet the worker
                    ' below still starts.
                    Case "XVID"
                        XVID_SINGLEPASS(MOVIE(c).HQ)

                    Case "DIVX"
                        DIVX_SINGLEPASS(MOVIE(c).HQ)

                End Select

                'RUN CLI PROCESS ASYNCHRONOUSLY
                WORKER = "PASS1_1"
                ' A new worker for each run. Assigning the WithEvents field reattaches the Handles
                ' clauses to the new instance.
                PASS1_1 = New ComponentModel.BackgroundWorker
                ' Must be True, or CancelAsync throws InvalidOperationException.
                PASS1_1.WorkerSupportsCancellation = True
                PASS1_1.RunWorkerAsync()

            Case Else 'ENCODE PASS (1/2) [MULTI_PASS]

                ListBox1.Items.Add("VIDEO: Encoding Pass 1/2...") 'DEMARCATION
                ListBox1.TopIndex = ListBox1.Items.Count - 1
                Application.DoEvents()

                'UPDATE AND DISPLAY PROGRESS
                labelPROGRESS.Text = "Initialising first pass of video encode"
                panelPROGRESS.Visible = True
                labelPROGRESS.Refresh()
                Threading.Thread.Sleep(10)
                Application.DoEvents()

                'GENERATE COMMAND-LINE STRING
                Select Case MOVIE(c).VIDEO_FOURCC

                    Case "XVID"
                        XVID_MULTIPASS_1(MOVIE(c).HQ)

                    Case "DIVX"
                        DIVX_MULTIPASS_1(MOVIE(c).HQ)

                End Select

                'RUN CLI PROCESS ASYNCHRONOUSLY
                WORKER = "PASS1_2"
                ' A new worker for each run. Assigning the WithEvents field reattaches its Handles
                ' clauses.
                PASS1_2 = New ComponentModel.BackgroundWorker
                ' Must be True, or CancelAsync throws InvalidOperationException.
                PASS1_2.WorkerSupportsCancellation = True
                PASS1_2.RunWorkerAsync()

        End Select

        'CHANGE BUTTON FORMAT TEMPORARILY TO 'STOP!'
        bSTART.BackgroundImageLayout = ImageLayout.Stretch
        bSTART.BackgroundImage = My.Resources.BGred
        bSTART.ForeColor = Color.White
        bSTART.Text = "STOP!"
        bSTART.Enabled = True

        'TRACK VIDEO CONVERSION TIME [START]
        _sTimeV = DateTime.Now

    End Sub

#End Region


#Region "CONVERT_VIDEO PASS 1/1 [XVID/QUANT/HQ/]"

    'PROCESS TO CAPTURE & REDIRECT STDOUT STREAM [FOR PASS 1/1]
    Private WithEvents pass11CLI As Process

    Private Sub PASS1_1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles PASS1_1.DoWork

        'INITIALISE THE PROCESS USING CHILD THREADS OF "BACKGROUNDWORKER"
        Dim INPUT_FILE, OUTPUT_FILE As String

        'INPUT FILE: SOURCE AVS_TREATED FILE
        INPUT_FILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS & """" 'SOURCE
        OUTPUT_FILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi""" 'DESTINATION

        'EXECUTE CLI PROCESS & CAPTURE STDOUT STREAM
        If pass11CLI IsNot Nothing Then pass11CLI.Dispose()
        pass11CLI = New Process
        With pass11CLI.StartInfo
            .FileName = "Files\avs2avi.exe"
            .WorkingDirectory = Application.StartupPath

            ' Quoted input and output come first, then the codec FOURCC taken from the movie.
            .Arguments = INPUT_FILE & " " & OUTPUT_FILE & " -p 0 -c " & MOVIE(c).VIDEO_FOURCC & " -f -w"
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
        End With

        'BEGIN VIDEO PROCESSING
        pass11CLI.Start()
        ' avs2avi progress is read from standard output, unlike lame, which reports on standard
        ' error.
        pass11CLI.BeginOutputReadLine() '<= IMPORTANT SEE [pass11Handler]
        pass11CLI.BeginErrorReadLine()

        While pass11CLI.HasExited = False 'NOT FINISHED YET
            Threading.Thread.Sleep(10)
            Application.DoEvents()
            If PASS1_1.CancellationPending = True Then
                'WAIT UNTIL FINISHED...IF USER CLICKED 'STOP', DO NOT SHOW WAIT DIALOG PANEL
                Exit While
            End If
        End While

        'EXITED PROCESS [WAS NOT CANCELLED OR COMPLETED]
        If pass11CLI.HasExited = False Then pass11CLI.Kill()

        'BACKGROUNDWORKER: EXIT THREAD
        If PASS1_1.CancellationPending = True Then e.Cancel = True
        ' A failed encoder takes the cleanup path too, as e.Error.
        If Not e.Cancel AndAlso pass11CLI.ExitCode <> 0 Then Throw New Exception("avs2avi.exe failed with exit code " & pass11CLI.ExitCode)

    End Sub

    Private Sub PASS1_1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles PASS1_1.RunWorkerCompleted

        'STOP VIDEO CONVERSION TIME [STOP]
        _eTimeV = DateTime.Now
        ' Measured from just after the worker was started in CONVERT_VIDEO_START.
        _dTime = _eTimeV.Subtract(_sTimeV)

        'CHANGE BUTTON TO NORMAL
        bSTART.BackgroundImageLayout = ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = Color.Transparent
        bSTART.ForeColor = Color.Black
        bSTART.Text = "START"
        bSTART.Enabled = False

        'STOP CHILD THREAD
        WORKER = String.Empty

        'KEEP BUTTON 
        If e.Cancelled Or e.Error IsNot Nothing Then
            CONVERT_VIDEO_STOP_ERROR()
            Exit Sub
        Else

            'UPDATE UI THAT THREAD [PASS 1/1] HAS BEEN OPEN AND COMPLETE
            'GET DURATION AND FPS
            MOVIE(c).DURATION_VIDEO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")

            'SETUP: TRACK FPS USING VIDEO ENCODING SPEED
            MOVIE(c).DURATION_FPS0 = FPS

            ' Replaces the "Encoding Pass 1/1..." line added in CONVERT_VIDEO_START.
            ListBox1.Items.RemoveAt(ListBox1.Items.Count - 1)
            ' FPS is read as it stands when the pass ends.
            ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "] SPEED: " & MOVIE(c).DURATION_FPS0 & "FPS")
            ListBox1.TopIndex = ListBox1.Items.Count - 1
            Application.DoEvents()

            CONVERT_VIDEO_FINISH()

        End If

    End Sub

#End Region

#End Region

End Class
