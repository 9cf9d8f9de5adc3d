' Each Sub wraps one external command-line step of the movie conversion: copying or decoding
' audio, normalising, encoding MP3, encoding video from the INPUT_FILE_AVS script, muxing, the
' subtitle step and indexing. Paths and options come from MOVIE(c). Intermediate files share the
' INPUT_FOLDER_TEMP prefix with the suffixes _A.ac3, _A.wav, _A.mp3 and _V.avi, so a later step
' finds what an earlier one wrote, and MuxAV joins the audio and video results. Most Subs start a
' tool from the application's startup folder and poll it while pumping UI messages, leaving early
' when StopPressed or _Error is set and then killing it if it is still running. Any exception is
' shown in a message box and sets _Error, the flag that these loops and the video module check.
Imports System.IO
Module mod_CLI

    '//// --------- GLOBAL VARIABLES --------- \\\\
    Public ReDirectText As String
    '//// ------------------------------------ \\\\

#Region "Audio Process (Copy) - AC3"

    ''' <summary>
    ''' Copies the AC3 track unchanged to the temp prefix plus _A.ac3, the file MuxAV uses when
    ''' AUDIO_AC3 is true. A missing source is skipped without setting _Error. An existing
    ''' destination makes this File.Copy overload throw, because it does not overwrite, and that
    ''' lands in the Catch.
    ''' </summary>
    Public Sub CopyAC3_AC3()
        Try
            If File.Exists(MOVIE(c).AUDIO_FILENAME) Then
                File.Copy(MOVIE(c).AUDIO_FILENAME, MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
            End If
        Catch ex As Exception
            ' The same pattern ends every Sub here: show the message, set _Error so the polling
            ' loops and later steps stop, and return.
            MessageBox.Show(ex.Message, " Error [AUDIO PROCESS - AC3 TO AC3]", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Audio Process - AC3 to WAV"

    Public Sub ConvertAC3_WAV()
        Try
            'Set up Command Line Process string
            Dim commandAC3 As String = Chr(34) & MOVIE(c).AUDIO_FILENAME & Chr(34)
            ' Chr(34) wraps each path in double quotes so that spaces stay inside one argument.
            ' INPUT_FOLDER_TEMP is joined with no separator: a value of C:\tmp\movie gives
            ' "C:\tmp\movie_A.wav", while C:\tmp\ gives "C:\tmp\_A.wav".
            Dim commandWAV As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & Chr(34)
            Dim prcss3 As New Process()
            ' With UseShellExecute True, WorkingDirectory is where the relative Files\ name is
            ' looked up, so the bundled tool is found under the application folder rather than the
            ' current directory.
            prcss3.StartInfo.FileName = "Files\azid.exe"
            prcss3.StartInfo.WorkingDirectory = Application.StartupPath
            ' The option flags are fixed. Only the quoted input (AUDIO_FILENAME) and output
            ' (_A.wav) vary.
            prcss3.StartInfo.Arguments = "-n true -s dplii -c normal -q -Q " & commandAC3 & " " & commandWAV
            prcss3.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            prcss3.StartInfo.UseShellExecute = True
            prcss3.StartInfo.RedirectStandardOutput = False
            ' The 100 ms pause and DoEvents give the process a moment to launch while the form
            ' keeps painting. DoEvents also lets UI handlers run and change StopPressed while this
            ' waits.
            prcss3.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            ' Polls every 50 ms until the tool exits, breaking out as soon as StopPressed or
            ' _Error is set.
            While prcss3.HasExited = False
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            ' Kill runs only when the loop was left early and the process is still alive, since
            ' calling Kill on an exited process throws. After a stop, the output file may be left
            ' partly written.
            If (StopPressed Or _Error) AndAlso prcss3.HasExited = False Then prcss3.Kill()
            'Clean Up
            commandAC3 = Nothing : commandWAV = Nothing : prcss3 = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [AUDIO PROCESS - AC3 TO WAV]", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Audio Process - Normalise WAV"

    ''' <summary>
    ''' Passes only the _A.wav path, so the tool works on the file that ConvertAC3_WAV wrote. Its
    ''' result reaches the MP3 only if this runs between ConvertAC3_WAV and ConvertWAV_MP3.
    ''' </summary>
    Public Sub NormaliseWAV()
        Try
            'Set up Command Line Process string
            Dim commandWAV As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & Chr(34)
            Dim prcssN As New Process()
            prcssN.StartInfo.FileName = "Files\Normalize.exe"
            prcssN.StartInfo.WorkingDirectory = Application.StartupPath
            prcssN.StartInfo.Arguments = "-q " & commandWAV
            prcssN.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            prcssN.StartInfo.UseShellExecute = True
            prcssN.StartInfo.RedirectStandardOutput = False
            prcssN.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            While prcssN.HasExited = False
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            ' Uses the same early-exit and kill rule as the other tool steps.
            If (StopPressed Or _Error) AndAlso prcssN.HasExited = False Then prcssN.Kill()
            'Clean Up
            commandWAV = Nothing : prcssN = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [AUDIO PROCESS - NORMALISE WAV]", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Audio Process - WAV to MP3"

    ''' <summary>
    ''' Encodes the temp _A.wav into _A.mp3. MuxAV muxes that file by default, and uses the AC3 copy
    ''' only when AUDIO_AC3 is true.
    ''' </summary>
    Public Sub ConvertWAV_MP3()
        Try
            'Set up Command Line Process string
            Dim commandWAV As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & Chr(34)
            Dim commandMP3 As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & Chr(34)
            Dim prcss3 As New Process()
            prcss3.StartInfo.FileName = "Files\lame.exe"
            prcss3.StartInfo.WorkingDirectory = Application.StartupPath
            ' Input comes before output. Both paths are built from the same temp prefix, so for
            ' prefix C:\tmp\movie the tool reads movie_A.wav and writes movie_A.mp3 in C:\tmp.
            prcss3.StartInfo.Arguments = "--cbr -b 128 --priority 0 --silent " & commandWAV & " " & commandMP3
            prcss3.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            prcss3.StartInfo.UseShellExecute = True
            prcss3.StartInfo.RedirectStandardOutput = False
            prcss3.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            While prcss3.HasExited = False
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            If (StopPressed Or _Error) AndAlso prcss3.HasExited = False Then prcss3.Kill()
            'Clean Up
            commandWAV = Nothing : commandMP3 = Nothing : prcss3 = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [AUDIO PROCESS - WAV TO MP3]", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Audio Process - MPA to MP3"

    ''' <summary>
    ''' Reads AUDIO_FILENAME directly instead of a temp file, so it does not depend on any earlier
    ''' audio step. Its output is the same _A.mp3 that MuxAV expects.
    ''' </summary>
    Public Sub ConvertMPA_MP3()
        Try
            'Set up Command Line Process string
            Dim commandMPA As String = Chr(34) & MOVIE(c).AUDIO_FILENAME & Chr(34)
            Dim commandMP3 As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & Chr(34)
            Dim prcss3 As New Process()
            prcss3.StartInfo.FileName = "Files\lame.exe"
            prcss3.StartInfo.WorkingDirectory = Application.StartupPath
            ' The leading --mp2input flag is the only argument difference from ConvertPCM_MP3.
            prcss3.StartInfo.Arguments = "--mp2input --cbr -b 128 --priority 0 --silent " & commandMPA & " " & commandMP3
            prcss3.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            prcss3.StartInfo.UseShellExecute = True
            prcss3.StartInfo.RedirectStandardOutput = False
            prcss3.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            While prcss3.HasExited = False
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            If (StopPressed Or _Error) AndAlso prcss3.HasExited = False Then prcss3.Kill()
            'Clean Up
            commandMPA = Nothing : commandMP3 = Nothing : prcss3 = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [AUDIO PROCESS - MPA TO MP3]", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Audio Process - PCM to MP3"

    ''' <summary>
    ''' Uses the same options as ConvertWAV_MP3 but takes its input from AUDIO_FILENAME rather than
    ''' the temp _A.wav, so neither ConvertAC3_WAV nor NormaliseWAV has to run first.
    ''' </summary>
    Public Sub ConvertPCM_MP3()
        Try
            'Set up Command Line Process string
            Dim commandMPA As String = Chr(34) & MOVIE(c).AUDIO_FILENAME & Chr(34)
            Dim commandMP3 As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & Chr(34)
            Dim prcss3 As New Process()
            prcss3.StartInfo.FileName = "Files\lame.exe"
            prcss3.StartInfo.WorkingDirectory = Application.StartupPath
            prcss3.StartInfo.Arguments = "--cbr -b 128 --priority 0 --silent " & commandMPA & " " & commandMP3
            prcss3.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            prcss3.StartInfo.UseShellExecute = True
            prcss3.StartInfo.RedirectStandardOutput = False
            prcss3.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            While prcss3.HasExited = False
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            If (StopPressed Or _Error) AndAlso prcss3.HasExited = False Then prcss3.Kill()
            'Clean Up
            commandMPA = Nothing : commandMP3 = Nothing : prcss3 = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [AUDIO PROCESS - PCM TO MP3]", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Video Process - AVS to AVI"

    ''' <summary>
    ''' Encodes the INPUT_FILE_AVS script to the temp _V.avi using the codec named by
    ''' MOVIE(c).FOURCC; for XVID the arguments end with "-c XVID -f -w". ConvertVideo runs this Sub
    ''' on a worker thread once per pass, so this polling does not block the form.
    ''' </summary>
    Public Sub ConvertAVS_AVI()
        Try
            'Set up Command Line Process string
            Dim commandAVS As String = Chr(34) & MOVIE(c).INPUT_FILE_AVS & Chr(34)
            Dim commandAVI As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & Chr(34)
            Dim process4 As New Process()
            process4.StartInfo.FileName = "Files\avs2avi.exe"
            process4.StartInfo.WorkingDirectory = Application.StartupPath
            process4.StartInfo.Arguments = commandAVS & " " & commandAVI & " -p 0 -c " & MOVIE(c).FOURCC & " -f -w"
            process4.StartInfo.CreateNoWindow = True
            ' Redirecting standard output requires UseShellExecute False, so this step hides its
            ' console with CreateNoWindow instead of a window style.
            process4.StartInfo.UseShellExecute = False
            process4.StartInfo.RedirectStandardOutput = True
            process4.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            While process4.HasExited = False
                ' ReadLine blocks until the tool writes a line or closes its output. The loop
                ' therefore advances at the tool's output pace as well as on the 50 ms sleep, and
                ' only the most recent line is kept in ReDirectText.
                ReDirectText = process4.StandardOutput.ReadLine() : Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            If (StopPressed Or _Error) AndAlso process4.HasExited = False Then process4.Kill()
            'Clean Up
            commandAVS = Nothing : commandAVI = Nothing : process4 = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [VIDEO PROCESS - AVS TO AVI] ", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Mux Process - A+V"

    ''' <summary>
    ''' Joins the temp audio and _V.avi into OUTPUT_FILE_AVI. AUDIO_DELAY is appended straight after
    ''' the letter o, so a delay of 120 with prefix C:\tmp\m gives --audio o120 "C:\tmp\m_A.mp3".
    ''' </summary>
    Public Sub MuxAV()
        Try
            'Setup Mux Command Variables
            Dim command_AUDIO As String = "--audio o" & MOVIE(c).AUDIO_DELAY & " " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & Chr(34)
            Dim command_VIDEO As String = "--video " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & Chr(34)
            Dim command_OUTPUT As String = "-o " & Chr(34) & MOVIE(c).OUTPUT_FILE_AVI & Chr(34)
            'AUDIO OPTION - AC3 AUDIO
            If MOVIE(c).AUDIO_AC3 = True Then
                command_AUDIO = "--audio o" & MOVIE(c).AUDIO_DELAY & " " & Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3" & Chr(34)
            End If
            'Set up Command Line Process string
            Dim prcssMUX As New Process()
            prcssMUX.StartInfo.FileName = "Files\DivXMux.exe"
            prcssMUX.StartInfo.WorkingDirectory = Application.StartupPath
            ' The arguments go in the order audio, video, output, each already carrying its own
            ' switch and quoted path.
            prcssMUX.StartInfo.Arguments = command_AUDIO & " " & command_VIDEO & " " & command_OUTPUT
            prcssMUX.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            prcssMUX.StartInfo.UseShellExecute = True
            prcssMUX.StartInfo.RedirectStandardOutput = False
            prcssMUX.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            While prcssMUX.HasExited = False
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            If (StopPressed Or _Error) AndAlso prcssMUX.HasExited = False Then prcssMUX.Kill()
            'Clean Up
            command_AUDIO = Nothing : command_VIDEO = Nothing
            command_OUTPUT = Nothing : prcssMUX = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [MUX PROCESS]", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Subs Process - VOB to SUB"

    ''' <summary>
    ''' Calls the Configure entry of the subtitle DLL through rundll32 on subs.TEMP, in a normal
    ''' visible window. INPUT_FOLDER_SUBS is joined directly, so D:\subs\ gives D:\subs\subs.TEMP.
    ''' </summary>
    Public Sub SubsVOB_SUB()
        Try
            'Set up Command Line Process string
            Dim commandLINE As String = MOVIE(c).INPUT_FOLDER_SUBS & "subs.TEMP"
            Dim prcS As New Process()
            prcS.StartInfo.FileName = "rundll32"
            prcS.StartInfo.WorkingDirectory = Application.StartupPath
            prcS.StartInfo.Arguments = "vobsub.dll,Configure " & commandLINE
            prcS.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            prcS.StartInfo.UseShellExecute = True
            prcS.StartInfo.RedirectStandardOutput = False
            prcS.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            ' Waits until rundll32 exits, polling every 25 ms with DoEvents so the form stays
            ' responsive.
            While prcS.HasExited = False
                Threading.Thread.Sleep(25) : Windows.Forms.Application.DoEvents()
            End While
            If (StopPressed Or _Error) AndAlso prcS.HasExited = False Then prcS.Kill()
            'Clean Up
            commandLINE = Nothing : prcS = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [SUB PROCESS - VOB TO SUB]", MessageBoxButtons.OK)
            _Error = True
            Return
        End Try
    End Sub

#End Region

#Region "Index Process - INDEX VOB to D2V"

    ''' <summary>
    ''' Indexes INPUT_FILE_MPG. The output name is the temp prefix plus INPUT_NAME without its
    ''' extension: prefix C:\tmp\ and INPUT_NAME VTS_01_1.VOB give "C:\tmp\VTS_01_1".
    ''' </summary>
    Public Sub indexVOB_D2V()
        Try
            'Set up Command Line Process string
            Dim commandMPG As String = Chr(34) & MOVIE(c).INPUT_FILE_MPG & Chr(34)
            Dim commandD2V As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & _
            Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_NAME) & Chr(34)
            Dim prcsD2V As New Process()
            prcsD2V.StartInfo.FileName = "Files\Index\DGIndex.exe"
            prcsD2V.StartInfo.WorkingDirectory = Application.StartupPath
            prcsD2V.StartInfo.Arguments = "-FO=0 -OM=2 -SD=" & Convert.ToChar(34) & " " & "-AIF=" & commandMPG & " -OF=" & commandD2V & " -HIDE -Exit"
            prcsD2V.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            prcsD2V.StartInfo.UseShellExecute = True
            prcsD2V.StartInfo.RedirectStandardOutput = False
            ' Unlike the audio tools, this one starts in a normal window style. The arguments
            ' still include -HIDE and -Exit.
            prcsD2V.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            While prcsD2V.HasExited = False
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            If (StopPressed Or _Error) AndAlso prcsD2V.HasExited = False Then prcsD2V.Kill()
            'Clean Up
            commandMPG = Nothing : commandD2V = Nothing : prcsD2V = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [INDEX PROCESS - VOB TO D2V] ", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

#Region "Index Process - INDEX TS to D2V"

    ''' <summary>
    ''' Matches indexVOB_D2V except that INDEX_PID_AUDIO and INDEX_PID_VIDEO are placed ahead of the
    ''' shared options, selecting which audio and video streams are indexed.
    ''' </summary>
    Public Sub indexTS_D2V()
        Try
            'Set up Command Line Process string
            Dim commandMPG As String = Chr(34) & MOVIE(c).INPUT_FILE_MPG & Chr(34)
            Dim commandD2V As String = Chr(34) & MOVIE(c).INPUT_FOLDER_TEMP & _
            Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_NAME) & Chr(34)
            Dim prcsD2V As New Process()
            prcsD2V.StartInfo.FileName = "Files\Index\DGIndex.exe"
            prcsD2V.StartInfo.WorkingDirectory = Application.StartupPath
            prcsD2V.StartInfo.Arguments = "-AP=" & MOVIE(c).INDEX_PID_AUDIO & " -VP=" & MOVIE(c).INDEX_PID_VIDEO & " -FO=0 -OM=2 -SD=" & Convert.ToChar(34) & " " & "-AIF=" & commandMPG & " -OF=" & commandD2V & " -HIDE -Exit"
            prcsD2V.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            prcsD2V.StartInfo.UseShellExecute = True
            prcsD2V.StartInfo.RedirectStandardOutput = False
            prcsD2V.Start() : Threading.Thread.Sleep(100) : Windows.Forms.Application.DoEvents()
            While prcsD2V.HasExited = False
                Threading.Thread.Sleep(50) : Windows.Forms.Application.DoEvents()
                If StopPressed Or _Error Then Exit While
            End While
            ' Uses the same stop rule as the other tool steps: the process is killed only if it is
            ' still running after the loop breaks early.
            If (StopPressed Or _Error) AndAlso prcsD2V.HasExited = False Then prcsD2V.Kill()
            'Clean Up
            commandMPG = Nothing : commandD2V = Nothing : prcsD2V = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [INDEX PROCESS - TS TO D2V] ", MessageBoxButtons.OK)
            _Error = True : Return
        End Try
    End Sub

#End Region

End Module
