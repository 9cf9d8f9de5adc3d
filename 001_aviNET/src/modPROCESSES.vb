' Runs the external encoders for the current entry MOVIE(c), one per call, and each writes into
' that entry's temp folder under a fixed suffix. AC3 audio is decoded to _A.wav, which can then be
' normalised and encoded to _A.mp3, while MPEG or PCM audio goes straight to _A.mp3. The AVS
' script becomes _V.avi, and the mux step joins the audio and _V.avi into the output AVI, so each
' step depends on files an earlier one wrote. Every call blocks until its tool exits, polling
' every 50 ms while pumping window messages, and kills the tool once StopPressed or _Error is set.
' Exceptions go to GlobalErrorHandler instead of propagating.
Imports System.Threading

Module modPROCESSES

    ''' <summary>
    ''' Decodes the audio file named by AUDIO_FILENAME with azid into _A.wav, which NormaliseWAV and
    ''' ConvertWAV_MP3 read afterwards.
    ''' </summary>
    Public Sub ConvertAC3_WAV()
        Dim movieFILE As String
        Dim audioFILE As String
        Dim AZID As Process

        Try

            ' The doubled quote characters wrap each path in literal quotes so folders with spaces
            ' reach the tool as one argument. The temp folder value is used as a plain prefix, so
            ' the WAV path is exactly that value followed by "_A.wav".
            movieFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & """"
            audioFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & """"

            AZID = New Process()
            With AZID
                .StartInfo.FileName = "Files\azid.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.Arguments = "-n true -s dplii -c normal -q -Q " & movieFILE & " " & audioFILE
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                ' With UseShellExecute True no output can be redirected, so the tool's progress is
                ' not read and only its exit is watched.
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
                ' DoEvents pumps pending window messages so the flags tested below can change
                ' while this call blocks.
                Thread.Sleep(100) : Application.DoEvents()
                Do While .HasExited = False
                    Thread.Sleep(50) : Application.DoEvents()
                    ' Leaving the loop only stops the waiting; the tool keeps running until the
                    ' Kill below.
                    If StopPressed = True Or _Error = True Then Exit Do
                Loop
                ' HasExited is tested again because the tool may finish between the flag test and
                ' here, and Kill on an exited process throws.
                If (StopPressed = True Or _Error = True) AndAlso .HasExited = False Then
                    .Kill()
                End If
            End With

            movieFILE = Nothing
            audioFILE = Nothing
            ' Reached only when nothing above threw.
            AZID.Dispose()
            AZID = Nothing

        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs Normalize.exe with the _A.wav path as its only file argument and no output path. It
    ''' must run after ConvertAC3_WAV has created that file.
    ''' </summary>
    Public Sub NormaliseWAV()
        Dim audioFILE As String
        Dim OnGain As Process

        Try

            audioFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & """"

            OnGain = New Process()
            With OnGain
                .StartInfo.FileName = "Files\Normalize.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.Arguments = "-q " & audioFILE
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
                Thread.Sleep(100) : Application.DoEvents()
                Do While .HasExited = False
                    Thread.Sleep(50) : Application.DoEvents()
                    If StopPressed = True Or _Error = True Then Exit Do
                Loop
                If (StopPressed = True Or _Error = True) AndAlso .HasExited = False Then
                    .Kill()
                End If
            End With

            audioFILE = Nothing
            OnGain.Dispose()
            OnGain = Nothing

        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Encodes _A.wav to _A.mp3 with lame at a constant 128 kbit/s. The -f flag selects lame's fast
    ''' mode and --priority 0 asks for the lowest process priority.
    ''' </summary>
    Public Sub ConvertWAV_MP3()
        Dim audioFILE As String
        Dim outputFILE As String
        Dim lameProcess As Process

        Try

            audioFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.wav" & """"
            outputFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & """"

            lameProcess = New Process()
            With lameProcess
                .StartInfo.FileName = "Files\lame.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.Arguments = "--cbr -b 128 -f --priority 0 --silent " & audioFILE & " " & outputFILE
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
                Thread.Sleep(100) : Application.DoEvents()
                Do While .HasExited = False
                    Thread.Sleep(50) : Application.DoEvents()
                    If StopPressed = True Or _Error = True Then Exit Do
                Loop
                If (StopPressed = True Or _Error = True) AndAlso .HasExited = False Then
                    .Kill()
                End If
            End With

            audioFILE = Nothing
            outputFILE = Nothing
            lameProcess.Dispose()
            lameProcess = Nothing

        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like ConvertWAV_MP3 but reads the original AUDIO_FILENAME directly. --mp2input tells
    ''' lame the input is MPEG audio layer II, so no WAV step is needed.
    ''' </summary>
    Public Sub ConvertMPA_MP3()
        Dim audioFILE As String
        Dim outputFILE As String
        Dim lameProcess As Process

        Try

            audioFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & """"
            outputFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & """"

            lameProcess = New Process()
            With lameProcess
                .StartInfo.FileName = "Files\lame.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.Arguments = "--mp2input --cbr -b 128 -f --priority 0 --silent " & audioFILE & " " & outputFILE
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
                Thread.Sleep(100) : Application.DoEvents()
                Do While .HasExited = False
                    Thread.Sleep(50) : Application.DoEvents()
                    If StopPressed = True Or _Error = True Then Exit Do
                Loop
                If (StopPressed = True Or _Error = True) AndAlso .HasExited = False Then
                    .Kill()
                End If
            End With

            audioFILE = Nothing
            outputFILE = Nothing
            lameProcess.Dispose()
            lameProcess = Nothing

        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same encoding as ConvertWAV_MP3 but reads from AUDIO_FILENAME without --mp2input,
    ''' so lame treats the source as it would a WAV file.
    ''' </summary>
    Public Sub ConvertPCM_MP3()
        Dim audioFILE As String
        Dim outputFILE As String
        Dim lameProcess As Process

        Try

            audioFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & """"
            outputFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & """"

            lameProcess = New Process()
            With lameProcess
                .StartInfo.FileName = "Files\lame.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.Arguments = "--cbr -b 128 -f --priority 0 --silent " & audioFILE & " " & outputFILE
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
                Thread.Sleep(100) : Application.DoEvents()
                Do While .HasExited = False
                    Thread.Sleep(50) : Application.DoEvents()
                    If StopPressed = True Or _Error = True Then Exit Do
                Loop
                If (StopPressed = True Or _Error = True) AndAlso .HasExited = False Then
                    .Kill()
                End If
            End With

            audioFILE = Nothing
            outputFILE = Nothing
            lameProcess.Dispose()
            lameProcess = Nothing

        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the AVS script INPUT_FILE_AVS to _V.avi with avs2avi, using the codec named by
    ''' FOURCC, and records how long the encode took.
    ''' </summary>
    Public Sub ConvertVideoTHREAD()
        Dim movieFILE As String
        Dim outputFILE As String
        Dim proceWIN As Process

        Try

            movieFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS & """"
            outputFILE = """" & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & """"

            proceWIN = New Process()
            With proceWIN
                .StartInfo.FileName = "Files\avs2avi.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.Arguments = movieFILE & " " & outputFILE & " -p 0 -c " & MOVIE(c).FOURCC & " -f -w"
                .StartInfo.CreateNoWindow = True
                ' Redirecting standard output requires UseShellExecute False, which is why this
                ' call hides the console with CreateNoWindow instead of a window style.
                .StartInfo.UseShellExecute = False
                .StartInfo.RedirectStandardOutput = True
                .Start()
                ' Blocks for up to one second and returns earlier if the encoder has already
                ' exited.
                .WaitForExit(1000)
                Thread.Sleep(100)
                Application.DoEvents()
                ' The start time is taken after the one-second wait, so that second is not counted
                ' in _dTime.
                _sTimeV = Date.Now
                Do While .HasExited = False
                    ' ReadLine blocks until the encoder prints a line or closes its output, so the
                    ' loop runs at the pace of that output rather than strictly every 50 ms. Each
                    ' new line overwrites ReDirectText, which holds only the latest one.
                    ReDirectText = .StandardOutput.ReadLine()
                    Application.DoEvents()
                    Thread.Sleep(50) : Application.DoEvents()
                    If StopPressed = True Or _Error = True Then Exit Do
                Loop
                _eTimeV = Date.Now
                ' _dTime is the wall-clock span of the read loop; a loop starting at 10:00:00 and
                ' ending at 10:12:30 gives 12 min 30 s. When a stop ends the loop early, it covers
                ' only the time up to the stop.
                _dTime = _eTimeV.Subtract(_sTimeV)
                If (StopPressed = True Or _Error = True) AndAlso .HasExited = False Then
                    .Kill()
                End If
            End With

            movieFILE = Nothing
            outputFILE = Nothing
            proceWIN.Dispose()
            proceWIN = Nothing

        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the DivXMux command line from the temp audio, _V.avi and the output path
    ''' OUTPUT_FOLDER plus OUTPUT_FILE_AVI, then runs it and waits like the other tools.
    ''' </summary>
    Public Sub MuxTHREAD()
        Dim audioTXT As String
        Dim videoTXT As String
        Dim outputTXT As String
        Dim divx_mux As Process

        Try

            ' AUDIO_DELAY is appended straight after "o" with no space, so a delay value of 120
            ' gives --audio o120 followed by the quoted _A.mp3 path.
            audioTXT = "--audio o" & MOVIE(c).AUDIO_DELAY & " """ & MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3" & """"
            videoTXT = "--video """ & MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi" & """"
            outputTXT = "-o """ & MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI & """"
            ' When AUDIO_AC3 is set, _A.ac3 replaces the MP3 argument, so no MP3 needs to have
            ' been made for that entry.
            If MOVIE(c).AUDIO_AC3 = True Then
                audioTXT = "--audio o" & MOVIE(c).AUDIO_DELAY & " """ & MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3" & """"
            End If

            divx_mux = New Process()
            With divx_mux
                .StartInfo.FileName = "Files\DivXMux.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.Arguments = audioTXT & " " & videoTXT & " " & outputTXT
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
                Thread.Sleep(100) : Application.DoEvents()
                Do While .HasExited = False
                    Thread.Sleep(50) : Application.DoEvents()
                    If StopPressed = True Or _Error = True Then Exit Do
                Loop
                If (StopPressed = True Or _Error = True) AndAlso .HasExited = False Then
                    .Kill()
                End If
            End With

            audioTXT = Nothing
            videoTXT = Nothing
            outputTXT = Nothing
            divx_mux.Dispose()
            divx_mux = Nothing

        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

End Module
