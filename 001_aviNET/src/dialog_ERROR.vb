' Modal two-button dialog; OK and Cancel close it with the matching DialogResult, and callers
' relabel, hide or fill its controls before ShowDialog.
Imports System.Windows.Forms

Public Class dialog_ERROR

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
