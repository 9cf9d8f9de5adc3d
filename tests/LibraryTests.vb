Imports index.NET

''' <summary>
''' Exercises two pieces of the index.NET library directly, without opening the main window: the DVB
''' PID picker dialog, and the mod_MAIN rules for file count, source drive and unhandled errors. All
''' returns name and action pairs for a runner to call. Each test queues its dialog answers with
''' Answer or AnswerMessage before the call that opens the dialog, because a modal dialog blocks
''' that call until it is closed.
''' </summary>
Module LibraryTests

    Function All() As KeyValuePair(Of String, Action)()
        Return {New KeyValuePair(Of String, Action)("library: DialogDVB returns the picked PIDs", AddressOf DialogDvbPick),
                New KeyValuePair(Of String, Action)("library: mod_MAIN file limit, drive check and error handler", AddressOf MainRules)}
    End Function

    Sub DialogDvbPick()
        Dim d As New DialogDVB
        d.comboVIDEO.Items.AddRange({"0x1E1", "0x1E2"})
        d.comboAUDIO.Items.AddRange({"0x1E3", "0x1E4"})
        Answer(Of DialogDVB)(Sub(x)
                                 x.comboVIDEO.SelectedIndex = 1
                                 x.comboAUDIO.SelectedIndex = 0
                                 x.OK_Button.PerformClick()
                             End Sub)
        Check(d.ShowDialog() = DialogResult.OK, "OK closes with OK")
        Check(d.comboVIDEO.SelectedItem = "0x1E2" And d.comboAUDIO.SelectedItem = "0x1E3", "picked PIDs")
        ' The same dialog object is shown a second time, so this answer only has to press Cancel,
        ' and only the result is checked.
        Answer(Of DialogDVB)(Sub(x) x.Cancel_Button.PerformClick())
        Check(d.ShowDialog() = DialogResult.Cancel, "Cancel closes with Cancel")
    End Sub

    Sub MainRules()
        Dim shown As New List(Of String)
        Dim info As Action(Of dialog_INFO) = Sub(x)
                                                 shown.Add(x.Label1.Text)
                                                 x.OK.PerformClick()
                                             End Sub
        ' No answer is queued before this call, so 256 files must pass without opening a dialog;
        ' the answer queued next is taken by the 257 refusal.
        Check(Not mod_MAIN.MAXIMUM_FILES_COUNT(256), "256 files pass")
        Answer(info)
        Check(mod_MAIN.MAXIMUM_FILES_COUNT(257), "257 files refused")
        Answer(info)
        Check(Not mod_MAIN.SOURCE_HDD("\\server\share\movie.mpg"), "a network path has no fixed drive")
        Check(shown.Count = 2 AndAlso shown(0).Contains("too many") AndAlso shown(1).Contains("NETWORK"), String.Join("|", shown))

        Dim boxes As New List(Of String)
        ' CRITICAL_ERROR is reset first so that the -1 checked below can only come from the
        ' handler; the one message box it opens is answered No.
        mod_MAIN.CRITICAL_ERROR = 0
        AnswerMessage("No", boxes)
        mod_MAIN.GlobalErrorHandler(New InvalidOperationException("test"))
        Check(mod_MAIN.CRITICAL_ERROR = -1 And boxes.Count = 1, "error handler flags and reports")
    End Sub

End Module
