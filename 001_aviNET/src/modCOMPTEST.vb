''' <summary>
''' Runs the current movie, MOVIE(c), through ConvertAVS_AVI on a worker thread, then reads a
''' line-based log from the startup folder (video.pass for XVID, map.log for DIVX) and turns it into
''' a whole-number score in COMPTEST_VALUE. COMPTEST_MAIN drives the order of steps: it calls
''' WriteAVS_COMPTEST, runs the codec setup chosen by FOURCC, cuts FRAMES and calls ConvertVideo,
''' restores FRAMES, and then calls the log reader for that FOURCC, which passes the split lines to
''' its Calculate function. The score selects a band that prints warnings and a player profile, and
''' the lowest band switches the movie's filters. Progress and results go to MainForm's ListBox1.
''' The shared StopPressed and _Error flags are checked between steps, so a stop or a failure ends
''' the run early.
''' </summary>
Module modCOMPTEST
    ''' <summary>
    ''' Must be assigned before COMPTEST_MAIN runs, since every step writes to this form.
    ''' </summary>
    Public MainForm As Form1
    ''' <summary>
    ''' Holds the worker that ConvertVideo creates on each call. It is cleared once that thread has
    ''' stopped.
    ''' </summary>
    Private VIDEO_THREAD As Threading.Thread
    '---------------------------------------------------------------------------
    ' VARIABLE
    '---------------------------------------------------------------------------
    Public Sub COMPTEST_MAIN()
        ' Each stage writes to ListBox1, scrolls to the last item and calls DoEvents, so the text
        ' shows while this method is still running. An exception shows a message box and sets
        ' _Error instead of propagating to the caller.
        Try
            ' WriteAVS_COMPTEST runs before any status line is added or any codec setup starts.
            WriteAVS_COMPTEST()
            MainForm.ListBox1.Items.Add("[ADVANCED ANALYSIS]")
            MainForm.ListBox1.Items.Add("Compression Test  : INITIALISING...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            ' Any FOURCC other than XVID or DIVX gets no codec setup and no log read, and the
            ' score is then judged by the DIVX thresholds in the Else branch.
            If MOVIE(c).FOURCC = "XVID" Then
                XVID_COMP_TEST()
            ElseIf MOVIE(c).FOURCC = "DIVX" Then
                DIVX_COMP_TEST()
            End If
            '---------------------------------------------------------------------------
            ' RE-CALCULATING NEW FRAMES
            '---------------------------------------------------------------------------
            MOVIE(c).FRAMES \= 40
            ' ConvertVideo reads FRAMES for ProgressBar1.Maximum, so it sees the count just cut by
            ' integer division by 40; for example 4000 frames become 100.
            ConvertVideo("Compression Test  : IN PROGRESS...")
            '---------------------------------------------------------------------------
            ' RE-CALCULATING NEW FRAMES & CHECKING STOP
            '---------------------------------------------------------------------------
            MOVIE(c).FRAMES = MOVIE(c).LENGTH / 1000 * (MOVIE(c).FPS / 1000)
            ' This check comes after FRAMES is rebuilt from LENGTH and FPS, each divided by 1000
            ' (LENGTH 120000 and FPS 25000 give 120 × 25 = 3000). An early exit therefore leaves
            ' FRAMES at the recalculated value, not the cut one.
            If StopPressed Or _Error Then : Exit Sub : End If
            '---------------------------------------------------------------------------
            ' CALCULATE COMPRESSION VALUE
            '---------------------------------------------------------------------------
            Select Case MOVIE(c).FOURCC
                ' With any other FOURCC no log is read, so COMPTEST_VALUE keeps the value it held
                ' before this run.
                Case "XVID" : CodecLog_XVID()
                Case "DIVX" : CodecLog_DIVX()
            End Select
            ' A failed log read or calculation sets _Error, and the score may then be 0. Checking
            ' here stops before such a score is graded or printed.
            If StopPressed Or _Error Then : Exit Sub : End If
            '---------------------------------------------------------------------------
            ' PUTTING RESULTS TO LOGFILE
            '---------------------------------------------------------------------------
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Compression Test  : DONE")

            MainForm.ListBox1.Items.Add("Compression Value : " & MOVIE(c).COMPTEST_VALUE & "%")
            If MOVIE(c).FOURCC = "XVID" Then
                ' Cases are tested in order, so each band runs from the previous limit up to its
                ' own. The profile names the band's lower bound, for example 45 prints "40+".
                ' Values below 30 also print "30+", and 120 and above print "90+".
                Select Case MOVIE(c).COMPTEST_VALUE
                    '========================================
                    ' ULTRA LOW
                    '========================================
                    Case Is < 30
                        MainForm.ListBox1.Items.Add("Quality Warning!  : VERY LOW COMPRESSION TEST VALUE")
                        MainForm.ListBox1.Items.Add("Quality Warning!  : QUALITY WILL BE IMPAIRED")
                        MainForm.ListBox1.Items.Add("Recommendation    : REDUCE SCREEN RESOLUTION OR HIGHER BITRATE")
                        MainForm.ListBox1.Items.Add("Counter Measure   : ENABLING SMOOTH FILTER TO HELP COMPRESSION")
                        ' Only the lowest band changes the filters. The new settings stay in
                        ' MOVIE(c) for the later conversion.
                        MOVIE(c).FILTER_SHARP = False
                        MOVIE(c).FILTER_SMOOTH = True
                        ' EQM_USED() is called in every XVID band, and its result is printed in
                        ' brackets after the profile.
                        MainForm.ListBox1.Items.Add("Player Profile    : 30+ XVID [" & EQM_USED() & "]")
                    '========================================
                    ' SHITMOVIE - RC1
                    '========================================
                    Case Is < 40
                        MainForm.ListBox1.Items.Add("Player Profile    : 30+ XVID [" & EQM_USED() & "]")
                    '========================================
                    ' SHITMOVIE - RC2
                    '========================================
                    Case Is < 60
                        MainForm.ListBox1.Items.Add("Player Profile    : 40+ XVID [" & EQM_USED() & "]")
                    '========================================
                    ' SHITMOVIE - DEFAULT - RC - RC1
                    '========================================
                    Case Is < 90
                        ' A score of 87, as in the Calculate_XVID example, lands here because the
                        ' earlier limits of 30, 40 and 60 all failed, so it prints "60+".
                        MainForm.ListBox1.Items.Add("Player Profile    : 60+ XVID [" & EQM_USED() & "]")
                    '========================================
                    ' SHITMOVIE - DEFAULT - RC2
                    '========================================
                    Case Is < 120
                        MainForm.ListBox1.Items.Add("Player Profile    : 90+ XVID [" & EQM_USED() & "]")
                    '========================================
                    ' ULTRA HIGH
                    '========================================
                    Case Else
                        ' 120 and above still get a profile line after the warning, but the
                        ' filters are left as they were.
                        MainForm.ListBox1.Items.Add("Quality Warning!  : VERY HIGH COMPRESSION TEST VALUE")
                        MainForm.ListBox1.Items.Add("Recommendation    : ENLARGE SCREEN RESOLUTION OR LOWER BITRATE")
                        MainForm.ListBox1.Items.Add("Player Profile    : 90+ XVID [" & EQM_USED() & "]")
                End Select
            Else
                ' DivX bands: below 25 and 25 to 49 print "25+", 50 to 69 print "50+", 70 and
                ' above print "70+". No EQM value is shown for DivX.
                Select Case MOVIE(c).COMPTEST_VALUE
                    '========================================
                    ' ULTRA LOW
                    '========================================
                    Case Is < 25
                        MainForm.ListBox1.Items.Add("Quality Warning!  : VERY LOW COMPRESSION TEST VALUE")
                        MainForm.ListBox1.Items.Add("Quality Warning!  : QUALITY WILL BE IMPAIRED")
                        MainForm.ListBox1.Items.Add("Recommendation    : REDUCE SCREEN RESOLUTION OR HIGHER BITRATE")
                        MainForm.ListBox1.Items.Add("Counter Measure   : ENABLING SMOOTH FILTER TO HELP COMPRESSION")
                        ' As with XVID, only this lowest DivX band switches to smoothing. Every
                        ' other DivX band leaves both filter flags unchanged.
                        MOVIE(c).FILTER_SHARP = False
                        MOVIE(c).FILTER_SMOOTH = True
                        MainForm.ListBox1.Items.Add("Player Profile    : 25+ DIVX")
                    '========================================
                    ' RC1
                    '========================================
                    Case Is < 50
                        MainForm.ListBox1.Items.Add("Player Profile    : 25+ DIVX")
                    '========================================
                    ' RC2
                    '========================================
                    Case Is < 70
                        MainForm.ListBox1.Items.Add("Player Profile    : 50+ DIVX")
                    '========================================
                    ' DEFAULT - RC
                    '========================================
                    Case Is < 100
                        ' Values from 70 to 99 land here. Values of 100 and above reach Case Else,
                        ' which adds a warning but prints the same "70+" profile.
                        MainForm.ListBox1.Items.Add("Player Profile    : 70+ DIVX")
                    '========================================
                    ' ULTRA HIGH
                    '========================================
                    Case Else
                        MainForm.ListBox1.Items.Add("Quality Warning!  : VERY HIGH COMPRESSION TEST VALUE")
                        MainForm.ListBox1.Items.Add("Recommendation    : ENLARGE SCREEN RESOLUTION OR LOWER BITRATE")
                        MainForm.ListBox1.Items.Add("Player Profile    : 70+ DIVX")
                End Select
            End If
            If StopPressed Or _Error Then : Exit Sub : End If
            ' The empty item separates this test's block from whatever is logged next.
            MainForm.ListBox1.Items.Add(String.Empty)
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            MainForm.HeaderControl1.Text = String.Empty
            '---------------------------------------------------------------------------
            ' CHECKING STOP - SKIP CONVERSION
            '---------------------------------------------------------------------------
            If StopPressed Or _Error Then : Exit Sub : End If
            '---------------------------------------------------------------------------
            ' END
            '---------------------------------------------------------------------------
        Catch Err As Exception
            ' The caption names the step, so failures from different stages can be told apart.
            ' _Error is the only signal the caller gets, since this Sub returns nothing.
            MessageBox.Show(Err.Message, " Error [COMPTEST MAIN] ", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub
    '---------------------------------------------------------------------------
    ' XVID CODECLOG
    '---------------------------------------------------------------------------
    Private Sub CodecLog_XVID()
        ' Reads the whole log into memory, splits it into lines and stores the calculated score in
        ' COMPTEST_VALUE. A failure here leaves COMPTEST_VALUE unchanged and sets _Error.
        Try
            '---------------------------------------------------------------------------
            ' BUILD VIDEO PASS
            '---------------------------------------------------------------------------
            Dim SPLIT() As String, READERLOG As System.IO.StreamReader
            Dim LoadTXT As String
            ' The path is fixed to video.pass in the application's startup folder. A missing file
            ' throws, which lands in the Catch.
            READERLOG = System.IO.File.OpenText(Application.StartupPath & "\video.pass")
            LoadTXT = READERLOG.ReadToEnd
            ' Removing CR before splitting on LF means CRLF and LF files both give one entry per
            ' line. A trailing newline leaves a final empty entry, which the loop bound in
            ' Calculate_XVID does not reach.
            LoadTXT = LoadTXT.Replace(Convert.ToChar(Keys.Return), String.Empty)
            SPLIT = LoadTXT.Split(Convert.ToChar(Keys.LineFeed))
            READERLOG.Close()
            READERLOG = Nothing
            LoadTXT = Nothing
            '---------------------------------------------------------------------------
            ' GETTING COMPTEST VALUE
            '---------------------------------------------------------------------------
            MOVIE(c).COMPTEST_VALUE = Calculate_XVID(SPLIT)
            SPLIT = Nothing
            '---------------------------------------------------------------------------
        Catch Err As Exception
            MessageBox.Show(Err.Message, " Error [CODEC LOG XVID] ", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub
    '---------------------------------------------------------------------------
    ' CALCULATE COMPRESSION VALUE
    '---------------------------------------------------------------------------
    Private Function Calculate_XVID(ByVal eachline() As String) As Integer
        ' Lines are grouped in cycles of 14 counted from index 2. In each cycle, positions 0–3 and
        ' 12–13 are skipped, and positions 4–11 (eight lines) add their sixth space-separated
        ' field to totline. Because the loop starts at index 3, indices 3–5 are skipped, 6–13 are
        ' counted, 14–19 are skipped, 20–27 are counted, and so on. The loop stops one short of
        ' the last index.
        Try
            Dim totline As Long, DIFF() As String, FRAMES_CNT As Integer
            Dim AVRG As Long, TEST As String, SPLIT() As String, AREA As Long
            totline = 0
            FRAMES_CNT = 0
            '---------------------------------------------------------------------------
            ' COUT NUMBER OF LINE IN MAP
            '---------------------------------------------------------------------------
            For X As Integer = 3 To eachline.GetUpperBound(0) - 1
                ' Splitting on a single space keeps empty fields where spaces are doubled, so
                ' DIFF(5) is the sixth value only when values are separated by exactly one space.
                DIFF = eachline(X).Split(" "c)
                '---------------------------------------------------------------------------
                ' GET AVR LINE
                '---------------------------------------------------------------------------
                Select Case (X - 2) Mod 14
                    Case 0, 1, 2, 3
                    Case 12, 13 'GET AVR LINE
                    Case Else
                        ' A line with fewer than six fields, or a non-numeric sixth field, throws
                        ' here and the function returns 0 through the Catch.
                        totline += Long.Parse(DIFF(5))
                        ' FRAMES_CNT counts only the lines that were added. If none are counted,
                        ' the average below is 0/0, which is not a number, and converting it to
                        ' Long throws into the Catch.
                        FRAMES_CNT += 1
                End Select
            Next
            '---------------------------------------------------------------------------
            ' COMPTEST VALUE
            '---------------------------------------------------------------------------
            AVRG = Math.Round((totline / FRAMES_CNT) * 8)
            '---------------------------------------------------------------------------
            ' TEST - Width * height
            '---------------------------------------------------------------------------
            AREA = MOVIE(c).COMPTEST_WIDTH * MOVIE(c).COMPTEST_HEIGHT
            ' The score falls as AVRG per pixel of AREA rises: halving AVRG doubles TEST. The
            ' Double is stored as text in the current culture, so the decimal separator may be a
            ' comma.
            TEST = MOVIE(c).QUALITY_FACTOR / ((AVRG / AREA)) * 100
            '---------------------------------------------------------------------------
            ' COUNTING VALUE
            '---------------------------------------------------------------------------
            totline = 0
            FRAMES_CNT = 0
            DIFF = Nothing
            AVRG = 0
            AREA = 0
            '---------------------------------------------------------------------------
            ' PUT THE RESULT INTO MOVIE STRUCT
            '---------------------------------------------------------------------------
            SPLIT = (TEST.Replace(",", ".")).Split("."c)
            ' Worked example: totline 40000 over 8 counted lines gives AVRG = Round(5000 × 8) =
            ' 40000. AREA is 640 × 272 = 174080. With QUALITY_FACTOR 0.2, TEST is 0.2 / 0.22978 ×
            ' 100 ≈ 87.04. Commas are turned into dots and the text is cut at the first dot,
            ' giving 87. The fraction is truncated, not rounded, so 87.96 would also give 87.
            Calculate_XVID = Integer.Parse(SPLIT(0))
            SPLIT = Nothing
        Catch Err As Exception
            MessageBox.Show(Err.Message, " Error [CALCULATE QUALITY XVID] ", MessageBoxButtons.OK)
            _Error = True
            ' On failure the result is 0 and _Error is set, so COMPTEST_VALUE becomes 0.
            Calculate_XVID = Nothing
        End Try
    End Function
    '---------------------------------------------------------------------------
    ' DIVX CODECLOG
    '---------------------------------------------------------------------------
    Public Sub CodecLog_DIVX()
        ' Works like CodecLog_XVID, but reads map.log from the startup folder and passes the lines
        ' to Calculate_DIVX. It is Public, while the other log readers here are Private.
        Try
            '---------------------------------------------------------------------------
            ' BUILD VIDEO PASS
            '---------------------------------------------------------------------------
            Dim SPLIT() As String, READERLOG As System.IO.StreamReader
            Dim LoadTXT As String
            READERLOG = System.IO.File.OpenText(Application.StartupPath & "\map.log")
            LoadTXT = READERLOG.ReadToEnd
            LoadTXT = LoadTXT.Replace(Convert.ToChar(Keys.Return), String.Empty)
            SPLIT = LoadTXT.Split(Convert.ToChar(Keys.LineFeed))
            READERLOG.Close()
            READERLOG = Nothing
            LoadTXT = Nothing
            '---------------------------------------------------------------------------
            ' GETTING COMPTEST VALUE
            '---------------------------------------------------------------------------
            MOVIE(c).COMPTEST_VALUE = Calculate_DIVX(SPLIT)
            SPLIT = Nothing
            '---------------------------------------------------------------------------
        Catch Err As Exception
            MessageBox.Show(Err.Message, " Error [CODEC LOG DIVX] ", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub
    '---------------------------------------------------------------------------
    ' CALCULATE COMPRESSION VALUE
    '---------------------------------------------------------------------------
    Private Function Calculate_DIVX(ByVal eachline() As String) As Integer
        ' Uses the same 14-line cycle as Calculate_XVID, but anchored at index 4 and with fields
        ' split on tabs. The loop starts at index 5, so indices 5–7 are skipped, 8–15 are counted,
        ' 16–21 are skipped and 22–29 are counted. The fourth field, DIFF(3), is summed. The last
        ' index is never read.
        Try
            Dim totline As Long, DIFF() As String, FRAMES_CNT As Integer
            Dim AVRG As Long, TEST As String, SPLIT() As String, AREA As Long
            totline = 0
            FRAMES_CNT = 0
            '---------------------------------------------------------------------------
            ' COUT NUMBER OF LINE IN MAP
            '---------------------------------------------------------------------------
            For X As Integer = 5 To eachline.GetUpperBound(0) - 1
                ' Tab splitting keeps empty fields between adjacent tabs. DIFF(3) needs at least
                ' four fields, or the line throws into the Catch.
                DIFF = eachline(X).Split(Convert.ToChar(9))
                '---------------------------------------------------------------------------
                ' GET AVR LINE
                '---------------------------------------------------------------------------
                Select Case (X - 4) Mod 14
                    Case 0, 1, 2, 3
                    Case 12, 13 'GET AVR LINE
                    Case Else
                        totline += Long.Parse(DIFF(3))
                        FRAMES_CNT += 1
                End Select
            Next
            '---------------------------------------------------------------------------
            ' COMPTEST VALUE
            '---------------------------------------------------------------------------
            AVRG = Math.Round((totline / FRAMES_CNT) * 8)
            '---------------------------------------------------------------------------
            ' TEST - Width * height
            '---------------------------------------------------------------------------
            AREA = MOVIE(c).COMPTEST_WIDTH * MOVIE(c).COMPTEST_HEIGHT
            ' The scoring formula is the same as in Calculate_XVID, so the same inputs give the
            ' same number; only the band tables in COMPTEST_MAIN differ. For example, 87 prints
            ' "70+" for DivX but "60+" for XVID.
            TEST = MOVIE(c).QUALITY_FACTOR / ((AVRG / AREA)) * 100
            '---------------------------------------------------------------------------
            ' COUNTING VALUE
            '---------------------------------------------------------------------------
            totline = 0
            FRAMES_CNT = 0
            DIFF = Nothing
            AVRG = 0
            AREA = 0
            '---------------------------------------------------------------------------
            ' PUT THE RESULT INTO MOVIE STRUCT
            '---------------------------------------------------------------------------
            SPLIT = (TEST.Replace(",", ".")).Split("."c)
            ' The result is truncated the same way: 49.9 becomes 49 and falls in the DivX "25+"
            ' band rather than "50+".
            Calculate_DIVX = Integer.Parse(SPLIT(0))
            SPLIT = Nothing
        Catch Err As Exception
            MessageBox.Show(Err.Message, " Error [CALCULATE QUALITY DIVX] ", MessageBoxButtons.OK)
            _Error = True
            Calculate_DIVX = Nothing
        End Try
    End Function
    '---------------------------------------------------------------------------
    ' DETECT AND CONVERT MPG TO AVI
    '---------------------------------------------------------------------------
    Private Sub ConvertVideo(ByVal OutputText As String)
        ' Starts ConvertAVS_AVI on a new thread, then blocks the caller in a polling loop until
        ' that thread stops. DoEvents keeps the form responsive during the wait. The caller
        ' resumes only after the conversion ends, but other form events can run in the meantime,
        ' so StopPressed and _Error may have changed by the time control returns.
        Try
            VIDEO_THREAD = New Threading.Thread(AddressOf ConvertAVS_AVI)
            VIDEO_THREAD.Start()
            '---------------------------------------------------------------------------
            ' SET VIDEO PREVIEW
            '---------------------------------------------------------------------------
            MainForm.ProgressBar1.Left = MainForm.textDISPLAY.Left
            MainForm.ProgressBar1.Top = MainForm.textDISPLAY.Top
            MainForm.ProgressBar1.Width = 642
            MainForm.ProgressBar1.Value = 0
            ' Takes FRAMES as set by the caller, so the caller's division must come first.
            MainForm.ProgressBar1.Maximum = MOVIE(c).FRAMES
            MainForm.ProgressBar1.Visible = True
            ' TMprogress is enabled at a 2000 ms interval only while the conversion runs, and it
            ' is disabled before the bar is hidden.
            MainForm.TMprogress.Interval = 2000
            MainForm.TMprogress.Enabled = True
            '---------------------------------------------------------------------------
            ' NOTIFICATION
            '---------------------------------------------------------------------------
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add(OutputText)
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            '---------------------------------------------------------------------------
            ' PROGRESS CHECK
            '---------------------------------------------------------------------------
            Do While VIDEO_THREAD.ThreadState <> Threading.ThreadState.Stopped
                ' Sleeping 25 ms between checks keeps the loop from spinning at full speed, and
                ' each pass lets queued form events run.
                Threading.Thread.Sleep(25) 'SLEEP FOR A WHILE
                Application.DoEvents()
            Loop
            ' The field is cleared only after Stopped is seen, and the next call starts a new
            ' thread.
            VIDEO_THREAD = Nothing
            '---------------------------------------------------------------------------
            ' SET VIDEO PREVIEW
            '---------------------------------------------------------------------------
            MainForm.TMprogress.Enabled = False
            ' Just before the bar is hidden, it is set close to full using the cut count; for
            ' example, with FRAMES at 100 the Value becomes 99 against a Maximum of 100.
            MainForm.ProgressBar1.Value = MOVIE(c).FRAMES - 1
            MainForm.ProgressBar1.Refresh()
            MainForm.ProgressBar1.Visible = False
            '---------------------------------------------------------------------------
            ' ERROR
            '---------------------------------------------------------------------------
        Catch Err As Exception
            MessageBox.Show(Err.Message, " Error [CONVERT VIDEO COMPTEST] ", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub
End Module
