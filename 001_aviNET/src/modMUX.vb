' Runs mod_CLI.MuxAV on a worker thread while the UI thread waits. Afterwards it deletes the
' intermediate _V.avi, _A.mp3 and _A.ac3 files from the temp folder.
Imports System.Threading
Imports System.IO

Module modMUX

    Private MUX_THREAD As Thread

    Public Sub Mux()
        Try
            MUX_THREAD = New Thread(AddressOf mod_CLI.MuxAV)
            MUX_THREAD.Start()
            ' Polls every 25 ms and pumps messages, so the form stays responsive until the worker
            ' has stopped.
            Do While (MUX_THREAD.ThreadState <> System.Threading.ThreadState.Stopped)
                System.Threading.Thread.Sleep(25)
                Application.DoEvents()
            Loop
            MUX_THREAD = Nothing

            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi")
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [MUX]", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub

End Module
