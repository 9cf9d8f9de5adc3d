' Finds the audio tracks for MOVIE(c) in its temp folder, lists them in MainForm.comboAUDIO, and
' turns the chosen one into the audio file that the rest of the job uses. ParseAUDIO fills the
' shared AudioTracks array and the combo in the same order, and AudioINFO then reads the selected
' combo text back to set the track, bitrate, delay and file name on MOVIE(c). ConvertAUDIO later
' dispatches on that file's extension. AC3 is either copied to _A.ac3 or decoded, normalised and
' encoded to _A.mp3, while MPA and WAV go straight to _A.mp3. Each step runs on AUDIO_THREAD while
' the calling thread polls it with DoEvents, and StopPressed or _Error ends the chain early.
Imports System.IO
Imports System.Threading
Module mod_AUDIO
    ''' <summary>
    ''' Must be assigned before ParseAUDIO, AudioINFO or the input routines run, because they read
    ''' and write its controls directly.
    ''' </summary>
    Public MainForm As Form1
    ''' <summary>
    ''' Holds the one worker started by the input routines. Each caller waits for it to reach
    ''' Stopped and then sets it to Nothing before it starts the next one.
    ''' </summary>
    Private AUDIO_THREAD As Thread

    ''' <summary>
    ''' Lists the AC3, MPA and WAV files that share the base name of INPUT_FILE_MPG, in that order,
    ''' and stores them in AudioTracks. It then writes one combo line per track and selects the
    ''' first, so a combo index always matches an AudioTracks index.
    ''' </summary>
    Public Sub ParseAUDIO()
        Try
            Dim _number As Integer
            Dim _numberAC3 As Integer
            Dim _numberMPA As Integer
            Dim _numberWAV As Integer
            Dim _numberTrack As Integer
            Dim Array1() As String
            Dim Array2() As String
            Dim Array3() As String
            Dim Array4() As String
            Dim Array5() As String

            ' Starts with no audio and one empty slot. If no matching file is found, that slot
            ' stays, AUDIO_PRESENT stays False and the combo keeps its old items.
            MOVIE(c).AUDIO_PRESENT = False
            ReDim AudioTracks(0)

            ' DTS files for this movie are deleted before listing, so they are never offered as
            ' tracks.
            Array2 = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & "*.dts")
            If Array2.Length <> 0 Then
                For _number = 0 To Array2.GetUpperBound(0)
                    If File.Exists(Array2(_number)) = True Then
                        File.Delete(Array2(_number))
                    End If
                Next
            End If
            Array2 = Nothing

            Array1 = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & "*.ac3")
            If Array1.Length <> 0 Then
                ReDim Preserve AudioTracks(Array1.Length - 1)
                ' When this loop ends, _numberAC3 equals Array1.Length rather than the last index,
                ' and the MPA and WAV blocks use it as their offset. With no AC3 files it stays 0.
                For _numberAC3 = 0 To Array1.GetUpperBound(0)
                    AudioTracks(_numberAC3) = Path.GetFileName(Array1(_numberAC3))
                Next
                MOVIE(c).AUDIO_PRESENT = True
                MainForm.checkAC3.Enabled = True
            End If
            Array1 = Nothing

            Array3 = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & "*.mpa")
            If Array3.Length <> 0 Then
                ' Worked example: with 2 AC3 and 3 MPA files, the upper bound is 3-1+2=4, which
                ' gives five slots, and the MPA names land at 2, 3 and 4 after the AC3 names.
                ReDim Preserve AudioTracks(Array3.Length - 1 + _numberAC3)
                For _numberMPA = 0 To Array3.GetUpperBound(0)
                    AudioTracks(_numberMPA + _numberAC3) = Path.GetFileName(Array3(_numberMPA))
                Next
                MOVIE(c).AUDIO_PRESENT = True
            End If
            Array3 = Nothing

            Array4 = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & "*.wav")
            If Array4.Length <> 0 Then
                ' Same scheme with both earlier counts as offset. For example, 2 AC3, 0 MPA and 1
                ' WAV gives upper bound 2, with the WAV at index 2.
                ReDim Preserve AudioTracks(Array4.Length - 1 + _numberAC3 + _numberMPA)
                For _numberWAV = 0 To Array4.GetUpperBound(0)
                    AudioTracks(_numberWAV + _numberMPA + _numberAC3) = Path.GetFileName(Array4(_numberWAV))
                Next
                MOVIE(c).AUDIO_PRESENT = True
            End If
            Array4 = Nothing

            _number = Nothing
            _numberAC3 = Nothing
            _numberMPA = Nothing
            _numberWAV = Nothing

            If MOVIE(c).AUDIO_PRESENT = True Then
                MainForm.comboAUDIO.Items.Clear()
                For _numberTrack = 0 To AudioTracks.Length - 1
                    ' Removes the movie base name and the space after it from the track name, then
                    ' splits the rest on spaces. The index lookups below throw if the name has too
                    ' few tokens, and the Catch passes that to GlobalErrorHandler.
                    Array5 = Path.GetFileNameWithoutExtension(AudioTracks(_numberTrack)).Replace(Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & " ", String.Empty).Split(" "c)

                    Select Case Path.GetExtension(AudioTracks(_numberTrack))
                        Case ".ac3"
                            ' Each combo line begins with a space and is laid out so that
                            ' AudioINFO, after splitting on spaces, finds the track at index 1,
                            ' the AC3 bitrate at 3 and the bracketed value at 5.
                            MainForm.comboAUDIO.Items.Add(" " & Array5(0).ToUpper & " " & Array5(1) & " " & Array5(2) & " AC3 [" & Array5(4) & "]")
                        Case ".mpa"
                            ' For MPA the bracketed value again ends up at split index 5, because
                            ' this line has the same number of space-separated fields as the AC3
                            ' line.
                            MainForm.comboAUDIO.Items.Add(" " & Array5(0).ToUpper & " " & Array5(2) & " " & Array5(4) & "Kbps MPA [" & Array5(6) & "]")
                        Case ".wav"
                            MainForm.comboAUDIO.Items.Add(" " & Array5(0).ToUpper & " " & Array5(1) & " " & Array5(2) & " " & Array5(3) & " WAV")
                    End Select

                    Array5 = Nothing
                Next

                ' Selecting index 0 and then calling AudioINFO means MOVIE(c) always describes the
                ' first track after a fresh parse.
                MainForm.comboAUDIO.SelectedIndex = 0
                AudioINFO()
            End If

        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Works out the track settings from the text of the selected combo line, not from the file
    ''' name. It relies on the layout that ParseAUDIO wrote and on the combo index matching
    ''' AudioTracks.
    ''' </summary>
    Public Sub AudioINFO()
        Try
            Dim Array1() As String
            ' The leading space in every combo line makes Array1(0) empty, so the fields start at
            ' index 1.
            Array1 = MainForm.comboAUDIO.SelectedItem.ToString.Split(" "c)

            Select Case Path.GetExtension(AudioTracks(MainForm.comboAUDIO.SelectedIndex))
                Case ".ac3"
                    ' Drops the first character of the uppercased first field that ParseAUDIO
                    ' wrote.
                    MOVIE(c).AUDIO_TRACK = Array1(1).Substring(1)
                    ' Cuts the last four characters off field 3 and parses what is left as an
                    ' integer. For example, a 7-character field keeps its first 3 characters.
                    ' Anything that is not an integer throws into the Catch.
                    MOVIE(c).AUDIO_BITRATE = Int32.Parse(Array1(3).Substring(0, Array1(3).Length - 4))
                    ' When AC3 is not kept as is, the track is re-encoded by lame at a fixed 128,
                    ' so the stored bitrate is set to match.
                    If MOVIE(c).AUDIO_AC3 = False Then MOVIE(c).AUDIO_BITRATE = 128
                    ' Keeps characters 1 to n-4 of the bracketed field, which drops the opening
                    ' bracket and the last three characters. A 7-character field therefore keeps 3
                    ' characters, which are parsed and stored as text.
                    MOVIE(c).AUDIO_DELAY = CStr(Int32.Parse(Array1(5).Substring(1, Array1(5).Length - 4)))
                    MOVIE(c).AUDIO_FILENAME = AudioTracks(MainForm.comboAUDIO.SelectedIndex)
                Case ".mpa"
                    MOVIE(c).AUDIO_TRACK = Array1(1).Substring(1)
                    MOVIE(c).AUDIO_BITRATE = 128
                    MOVIE(c).AUDIO_DELAY = CStr(Int32.Parse(Array1(5).Substring(1, Array1(5).Length - 4)))
                    MOVIE(c).AUDIO_FILENAME = AudioTracks(MainForm.comboAUDIO.SelectedIndex)
                Case ".wav"
                    MOVIE(c).AUDIO_TRACK = Array1(1).Substring(1)
                    MOVIE(c).AUDIO_BITRATE = 128
                    ' WAV combo lines carry no bracketed field, so the delay is fixed at zero.
                    MOVIE(c).AUDIO_DELAY = "0"
                    MOVIE(c).AUDIO_FILENAME = AudioTracks(MainForm.comboAUDIO.SelectedIndex)
            End Select

            Array1 = Nothing

        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when ParseAUDIO found no audio. Any other extension matches no Case and is
    ''' skipped silently.
    ''' </summary>
    Public Sub ConvertAUDIO()
        If MOVIE(c).AUDIO_PRESENT = False Then Exit Sub
        Select Case Path.GetExtension(MOVIE(c).AUDIO_FILENAME)
            Case ".ac3"
                inputAC3()

            Case ".mpa"
                inputMPA()

            Case ".wav"
                inputPCM()
        End Select
    End Sub

    ''' <summary>
    ''' Runs on AUDIO_THREAD. It copies the selected AC3 unchanged to _A.ac3 in the temp folder,
    ''' which assumes INPUT_FOLDER_TEMP ends with a path separator.
    ''' </summary>
    Private Sub CopyAC3_AC3()
        Try
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME) Then
                ' File.Copy without the overwrite flag throws if _A.ac3 exists, which is why
                ' inputAC3 deletes it first.
                File.Copy(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME, MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
            End If
        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Either keeps the AC3 stream (copy only) or runs the decode, normalise and encode chain to
    ''' _A.mp3, reporting progress in ListBox1. Each stage replaces the previous status line and
    ''' checks StopPressed and _Error before going on.
    ''' </summary>
    Private Sub inputAC3()
        Try
            If MOVIE(c).AUDIO_AC3 = True Then

                ' A leftover _A.ac3 from an earlier run would make the copy throw.
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then
                    File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
                End If

                MainForm.ListBox1.Items.Add("AUDIO: Copying AC3 File...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()

                _sTimeA = DateTime.Now
                ' The copy has no stop check, so the start button is disabled while it runs and
                ' set back to STOP! afterwards.
                MainForm.bSTART.Text = "WAIT!"
                MainForm.bSTART.Enabled = False
                AUDIO_THREAD = New Thread(AddressOf CopyAC3_AC3)
                AUDIO_THREAD.Start()

                ' Polls every 25 ms and pumps messages so the form stays responsive while the
                ' worker runs. The worker must end on its own, because nothing here interrupts it.
                While Not (AUDIO_THREAD.ThreadState = System.Threading.ThreadState.Stopped)
                    Thread.Sleep(25)
                    Application.DoEvents()
                End While
                MainForm.bSTART.Text = "STOP!"
                MainForm.bSTART.Enabled = True
                AUDIO_THREAD = Nothing

                ' On stop or error, DURATION_AUDIO is not updated and the last status line stays
                ' in the list.
                If StopPressed = True Or _Error = True Then Exit Sub
                _eTimeA = DateTime.Now
                _dTime = _eTimeA.Subtract(_sTimeA)

                ' Formats elapsed time as two-digit fields. For example, 1 h 2 min 3 s gives
                ' 01:02:03.
                MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")

                ' Replaces the status line for this step instead of adding a new one below it.
                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                MainForm.ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                Exit Sub


            Else

                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav") Then
                    File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav")
                End If

                MainForm.ListBox1.Items.Add("AUDIO: Converting AC3 to WAV...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                ' The start time is taken once, so the reported duration covers decoding,
                ' normalising and encoding together.
                _sTimeA = DateTime.Now
                AUDIO_THREAD = New Thread(AddressOf ConvertAC3_WAV)
                AUDIO_THREAD.Start()
                While Not (AUDIO_THREAD.ThreadState = System.Threading.ThreadState.Stopped)
                    Thread.Sleep(25)
                    Application.DoEvents()
                End While
                AUDIO_THREAD = Nothing

                If StopPressed = True Or _Error = True Then Exit Sub
                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                MainForm.ListBox1.Items.Add("AUDIO: Normalising WAV...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                ' Works on the _A.wav that ConvertAC3_WAV just wrote, so it must run after that
                ' step and before the MP3 encode.
                AUDIO_THREAD = New Thread(AddressOf NormaliseWAV)
                AUDIO_THREAD.Start()
                While Not (AUDIO_THREAD.ThreadState = System.Threading.ThreadState.Stopped)
                    Thread.Sleep(25)
                    Application.DoEvents()
                End While
                AUDIO_THREAD = Nothing

                If StopPressed = True Or _Error = True Then Exit Sub
                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)

                ' Clears a stale _A.mp3 before lame writes a new one.
                If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then
                    File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
                End If

                MainForm.ListBox1.Items.Add("AUDIO: Converting WAV to MP3...")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                AUDIO_THREAD = New Thread(AddressOf ConvertWAV_MP3)
                AUDIO_THREAD.Start()
                While Not (AUDIO_THREAD.ThreadState = System.Threading.ThreadState.Stopped)
                    Thread.Sleep(25)
                    Application.DoEvents()
                End While
                AUDIO_THREAD = Nothing

                If StopPressed = True Or _Error = True Then Exit Sub

                _eTimeA = DateTime.Now
                _dTime = _eTimeA.Subtract(_sTimeA)

                MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")

                MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
                MainForm.ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
                MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
                Application.DoEvents()
                Exit Sub

            End If

        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the selected MPA track to _A.mp3 on AUDIO_THREAD, then records and shows the elapsed
    ''' time unless stop or error was set.
    ''' </summary>
    Private Sub inputMPA()
        Try
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then
                File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
            End If

            MainForm.ListBox1.Items.Add("AUDIO: Converting MPA to MP3...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            _sTimeA = DateTime.Now
            AUDIO_THREAD = New Thread(AddressOf ConvertMPA_MP3)
            AUDIO_THREAD.Start()
            While Not (AUDIO_THREAD.ThreadState = System.Threading.ThreadState.Stopped)
                Thread.Sleep(25)
                Application.DoEvents()
            End While
            AUDIO_THREAD = Nothing
            If StopPressed = True Or _Error = True Then Exit Sub
            _eTimeA = DateTime.Now
            _dTime = _eTimeA.Subtract(_sTimeA)

            MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")

            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            Exit Sub

        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as inputMPA, but for a WAV track, which is encoded by ConvertPCM_MP3.
    ''' </summary>
    Private Sub inputPCM()
        Try
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then
                File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
            End If

            MainForm.ListBox1.Items.Add("AUDIO: Converting PCM to MP3...")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            _sTimeA = DateTime.Now
            AUDIO_THREAD = New Thread(AddressOf ConvertPCM_MP3)
            AUDIO_THREAD.Start()
            While Not (AUDIO_THREAD.ThreadState = System.Threading.ThreadState.Stopped)
                Thread.Sleep(25)
                Application.DoEvents()
            End While
            AUDIO_THREAD = Nothing
            If StopPressed = True Or _Error = True Then Exit Sub
            _eTimeA = DateTime.Now
            _dTime = _eTimeA.Subtract(_sTimeA)

            MOVIE(c).DURATION_AUDIO = _dTime.Hours.ToString("0#") & ":" & _dTime.Minutes.ToString("0#") & ":" & _dTime.Seconds.ToString("0#")

            MainForm.ListBox1.Items.RemoveAt(MainForm.ListBox1.Items.Count - 1)
            MainForm.ListBox1.Items.Add("AUDIO: Completed [" & MOVIE(c).DURATION_AUDIO & "]")
            MainForm.ListBox1.TopIndex = MainForm.ListBox1.Items.Count - 1
            Application.DoEvents()
            Exit Sub

        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Runs azid on the selected AC3 track to write _A.wav, and kills the process if stop or error
    ''' is raised while it is still running.
    ''' </summary>
    Public Sub ConvertAC3_WAV()
        Try
            ' Each path is wrapped in double quotes, CChar(34), so a folder with spaces stays one
            ' argument.
            Dim _inputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & CChar(34)
            Dim _outputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & CChar(34)

            Dim p1 As New Process
            p1.StartInfo.FileName = "Files\azid.exe"
            ' With UseShellExecute set to True, the working directory is where the relative Files\
            ' path to the tool is resolved, so the tools are found next to the application.
            p1.StartInfo.WorkingDirectory = Application.StartupPath
            p1.StartInfo.Arguments = "-n true -s dplii -c normal -q -Q " & _inputfile & " " & _outputfile
            p1.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p1.StartInfo.UseShellExecute = True
            p1.StartInfo.RedirectStandardOutput = False
            p1.Start()
            ' The short wait after Start comes before the first HasExited check. The loop then
            ' polls every 50 ms.
            Thread.Sleep(100)
            Application.DoEvents()
            While p1.HasExited = False
                Thread.Sleep(50)
                Application.DoEvents()
                ' Leaving the loop on stop or error is the only early exit. The Kill below then
                ' ends the tool only if it has not already exited.
                If StopPressed = True Or _Error = True Then Exit While
            End While
            If (StopPressed = True Or _Error = True) AndAlso p1.HasExited = False Then p1.Kill()

            _inputfile = Nothing
            _outputfile = Nothing
            p1.Dispose()
            p1 = Nothing
        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Runs Normalize on _A.wav. Only that path is passed, and ConvertWAV_MP3 reads the same file
    ''' afterwards.
    ''' </summary>
    Public Sub NormaliseWAV()
        Try
            Dim _inputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & CChar(34)
            Dim p2 As New Process
            p2.StartInfo.FileName = "Files\Normalize.exe"
            p2.StartInfo.WorkingDirectory = Application.StartupPath
            p2.StartInfo.Arguments = "-q " & _inputfile
            p2.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p2.StartInfo.UseShellExecute = True
            p2.StartInfo.RedirectStandardOutput = False
            p2.Start()
            Thread.Sleep(100)
            Application.DoEvents()
            While p2.HasExited = False
                Thread.Sleep(50)
                Application.DoEvents()
                If StopPressed = True Or _Error = True Then Exit While
            End While
            If (StopPressed = True Or _Error = True) AndAlso p2.HasExited = False Then p2.Kill()

            _inputfile = Nothing
            p2.Dispose()
            p2 = Nothing
        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Encodes _A.wav to _A.mp3 with lame at a constant 128, the value that AudioINFO stores as the
    ''' bitrate for re-encoded AC3.
    ''' </summary>
    Public Sub ConvertWAV_MP3()
        Try
            Dim _inputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & CChar(34)
            Dim _outputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & CChar(34)

            Dim p3 As New Process
            p3.StartInfo.FileName = "Files\lame.exe"
            p3.StartInfo.WorkingDirectory = Application.StartupPath
            p3.StartInfo.Arguments = "--cbr -b 128 -f --priority 0 --silent " & _inputfile & " " & _outputfile
            p3.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p3.StartInfo.UseShellExecute = True
            p3.StartInfo.RedirectStandardOutput = False
            p3.Start()
            Thread.Sleep(100)
            Application.DoEvents()
            While p3.HasExited = False
                Thread.Sleep(50)
                Application.DoEvents()
                If StopPressed = True Or _Error = True Then Exit While
            End While
            If (StopPressed = True Or _Error = True) AndAlso p3.HasExited = False Then p3.Kill()

            _inputfile = Nothing
            _outputfile = Nothing
            p3.Dispose()
            p3 = Nothing
        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' The extra --mp2input switch tells lame the input is MPEG audio rather than WAV. The output
    ''' is the same 128 constant-bitrate _A.mp3.
    ''' </summary>
    Public Sub ConvertMPA_MP3()
        Try
            Dim _inputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & CChar(34)
            Dim _outputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & CChar(34)

            Dim p4 As New Process
            p4.StartInfo.FileName = "Files\lame.exe"
            p4.StartInfo.WorkingDirectory = Application.StartupPath
            p4.StartInfo.Arguments = "--mp2input --cbr -b 128 -f --priority 0 --silent " & _inputfile & " " & _outputfile
            p4.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p4.StartInfo.UseShellExecute = True
            p4.StartInfo.RedirectStandardOutput = False
            p4.Start()
            Thread.Sleep(100)
            Application.DoEvents()
            While p4.HasExited = False
                Thread.Sleep(50)
                Application.DoEvents()
                If StopPressed = True Or _Error = True Then Exit While
            End While
            If (StopPressed = True Or _Error = True) AndAlso p4.HasExited = False Then p4.Kill()

            _inputfile = Nothing
            _outputfile = Nothing
            p4.Dispose()
            p4 = Nothing
        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the selected WAV track directly, without normalising it, with the same lame settings
    ''' used for the decoded AC3.
    ''' </summary>
    Public Sub ConvertPCM_MP3()
        Try
            Dim _inputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & CChar(34)
            Dim _outputfile As String = CChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & CChar(34)

            Dim p5 As New Process
            p5.StartInfo.FileName = "Files\lame.exe"
            p5.StartInfo.WorkingDirectory = Application.StartupPath
            p5.StartInfo.Arguments = "--cbr -b 128 -f --priority 0 --silent " & _inputfile & " " & _outputfile
            p5.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p5.StartInfo.UseShellExecute = True
            p5.StartInfo.RedirectStandardOutput = False
            p5.Start()
            Thread.Sleep(100)
            Application.DoEvents()
            While p5.HasExited = False
                Thread.Sleep(50)
                Application.DoEvents()
                If StopPressed = True Or _Error = True Then Exit While
            End While
            If (StopPressed = True Or _Error = True) AndAlso p5.HasExited = False Then p5.Kill()

            _inputfile = Nothing
            _outputfile = Nothing
            p5.Dispose()
            p5 = Nothing
        Catch _EXCEPTION As Exception
            GlobalErrorHandler(_EXCEPTION)
        End Try
    End Sub

End Module
