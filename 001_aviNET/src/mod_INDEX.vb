' Builds and reads a DGIndex project file for the current MOVIE(c) entry. InputIndex runs
' InputIndex_THREAD on a worker thread and waits for it while pumping UI messages. The worker
' launches Files\DGIndex.exe unless the .d2v file already exists in the temp folder. IndexINFO
' parses that file's header lines into MOVIE(c) fields. IndexFILM reads the file's last line and
' may rewrite the header, and it relies on INDEX_MPEGTYPE and INDEX_MOVIE_TYPE, which only
' IndexINFO sets, so IndexINFO must run first.
Imports System.IO
Imports System.Threading

Module mod_INDEX

    Private INDEX_THREAD As Thread = Nothing

    Sub InputIndex()

        ' The thread is kept in the module field so the loop below can watch its state; the field
        ' is cleared once the thread has stopped.
        INDEX_THREAD = New Thread(AddressOf InputIndex_THREAD)
        INDEX_THREAD.Start()
        'wait for thread to finish(aka exited)
        While (Not INDEX_THREAD.ThreadState = ThreadState.Stopped)
            Thread.Sleep(25)
            Application.DoEvents()
        End While
        INDEX_THREAD = Nothing
        'thread finished

        If StopPressed = True Or _Error = True Then Exit Sub

    End Sub

    Sub InputIndex_THREAD()

        Try

            ' An existing index is reused, so DGIndex runs only once per input; deleting the .d2v
            ' file forces a new index.
            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V) = True Then
                Exit Sub
            End If

            '  Check TEMP Folder Exist!
            If System.IO.Directory.Exists(MOVIE(c).INPUT_FOLDER_TEMP) = False Then
                System.IO.Directory.CreateDirectory(MOVIE(c).INPUT_FOLDER_TEMP)
            End If

            '  D2V INDEX
            Dim Input_File As String = """" + MOVIE(c).INPUT_FOLDER + MOVIE(c).INPUT_FILE_MPG + """"
            Dim Output_File As String = """" + MOVIE(c).INPUT_FOLDER_TEMP + System.IO.Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) + """"

            Dim prc As New System.Diagnostics.Process
            prc.StartInfo.FileName = "Files\DGIndex.exe"
            prc.StartInfo.WorkingDirectory = Application.StartupPath
            prc.StartInfo.Arguments = "-FO=0 -OM=2 -SD=" + Convert.ToChar(34) + " -AIF=" + Input_File + " -OF=" + Output_File + " -HIDE -Exit"
            prc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            prc.StartInfo.UseShellExecute = True
            prc.StartInfo.RedirectStandardOutput = False
            prc.Start()
            Thread.Sleep(100)
            Application.DoEvents()
            ' Waits in 100 ms steps; setting StopPressed or _Error ends the wait early, and the
            ' check below then kills DGIndex if it is still running.
            While prc.HasExited = False
                Thread.Sleep(100)
                Application.DoEvents()
                If StopPressed = True Or _Error = True Then Exit While
            End While
            Thread.Sleep(100)
            Application.DoEvents()
            If StopPressed = True Or _Error = True Then
                If prc.HasExited = False Then
                    prc.Kill()
                End If
            End If

            Input_File = Nothing
            Output_File = Nothing
            prc.Dispose()
            prc = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

    Sub IndexINFO()

        Dim DATA_ARRAY() As String
        Dim temp_array() As String

        Try

            Dim MyFile2 As System.IO.StreamReader
            dim MyString as string 

            ' Carriage returns are stripped and the text is split on line feeds, so CRLF and LF
            ' files parse alike.
            MyFile2 = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V)
            MyString = MyFile2.ReadToEnd
            MyString = MyString.Replace(Convert.ToChar(13), String.Empty)
            DATA_ARRAY = MyString.Split(Convert.ToChar(10))
            MyFile2.Close()
            MyFile2 = Nothing
            MyString = Nothing

            '  STREAM VERSION
            MOVIE(c).INDEX_VERSION = DATA_ARRAY(0)

            '  FILE COUNT
            MOVIE(c).INDEX_FILECOUNT = Integer.Parse(DATA_ARRAY(1))

            '  STREAM TYPE
            temp_array = DATA_ARRAY(4 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            MOVIE(c).INDEX_STREAMTYPE = Integer.Parse(temp_array(1))
            ' A stream type of 2 is refused: the error dialog is reused with only its Cancel
            ' button, relabelled OK, and _Error is set so later steps that check it stop.
            If MOVIE(c).INDEX_STREAMTYPE = 2 Then
                dialog_ERROR.OK_Button.Visible = False
                dialog_ERROR.OK_Button.Text = String.Empty
                dialog_ERROR.Cancel_Button.Visible = True
                dialog_ERROR.Cancel_Button.Text = "OK"
                dialog_ERROR.Label1.Text = "You Can NOT Directly Load In a Transport Stream!..."
                dialog_ERROR.Label2.Text = "Use 'HDTV to MPEG2' And Save As Type: MPEG 2."
                dialog_ERROR.Text = " Information"
                dialog_ERROR.ShowDialog()
                DATA_ARRAY = Nothing
                temp_array = Nothing
                _Error = True
                Exit Sub
            End If

            '  MPEG TYPE
            temp_array = DATA_ARRAY(5 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            MOVIE(c).INDEX_MPEGTYPE = Integer.Parse(temp_array(1))

            '  ASPECT RATIO
            temp_array = DATA_ARRAY(10 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            MOVIE(c).INDEX_ASPECTRATIO = temp_array(1)

            '  PICTURE SIZE
            temp_array = DATA_ARRAY(11 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            ' The value is split again on 'x', so 720x480 gives width 720 and height 480.
            temp_array = temp_array(1).Split("x")
            MOVIE(c).INDEX_PICTURESIZE_X = Integer.Parse(temp_array(0))
            MOVIE(c).INDEX_PICTURESIZE_Y = Integer.Parse(temp_array(1))

            '  FRAME RATE
            temp_array = DATA_ARRAY(13 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            ' Only the first two characters are compared: 'Frame_Rate=29970 (30000/1001)' yields
            ' '29' and so NTSC, while 23976 yields '23' and FILM. A prefix with no case leaves
            ' INDEX_MOVIE_TYPE and INDEX_HDTV_DOUBLEFRAME as they were.
            MOVIE(c).INDEX_FRAMERATE = temp_array(1).Substring(0, 2)
            Select Case MOVIE(c).INDEX_FRAMERATE
                Case "23"
                    '   TYPE = "FILM"
                    MOVIE(c).INDEX_MOVIE_TYPE = "FILM"
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = False
                Case "24"
                    '   TYPE = "FILM"
                    MOVIE(c).INDEX_MOVIE_TYPE = "FILM"
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = False
                Case "25"
                    '  TYPE =  "PAL"
                    MOVIE(c).INDEX_MOVIE_TYPE = "PAL"
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = False
                Case "29"
                    '  TYPE = "NTSC"
                    MOVIE(c).INDEX_MOVIE_TYPE = "NTSC"
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = False
                Case "30"
                    '  TYPE = "NTSC"
                    MOVIE(c).INDEX_MOVIE_TYPE = "NTSC"
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = False
                ' The 50, 59 and 60 prefixes are the only cases that set INDEX_HDTV_DOUBLEFRAME to
                ' True.
                Case "50"
                    '  TYPE = "PAL"
                    MOVIE(c).INDEX_MOVIE_TYPE = "PAL"
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = True
                Case "59"
                    '  TYPE = "NTSC"
                    MOVIE(c).INDEX_MOVIE_TYPE = "NTSC"
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = True
                Case "60"
                    '  TYPE = "NTSC"
                    MOVIE(c).INDEX_MOVIE_TYPE = "NTSC"
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = True
            End Select

            '  TFF FIELD DOMINANCY
            MOVIE(c).INDEX_TFF = False
            ' The seventh space-separated token of this line is parsed as a hex byte, and bit
            ' value 2 decides INDEX_TFF: 'f2' is 242, and 242 And 2 is 2, so TFF is True; 'f0'
            ' leaves it False.
            temp_array = DATA_ARRAY(16 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split(" ")
            If (Convert.ToByte(temp_array(6), 16) And 2) <> 0 Then
                MOVIE(c).INDEX_TFF = True
            End If

            DATA_ARRAY = Nothing
            temp_array = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

    Sub IndexFILM()

        Dim DATA_ARRAY() As String
        Dim temp_array() As String
        Dim lineN As Integer

        Try

            Dim MyFile2 As System.IO.StreamReader
            Dim SW As System.IO.StreamWriter
            dim Mystring as string 

            ' When the file ends with a line feed, the last array element is the empty text after
            ' it, which is why the ending line is read at UpperBound - 1.
            MyFile2 = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V)
            Mystring = MyFile2.ReadToEnd
            Mystring = Mystring.Replace(Convert.ToChar(13), String.Empty)
            DATA_ARRAY = mystring.Split(Convert.ToChar(10))
            MyFile2.Close()
            MyFile2 = Nothing
            mystring = Nothing

            '  FILE COUNT
            MOVIE(c).INDEX_FILECOUNT = Integer.Parse(DATA_ARRAY(1))

            '  RETREIVE ENDING FILE DATA
            temp_array = DATA_ARRAY(DATA_ARRAY.GetUpperBound(0) - 1).Split(" ")
            ' Token 3 of the last line is stored as the end type, and token 2 is cut at its first
            ' '.', so '1234.56' becomes '1234' seconds.
            MOVIE(c).INDEX_ENDTYPE = temp_array(3)
            MOVIE(c).INDEX_ENDVALUE = temp_array(2).Substring(0, temp_array(2).IndexOf(".")) ' in seconds

            '  IF MPEG 1 ENDS HERE
            If MOVIE(c).INDEX_MPEGTYPE = 1 Then
                DATA_ARRAY = Nothing
                temp_array = Nothing
                Exit Sub
            End If

            '  IF RIP ALREADY FILM DON'T BOTHER CONVERTING
            If MOVIE(c).INDEX_MOVIE_TYPE = "FILM" Then
                DATA_ARRAY = Nothing
                temp_array = Nothing
                Exit Sub
            End If

            '  IF END TYPE NOT FILM DON'T BOTHER CONVERTING
            If MOVIE(c).INDEX_ENDTYPE <> "FILM" Then
                DATA_ARRAY = Nothing
                temp_array = Nothing
                Exit Sub
            End If

            '  IF 84 SECONDS LONG OR LESS THEN IT'S NOT A TV SHOW SO DON'T CONVERT IT.
            If MOVIE(c).INDEX_ENDVALUE <= 84 Then
                DATA_ARRAY = Nothing
                temp_array = Nothing
                Exit Sub
            End If

            '-------------------------------------------------------
            '	RE-WRITE INDEX FILE AND CALL IT FILM
            '----------------------------------------------

            MOVIE(c).INDEX_MOVIE_TYPE = "FILM"

            '  RE-WRITE FILM DATA FROM INDEX
            DATA_ARRAY(12 + (MOVIE(c).INDEX_FILECOUNT - 1)) = DATA_ARRAY(12 + (MOVIE(c).INDEX_FILECOUNT - 1)).Replace("Field_Operation=0", "Field_Operation=1")
            ' Together with the line above, this step is reached only for a source that is not
            ' MPEG 1, not already FILM, has an end type of FILM and has a truncated end value
            ' above 84. It rewrites the field-operation and frame-rate lines only where their text
            ' matches exactly, turning a 29970 rate into 23976; other values are written back
            ' unchanged.
            DATA_ARRAY(13 + (MOVIE(c).INDEX_FILECOUNT - 1)) = DATA_ARRAY(13 + (MOVIE(c).INDEX_FILECOUNT - 1)).Replace("Frame_Rate=29970 (30000/1001)", "Frame_Rate=23976 (24000/1001)")

            '  RE-WRITE INDEX FILE
            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V + ".TEMP") = True Then
                System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V + ".TEMP")
            End If

            ' The new text goes to a .TEMP file and replaces the index only after that file is
            ' written and closed, so a failure mid-write leaves the original in place. The loop
            ' skips the element after the final line feed, and WriteLine adds the line endings
            ' back.
            SW = File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V + ".TEMP")
            For lineN = 0 To DATA_ARRAY.GetUpperBound(0) - 1
                SW.WriteLine(DATA_ARRAY(lineN))
            Next

            SW.Flush()
            SW.Close()
            SW = Nothing

            'rename files
            If System.IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V) = True Then
                System.IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V)
            End If
            ' The old file is deleted first because File.Move does not overwrite an existing
            ' target.
            System.IO.File.Move(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V + ".TEMP", MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V)

            DATA_ARRAY = Nothing
            temp_array = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub

End Module
