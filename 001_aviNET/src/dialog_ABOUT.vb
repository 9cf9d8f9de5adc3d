''' <summary>
''' About box that centres itself on a fixed point of Form1 when shown, fills its labels with the
''' product name, version and release date, and closes from Button1. Three picture boxes act as link
''' buttons: each opens its target through the shell on click and shifts one pixel while the mouse
''' is held down.
''' </summary>
Public Class dialog_ABOUT
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
    Private Sub dialog_ABOUT_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Centres the dialog on a point 583 px right of Form1's left edge; e.g. Form1.Left 100 and
        ' Width 400 give 100 + 583 - 200 = 483, rounded to an integer on assignment.
        Me.Left = Form1.Left + 223 + 360.0 - Me.Width / 2
        ' The same centring vertically, on a point 313 px below Form1's top edge.
        Me.Top = Form1.Top + 9 + 288.0 - Me.Height / 2 + 16
        Label1.Text = "Product: " & "   " & Application.ProductName & " v" & Application.ProductVersion
        Label2.Text = "Released: " & " " & RELEASE_DATE
    End Sub
    Private Sub picDONATE_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDONATE.MouseDown
        ' Shifting left and down gives a pressed look; the MouseUp handler applies the exact
        ' opposite offset, so each down/up pair returns the image to its start.
        picDONATE.Left = picDONATE.Left - 1
        picDONATE.Top = picDONATE.Top + 1
    End Sub
    Private Sub picDONATE_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDONATE.MouseClick
        ' Process.Start hands the link to the system's default handler rather than opening it in
        ' this program.
        Process.Start("https://www.paypal.com/xclick/business=contact%40vendor.example&no_note=1&tax=0&currency_code=GBP")
    End Sub
    Private Sub picDONATE_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDONATE.MouseUp
        picDONATE.Left = picDONATE.Left + 1
        picDONATE.Top = picDONATE.Top - 1
    End Sub
    Private Sub picEMAIL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picEMAIL.MouseDown
        picEMAIL.Left = picEMAIL.Left - 1
        picEMAIL.Top = picEMAIL.Top + 1
    End Sub
    Private Sub picEMAIL_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picEMAIL.MouseClick
        Process.Start("mailto:contact@vendor.example")
    End Sub
    Private Sub picEMAIL_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picEMAIL.MouseUp
        picEMAIL.Left = picEMAIL.Left + 1
        picEMAIL.Top = picEMAIL.Top - 1
    End Sub
    Private Sub picWWW_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picWWW.MouseDown
        picWWW.Left = picWWW.Left - 1
        picWWW.Top = picWWW.Top + 1
    End Sub
    Private Sub picWWW_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picWWW.MouseClick
        Process.Start("http://www.vendor.example")
    End Sub
    Private Sub picWWW_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picWWW.MouseUp
        picWWW.Left = picWWW.Left + 1
        picWWW.Top = picWWW.Top - 1
    End Sub
End Class
