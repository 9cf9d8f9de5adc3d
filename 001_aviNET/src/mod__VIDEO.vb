''' <summary>
''' Drives the video encode for MOVIE(c). MainVideoConvert chooses the single-pass or two-pass path
''' from CODEC_ONEPASS. Each path writes the conversion script, runs the XVID or DIVX setup, and
''' then calls ConvertVideo once per pass. ConvertVideo runs ConvertAVS_AVI on a worker thread,
''' shows a progress bar sized to FRAMES and keeps the TMprogress timer running until that thread
''' stops. ListBox1 status lines follow a fixed order: INITIALISING, replaced by IN PROGRESS,
''' replaced by DONE with the FPS rate, which is also stored per pass. StopPressed and _Error are
''' checked after each step, and the path returns early if either is set.
''' </summary>
Module mod__VIDEO

    '//// --------- GLOBAL VARIABLES --------- \\\\
    Public MainForm As Form1
    ''' <summary>
    ''' Holds the worker running ConvertAVS_AVI for the current pass. ConvertVideo waits for it to
    ''' stop and then clears it, so only one exists at a time.
    ''' </summary>
    Private VIDEO_THREAD As Threading.Thread
    '//// ------------------------------------ \\\\

#Region "Main - Video Convert"

    ''' <summary>
    ''' Returns nothing; failure or cancellation is reported only through _Error and StopPressed.
    ''' </summary>
    Public Sub MainVideoConvert()
        Select Case MOVIE(c).CODEC_ONEPASS
            Case False : MainVideoConvert_MULTI_PASS()
            Case True : MainVideoConvert_SINGLE_PASS()
        End Select
    End Sub

#End Region

#Region "Main - Video Convert Single pass"

    Private Sub MainVideoConvert_SINGLE_PASS()
        Try
            WriteAVS_CONVERSION()
            If StopPressed Or _Error Then Return
            'Update ListBox after RAW Calculation (Step 3)
            MainForm.ListBox1.Items.Add("[VIDEO CONVERSION]")
            MainForm.ListBox1.Items.Add("Convert Pass 1/1  : INITIALISING...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Windows.Forms.Application.DoEvents()
            ' A FOURCC other than XVID or DIVX matches no case, so no codec setup runs, yet the
            ' encode still goes on to ConvertVideo.
            Select Case MOVIE(c).FOURCC
                Case "XVID" : XVID_SINGLE_PASS()
                Case "DIVX" : DIVX_SINGLE_PASS()
            End Select
            If StopPressed Or _Error Then Return
            ConvertVideo("Convert Pass 1/1  : IN PROGRESS...")
            If StopPressed Or _Error Then Return
            'Update ListBox and Main Form after Encoding DONE (Step 3)
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Convert Pass 1/1  : DONE")
            MainForm.ListBox1.Items.Add("Encode Rate       : " & FPS.ToString & " FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Windows.Forms.Application.DoEvents()
            MainForm.Text = " avi.NET"
            ' The single-pass rate goes into DURATION_FPS0. The two-pass path uses DURATION_FPS1
            ' and DURATION_FPS2 instead.
            MOVIE(c).DURATION_FPS0 = FPS
            If StopPressed Or _Error Then Return
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [MAIN VIDEO CONVERT - SINGLE PASS] ", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Main - Video Convert Multi Pass"

    Private Sub MainVideoConvert_MULTI_PASS()
        Try
            ' COMPTEST_MAIN runs only on the two-pass path, and before the conversion script is
            ' written.
            If MOVIE(c).COMPTEST Then COMPTEST_MAIN()
            If StopPressed Or _Error Then Return
            WriteAVS_CONVERSION()
            If StopPressed Or _Error Then Return
            'Update ListBox after RAW Calculation (Step 3)
            MainForm.ListBox1.Items.Add("[VIDEO CONVERSION]")
            MainForm.ListBox1.Items.Add("Convert Pass 1/2  : INITIALISING...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Windows.Forms.Application.DoEvents()
            ' _sTimeV is stamped once before pass 1 and not reset for pass 2. The single-pass path
            ' never sets it.
            _sTimeV = Date.Now
            Select Case MOVIE(c).FOURCC
                Case "XVID" : XVID_PASS1()
                Case "DIVX" : DIVX_PASS1()
            End Select
            If StopPressed Or _Error Then Return
            ConvertVideo("Convert Pass 1/2  : IN PROGRESS...")
            If StopPressed Or _Error Then Return
            'Update ListBox and Main Form after Encoding DONE (Step 3)
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Convert Pass 1/2  : DONE")
            MainForm.ListBox1.Items.Add("Encode Rate       : " & FPS.ToString & " FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Windows.Forms.Application.DoEvents()
            ' Clears HeaderControl1 after each pass. The single-pass path resets the form caption
            ' instead.
            MainForm.HeaderControl1.Text = String.Empty
            MOVIE(c).DURATION_FPS1 = FPS
            If StopPressed Or _Error Then Return
            MainForm.ListBox1.Items.Add("Convert Pass 2/2  : INITIALISING...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Windows.Forms.Application.DoEvents()
            Select Case MOVIE(c).FOURCC
                Case "XVID" : XVID_PASS2()
                Case "DIVX" : DIVX_PASS2()
            End Select
            If StopPressed Or _Error Then Return
            ConvertVideo("Convert Pass 2/2  : IN PROGRESS...")
            If StopPressed Or _Error Then Return
            'Update ListBox and Main Form after Encoding DONE (Step 3)
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("Convert Pass 2/2  : DONE")
            MainForm.ListBox1.Items.Add("Encode Rate       : " & FPS.ToString & " FPS")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Windows.Forms.Application.DoEvents()
            MainForm.HeaderControl1.Text = String.Empty
            MOVIE(c).DURATION_FPS2 = FPS
            If StopPressed Or _Error Then Return
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [MAIN VIDEO CONVERT - MULTI PASS] ", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Video Process - Convert"

    ''' <summary>
    ''' OutputText replaces the last ListBox1 line, so each caller adds its INITIALISING line just
    ''' before calling.
    ''' </summary>
    Private Sub ConvertVideo(ByVal OutputText As String)
        Try
            '//// STEP 3/3 - Encode Movie
            VIDEO_THREAD = New Threading.Thread(AddressOf ConvertAVS_AVI)
            VIDEO_THREAD.Start()
            'Update Main Form ProgressBar1
            MainForm.ProgressBar1.Left = MainForm.textDISPLAY.Left
            MainForm.ProgressBar1.Top = MainForm.textDISPLAY.Top
            MainForm.ProgressBar1.Width = 642
            MainForm.ProgressBar1.Value = 0
            MainForm.ProgressBar1.Maximum = MOVIE(c).FRAMES
            MainForm.ProgressBar1.Visible = True
            'Reset picture display section for preview image
            MainForm.TMprogress.Interval = 2000
            MainForm.TMprogress.Enabled = True
            'Update ListBox after RAW Calculation (Step 3)
            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add(OutputText)
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Windows.Forms.Application.DoEvents()
            ' Polls ThreadState every 25 ms instead of joining, so DoEvents keeps running. A stop
            ' ends this loop only after ConvertAVS_AVI sees the flag, kills its process and
            ' returns.
            While VIDEO_THREAD.ThreadState <> Threading.ThreadState.Stopped
                Threading.Thread.Sleep(25) : Windows.Forms.Application.DoEvents()
            End While : VIDEO_THREAD = Nothing : MainForm.TMprogress.Enabled = False
            ' Sets the bar to FRAMES minus 1 before hiding it. With FRAMES 0 that value is -1,
            ' outside the bar's 0 to 0 range, so the assignment throws and the Catch sets _Error.
            MainForm.ProgressBar1.Value = MOVIE(c).FRAMES - 1
            MainForm.ProgressBar1.Refresh()
            MainForm.ProgressBar1.Visible = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [CONVERT VIDEO] ", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

End Module
