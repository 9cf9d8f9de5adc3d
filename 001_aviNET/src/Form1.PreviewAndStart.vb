' Handles the preview screen, the file-size and bitrate estimates, the log file, the status
' display, the shutdown countdown and the start and stop of a batch conversion. Every routine
' reads or writes MOVIE(c), the entry picked by the shared index c, so c must point at the right
' movie before any of them runs. The estimate routines pass their results to each other through
' textSIZE and textBITRATE. EstimateSize sets a size, EstimateSetSize snaps it to a preset, and
' EstimateBitrate turns that size into a video bitrate. Start resets c to the first movie and
' begins with audio conversion; stop asks each running worker to cancel.
Imports System.IO
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " ASPECT RATIO SEED CALCULATION "

    ''' <summary>
    ''' Fills SCREEN_ASPECT_SEED with the picture's height-to-width ratio scaled by the target
    ''' display ratio. The four widescreen labels use 16/9 and any other label uses 4/3. For
    ''' example, 720x576 marked "16:9" gives 576 / 720 * 1.7778 = 1.4222.
    ''' </summary>
    Sub ASPECT_SEED_CALCULATE()

        Select Case MOVIE(c).INDEX_ASPECTRATIO
            Case "16:9"
                SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X * 1.7777777777777777)
            Case "2.21:1"
                SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X * 1.7777777777777777)
            Case "16:9,525"
                SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X * 1.7777777777777777)
            Case "16:9,625"
                SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X * 1.7777777777777777)
            Case Else
                SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X * 1.3333333333333333)
        End Select

        ' SCREEN_ASPECT_SEED is used as a string here, and the number-to-string conversion follows
        ' the current culture. A comma decimal separator is swapped for a period so the text stays
        ' the same on every locale.
        SCREEN_ASPECT_SEED = SCREEN_ASPECT_SEED.Replace(",", ".")

    End Sub

#End Region
#Region " SCREEN - PREVIEW "

    ''' <summary>
    ''' Snaps the preview width down to one of the fixed steps 720, 640, 560, 480 or 320 and caps
    ''' the height at that step's limit. It saves the width to settings, syncs comboWIDTH and
    ''' centres previewSCREEN on previewBG.
    ''' </summary>
    Sub SCREEN_SIZE_PREVIEW()

        ' SCREEN WIDTH
        Select Case MOVIE(c).SCREEN_WIDTH
            ' Worked example: a width of 700 fails "> 719" and matches "> 639", so it becomes 640.
            ' A height of 540 is then capped to 512, while 480 would stay as it is.
            Case Is > 719 ' WIDTH >= 720 ' PAL - NTSC ' DVD
                MOVIE(c).SCREEN_WIDTH = 720 : If MOVIE(c).SCREEN_HEIGHT > 576 Then MOVIE(c).SCREEN_HEIGHT = 576
            Case Is > 639 ' WIDTH >= 640 ' VGA
                MOVIE(c).SCREEN_WIDTH = 640 : If MOVIE(c).SCREEN_HEIGHT > 512 Then MOVIE(c).SCREEN_HEIGHT = 512
            Case Is > 559 ' WIDTH >= 560
                MOVIE(c).SCREEN_WIDTH = 560 : If MOVIE(c).SCREEN_HEIGHT > 448 Then MOVIE(c).SCREEN_HEIGHT = 448
            Case Is > 479 ' WIDTH >= 480
                MOVIE(c).SCREEN_WIDTH = 480 : If MOVIE(c).SCREEN_HEIGHT > 384 Then MOVIE(c).SCREEN_HEIGHT = 384
            Case Else   ' WIDTH < 480
                MOVIE(c).SCREEN_WIDTH = 320 : If MOVIE(c).SCREEN_HEIGHT > 256 Then MOVIE(c).SCREEN_HEIGHT = 256
        End Select
        My.Settings.SCREEN_WIDTH = MOVIE(c).SCREEN_WIDTH

        ' The combo list order is 720, 640, 560, 480, 320. The value 640 has no case of its own
        ' and reaches index 1 through Case Else.
        Select Case MOVIE(c).SCREEN_WIDTH
            Case 720 : comboWIDTH.SelectedIndex = 0
            Case 560 : comboWIDTH.SelectedIndex = 2
            Case 480 : comboWIDTH.SelectedIndex = 3
            Case 320 : comboWIDTH.SelectedIndex = 4
            Case Else
                comboWIDTH.SelectedIndex = 1
        End Select

        ' SCREEN SIZE
        previewSCREEN.Width = MOVIE(c).SCREEN_WIDTH
        previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT

        ' SCREEN LOCATION
        previewSCREEN.Left = previewBG.Left + 360 - (MOVIE(c).SCREEN_WIDTH / 2)
        ' The offsets 360 and 288 are half of 720x576, so Left and Top centre the screen inside
        ' previewBG. A 640x480 screen sits 40 px in from the left and 48 px down from the top.
        previewSCREEN.Top = previewBG.Top + 288 - (MOVIE(c).SCREEN_HEIGHT / 2)

    End Sub

#End Region
#Region " SIZE ESTIMATION AND CALCULATION "

    ''' <summary>
    ''' Estimates the output size in megabytes from the picture area, frame rate, length and a fixed
    ''' 128 kbit/s audio track. It then clamps the result to 1..2040 and hands it to EstimateSetSize
    ''' and EstimateBitrate.
    ''' </summary>
    Private Sub EstimateSize()
        Dim AudioMegabytes As Long
        Dim FrameKilobytes As Single
        Dim FrameBytes As Single
        Dim BitsPerPixel As Single
        ' Quality constant: 0.2 times the pixel count per frame.
        Const TotalBits As Single = 0.2 '  quality 0.2=good
        Dim SizeMegabytes As Integer
        Dim Resolution As Integer
        Resolution = MOVIE(c).SCREEN_WIDTH * MOVIE(c).SCREEN_HEIGHT
        BitsPerPixel = TotalBits
        FrameBytes = BitsPerPixel * Resolution
        ' FPS is divided by 1000 before it is used as frames per second, so a 25 fps movie carries
        ' 25000 here.
        FrameKilobytes = FrameBytes * (MOVIE(c).FPS / 1000) / 1024

        ' Audio is constant bitrate so
        ' can add it's component at this point 
        ' 128 kilobits per second = 16000 bytes per second 
        AudioMegabytes = 128000 * (MOVIE(c).LENGTH / 1000) / 8 / 1024 / 1024
        If Not MOVIE(c).AUDIO_PRESENT Then AudioMegabytes = 0

        ' Worked example: 640x480 at FPS 25000 for 5,400,000 ms. 307200 * 0.2 * 25 / 1024 = 1500,
        ' and 1500 * 5400 / 1024 / 8 ≈ 989. The audio is 128000 * 5400 / 8 / 1048576 ≈ 82, so the
        ' total is 1071 MB.
        SizeMegabytes = FrameKilobytes * (MOVIE(c).LENGTH / 1000) / 1024 / 8 + AudioMegabytes

        ' The limits 1 and 2040 match the floor and ceiling written by the other estimate
        ' routines.
        Select Case SizeMegabytes
            Case Is > 2040
                textSIZE.Text = "2040"
            Case Is < 1
                textSIZE.Text = "1"
            Case Else
                textSIZE.Text = SizeMegabytes.ToString
        End Select

        MOVIE(c).VIDEO_SIZE = Integer.Parse(textSIZE.Text)

        ' The order matters. EstimateSetSize rewrites textSIZE to a preset first, and only then
        ' does EstimateBitrate read textSIZE. In the example, 1071 becomes 1120 before the bitrate
        ' is worked out.
        EstimateSetSize(MOVIE(c).VIDEO_SIZE)
        EstimateBitrate()


        ' reset
        Resolution = 0
        BitsPerPixel = 0
        FrameBytes = 0
        FrameKilobytes = 0
        AudioMegabytes = 0
        SizeMegabytes = 0

    End Sub

    ''' <summary>
    ''' Turns the size in textSIZE into a video bitrate in kbit/s. It subtracts the audio bits and
    ''' the per-frame overhead from the total, divides by the length in seconds and clamps the
    ''' result to 128..5120.
    ''' </summary>
    Private Sub EstimateBitrate()

        ' When no movie is loaded, VIDEO_BITRATE keeps its old value even though EstimateSize has
        ' already changed the size.
        If Not MovieLoaded Then Exit Sub

        Dim TotalBits As Long
        Dim AudioBitrateBits As Long
        Dim ExtraBits As Long
        Dim VideoBitrate As Long
        Dim VideoBits As Long
        Dim MovieLengthSeconds As Long

        ' calculate total bit-rate
        TotalBits = Long.Parse(textSIZE.Text) * 1024 ^ 2 * 8
        ' LENGTH is in milliseconds. A length under 500 ms rounds to 0 seconds and is counted as
        ' one, so the division below stays finite.
        MovieLengthSeconds = Math.Max(CType(MOVIE(c).LENGTH / 1000, Long), 1)

        ' calculate audio bitrate
        AudioBitrateBits = MOVIE(c).AUDIO_BITRATE * 1000 * MovieLengthSeconds
        ' Allows 192 bits per frame. This amount, like the audio, is dropped when there is no
        ' audio track.
        ExtraBits = 192 * MOVIE(c).FRAMES

        ' no audio = no bitrate
        If Not MOVIE(c).AUDIO_PRESENT Then
            AudioBitrateBits = 0
            ExtraBits = 0
        End If

        ' calculate video bitrate from total-bitrate - extra - audio
        VideoBits = 192 * MOVIE(c).FRAMES
        ' A second 192 bits per frame is subtracted for every FOURCC except "XVID".
        If MOVIE(c).VIDEO_FOURCC = "XVID" Then VideoBits = 0
        ' Worked example: 1120 MB is 9,395,240,960 bits. Take away 128 kbit/s audio over 5400 s
        ' (691,200,000) and 2 * 192 * 135000 frames (51,840,000), then divide by 5400. That gives
        ' 1,602,259 bit/s, which becomes 1602 after the integer division by 1000.
        VideoBitrate = (TotalBits - AudioBitrateBits - ExtraBits - VideoBits) / MovieLengthSeconds
        VideoBitrate \= 1000

        ' The result is written back through textBITRATE, so VIDEO_BITRATE always holds the
        ' clamped value.
        Select Case VideoBitrate
            Case Is > 5120
                textBITRATE.Text = "5120"
            Case Is < 128
                textBITRATE.Text = "128"
            Case Else
                textBITRATE.Text = VideoBitrate.ToString
        End Select

        MOVIE(c).VIDEO_BITRATE = Integer.Parse(textBITRATE.Text)

        ' reset
        TotalBits = 0
        MovieLengthSeconds = 0
        AudioBitrateBits = 0
        VideoBitrate = 0
        VideoBits = 0
        ExtraBits = 0

    End Sub

    ''' <summary>
    ''' Rounds a size up to the next preset: 2040, 1493, 1120, 896, 700 or 350 MB. It then switches
    ''' the conversion mode to "SIZE" and resets comboSIZE to its first entry.
    ''' </summary>
    Private Sub EstimateSetSize(ByVal VideoSize As Integer)

        ' Sizes of 300 or less match no case, so textSIZE keeps what the caller last wrote to it.
        Select Case VideoSize
            Case Is > 1600
                textSIZE.Text = "2040"
            Case Is > 1200
                textSIZE.Text = "1493"
            Case Is > 950
                textSIZE.Text = "1120"
            Case Is > 750
                textSIZE.Text = "896"
            Case Is > 450
                textSIZE.Text = "700"
            Case Is > 300
                textSIZE.Text = "350"
        End Select

        comboSIZE.SelectedIndex = 0

        MOVIE(c).VIDEO_SIZE = Integer.Parse(textSIZE.Text)
        MOVIE(c).CONVERSION_MODE = "SIZE"

    End Sub

#End Region
#Region " WRITE LOG "

    ''' <summary>
    ''' Replaces any earlier log with a new text file in the application folder. The file is named
    ''' "LOG dd-MM-yyyy HH.mm.ss.TXT" and holds one line per ListBox1 entry, in list order. Any
    ''' exception goes to GlobalErrorHandler.
    ''' </summary>
    Private Sub WRITE_LOG()

        Try
            Dim DATE_CODE As String
            Dim SWAT As StreamWriter


            ' delete previous log file
            DELETE_LOG()

            CURRENT_TIME = DateTime.Now

            ' write new log file
            DATE_CODE = CURRENT_TIME.Date.Day.ToString("0#") + "-" + CURRENT_TIME.Date.Month.ToString("0#") + "-" + CURRENT_TIME.Date.Year.ToString
            Dim TIME_CODE As String = CURRENT_TIME.Hour.ToString("0#") + "." + CURRENT_TIME.Minute.ToString("0#") + "." + CURRENT_TIME.Second.ToString("0#")
            SWAT = File.CreateText(Application.StartupPath & "\" & "LOG " & DATE_CODE & " " & TIME_CODE & ".TXT")
            Dim ROW As Integer
            For ROW = 0 To (ListBox1.Items.Count - 1)
                SWAT.WriteLine(ListBox1.Items(ROW))
            Next
            SWAT.Flush()
            SWAT.Close()

            SWAT = Nothing
            DATE_CODE = Nothing
            TIME_CODE = Nothing


        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every file in the startup folder that matches "LOG *.TXT", the pattern WRITE_LOG's
    ''' names follow. It pumps UI messages between steps so the form stays responsive.
    ''' </summary>
    Private Sub DELETE_LOG()

        Try
            Thread.Sleep(100)
            Application.DoEvents()

            ' delete log files from application directory (only those WRITE_LOG names)
            Dim FILES() As String = Directory.GetFiles(Application.StartupPath, "LOG *.TXT")
            If FILES.Length <> 0 Then
                Dim i As Integer
                For i = 0 To (FILES.Length - 1)
                    If File.Exists(FILES(i)) Then
                        File.Delete(FILES(i))
                    End If
                    Application.DoEvents()
                    ' If a file still exists right after Delete, the loop waits half a second once
                    ' and then moves on to the next file without trying again.
                    If File.Exists(FILES(i)) Then
                        Thread.Sleep(500)
                        Application.DoEvents()
                    End If
                Next
            End If

            FILES = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

#End Region

#Region " DISPLAY MOVIE PLAY POSITION AND FRAMERATE "

    ''' <summary>
    ''' Runs on each TMdisplay tick. It moves the position bar, formats the current and total times
    ''' as h:mm:ss and shows the TV standard, frame size, display aspect ratio and quality factor.
    ''' </summary>
    Private Sub TMdisplay_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TMdisplay.Tick

        ' With Resume Next, a failing line is skipped and the rest of the tick still updates the
        ' labels.
        On Error Resume Next

        ' move trackbar
        If MouseButtons <> MouseButtons.Left Then tbPOSITION.Value = MOVIE_GET_POSITION_MS()

        ' calculate LENGTH + CURRENT time
        Dim TOTAL_HOURS As Integer, TOTAL_MINUTES As Integer, TOTAL_SECONDS As Integer
        Dim CURRENT_HOURS As Integer, CURRENT_MINUTES As Integer, CURRENT_SECONDS As Integer
        Dim CONTROL_TIME As Integer

        ' VB evaluates \ before Mod, so minutes come from (seconds \ 60) Mod 60. For example, 3725
        ' s gives 1 h, 62 Mod 60 = 2 min and 5 s, shown as "1:02:05".
        CONTROL_TIME = MOVIE_GET_POSITION_MS() \ 1000
        CURRENT_HOURS = CONTROL_TIME \ 3600
        CURRENT_MINUTES = CONTROL_TIME \ 60 Mod 60
        CURRENT_SECONDS = CONTROL_TIME Mod 60

        CONTROL_TIME = MOVIE(c).LENGTH \ 1000
        TOTAL_HOURS = CONTROL_TIME \ 3600
        TOTAL_MINUTES = CONTROL_TIME \ 60 Mod 60
        TOTAL_SECONDS = CONTROL_TIME Mod 60

        ' calculate quality factor
        Dim WIDTH_HEIGHT As Integer = (MOVIE(c).SCREEN_WIDTH * MOVIE(c).SCREEN_HEIGHT)
        Dim BitsPerFrame As Single
        Dim DAR As Single
        Dim TV As String

        ' Worked example: 1602 kbit/s at FPS 25000 gives 1602 / 25 * 1000 = 64080 bits per frame.
        ' Divided by 307200 pixels, that shows as "0.21".
        BitsPerFrame = Integer.Parse(MOVIE(c).VIDEO_BITRATE) / (MOVIE(c).FPS / 1000) * 1000
        MOVIE(c).QUALITY_FACTOR = (BitsPerFrame / WIDTH_HEIGHT).ToString("0.#0").Replace(",", ".")

        ' calculate DISPLAY ASPECT RATIO
        DAR = MOVIE(c).SCREEN_WIDTH / MOVIE(c).SCREEN_HEIGHT

        ' calculate PAL or NTSC
        Select Case MOVIE(c).FPS.ToString.Substring(0, 2)
            ' Only the first two characters of the FPS text are compared. For example, "23976"
            ' counts as FILM, "25000" as PAL and "29970" as NTSC.
            Case Is = "23", "24"
                TV = "FILM"
            Case Is = "25", "50"
                ' The leading space pads PAL to four characters, the same length as "FILM" and
                ' "NTSC".
                TV = " PAL"
            Case Else
                TV = "NTSC"
        End Select

        ' CONVERSION_MODE = quantization
        If MOVIE(c).CONVERSION_MODE = "QUANT" Then MOVIE(c).QUALITY_FACTOR = "N/A"

        ' display
        lTYPE.Text = TV
        lSIZE.Text = MOVIE(c).SCREEN_WIDTH.ToString + "x" + MOVIE(c).SCREEN_HEIGHT.ToString
        lDAR.Text = DAR.ToString("0.#0").Replace(",", ".") & ":1"
        lQF.Text = MOVIE(c).QUALITY_FACTOR
        lLENGTH.Text = TOTAL_HOURS.ToString("0") & ":" & TOTAL_MINUTES.ToString("0#") & ":" & TOTAL_SECONDS.ToString("0#")
        lTIME.Text = CURRENT_HOURS.ToString("0") & ":" & CURRENT_MINUTES.ToString("0#") & ":" & CURRENT_SECONDS.ToString("0#")

        ' reset
        TV = Nothing
        DAR = Nothing
        WIDTH_HEIGHT = Nothing
        CONTROL_TIME = Nothing
        CURRENT_SECONDS = Nothing
        CURRENT_MINUTES = Nothing
        CURRENT_HOURS = Nothing
        TOTAL_SECONDS = Nothing
        TOTAL_MINUTES = Nothing
        TOTAL_HOURS = Nothing

    End Sub

    ''' <summary>
    ''' Starts a ten-second countdown that CDT drives and shows it in a modal dialog whose button is
    ''' relabelled CANCEL. Closing the dialog with OK stops the timer before the shutdown is
    ''' reached.
    ''' </summary>
    Private Sub SHUTDOWN_WINDOWS()

        ' initialize
        COUNTDOWN_TO_SHUTDOWN = 10

        ' initialize COUNTDOWN TIMER
        CDT.Interval = 1000
        CDT.Enabled = True

        dialog_INFO.OK.Text = "CANCEL"
        dialog_INFO.Label1.Text = "This computer will shutdown in 10 seconds..."
        dialog_INFO.Label2.Text = "Press 'CANCEL' to stop the request."

        ' ShowDialog blocks here while CDT_Tick keeps updating the dialog's label once per second.
        If dialog_INFO.ShowDialog() = DialogResult.OK Then
            CDT.Enabled = False
        End If

        dialog_INFO.OK.Text = "OK"

    End Sub

    ''' <summary>
    ''' Lowers the counter once per second and shows it. At zero it stops the timer, hides the
    ''' dialog, restores the screensaver, closes every movie and runs the system shutdown command.
    ''' </summary>
    Private Sub CDT_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CDT.Tick

        COUNTDOWN_TO_SHUTDOWN -= 1
        dialog_INFO.Label1.Text = "This computer will shutdown in " + COUNTDOWN_TO_SHUTDOWN.ToString + " seconds..."

        If COUNTDOWN_TO_SHUTDOWN = 0 Then

            ' SHUTDOWN WINDOWS
            CDT.Enabled = False
            ' The dialog opened by SHUTDOWN_WINDOWS is still up at this point, so it is hidden and
            ' its button text is set back to "OK" here.
            dialog_INFO.Visible = False
            dialog_INFO.OK.Text = "OK"

            ' restore original screensaver library
            SCREENSAVER_RESTORE()

            ' close all libraries from memory
            MOVIE_CLOSE_ALL()

            ' pause half a second
            Thread.Sleep(500)
            Application.DoEvents()

            ' shutdown windows
            Dim PROCESS As New Diagnostics.Process
            With PROCESS.StartInfo
                .FileName = "shutdown"
                ' "/s" requests a shutdown and "/t 1" sets a one-second delay.
                .Arguments = "/s /t 1"
                .UseShellExecute = True
                .RedirectStandardOutput = False
                .RedirectStandardInput = False
                .RedirectStandardError = False
                .WindowStyle = ProcessWindowStyle.Hidden
            End With
            PROCESS.Start()
        End If
    End Sub

#End Region
#Region " PREVIEW UPDATE "

    ''' <summary>
    ''' Lets the user change settings while the preview is stopped, then resumes at the same spot.
    ''' The display timer is disabled first so its ticks cannot read the position of a closed movie.
    ''' </summary>
    Private Sub UpdatePreview()

        ' error check
        If Not MovieLoaded Then Exit Sub

        ' disable TMdisplay
        TMdisplay.Enabled = False

        ' hide SCREEN
        previewSCREEN.Visible = False

        ' TB DISPLAY: remember current movie location
        Dim CurrentPosition As Integer
        ' The position must be read before MOVIE_CLOSE, or it would be lost.
        CurrentPosition = MOVIE_GET_POSITION_MS()

        ' pause current movie
        MOVIE_CLOSE()

        ' display settings dialog
        dialog_UPDATE.ShowDialog()
        ' Mono raises Shown only once for a form, so each showing gets a new default instance.
        dialog_UPDATE.Dispose()

        ' load preview movie at current-location
        MOVIE_SET_POSITION_MS(CurrentPosition)
        ' The movie is seeked before it plays, so playback resumes where it stopped.
        MOVIE_PLAY()
        MOVIE_FRAME_RATE()

        ' TB DISPLAY: enable TMdisplay
        TMdisplay.Enabled = True

        ' show SCREEN
        previewSCREEN.Visible = True

    End Sub

#End Region
#Region " SYSTEM CRITICAL STOP "

    ''' <summary>
    ''' One button does both jobs: the caption "STOP!" means stop, and any other caption means
    ''' start.
    ''' </summary>
    Private Sub bSTART_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bSTART.Click

        listBATCH.ClearSelected()
        previewSCREEN.Focus()

        If bSTART.Text = "STOP!" Then

            ' STOP STARTED ACTIVE-WORKERS
            CRITICAL_STOP = True
            ' CancelAsync only asks each existing worker to stop, and a worker that was never
            ' created is skipped. CRITICAL_STOP is set first so it is already true when the
            ' workers react.
            If Not INDEX Is Nothing Then INDEX.CancelAsync()
            If Not SUBTITLES Is Nothing Then SUBTITLES.CancelAsync()
            If Not AC3AC3 Is Nothing Then AC3AC3.CancelAsync()
            If Not AC3WAV Is Nothing Then AC3WAV.CancelAsync()
            If Not NORMWAV Is Nothing Then NORMWAV.CancelAsync()
            If Not WAVMP3 Is Nothing Then WAVMP3.CancelAsync()
            If Not MPAMP3 Is Nothing Then MPAMP3.CancelAsync()
            If Not PCMMP3 Is Nothing Then PCMMP3.CancelAsync()
            If Not PASS1_1 Is Nothing Then PASS1_1.CancelAsync()
            If Not PASS1_2 Is Nothing Then PASS1_2.CancelAsync()
            If Not PASS2_2 Is Nothing Then PASS2_2.CancelAsync()
            If Not MUX Is Nothing Then MUX.CancelAsync()
            WORKER = String.Empty

            ' JOBS STOPPED
            MOVIE_CLOSE_ALL()
            ' The flag is cleared so other code can tell the batch is no longer running.
            CONVERSION_ACTIVE = False

        Else    ' START

            ' JOB STARTED
            MOVIE_CLOSE_ALL()
            CONTROLS_CONVERT()
            CONVERSION_ACTIVE = True

            ' update LOG: SYSTEM INFORMATION
            ListBox1.Items.Clear()
            ListBox1.Items.Add("BUILD: avi.NET v" & Application.ProductVersion)
            ListBox1.Items.Add("  CPU: " & INFO.CPU_NAME)
            ListBox1.Items.Add("       " & INFO.CPU_ID)
            ListBox1.Items.Add("       " & INFO.CPU_SPEED)
            ListBox1.Items.Add("   OS: " & INFO.OS_NAME & " (" & INFO.OS_TYPE & ")")
            ListBox1.Visible = True

            ' save original screensaver library
            SCREENSAVER_SAVE()

            ' start at 1st movie
            MOVIE_COUNT = c
            ' Before this point c holds the number of queued movies. It is saved as MOVIE_COUNT,
            ' and c is reset to the first index. Two queued files show as "Processing File: 1 of
            ' 2".
            c = 0

            ' SHOW Processing File...
            labelDISPLAY.Text = "Processing File: " & (c + 1) & " of " & MOVIE_COUNT
            labelDISPLAY.Refresh()
            Thread.Sleep(10)
            Application.DoEvents()

            ' error-control: SOURCE file does not exists
            If SOURCE_EXISTS() = False Then
                ' On a missing source, the log explains why, the screensaver saved above is
                ' restored, the queue is emptied and the controls go back to idle.
                ListBox1.Items.Add(String.Empty)
                ListBox1.Items.Add("PROCESS HAS BEEN STOPPED - SOURCE FILE DOES NOT EXISTS!")
                ListBox1.TopIndex = (ListBox1.Items.Count - 1)
                Application.DoEvents()

                ' RESTORE: original screensaver library
                SCREENSAVER_RESTORE()

                ' ABORT: START operation
                c = 0
                listBATCH.Items.Clear()
                CONTROLS_IDLE()
                ListBox1.Visible = True
                Exit Sub
            End If

            ' initialize MOVIE INFO
            DISPLAY_MOVIE_INFO()

            ' determine total time used
            _sTime = DateTime.Now

            ' start first step: convert audio
            CONVERT_AUDIO_START()

        End If

    End Sub

#End Region
#Region " COMPONENTS "

    ''' <summary>
    ''' Declared WithEvents so Handles clauses can bind to these workers' events. bSTART_Click
    ''' cancels them when they are not Nothing.
    ''' </summary>
    Private WithEvents PASS1_1 As System.ComponentModel.BackgroundWorker
    Private WithEvents PASS2_2 As System.ComponentModel.BackgroundWorker
    Private WithEvents MUX As System.ComponentModel.BackgroundWorker

#End Region

End Class
