' Turns the option controls of the main form into settings on the current movie record MOVIE(c),
' saves some of them to My.Settings, and refreshes the preview. AudioINFO reads the track id,
' delay and bitrate of the chosen audio file out of the space-separated tokens in its file name.
' Subtitle choices run from comboSUBS through AMEND_SUBTITLES into WRITE_SUBTITLES, which rewrites
' subs.idx in the movie's temp folder. The shared COMSUB flag is raised while AMEND_SUBTITLES
' rebuilds comboSUBSTYPE, so that combo's own handler does not run halfway through. Width and
' autocrop changes hide the preview, stop TMdisplay while dialog_WIDTH runs modally, then
' re-estimate the output size.
Imports System.IO
Imports System.Threading
Imports avi.NET.mod_SETUP
Imports avi.NET.mod_MAIN
Imports avi.NET.mod_MM


Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Reads the selected entry of AudioTracks and fills the track, delay, file name and bitrate of
    ''' MOVIE(c), then mirrors the track and bitrate in textAUDIO and textAUDIOTYPE.
    ''' </summary>
    Private Sub AudioINFO()
        Try
            Dim AUDIOINFO() As String

            ' Takes the name without extension, removes the movie's own input name and the
            ' following space, then splits the rest on single spaces, so token positions depend on
            ' that naming and on there being no extra spaces.
            AUDIOINFO = Path.GetFileNameWithoutExtension(AudioTracks(comboAUDIO.SelectedIndex)).Replace(Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_FILE_MPG) & " ", String.Empty).Split(New Char() {" "c})

            ' Any extension other than the three listed leaves track, delay and file name as they
            ' were, but the bitrate step below still runs.
            Select Case Path.GetExtension(AudioTracks(comboAUDIO.SelectedIndex)).ToLower
                Case ".ac3"

                    ' When INDEX_STREAMTYPE is 1 every token sits one place earlier, and the first
                    ' character of token 0 is dropped to get the track id; otherwise the id is
                    ' token 1 as it stands.
                    If MOVIE(c).INDEX_STREAMTYPE = 1 Then

                        MOVIE(c).AUDIO_TRACK = AUDIOINFO(0).Substring(1)
                        ' The delay token loses its last two characters before parsing, so "-40"
                        ' followed by any two-character suffix gives -40; a remainder that is not
                        ' a whole number throws and ends in the catch below.
                        MOVIE(c).AUDIO_DELAY = Integer.Parse(AUDIOINFO(4).Substring(0, AUDIOINFO(4).Length - 2))
                        MOVIE(c).AUDIO_FILENAME = AudioTracks(comboAUDIO.SelectedIndex)
                        textAUDIO.Text = AUDIOINFO(0).ToUpper

                    Else

                        MOVIE(c).AUDIO_TRACK = AUDIOINFO(1)
                        MOVIE(c).AUDIO_DELAY = Integer.Parse(AUDIOINFO(5).Substring(0, AUDIOINFO(5).Length - 2))
                        MOVIE(c).AUDIO_FILENAME = AudioTracks(comboAUDIO.SelectedIndex)
                        textAUDIO.Text = AUDIOINFO(1).ToUpper

                    End If

                Case ".mpa"

                    If MOVIE(c).INDEX_STREAMTYPE = 1 Then

                        MOVIE(c).AUDIO_TRACK = AUDIOINFO(0).Substring(1)
                        ' MPA names carry the delay two tokens later than AC3 names: 6 instead of
                        ' 4, or 7 instead of 5.
                        MOVIE(c).AUDIO_DELAY = Integer.Parse(AUDIOINFO(6).Substring(0, AUDIOINFO(6).Length - 2))
                        MOVIE(c).AUDIO_FILENAME = AudioTracks(comboAUDIO.SelectedIndex)
                        textAUDIO.Text = AUDIOINFO(0).ToUpper

                    Else

                        MOVIE(c).AUDIO_TRACK = AUDIOINFO(1)
                        MOVIE(c).AUDIO_DELAY = Integer.Parse(AUDIOINFO(7).Substring(0, AUDIOINFO(7).Length - 2))
                        MOVIE(c).AUDIO_FILENAME = AudioTracks(comboAUDIO.SelectedIndex)
                        textAUDIO.Text = AUDIOINFO(1).ToUpper

                    End If

                Case ".wav"

                    MOVIE(c).AUDIO_TRACK = AUDIOINFO(0).Substring(1)
                    ' WAV tracks are read with no delay token and always get a delay of 0.
                    MOVIE(c).AUDIO_DELAY = 0
                    MOVIE(c).AUDIO_FILENAME = AudioTracks(comboAUDIO.SelectedIndex)
                    textAUDIO.Text = AUDIOINFO(0).ToUpper

            End Select

            ' Entries 0 to 2 set a fixed MP3-style bitrate with AC3 off; entry 3 keeps AC3 and
            ' takes the bitrate from a token in the file name; any other index leaves the bitrate
            ' unchanged.
            Select Case comboAUDIOTYPE.SelectedIndex
                Case 0
                    MOVIE(c).AUDIO_BITRATE = 128
                    MOVIE(c).AUDIO_AC3 = False

                Case 1
                    MOVIE(c).AUDIO_BITRATE = 160
                    MOVIE(c).AUDIO_AC3 = False

                Case 2
                    MOVIE(c).AUDIO_BITRATE = 192
                    MOVIE(c).AUDIO_AC3 = False

                Case 3
                    If MOVIE(c).INDEX_STREAMTYPE = 1 Then

                        ' The last four characters of the bitrate token are cut off before
                        ' parsing, so a token of "448" plus a four-character suffix gives 448.
                        MOVIE(c).AUDIO_BITRATE = Integer.Parse(AUDIOINFO(2).Substring(0, AUDIOINFO(2).Length - 4))
                        MOVIE(c).AUDIO_AC3 = True

                    Else

                        MOVIE(c).AUDIO_BITRATE = Integer.Parse(AUDIOINFO(3).Substring(0, AUDIOINFO(3).Length - 4))
                        MOVIE(c).AUDIO_AC3 = True

                    End If
            End Select

            textAUDIOTYPE.Text = MOVIE(c).AUDIO_BITRATE.ToString

            AUDIOINFO = Nothing

        Catch ex As Exception
            ' Any parse or index error lands here, and fields already assigned before the failure
            ' keep their new values.
            GlobalErrorHandler(ex)
        End Try
    End Sub

    Private Sub comboSUBS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboSUBS.SelectedIndexChanged

        ' The handler also fires while the lists are being filled, so it does nothing until a
        ' movie is loaded.
        If MovieLoaded = False Then Exit Sub

        ' COMSUB stays True only for the duration of AMEND_SUBTITLES, because that routine sets
        ' comboSUBSTYPE.SelectedIndex and would otherwise re-enter
        ' comboSUBSTYPE_SelectedIndexChanged.
        COMSUB = True
        AMEND_SUBTITLES()
        COMSUB = False
        UpdatePreview()
        previewSCREEN.Focus()

    End Sub

    ''' <summary>
    ''' Maps the subtitle choice onto SUBS_PRESENT, SUBS_CC and SUBS_INDEX, rebuilds the type list
    ''' to fit that choice, resets the type to "NORM" and rewrites subs.idx.
    ''' </summary>
    Private Sub AMEND_SUBTITLES()

        Select Case comboSUBS.SelectedIndex
            ' Item 0 means no subtitles; the type combo keeps its old items but is set to its
            ' first entry and disabled.
            Case 0
                MOVIE(c).SUBS_PRESENT = False
                MOVIE(c).SUBS_CC = False
                MOVIE(c).SUBS_INDEX = 0
                comboSUBSTYPE.SelectedIndex = 0
                comboSUBSTYPE.Enabled = False
                MOVIE(c).SUBS_TYPE = "NORM"
                WRITE_SUBTITLES()

            Case Else
                ' Closed captions are recognised only by this exact item text, leading space
                ' included, so the list text and this string must change together.
                If comboSUBS.SelectedItem.ToString = " Subtitle: [closed captions]" Then

                    'CLOSED CAPTIONS
                    MOVIE(c).SUBS_PRESENT = False
                    MOVIE(c).SUBS_CC = True
                    MOVIE(c).SUBS_INDEX = 0
                    ' The caption list has two entries, so its index 1 means External;
                    ' comboSUBSTYPE_SelectedIndexChanged relies on this to turn index 1 into
                    ' "EXT".
                    comboSUBSTYPE.Items.Clear()
                    comboSUBSTYPE.Items.Add(" Normal (permanent into AVI)")
                    comboSUBSTYPE.Items.Add(" External (to srt text file)")
                    MOVIE(c).SUBS_TYPE = "NORM"
                    comboSUBSTYPE.SelectedIndex = 0
                    comboSUBSTYPE.Enabled = True

                Else

                    'NORMAL SUBTITLES
                    MOVIE(c).SUBS_PRESENT = True
                    MOVIE(c).SUBS_CC = False
                    ' Item 0 of comboSUBS is the no-subtitle entry, so the language index is one
                    ' less; for example item 3 writes "langidx: 2".
                    MOVIE(c).SUBS_INDEX = comboSUBS.SelectedIndex - 1
                    comboSUBSTYPE.Items.Clear()
                    comboSUBSTYPE.Items.Add(" Normal (permanent into AVI)")
                    comboSUBSTYPE.Items.Add(" Forced (selected dialogue only)")
                    comboSUBSTYPE.Items.Add(" External (to idx|sub files)")
                    MOVIE(c).SUBS_TYPE = "NORM"
                    comboSUBSTYPE.SelectedIndex = 0
                    comboSUBSTYPE.Enabled = True

                End If

                WRITE_SUBTITLES()

        End Select 'SELECT SUBTITLES

    End Sub

    ''' <summary>
    ''' Records the chosen subtitle output type and writes it into subs.idx; it is skipped while
    ''' COMSUB is set during a list rebuild.
    ''' </summary>
    Private Sub comboSUBSTYPE_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboSUBSTYPE.SelectedIndexChanged
        If MovieLoaded = False Then Exit Sub
        If COMSUB = True Then Exit Sub

        Select Case comboSUBSTYPE.SelectedIndex
            Case 0 : MOVIE(c).SUBS_TYPE = "NORM"
            Case 1
                MOVIE(c).SUBS_TYPE = "FORCE"
                ' Index 1 means Forced only in the three-entry list for normal subtitles; in the
                ' two-entry caption list it is External.
                If MOVIE(c).SUBS_CC = True Then MOVIE(c).SUBS_TYPE = "EXT"
            Case 2 : MOVIE(c).SUBS_TYPE = "EXT"
        End Select

        WRITE_SUBTITLES()
        UpdatePreview()
        previewSCREEN.Focus()

    End Sub

    ''' <summary>
    ''' Rewrites the org, forced subs and langidx lines of subs.idx from MOVIE(c); returns without
    ''' doing anything when subs.idx does not exist.
    ''' </summary>
    Friend Sub WRITE_SUBTITLES()

        Try
            If Not File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx") = True Then Exit Sub
            Dim SUBREADER As StreamReader = File.OpenText(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")
            Dim FILEINFO As String = SUBREADER.ReadToEnd
            ' Carriage returns are removed and the text is split on line feeds, so files with
            ' either CRLF or LF endings give one array element per line.
            Dim SUBINFO() As String = FILEINFO.Replace(Convert.ToChar(13), String.Empty).Split(Convert.ToChar(10))

            SUBREADER.Close()
            SUBREADER = Nothing
            FILEINFO = Nothing

            For x = 0 To SUBINFO.Length - 1

                ' Each line starting with "org" is replaced by a fixed origin of 0, 16.
                If SUBINFO(x).Length > 2 And SUBINFO(x).StartsWith("org") Then SUBINFO(x) = "org: 0, 16"

                If SUBINFO(x).Length > 2 And SUBINFO(x).StartsWith("for") Then

                    SUBINFO(x) = "forced subs: OFF"
                    ' Forced subtitles are switched on only for normal subtitles of type "FORCE";
                    ' closed captions and every other type write OFF.
                    If MOVIE(c).SUBS_PRESENT = True And MOVIE(c).SUBS_TYPE = "FORCE" Then SUBINFO(x) = "forced subs: ON"

                End If

                If SUBINFO(x).Length > 2 And SUBINFO(x).StartsWith("lan") Then

                    SUBINFO(x) = "langidx: " & MOVIE(c).SUBS_INDEX
                    ' The scan stops at the first "lan" line, so org or forced lines after it are
                    ' written back unchanged.
                    Exit For

                End If

            Next

            ' The new content goes to subs.temp first, and subs.idx is replaced only after that
            ' file has been written in full.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")

            Dim SUBWRITER As StreamWriter = File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp")

            For x = 0 To SUBINFO.Length - 1

                SUBWRITER.WriteLine(SUBINFO(x))

            Next

            SUBWRITER.Flush()
            SUBWRITER.Close()
            SUBWRITER = Nothing

            ' File.Move will not overwrite an existing target, so the old subs.idx has to be
            ' deleted before the rename.
            If File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx") Then File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")
            File.Move(MOVIE(c).INPUT_FOLDER_TEMP & "subs.temp", MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx")

            FILEINFO = Nothing
            SUBINFO = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    Private Sub comboWIDTH_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboWIDTH.SelectedIndexChanged

        ' Repaints the combo and pumps messages for 100 ms before the change is applied, and does
        ' so even when no movie is loaded.
        comboWIDTH.Refresh()
        previewSCREEN.Focus()
        Thread.Sleep(100)
        Application.DoEvents()

        If MovieLoaded = False Then Exit Sub

        Select Case comboWIDTH.SelectedIndex
            Case 0      'DVD
                MOVIE(c).SCREEN_WIDTH = 720

            Case 2      '16MM 560
                MOVIE(c).SCREEN_WIDTH = 560

            Case 3      '135 MM 480
                MOVIE(c).SCREEN_WIDTH = 480

            Case 4      'VCD HARDWARE 320
                MOVIE(c).SCREEN_WIDTH = 320

            ' Index 1 and any index not listed fall through to 640.
            Case Else
                MOVIE(c).SCREEN_WIDTH = 640
        End Select

        My.Settings.SCREEN_WIDTH = MOVIE(c).SCREEN_WIDTH

        ' The display timer is stopped and the preview hidden while the modal width dialog runs,
        ' and both are restored once it closes.
        TMdisplay.Enabled = False
        previewSCREEN.Visible = False

        dialog_WIDTH.ShowDialog()
        ' Mono raises Shown only once for a form, so each showing gets a new default instance.
        dialog_WIDTH.Dispose()
        TMdisplay.Enabled = True
        previewSCREEN.Visible = True

        ' A new width changes the estimated output size, but only in target-size mode.
        If MOVIE(c).CONVERSION_MODE = "SIZE" Then EstimateSize()

        previewSCREEN.Focus()

    End Sub

    Private Sub pAR_LESS_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pAR_LESS.MouseDown
        ' MouseDown moves the button one pixel left and one down to look pressed; MouseClick and
        ' MouseLeave move it back to 161, 20.
        pAR_LESS.Left = 160
        pAR_LESS.Top = 21
    End Sub

    Private Sub pAR_LESS_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pAR_LESS.MouseClick
        pAR_LESS.Left = 161
        pAR_LESS.Top = 20
        ' Each click shrinks the height by 8, and no step is taken once the preview is below 129
        ' pixels.
        If previewSCREEN.Height < 129 Then Exit Sub
        MOVIE(c).SCREEN_HEIGHT -= 8
        MOVIE_SIZE_LOCATION(0, 0, MOVIE(c).SCREEN_WIDTH, MOVIE(c).SCREEN_HEIGHT)
        previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT
        previewSCREEN.Top = ((previewBG.Top + 288) - (MOVIE(c).SCREEN_HEIGHT / 2))
    End Sub

    Private Sub pAR_LESS_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pAR_LESS.MouseLeave
        pAR_LESS.Left = 161
        pAR_LESS.Top = 20
    End Sub

    Private Sub pAR_MORE_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pAR_MORE.MouseDown
        pAR_MORE.Left = 180
        pAR_MORE.Top = 21
    End Sub

    Private Sub pAR_MORE_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pAR_MORE.MouseClick
        pAR_MORE.Left = 181
        pAR_MORE.Top = 20
        ' Each click grows the height by 8, and no step is taken once the preview is taller than
        ' 575 pixels.
        If previewSCREEN.Height > 575 Then Exit Sub
        MOVIE(c).SCREEN_HEIGHT += 8
        MOVIE_SIZE_LOCATION(0, 0, MOVIE(c).SCREEN_WIDTH, MOVIE(c).SCREEN_HEIGHT)
        previewSCREEN.Height = MOVIE(c).SCREEN_HEIGHT
        previewSCREEN.Top = ((previewBG.Top + 288) - (MOVIE(c).SCREEN_HEIGHT / 2))
    End Sub

    Private Sub pAR_MORE_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pAR_MORE.MouseLeave
        pAR_MORE.Left = 181
        pAR_MORE.Top = 20
    End Sub

    Private Sub pCUT_H_LESS_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pCUT_H_LESS.MouseDown
        If MovieLoaded = False Then Exit Sub
        pCUT_H_LESS.Left = 160
        pCUT_H_LESS.Top = 16
    End Sub

    Private Sub pCUT_H_LESS_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pCUT_H_LESS.MouseClick
        If MovieLoaded = False Then Exit Sub
        pCUT_H_LESS.Left = 161
        pCUT_H_LESS.Top = 15
        ' The horizontal cut changes in steps of 4 and never goes below 0 when it starts at a
        ' multiple of 4.
        If MOVIE(c).SCREEN_CUT_HORIZONTAL < 4 Then Exit Sub
        MOVIE(c).SCREEN_CUT_HORIZONTAL -= 4
        UpdatePreview()
        lTrimH.Text = MOVIE(c).SCREEN_CUT_HORIZONTAL
    End Sub

    Private Sub pCUT_H_LESS_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pCUT_H_LESS.MouseLeave
        If MovieLoaded = False Then Exit Sub
        pCUT_H_LESS.Left = 161
        pCUT_H_LESS.Top = 15
    End Sub

    Private Sub pCUT_H_MORE_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pCUT_H_MORE.MouseDown
        If MovieLoaded = False Then Exit Sub
        pCUT_H_MORE.Left = 180
        pCUT_H_MORE.Top = 16
    End Sub

    Private Sub pCUT_H_MORE_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pCUT_H_MORE.MouseClick
        If MovieLoaded = False Then Exit Sub
        pCUT_H_MORE.Left = 181
        pCUT_H_MORE.Top = 15
        ' The limit is checked before adding, so 28 can still step to 32, and from 32 the check
        ' stops any further increase.
        If MOVIE(c).SCREEN_CUT_HORIZONTAL > 28 Then Exit Sub
        MOVIE(c).SCREEN_CUT_HORIZONTAL += 4
        UpdatePreview()
        lTrimH.Text = MOVIE(c).SCREEN_CUT_HORIZONTAL
    End Sub

    Private Sub pCUT_H_MORE_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pCUT_H_MORE.MouseLeave
        If MovieLoaded = False Then Exit Sub
        pCUT_H_MORE.Left = 181
        pCUT_H_MORE.Top = 15
    End Sub

    Private Sub pCUT_V_LESS_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pCUT_V_LESS.MouseDown
        If MovieLoaded = False Then Exit Sub
        pCUT_V_LESS.Left = 160
        pCUT_V_LESS.Top = 37
    End Sub

    Private Sub pCUT_V_LESS_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pCUT_V_LESS.MouseClick
        If MovieLoaded = False Then Exit Sub
        pCUT_V_LESS.Left = 161
        pCUT_V_LESS.Top = 36
        ' The vertical cut follows the same 4-pixel steps and the same range of 0 to 32 as the
        ' horizontal cut.
        If MOVIE(c).SCREEN_CUT_VERTICAL < 4 Then Exit Sub
        MOVIE(c).SCREEN_CUT_VERTICAL -= 4
        UpdatePreview()
        lTrimV.Text = MOVIE(c).SCREEN_CUT_VERTICAL
    End Sub

    Private Sub pCUT_V_LESS_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pCUT_V_LESS.MouseLeave
        If MovieLoaded = False Then Exit Sub
        pCUT_V_LESS.Left = 161
        pCUT_V_LESS.Top = 36
    End Sub

    Private Sub pCUT_V_MORE_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pCUT_V_MORE.MouseDown
        If MovieLoaded = False Then Exit Sub
        pCUT_V_MORE.Left = 180
        pCUT_V_MORE.Top = 37
    End Sub

    Private Sub pCUT_V_MORE_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pCUT_V_MORE.MouseClick
        If MovieLoaded = False Then Exit Sub
        pCUT_V_MORE.Left = 181
        pCUT_V_MORE.Top = 36
        If MOVIE(c).SCREEN_CUT_VERTICAL > 28 Then Exit Sub
        MOVIE(c).SCREEN_CUT_VERTICAL += 4
        UpdatePreview()
        lTrimV.Text = MOVIE(c).SCREEN_CUT_VERTICAL
    End Sub

    Private Sub pCUT_V_MORE_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles pCUT_V_MORE.MouseLeave
        If MovieLoaded = False Then Exit Sub
        pCUT_V_MORE.Left = 181
        pCUT_V_MORE.Top = 36
    End Sub

    Private Sub checkINTERLACED_Click(ByVal sender As Object, ByVal e As EventArgs) Handles checkINTERLACED.Click

        checkINTERLACED.Refresh()
        previewSCREEN.Focus()
        Thread.Sleep(100)
        Application.DoEvents()

        ' Sets the deinterlace flag from the box, then asks TRY_DEINT_FILM; any answer other than
        ' Yes clears the flag, the box and the message.
        If checkINTERLACED.Checked = False Then
            MOVIE(c).FILTER_DEINTERLACE = False
            labelDEINTMESSAGE.Visible = False
        End If

        If checkINTERLACED.Checked = True Then MOVIE(c).FILTER_DEINTERLACE = True

        If TRY_DEINT_FILM() <> DialogResult.Yes Then

            MOVIE(c).FILTER_DEINTERLACE = False
            labelDEINTMESSAGE.Visible = False
            checkINTERLACED.Checked = False

        Else
            UpdatePreview()

            ' The message is shown only when deinterlacing is on with the MOSTLYFILM or MOSTLYNTSC method.
            If MOVIE(c).FILTER_DEINTERLACE = True AndAlso (DEINTMESSAGE = DEINT.MOSTLYFILM Or DEINTMESSAGE = DEINT.MOSTLYNTSC) Then labelDEINTMESSAGE.Visible = True

        End If
    End Sub

    Private Sub tbSMOOTH_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tbSMOOTH.MouseUp

        If MovieLoaded = False Then Exit Sub

        tbSMOOTH.Refresh()
        previewSCREEN.Focus()
        Thread.Sleep(100)
        Application.DoEvents()

        ' Slider positions 0 to 4 map to -40, -20, 0, 20 and 40; any other value is treated as the
        ' middle, and the slider snaps back to 2.
        Select Case tbSMOOTH.Value
            Case 0 : MOVIE(c).FILTER_SMOOTH = -40
            Case 1 : MOVIE(c).FILTER_SMOOTH = -20
            Case 3 : MOVIE(c).FILTER_SMOOTH = 20
            Case 4 : MOVIE(c).FILTER_SMOOTH = 40
            Case Else
                MOVIE(c).FILTER_SMOOTH = 0
                tbSMOOTH.Value = 2
        End Select

        My.Settings.FILTER_SMOOTH = MOVIE(c).FILTER_SMOOTH

        UpdatePreview()

    End Sub

    Private Sub tbAUTOCROP_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tbAUTOCROP.MouseUp

        If MovieLoaded = False Then Exit Sub

        tbAUTOCROP.Refresh()
        previewSCREEN.Focus()
        Thread.Sleep(100)
        Application.DoEvents()

        ' Autocrop positions 0 to 4 give 8, 16, 32, 48 and 64, with the middle value 32 as the
        ' fallback, and the width dialog is then shown again as it is for a width change.
        Select Case tbAUTOCROP.Value
            Case 0 : MOVIE(c).FILTER_AUTOCROP = 8
            Case 1 : MOVIE(c).FILTER_AUTOCROP = 16
            Case 3 : MOVIE(c).FILTER_AUTOCROP = 48
            Case 4 : MOVIE(c).FILTER_AUTOCROP = 64
            Case Else
                MOVIE(c).FILTER_AUTOCROP = 32
                tbAUTOCROP.Value = 2
        End Select

        My.Settings.FILTER_AUTOCROP = MOVIE(c).FILTER_AUTOCROP

        TMdisplay.Enabled = False
        previewSCREEN.Visible = False

        dialog_WIDTH.ShowDialog()
        ' Mono raises Shown only once for a form, so each showing gets a new default instance.
        dialog_WIDTH.Dispose()
        TMdisplay.Enabled = True
        previewSCREEN.Visible = True

        If MOVIE(c).CONVERSION_MODE = "SIZE" Then EstimateSize()

        previewSCREEN.Focus()

    End Sub

    Private Sub radioXVID_Click(ByVal sender As Object, ByVal e As EventArgs) Handles radioXVID.Click
        previewSCREEN.Focus()
        ' Click can fire without the radio being checked, so the codec is stored only when it is
        ' checked; in size mode the bitrate, not the size, is re-estimated.
        If radioXVID.Checked = True Then
            MOVIE(c).VIDEO_FOURCC = "XVID"
            My.Settings.VIDEO_FOURCC = "XVID"
            If MOVIE(c).CONVERSION_MODE = "SIZE" Then EstimateBitrate()
        End If

    End Sub

    Private Sub radioDIVX_Click(ByVal sender As Object, ByVal e As EventArgs) Handles radioDIVX.Click
        previewSCREEN.Focus()
        If radioDIVX.Checked = True Then
            MOVIE(c).VIDEO_FOURCC = "DIVX"
            My.Settings.VIDEO_FOURCC = "DIVX"
            If MOVIE(c).CONVERSION_MODE = "SIZE" Then EstimateBitrate()
        End If

    End Sub

    Private Sub checkHQ_Click(ByVal sender As Object, ByVal e As EventArgs) Handles checkHQ.Click
        checkHQ.Refresh()
        previewSCREEN.Focus()
        Thread.Sleep(100)
        Application.DoEvents()

        If checkHQ.Checked = True Then
            MOVIE(c).HQ = True
        Else
            MOVIE(c).HQ = False
        End If

        ' The HQ choice goes both to the current movie and to the saved settings.
        My.Settings.HQ = MOVIE(c).HQ
    End Sub

    Private Sub checkDELETE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles checkDELETE.Click
        checkDELETE.Refresh()
        previewSCREEN.Focus()
        Thread.Sleep(100)
        Application.DoEvents()

        ' This option is kept only in My.Settings, not on MOVIE(c).
        If checkDELETE.Checked = True Then
            My.Settings.DELETE_TEMP = True
        Else
            My.Settings.DELETE_TEMP = False
        End If
    End Sub

    ''' <summary>
    ''' Only repaints and refocuses; no shutdown state is stored by this handler.
    ''' </summary>
    Private Sub checkSHUTDOWN_Click(ByVal sender As Object, ByVal e As EventArgs) Handles checkSHUTDOWN.Click
        checkSHUTDOWN.Refresh()
        previewSCREEN.Focus()
        Thread.Sleep(100)
        Application.DoEvents()
    End Sub

    Private Sub tbPOSITION_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tbPOSITION.MouseUp

        If MovieLoaded = False Then Exit Sub

        tbPOSITION.Refresh()
        previewSCREEN.Focus()
        Thread.Sleep(100)
        Application.DoEvents()

        ' The slider value is in milliseconds; a value at or past the movie length seeks to 100 ms
        ' before the end instead, and playback is started again only when the status reports
        ' "STOPPED".
        If tbPOSITION.Value < MOVIE(c).LENGTH Then
            MOVIE_SET_POSITION_MS(tbPOSITION.Value)
            If MOVIE_STATUS() = "STOPPED" Then MOVIE_PLAY()
        Else
            MOVIE_SET_POSITION_MS(MOVIE(c).LENGTH - 100)
        End If
    End Sub

End Class
