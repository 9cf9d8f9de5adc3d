' Loads a DVD or MPEG input into the form. PARSE_AUDIO lists the audio files found in the temp
' folder, SUBS_VOB_OK and SUBS_IFO_OK check the VOB naming and locate its IFO, and
' EXTRACT_SUBTITLES writes a VobSub config file and runs it on the SUBTITLES background worker.
' When that worker finishes, its completion handler either cleans up and falls back to INPUT_STOP
' or INPUT_ERROR, or calls LOAD_MOVIE, which parses subtitles and then opens, measures, previews
' and plays the movie in a fixed order. Every method works on the shared MOVIE(c) record and the
' CRITICAL_ERROR and CRITICAL_STOP flags, and the two input-failure routines reset those flags and
' return the controls to idle.
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Parse MOVIE "




    ''' <summary>
    ''' Builds AudioTracks from the audio files in the temp folder whose names start with the input
    ''' file's base name, then fills the audio and audio-type combo boxes from it. The temp folder
    ''' is joined to file names by plain concatenation, so INPUT_FOLDER_TEMP must already end with a
    ''' path separator.
    ''' </summary>
    Private Sub PARSE_AUDIO()

        Try

            Dim n As Integer
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer

            ' analyse audio or set default
            MOVIE(c).AUDIO_PRESENT = False
            ' Tracks AC3 files separately because only they unlock the "AC3 kept as original"
            ' choice.
            Dim audio_ac3_present As Boolean = False

            ' AUDIO TRACKS
            ReDim AudioTracks(0)

            ' extract ac3 audio if present (.dts, .ac3, .mpa, .wav audio)
            Dim DTS_files() As String = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & "*.dts")
            ' DTS files are deleted rather than listed, so they never reach AudioTracks or the
            ' combo box.
            If DTS_files.Length <> 0 Then
                For n = 0 To DTS_files.GetUpperBound(0)
                    If File.Exists(DTS_files(n)) Then
                        File.Delete(DTS_files(n))
                    End If
                Next
            End If
            DTS_files = Nothing

            Dim AC3_files() As String = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & "*.ac3")
            If AC3_files.Length <> 0 Then
                ' After this For loop ends, i equals the AC3 count, and later blocks use it as the
                ' offset for their first slot. If no AC3 file exists, i stays at its initial 0.
                ReDim Preserve AudioTracks(AC3_files.Length - 1)
                For i = 0 To AC3_files.GetUpperBound(0)
                    AudioTracks(i) = Path.GetFileName(AC3_files(i))
                Next
                MOVIE(c).AUDIO_PRESENT = True
                audio_ac3_present = True
            End If
            AC3_files = Nothing

            Dim MPA_files() As String = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & "*.mpa")
            If MPA_files.Length <> 0 Then
                ' Grows the array to hold the MPA files after any AC3 ones. Example: 2 AC3 files
                ' leave i = 2, so one MPA file gives ReDim Preserve AudioTracks(2) and lands in
                ' slot 2, and the loop leaves j = 1.
                ReDim Preserve AudioTracks(MPA_files.Length - 1 + i)
                For j = 0 To MPA_files.GetUpperBound(0)
                    AudioTracks(j + i) = Path.GetFileName(MPA_files(j))
                Next
                MOVIE(c).AUDIO_PRESENT = True
            End If
            MPA_files = Nothing

            Dim WAV_files() As String = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & "*.wav")
            If WAV_files.Length <> 0 Then
                ' Continuing the example, one WAV file gives ReDim Preserve AudioTracks(3) and
                ' goes into slot 0 + 1 + 2 = 3. This works because i and j keep their end-of-loop
                ' values, which is why they are reset only after this block.
                ReDim Preserve AudioTracks(WAV_files.Length - 1 + i + j)
                For k = 0 To WAV_files.GetUpperBound(0)
                    AudioTracks(k + j + i) = Path.GetFileName(WAV_files(k))
                Next
                MOVIE(c).AUDIO_PRESENT = True
            End If
            WAV_files = Nothing


            n = 0
            i = 0
            j = 0
            k = 0
            Dim m As Integer = 0

            Dim audiostr() As String

            comboAUDIO.Items.Clear()
            comboAUDIOTYPE.Items.Clear()

            ' If no audio file was found, AudioTracks keeps its single empty slot from ReDim
            ' AudioTracks(0), and only this flag keeps the loop from reading it.
            If MOVIE(c).AUDIO_PRESENT = True Then
                For m = 0 To AudioTracks.Length - 1
                    ' Strips the movie base name plus one space from the track's file name, then
                    ' splits the rest on spaces. The switch below picks fixed token positions from
                    ' that result, so a name with fewer tokens than expected throws and ends in
                    ' GlobalErrorHandler.
                    audiostr = Path.GetFileNameWithoutExtension(AudioTracks(m)).Replace(Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & " ", String.Empty).Split(" "c)
                    Select Case Path.GetExtension(AudioTracks(m)).ToLower
                        Case ".ac3"
                            ' INDEX_STREAMTYPE 1 reads the fields from token 0. Any other value
                            ' shifts every field one token to the right.
                            If MOVIE(c).INDEX_STREAMTYPE = 1 Then ' VBR-format of ID
                                comboAUDIO.Items.Add(" " & audiostr(0).ToUpper & " " & audiostr(1) & " " & audiostr(2).Substring(0, audiostr(2).Length - 3) & " AC3")
                            Else ' CBR-format of ID
                                comboAUDIO.Items.Add(" " & audiostr(1).ToUpper & " " & audiostr(2) & " " & audiostr(3).Substring(0, audiostr(3).Length - 3) & " AC3")
                            End If
                        Case ".mpa"
                            If MOVIE(c).INDEX_STREAMTYPE = 1 Then ' VBR-format of ID
                                comboAUDIO.Items.Add(" " & audiostr(0).ToUpper & " " & audiostr(2) & " " & audiostr(4) & "K MPA")
                            Else ' CBR-format of ID
                                comboAUDIO.Items.Add(" " & audiostr(1).ToUpper & " " & audiostr(3) & " " & audiostr(5) & "K MPA")
                            End If
                        Case ".wav"
                            ' WAV names use one layout in both stream types, and the last two
                            ' characters of the third token are dropped.
                            comboAUDIO.Items.Add(" " & audiostr(0).ToUpper & " " & audiostr(1) & " " & audiostr(2).Substring(0, audiostr(2).Length - 2) & " " & audiostr(3) & " WAV")
                    End Select
                    audiostr = Nothing
                Next
                ' Item 0 is the first track found, so AC3 tracks come before MPA tracks, and MPA
                ' tracks before WAV tracks.
                comboAUDIO.SelectedIndex = 0

                comboAUDIOTYPE.Items.Add(" Audio to MP3 (128K)")
                comboAUDIOTYPE.Items.Add(" Audio to MP3 (160K)")
                comboAUDIOTYPE.Items.Add(" Audio to MP3 (192K)")
                If audio_ac3_present = True Then
                    comboAUDIOTYPE.Items.Add(" AC3 kept as original")
                End If
                comboAUDIOTYPE.SelectedIndex = 0

                ' 128 matches the first audio-type item, MP3 at 128K, which is selected just
                ' above.
                textAUDIOTYPE.Text = "128"

                AudioINFO() ' shows the audio info

                comboAUDIO.Enabled = True
                textAUDIO.Enabled = True
                comboAUDIOTYPE.Enabled = True
                textAUDIOTYPE.Enabled = True

            Else
                comboAUDIO.Items.Add(" No audio available")
                comboAUDIOTYPE.Items.Add(" No audio available")
                comboAUDIO.SelectedIndex = 0
                comboAUDIOTYPE.SelectedIndex = 0
            End If

            ' clean up
            audio_ac3_present = False


        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the input file name matches one of the two title-set patterns, for
    ''' example VTS_01_1.VOB or VTS_01_PGC_02_1.VOB. Each \d\d needs exactly two digits.
    ''' </summary>
    Private Function SUBS_VOB_OK() As Boolean

        Dim vobsub_VOB_short As New System.Text.RegularExpressions.Regex("^VTS_\d\d_1.VOB$")
        Dim vobsub_VOB_full As New System.Text.RegularExpressions.Regex("^VTS_\d\d_PGC_\d\d_1.VOB$")

        ' check if VOB format is correct
        If Not vobsub_VOB_short.IsMatch(MOVIE(c).INPUT_FILE_MPG) Then
            If Not vobsub_VOB_full.IsMatch(MOVIE(c).INPUT_FILE_MPG) Then
                Return False
            End If
        End If

        ' all is well
        Return True

    End Function

    ''' <summary>
    ''' Sets INPUT_FILE_IFO as a side effect. Returns True only when an IFO under that name exists,
    ''' possibly after copying the short-form IFO.
    ''' </summary>
    Private Function SUBS_IFO_OK() As Boolean

        Dim vobsub_VOB_short As New System.Text.RegularExpressions.Regex("^VTS_\d\d_1.VOB$")
        Dim vobsub_VOB_full As New System.Text.RegularExpressions.Regex("^VTS_\d\d_PGC_\d\d_1.VOB$")

        ' input file for subtitles defaults to IFO file
        MOVIE(c).INPUT_FILE_IFO = Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG).Substring(0, (MOVIE(c).INPUT_FILE_MPG.Length - 5)) & "0.IFO"

        ' check if IFO file present
        If vobsub_VOB_short.IsMatch(MOVIE(c).INPUT_FILE_MPG) Then ' IFO file always short-version
            ' For a short-form VOB there is no other name to try, so the result depends only on
            ' this one check.
            If File.Exists(MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_IFO) Then ' ..but does IFO file exist?
                Return True
            Else
                Return False
            End If
        End If

        ' check if IFO present for alternative naming of VOB
        If vobsub_VOB_full.IsMatch(MOVIE(c).INPUT_FILE_MPG) Then ' VOB file is full
            ' short-version IFO file?
            If File.Exists(MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_IFO) Then
                ' A full-form VOB whose full-form IFO already exists needs no copy.
                Return True
            End If
        End If

        ' look for alternative versions of IFO or VOB file
        Dim temp_file_ifo As String = Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG).Substring(0, (MOVIE(c).INPUT_FILE_MPG.Length - 12)) & "0.IFO"
        If File.Exists(MOVIE(c).INPUT_FOLDER & temp_file_ifo) Then 'If file exists
            ' This copies the file in the input folder under the full-form IFO name. The short
            ' name stays for the title set's other VOB files.
            File.Copy(MOVIE(c).INPUT_FOLDER & temp_file_ifo, MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_IFO)
            temp_file_ifo = Nothing
            Return True
        End If
        temp_file_ifo = Nothing

        ' no IFO file ready to use
        Return False


    End Function

    ''' <summary>
    ''' Writes the VobSub configuration to subs.temp and starts the SUBTITLES worker to run it. The
    ''' result arrives later in SUBTITLES_RunWorkerCompleted, not in this method, and the caller
    ''' must have set INPUT_FILE_IFO first, for example through SUBS_IFO_OK.
    ''' </summary>
    Private Sub EXTRACT_SUBTITLES()

        ' only run if no critical errors have occured
        If CRITICAL_STOP Or CRITICAL_ERROR Then
            INPUT_ERROR()
            Return
        End If

        ' delete subs if already present
        DELETE_SUBS()

        ' inform user
        labelPROGRESS.Text = "Extracting subtitles..."
        ' Refresh, a short sleep and DoEvents let the label repaint before the UI thread moves on.
        labelPROGRESS.Refresh()
        Thread.Sleep(10)
        Application.DoEvents()

        ' generate the config file
        Dim outfile As IO.StreamWriter = IO.File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")
        ' The config lines must come in this order: IFO path, output base name, title number, file
        ' index, streams to extract, and CLOSE.
        outfile.WriteLine(MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_IFO) ' IFO file
        outfile.WriteLine(MOVIE(c).INPUT_FOLDER_TEMP & "subs") ' temp folder & SUB/IDX file name

        ' dvd title (extract the title-set number from file name)
        Dim vts_full As New System.Text.RegularExpressions.Regex("^VTS_\d\d_PGC_\d\d_0.IFO$") ' VobSub limitation: can't index from files like VTS_01_PGC_01_0.IFO
        Dim DVDtitle As Integer = 1
        If vts_full.IsMatch(MOVIE(c).INPUT_FILE_IFO) Then
            ' Characters 11–12 of a full-form IFO name hold the PGC number. Example:
            ' "VTS_01_PGC_02_0.IFO" gives "02", which parses to 2. Every other name keeps title 1.
            DVDtitle = Integer.Parse(MOVIE(c).INPUT_FILE_IFO.Substring(11, 2))
        End If
        outfile.WriteLine(DVDtitle)
        vts_full = Nothing
        DVDtitle = Nothing

        outfile.WriteLine(1) ' file index
        outfile.WriteLine("ALL") ' extract ALL subs
        outfile.WriteLine("CLOSE") ' last line needs to be CLOSE (to shut after use)
        outfile.Flush()
        outfile.Close()
        outfile = Nothing

        ' start the watchdog
        WORKER = "SUBTITLES"
        ' Because SUBTITLES is handled through Handles clauses, assigning a new worker here hooks
        ' DoWork and RunWorkerCompleted to this instance.
        SUBTITLES = New System.ComponentModel.BackgroundWorker
        SUBTITLES.WorkerSupportsCancellation = True
        SUBTITLES.RunWorkerAsync()

        ' set button to STOP
        bSTART.BackgroundImageLayout = ImageLayout.Stretch
        ' While the worker runs, the start button is turned red with the caption STOP!, and the
        ' completion handler resets it.
        bSTART.BackgroundImage = My.Resources.BGred
        bSTART.ForeColor = Color.White
        bSTART.Text = "STOP!"
        bSTART.Enabled = True

    End Sub

    ''' <summary>
    ''' Held at form level so that a later run can dispose of the previous process.
    ''' </summary>
    Private WithEvents subtitlesCLI As System.Diagnostics.Process
    ''' <summary>
    ''' Runs vobsub.dll's Configure entry point through rundll32, with subs.temp as its argument,
    ''' and waits for it to exit. Cancelling the worker stops the wait and kills the process.
    ''' </summary>
    Private Sub SUBTITLES_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles SUBTITLES.DoWork

        ' generate idx/sub files
        Dim cmdline As String = MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp"

        ' create a new CliOUT process
        ' The previous run's process is released before a new one takes its place.
        If subtitlesCLI IsNot Nothing Then subtitlesCLI.Dispose()
        subtitlesCLI = New System.Diagnostics.Process()
        With subtitlesCLI.StartInfo
            .FileName = "rundll32"
            .WorkingDirectory = Application.StartupPath
            .Arguments = "vobsub.dll,Configure " & (cmdline)
            .UseShellExecute = True
            .RedirectStandardOutput = False
            .RedirectStandardInput = False
            .RedirectStandardError = False
            .WindowStyle = ProcessWindowStyle.Hidden
        End With

        ' start the CLI
        subtitlesCLI.Start()
        ' auto-close if windowstyle hidden fails
        Do While subtitlesCLI.HasExited = False
            ' Polls every 10 ms. The CancellationPending check is the only way out of the loop
            ' before the process exits.
            Thread.Sleep(10)
            Application.DoEvents()
            If SUBTITLES.CancellationPending Then
                Exit Do
            End If
        Loop
        ' This is reached either after a normal exit or after a cancel. Only in the cancel case is
        ' the process still running and killed.
        If subtitlesCLI.HasExited = False Then
            subtitlesCLI.Kill()
        End If

        ' end of thread
        If SUBTITLES.CancellationPending Then
            ' Setting e.Cancel makes e.Cancelled True in RunWorkerCompleted, which sends the run
            ' down the cleanup path.
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Runs when the worker finishes. On a cancel or an exception it deletes the partial subtitle
    ''' files and reports failure; otherwise it deletes subs.temp and continues the load sequence
    ''' through LOAD_MOVIE.
    ''' </summary>
    Private Sub SUBTITLES_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles SUBTITLES.RunWorkerCompleted

        ' reset button
        bSTART.BackgroundImageLayout = ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = Color.Transparent
        bSTART.ForeColor = Color.Black
        bSTART.Text = "START"
        ' The button stays disabled after the reset; this method does not turn it back on.
        bSTART.Enabled = False

        ' reset worker
        WORKER = String.Empty

        ' check if completed fine
        If e.Cancelled Or Not e.Error Is Nothing Then

            ' inform user of what is happening
            labelPROGRESS.Text = "Deleting temporary and truncated subtitle files..."
            labelPROGRESS.Refresh()
            Thread.Sleep(1000)
            Application.DoEvents()

            ' delete subs
            DELETE_SUBS()

            ' remove last progress text
            labelPROGRESS.Refresh()
            Thread.Sleep(1000)
            Application.DoEvents()

            ' throw error
            If CRITICAL_STOP Then
                ' CRITICAL_STOP chooses the "Stop was pressed" message; any other failure gets the
                ' generic error message.
                INPUT_STOP()
            Else
                INPUT_ERROR()
            End If

        Else

            ' inform user of what is happening
            labelPROGRESS.Text = "Subtitles successfully extracted"
            labelPROGRESS.Refresh()
            Thread.Sleep(10)
            Application.DoEvents()

            ' delete temp file
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp") Then
                ' subs.idx and subs.sub are kept, because PARSE_SUBTITLES reads subs.idx next.
                File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")
            End If

            ' continue on to loading the movie
            LOAD_MOVIE()

        End If

    End Sub

    ''' <summary>
    ''' Resets both subtitle combo boxes to "No subtitles available", then fills them from subs.idx
    ''' and subs.cc.srt when those files exist. SUBS_INDEX 0 and SUBS_TYPE "NORM" are the starting
    ''' selection in every case.
    ''' </summary>
    Private Sub PARSE_SUBTITLES()

        Try

            comboSUBS.Items.Clear()

            ' SUBTITLES TYPE
            MOVIE(c).SUBS_PRESENT = False
            MOVIE(c).SUBS_CC = False

            ' SUBTITLES
            comboSUBS.Items.Add(" No subtitles available")
            comboSUBS.SelectedIndex = 0

            ' SUBTITLES TYPE
            comboSUBSTYPE.Items.Clear()
            MOVIE(c).SUBS_TYPE = "NORM"
            comboSUBSTYPE.Items.Add(" No subtitles available")
            comboSUBSTYPE.SelectedIndex = 0

            comboSUBS.Enabled = False
            comboSUBSTYPE.Enabled = False

            ' analyse subtitles, idx file extracted from ifo?
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx") Then

                ' open the IDX file
                Dim infile As IO.StreamReader = IO.File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")
                Dim cmdline As String = infile.ReadToEnd()
                ' Splitting on line feed alone leaves a carriage return at the end of each line,
                ' so the substrings below stop at IndexOf(CR).
                Dim lines() As String = cmdline.Split(Convert.ToChar(10))
                infile.Close()
                infile = Nothing
                cmdline = Nothing

                comboSUBS.Items.Clear()
                comboSUBS.Items.Add(" No Subtitles Selected")
                Dim n As Integer
                Dim strIndex As Integer
                For n = 0 To lines.Length - 1
                    ' Lines of two characters or fewer are skipped.
                    If Not lines(n).Length <= 2 Then
                        If lines(n).StartsWith("i") Then
                            ' Reads the number that runs from character 15 up to the carriage
                            ' return. Example: "id: en, index: 3" plus CR gives 3, which the "0#"
                            ' format shows as "03". Characters 4–5 ("en") are shown in brackets,
                            ' and the label comes from the previous line minus its first two
                            ' characters.
                            strIndex = CInt(lines(n).Substring(15, (lines(n).IndexOf(Convert.ToChar(13))) - 15))
                            comboSUBS.Items.Add(" Subtitle: " & strIndex.ToString("0#") & " " & lines(n - 1).Substring(2, (lines(n - 1).IndexOf(Convert.ToChar(13))) - 2) & " [" & lines(n).Substring(4, 2).ToUpper & "]")
                        End If
                    End If
                Next
                lines = Nothing

                ' check for closed captions
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.cc.srt") Then
                    ' Closed captions always go last, after every idx stream.
                    comboSUBS.Items.Add(" Subtitle: [closed captions]")
                End If

                comboSUBSTYPE.Items.Clear()
                comboSUBSTYPE.Items.Add(" Normal (permanent into AVI)")
                comboSUBSTYPE.Items.Add(" Forced (selected dialogue only)")
                comboSUBSTYPE.Items.Add(" External (to idx|sub files)")

                comboSUBS.SelectedIndex = 0
                comboSUBS.Enabled = True
                MOVIE(c).SUBS_INDEX = 0
                MOVIE(c).SUBS_TYPE = "NORM"
                comboSUBSTYPE.SelectedIndex = 0
                ' The type box stays disabled until a subtitle other than item 0 is picked, and
                ' that handling lives outside this method.
                comboSUBSTYPE.Enabled = False


            Else

                ' check for closed captions
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.cc.srt") Then

                    ' update comboSUBS and enable if cc present
                    comboSUBS.Items.Clear()
                    comboSUBS.Items.Add(" No Captions Selected")
                    comboSUBS.Items.Add(" Subtitle: [closed captions]")

                    comboSUBSTYPE.Items.Clear()
                    comboSUBSTYPE.Items.Add(" Normal (permanent into AVI)")
                    ' Captions alone offer only burned-in or SRT output, with no forced option.
                    comboSUBSTYPE.Items.Add(" External (to srt text file)")

                    comboSUBS.SelectedIndex = 0
                    comboSUBS.Enabled = True
                    MOVIE(c).SUBS_INDEX = 0 ' store it as zero
                    MOVIE(c).SUBS_TYPE = "NORM"
                    comboSUBSTYPE.SelectedIndex = 0
                    comboSUBSTYPE.Enabled = False

                End If

            End If

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the load steps in a fixed order: subtitles, aspect seed, initial synth, open,
    ''' dimensions, close, preview synth, open in preview window, play, frame rate, duration. It
    ''' stops with INPUT_ERROR where CRITICAL_ERROR or a False open result is checked, and on
    ''' success leaves MovieLoaded True.
    ''' </summary>
    Private Sub LOAD_MOVIE()

        ' PARSE SUBTITLES
        PARSE_SUBTITLES()
        If CRITICAL_ERROR Then
            INPUT_ERROR()
            Return
        End If

        ' Calculate aspect ratio
        ASPECT_SEED_CALCULATE()

        ' SYNTH-INITIAL
        SYNTH_INITIAL()
        If CRITICAL_ERROR Then
            INPUT_ERROR()
            Return
        End If

        ' inform user
        labelPROGRESS.Text = "Initialising movie..."
        labelPROGRESS.Refresh()
        Thread.Sleep(10)
        Application.DoEvents()

        ' MOVIE_OPEN_INITIAL
        If Not MOVIE_OPEN_INITIAL() Then
            INPUT_ERROR()
            Return
        End If

        ' inform user
        labelPROGRESS.Text = "Calculating aspect ratio..."
        labelPROGRESS.Refresh()
        Thread.Sleep(10)
        Application.DoEvents()

        ' MOVIE_GET_DIMENSIONS
        MOVIE_GET_DIMENSIONS()

        ' MOVIE_CLOSE
        MOVIE_CLOSE()
        If CRITICAL_ERROR Then
            INPUT_ERROR()
            Return
        End If

        ' SCREEN_SIZE_PREVIEW
        SCREEN_SIZE_PREVIEW()

        ' Set DEINTERLACE
        If MOVIE(c).INDEX_MOVIE_TYPE = "FILM" Then
            checkINTERLACED.Checked = False
            MOVIE(c).FILTER_DEINTERLACE = False
        Else
            If checkINTERLACED.Checked = True Then
                MOVIE(c).FILTER_DEINTERLACE = True
            ElseIf checkINTERLACED.Checked = False Then
                MOVIE(c).FILTER_DEINTERLACE = False
            End If
        End If

        ' SYNTH-PREVIEW
        SYNTH_PREVIEW()

        ' MOVIE_OPEN_IN_WINDOW
        MOVIE_OPEN_IN_WINDOW(previewSCREEN.Handle.ToInt32)

        ' inform user
        labelPROGRESS.Text = "Opening movie..."
        labelPROGRESS.Refresh()
        Thread.Sleep(10)
        Application.DoEvents()

        ' MOVIE_PLAY
        MOVIE_PLAY()
        If CRITICAL_ERROR Then
            INPUT_ERROR()
            Return
        End If

        ' MOVIE_FRAME_RATE
        MOVIE_FRAME_RATE()

        ' MOVIE_DURATION_MS
        MOVIE_DURATION_MS()
        If CRITICAL_ERROR Then
            INPUT_ERROR()
            Return
        End If

        ' the total number of frames
        MOVIE(c).FRAMES = CInt((MOVIE(c).LENGTH / 1000) * (MOVIE(c).FPS / 1000))

        ' Prepare position trackbar
        tbPOSITION.Minimum = 0
        tbPOSITION.Maximum = MOVIE(c).LENGTH ' length in milliseconds
        ' Example: LENGTH 5400000 gives ticks every 54000 ms, with SmallChange 54000 and
        ' LargeChange 108000. A LENGTH under 100 gives 0.
        tbPOSITION.TickFrequency = tbPOSITION.Maximum \ 100 ' draw ticks for each 1%
        tbPOSITION.SmallChange = tbPOSITION.TickFrequency ' move by 1%
        tbPOSITION.LargeChange = tbPOSITION.TickFrequency * 2 ' move by 2%

        ' Are DIVX, XVID codecs present
        Dim regKey As Microsoft.Win32.RegistryKey
        ' Checks the Drivers32 values for the two codecs. A missing value disables that choice and
        ' selects the other one, so if both are missing, DIVX ends up checked and both are
        ' disabled.
        regKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\Drivers32\", False)
        If regKey.GetValue("vidc.DIVX") Is Nothing Then ' No key present
            radioDIVX.Checked = False
            radioDIVX.Enabled = False
            radioXVID.Checked = True
        End If
        If regKey.GetValue("vidc.XVID") Is Nothing Then ' No key present
            radioXVID.Checked = False
            radioXVID.Enabled = False
            radioDIVX.Checked = True
        End If
        regKey.Close()
        regKey = Nothing

        ' If both are checked, XVIID is default
        If radioXVID.Checked Then
            ' The chosen FOURCC is stored both on the movie and in the saved settings.
            MOVIE(c).VIDEO_FOURCC = "XVID"
            My.Settings.VIDEO_FOURCC = "XVID"
        End If
        If Not radioXVID.Checked Then
            MOVIE(c).VIDEO_FOURCC = "DIVX"
            My.Settings.VIDEO_FOURCC = "DIVX"
        End If

        ' display control
        CONTROLS_PREVIEW()

        ' set movie to loaded
        panelPROGRESS.Visible = False
        TMdisplay.Enabled = True
        MovieLoaded = True
        ' EstimateSize runs after MovieLoaded is set, once FRAMES, LENGTH and the codec are all
        ' known.
        EstimateSize()


        'release memory
        RELEASE_MEMORY()

    End Sub

    ''' <summary>
    ''' Reports a user stop, closes every movie and returns the controls to idle. Both critical
    ''' flags are cleared so the next load starts clean.
    ''' </summary>
    Private Sub INPUT_STOP()

        ' Show progress
        labelPROGRESS.Text = "Stop was pressed during the load sequence..."
        labelPROGRESS.Enabled = True
        labelPROGRESS.Visible = True
        labelPROGRESS.Refresh()
        Thread.Sleep(1000)
        Application.DoEvents()

        ' CLOSE ALL MOVIES
        MOVIE_CLOSE_ALL()

        ' user information
        labelPROGRESS.Refresh()
        Thread.Sleep(1000)
        Application.DoEvents()

        ' enable/disable controls as standard IDLE
        CONTROLS_IDLE()
        MovieLoaded = False
        CRITICAL_ERROR = False
        CRITICAL_STOP = False

    End Sub

    Private Sub INPUT_ERROR()

        ' Show progress
        labelPROGRESS.Text = "An error occured during the load sequence..."
        ' Matches INPUT_STOP except for this message, and it is also called from EXTRACT_SUBTITLES
        ' and LOAD_MOVIE.
        labelPROGRESS.Enabled = True
        labelPROGRESS.Visible = True
        labelPROGRESS.Refresh()
        Thread.Sleep(1000)
        Application.DoEvents()

        ' CLOSE ALL MOVIES
        MOVIE_CLOSE_ALL()

        ' user information
        labelPROGRESS.Refresh()
        Thread.Sleep(1000)
        Application.DoEvents()

        ' enable/disable controls as standard IDLE
        CONTROLS_IDLE()
        MovieLoaded = False
        CRITICAL_ERROR = False
        CRITICAL_STOP = False

    End Sub

    ''' <summary>
    ''' Deletes every file in the temp folder and then the folder itself. On Error Resume Next moves
    ''' past any file that cannot be deleted.
    ''' </summary>
    Private Sub DELETE_TEMP()

        On Error Resume Next

        If Not Directory.Exists(MOVIE(c).INPUT_FOLDER_TEMP) Then
            Return
        End If

        Thread.Sleep(100)
        Application.DoEvents()

        Dim n As Integer

        Dim deleteFILES() As String = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP)
        If deleteFILES.Length <> 0 Then
            For n = 0 To deleteFILES.Length - 1
                If File.Exists(deleteFILES(n)) Then
                    File.Delete(deleteFILES(n))
                End If
                Application.DoEvents()
                ' A file that is still present gets a 500 ms pause before the loop moves on; it is
                ' not deleted a second time.
                If File.Exists(deleteFILES(n)) Then
                    Thread.Sleep(500)
                    Application.DoEvents()
                End If
            Next
        End If
        ' The folder is removed only once no file is left, because Directory.Delete without
        ' recursion fails on a folder that still holds files.
        If Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP).Length = 0 Then
            Directory.Delete(MOVIE(c).INPUT_FOLDER_TEMP)
        End If
        deleteFILES = Nothing

    End Sub

    ''' <summary>
    ''' Removes the three subtitle files, so a failed or repeated extraction leaves no idx file for
    ''' PARSE_SUBTITLES to read. Errors are ignored.
    ''' </summary>
    Private Sub DELETE_SUBS()

        On Error Resume Next

        ' delete sub.idx file
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx") Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")
        End If

        ' delete subs.sub file
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.sub") Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.sub")
        End If

        ' delete subs.temp file
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp") Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")
        End If

    End Sub

#End Region

End Class
