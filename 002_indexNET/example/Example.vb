''' <summary>
''' Offers two video and two audio PIDs in the library's DialogDVB and prints the choice.
''' </summary>
Module Example

    <STAThread()>
    Sub Main()
        Dim picker As New index.NET.DialogDVB
        picker.comboVIDEO.Items.AddRange({"0x1E1", "0x1E2"})
        picker.comboAUDIO.Items.AddRange({"0x1E3", "0x1E4"})
        picker.comboVIDEO.SelectedIndex = 0
        picker.comboAUDIO.SelectedIndex = 0
        If picker.ShowDialog() = DialogResult.OK Then
            Console.WriteLine("Video PID: " & picker.comboVIDEO.SelectedItem.ToString & ", Audio PID: " & picker.comboAUDIO.SelectedItem.ToString)
        Else
            Console.WriteLine("No PIDs chosen.")
        End If
    End Sub

End Module
