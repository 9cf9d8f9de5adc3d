' When the dialog is shown, it closes the playing movie and opens it once to read its dimensions.
' It then resizes and centres the preview screen to match, and reopens the movie in that screen at
' the earlier position and plays it. Before each stage Label1 is updated and messages are pumped,
' so the text is drawn before the blocking calls.
Imports System.Threading, System.Windows.Forms


Public Class dialog_WIDTH
    Private Sub dialog_WIDTH_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        Label1.Text = "Regenerating Script..."
        Refresh()

        Thread.Sleep(10)
        System.Windows.Forms.Application.DoEvents()

        ' Read before MOVIE_CLOSE so that MOVIE_SET_POSITION_MS below can resume playback at the same
        ' spot.
        Dim Pos As Int32 = MOVIE_GET_POSITION_MS()

        MOVIE_CLOSE()

        Label1.Text = "Calculating Aspect Ratio..."

        Refresh()
        Thread.Sleep(10)
        System.Windows.Forms.Application.DoEvents()
        SYNTH_INITIAL()


        MOVIE_OPEN_INITIAL()
        ' On a critical error the dialog closes without reopening playback.
        If CRITICAL_ERROR Then Me.Close() : Exit Sub


        MOVIE_GET_DIMENSIONS()

        MOVIE_CLOSE()


        Form1.previewSCREEN.Width = MOVIE(c).SCREEN_WIDTH
        Form1.previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT

        ' Centres the screen on the point 360,288 from previewBG's corner, so a 640-wide screen
        ' gives Left = previewBG.Left + 40.
        Form1.previewSCREEN.Left = Form1.previewBG.Left + 360 - (MOVIE(c).SCREEN_WIDTH / 2)
        Form1.previewSCREEN.Top = Form1.previewBG.Top + 288 - (MOVIE(c).SCREEN_HEIGHT / 2)

        Label1.Text = "Loading Movie..."


        Refresh()
        Thread.Sleep(10)
        System.Windows.Forms.Application.DoEvents()
        SYNTH_PREVIEW()


        MOVIE_OPEN_IN_WINDOW(Form1.previewSCREEN.Handle.ToInt32())
        MOVIE_SET_POSITION_MS(Pos)
        Pos = Nothing
        MOVIE_PLAY()

        Me.Close()

    End Sub
End Class
