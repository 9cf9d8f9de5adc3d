' Loads one MPEG source into MOVIE(c), resets its sizing and bitrate defaults, and makes sure a
' DGIndex .d2v index exists in a temp folder beside the source. bIN_Click either starts the INDEX
' BackgroundWorker, which runs DGIndex and streams its percentage into labelPROGRESS, or, when the
' .d2v is already there, calls INDEX_INFO directly. On a clean finish, INDEX_RunWorkerCompleted
' also ends in INDEX_INFO; on cancel or error it deletes the temp files instead. INDEX_INFO reads
' the index, parses audio, may start subtitle extraction, and otherwise calls LOAD_MOVIE. It
' checks CRITICAL_STOP and CRITICAL_ERROR after each stage, and WORKER marks whether indexing is
' running.
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Input files
    Private Sub bIN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bIN.Click

        listBATCH.ClearSelected()
        previewSCREEN.Focus()

        'Step 1. Perform preliminary checks - return silently if error.

        If AVISYNTH_INSTALLED() = False Then Return
        If CODEC_INSTALLED() = False Then Return
        If MAXIMUM_FILES_COUNT(c) Then Return

        'Step 2. Prompt user to select video files

        inD.Title = "Select an MPEG2/MPEG1 Video File.... [HDTV|DVD|SVCD|VCD]"
        ' A filter is a description and a semicolon-separated pattern list joined by a bar; this
        ' single entry limits the dialog to the four listed extensions.
        inD.Filter = "Video (*.ts,*.vob,*.mpg,*.mpeg)|*.ts;*.vob;*.mpg;*.mpeg"
        inD.InitialDirectory = My.Settings.INPUT_FOLDER
        inD.FileName = String.Empty

        ' This parses as (ShowDialog = OK) = False, so any result other than OK, such as Cancel,
        ' returns here.
        If inD.ShowDialog = DialogResult.OK = False Then Return
        If SOURCE_HDD(inD.FileName) = False Then Return

        'Step 3. Initialise settings for loaded file

        INITIALISE_SETTINGS()
        CONTROLS_LOADING()

        'Step 4. Double check d2v file already exist in temp folder - bypass a lot of work.

        MOVIE(c).INPUT_FILE_MPG = Path.GetFileName(inD.FileName)
        MOVIE(c).INPUT_FILE_D2V = Path.ChangeExtension(Path.GetFileName(inD.FileName), "d2v")
        MOVIE(c).INPUT_FILE_AVS = Path.ChangeExtension(Path.GetFileName(inD.FileName), "avs")
        MOVIE(c).INPUT_FOLDER = Path.GetDirectoryName(inD.FileName)
        ' GetDirectoryName drops the trailing separator except at a drive root such as C:\, so the
        ' check avoids a doubled separator.
        If Not MOVIE(c).INPUT_FOLDER.EndsWith(Path.DirectorySeparatorChar) Then MOVIE(c).INPUT_FOLDER += Path.DirectorySeparatorChar
        ' The temp folder name keeps the extension, so show.ts and show.vob in one folder get
        ' separate temp folders and indexes.
        MOVIE(c).INPUT_FOLDER_TEMP = MOVIE(c).INPUT_FOLDER + MOVIE(c).INPUT_FILE_MPG + ".TEMP" + "\"
        MOVIE(c).OUTPUT_FILE_AVI = Path.ChangeExtension(MOVIE(c).INPUT_FILE_MPG, "avi")
        MOVIE(c).OUTPUT_FOLDER = MOVIE(c).INPUT_FOLDER
        textMPG.Text = " " + MOVIE(c).INPUT_FILE_MPG
        textAVI.Text = " " + MOVIE(c).OUTPUT_FILE_AVI
        ' The next dialog opens in this folder.
        My.Settings.INPUT_FOLDER = MOVIE(c).INPUT_FOLDER

        ' - Initialise values

        MOVIE(c).SCREEN_CUT_HORIZONTAL = 0
        MOVIE(c).SCREEN_CUT_VERTICAL = 0
        lTrimH.Text = 0
        lTrimV.Text = 0

        ' - Initialise values

        MOVIE(c).DURATION_INDEX = "0:00:00"
        MOVIE(c).DURATION_AUDIO = "0:00:00"
        MOVIE(c).DURATION_VIDEO = "0:00:00"
        MOVIE(c).DURATION_TOTAL = "0:00:00"
        MOVIE(c).DURATION_FPS0 = 0
        MOVIE(c).DURATION_FPS1 = 0
        MOVIE(c).DURATION_FPS2 = 0

        ' - initialise values

        'Size
        comboSIZE.SelectedIndex = 0
        textSIZE.Text = "700"
        MOVIE(c).VIDEO_SIZE = 700

        'Bitrate
        comboBITRATE.SelectedIndex = 0
        textBITRATE.Text = "1024"
        MOVIE(c).VIDEO_BITRATE = 1024

        'Quantiser
        comboQUANT.SelectedIndex = 0
        textQUANT.Text = "2.5"
        ' VIDEO_QUANT takes the text value, while VIDEO_QUANT_XVID is set to 250, which is the
        ' default 2.5 times 100.
        MOVIE(c).VIDEO_QUANT = textQUANT.Text
        MOVIE(c).VIDEO_QUANT_XVID = 250

        ' - Is there a temporary d2v file already?

        If Not File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V) Then

            ' - If no d2v file, perform indexing/subtitle extraction
            '   make temp directories

            If Not Directory.Exists(MOVIE(c).INPUT_FOLDER_TEMP) Then
                Directory.CreateDirectory(MOVIE(c).INPUT_FOLDER_TEMP)
            End If

            'Progress user, launch indexing
            labelPROGRESS.Text = "Indexing movie and extracting audio: 0%"
            panelPROGRESS.Visible = True
            ' Refresh and DoEvents paint the progress panel before the worker starts.
            labelPROGRESS.Refresh()
            Threading.Thread.Sleep(10)
            Application.DoEvents()
            WORKER = "INDEX"
            ' A new worker is created for each file; the Handles clauses on INDEX rebind DoWork
            ' and RunWorkerCompleted to each object assigned here.
            INDEX = New BackgroundWorker
            INDEX.WorkerSupportsCancellation = True
            INDEX.RunWorkerAsync()

            'Set up start button
            bSTART.BackgroundImageLayout = ImageLayout.Stretch
            bSTART.BackgroundImage = My.Resources.BGred
            bSTART.ForeColor = Color.White
            bSTART.Text = "STOP!"
            bSTART.Enabled = True
            ' The rest of loading continues from INDEX_RunWorkerCompleted once the worker ends.
            Exit Sub
        End If

        'Subsequent model (d2v is located in directory)
        labelPROGRESS.Text = "Obtaining movie information..."
        panelPROGRESS.Visible = True
        labelPROGRESS.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()
        ' On the cached path nothing runs in the background, so INDEX_INFO runs synchronously on
        ' the UI thread.
        WORKER = String.Empty
        INDEX_INFO()
        Exit Sub

    End Sub

    'DGIndex: Indexing MPEG2/MPEG1 files
    Private WithEvents indexCLI As Process
    Private Sub INDEX_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles INDEX.DoWork

        Dim inputFile, outputFile As String

        ' Chr(34) quotes both paths so folders or names with spaces reach DGIndex as single
        ' arguments.
        inputFile = Chr(34) + MOVIE(c).INPUT_FOLDER + MOVIE(c).INPUT_FILE_MPG + Chr(34)

        ' The output base has no extension; DGIndex names the .d2v from it, and the rest of the
        ' code reads INPUT_FILE_D2V from the temp folder.
        outputFile = Chr(34) + MOVIE(c).INPUT_FOLDER_TEMP + Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) + Chr(34)

        ' The previous run's process is released before a new one takes its place.
        If indexCLI IsNot Nothing Then indexCLI.Dispose()
        indexCLI = New Process
        With indexCLI.StartInfo
            .FileName = "DGIndex\DGIndex.exe"
            .WorkingDirectory = Application.StartupPath()
            .Arguments = "-ai " + inputFile + " -o " + outputFile + " -fo 0 -om 2 -at -hide -exit"
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardInput = True
            .RedirectStandardError = True
            .WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
        End With
        indexCLI.Start()
        ' Asynchronous reading sends each stdout line to indexHandler while this loop polls.
        indexCLI.BeginOutputReadLine()

        'Wait for index to complete
        While Not indexCLI.HasExited
            Threading.Thread.Sleep(10)
            Application.DoEvents()
            If INDEX.CancellationPending = True Then Exit While
        End While
        If Not indexCLI.HasExited Then indexCLI.Kill()

        'Check if canceled
        If INDEX.CancellationPending = True Then e.Cancel = True

    End Sub

    Private Sub indexHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs) Handles indexCLI.OutputDataReceived

        'Get line of text from console
        Dim consoleLINE As String

        If Not String.IsNullOrEmpty(outLine.Data) Then

            'Format line
            consoleLINE = outLine.Data.Trim

            'Run against regex
            If regexindexCONSOLE.IsMatch(consoleLINE) = True Then

                If Me.labelPROGRESS.InvokeRequired Then
                    Dim d As New indexCallBackText(AddressOf indexText)
                    ' Invoke blocks this output thread until indexText has updated the label on
                    ' the UI thread.
                    Me.Invoke(d, New Object() {outLine.Data})
                Else
                    labelPROGRESS.Text = ("Indexing movie and extracting audio: " + outLine.Data + "%")
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' The signature matches indexText so Invoke can marshal the untrimmed console text.
    ''' </summary>
    Private Delegate Sub indexCallBackText(ByVal consoleTEXT As String)
    Private Sub indexText(ByVal consoleTEXT As String)
        'Update progress
        labelPROGRESS.Text = ("Indexing movie and extracting audio: " + consoleTEXT + "%")
    End Sub

    'Complete Indexing
    Private Sub INDEX_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles INDEX.RunWorkerCompleted

        'Modify the start button
        bSTART.BackgroundImageLayout = ImageLayout.None
        bSTART.BackgroundImage = Nothing
        bSTART.BackColor = System.Drawing.Color.Transparent
        bSTART.ForeColor = Color.Black
        bSTART.Text = "START"
        bSTART.Enabled = False

        WORKER = String.Empty

        'Accept cancelations silently
        If e.Cancelled Or Not e.Error Is Nothing Then

            'Clean up directory
            labelPROGRESS.Text = "Deleting temporary and truncated indexed files..."
            labelPROGRESS.Refresh()
            ' The one-second pauses keep each message on screen long enough to read.
            Threading.Thread.Sleep(1000)
            Application.DoEvents()
            DELETE_TEMP()
            labelPROGRESS.Refresh()
            Threading.Thread.Sleep(1000)
            Application.DoEvents()

            'Critical stop, complete reset
            If CRITICAL_STOP = True Then INPUT_STOP() : Exit Sub

            INPUT_ERROR()
            Exit Sub

        End If

        'Successful index
        labelPROGRESS.Text = "Indexing movie and extracting audio: 100%"
        labelPROGRESS.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        'If bad index found, delete it, keep other .d2v file for reference
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) + ".d2v.bad") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) + ".d2v.bad")
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) + ".fix.txt") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) + ".fix.txt")

        'Launch to INDEX_INFO()
        INDEX_INFO()

    End Sub

    'Read frame count, film frame rate, dimensions, aspect ratio (DGIndex)
    Private Sub INDEX_INFO()

        'Stage 1: start extractions..
        If CRITICAL_STOP Or CRITICAL_ERROR = True Then INPUT_ERROR() : Exit Sub

        'Stage 2: obtain info from d2v file
        INDEX_FILE_READ()
        If CRITICAL_STOP Or CRITICAL_ERROR = True Then INPUT_ERROR() : Exit Sub

        'Stage 3: read audio
        PARSE_AUDIO()
        If CRITICAL_STOP Or CRITICAL_ERROR = True Then INPUT_ERROR() : Exit Sub

        'Stage 4: Extract subtitles
        If INFO.VOBSUB = True Then
            If SUBS_VOB_OK() = True Then
                If SUBS_IFO_OK() = True Then
                    If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + "subs.idx") = False Then
                        EXTRACT_SUBTITLES()
                        Exit Sub
                    End If
                End If
            End If
        End If

        'Stage 4: Done
        WORKER = String.Empty
        LOAD_MOVIE()

    End Sub

    'Stage 2. Read index file for values, clean if necessary..
    Private Sub INDEX_FILE_READ()
        'Stage 2a: Prep of cleaning
        Try
            ' - Open file for reading

            Dim fileREADER As StreamReader
            Dim fileINPUT As String
            fileREADER = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V)
            fileINPUT = fileREADER.ReadToEnd

            'Workaround
            fileINPUT = fileINPUT.Replace(Convert.ToChar(13), String.Empty)
            Dim pLinesAllText() As String = fileINPUT.Split(Convert.ToChar(10))
            fileREADER.Close()

            fileREADER = Nothing
            fileINPUT = Nothing

            Dim lineSPLIT() As String
            MOVIE(c).INDEX_VERSION = pLinesAllText(0)
            MOVIE(c).INDEX_FILECOUNT = Integer.Parse(pLinesAllText(1))
            lineSPLIT = pLinesAllText(4 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            MOVIE(c).INDEX_STREAMTYPE = Integer.Parse(lineSPLIT(1))
            If MOVIE(c).INDEX_STREAMTYPE = 2 Then MOVIE(c).INDEX_FILECOUNT += 2

            'Stage 2b: Get File Information

            'Extract default coding information from d2v file
            lineSPLIT = pLinesAllText(5 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            MOVIE(c).INDEX_MPEGTYPE = Integer.Parse(lineSPLIT(1))
            lineSPLIT = pLinesAllText(10 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            MOVIE(c).INDEX_ASPECTRATIO = lineSPLIT(1)
            lineSPLIT = pLinesAllText(11 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            ' For example, a value of 720x576 gives X 720 and Y 576.
            lineSPLIT = lineSPLIT(1).Split("x")
            MOVIE(c).INDEX_PICTURESIZE_X = Integer.Parse(lineSPLIT(0))
            MOVIE(c).INDEX_PICTURESIZE_Y = Integer.Parse(lineSPLIT(1))
            lineSPLIT = pLinesAllText(13 + (MOVIE(c).INDEX_FILECOUNT - 1)).Split("=")
            ' Only the first two digits are kept: 23976 gives 23 (FILM), 25000 gives 25 (PAL),
            ' 29970 gives 29 (NTSC), 50000 gives 50 (PAL) and 59940 gives 59 (NTSC). A value
            ' shorter than two characters throws and is handled by the Catch.
            MOVIE(c).INDEX_FRAMERATE = Integer.Parse(lineSPLIT(1).Substring(0, 2))

            'Determine if the movie is PAL or NTSC/FILM
            Select Case MOVIE(c).INDEX_FRAMERATE
                Case 23
                    MOVIE(c).INDEX_MOVIE_TYPE = "FILM"
                Case 24
                    MOVIE(c).INDEX_MOVIE_TYPE = "FILM"
                Case 25
                    MOVIE(c).INDEX_MOVIE_TYPE = "PAL"
                Case 50
                    MOVIE(c).INDEX_MOVIE_TYPE = "PAL"
                Case Else
                    MOVIE(c).INDEX_MOVIE_TYPE = "NTSC"
            End Select

            'Determine if the movie is in HDTV frame rate
            Select Case MOVIE(c).INDEX_FRAMERATE
                ' Only rates read as 47 or more, here 50 and 59, are marked as double frame.
                Case Is > 46
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = True

                Case Else
                    MOVIE(c).INDEX_HDTV_DOUBLEFRAME = False
            End Select


            'Detect if 3:2 telecine pulldown sequence extracted by DGIndex using soft telecine filter
            lineSPLIT = pLinesAllText(pLinesAllText.GetUpperBound(0) - 1).Split(" ")
            MOVIE(c).INDEX_ENDTYPE = lineSPLIT(3)
            MOVIE(c).INDEX_ENDVALUE = Integer.Parse(lineSPLIT(2).Substring(0, lineSPLIT(2).IndexOf(".")))

            'Clean 3:2 pulldown if TELECINE using soft telecine filter in d2v file
            If MOVIE(c).INDEX_MPEGTYPE = 1 Then
                pLinesAllText = Nothing
                lineSPLIT = Nothing
                Exit Sub
            End If
            If MOVIE(c).INDEX_MOVIE_TYPE = "FILM" Then
                pLinesAllText = Nothing
                lineSPLIT = Nothing
                Exit Sub
            End If
            If MOVIE(c).INDEX_ENDTYPE <> "FILM" Then
                pLinesAllText = Nothing
                lineSPLIT = Nothing
                Exit Sub
            End If
            If MOVIE(c).INDEX_ENDVALUE <= 89 Then
                pLinesAllText = Nothing
                lineSPLIT = Nothing
                Exit Sub
            End If

            'Modify the video stream processing to undo the telecine filter
            MOVIE(c).INDEX_MOVIE_TYPE = "FILM"
            ' These are exact text replacements; if the line differs, it stays unchanged while
            ' INDEX_MOVIE_TYPE is still set to FILM.
            pLinesAllText(12 + (MOVIE(c).INDEX_FILECOUNT - 1)) = pLinesAllText(12 + (MOVIE(c).INDEX_FILECOUNT - 1)).Replace("Field_Operation=0", "Field_Operation=1")
            pLinesAllText(13 + (MOVIE(c).INDEX_FILECOUNT - 1)) = pLinesAllText(13 + (MOVIE(c).INDEX_FILECOUNT - 1)).Replace("Frame_Rate=29970 (30000/1001)", "Frame_Rate=23976 (24000/1001)")

            'Write the processed file
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V + ".TEMP") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V + ".TEMP")
            Dim fileCREATE As StreamWriter = File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V + ".TEMP")
            ' The loop stops before the final empty element, and WriteLine restores each line
            ' ending.
            For nCOUNTER As Integer = 0 To pLinesAllText.GetUpperBound(0) - 1
                fileCREATE.WriteLine(pLinesAllText(nCOUNTER))
            Next
            fileCREATE.Flush()
            fileCREATE.Close()
            fileCREATE = Nothing

            'Rename and delete the processed file
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V) Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V)
            File.Move(MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V + ".TEMP", MOVIE(c).INPUT_FOLDER_TEMP + MOVIE(c).INPUT_FILE_D2V)

            pLinesAllText = Nothing
            lineSPLIT = Nothing

        Catch Ex As Exception
            ' Any parse, index or I/O failure above goes to GlobalErrorHandler, and INDEX_INFO
            ' then continues to its flag check.
            GlobalErrorHandler(Ex)
        End Try

    End Sub

End Class
