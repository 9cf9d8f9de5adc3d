Imports System.Threading

Public Class dialog_UPDATE

    ''' <summary>
    ''' WRITE_SUBTITLES runs before SYNTH_PREVIEW so the rewritten subs.idx is in place when the preview
    ''' is rebuilt.
    ''' </summary>
    Private Sub dialog_UPDATE_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Label1.Text = "Regenerating Script..."
        Me.Refresh()
        Thread.Sleep(10) : Application.DoEvents()

        ' UpdatePreview has already kept the position and closed the movie, and it seeks and
        ' plays again once this dialog closes.
        Form1.WRITE_SUBTITLES()
        SYNTH_PREVIEW()

        MOVIE_OPEN_IN_WINDOW(Form1.previewSCREEN.Handle.ToInt32)
        Application.DoEvents()

        Me.Close()
    End Sub

End Class
