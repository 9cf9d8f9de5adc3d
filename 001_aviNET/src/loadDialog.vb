' When the dialog is first shown, it runs the loading stages for the current movie MOVIE(c) one
' after another on the UI thread, updating Label1 before each slow stage. After most stages it
' checks the shared _Error flag and closes early if it is set, so each later stage can rely on the
' earlier ones having succeeded. Between stages it works out SCREEN_ASPECT_SEED, reads the preview
' width from the registry and deletes leftover temp files. Finally it sizes and centres Form1's
' preview control, then opens and plays the movie inside it.
Imports Microsoft.Win32
Imports System.IO
Public Class loadDialog

    Private Sub loadDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Label1.Text = "Indexing File..."
        ' Refresh, a short Sleep and DoEvents let the new label text paint before the next
        ' blocking call ties up the UI thread; the same pattern recurs before each stage.
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        IndexPreview()
        If _Error = True Then Me.Close() : Exit Sub

        Label1.Text = "Checking Information..."
        Me.Refresh()

        Threading.Thread.Sleep(10)
        Application.DoEvents()

        IndexInfoCHECK()
        If _Error = True Then Me.Close() : Exit Sub

        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        IndexFilmCHECK()
        If _Error = True Then Me.Close() : Exit Sub

        'IDEALLY we want to calculate the aspect ratio of each movie that's loaded
        'so that it displays properly in the preview screen. Since I'm reusing the
        'same box over and over, I need to calc the aspect each time loading a new
        'movie. This may not be the way to go about this, but it seems pretty efficient.
        Select Case MOVIE(c).INDEX_MPEGTYPE
            ' MPEG1 aspect strings carry a line count as well as the ratio. The seed is
            ' height/width times the display ratio, so a 720x576 picture flagged 4:3 gives 576/720
            ' × 4/3 = 0.8 × 1.333 ≈ 1.067.
            Case 1     'MPEG1
                Select Case MOVIE(c).INDEX_ASPECTRATIO
                    Case "1:1"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.0
                    Case "4:3,525"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (4 / 3)
                    Case "4:3,625"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (4 / 3)
                    Case "16:9,525"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (16 / 9)
                    Case "16:9,625"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (16 / 9)
                    ' These two cases compare strings, not numbers. Every string is either below
                    ' "1" or at or above it, so together they catch any value not matched above:
                    ' lower-sorting strings get 4:3 and the rest get 16:9.
                    Case Is < CStr(Integer.Parse("1"))
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (4 / 3)
                    Case Is >= CStr(Integer.Parse("1"))
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (16 / 9)
                End Select
            Case Else     'MPEG2, anything else?
                Select Case MOVIE(c).INDEX_ASPECTRATIO
                    Case "1:1"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * 1.0
                    Case "4:3"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (4 / 3)
                    Case "16:9"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (16 / 9)
                    ' "2.21:1" uses the 16:9 factor rather than its own ratio.
                    Case "2.21:1"
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (16 / 9)
                    ' Any unrecognised MPEG2 aspect string falls back to 4:3.
                    Case Else
                        SCREEN_ASPECT_SEED = (MOVIE(c).INDEX_PICTURESIZE_Y / MOVIE(c).INDEX_PICTURESIZE_X) * (4 / 3)
                End Select
        End Select

        ' The number is held as text here, and converting it uses the current culture's decimal
        ' separator; the swap keeps a period whatever the locale.
        SCREEN_ASPECT_SEED = SCREEN_ASPECT_SEED.Replace(",", ".") 'REPLACE , WITH . FOR SMALL DEC NOTATION

        ' The key is opened read-only, and it is closed and released right after the width is
        ' read.
        HLKey = Registry.LocalMachine.OpenSubKey("Software\CalnoLin\avi.NET", False)
        ' Combo indexes 0–4 match widths 720, 640, 560, 480 and 320 in that order. Any other
        ' stored value falls through to 320, index 4.
        Select Case HLKey.GetValue("screen.WIDTH")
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
        HLKey.Close()
        HLKey = Nothing

        Label1.Text = "Parsing Audio..."
        Me.Refresh()

        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ParseAudio()
        If _Error = True Then Me.Close() : Exit Sub

        ' Leftover .d2v.bad and .fix.txt files are named after the D2V file's base name inside the
        ' temp folder; each is deleted only if present.
        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & ".d2v.bad") = True Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & ".d2v.bad")
        End If

        If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & ".fix.txt") = True Then
            File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_D2V) & ".fix.txt")
        End If

        If _Error = True Then Me.Close() : Exit Sub


        Label1.Text = "Parsing Subtitles..."
        Me.Refresh()

        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ParseSubs()
        If _Error = True Then Me.Close() : Exit Sub

        DoSubtitles()
        If _Error = True Then Me.Close() : Exit Sub

        Label1.Text = "Calculating Aspect Ratio..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        SynthInitial()

        ' On failure, Dialog1 becomes a one-button notice: OK is hidden and Cancel is relabelled
        ' "OK".
        openMovie()
        If _Error = True Then
            Dialog1.OK_Button.Visible = False
            Dialog1.OK_Button.Text = String.Empty
            Dialog1.Cancel_Button.Visible = True
            Dialog1.Cancel_Button.Text = "OK"
            Dialog1.Label1.Text = "Windows MCI Cannot Open a File So Cannot Continue..."
            Dialog1.Label2.Text = "This Is a Windows Problem, Not An avi.NET Problem."
            Dialog1.Text = " Information"
            Dialog1.ShowDialog()
            Me.Close() : Exit Sub
        End If

        ' The movie is opened only for GetSizeLocateMovie and is closed again before the preview
        ' is laid out.
        GetSizeLocateMovie()

        closeMovie()

        Label1.Text = "Initialising Movie..."
        Me.Refresh()

        Threading.Thread.Sleep(10)
        Application.DoEvents()

        If _Error = True Then Me.Close() : Exit Sub

        Form1.previewSCREEN.Width = MOVIE(c).SCREEN_WIDTH
        Form1.previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT
        ' 360 and 288 are half of 720 and 576, so the preview is centred in a 720x576 area at
        ' previewBG's origin. A 480-wide, 270-high screen gives Left = bg.Left + 120 and Top =
        ' bg.Top + 153.
        Form1.previewSCREEN.Left = CInt(Form1.previewBG.Left + 360.0 - MOVIE(c).SCREEN_WIDTH / 2)
        Form1.previewSCREEN.Top = CInt(Form1.previewBG.Top + 288.0 - MOVIE(c).SCREEN_HEIGHT / 2)

        SynthPreview()

        Label1.Text = "Loading Movie..."
        Me.Refresh()

        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ' The preview control's window handle is passed as an Int32 so the movie draws inside that
        ' control. Playback then starts and this dialog closes.
        openMovieInWindow(Form1.previewSCREEN.Handle.ToInt32)

        playMovie()

        Me.Close()
    End Sub

End Class
