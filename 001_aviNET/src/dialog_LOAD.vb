''' <summary>
''' Runs the whole load sequence for MOVIE(c) on the UI thread when the form is first shown,
''' updating Label1 before each stage. Stages run in a fixed order: indexing, aspect seed and width,
''' audio, subtitles, synthesis, a trial MCI open, preview layout and synthesis, then playback in
''' Form1.previewSCREEN. They share state only through MOVIE(c), SCREEN_ASPECT_SEED, _Error and
''' Form1 controls.
''' </summary>
Public Class dialog_LOAD

    Private Sub loadDialog_Shown(sender As Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles Me.Shown
        ' Refresh, a 10 ms sleep and DoEvents let the new text paint before the next blocking step
        ' ties up the UI thread.
        Label1.Text = "Indexing File..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ' A True _Error after a stage closes the form and skips every later stage; nothing is
        ' reported here.
        InputIndex()
        If _Error = True Then
            Me.Close()
            Exit Sub
        End If


        Label1.Text = "Checking Information..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        IndexINFO()
        If _Error = True Then
            Me.Close()
            Exit Sub
        End If


        ' The label is left unchanged, so it still reads Checking Information... during IndexFILM.
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        IndexFILM()
        If _Error = True Then
            Me.Close()
            Exit Sub
        End If

        ' The seed is height over width times a display factor, kept as text: 720x576 marked 4:3
        ' gives 576/720 = 0.8, times 1.3333 = 1.0667.
        If MOVIE(c).INDEX_MPEGTYPE = 1 Then

            ' Named codes take their factor (1:1 uses 4:3 here); any other value is compared with
            ' 1, below using 4:3 and at or above using 16:9.
            Select Case MOVIE(c).INDEX_ASPECTRATIO

                Case "1:1"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.3333333333333333)

                Case "4:3,525"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.3333333333333333)

                Case "4:3,625"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.3333333333333333)

                Case "16:9,525"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.7777777777777777)

                Case "16:9,625"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.7777777777777777)

                Case Is < Integer.Parse("1")
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.3333333333333333)

                Case Is >= Integer.Parse("1")
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.7777777777777777)

            End Select

        Else

            ' 1:1 uses 1, 16:9 and 2.21:1 both use 16:9, and 4:3 and every unlisted ratio use 4:3.
            Select Case MOVIE(c).INDEX_ASPECTRATIO

                Case "1:1"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1)

                Case "4:3"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.3333333333333333)

                Case "16:9"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.7777777777777777)

                Case "2.21:1"
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.7777777777777777)

                Case Else
                    SCREEN_ASPECT_SEED = CStr(CDbl(MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.3333333333333333)

            End Select

        End If

        ' CStr follows the current culture, so a comma separator (1,0667) is turned into a dot
        ' (1.0667).
        SCREEN_ASPECT_SEED = SCREEN_ASPECT_SEED.Replace(",", ".")

        ' Each listed width maps to comboWIDTH index 0 to 4, 720 down to 320; any other saved
        ' value falls back to 320 and index 4.
        Select Case My.Settings.SCREEN_WIDTH

            Case 720
                MOVIE(c).SCREEN_WIDTH = 720
                Form1.comboWIDTH.SelectedIndex = 0

            Case 640
                MOVIE(c).SCREEN_WIDTH = 640
                Form1.comboWIDTH.SelectedIndex = 1

            Case 560
                MOVIE(c).SCREEN_WIDTH = 560
                Form1.comboWIDTH.SelectedIndex = 2

            Case 480
                MOVIE(c).SCREEN_WIDTH = 480
                Form1.comboWIDTH.SelectedIndex = 3

            Case 320
                MOVIE(c).SCREEN_WIDTH = 320
                Form1.comboWIDTH.SelectedIndex = 4

            Case Else
                MOVIE(c).SCREEN_WIDTH = 320
                Form1.comboWIDTH.SelectedIndex = 4

        End Select

        Label1.Text = "Parsing Audio..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ParseAUDIO()

        If _Error = True Then
            Me.Close()
            Exit Sub
        End If

        ' The path is plain concatenation, so INPUT_FOLDER_TEMP has to end with a separator.
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & IO.Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & ".d2v.bad") = True Then
            IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & IO.Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & ".d2v.bad")
        End If

        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & IO.Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & ".fix.txt") = True Then
            IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & IO.Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & ".fix.txt")
        End If


        If _Error = True Then
            Me.Close()
            Exit Sub
        End If

        Label1.Text = "Parsing Subtitles..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ParseSUBS()

        If _Error = True Then
            Me.Close()
            Exit Sub
        End If

        DoSubtitles()

        If _Error = True Then
            Me.Close()
            Exit Sub
        End If

        Label1.Text = "Calculating Aspect Ratio..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ' SynthINITIAL has no check of its own; an _Error it leaves is caught after openMovie.
        SynthINITIAL()

        openMovie()
        ' The error dialog is cut to one button labelled OK, which is really Cancel_Button and
        ' returns DialogResult.Cancel.
        If _Error = True Then
            dialog_ERROR.OK_Button.Visible = False
            dialog_ERROR.OK_Button.Text = String.Empty
            dialog_ERROR.Cancel_Button.Visible = True
            dialog_ERROR.Cancel_Button.Text = "OK"
            dialog_ERROR.Label1.Text = "Windows MCI Cannot Open a File So Cannot Continue..."
            dialog_ERROR.Label2.Text = "This Is a Windows Problem, Not An avi.NET Problem."
            dialog_ERROR.Text = " Information"
            dialog_ERROR.ShowDialog()
            Me.Close()
            Exit Sub
        End If

        ' The movie is open only for GetSizeLocateMovie, then closed before the preview is
        ' synthesised and reopened.
        GetSizeLocateMovie()
        closeMovie()

        Label1.Text = "Initialising Movie..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        If _Error = True Then
            Me.Close()
            Exit Sub
        End If

        ' Centred on 360,288 from previewBG's corner: for 480x360, Left = bg.Left + 120 and Top =
        ' bg.Top + 108.
        Form1.previewSCREEN.Width = MOVIE(c).SCREEN_WIDTH
        Form1.previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT
        Form1.previewSCREEN.Left = CInt(Form1.previewBG.Left + 360 - (MOVIE(c).SCREEN_WIDTH / 2))
        Form1.previewSCREEN.Top = CInt(Form1.previewBG.Top + 288 - (MOVIE(c).SCREEN_HEIGHT / 2))

        SynthPREVIEW()
        If _Error = True Then
            Me.Close()
            Exit Sub
        End If

        Label1.Text = "Loading Movie..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ' Sizing is finished before the movie is attached to previewSCREEN by its handle and
        ' played.
        openMovieInWindow(Form1.previewSCREEN.Handle.ToInt32)
        playMovie()

        Me.Close()

    End Sub

End Class
