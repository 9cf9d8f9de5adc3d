' Extracts DVD subtitles for MOVIE(c) and then adjusts the result. ExtractSubtitles writes a
' control file, subs.temp, that names the IFO, the output base "subs" in the temp folder, subsPGC
' and subsANGLE. It hands that file to vobsub.dll through rundll32, then parses the resulting
' subs.idx into Form1.comboSUBS. DoSubtitles later rewrites subs.idx from the chosen settings, so
' it must run after extraction; otherwise it returns without doing anything. Both methods reuse
' subs.temp, first as the control file and then as the rewrite buffer.
Imports System.IO
Imports System.Threading

Module modSUBTITLES

    Public MainForm As Form1

    ''' <summary>
    ''' Rewrites settings lines of subs.idx: org becomes "org: 0, 16", the forced line follows
    ''' SUBS_FORCED, and langidx becomes SUBS_INDEX.
    ''' </summary>
    Public Sub DoSubtitles()
        Dim lines As String()
        Dim working As String
        Dim workstring As String
        Try
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx") = False Then
                Exit Sub
            End If

            Dim sr As StreamReader = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")
            working = sr.ReadToEnd
            ' Splitting on line feed alone leaves the carriage return of each CRLF line on its
            ' element, and the next loop strips it.
            lines = working.Split(Convert.ToChar(10))
            sr.Close()
            sr = Nothing

            Dim z As Integer
            For z = 0 To lines.GetUpperBound(0) - 1
                lines(z) = lines(z).Replace(Convert.ToChar(13), String.Empty)
            Next z

            workstring = "OFF"
            ' When SUBS_FORCED is True the forced line becomes "forced subs: ON"; otherwise it
            ' becomes "forced subs: OFF".
            If MOVIE(c).SUBS_FORCED = True Then workstring = "ON"

            Dim i As Integer
            For i = 0 To lines.GetUpperBound(0) - 1
                If lines(i).Length > 2 And lines(i).StartsWith("org") = True Then
                    lines(i) = "org: 0, 16"
                End If
                If lines(i).Length > 2 And lines(i).StartsWith("for") = True Then
                    lines(i) = "forced subs: " & workstring
                End If
                If lines(i).Length > 2 And lines(i).StartsWith("lan") = True Then
                    lines(i) = "langidx: " & MOVIE(c).SUBS_INDEX
                    ' The scan ends at the first langidx line, so any org or forced lines after it
                    ' are left as they were.
                    Exit For
                End If
            Next i

            ' The new content goes to subs.temp first, so subs.idx is replaced only once the whole
            ' file is written. File.Move throws when its target exists, hence the delete just
            ' before it.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")
            Dim sw As StreamWriter = File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")

            Dim i2 As Integer
            ' When the file ends in a line feed the last split element is empty, so writing up to
            ' the one before it keeps every text line. Each WriteLine adds the line ending back.
            For i2 = 0 To lines.GetUpperBound(0) - 1
                sw.WriteLine(lines(i2))
            Next i2
            sw.Flush()
            sw.Close()
            sw = Nothing

            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")
            File.Move(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp", MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")

            working = Nothing
            lines = Nothing
        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the extraction for the entry and fills comboSUBS with one item per stream line of
    ''' subs.idx, after a placeholder at index 0.
    ''' </summary>
    Public Sub ExtractSubtitles()
        Dim lines As String()
        Dim working As String
        Dim DVDREADER As Process
        Dim cmdLINE As String
        Dim sw As StreamWriter
        Dim sr As StreamReader
        Try
            ' Old idx, sub and temp files are removed first so results from an earlier run are
            ' never parsed as this run's.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.sub") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.sub")
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")

            If StopPressed Or _Error Then
                Exit Sub
            End If

            sw = File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")

            ' The control file lines are, in order: the source IFO path, the output base path,
            ' subsPGC, subsANGLE, then ALL and CLOSE.
            sw.WriteLine(MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_IFO)
            sw.WriteLine(MOVIE(c).INPUT_FOLDER_TEMP & "subs")
            sw.WriteLine(subsPGC)
            sw.WriteLine(subsANGLE)
            sw.WriteLine("ALL")
            sw.WriteLine("CLOSE")
            sw.Flush()
            sw.Close()
            sw = Nothing

            If StopPressed Or _Error Then
                Exit Sub
            End If

            cmdLINE = MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp"

            DVDREADER = New Process()
            With DVDREADER
                .StartInfo.FileName = "rundll32"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.Arguments = "vobsub.dll,Configure " & cmdLINE
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.UseShellExecute = True
                .StartInfo.RedirectStandardOutput = False
                .Start()
                Thread.Sleep(100)
                Application.DoEvents()
                Do While .HasExited = False
                    Thread.Sleep(25)
                    Application.DoEvents()
                    If StopPressed Or _Error Then Exit Do
                Loop
                If StopPressed Or _Error Then
                    If .HasExited = False Then
                        .Kill()
                    End If
                End If
            End With

            sr = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")
            working = sr.ReadToEnd
            ' Unlike DoSubtitles, this method keeps the carriage returns, because the parsing
            ' below uses them to find each line's end. A line without one makes IndexOf return -1,
            ' Substring then throws, and the error lands in GlobalErrorHandler.
            lines = working.Split(Convert.ToChar(10))
            sr.Close()
            sr = Nothing

            If StopPressed Or _Error Then
                Exit Sub
            End If

            Form1.comboSUBS.Items.Clear()
            Form1.comboSUBS.Items.Add(" No Subtitles Selected....")
            ' Index 0 is the placeholder, so subtitle items start at index 1.
            Form1.comboSUBS.SelectedIndex = 0

            Dim bo As Integer

            Dim i As Integer
            For i = 0 To lines.GetUpperBound(0) - 1
                If lines(i).Length > 2 AndAlso lines(i).StartsWith("i") = True Then
                    ' For a line such as "id: en, index: 3" ending in CR, the text from position
                    ' 15 up to the CR is "3", which "0#" pads to "03". Characters 4 and 5 give
                    ' "EN", and a preceding line "# English" yields "English" from position 2, so
                    ' the item reads " [03] EN - English".
                    bo = CInt(lines(i).Substring(15, lines(i).IndexOf(Convert.ToChar(13)) - 15))
                    Form1.comboSUBS.Items.Add(" [" & bo.ToString("0#") & "] " & lines(i).Substring(4, 2).ToUpper() & " - " & lines(i - 1).Substring(2, lines(i - 1).IndexOf(Convert.ToChar(13)) - 2))
                End If
            Next i

            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp") = True Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")

            working = Nothing
            lines = Nothing

        Catch ex As System.Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

End Module
