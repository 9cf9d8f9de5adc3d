Imports System.Threading

Public Class updateDialog

    ''' <summary>
    ''' DoSubtitles runs before SynthPreview so the rewritten subs.idx is in place when the preview
    ''' is rebuilt.
    ''' </summary>
    Private Sub updateDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim lp As Integer
        Label1.Text = "Regenerating Script..."
        Me.Refresh()
        Thread.Sleep(10) : Application.DoEvents()

        lp = WinMM.GetPositionInMS()
        WinMM.closeMovie()

        DoSubtitles()
        SynthPreview()

        WinMM.openMovieInWindow(Form1.previewSCREEN.Handle.ToInt32)
        Application.DoEvents()
        WinMM.SetPositionInMS(lp)
        lp = Nothing
        WinMM.playMovie()

        Me.Close()
    End Sub

End Class
