''' <summary>
''' Callers set both labels before ShowDialog; OK closes with DialogResult.OK.
''' </summary>
Public Class dialog_INFO

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
