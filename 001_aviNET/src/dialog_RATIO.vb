''' <summary>
''' The preview menu's text names the ratio to force. The text is swapped afterwards, so the next
''' click forces the source back. The preview is then rebuilt at the new ratio the same way a width
''' change rebuilds it, by the Shown handler of dialog_WIDTH.
''' </summary>
Public Class dialog_RATIO
    Inherits dialog_WIDTH

    Protected Overrides Sub OnShown(ByVal e As EventArgs)

        If Form1.MenuPreview_RATIO.Text = "Force 16:9 input to 4:3" Then
            MOVIE(c).INDEX_ASPECTRATIO = "4:3"
            Form1.MenuPreview_RATIO.Text = "Force 4:3 input to 16:9"
        Else
            MOVIE(c).INDEX_ASPECTRATIO = "16:9"
            Form1.MenuPreview_RATIO.Text = "Force 16:9 input to 4:3"
        End If
        Form1.ASPECT_SEED_CALCULATE()

        MyBase.OnShown(e)

    End Sub

End Class
