Imports System.IO
Imports System.Security.Permissions
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private WithEvents pass12CLI As Process
    Private WithEvents pass22CLI As Process

#Region " AVS to AVI - CLI "


#Region " VIDEO ENCODE PASS 1/2 - avs2avi.exe "
    ' This section will handle the first pass of the MPEG4 encoding
    ' and it will also handle it in a background worker, since the avs2avi.exe
    ' does not support switches for displaying specific data
    ' such as the current video frame being encoded this is a similar
    ' design to MEncoders switches that allow this sort of information
    ' to be conveniently placed next to one another in one line
    ' This will allow the GUI to display all of the data in one place
    ' See pass12Handler and pass12Text for progressive encoding information


    Private Sub PASS1_2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles PASS1_2.DoWork
        'avs2avi.exe [filename].avs [filename].avi -p 0 -c xvid -f -w

        Dim strInput, strOutput As String

        ' INPUT_FOLDER_TEMP is joined without a separator. If it names a folder, it must already
        ' end in one.
        strInput = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS & """"
        strOutput = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & """"

        ' The previous run's process is released before a new one takes its place.
        If pass12CLI IsNot Nothing Then pass12CLI.Dispose()
        pass12CLI = New Process
        With pass12CLI.StartInfo
            .FileName = "Files\avs2avi.exe"
            .WorkingDirectory = Application.StartupPath
            ' The paths are quoted so folders with spaces stay single arguments.
            .Arguments = strInput & " " & strOutput & " -p 0 -c " & MOVIE(c).VIDEO_FOURCC & " -f -w"
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
        End With

        pass12CLI.Start() 'LAUNCH THE CLI.
        ' Asynchronous reading may only begin after Start. Each line then reaches pass12Handler.
        pass12CLI.BeginOutputReadLine() 'START READING 
        ' Standard error is drained as well, so a full error pipe can't block the encoder.
        pass12CLI.BeginErrorReadLine()
        'BEGIN WATCHING FOR CANCELLATION WHILE THE JOB IS PROCESSING
        While Not pass12CLI.HasExited
            'Prevents GUI from freezing by slowing process loop with Sleep().
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
            'Was there any request for cancellation?
            If PASS1_2.CancellationPending Then
                ' Leaves the encoder running so the kill below can stop it.
                Exit While
            End If
        End While
        'KILL THE PROCESS IF IT'S NECESSARY
        If Not pass12CLI.HasExited Then
            ' Kill is only called while the process is still running, because it can throw on one
            ' that has already exited.
            pass12CLI.Kill()
        End If
        If PASS1_2.CancellationPending Then
            ' Marks the result as cancelled so RunWorkerCompleted takes the cleanup path.
            e.Cancel = True
        ElseIf pass12CLI.ExitCode <> 0 Then
            ' A failed encoder takes the cleanup path too, as e.Error.
            Throw New Exception("avs2avi.exe failed with exit code " & pass12CLI.ExitCode)
        End If
    End Sub

    Private Sub PASS1_2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles PASS1_2.RunWorkerCompleted
        'PROCESS COMPLETED
        _eTimeV = Date.Now
        _dTime = _eTimeV.Subtract(_sTimeV)
        'RESET START BUTTON
        With bSTART
            .BackgroundImageLayout = ImageLayout.None
            .BackgroundImage = Nothing
            .BackColor = Color.Transparent
            .ForeColor = Color.Black
            .Text = "START"
            ' Stays disabled between passes and is only enabled again as STOP once pass 2 is
            ' running.
            .Enabled = False
        End With
        ' Cleared before the error check, so the stop path also leaves no job marked as running.
        WORKER = String.Empty 'THIS CONTROLS EVENT HANDLERS FOR SCREEN SAVER AT FORM ACTIVATE
        ' A cancel and an exception in DoWork are both routed to the same cleanup and reset.
        If e.Cancelled Or e.Error IsNot Nothing Then
            CONVERT_VIDEO_STOP_ERROR()
            Exit Sub
        End If

        With MOVIE(c)
            ' Hours is only the hour component, so a run of a day or longer loses whole days.
            .DURATION_VIDEO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
        End With

        ' Average speed with one second taken off the elapsed time and one frame per second added
        ' back. For example, 3000 frames in 61 seconds gives 3000 / 60 + 1 = 51. A pass of two
        ' seconds or less counts as one second, so the divisor never reaches zero.
        MOVIE(c).DURATION_FPS1 = CInt(MOVIE(c).FRAMES / Math.Max(_dTime.TotalSeconds - 1, 1) + 1)
        'LOG END TIME AND DURATION
        ListBox1.Items.RemoveAt(ListBox1.Items.Count - 1)
        ' The last log entry, the pass-in-progress line, was just removed and is replaced here by
        ' the completed line. The log must hold at least one entry.
        ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "]" & " SPEED: " & MOVIE(c).DURATION_FPS1 & "FPS")
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents() 'ensure screen updates.

        ListBox1.Items.Add("VIDEO: Encoding Pass 2/2...")
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents() 'ensure screen updates.

        labelPROGRESS.Text = "Initialising second pass of video encode"
        panelPROGRESS.Visible = True
        labelPROGRESS.Refresh()
        System.Threading.Thread.Sleep(10)
        Application.DoEvents() 'ensure screen updates.

        ' The second-pass setup only runs for XVID or DIVX. Any other FOURCC goes straight into
        ' pass 2.
        If MOVIE(c).VIDEO_FOURCC = "XVID" Then
            XVID_MULTIPASS_2(MOVIE(c).HQ)
        ElseIf MOVIE(c).VIDEO_FOURCC = "DIVX" Then
            DIVX_MULTIPASS_2(MOVIE(c).HQ)
        End If

        ' Set before the worker starts, so form-activate handling already sees a job in progress.
        WORKER = "PASS2_2"
        'CREATE NEW INSTANCE OF BACKGROUNDWORKER
        PASS2_2 = New BackgroundWorker 'CREATE NEW WORKER
        ' BACKGROUND WORKER OPTIONS
        PASS2_2.WorkerSupportsCancellation = True
        'RUN VIDEO ENCODE PROCESS 2
        PASS2_2.RunWorkerAsync()

        'START BUTTON
        With bSTART
            .BackgroundImageLayout = ImageLayout.Stretch
            .BackgroundImage = My.Resources.BGred
            .ForeColor = Color.White
            .Text = "STOP!"
            .Enabled = True
        End With

        'START TIMER
        _sTimeV = Date.Now

    End Sub

#End Region


#Region " VIDEO ENCODE PASS 2/2 - avs2avi.exe "

    Private Sub PASS2_2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles PASS2_2.DoWork
        'avs2avi.exe [filename].avs [filename].avi -p 0 -c xvid -f -w
        Dim strInput, strOutput As String

        strInput = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS & """"
        ' Pass 2 writes to the same _V.avi path as pass 1, and CONVERT_VIDEO_FINISH takes its file
        ' from this path.
        strOutput = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & """"

        If pass22CLI IsNot Nothing Then pass22CLI.Dispose()
        pass22CLI = New Process
        With pass22CLI.StartInfo
            .FileName = "Files\avs2avi.exe"
            .WorkingDirectory = Application.StartupPath
            .Arguments = strInput & " " & strOutput & " -p 0 -c " & MOVIE(c).VIDEO_FOURCC & " -f -w"
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
        End With

        pass22CLI.Start() 'LAUNCH THE CLI.
        pass22CLI.BeginOutputReadLine() 'START READING 
        pass22CLI.BeginErrorReadLine()
        'BEGIN WATCHING FOR CANCELLATION WHILE THE JOB IS PROCESSING
        While Not pass22CLI.HasExited
            'Prevents GUI from freezing by slowing process loop with Sleep().
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
            'Was there any request for cancellation?
            If PASS2_2.CancellationPending Then
                Exit While
            End If
        End While
        'KILL THE PROCESS IF IT'S NECESSARY
        If Not pass22CLI.HasExited Then
            pass22CLI.Kill()
        End If
        If PASS2_2.CancellationPending Then
            e.Cancel = True
        ElseIf pass22CLI.ExitCode <> 0 Then
            Throw New Exception("avs2avi.exe failed with exit code " & pass22CLI.ExitCode)
        End If
    End Sub


    Private Sub PASS2_2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles PASS2_2.RunWorkerCompleted
        'PROCESS COMPLETED
        _eTimeV = Date.Now
        _dTime = _eTimeV.Subtract(_sTimeV)
        'RESET START BUTTON
        With bSTART
            .BackgroundImageLayout = ImageLayout.None
            .BackgroundImage = Nothing
            .BackColor = Color.Transparent
            .ForeColor = Color.Black
            .Text = "START"
            .Enabled = False
        End With
        WORKER = String.Empty 'THIS CONTROLS EVENT HANDLERS FOR SCREEN SAVER AT FORM ACTIVATE
        If e.Cancelled Or e.Error IsNot Nothing Then
            CONVERT_VIDEO_STOP_ERROR()
            Exit Sub
        End If

        With MOVIE(c)
            .DURATION_VIDEO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
        End With

        ' Same speed estimate as pass 1, timed from the reset of _sTimeV when pass 2 started. For
        ' example, 3000 frames in 61 seconds gives 51.
        MOVIE(c).DURATION_FPS2 = CInt(MOVIE(c).FRAMES / Math.Max(_dTime.TotalSeconds - 1, 1) + 1)
        'LOG END TIME AND DURATION
        ListBox1.Items.RemoveAt(ListBox1.Items.Count - 1)
        ListBox1.Items.Add("VIDEO: Completed [" & MOVIE(c).DURATION_VIDEO & "]" & " SPEED: " & MOVIE(c).DURATION_FPS2 & "FPS")
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents() 'screen update

        'CONVERT VIDEO CLEANUP AND OPERATIONS AFTER DIV-X PROCESS COMPLETE
        CONVERT_VIDEO_FINISH()

    End Sub

#End Region


#Region " VIDEO ENCODE PASS 1/1 - avs2avi.exe - Outline Handler/Text "

    'OUTPUT ENCODING PROGRESS
    Private Sub pass11Handler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles pass11CLI.OutputDataReceived
        'OUTPUT FROM PROCESS
        If String.IsNullOrEmpty(outLine.Data) Then Exit Sub
        'RETURN IF NOT GENERAL PROGRESS
        If Not regexpass11PROGRESS.IsMatch(outLine.Data.Trim) Then Exit Sub

        If labelPROGRESS.InvokeRequired Then
            Dim d As New pass11CallBackText(AddressOf pass11Text)
            Me.Invoke(d, New Object() {outLine.Data})
        Else
            Dim x As String()
            Dim frameETA, framePERCENTAGE As Integer
            ' Same parsing as pass12Handler: frame at index 1, speed at 3, remaining milliseconds
            ' at 4.
            x = outLine.Data.Split(" "c)
            'CALCULATE PERCENTAGE (DEFINE FRAME COUNT!)
            framePERCENTAGE = CInt((x(1) / MOVIE(c).FRAMES) * 100)
            If x(3).Contains(".") Then
                FPS = x(3).Substring(0, x(3).IndexOf("."))
            End If
            frameETA = x(4)
            'CALCULATE CURRENT PERCENTAGE DIRECTLY!!
            labelPROGRESS.Text = "Encoding Video: " & framePERCENTAGE.ToString & "%  Speed: " & _
                FPS.ToString & "  ETA: " & _
                (CLng(frameETA / 1000) \ 3600).ToString("0") & ":" & _
                CLng(frameETA / 1000 \ 60 Mod 60).ToString("0#") & ":" & _
                CDbl(frameETA / 1000 Mod 60).ToString("0#")
            x = Nothing

        End If

    End Sub

    'IF INVOKE IS REQUIRED CALLBACK WILL REQUEST MAIN PROCESS
    Private Sub pass11Text(ByVal consoleTEXT As String)
        Dim x As String()
        Dim frameETA, framePERCENTAGE As Integer
        x = consoleTEXT.Split(" "c)
        'CALCULATE PERCENTAGE (DEFINE FRAME COUNT!)
        framePERCENTAGE = CInt((x(1) / MOVIE(c).FRAMES) * 100)
        If x(3).Contains(".") Then
            FPS = x(3).Substring(0, x(3).IndexOf("."))
        End If
        frameETA = x(4)
        'CALCULATE CURRENT PERCENTAGE DIRECTLY!!
        labelPROGRESS.Text = "Encoding Video: " & framePERCENTAGE.ToString & "%  Speed: " & _
            FPS.ToString & "  ETA: " & _
            (CLng(frameETA / 1000) \ 3600).ToString("0") & ":" & _
            CLng(frameETA / 1000 \ 60 Mod 60).ToString("0#") & ":" & _
            CDbl(frameETA / 1000 Mod 60).ToString("0#")
        x = Nothing
    End Sub

#End Region


#Region " VIDEO ENCODE PASS 1/2 - avs2avi.exe - Outline Handler/Text "

    'OUTPUT ENCODING PROGRESS
    Private Sub pass12Handler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles pass12CLI.OutputDataReceived
        'OUTPUT FROM PROCESS
        If String.IsNullOrEmpty(outLine.Data) Then Exit Sub
        'RETURN IF NOT GENERAL PROGRESS
        If Not regexpass12PROGRESS.IsMatch(outLine.Data.Trim) Then Exit Sub

        ' OutputDataReceived fires on a thread other than the UI thread, so the label may only be
        ' set through Invoke.
        If labelPROGRESS.InvokeRequired Then
            Dim d As New pass12CallBackText(AddressOf pass12Text)
            ' Invoke blocks the output reader until the UI thread has applied the line, so
            ' progress lines are shown in order.
            Me.Invoke(d, New Object() {outLine.Data})
        Else
            Dim x As String()
            Dim frameETA, framePERCENTAGE As Integer
            ' The fields are counted on the untrimmed line, split at every single space, so two
            ' spaces in a row add an empty field and shift the indices. At least five fields are
            ' expected.
            x = outLine.Data.Split(" "c)
            'CALCULATE PERCENTAGE (DEFINE FRAME COUNT!)
            framePERCENTAGE = CInt((x(1) / MOVIE(c).FRAMES) * 100)
            ' The speed is cut at the decimal point, so 12.7 shows as 12. A value with no point
            ' leaves FPS at its previous reading.
            If x(3).Contains(".") Then
                FPS = x(3).Substring(0, x(3).IndexOf("."))
            End If
            ' Field 4 is the remaining time in milliseconds and is shown as h:mm:ss. For example,
            ' 3725000 is 3725 seconds and prints as 1:02:05.
            frameETA = x(4)
            'CALCULATE CURRENT PERCENTAGE DIRECTLY!!
            labelPROGRESS.Text = "Encoding Video: " & framePERCENTAGE.ToString & "%  Speed: " & _
                FPS.ToString & "  ETA: " & _
                (CLng(frameETA / 1000) \ 3600).ToString("0") & ":" & _
                CLng(frameETA / 1000 \ 60 Mod 60).ToString("0#") & ":" & _
                CDbl(frameETA / 1000 Mod 60).ToString("0#")
            x = Nothing

        End If

    End Sub

    'IF INVOKE IS REQUIRED CALLBACK WILL REQUEST MAIN PROCESS
    Private Sub pass12Text(ByVal consoleTEXT As String)
        Dim x As String()
        Dim frameETA, framePERCENTAGE As Integer
        x = consoleTEXT.Split(" "c)
        'CALCULATE PERCENTAGE (DEFINE FRAME COUNT!)
        framePERCENTAGE = CInt((x(1) / MOVIE(c).FRAMES) * 100)
        If x(3).Contains(".") Then
            FPS = x(3).Substring(0, x(3).IndexOf("."))
        End If
        frameETA = x(4)
        'CALCULATE CURRENT PERCENTAGE DIRECTLY!!
        labelPROGRESS.Text = "Encoding Video: " & framePERCENTAGE.ToString & "%  Speed: " & _
            FPS.ToString & "  ETA: " & _
            (CLng(frameETA / 1000) \ 3600).ToString("0") & ":" & _
            CLng(frameETA / 1000 \ 60 Mod 60).ToString("0#") & ":" & _
            CDbl(frameETA / 1000 Mod 60).ToString("0#")
        x = Nothing
    End Sub

#End Region


#Region " VIDEO ENCODE PASS 2/2 - avs2avi.exe - Outline Handler/Text "

    'OUTPUT ENCODING PROGRESS
    Private Sub pass22Handler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles pass22CLI.OutputDataReceived
        'OUTPUT FROM PROCESS
        If String.IsNullOrEmpty(outLine.Data) Then Exit Sub
        'RETURN IF NOT GENERAL PROGRESS
        If Not regexpass22PROGRESS.IsMatch(outLine.Data.Trim) Then Exit Sub

        If labelPROGRESS.InvokeRequired Then
            Dim d As New pass22CallBackText(AddressOf pass22Text)
            Me.Invoke(d, New Object() {outLine.Data})
        Else
            Dim x As String()
            Dim frameETA, framePERCENTAGE As Integer
            ' Same parsing as pass12Handler, applied to pass 2 output.
            x = outLine.Data.Split(" "c)
            'CALCULATE PERCENTAGE (DEFINE FRAME COUNT!)
            framePERCENTAGE = CInt((x(1) / MOVIE(c).FRAMES) * 100)
            If x(3).Contains(".") Then
                FPS = x(3).Substring(0, x(3).IndexOf("."))
            End If
            frameETA = x(4)
            'CALCULATE CURRENT PERCENTAGE DIRECTLY!!
            labelPROGRESS.Text = "Encoding Video: " & framePERCENTAGE.ToString & "%  Speed: " & _
                FPS.ToString & "  ETA: " & _
                (CLng(frameETA / 1000) \ 3600).ToString("0") & ":" & _
                CLng(frameETA / 1000 \ 60 Mod 60).ToString("0#") & ":" & _
                CDbl(frameETA / 1000 Mod 60).ToString("0#")
            x = Nothing

        End If

    End Sub

    'IF INVOKE IS REQUIRED CALLBACK WILL REQUEST MAIN PROCESS
    Private Sub pass22Text(ByVal consoleTEXT As String)
        Dim x As String()
        Dim frameETA, framePERCENTAGE As Integer
        x = consoleTEXT.Split(" "c)
        'CALCULATE PERCENTAGE (DEFINE FRAME COUNT!)
        framePERCENTAGE = CInt((x(1) / MOVIE(c).FRAMES) * 100)
        If x(3).Contains(".") Then
            FPS = x(3).Substring(0, x(3).IndexOf("."))
        End If
        frameETA = x(4)
        'CALCULATE CURRENT PERCENTAGE DIRECTLY!!
        labelPROGRESS.Text = "Encoding Video: " & framePERCENTAGE.ToString & "%  Speed: " & _
            FPS.ToString & "  ETA: " & _
            (CLng(frameETA / 1000) \ 3600).ToString("0") & ":" & _
            CLng(frameETA / 1000 \ 60 Mod 60).ToString("0#") & ":" & _
            CDbl(frameETA / 1000 Mod 60).ToString("0#")
        x = Nothing
    End Sub

#End Region


    ''' <summary>
    ''' Shared exit for a stopped or failed pass. It deletes every temporary and partial file that
    ''' exists, logs the stop, and returns the whole screen to idle.
    ''' </summary>
    Private Sub CONVERT_VIDEO_STOP_ERROR()

        labelPROGRESS.Text = "Deleting temporary and truncated video files..."
        labelPROGRESS.Refresh()
        ' Pauses on the UI thread so the message stays readable before the deletes.
        Thread.Sleep(1000)
        Application.DoEvents()

        'DELETE OLD VIDEO FILE
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
        End If
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav") Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav")
        End If
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
        End If
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi") Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi")
        End If
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS) Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)
        End If

        labelPROGRESS.Text = "Deleting temporary and truncated video files..."
        labelPROGRESS.Refresh()
        Thread.Sleep(1000)
        Application.DoEvents()

        ListBox1.Items.Add(String.Empty)
        ListBox1.Items.Add("PROCESS HAS BEEN STOPPED")
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents() 'screen update

        'NEXT SECTION DO NOT DISPEND - MOVIELOADED & c MUST BE RESET and give total control of screen back to the user!
        'STOP SCREEN SAVE (CLEAN UI! - GIVE BACK CONTROL TO THE USER)
        SCREENSAVER_RESTORE()

        ' The whole batch is dropped, not just the current movie. c, MovieLoaded and the batch
        ' list must be reset together.
        c = 0
        MovieLoaded = False
        listBATCH.Items.Clear()

        'RESET START BUTTON
        CONTROLS_IDLE()
        ListBox1.Visible = True

    End Sub

    ''' <summary>
    ''' Runs after a successful pass 2. Without audio the video file becomes the final output;
    ''' otherwise the mux worker is started.
    ''' </summary>
    Private Sub CONVERT_VIDEO_FINISH()
        If Not MOVIE(c).AUDIO_PRESENT Then
            'NO AUDIO AVAILABLE
            _eTime = Date.Now
            ' Measured from _sTime, the whole job, not the per-pass _sTimeV.
            _dTime = _eTime.Subtract(_sTime)

            'RESET START BUTTON
            With bSTART
                .BackgroundImageLayout = ImageLayout.None
                .BackgroundImage = Nothing
                .BackColor = Color.Transparent
                .ForeColor = Color.Black
                .Text = "START"
                .Enabled = False
            End With

            WORKER = String.Empty 'THIS CONTROLS EVENT HANDLERS FOR SCREEN SAVER AT FORM ACTIVATE
            'DELETE OLD FILE IF EXISTS
            If File.Exists(MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI) Then
                ' File.Move throws when the destination exists, so an earlier output with the same
                ' name is removed first.
                File.Delete(MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI)
            End If
            'MOVE VIDEO FILE
            File.Move(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi", MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI)

            ListBox1.Items.Add(String.Empty)
            ListBox1.TopIndex = ListBox1.Items.Count - 1
            Application.DoEvents() 'ensure screen updates

            AV_MUX_FINISH()
            Exit Sub 'WE DO NOT WISH THE REST OF THIS ROUTINE TO PROCESS! FINSH CONTROL!!
        End If

        ListBox1.Items.Add("MOVIE: Interleaving A/V...")
        ListBox1.TopIndex = ListBox1.Items.Count - 1
        Application.DoEvents()

        labelPROGRESS.Text = "Interleaving AUDIO with VIDEO... (Muxing)"
        panelPROGRESS.Visible = True
        labelPROGRESS.Refresh()
        System.Threading.Thread.Sleep(10)
        Application.DoEvents() 'ensure screen updates.

        WORKER = "MUX"

        ' A fresh worker is made for every job, as for PASS2_2.
        MUX = New BackgroundWorker
        MUX.WorkerSupportsCancellation = True
        MUX.RunWorkerAsync()

    End Sub


#Region " VIDEO MUX/CONVERT - avimux.exe "
    'EXTRACT VIDEO CONVERT AND MUX

#End Region

#End Region

End Class
