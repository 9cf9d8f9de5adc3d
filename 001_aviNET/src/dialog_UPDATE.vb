Imports System.Threading

Public Class dialog_UPDATE

    ''' <summary>
    ''' WRITE_SUBTITLES runs before SYNTH_PREVIEW so the rewritten subs.idx is in place when the preview
    ''' is rebuilt.
    ''' </summary>
    Private Sub dialog_UPDATE_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim lp As Integer
        Label1.Text = "Regenerating Script..."
        Me.Refresh()
        Thread.Sleep(10) : Application.DoEvents()

        lp = MOVIE_GET_POSITION_MS()
        MOVIE_CLOSE()

        Form1.WRITE_SUBTITLES()
        SYNTH_PREVIEW()

        MOVIE_OPEN_IN_WINDOW(Form1.previewSCREEN.Handle.ToInt32)
        Application.DoEvents()
        MOVIE_SET_POSITION_MS(lp)
        lp = Nothing
        MOVIE_PLAY()

        Me.Close()
    End Sub

End Class
