''' <summary>
''' Re-extracts subtitles without losing the playback spot: the position is saved, the movie closed,
''' subtitles extracted, the preview re-centred and rebuilt, then the movie reopened, seeked back
''' and played.
''' </summary>
Public Class dialog_SUBTITLES

    Private Sub subDialog_Shown(sender As Object, _
                                ByVal e As System.EventArgs) _
                                Handles Me.Shown

        Label1.Text = "Extracting Subtitles..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        ' Read before closeMovie so it can be restored after reopening.
        Dim _dblPOSITION As Integer = GetPositionInMS()

        closeMovie()

        ExtractSubtitles()

        Form1.previewSCREEN.Width = MOVIE(c).SCREEN_WIDTH
        Form1.previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT
        Form1.previewSCREEN.Left = CInt(Form1.previewBG.Left + 360 - (MOVIE(c).SCREEN_WIDTH / 2))
        Form1.previewSCREEN.Top = CInt(Form1.previewBG.Top + 288 - (MOVIE(c).SCREEN_HEIGHT / 2))


        Label1.Text = "Loading Movie..."
        Me.Refresh()
        Threading.Thread.Sleep(10)
        Application.DoEvents()

        SynthPREVIEW()

        openMovieInWindow(Form1.previewSCREEN.Handle.ToInt32)

        SetPositionInMS(_dblPOSITION)
        _dblPOSITION = 0

        playMovie()

        Me.Close()

    End Sub

End Class
