' Finds, extracts and configures DVD subtitles for the current MOVIE(c) entry and lists them in
' the subtitle combo box. ParseSUBS works out the .IFO file and subsPGC/subsANGLE from the video
' file name, and lists the tracks if TEMP\subs.idx already exists. ExtractSubtitles writes those
' values into a control file, runs vobsub.dll through rundll32 to produce subs.idx in the temp
' folder, and relists the tracks. DoSubtitles later rewrites settings lines in subs.idx. The name
' subs.temp is shared by the extraction control file and by the DoSubtitles rewrite, and each step
' deletes it before writing.
Imports System.IO
Imports System.Threading

Module mod_SUBTITLES

    ''' <summary>
    ''' ParseSUBS uses this field with no null check, so it must be assigned before ParseSUBS runs;
    ''' ExtractSubtitles writes to Form1 instead.
    ''' </summary>
    Public MainForm As Form1

    Sub ParseSUBS()

        Dim SUBS_array() As String
        Dim x As Integer
        Dim index As Integer

        Try

            ' The list starts with two prompt entries and SUBS_PRESENT is cleared; the entries are
            ' replaced only when subs.idx is found below.
            MainForm.comboSUBS.Items.Clear()
            MOVIE(c).SUBS_PRESENT = False
            MainForm.comboSUBS.Items.Add(" Subtitles Not Yet Indexed.....")
            MainForm.comboSUBS.Items.Add(" Select To Index Subtitles Now!")

            'look at the DVD ripper's title_code.IFO for subtitles.
            If Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG).Length > 5 Then

                'copy VTS_xx_0.IFO to match the name of the video file.
                If MOVIE(c).INPUT_FILE_MPG.Substring(0, 4) = "VTS_" And _
                    System.IO.File.Exists(MOVIE(c).INPUT_FOLDER + "VTS_" + MOVIE(c).INPUT_FILE_MPG.Substring(4, 2) + "_0.IFO") = True Then
                    ' For a video named VTS_xx..., the title set's VTS_xx_0.IFO is copied to a
                    ' name built by dropping the last five characters of the video name and
                    ' appending 0.IFO. VTS_01_PGC_02_1.mpg gives VTS_01_PGC_02_0.IFO. For
                    ' VTS_01_1.mpg the built name equals the source, which already exists, so
                    ' nothing is copied.
                    If Not System.IO.File.Exists(MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_MPG.Substring(0, MOVIE(c).INPUT_FILE_MPG.Length - 5) & "0.IFO") Then System.IO.File.Copy(MOVIE(c).INPUT_FOLDER + "VTS_" + MOVIE(c).INPUT_FILE_MPG.Substring(4, 2) + "_0.IFO", MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_MPG.Substring(0, MOVIE(c).INPUT_FILE_MPG.Length - 5) & "0.IFO")
                End If

                ' INPUT_FILE_IFO is set by the same rule whether or not a copy happened; the combo
                ' is enabled and indexing is set up only when that file exists.
                MOVIE(c).INPUT_FILE_IFO = MOVIE(c).INPUT_FILE_MPG.Substring(0, MOVIE(c).INPUT_FILE_MPG.Length - 5) & "0.IFO"
                If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER + MOVIE(c).INPUT_FILE_IFO) Then
                    'IFO found!, setup subtitle indexing
                    MainForm.comboSUBS.Enabled = True
                    MainForm.comboSUBS.SelectedIndex = 0
                    ' PGC and angle default to 1 and are overridden from the underscore-separated
                    ' name. VTS_01_PGC_02_1.mpg splits into five parts, so subsPGC takes '02' and
                    ' the angle stays 1. A sixth part such as '2.mpg' sets the angle from its
                    ' first character.
                    subsPGC = 1
                    subsANGLE = 1

                    'get PGC and angle
                    Dim arr() As String = MOVIE(c).INPUT_FILE_MPG.Split("_")
                    If arr(2) = "PGC" Then
                        subsPGC = arr(3)
                    End If
                    If arr.GetUpperBound(0) > 4 Then
                        subsANGLE = arr(5).Substring(0, 1)
                    End If

                End If

            End If

            '---------------------------------------------------------------------------------
            ' IF TEMP FOLDER CONTAINS SUBTITLE INDEX FILE
            ' THEN LIST ITS SUBTITLES
            '---------------------------------------------------------------------------------

            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx") Then

                Dim MyFile2 As System.IO.StreamReader
                dim Mystring as string 

                ' The text is split on line feeds only, so each line keeps its trailing carriage
                ' return; the Substring lengths below use IndexOf of that character to stop before
                ' it.
                MyFile2 = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx")
                Mystring = MyFile2.ReadToEnd
                SUBS_array = Mystring.Split(Convert.ToChar(10))
                MyFile2.Close()
                MyFile2 = Nothing

                MainForm.comboSUBS.Items.Clear()
                MainForm.comboSUBS.Items.Add(" No Subtitles Selected....")
                MainForm.comboSUBS.SelectedIndex = 0

                ' Lines starting with 'i' become entries. The number runs from character 15 up to
                ' the carriage return, characters 4-5 give the uppercased code, and the previous
                ' line from character 2 gives the label. A number text of '3' shows as 03 through
                ' the '0#' format.
                For x = 0 To SUBS_array.GetUpperBound(0) - 1
                    If SUBS_array(x).Length > 2 AndAlso SUBS_array(x).StartsWith("i") Then
                        index = SUBS_array(x).Substring(15, SUBS_array(x).IndexOf(Convert.ToChar(13)) - 15)
                        MainForm.comboSUBS.Items.Add(" Index: " & index.ToString("0#") & " " & SUBS_array(x).Substring(4, 2).ToUpper & "    " & SUBS_array(x - 1).Substring(2, SUBS_array(x - 1).IndexOf(Convert.ToChar(13)) - 2))
                    End If
                Next

                MainForm.comboSUBS.SelectedIndex = 0

                Mystring = Nothing
                SUBS_array = Nothing

            End If

            ' Both flags are reset on every parse, so a forced-subtitle choice must be set after
            ' ParseSUBS and before DoSubtitles reads SUBS_FORCED.
            MOVIE(c).SUBS_FORCED = False
            MOVIE(c).SUBS_EXTERNAL = False

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

    Sub DoSubtitles()

        Dim temp_array() As String
        Dim temp_string As String
        Dim lineN As Integer

        Try

            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx") = False Then
                Exit Sub
            End If

            '--------------------------------------------------------------
            '	RE-WRITE TEXT FILE IN ORDER TO MATCH RESIZED VIDEO DATA
            '--------------------------------------------------------------

            Dim MyFile2 As System.IO.StreamReader
            Dim SW As System.IO.StreamWriter
            dim Mystring as string 

            MyFile2 = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx")
            Mystring = MyFile2.ReadToEnd
            temp_array = Mystring.Split(Convert.ToChar(10))
            MyFile2.Close()
            MyFile2 = Nothing

            '  REMOVE CHR13's
            For lineN = 0 To temp_array.GetUpperBound(0) - 1
                ' Unlike ParseSUBS, carriage returns are removed here so the StartsWith tests and
                ' the rewritten lines carry no stray CR; WriteLine adds line endings back.
                temp_array(lineN) = temp_array(lineN).Replace(Convert.ToChar(13), String.Empty)
            Next

            '  ON/OFF FORCED SUBTITLES
            temp_string = "OFF"
            If MOVIE(c).SUBS_FORCED = True Then
                temp_string = "ON"
            End If

            '  RE-WRITE SUBTITLE SETTINGS IN INDEX
            For lineN = 0 To temp_array.GetUpperBound(0) - 1

                ' Only lines starting with org, for and lan are replaced: org becomes '0, 16',
                ' forced subs gets ON or OFF from SUBS_FORCED, and langidx gets SUBS_INDEX. The
                ' loop ends at the first lan line, so org or for lines after it are left as they
                ' are.
                If temp_array(lineN).Length > 2 And temp_array(lineN).StartsWith("org") Then
                    temp_array(lineN) = "org: 0, 16"
                End If

                If temp_array(lineN).Length > 2 And temp_array(lineN).StartsWith("for") Then
                    temp_array(lineN) = "forced subs: " & temp_string
                End If

                If temp_array(lineN).Length > 2 And temp_array(lineN).StartsWith("lan") Then
                    temp_array(lineN) = "langidx: " & MOVIE(c).SUBS_INDEX
                    Exit For
                End If

            Next

            '  RE-WRITE TEXT FILE
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp") = True Then
                File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp")
            End If

            ' The text is written to subs.temp and then swapped in for subs.idx, because File.Move
            ' does not overwrite an existing target. As in the reading loops, the element after
            ' the last line feed is not written.
            SW = File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp")
            For lineN = 0 To temp_array.GetUpperBound(0) - 1
                SW.WriteLine(temp_array(lineN))
            Next

            SW.Flush()
            SW.Close()
            SW = Nothing

            'rename files
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx") = True Then
                File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx")
            End If
            File.Move(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp", MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx")

            Mystring = Nothing
            temp_array = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

    Sub ExtractSubtitles()

        Dim SUBS_array() As String
        Dim x As Integer
        Dim index As Integer

        Try

            '*****************************************************************
            '  EXTRACT SUBTITLES
            '---------------------------------------------------------------
            'SOURCE>IFO>TEMP\subs
            'PGC
            'ANGLE (1, 2, 3)
            'ALL
            'CLOSE

            'if the file is already there, remove it
            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx") = True Then
                ' Old subs.idx and subs.sub are removed first, so the listing below reads only
                ' what this run produces.
                System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx")
            End If
            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.sub") = True Then
                System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "subs.sub")
            End If

            '------------------------------------------------------------------
            ' CREATE TEMP BATCH FILE
            ' ON EXIT DELETE BATCH FILE
            '------------------------------------------------------------------
            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp") = True Then
                System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp")
            End If

            '  Return If Stop Button Pressed
            If StopPressed = True Or _Error = True Then Exit Sub

            Dim SW As System.IO.StreamWriter
            ' The control file holds six lines in order: the IFO path, the output base path
            ' TEMP\subs, subsPGC, subsANGLE, ALL and CLOSE. Its path is the argument passed to
            ' vobsub.dll below.
            SW = File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp")
            SW.WriteLine(MOVIE(c).INPUT_FOLDER + MOVIE(c).INPUT_FILE_IFO)
            SW.WriteLine(MOVIE(c).INPUT_FOLDER_TEMP + "subs")
            SW.WriteLine(subsPGC)
            SW.WriteLine(subsANGLE)
            SW.WriteLine("ALL")
            SW.WriteLine("CLOSE")
            SW.Flush()
            SW.Close()
            SW = Nothing

            ' IS STOP PRESSED OR ERROR?
            If StopPressed = True Or _Error = True Then Exit Sub

            '---------------------------------------
            ' EXTRACT SUBS
            '---------------------------------------
            Dim Input_file As String
            Input_file = MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp"

            Dim prc As System.Diagnostics.Process
            prc = New System.Diagnostics.Process
            ' rundll32 calls the Configure entry of vobsub.dll with the startup folder as working
            ' directory and the control file path as the argument, in a hidden window.
            prc.StartInfo.FileName = "rundll32"
            prc.StartInfo.WorkingDirectory = Application.StartupPath
            prc.StartInfo.Arguments = "vobsub.dll,Configure " + Input_File
            prc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            prc.StartInfo.UseShellExecute = True
            prc.StartInfo.RedirectStandardOutput = False
            prc.Start()
            Thread.Sleep(100)
            Application.DoEvents()
            ' Polls every 25 ms; a stop or error ends the wait, and the check below kills the
            ' process if it is still running.
            While prc.HasExited = False
                Thread.Sleep(25)
                Application.DoEvents()
                If StopPressed = True Or _Error = True Then Exit While
            End While
            If StopPressed = True Or _Error = True Then
                If prc.HasExited = False Then
                    prc.Kill()
                End If
            End If

            '-------------------------------------------------------------------------------
            ' AFTER EXTRACTION HAS FINISHED READ CONTENTS OF TEXT FILE
            ' CONTAINING SUBTITLES INDEX INFO AND DISPLAY IN THE SUBTITLES LIST
            '--------------------------------------------------------------------------------
            Dim MyFile2 As System.IO.StreamReader
            dim MyString as string

            MyFile2 = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx")
            MyString = MyFile2.ReadToEnd
            SUBS_array = MyString.Split(Convert.ToChar(10))
            MyFile2.Close()
            MyFile2 = Nothing

            ' IS STOP PRESSED OR ERROR?
            If StopPressed = True Or _Error = True Then
                ' A stopped run returns before the list is changed and before subs.temp is
                ' deleted, so the control file is left for the next extraction or DoSubtitles to
                ' remove.
                Exit Sub
            End If

            '  SUBTITLES INDEX
            Form1.comboSUBS.Items.Clear()
            Form1.comboSUBS.Items.Add(" No Subtitles Selected....")
            Form1.comboSUBS.SelectedIndex = 0

            ' Builds entries from the same fields as ParseSUBS, in the form ' [03] XX - label',
            ' into Form1's combo box after a placeholder entry at index 0.
            For x = 0 To SUBS_array.GetUpperBound(0) - 1
                If SUBS_array(x).Length > 2 AndAlso SUBS_array(x).StartsWith("i") Then
                    index = SUBS_array(x).Substring(15, SUBS_array(x).IndexOf(Convert.ToChar(13)) - 15)
                    Form1.comboSUBS.Items.Add(" [" & index.ToString("0#") & "] " & SUBS_array(x).Substring(4, 2).ToUpper & " - " & SUBS_array(x - 1).Substring(2, SUBS_array(x - 1).IndexOf(Convert.ToChar(13)) - 2))
                End If
            Next

            '------------------------------------------------------------------
            ' OK THIS IS ONLY A TEMP BATCH FILE..IN ORDER TO PASS EXTRACTION INFO
            ' ON EXIT DELETE BATCH FILE
            '------------------------------------------------------------------
            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp") = True Then
                System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + "subs.temp")
            End If

            MyString = Nothing
            SUBS_array = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

End Module
