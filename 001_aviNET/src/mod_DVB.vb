''' <summary>
''' Finds the video and audio PIDs of a DVB transport stream and stores them on the current MOVIE
''' entry. CheckDVB returns early when no selection is needed; otherwise it calls ParseTS, which
''' runs bbSummary.exe on the MPG input, reads its standard output and refills DialogDVB's video and
''' audio combo boxes. CheckDVB then reads those boxes, taking the PIDs directly when each holds
''' exactly one entry and asking the user otherwise. A False result tells the caller to stop
''' processing this file.
''' </summary>
Module mod_DVB
    Public Function CheckDVB() As Boolean
        ' If the D2V file already exists, or the input is not flagged as HDTV DVB, True is
        ' returned at once and no PID is changed.
        If System.IO.File.Exists(MOVIE(c).INPUT_FILE_D2V) Then Return True
        If Not MOVIE(c).INPUT_HDTV_DVB Then Return True
        '---------------------------------------------------------------------------
        ' BBSUMMARY > GET VIDEO AND AUDIO PID
        '---------------------------------------------------------------------------
        If Not ParseTS() Then
            ' Dialog1 is reused as a message box with only Cancel_Button showing, relabelled "OK",
            ' so its one visible button closes it.
            Dialog1.OK_Button.Visible = False
            Dialog1.OK_Button.Text = String.Empty
            Dialog1.Cancel_Button.Visible = True
            Dialog1.Cancel_Button.Text = "OK"
            Dialog1.Label1.Text = "Couldn't Detect Both Video And Audio PID's..."
            Dialog1.Label2.Text = "Can Not Process This File."
            Dialog1.Text = " Information"
            Dialog1.ShowDialog()
            Return False
        End If
        '---------------------------------------------------------------------------
        ' SHOW DIALOG
        '---------------------------------------------------------------------------
        If DialogDVB.comboVIDEO.Items.Count = 1 And DialogDVB.comboAUDIO.Items.Count = 1 Then
            ' With exactly one video and one audio PID there is nothing to choose, so both are
            ' stored without showing DialogDVB.
            MOVIE(c).INDEX_PID_AUDIO = DialogDVB.comboAUDIO.Items.Item(0)
            MOVIE(c).INDEX_PID_VIDEO = DialogDVB.comboVIDEO.Items.Item(0)
            Return True
        Else
            ' Preselecting index 0 of each list means both boxes hold a selection even if the user
            ' confirms without choosing.
            DialogDVB.comboVIDEO.SelectedIndex = 0
            DialogDVB.comboAUDIO.SelectedIndex = 0
            DialogDVB.Cancel_Button.Focus()
            DialogDVB.OK_Button.Visible = False
            DialogDVB.OK_Button.Text = String.Empty
            DialogDVB.Cancel_Button.Visible = True
            DialogDVB.Cancel_Button.Text = "OK"
            DialogDVB.Text = " Please Select..."
            ' Only Cancel_Button is visible and it reads "OK", so a Cancel result is the user's
            ' confirmation; any other result returns False without storing PIDs.
            If DialogDVB.ShowDialog <> System.Windows.Forms.DialogResult.Cancel Then Return False
            '---------------------------------------------------------------------------
            ' SET VARIABLES
            '---------------------------------------------------------------------------
            MOVIE(c).INDEX_PID_AUDIO = DialogDVB.comboAUDIO.Items.Item(DialogDVB.comboAUDIO.SelectedIndex)
            MOVIE(c).INDEX_PID_VIDEO = DialogDVB.comboVIDEO.Items.Item(DialogDVB.comboVIDEO.SelectedIndex)
            Return True
        End If
    End Function
    '---------------------------------------------------------------------------
    ' LOCAL
    '---------------------------------------------------------------------------
    Private Function ParseTS() As Boolean
        Dim SPLIT1() As String, SPLIT2() As String
        Dim INFO_FILE As String, BBSUMMARY As Process
        Dim FILE_SIMPLE As String
        Dim tmp_Audio As Boolean, tmp_Video As Boolean
        ' The path is wrapped in double quotes so a path with spaces reaches bbSummary as one
        ' argument.
        FILE_SIMPLE = Chr(34) & MOVIE(c).INPUT_FILE_MPG & Chr(34)
        '---------------------------------------------------------------------------
        ' RUNNING BBSUMMARY > GET B0R0BG (VIDEO AND AUDIO INFO)
        '---------------------------------------------------------------------------
        BBSUMMARY = New Process
        With BBSUMMARY
            .StartInfo.FileName = "Files\bbSummary.exe"
            .StartInfo.WorkingDirectory = Application.StartupPath
            .StartInfo.Arguments = FILE_SIMPLE & " 65536" 'add 64kb
            .StartInfo.CreateNoWindow = True
            ' Shell execution must be off for standard output to be redirected and read below.
            .StartInfo.UseShellExecute = False
            .StartInfo.RedirectStandardOutput = True
            .Start()
            ' The output is read before waiting, so a full pipe can't stall the tool.
            INFO_FILE = .StandardOutput.ReadToEnd
            .WaitForExit()
            '---------------------------------------------------------------------------
            ' LOADING INFO FILE
            '---------------------------------------------------------------------------
            DialogDVB.comboVIDEO.Items.Clear()
            DialogDVB.comboAUDIO.Items.Clear()
            tmp_Video = False
            tmp_Audio = False
            ' Lines are split on line feed only, so a carriage return stays at the end of each
            ' piece.
            SPLIT1 = INFO_FILE.Split(Convert.ToChar(Keys.LineFeed))
            '---------------------------------------------------------------------------
            ' LOADING INFO FILE
            '---------------------------------------------------------------------------
            For X As Integer = 0 To SPLIT1.GetUpperBound(0) - 1
                If SPLIT1(X).StartsWith("PID") Then
                    ' Fields are split on single spaces; the stored PID is the first four
                    ' characters of the second field, so a field "1234abc" gives "1234".
                    SPLIT2 = SPLIT1(X).Split(" "c)
                    If SPLIT2(2) = "Video" Then
                        DialogDVB.comboVIDEO.Items.Add(SPLIT2(1).Substring(0, 4))
                        tmp_Video = True
                    End If
                    ' An audio stream may be marked in the fourth or the fifth field, so both
                    ' positions are checked.
                    If SPLIT2(3) = "Audio" Then
                        DialogDVB.comboAUDIO.Items.Add(SPLIT2(1).Substring(0, 4))
                        tmp_Audio = True
                    End If
                    If SPLIT2(4) = "Audio" Then
                        DialogDVB.comboAUDIO.Items.Add(SPLIT2(1).Substring(0, 4))
                        tmp_Audio = True
                    End If
                End If
            Next
            '---------------------------------------------------------------------------
            ' CLOSING WORK
            '---------------------------------------------------------------------------
            SPLIT1 = Nothing
            SPLIT2 = Nothing
            FILE_SIMPLE = Nothing
            BBSUMMARY.Dispose()
            BBSUMMARY = Nothing
            '---------------------------------------------------------------------------
            ' CHECK AUDIO / VIDEO PID AVAILABLE
            '---------------------------------------------------------------------------
            If tmp_Audio = True And tmp_Video = True Then
                tmp_Video = Nothing
                tmp_Audio = Nothing
                Return True
            Else
                tmp_Video = Nothing
                tmp_Audio = Nothing
                Return False
            End If
            '---------------------------------------------------------------------------
        End With
    End Function
End Module
