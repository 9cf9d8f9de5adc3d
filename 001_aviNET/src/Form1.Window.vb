' Restores saved settings into the controls and the current movie slot, probes the machine into
' INFO, and handles focus and closing for the main form. Load resets c to 0, so MOVIE(c) is the
' slot that load fills and that FormClosing later cleans up. INFO records whether AviSynth and
' VobSub DLLs are present, whether an XviD or DivX video driver is registered, and the CPU and OS
' details. Deactivate pulls focus back while an indexing or subtitle worker exists, and closing is
' refused while the start button reads "STOP!".
Imports Microsoft.Win32
Imports System.IO
Imports System.ComponentModel
Imports System.Threading

Partial Public Class Form1

    Inherits System.Windows.Forms.Form

#Region " Background Workers "

    'thread for indexing
    Private WithEvents INDEX As BackgroundWorker
    'thread for subtitles
    Private WithEvents SUBTITLES As BackgroundWorker


#End Region

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Selects the first movie slot, which must happen before INITIALISE_SETTINGS and the later
        ' lines write into MOVIE(c).
        c = 0
        INITIALISE_SETTINGS()
        bSTART.Text = "START" : NotifyIcon1.Icon = Me.Icon
        MovieLoaded = False : CONTROLS_IDLE()
        pTYPE.Visible = False : pSIZE.Visible = False : pDAR.Visible = False
        pQF.Visible = False : pLENGTH.Visible = False
        MOVIE(c).CONVERSION_MODE = "SIZE"
        CONVERSION_ACTIVE = False
        ' Each of these checks runs only while its My.Settings flag is False.
        If Not My.Settings.WARNING_X64 Then SYSTEM_X64()
        If Not My.Settings.WARNING_DPI Then DPI_NORMAL()
        ' AviSynth and VobSub count as installed only when their DLL sits in the Windows system
        ' folder, so a copy elsewhere is not detected.
        INFO.AVISYNTH = IO.File.Exists(Environment.GetFolderPath(System.Environment.SpecialFolder.System) & "\avisynth.dll")
        INFO.VOBSUB = IO.File.Exists(Environment.GetFolderPath(System.Environment.SpecialFolder.System) & "\vobsub.dll")
        INFO.CODEC = False
        Dim VFWR As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\Drivers32\", False)
        ' Either registered driver value under Drivers32 is enough to set INFO.CODEC, and both are
        ' tested because Or does not short-circuit.
        If Not (VFWR.GetValue("vidc.XVID") Is Nothing) Or Not (VFWR.GetValue("vidc.DIVX") Is Nothing) Then INFO.CODEC = True
        VFWR.Close() : VFWR = Nothing
        ' GetValue returns "UNKNOWN" when the value is absent.
        INFO.CPU_NAME = Registry.GetValue("HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0", "ProcessorNameString", "UNKNOWN").ToString.Trim
        INFO.CPU_ID = Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER").ToString.Trim
        ' The reading gets "Mhz" appended, so 2400 becomes "2400Mhz", and a missing value gives
        ' "UNKNOWNMhz".
        INFO.CPU_SPEED = Registry.GetValue("HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0", "~mhz", "UNKNOWN").ToString.Trim & "Mhz"
        INFO.OS_NAME = My.Computer.Info.OSFullName.ToString.Trim & " v" & My.Computer.Info.OSVersion.ToString.Trim
        INFO.OS_TYPE = My.Computer.Info.OSPlatform.ToString.Trim
        RELEASE_MEMORY()

    End Sub

    Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        bIN.Focus() : Application.DoEvents()

    End Sub


    Private Sub Form1_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        ' Focus is reclaimed only when WORKER is set, no conversion is running, the form is
        ' visible and an indexing or subtitle worker object exists.
        If WORKER = String.Empty Then Exit Sub
        If CONVERSION_ACTIVE Then Exit Sub
        If Me.Visible Then
            If Not INDEX Is Nothing Then
                Me.Activate() : Exit Sub
            ElseIf Not SUBTITLES Is Nothing Then
                Me.Activate() : Exit Sub
            End If
        End If

    End Sub

    Private Sub panelPROGRESS_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles panelPROGRESS.VisibleChanged

        If Not panelPROGRESS.Visible Then
            ' The label is cleared and repainted, and pending messages are pumped, so the hidden
            ' panel leaves no stale text behind.
            labelPROGRESS.Text = "" : labelPROGRESS.Refresh() : System.Threading.Thread.Sleep(10)
            Application.DoEvents()
        End If

    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        ' Any failing step, such as a locked temp file, is skipped and the remaining deletions
        ' still run.
        On Error Resume Next
        ' The button caption doubles as the running flag. While it reads "STOP!" the close is
        ' cancelled and nothing is cleaned up, so the running job keeps its files.
        If bSTART.Text = "STOP!" Then e.Cancel = True : Exit Sub
        panelPROGRESS.Visible = False : labelPROGRESS.Refresh() : System.Threading.Thread.Sleep(10) : Application.DoEvents()
        MOVIE_CLOSE_ALL()
        ' The temp files are named from INPUT_FOLDER_TEMP plus fixed suffixes, and the AviSynth
        ' script name comes from INPUT_FILE_AVS.
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi") Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_V.avi")
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3") Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.mp3")
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3") Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & "_A.ac3")
        If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS) Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)

    End Sub


    Private Sub INITIALISE_SETTINGS()

        'applications location & switches
        PROGRAM_DATA = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\calnoLin"
        If Not IO.Directory.Exists(PROGRAM_DATA) Then IO.Directory.CreateDirectory(PROGRAM_DATA)
        ' Saved folders that no longer exist fall back to My Documents.
        If Not IO.Directory.Exists(My.Settings.INPUT_FOLDER) Then My.Settings.INPUT_FOLDER = Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
        If Not IO.Directory.Exists(My.Settings.OUTPUT_FOLDER) Then My.Settings.OUTPUT_FOLDER = Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
        'main form components
        If My.Settings.VIDEO_FOURCC = "DIVX" Then
            radioXVID.Checked = False : radioDIVX.Checked = True
        Else
            radioXVID.Checked = True : radioDIVX.Checked = False
            My.Settings.VIDEO_FOURCC = "XVID"
        End If
        ' Widths map to combo indexes as 720→0, 640→1, 560→2, 480→3 and 320→4, and any other saved
        ' width is reset to 640 at index 1.
        Dim SCREENWIDTH As Integer = My.Settings.SCREEN_WIDTH
        If SCREENWIDTH = 720 Then
            comboWIDTH.SelectedIndex = 0
        ElseIf SCREENWIDTH = 560 Then
            comboWIDTH.SelectedIndex = 2
        ElseIf SCREENWIDTH = 480 Then
            comboWIDTH.SelectedIndex = 3
        ElseIf SCREENWIDTH = 320 Then
            comboWIDTH.SelectedIndex = 4
        Else
            comboWIDTH.SelectedIndex = 1
            My.Settings.SCREEN_WIDTH = 640
        End If
        MOVIE(c).SCREEN_WIDTH = My.Settings.SCREEN_WIDTH
        Dim SMOOTH As Integer = My.Settings.FILTER_SMOOTH
        ' Smoothing steps by 20, so -40…40 maps to trackbar 0…4, and any other value becomes 0 at
        ' position 2.
        If SMOOTH = -40 Then
            tbSMOOTH.Value = 0
        ElseIf SMOOTH = -20 Then
            tbSMOOTH.Value = 1
        ElseIf SMOOTH = 20 Then
            tbSMOOTH.Value = 3
        ElseIf SMOOTH = 40 Then
            tbSMOOTH.Value = 4
        Else
            tbSMOOTH.Value = 2
            My.Settings.FILTER_SMOOTH = 0
        End If
        MOVIE(c).FILTER_SMOOTH = My.Settings.FILTER_SMOOTH
        Dim AUTOCROP As Integer = My.Settings.FILTER_AUTOCROP
        ' Autocrop values 8, 16, 32, 48 and 64 map to trackbar 0…4, and any other value becomes 32
        ' at position 2.
        If AUTOCROP = 8 Then
            tbAUTOCROP.Value = 0
        ElseIf AUTOCROP = 16 Then
            tbAUTOCROP.Value = 1
        ElseIf AUTOCROP = 48 Then
            tbAUTOCROP.Value = 3
        ElseIf AUTOCROP = 64 Then
            tbAUTOCROP.Value = 4
        Else
            tbAUTOCROP.Value = 2
            My.Settings.FILTER_AUTOCROP = 32
        End If
        MOVIE(c).FILTER_AUTOCROP = My.Settings.FILTER_AUTOCROP
        If My.Settings.HQ = True Then
            checkHQ.Checked = True
        Else
            checkHQ.Checked = False
        End If
        MOVIE(c).HQ = My.Settings.HQ
        ' DELETE_TEMP only drives the checkbox and, unlike the settings above, is not copied into
        ' MOVIE(c).
        If My.Settings.DELETE_TEMP = True Then
            checkDELETE.Checked = True
        Else
            checkDELETE.Checked = False
        End If

    End Sub

End Class
