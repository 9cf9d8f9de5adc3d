' Muxes the current batch movie's converted audio and video temp streams into the final AVI by
' running an external muxer on the MUX BackgroundWorker, then cleans up and moves the batch on.
' MUX_DoWork builds the command line from MOVIE(c) and polls the process until it exits or
' cancellation is requested. MUX_RunWorkerCompleted records the elapsed time, resets the start
' button and routes to either the stop/error path or AV_MUX_FINISH. AV_MUX_FINISH deletes the temp
' streams, logs a timestamp and hands off to CONVERSION_COMPLETE, which copies subtitles, advances
' the shared index c and either ends the batch or starts the next movie's audio conversion.
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "DECLARATIONS"

    ''' <summary>
    ''' Holds the muxer process across runs; each DoWork disposes the previous instance before
    ''' creating a new one.
    ''' </summary>
    Dim WithEvents muxCLI As Process

#End Region

#Region "EVENT DELEGATES"

    Private Delegate Sub azidCallBackText(ByVal [text] As String)
    Private Delegate Sub normCallBackText(ByVal [text] As String)
    Private Delegate Sub pass11CallBackText(ByVal [text] As String)
    Private Delegate Sub pass12CallBackText(ByVal [text] As String)
    Private Delegate Sub pass22CallBackText(ByVal [text] As String)
    Private Delegate Sub lameCallBackText(ByVal [text] As String)
    Private Delegate Sub lame2CallBackText(ByVal [text] As String)
    Private Delegate Sub lame3CallBackText(ByVal [text] As String)

#End Region

#Region "MUXING EVENTS"

    Private Sub MUX_DoWork(ByVal sender As Object, _
        ByVal e As System.ComponentModel.DoWorkEventArgs) Handles MUX.DoWork

        Dim audioCL As String
        Dim outputCL As String
        Dim videoCL As String

        ' INPUT_FOLDER_TEMP acts as a path prefix that the temp file suffixes are appended to. The
        ' delay is joined straight after "o", so a delay of 120 gives "--audio o120" followed by
        ' the quoted "_A.mp3" path.
        audioCL = "--audio " & "o" & MOVIE(c).AUDIO_DELAY & " " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & Chr(34)
        videoCL = "--video " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & Chr(34)
        outputCL = "-o " & Chr(34) & MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI & Chr(34)

        ' For AC3 audio the whole argument is rebuilt, and only the file extension changes.
        If MOVIE(c).AUDIO_AC3 Then
            audioCL = "--audio " & "o" & MOVIE(c).AUDIO_DELAY & " " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3" & Chr(34)
        End If

        ' The previous run's process is released before a new one takes its place.
        If muxCLI IsNot Nothing Then muxCLI.Dispose()
        muxCLI = New Process
        With muxCLI.StartInfo
            .FileName = "Files\DivXMux.exe"
            .WorkingDirectory = Application.StartupPath
            .Arguments = audioCL & " " & videoCL & " " & outputCL
            ' Nothing is redirected, so no muxer output is read; completion is known only through
            ' HasExited.
            .UseShellExecute = True
            .RedirectStandardOutput = False
            .RedirectStandardInput = False
            .RedirectStandardError = False
            .WindowStyle = ProcessWindowStyle.Hidden
        End With

        muxCLI.Start()

        ' The loop ends either when the muxer exits or when CancelAsync has set
        ' CancellationPending, checking every 10 ms.
        While muxCLI.HasExited = False
            Threading.Thread.Sleep(10)
            Application.DoEvents()

            If MUX.CancellationPending Then
                Exit While
            End If
        End While

        ' Reached with the muxer still running only after cancellation; killing it stops it from
        ' writing to the output file.
        If muxCLI.HasExited = False Then muxCLI.Kill()

        ' Setting e.Cancel makes e.Cancelled True in RunWorkerCompleted, which sends the run down
        ' the stop/error path.
        If MUX.CancellationPending Then
            e.Cancel = True
        End If

    End Sub
    Private Sub MUX_RunWorkerCompleted(ByVal sender As Object, _
        ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles MUX.RunWorkerCompleted

        ' _dTime spans from _sTime, which is stamped before a movie's audio conversion starts, to
        ' the end of muxing.
        _eTime = System.DateTime.Now
        _dTime = _eTime.Subtract(_sTime)

        bSTART.BackgroundImageLayout = ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = Color.Transparent
        bSTART.ForeColor = Color.Black
        bSTART.Text = "START"
        bSTART.Enabled = False
        WORKER = String.Empty

        ' Both a cancellation and an exception thrown in DoWork go to the error path; only a clean
        ' run finishes the movie.
        If e.Cancelled = True Or e.Error IsNot Nothing Then
            CONVERT_VIDEO_STOP_ERROR()
        Else
            Call AV_MUX_FINISH()
        End If

    End Sub
    Private Sub AV_MUX_FINISH()

        ListBox1.Items.RemoveAt(ListBox1.Items.Count - 1)

        ' DELETE AUDIO AND VIDEO TEMP INPUT FILES
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS) Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi") Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi")
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS) Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)

        ' CALCULATE DURATION OF CONVERSION
        With MOVIE(c)
            ' Only the hours, minutes and seconds fields are used, so 1 h 5 min 9 s becomes
            ' "01:05:09", and whole days beyond 24 h are dropped.
            .DURATION_TOTAL = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")
            CURRENT_TIME = System.DateTime.Now
            ListBox1.Items.Add(String.Empty)
            ListBox1.Items.Add("================================ " & CURRENT_TIME.Hour.ToString("0#") & ":" & CURRENT_TIME.Minute.ToString("0#") & ":" & CURRENT_TIME.Second.ToString("0#") & " ================================")
            Application.DoEvents()
            ListBox1.TopIndex = ListBox1.Items.Count - 1
            ListBox1.Enabled = True
            ListBox1.Visible = True
        End With

        Call CONVERSION_COMPLETE()

    End Sub
    Private Sub CONVERSION_COMPLETE()

        Call RELEASE_MEMORY()

        If MOVIE(c).SUBS_TYPE = "EXT" Then
            EXTERNAL_SUBTITLES()
        End If

        If checkDELETE.Checked Then
            DELETE_TEMP()
        End If

        ' c is advanced only after subtitle copying and temp deletion, because both read MOVIE(c).
        c = c + 1

        ' With MOVIE_COUNT = 3, c becomes 3 after the third movie, so the batch ends and c goes
        ' back to 0.
        If c = MOVIE_COUNT Then
            Call SCREENSAVER_RESTORE()
            c = 0
            MovieLoaded = False
            listBATCH.Items.Clear()
            CONTROLS_IDLE()
            bSTART.Text = "START"
            ListBox1.Visible = True
            CRITICAL_ERROR = False
            CRITICAL_STOP = False
            CONVERSION_ACTIVE = False
            If checkSHUTDOWN.Checked Then SHUTDOWN_WINDOWS()
            dialog_INFO.Label1.Text = "All your selected jobs have finished..."
            dialog_INFO.Label2.Text = "Conversion complete."
            dialog_INFO.ShowDialog()
        Else
            ' c is zero-based, so c = 1 shows "Processing File: 2 of 3".
            labelDISPLAY.Text = "Processing File: " & CStr(c + 1) & " of " & CStr(MOVIE_COUNT)
            labelDISPLAY.Refresh()
            Threading.Thread.Sleep(10)
            Application.DoEvents()

            ' If the next source file is missing, the batch stops, c is reset and the controls
            ' return to idle.
            If SOURCE_EXISTS() = False Then
                ListBox1.Items.Add(String.Empty)
                ListBox1.Items.Add("PROCESS HAS BEEN STOPPED - SOURCE FILE DOES NOT EXISTS!")
                ListBox1.TopIndex = ListBox1.Items.Count - 1
                Application.DoEvents()
                SCREENSAVER_RESTORE()
                c = 0
                listBATCH.Items.Clear()
                CONTROLS_IDLE()
                ListBox1.Visible = True
                Exit Sub
            End If

            DISPLAY_MOVIE_INFO()

            ' Restarting _sTime here makes the next movie's duration count from the start of its
            ' audio conversion.
            _sTime = System.DateTime.Now
            CONVERT_AUDIO_START()

        End If

    End Sub
    Private Sub EXTERNAL_SUBTITLES()

        ' With On Error Resume Next, a failed delete or copy is skipped and the next line runs, so
        ' subtitle problems never raise an error to the caller.
        On Error Resume Next

        ' Output subtitle names reuse the AVI name with a new extension, so "movie.avi" becomes
        ' "movie.idx" in OUTPUT_FOLDER.
        Dim outputIDX As String = MOVIE(c).OUTPUT_FOLDER & System.IO.Path.ChangeExtension(MOVIE(c).OUTPUT_FILE_AVI, "idx")
        Dim outputSUB As String = MOVIE(c).OUTPUT_FOLDER & System.IO.Path.ChangeExtension(MOVIE(c).OUTPUT_FILE_AVI, "sub")
        Dim srtFile As String = MOVIE(c).OUTPUT_FOLDER & System.IO.Path.ChangeExtension(MOVIE(c).OUTPUT_FILE_AVI, "srt")

        ' Closed-caption subtitles are delivered as a single SRT. Otherwise the idx and sub files
        ' are each copied if present.
        If MOVIE(c).SUBS_CC Then
            If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.cc.srt") Then
                ' The existing target is deleted first because File.Copy without an overwrite flag
                ' fails when the destination exists.
                If IO.File.Exists(srtFile) Then IO.File.Delete(srtFile)
                IO.File.Copy(MOVIE(c).INPUT_FOLDER_TEMP & "subs.cc.srt", srtFile)
            End If

        Else
            If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx") Then
                If IO.File.Exists(outputIDX) Then IO.File.Delete(outputIDX)
                IO.File.Copy(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx", outputIDX)
            End If

            If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.sub") Then
                If IO.File.Exists(outputSUB) Then IO.File.Delete(outputSUB)
                IO.File.Copy(MOVIE(c).INPUT_FOLDER_TEMP & "subs.sub", outputSUB)
            End If
        End If

        srtFile = Nothing
        outputSUB = Nothing
        outputIDX = Nothing

    End Sub

#End Region


End Class
