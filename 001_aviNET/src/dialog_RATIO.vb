Imports System.Threading

Public Class dialog_RATIO

    ''' <summary>
    ''' The preview menu's text names the ratio to force. The text is swapped afterwards, so the
    ''' next click forces the source back.
    ''' </summary>
    Private Sub dialog_RATIO_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown

        Label1.Text = "Forcing Aspect Ratio..."
        Refresh()
        Thread.Sleep(10)
        Application.DoEvents()

        If Form1.MenuPreview_RATIO.Text = "Force 16:9 input to 4:3" Then
            MOVIE(c).INDEX_ASPECTRATIO = "4:3"
            Form1.MenuPreview_RATIO.Text = "Force 4:3 input to 16:9"
        Else
            MOVIE(c).INDEX_ASPECTRATIO = "16:9"
            Form1.MenuPreview_RATIO.Text = "Force 16:9 input to 4:3"
        End If
        Form1.ASPECT_SEED_CALCULATE()

        ' The preview is rebuilt at the new ratio the same way a width change rebuilds it.
        dialog_WIDTH.ShowDialog()

        Me.Close()

    End Sub

End Class
