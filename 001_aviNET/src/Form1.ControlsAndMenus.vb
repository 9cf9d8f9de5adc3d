' Puts the main form into one of four states (loading, idle, preview, converting) by switching the
' enabled and visible flags of its buttons, group boxes, panels and menus. It also handles the
' preview and batch menus, the tray icon and the job tooltips. Everything here shares the job
' count c and the MOVIE array: queued jobs sit at MOVIE(0) to MOVIE(c - 1), and listBATCH item n
' describes MOVIE(n). Every batch edit must therefore move list items and MOVIE entries together.
' The loading, idle and convert states stop the display timer and close the movie before
' resetting, while the preview state expects MOVIE(c) to be filled already.
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Environment

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Control Enabling - By State"

    ''' <summary>
    ''' Locks the whole form: no buttons, batch list, settings groups or Convert, Batch and Preview
    ''' menus are usable, and every movie readout is cleared.
    ''' </summary>
    Private Sub CONTROLS_LOADING()
        ' The display timer is stopped and MovieLoaded cleared before MOVIE_CLOSE_ALL, so no tick
        ' or handler started during the DoEvents calls sees a movie flagged as loaded while it is
        ' being closed.
        TMdisplay.Enabled = False
        MovieLoaded = False
        ' The short sleep plus DoEvents lets queued window messages run before the movie is
        ' closed, and again after it, before the controls are reset.
        Threading.Thread.Sleep(10)
        Application.DoEvents()
        MOVIE_CLOSE_ALL()
        Threading.Thread.Sleep(10)
        Application.DoEvents()
        TabControl1.SelectedIndex = 0
        panelPROGRESS.Visible = False
        previewSCREEN.Visible = False
        previewBG.Visible = True
        ListBox1.Visible = False
        tbPOSITION.Value = 0
        lTIME.Text = "0:00:00"
        ' With Option Strict off, the integer 0 is implicitly converted to the text "0".
        lTrimH.Text = 0
        lTrimV.Text = 0
        ' Both critical flags are cleared in every state method, so an earlier failed or stopped
        ' run does not carry into the new state.
        CRITICAL_ERROR = False
        CRITICAL_STOP = False
        bIN.Enabled = False
        bOUT.Enabled = False
        bSTART.Enabled = False
        bADD.Enabled = False
        bLOAD.Enabled = False
        bSAVE.Enabled = False
        listBATCH.Enabled = False
        ' Setting SelectedIndex to -1 clears the selection, so no stale job is highlighted or
        ' edited.
        listBATCH.SelectedIndex = -1
        textMPG.Text = String.Empty
        textMPG.Enabled = False
        textAVI.Text = String.Empty
        textAVI.Enabled = False
        comboSIZE.Enabled = False
        textSIZE.Enabled = False
        comboBITRATE.Enabled = False
        textBITRATE.Enabled = False
        comboQUANT.Enabled = False
        textQUANT.Enabled = False
        comboAUDIO.Enabled = False
        textAUDIO.Enabled = False
        comboAUDIOTYPE.Enabled = False
        textAUDIOTYPE.Enabled = False
        comboSUBS.Enabled = False
        comboSUBSTYPE.Enabled = False
        ' The movie info panels are shown and the status label hidden; CONTROLS_CONVERT does the
        ' opposite.
        labelDISPLAY.Visible = False
        pTYPE.Visible = True
        pSIZE.Visible = True
        pDAR.Visible = True
        pQF.Visible = True
        pLENGTH.Visible = True
        TLP_DISPLAY.Visible = False
        lTYPE.Text = String.Empty
        lSIZE.Text = String.Empty
        lDAR.Text = String.Empty
        lQF.Text = String.Empty
        lLENGTH.Text = String.Empty
        labelDEINTMESSAGE.Visible = False
        labelHDTV.Visible = False
        gbSIZE.Enabled = False
        gbCUT.Enabled = False
        gbFILTERS.Enabled = False
        gbCODEC.Enabled = False
        gbMISC.Enabled = False
        tbPOSITION.Enabled = False
        lTIME.Enabled = False
        MenuConvert.Enabled = False
        MenuBatch.Enabled = False
        MenuPreview.Enabled = False
    End Sub

    ''' <summary>
    ''' Does the same reset as CONTROLS_LOADING, but leaves bIN, bLOAD and the batch list usable so
    ''' a new movie or a saved batch can be opened. It also enables start, save, the misc group and
    ''' the batch menu according to how many jobs c holds.
    ''' </summary>
    Private Sub CONTROLS_IDLE()
        TMdisplay.Enabled = False
        MovieLoaded = False
        Threading.Thread.Sleep(10)
        Application.DoEvents()
        MOVIE_CLOSE_ALL()
        Threading.Thread.Sleep(10)
        Application.DoEvents()
        TabControl1.SelectedIndex = 0
        panelPROGRESS.Visible = False
        previewSCREEN.Visible = False
        previewBG.Visible = True
        ListBox1.Visible = False
        tbPOSITION.Value = 0
        lTIME.Text = "0:00:00"
        lTrimH.Text = 0
        lTrimV.Text = 0
        CRITICAL_ERROR = False
        CRITICAL_STOP = False
        bIN.Enabled = True
        bOUT.Enabled = False
        bSTART.Enabled = False
        bADD.Enabled = False
        bLOAD.Enabled = True
        bSAVE.Enabled = False

        ' c is the number of queued jobs, so start and save become available only once at least
        ' one job exists.
        If c <> 0 Then
            bSTART.Enabled = True
            bSAVE.Enabled = True
        End If

        listBATCH.Enabled = True
        listBATCH.SelectedIndex = -1
        textMPG.Text = String.Empty
        textMPG.Enabled = False
        textAVI.Text = String.Empty
        textAVI.Enabled = False
        comboSIZE.Enabled = False
        textSIZE.Enabled = False
        comboBITRATE.Enabled = False
        textBITRATE.Enabled = False
        comboQUANT.Enabled = False
        textQUANT.Enabled = False
        comboAUDIO.Enabled = False
        textAUDIO.Enabled = False
        comboAUDIOTYPE.Enabled = False
        textAUDIOTYPE.Enabled = False
        comboSUBS.Enabled = False
        comboSUBSTYPE.Enabled = False
        labelDISPLAY.Visible = False
        pTYPE.Visible = True
        pSIZE.Visible = True
        pDAR.Visible = True
        pQF.Visible = True
        pLENGTH.Visible = True
        TLP_DISPLAY.Visible = False
        lTYPE.Text = String.Empty
        lSIZE.Text = String.Empty
        lDAR.Text = String.Empty
        lQF.Text = String.Empty
        lLENGTH.Text = String.Empty
        labelDEINTMESSAGE.Visible = False
        labelHDTV.Visible = False
        gbSIZE.Enabled = False
        gbCUT.Enabled = False
        gbFILTERS.Enabled = False
        gbCODEC.Enabled = False
        gbMISC.Enabled = False

        ' The misc group stays usable whenever jobs are queued, even with no movie open.
        If c <> 0 Then
            gbMISC.Enabled = True
        End If

        tbPOSITION.Enabled = False
        lTIME.Enabled = False
        MenuConvert.Enabled = True
        MenuConvert_MINIMISE.Enabled = True
        MenuConvert_ABOUT.Enabled = True
        MenuPreview.Enabled = False
        MenuPreview_PLAY.Enabled = False
        MenuPreview_PAUSE.Enabled = False
        MenuPreview_ADVANCED.Enabled = False
        MenuPreview_RATIO.Enabled = False
        MenuPreview_MAX.Enabled = False
        MenuPreview_MIN.Enabled = False
        MenuPreview_MUTE.Enabled = False
        MenuPreview_ABOUT.Enabled = False

        ' The batch menu follows the job count. With c = 0 it is fully disabled. With c = 1 only
        ' Delete is enabled, since a single job has nowhere to move. With c = 3 Up, Delete and
        ' Down are all enabled. The same table is repeated in CONTROLS_PREVIEW and
        ' MenuBatch_DELETE_Click.
        Select Case c
            Case 0
                MenuBatch.Enabled = False
                MenuBatch_UP.Enabled = False
                MenuBatch_DELETE.Enabled = False
                MenuBatch_DOWN.Enabled = False
            Case 1
                MenuBatch.Enabled = True
                MenuBatch_UP.Enabled = False
                MenuBatch_DELETE.Enabled = True
                MenuBatch_DOWN.Enabled = False
            Case Else
                MenuBatch.Enabled = True
                MenuBatch_UP.Enabled = True
                MenuBatch_DELETE.Enabled = True
                MenuBatch_DOWN.Enabled = True
        End Select

    End Sub

    ''' <summary>
    ''' Enables the editing controls for the movie in MOVIE(c). Unlike the other state methods, it
    ''' neither stops the timer nor closes the movie, and it sets MovieLoaded only at the end. The
    ''' audio and subtitle combos and their text boxes are not touched, so they keep whatever state
    ''' other code gave them.
    ''' </summary>
    Private Sub CONTROLS_PREVIEW()

        bIN.Enabled = True
        bOUT.Enabled = True
        bSTART.Enabled = False
        bADD.Enabled = True
        bLOAD.Enabled = True
        bSAVE.Enabled = False

        ' As in CONTROLS_IDLE, start and save depend on there being at least one queued job, not
        ' on the previewed movie.
        If c <> 0 Then
            bSTART.Enabled = True
            bSAVE.Enabled = True
        End If

        listBATCH.Enabled = True
        listBATCH.SelectedIndex = -1
        textMPG.Enabled = True
        textAVI.Enabled = True
        CRITICAL_ERROR = False
        CRITICAL_STOP = False
        comboSIZE.Enabled = True
        textSIZE.Enabled = True
        comboBITRATE.Enabled = True
        ' The bitrate and quant text boxes start disabled even though their combos are enabled.
        textBITRATE.Enabled = False
        comboQUANT.Enabled = True
        textQUANT.Enabled = False
        labelDISPLAY.Visible = False
        pTYPE.Visible = True
        pSIZE.Visible = True
        pDAR.Visible = True
        pQF.Visible = True
        pLENGTH.Visible = True
        TLP_DISPLAY.Visible = True

        ' MOVIE(c) is the slot after the queued jobs, which holds the movie being previewed. The
        ' deinterlace message is shown only for MOSTLYFILM or MOSTLYNTSC. For any other value with
        ' deinterlacing on, the label keeps whatever visibility it already had.
        If MOVIE(c).FILTER_DEINTERLACE Then
            If DEINTMESSAGE = DEINT.MOSTLYFILM Or DEINTMESSAGE = DEINT.MOSTLYNTSC Then
                labelDEINTMESSAGE.Visible = True
            End If
        Else
            labelDEINTMESSAGE.Visible = False
        End If

        ' Any picture width of 1280 or more shows the HDTV label (1280 shows it). A narrower width
        ' such as 720 leaves the label as it was, so it is not hidden here.
        If MOVIE(c).INDEX_PICTURESIZE_X > 1279 Then
            labelHDTV.Visible = True
        End If

        gbSIZE.Enabled = True
        gbCUT.Enabled = True
        gbFILTERS.Enabled = True
        gbCODEC.Enabled = True
        gbMISC.Enabled = True
        tbPOSITION.Enabled = True
        lTIME.Enabled = True
        MenuConvert.Enabled = True
        MenuConvert_MINIMISE.Enabled = True
        MenuConvert_ABOUT.Enabled = True
        MenuPreview.Enabled = True
        ' Play starts disabled and Pause enabled; the Play and Pause click handlers then swap
        ' these two flags.
        MenuPreview_PLAY.Enabled = False
        MenuPreview_PAUSE.Enabled = True
        MenuPreview_ADVANCED.Enabled = True

        ' Only the exact string "16:9" offers forcing to 4:3. Every other value, including an
        ' empty string, offers forcing 4:3 to 16:9.
        Select Case MOVIE(c).INDEX_ASPECTRATIO
            Case "16:9"
                MenuPreview_RATIO.Text = "Force 16:9 input to 4:3"
            Case Else
                MenuPreview_RATIO.Text = "Force 4:3 input to 16:9"
        End Select
        MenuPreview_RATIO.Enabled = True

        ' The three volume items are enabled only when the movie has audio.
        If MOVIE(c).AUDIO_PRESENT Then
            MenuPreview_MAX.Enabled = True
            MenuPreview_MIN.Enabled = True
            MenuPreview_MUTE.Enabled = True
        Else
            MenuPreview_MAX.Enabled = False
            MenuPreview_MIN.Enabled = False
            MenuPreview_MUTE.Enabled = False
        End If

        MenuPreview_ABOUT.Enabled = True

        Select Case c
            Case 0
                MenuBatch.Enabled = False
                MenuBatch_UP.Enabled = False
                MenuBatch_DELETE.Enabled = False
                MenuBatch_DOWN.Enabled = False
            Case 1
                MenuBatch.Enabled = True
                MenuBatch_UP.Enabled = False
                MenuBatch_DELETE.Enabled = True
                MenuBatch_DOWN.Enabled = False
            Case Else
                MenuBatch.Enabled = True
                MenuBatch_UP.Enabled = True
                MenuBatch_DELETE.Enabled = True
                MenuBatch_DOWN.Enabled = True
        End Select

        ' Tab 1 shows the preview. MovieLoaded is set last, after every control is configured.
        TabControl1.SelectedIndex = 1
        panelPROGRESS.Visible = False
        previewBG.Visible = True
        previewSCREEN.Visible = True
        ListBox1.Visible = False
        MovieLoaded = True

    End Sub

    ''' <summary>
    ''' Resets the form like CONTROLS_LOADING for the length of a conversion, with three
    ''' differences: the status label replaces the info panels, the misc group stays enabled, and
    ''' the Convert menu stays enabled. The Convert submenu items are not set here, so they keep
    ''' their earlier enabled state.
    ''' </summary>
    Private Sub CONTROLS_CONVERT()
        TMdisplay.Enabled = False
        MovieLoaded = False
        Threading.Thread.Sleep(10)
        Application.DoEvents()
        MOVIE_CLOSE_ALL()
        Threading.Thread.Sleep(10)
        Application.DoEvents()
        TabControl1.SelectedIndex = 0
        panelPROGRESS.Visible = False
        previewSCREEN.Visible = False
        previewBG.Visible = True
        ListBox1.Visible = False
        tbPOSITION.Value = 0
        lTIME.Text = "0:00:00"
        lTrimH.Text = 0
        lTrimV.Text = 0
        CRITICAL_ERROR = False
        CRITICAL_STOP = False
        bIN.Enabled = False
        bOUT.Enabled = False
        bSTART.Enabled = False
        bADD.Enabled = False
        bLOAD.Enabled = False
        bSAVE.Enabled = False
        listBATCH.Enabled = False
        listBATCH.SelectedIndex = -1
        textMPG.Text = String.Empty
        textMPG.Enabled = False
        textAVI.Text = String.Empty
        textAVI.Enabled = False
        comboSIZE.Enabled = False
        textSIZE.Enabled = False
        comboBITRATE.Enabled = False
        textBITRATE.Enabled = False
        comboQUANT.Enabled = False
        textQUANT.Enabled = False
        comboAUDIO.Enabled = False
        textAUDIO.Enabled = False
        comboAUDIOTYPE.Enabled = False
        textAUDIOTYPE.Enabled = False
        comboSUBS.Enabled = False
        comboSUBSTYPE.Enabled = False
        labelDISPLAY.Visible = True
        pTYPE.Visible = False
        pSIZE.Visible = False
        pDAR.Visible = False
        pQF.Visible = False
        pLENGTH.Visible = False
        TLP_DISPLAY.Visible = False
        lTYPE.Text = String.Empty
        lSIZE.Text = String.Empty
        lDAR.Text = String.Empty
        lQF.Text = String.Empty
        lLENGTH.Text = String.Empty
        labelDEINTMESSAGE.Visible = False
        labelHDTV.Visible = False
        gbSIZE.Enabled = False
        gbCUT.Enabled = False
        gbFILTERS.Enabled = False
        gbCODEC.Enabled = False
        gbMISC.Enabled = True
        tbPOSITION.Enabled = False
        lTIME.Enabled = False
        MenuConvert.Enabled = True
        MenuPreview.Enabled = False
        MenuBatch.Enabled = False

    End Sub

#End Region

#Region "Control Event Handlers - Menus etc..."

    ''' <summary>
    ''' The tooltip shows the full input path of the previewed movie, built by joining folder and
    ''' file name.
    ''' </summary>
    Private Sub textMPG_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles textMPG.MouseHover
        ToolTip1.ToolTipTitle = "Input File"
        ToolTip1.SetToolTip(textMPG, MOVIE(c).INPUT_FOLDER + MOVIE(c).INPUT_FILE_MPG)
    End Sub

    ''' <summary>
    ''' The output path comes from the same MOVIE(c) entry as the input tooltip.
    ''' </summary>
    Private Sub textAVI_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles textAVI.MouseHover
        ToolTip1.ToolTipTitle = "Output File"
        ToolTip1.SetToolTip(textAVI, MOVIE(c).OUTPUT_FOLDER + MOVIE(c).OUTPUT_FILE_AVI)
    End Sub

    ''' <summary>
    ''' The click is ignored unless MOVIE_STATUS returns exactly "PAUSED". Play is disabled before
    ''' playback resumes and Pause enabled after, so only one of the two items is usable at a time.
    ''' </summary>
    Private Sub MenuPreview_PLAY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPreview_PLAY.Click
        If MOVIE_STATUS() <> "PAUSED" Then
            Exit Sub
        Else
            MenuPreview_PLAY.Enabled = False
            MOVIE_PLAY()
            MenuPreview_PAUSE.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the Play handler: it acts only when the status is exactly "PLAYING", then leaves
    ''' Play as the only usable item.
    ''' </summary>
    Private Sub MenuPreview_PAUSE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPreview_PAUSE.Click
        If MOVIE_STATUS() <> "PLAYING" Then
            Exit Sub
        Else
            MenuPreview_PAUSE.Enabled = False
            MOVIE_PAUSE()
            MenuPreview_PLAY.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The display timer is stopped and the preview hidden while the modal ratio dialog is open,
    ''' then both are restored once it closes.
    ''' </summary>
    Private Sub MenuPreview_RATIO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPreview_RATIO.Click
        TMdisplay.Enabled = False
        previewSCREEN.Refresh()
        previewSCREEN.Visible = False

        dialog_RATIO.ShowDialog()
        ' Mono raises Shown only once for a form, so each showing gets a new default instance.
        dialog_RATIO.Dispose()

        TMdisplay.Enabled = True
        previewSCREEN.Visible = True

        ' The size estimate is recalculated only in SIZE mode; bitrate and quant jobs skip it.
        ' Focus is then returned to the preview.
        If MOVIE(c).CONVERSION_MODE = "SIZE" Then EstimateSize()
        previewSCREEN.Focus()
    End Sub

    ''' <summary>
    ''' Each volume item stores its level in the settings and then applies that same value: 1000 for
    ''' max, 250 for min, 0 for mute.
    ''' </summary>
    Private Sub MenuPreview_MAX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPreview_MAX.Click
        My.Settings.VOLUME = 1000
        MOVIE_SET_VOLUME(My.Settings.VOLUME)
    End Sub

    Private Sub MenuPreview_MIN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPreview_MIN.Click
        My.Settings.VOLUME = 250
        MOVIE_SET_VOLUME(My.Settings.VOLUME)
    End Sub

    Private Sub MenuPreview_MUTE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPreview_MUTE.Click
        My.Settings.VOLUME = 0
        MOVIE_SET_VOLUME(My.Settings.VOLUME)
    End Sub

    Private Sub MenuPreview_ABOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPreview_ABOUT.Click
        dialog_ABOUT.ShowDialog()
    End Sub

    ''' <summary>
    ''' With nothing selected, all tooltips are removed, so job details from an earlier selection
    ''' are not shown for the empty list.
    ''' </summary>
    Private Sub listBATCH_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBATCH.MouseEnter
        Select Case listBATCH.SelectedItems.Count
            Case 0
                ToolTip1.RemoveAll()
        End Select

    End Sub

    ''' <summary>
    ''' On a left click, builds a multi-line summary of the selected job and sets it as the list's
    ''' tooltip. The list index is used directly as the MOVIE index, which relies on the list and
    ''' the array staying in the same order. An empty list or no selection exits at once.
    ''' </summary>
    Private Sub listBATCH_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles listBATCH.MouseUp

        Dim tempSTRING As String

        If listBATCH.Items.Count = 0 Then Exit Sub
        If listBATCH.SelectedItems.Count = 0 Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then
            tempSTRING = Environment.NewLine
            tempSTRING = tempSTRING + "Input: " + _
                  MOVIE(listBATCH.SelectedIndex).INPUT_FOLDER + _
                  MOVIE(listBATCH.SelectedIndex).INPUT_FILE_MPG
            tempSTRING = tempSTRING + Environment.NewLine
            tempSTRING = tempSTRING + "Output: " + _
                  MOVIE(listBATCH.SelectedIndex).OUTPUT_FOLDER + _
                  MOVIE(listBATCH.SelectedIndex).OUTPUT_FILE_AVI
            tempSTRING = tempSTRING + Environment.NewLine
            tempSTRING = tempSTRING + Environment.NewLine
            tempSTRING = tempSTRING + "Codec: " + _
                  MOVIE(listBATCH.SelectedIndex).VIDEO_FOURCC
            tempSTRING = tempSTRING + Environment.NewLine

            ' A conversion mode other than SIZE, BITRATE or QUANT adds nothing but the line break
            ' that follows. QUANT shows the raw value without a quality factor.
            Select Case MOVIE(listBATCH.SelectedIndex).CONVERSION_MODE
                Case "SIZE"
                    tempSTRING = tempSTRING + "Size: " + _
                          MOVIE(listBATCH.SelectedIndex).VIDEO_SIZE.ToString + _
                          "MB (" + _
                          MOVIE(listBATCH.SelectedIndex).QUALITY_FACTOR + _
                          ")"
                Case "BITRATE"
                    tempSTRING = tempSTRING + "Bitrate: " + _
                          MOVIE(listBATCH.SelectedIndex).VIDEO_BITRATE.ToString + _
                          "Kbps (" + _
                          MOVIE(listBATCH.SelectedIndex).QUALITY_FACTOR + _
                          ")"
                Case "QUANT"
                    tempSTRING = tempSTRING + "Quant: " + _
                          MOVIE(listBATCH.SelectedIndex).VIDEO_QUANT
            End Select
            tempSTRING = tempSTRING + Environment.NewLine
            ' The aspect figure is width divided by height, formatted to two decimals. For
            ' example, 720x576 gives 1.25 and 640x480 gives 1.33. Replace turns a comma decimal
            ' separator from the current culture into a dot.
            tempSTRING = tempSTRING + "Dimensions: " + _
                  MOVIE(listBATCH.SelectedIndex).SCREEN_WIDTH.ToString + "x" + _
                  MOVIE(listBATCH.SelectedIndex).SCREEN_HEIGHT.ToString + _
                  " (" + _
                  CDbl(MOVIE(listBATCH.SelectedIndex).SCREEN_WIDTH / _
                  MOVIE(listBATCH.SelectedIndex).SCREEN_HEIGHT).ToString("0.#0").Replace(",", ".") + ":1)"
            tempSTRING = tempSTRING + Environment.NewLine

            If MOVIE(listBATCH.SelectedIndex).AUDIO_PRESENT Then
                ' AUDIO_AC3 chooses the label, and the bitrate is shown the same way for both.
                Select Case MOVIE(listBATCH.SelectedIndex).AUDIO_AC3
                    Case False
                        tempSTRING = tempSTRING + "Audio MP3 (" & _
                        MOVIE(listBATCH.SelectedIndex).AUDIO_BITRATE & _
                        "Kbps)"
                    Case True
                        tempSTRING = tempSTRING + "Audio AC3 (" & _
                        MOVIE(listBATCH.SelectedIndex).AUDIO_BITRATE & _
                        "Kbps)"
                End Select
            Else
                tempSTRING = tempSTRING + "No Audio"
            End If
            tempSTRING = tempSTRING + Environment.NewLine


            ' Subtitles take priority over closed captions, and both use SUBS_TYPE for the suffix.
            ' A SUBS_TYPE other than NORM, FORCE or EXT adds no text, only the line break.
            If MOVIE(listBATCH.SelectedIndex).SUBS_PRESENT Then
                Select Case MOVIE(listBATCH.SelectedIndex).SUBS_TYPE
                    Case "NORM"
                        tempSTRING = tempSTRING + "Subtitles Present (Normal)"
                    Case "FORCE"
                        tempSTRING = tempSTRING + "Subtitles Present (Forced)"
                    Case "EXT"
                        tempSTRING = tempSTRING + "Subtitles Present (External)"
                End Select
            Else
                If MOVIE(listBATCH.SelectedIndex).SUBS_CC Then
                    Select Case MOVIE(listBATCH.SelectedIndex).SUBS_TYPE
                        Case "NORM"
                            tempSTRING = tempSTRING + "Closed Captions Present (Normal)"
                        Case "FORCE"
                            tempSTRING = tempSTRING + "Closed Captions Present (Forced)"
                        Case "EXT"
                            tempSTRING = tempSTRING + "Closed Captions Present (External)"
                    End Select
                Else
                    tempSTRING = tempSTRING + "No Subtitles"
                End If
            End If
            tempSTRING = tempSTRING + Environment.NewLine

            If MOVIE(listBATCH.SelectedIndex).HQ Then
                tempSTRING = tempSTRING + "Higher Quality Encode (Slower)"
            ElseIf MOVIE(listBATCH.SelectedIndex).HQ = False Then
                tempSTRING = tempSTRING + "Normal Encode"
            End If
            tempSTRING = tempSTRING + Environment.NewLine

            If MOVIE(listBATCH.SelectedIndex).FILTER_DEINTERLACE Then
                tempSTRING = tempSTRING + "Deinterlace Selected"
            ElseIf MOVIE(listBATCH.SelectedIndex).FILTER_DEINTERLACE = False Then
                tempSTRING = tempSTRING + "No User Deinterlacing"
            End If
            tempSTRING = tempSTRING + Environment.NewLine


            ' Negative FILTER_SMOOTH values mean smoothing and positive ones mean sharpening. Any
            ' value not listed (for example 40, or even -10) is reported as high sharpening.
            Select Case MOVIE(listBATCH.SelectedIndex).FILTER_SMOOTH
                Case -40
                    tempSTRING = tempSTRING + "Smoothing Filter Enabled (High)"
                Case -20
                    tempSTRING = tempSTRING + "Smoothing Filter Enabled (Low)"
                Case 0
                    tempSTRING = tempSTRING + "No Smoothing or Sharpening"
                Case 20
                    tempSTRING = tempSTRING + "Sharpening Filter Enabled (Low)"
                Case Else
                    tempSTRING = tempSTRING + "Sharpening Filter Enabled (High)"
            End Select
            tempSTRING = tempSTRING + Environment.NewLine


            ' FILTER_AUTOCROP values 8, 16, 32 and 48 map to named levels. Anything else, such as
            ' 64, is reported as the highest threshold.
            Select Case MOVIE(listBATCH.SelectedIndex).FILTER_AUTOCROP
                Case 8
                    tempSTRING = tempSTRING + "Using Lowest Autocrop Threshold"
                Case 16
                    tempSTRING = tempSTRING + "Using Lower Autocrop Thresholds"
                Case 32
                    tempSTRING = tempSTRING + "Default Autocrop Setting"
                Case 48
                    tempSTRING = tempSTRING + "Using Higher Autocrop Thresholds"
                Case Else
                    tempSTRING = tempSTRING + "Using Highest Autocrop Threshold"
            End Select

            ' The autocrop line is last and has no trailing line break.
            ToolTip1.ToolTipTitle = "Job Information"
            ToolTip1.SetToolTip(listBATCH, tempSTRING)
            tempSTRING = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Whether the batch menu is enabled follows the current list selection each time the menu
    ''' opens, on top of the job-count rules set elsewhere.
    ''' </summary>
    Private Sub MenuBatch_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MenuBatch.Opening
        If listBATCH.SelectedItems.Count = 0 Then
            MenuBatch.Enabled = False
        Else
            MenuBatch.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected job one place up by swapping it with the job above in both MOVIE and
    ''' listBATCH, so the two stay in the same order. For example, with index 2 selected, MOVIE(1)
    ''' and MOVIE(2) trade places, the list item moves to index 1, and the selection follows it. The
    ''' top job (index 0) is left where it is.
    ''' </summary>
    Private Sub MenuBatch_UP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuBatch_UP.Click
        Dim tempFILE As CURRENT_FILE
        Dim tempSTRING As String
        Dim tempINT As Integer
        Const INVALID_SELECTION As Integer = -1

        If listBATCH.Items.Count < 2 Then Exit Sub
        If listBATCH.SelectedIndex = INVALID_SELECTION Then Exit Sub
        tempINT = listBATCH.SelectedIndex
        If tempINT > 0 Then

            tempFILE = MOVIE(tempINT - 1)
            MOVIE(tempINT - 1) = MOVIE(tempINT)
            MOVIE(tempINT) = tempFILE

            ' The list item is read back as a string, removed and reinserted one slot higher,
            ' because list items cannot be swapped in place.
            tempSTRING = listBATCH.Items.Item(tempINT)
            listBATCH.Items.RemoveAt(tempINT)
            listBATCH.Items.Insert(tempINT - 1, tempSTRING)

            listBATCH.SelectedIndex = tempINT - 1

            tempFILE = Nothing
            tempSTRING = Nothing
        End If
        tempINT = Nothing
    End Sub

    ''' <summary>
    ''' Removes the selected job from the list, then closes the gap in MOVIE by copying each later
    ''' entry down one slot.
    ''' </summary>
    Private Sub MenuBatch_DELETE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuBatch_DELETE.Click
        Dim TEMPINT As Integer

        If listBATCH.Items.Count = 0 Then Exit Sub
        Const INVALID_SELECTION As Integer = -1
        If listBATCH.SelectedIndex = INVALID_SELECTION Then Exit Sub

        TEMPINT = listBATCH.SelectedIndex
        listBATCH.Items.RemoveAt(TEMPINT)
        ' The loop runs c times. It shifts the queued jobs after the deleted one and also the
        ' preview slot at MOVIE(c). For example, with c = 3 and index 1 deleted, MOVIE(1) takes
        ' MOVIE(2), MOVIE(2) takes MOVIE(3), and MOVIE(3) takes MOVIE(4). The old MOVIE(3) then
        ' lands in MOVIE(2), which is the new MOVIE(c).
        For i As Integer = 0 To c - 1
            MOVIE(TEMPINT + i) = MOVIE(TEMPINT + i + 1)
        Next
        TEMPINT = Nothing

        ' c is reduced only after the shift, because the loop bound needs the old count.
        c = c - 1

        Select Case c
            Case 0
                MenuBatch.Enabled = False
                MenuBatch_UP.Enabled = False
                MenuBatch_DELETE.Enabled = False
                MenuBatch_DOWN.Enabled = False
            Case 1
                MenuBatch.Enabled = True
                MenuBatch_UP.Enabled = False
                MenuBatch_DELETE.Enabled = True
                MenuBatch_DOWN.Enabled = False
            Case Else
                MenuBatch.Enabled = True
                MenuBatch_UP.Enabled = True
                MenuBatch_DELETE.Enabled = True
                MenuBatch_DOWN.Enabled = True
        End Select

        ' Once the last job is removed, the form returns to the idle state, which also closes any
        ' open movie.
        If c = 0 Then CONTROLS_IDLE()

    End Sub

    ''' <summary>
    ''' Mirror of MenuBatch_UP_Click: it swaps the selected job with the one below, in both MOVIE
    ''' and the list. The last job cannot move further down.
    ''' </summary>
    Private Sub MenuBatch_DOWN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuBatch_DOWN.Click
        Dim tempFILE As CURRENT_FILE
        Dim tempSTRING As String
        Dim tempINT As Integer
        Const INVALID_SELECTION As Integer = -1

        If listBATCH.Items.Count < 2 Then Exit Sub
        If listBATCH.SelectedIndex = INVALID_SELECTION Then Exit Sub
        tempINT = listBATCH.SelectedIndex
        If tempINT < listBATCH.Items.Count - 1 Then

            tempFILE = MOVIE(tempINT + 1)
            MOVIE(tempINT + 1) = MOVIE(tempINT)
            MOVIE(tempINT) = tempFILE

            tempSTRING = listBATCH.Items.Item(tempINT)
            listBATCH.Items.RemoveAt(tempINT)
            listBATCH.Items.Insert(tempINT + 1, tempSTRING)

            listBATCH.SelectedIndex = tempINT + 1

            tempFILE = Nothing
            tempSTRING = Nothing
        End If
        tempINT = Nothing


    End Sub

    ''' <summary>
    ''' The selection is cleared, the form is hidden and the tray icon shown; clicking the tray icon
    ''' reverses this.
    ''' </summary>
    Private Sub MenuConvert_MINIMISE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConvert_MINIMISE.Click
        listBATCH.ClearSelected()
        NotifyIcon1.Visible = True
        Me.Hide()
    End Sub

    Private Sub MenuConvert_ABOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConvert_ABOUT.Click
        dialog_ABOUT.ShowDialog()
    End Sub

    ''' <summary>
    ''' Hides the tray icon and shows the form again, undoing the minimise menu item.
    ''' </summary>
    Private Sub NotifyIcon1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        NotifyIcon1.Visible = False
        Me.Show()
    End Sub

#End Region

End Class
