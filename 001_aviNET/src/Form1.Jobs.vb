Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'OUTPUT FILE
    '###########
    Private Sub bOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOUT.Click

        'remove selection on listbox and make sure preview screen has focus (fixes scrollwheel changing items on form without an onkeypress function)
        listBATCH.ClearSelected()
        previewSCREEN.Focus()

        'set dialog properties
        outD.Title = "Select Path And Filename"
        outD.Filter = "AVI Files (*.avi)|*.avi"
        outD.InitialDirectory = My.Settings.OUTPUT_FOLDER

        'reset filename default
        outD.FileName = String.Empty

        'open file dialog
        If outD.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        'assign global with input folder and filename
        MOVIE(c).OUTPUT_FILE_AVI = Path.GetFileName(outD.FileName)
        MOVIE(c).OUTPUT_FOLDER = Path.GetDirectoryName(outD.FileName)

        'save selected folder to user settings
        My.Settings.OUTPUT_FOLDER = Path.GetDirectoryName(outD.FileName)

        'add separator to folder if it does not exist
        If MOVIE(c).OUTPUT_FOLDER.EndsWith(Path.DirectorySeparatorChar) = False Then MOVIE(c).OUTPUT_FOLDER += Path.DirectorySeparatorChar

        'add extension if missing
        If Path.GetExtension(MOVIE(c).OUTPUT_FILE_AVI).ToLower <> ".avi" Then MOVIE(c).OUTPUT_FILE_AVI += ".avi"

        'display selected filename in gui
        textAVI.Text = " " & MOVIE(c).OUTPUT_FILE_AVI

    End Sub


    'ADD TO BATCH
    '############
    Private Sub bADD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bADD.Click

        'remove selection on listbox and make sure preview screen has focus (fixes scrollwheel changing items on form without an onkeypress function)
        listBATCH.ClearSelected()
        previewSCREEN.Focus()

        'dont do anything if the program is busy encoding (it's been pressed as a stop button)
        If bSTART.Text = "STOP!" Then Exit Sub

        'check the output file does not exisit. if it does avisynth will give an error
        If DESTINATION_EXISTS() = True Then Exit Sub

        'do requested quality factor is too low for movie settings check
        If QUALITY_FACTOR_CHECK() = DialogResult.No Then Exit Sub

        'disable avisynth display
        TMdisplay.Enabled = False

        'kill the currently open movie
        MOVIE_CLOSE()

        'add batch item name to the list
        listBATCH.Items.Add(MOVIE(c).OUTPUT_FILE_AVI)
        listBATCH.TopIndex = listBATCH.Items.Count - 1
        Application.DoEvents()
        listBATCH.SelectedIndex = -1

        'increase batch item counter
        c = c + 1

        'refresh gui
        CONTROLS_IDLE()

        'RELEASE MEMORY
        RELEASE_MEMORY()

    End Sub


    'LOAD LIST
    '#########
    Private Sub bLOAD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bLOAD.Click

        'move focus to the tabs and redraw the button
        TabControl1.Focus()
        bLOAD.Refresh()

        Dim t As Integer
        Dim i As Integer
        Dim binr As StreamReader = Nothing

        Try

            'create program local application data folder
            If Directory.Exists(PROGRAM_DATA) = False Then Directory.CreateDirectory(PROGRAM_DATA)

            'dont continue if the jobs file does not exist
            If File.Exists(PROGRAM_DATA + JOBS_LIST) = False Then
                dialog_INFO.Label1.Text = "No jobs list exists so can not load any jobs..."
                dialog_INFO.Label2.Text = "Please save required jobs first."
                dialog_INFO.ShowDialog()
                Exit Sub
            End If

            'open job data file
            binr = File.OpenText(PROGRAM_DATA + JOBS_LIST)

            'read no important lines
            binr.ReadLine()

            'check version matches current software version
            If binr.ReadLine <> Application.ProductVersion Then
                dialog_INFO.Label1.Text = "Jobs list shows a version mismatch to current version..."
                dialog_INFO.Label2.Text = "Only use lists from this version."
                dialog_INFO.ShowDialog()
                binr.Close()
                binr = Nothing
                Exit Sub
            End If

            'how many jobs are we about to load
            t = Integer.Parse(binr.ReadLine)

            'if no jobs are available yet then exit
            If t = 0 Then
                dialog_INFO.Label1.Text = "No jobs have yet been saved into your jobs list..."
                dialog_INFO.Label2.Text = "Please save required jobs first."
                dialog_INFO.ShowDialog()
                binr.Close()
                binr = Nothing
                Exit Sub
            End If

            'if the user has jobs already waiting they will be deleted if they dont cancel
            If c <> 0 Then
                dialog_QUESTION.Label1.Text = "You already have jobs waiting which will be cleared..."
                dialog_QUESTION.Label2.Text = "Do you wish to proceed?"
                If dialog_QUESTION.ShowDialog <> DialogResult.Yes Then
                    binr.Close()
                    binr = Nothing
                    Exit Sub
                End If
            End If

            'make sure listbox is empty
            listBATCH.Items.Clear()

            'loop for each number of jobs in the file
            For i = 0 To t - 1

                'READ THIS ITEM TO DATA IN MEMORY
                MOVIE(i).INPUT_FILE_MPG = binr.ReadLine
                MOVIE(i).INPUT_FILE_D2V = binr.ReadLine
                MOVIE(i).INPUT_FILE_AVS = binr.ReadLine
                MOVIE(i).INPUT_FOLDER = binr.ReadLine
                MOVIE(i).INPUT_FOLDER_TEMP = binr.ReadLine
                MOVIE(i).OUTPUT_FILE_AVI = binr.ReadLine
                MOVIE(i).OUTPUT_FOLDER = binr.ReadLine
                MOVIE(i).CONVERSION_MODE = binr.ReadLine
                MOVIE(i).VIDEO_SIZE = binr.ReadLine
                MOVIE(i).VIDEO_BITRATE = binr.ReadLine
                MOVIE(i).VIDEO_QUANT = binr.ReadLine
                MOVIE(i).VIDEO_QUANT_XVID = binr.ReadLine
                MOVIE(i).VIDEO_FOURCC = binr.ReadLine
                MOVIE(i).QUALITY_FACTOR = binr.ReadLine
                MOVIE(i).FRAMES = binr.ReadLine
                MOVIE(i).LENGTH = binr.ReadLine
                MOVIE(i).FPS = binr.ReadLine
                MOVIE(i).AUDIO_PRESENT = binr.ReadLine
                MOVIE(i).AUDIO_FILENAME = binr.ReadLine
                MOVIE(i).AUDIO_TRACK = binr.ReadLine
                MOVIE(i).AUDIO_BITRATE = binr.ReadLine
                MOVIE(i).AUDIO_AC3 = binr.ReadLine
                MOVIE(i).AUDIO_DELAY = binr.ReadLine
                MOVIE(i).SUBS_PRESENT = binr.ReadLine
                MOVIE(i).SUBS_INDEX = binr.ReadLine
                MOVIE(i).SUBS_CC = binr.ReadLine
                MOVIE(i).SUBS_TYPE = binr.ReadLine
                MOVIE(i).SCREEN_WIDTH = binr.ReadLine
                MOVIE(i).SCREEN_HEIGHT = binr.ReadLine
                MOVIE(i).SCREEN_CUT_HORIZONTAL = binr.ReadLine
                MOVIE(i).SCREEN_CUT_VERTICAL = binr.ReadLine
                MOVIE(i).FILTER_DEINTERLACE = binr.ReadLine
                MOVIE(i).FILTER_SMOOTH = binr.ReadLine
                MOVIE(i).FILTER_AUTOCROP = binr.ReadLine
                MOVIE(i).HQ = binr.ReadLine
                MOVIE(i).INDEX_VERSION = binr.ReadLine
                MOVIE(i).INDEX_FILECOUNT = binr.ReadLine
                MOVIE(i).INDEX_STREAMTYPE = binr.ReadLine
                MOVIE(i).INDEX_MPEGTYPE = binr.ReadLine
                MOVIE(i).INDEX_ASPECTRATIO = binr.ReadLine
                MOVIE(i).INDEX_PICTURESIZE_X = binr.ReadLine
                MOVIE(i).INDEX_PICTURESIZE_Y = binr.ReadLine
                MOVIE(i).INDEX_FRAMERATE = binr.ReadLine
                MOVIE(i).INDEX_MOVIE_TYPE = binr.ReadLine
                MOVIE(i).INDEX_HDTV_DOUBLEFRAME = binr.ReadLine
                MOVIE(i).INDEX_ENDTYPE = binr.ReadLine
                MOVIE(i).INDEX_ENDVALUE = binr.ReadLine

                'ADD ITEM NAME TO BATCH LIST
                listBATCH.Items.Add(MOVIE(i).OUTPUT_FILE_AVI)

            Next

            'close open file in memory
            binr.Close()
            binr = Nothing

            'set global item count
            c = t

            'make sure GUI is ready and no errors etc
            CONTROLS_IDLE()

            'remove selection on listbox
            listBATCH.SelectedIndex = -1

        Catch ex As Exception
            ' A list that does not parse is closed here, so it is not left locked.
            If binr IsNot Nothing Then binr.Close()
            GlobalErrorHandler(ex)
        End Try

    End Sub

    'SAVE LIST
    '#########
    Private Sub bSAVE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bSAVE.Click

        'redraw the tabs and the button
        TabControl1.Refresh()
        bSAVE.Refresh()

        Dim i As Integer
        Dim b As Integer
        Dim bins As StreamWriter
        Dim bint As StreamReader = Nothing

        Try

            'create program local application data folder
            If Directory.Exists(PROGRAM_DATA) = False Then Directory.CreateDirectory(PROGRAM_DATA)

            'if jobs file exists and has items already ask to overwrite
            If File.Exists(PROGRAM_DATA + JOBS_LIST) = True Then

                'open jobs file
                bint = File.OpenText(PROGRAM_DATA + JOBS_LIST)

                'read no important lines
                bint.ReadLine()
                bint.ReadLine()

                'read in number of saved jobs
                b = Integer.Parse(bint.ReadLine)

                'if no items present dont need to ask for overwrite, just go straight to save
                If b <> 0 Then

                    'if the user has jobs already saved they will be erased if they dont cancel
                    dialog_QUESTION.Label1.Text = "You already have " & b & " jobs saved which will be cleared..."
                    dialog_QUESTION.Label2.Text = "Do you wish to proceed?"
                    If dialog_QUESTION.ShowDialog <> DialogResult.Yes Then
                        bint.Close()
                        bint = Nothing
                        Exit Sub
                    End If

                End If

                'close open file in memory
                bint.Close()
                bint = Nothing

            End If

            'erase any existing list
            If File.Exists(PROGRAM_DATA + JOBS_LIST) = True Then File.Delete(PROGRAM_DATA + JOBS_LIST)

            'open file for writing
            bins = File.CreateText(PROGRAM_DATA + JOBS_LIST)

            'write header and version
            bins.WriteLine("avi.NET SAVED JOB LIST [DO NOT EDIT DIRECTLY!]")
            bins.WriteLine(Application.ProductVersion)

            'save number of jobs to jobs file
            bins.WriteLine(c)

            'loop for each job in memory
            For i = 0 To c - 1

                'WRITE MEMORY DATA TO FILE
                bins.WriteLine(MOVIE(i).INPUT_FILE_MPG)
                bins.WriteLine(MOVIE(i).INPUT_FILE_D2V)
                bins.WriteLine(MOVIE(i).INPUT_FILE_AVS)
                bins.WriteLine(MOVIE(i).INPUT_FOLDER)
                bins.WriteLine(MOVIE(i).INPUT_FOLDER_TEMP)
                bins.WriteLine(MOVIE(i).OUTPUT_FILE_AVI)
                bins.WriteLine(MOVIE(i).OUTPUT_FOLDER)
                bins.WriteLine(MOVIE(i).CONVERSION_MODE)
                bins.WriteLine(MOVIE(i).VIDEO_SIZE)
                bins.WriteLine(MOVIE(i).VIDEO_BITRATE)
                bins.WriteLine(MOVIE(i).VIDEO_QUANT)
                bins.WriteLine(MOVIE(i).VIDEO_QUANT_XVID)
                bins.WriteLine(MOVIE(i).VIDEO_FOURCC)
                bins.WriteLine(MOVIE(i).QUALITY_FACTOR)
                bins.WriteLine(MOVIE(i).FRAMES)
                bins.WriteLine(MOVIE(i).LENGTH)
                bins.WriteLine(MOVIE(i).FPS)
                bins.WriteLine(MOVIE(i).AUDIO_PRESENT)
                bins.WriteLine(MOVIE(i).AUDIO_FILENAME)
                bins.WriteLine(MOVIE(i).AUDIO_TRACK)
                bins.WriteLine(MOVIE(i).AUDIO_BITRATE)
                bins.WriteLine(MOVIE(i).AUDIO_AC3)
                bins.WriteLine(MOVIE(i).AUDIO_DELAY)
                bins.WriteLine(MOVIE(i).SUBS_PRESENT)
                bins.WriteLine(MOVIE(i).SUBS_INDEX)
                bins.WriteLine(MOVIE(i).SUBS_CC)
                bins.WriteLine(MOVIE(i).SUBS_TYPE)
                bins.WriteLine(MOVIE(i).SCREEN_WIDTH)
                bins.WriteLine(MOVIE(i).SCREEN_HEIGHT)
                bins.WriteLine(MOVIE(i).SCREEN_CUT_HORIZONTAL)
                bins.WriteLine(MOVIE(i).SCREEN_CUT_VERTICAL)
                bins.WriteLine(MOVIE(i).FILTER_DEINTERLACE)
                bins.WriteLine(MOVIE(i).FILTER_SMOOTH)
                bins.WriteLine(MOVIE(i).FILTER_AUTOCROP)
                bins.WriteLine(MOVIE(i).HQ)
                bins.WriteLine(MOVIE(i).INDEX_VERSION)
                bins.WriteLine(MOVIE(i).INDEX_FILECOUNT)
                bins.WriteLine(MOVIE(i).INDEX_STREAMTYPE)
                bins.WriteLine(MOVIE(i).INDEX_MPEGTYPE)
                bins.WriteLine(MOVIE(i).INDEX_ASPECTRATIO)
                bins.WriteLine(MOVIE(i).INDEX_PICTURESIZE_X)
                bins.WriteLine(MOVIE(i).INDEX_PICTURESIZE_Y)
                bins.WriteLine(MOVIE(i).INDEX_FRAMERATE)
                bins.WriteLine(MOVIE(i).INDEX_MOVIE_TYPE)
                bins.WriteLine(MOVIE(i).INDEX_HDTV_DOUBLEFRAME)
                bins.WriteLine(MOVIE(i).INDEX_ENDTYPE)
                bins.WriteLine(MOVIE(i).INDEX_ENDVALUE)

            Next i

            'flush and close open file in memory
            bins.Flush()
            bins.Close()
            bins = Nothing

            'remove selection on listbox
            listBATCH.SelectedIndex = -1

        Catch ex As Exception
            If bint IsNot Nothing Then bint.Close()
            GlobalErrorHandler(ex)
        End Try

    End Sub


    'SIZE CONTROLS
    '#############
    Private Sub comboSIZE_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboSIZE.SelectedIndexChanged

        'if just changed back to the title, exit sub so you dont keep resetting everything back for no reason
        If comboSIZE.SelectedIndex = 0 Then Exit Sub

        'select from list control
        Select Case comboSIZE.SelectedIndex
            Case 1
                textSIZE.Text = "350"
            Case 2
                textSIZE.Text = "700"
            Case 3
                textSIZE.Text = "896"
            Case 4
                textSIZE.Text = "1120"
            Case 5
                textSIZE.Text = "1493"
            Case 6
                textSIZE.Text = "2040"
        End Select

        'reset list to same as title item
        comboSIZE.SelectedIndex = 0

        'disable the other rate controls
        textSIZE.Enabled = True
        textBITRATE.Enabled = False
        textQUANT.Enabled = False

        'save settings
        MOVIE(c).VIDEO_SIZE = Integer.Parse(textSIZE.Text)
        MOVIE(c).CONVERSION_MODE = "SIZE"

        'estimate the bitrate required for this file size
        EstimateBitrate()

        'release focus
        previewSCREEN.Focus()

    End Sub
    Private Sub textSIZE_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles textSIZE.KeyPress

        'if key pressed is not a number or a return then ignore all input, then allow backspace
        If e.KeyChar = Convert.ToChar(Keys.Return) Then e.Handled = True
        If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then e.Handled = True

        'highight record as something was changed in the fields
        textSIZE.ForeColor = Color.Red

        'apply the value when the enter key is pressed
        If e.KeyChar = Convert.ToChar(Keys.Return) Then

            'min/max
            If textSIZE.Text = String.Empty Then textSIZE.Text = "1"
            If Integer.Parse(textSIZE.Text) < 1 Then textSIZE.Text = "1"
            If Integer.Parse(textSIZE.Text) > 2040 Then textSIZE.Text = "2040"

            'save settings
            MOVIE(c).VIDEO_SIZE = Integer.Parse(textSIZE.Text)
            MOVIE(c).CONVERSION_MODE = "SIZE"

            'estimate the bitrate required for this file size
            EstimateBitrate()

            'clear highlight as record was updated
            textSIZE.ForeColor = Color.Black

        End If

    End Sub
    Private Sub textSIZE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles textSIZE.Click

        'select all text in box when clicked
        textSIZE.SelectAll()

    End Sub
    Private Sub textSIZE_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles textSIZE.Leave

        'min/max
        If Not Integer.TryParse(textSIZE.Text, Nothing) Then textSIZE.Text = "1"
        If Integer.Parse(textSIZE.Text) < 1 Then textSIZE.Text = "1"
        If Integer.Parse(textSIZE.Text) > 2040 Then textSIZE.Text = "2040"

        'save settings
        MOVIE(c).VIDEO_SIZE = Integer.Parse(textSIZE.Text)
        MOVIE(c).CONVERSION_MODE = "SIZE"

        'estimate the bitrate required for this file size
        EstimateBitrate()

        'clear highlight as record was updated
        textSIZE.ForeColor = Color.Black

    End Sub

    'BITRATE CONTROLS
    '################
    Private Sub comboBITRATE_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboBITRATE.SelectedIndexChanged

        'if just changed back to the title, exit sub so you dont keep resetting everything back for no reason
        If comboBITRATE.SelectedIndex = 0 Then Exit Sub

        'select from list control
        Select Case comboBITRATE.SelectedIndex
            Case 1
                textBITRATE.Text = "128"
            Case 2
                textBITRATE.Text = "256"
            Case 3
                textBITRATE.Text = "384"
            Case 4
                textBITRATE.Text = "512"
            Case 5
                textBITRATE.Text = "768"
            Case 6
                textBITRATE.Text = "1024"
            Case 7
                textBITRATE.Text = "1280"
            Case 8
                textBITRATE.Text = "1536"
            Case 9
                textBITRATE.Text = "1792"
            Case 10
                textBITRATE.Text = "2048"
            Case 11
                textBITRATE.Text = "2560"
            Case 12
                textBITRATE.Text = "3072"
            Case 13
                textBITRATE.Text = "3584"
            Case 14
                textBITRATE.Text = "4096"
        End Select

        'reset list to same as title item
        comboBITRATE.SelectedIndex = 0

        'disable the other rate controls
        textBITRATE.Enabled = True
        textSIZE.Enabled = False
        textQUANT.Enabled = False

        'save settings
        MOVIE(c).VIDEO_BITRATE = Integer.Parse(textBITRATE.Text)
        MOVIE(c).CONVERSION_MODE = "BITRATE"

        'release focus
        previewSCREEN.Focus()

    End Sub
    Private Sub textBITRATE_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles textBITRATE.KeyPress

        'if key pressed is not a number or a return then ignore all input, then allow backspace
        If e.KeyChar = Convert.ToChar(Keys.Return) Then e.Handled = True
        If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then e.Handled = True

        'highight record as something was changed in the fields
        textBITRATE.ForeColor = Color.Red

        'apply the value when the enter key is pressed
        If e.KeyChar = Convert.ToChar(Keys.Return) Then

            'min/max
            If textBITRATE.Text = String.Empty Then textBITRATE.Text = "128"
            If Integer.Parse(textBITRATE.Text) < 128 Then textBITRATE.Text = "128"
            If Integer.Parse(textBITRATE.Text) > 5120 Then textBITRATE.Text = "5120"

            'save settings
            MOVIE(c).VIDEO_BITRATE = Integer.Parse(textBITRATE.Text)
            MOVIE(c).CONVERSION_MODE = "BITRATE"

            'clear highlight as record was updated
            textBITRATE.ForeColor = Color.Black

        End If

    End Sub
    Private Sub textBITRATE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles textBITRATE.Click

        'select all text in box when clicked
        textBITRATE.SelectAll()

    End Sub
    Private Sub textBITRATE_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles textBITRATE.Leave

        'min/max
        If Not Integer.TryParse(textBITRATE.Text, Nothing) Then textBITRATE.Text = "128"
        If Integer.Parse(textBITRATE.Text) < 128 Then textBITRATE.Text = "128"
        If Integer.Parse(textBITRATE.Text) > 5120 Then textBITRATE.Text = "5120"

        'save settings
        MOVIE(c).VIDEO_BITRATE = Integer.Parse(textBITRATE.Text)
        MOVIE(c).CONVERSION_MODE = "BITRATE"

        'clear highlight as record was updated
        textBITRATE.ForeColor = Color.Black

    End Sub

    'QUANTIZIER FACTOR CONTROLS
    '##########################
    Private Sub comboQUANT_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboQUANT.SelectedIndexChanged

        'if just changed back to the title, exit sub so you dont keep resetting everything back for no reason
        If comboQUANT.SelectedIndex = 0 Then Exit Sub

        'select from list control
        Select Case comboQUANT.SelectedIndex
            Case 1
                textQUANT.Text = "1.5"
                MOVIE(c).VIDEO_QUANT_XVID = 150
            Case 2
                textQUANT.Text = "2.0"
                MOVIE(c).VIDEO_QUANT_XVID = 200
            Case 3
                textQUANT.Text = "2.5"
                MOVIE(c).VIDEO_QUANT_XVID = 250
            Case 4
                textQUANT.Text = "3.0"
                MOVIE(c).VIDEO_QUANT_XVID = 300
            Case 5
                textQUANT.Text = "3.5"
                MOVIE(c).VIDEO_QUANT_XVID = 350
            Case 6
                textQUANT.Text = "4.0"
                MOVIE(c).VIDEO_QUANT_XVID = 400
            Case 7
                textQUANT.Text = "4.5"
                MOVIE(c).VIDEO_QUANT_XVID = 450
            Case 8
                textQUANT.Text = "5.0"
                MOVIE(c).VIDEO_QUANT_XVID = 500
            Case 9
                textQUANT.Text = "5.5"
                MOVIE(c).VIDEO_QUANT_XVID = 550
            Case 10
                textQUANT.Text = "6.0"
                MOVIE(c).VIDEO_QUANT_XVID = 600
            Case 11
                textQUANT.Text = "6.5"
                MOVIE(c).VIDEO_QUANT_XVID = 650
            Case 12
                textQUANT.Text = "7.0"
                MOVIE(c).VIDEO_QUANT_XVID = 700
        End Select

        'reset list to same as title item
        comboQUANT.SelectedIndex = 0

        'disable the other rate controls
        textQUANT.Enabled = True
        textSIZE.Enabled = False
        textBITRATE.Enabled = False

        'assign values to global
        MOVIE(c).VIDEO_QUANT = textQUANT.Text
        MOVIE(c).CONVERSION_MODE = "QUANT"

        'release focus
        previewSCREEN.Focus()

    End Sub


    'AUDIO CONTROLS
    '##############
    Private Sub comboAUDIO_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboAUDIO.SelectedIndexChanged

        'do nothing if the preview is disabled
        If MovieLoaded = False Then Exit Sub

        'do audio
        AudioINFO()

        'do preview
        UpdatePreview()

        'do size calculation
        If MOVIE(c).CONVERSION_MODE = "SIZE" Then EstimateBitrate()

        'release focus
        previewSCREEN.Focus()

    End Sub
    Private Sub comboAUDIOTYPE_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboAUDIOTYPE.SelectedIndexChanged

        'do nothing if the preview is disabled
        If MovieLoaded = False Then Exit Sub

        'do audio
        AudioINFO()

        'do size calculation
        If MOVIE(c).CONVERSION_MODE = "SIZE" Then EstimateBitrate()

        'release focus
        previewSCREEN.Focus()

    End Sub

End Class
