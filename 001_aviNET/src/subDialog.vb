' When shown, the dialog saves the playback position, closes the movie and runs ExtractSubtitles.
' It then rebuilds the preview with SynthPreview, reopens the movie in previewSCREEN at the saved
' position, plays it and closes itself.
Imports System.Threading

Public Class subDialog

    Private Sub subDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim lp As Integer
        Label1.Text = "Extracting Subtitles..."
        Me.Refresh()
        Thread.Sleep(10) : Application.DoEvents()

        lp = WinMM.GetPositionInMS()
        WinMM.closeMovie()

        ExtractSubtitles()
        Form1.previewSCREEN.Width = MOVIE(c).SCREEN_WIDTH
        Form1.previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT
        ' Centres the screen on the point 360 and 288 pixels into previewBG; a width of 640 gives
        ' Left = previewBG.Left + 40.
        Form1.previewSCREEN.Left = CInt(Form1.previewBG.Left + 360 - (MOVIE(c).SCREEN_WIDTH / 2))
        Form1.previewSCREEN.Top = CInt(Form1.previewBG.Top + 288 - (MOVIE(c).SCREEN_HEIGHT / 2))

        Label1.Text = "Loading Movie..."
        Me.Refresh()
        Thread.Sleep(10) : Application.DoEvents()

        SynthPreview()

        WinMM.openMovieInWindow(Form1.previewSCREEN.Handle.ToInt32)
        WinMM.SetPositionInMS(lp)
        lp = Nothing
        WinMM.playMovie()

        Me.Close()
    End Sub

End Class
