Imports Microsoft.Win32

Module mod_MAIN

    'SUBS
    ''' <summary>
    ''' Count is the slot the next job takes (c), so slots 0 to 31 pass and the 33rd job is
    ''' refused.
    ''' </summary>
    Public Function MAXIMUM_FILES_COUNT(ByVal Count As Integer) As Boolean

        If (Count > mod_SETUP.MAXIMUM_INPUT_FILES - 1) Then

            dialog_INFO.Label1.Text = "You are trying to add too many jobs to the list..."
            dialog_INFO.Label2.Text = "Maximum jobs per list is " & mod_SETUP.MAXIMUM_INPUT_FILES.ToString & "."
            dialog_INFO.ShowDialog()
            ' True means the list is full, and the user has already been told through a modal
            ' dialog.
            Return True

        Else

            Return False

        End If

    End Function

    Public Function SOURCE_HDD(ByVal Drive As String) As Boolean

        ' A drive letter, or the root folder on a system without drive letters; UNC network paths
        ' have neither and go straight to the refusal.
        Dim DRIVE_PATTERN As New System.Text.RegularExpressions.Regex("^([a-z]:|/(?!/))")

        If (DRIVE_PATTERN.IsMatch(Drive.ToLower)) Then

            DRIVE_PATTERN = Nothing
            Dim THIS_DRIVE As New System.IO.DriveInfo(System.IO.Path.GetPathRoot(Drive))

            ' Removable, optical, network and RAM drives all fall through to the refusal.
            If (THIS_DRIVE.DriveType = IO.DriveType.Fixed) Then

                Return True

            End If

        End If

        DRIVE_PATTERN = Nothing

        dialog_INFO.Label1.Text = "Using CD/DVD/NETWORK files directly is not permitted..."
        dialog_INFO.Label2.Text = "Please select from one of your hard drives."
        dialog_INFO.ShowDialog()
        Return False

    End Function

    ''' <summary>
    ''' The callers write the stop into the log themselves, so no dialog is shown here.
    ''' </summary>
    Public Function SOURCE_EXISTS() As Boolean

        Return IO.File.Exists(MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_MPG)

    End Function

    ''' <summary>
    ''' True when the output file is already on disk or an earlier job in the list writes the same
    ''' file; the user is told why.
    ''' </summary>
    Public Function DESTINATION_EXISTS() As Boolean

        Dim DESTINATION As String = MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI

        If IO.File.Exists(DESTINATION) Then
            dialog_INFO.Label1.Text = "The output file already exists..."
            dialog_INFO.Label2.Text = "Select a different 'OUT' filename or path."
            dialog_INFO.ShowDialog()
            Return True
        End If

        ' Only earlier jobs are compared; Windows file names ignore case.
        For i As Integer = 0 To c - 1
            If String.Compare(DESTINATION, MOVIE(i).OUTPUT_FOLDER & MOVIE(i).OUTPUT_FILE_AVI, True) = 0 Then
                dialog_INFO.Label1.Text = "The same path and filename has already been chosen..."
                dialog_INFO.Label2.Text = "Select a different 'OUT' filename or path."
                dialog_INFO.ShowDialog()
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Values from 0.07 to 0.40 pass silently with Yes; outside that band the user is asked. A
    ''' quantiser job has no QF ("N/A") and always passes.
    ''' </summary>
    Public Function QUALITY_FACTOR_CHECK() As DialogResult

        Dim QF As Double
        If Not Double.TryParse(MOVIE(c).QUALITY_FACTOR, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, QF) Then Return DialogResult.Yes

        If QF < 0.07 Then
            dialog_QUESTION.Label1.Text = "Your QF value is very low (poor quality)..."
        ElseIf QF > 0.4 Then
            dialog_QUESTION.Label1.Text = "Your QF value is very high (excessive bitrate for size)..."
        Else
            Return DialogResult.Yes
        End If

        dialog_QUESTION.Label2.Text = "Are you sure you want to continue?"
        Return dialog_QUESTION.ShowDialog()

    End Function

    ''' <summary>
    ''' Only switching deinterlacing on for a FILM source is asked about; every other change
    ''' answers Yes.
    ''' </summary>
    Public Function TRY_DEINT_FILM() As DialogResult

        If MOVIE(c).FILTER_DEINTERLACE And MOVIE(c).INDEX_MOVIE_TYPE = "FILM" Then
            dialog_QUESTION.Label1.Text = "This movie is FILM and is not interlaced..."
            dialog_QUESTION.Label2.Text = "Do you still wish to deinterlace it?"
            Return dialog_QUESTION.ShowDialog()
        End If

        Return DialogResult.Yes

    End Function

    ''' <summary>
    ''' Form1_Load looks for avisynth.dll once and keeps the answer in INFO.
    ''' </summary>
    Public Function AVISYNTH_INSTALLED() As Boolean

        If INFO.AVISYNTH Then Return True

        dialog_INFO.Label1.Text = "Cannot function as AVISYNTH is not installed..."
        dialog_INFO.Label2.Text = "Install AVISYNTH v2.5.8"
        dialog_INFO.ShowDialog()
        Return False

    End Function

    Public Function CODEC_INSTALLED() As Boolean

        If INFO.CODEC Then Return True

        dialog_INFO.Label1.Text = "Cannot function as no video codecs are installed..."
        dialog_INFO.Label2.Text = "Install the XVID v1.2.1 or DIVX v6.5+ video codec."
        dialog_INFO.ShowDialog()
        Return False

    End Function

    ''' <summary>
    ''' AviSynth, the codecs and the tools are 32-bit; a 64-bit system is warned once and the flag
    ''' saved.
    ''' </summary>
    Public Sub SYSTEM_X64()

        If Not Environment.Is64BitOperatingSystem Then Exit Sub

        With dialog_ERROR
            .OK_Button.Visible = True
            .OK_Button.Text = "OK"
            .Cancel_Button.Visible = False
            .Label1.Text = "You are running a 64-bit operating system..."
            .Label2.Text = "Use the 32-bit versions of AVISYNTH and the video codecs."
            .Text = " Information"
        End With
        dialog_ERROR.ShowDialog()

        My.Settings.WARNING_X64 = True
        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' The window is laid out for 96 DPI; larger font settings are warned once and the flag saved.
    ''' </summary>
    Public Sub DPI_NORMAL()

        Dim DPI As Single
        Using SCREEN As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            DPI = SCREEN.DpiX
        End Using
        If DPI = 96 Then Exit Sub

        dialog_INFO.Label1.Text = "Your display is not set to normal size (96 DPI)..."
        dialog_INFO.Label2.Text = "Some controls may not be shown correctly."
        dialog_INFO.ShowDialog()

        My.Settings.WARNING_DPI = True
        My.Settings.Save()

    End Sub

    Public Sub RELEASE_MEMORY()

        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()

    End Sub

    ''' <summary>
    ''' The screensaver is switched off for the conversion; RESTORE gives back what SAVE found.
    ''' </summary>
    Public Sub SCREENSAVER_SAVE()

        Dim DESKTOP As RegistryKey = Registry.CurrentUser.CreateSubKey("Control Panel\Desktop")
        SCREENSAVER_VALUE = DESKTOP.GetValue("ScreenSaveActive", "1").ToString
        DESKTOP.SetValue("ScreenSaveActive", "0")
        DESKTOP.Close() : DESKTOP = Nothing

    End Sub

    Public Sub SCREENSAVER_RESTORE()

        ' Nothing to give back when SAVE never ran.
        If String.IsNullOrEmpty(SCREENSAVER_VALUE) Then Exit Sub
        Dim DESKTOP As RegistryKey = Registry.CurrentUser.CreateSubKey("Control Panel\Desktop")
        DESKTOP.SetValue("ScreenSaveActive", SCREENSAVER_VALUE)
        DESKTOP.Close() : DESKTOP = Nothing

    End Sub

    'GLOBAL ERROR HANDLER
    Public Sub GlobalErrorHandler(ByVal ex As System.Exception)

        'Set the CRITICAL ERROR flag
        mod_SETUP.CRITICAL_ERROR = True
        'Process windows messages
        System.Windows.Forms.Application.DoEvents()
        ' Frame 1 is the caller, so the dialog names the method that called the handler.
        Dim THIS_FUNCTION As New System.Diagnostics.StackFrame(1)
        Dim THIS_METHOD As System.Reflection.MethodBase = THIS_FUNCTION.GetMethod
        Dim THIS_NAME As String = THIS_METHOD.Name
        Dim ERROR_REPORT As System.Windows.Forms.DialogResult
        'Display a message box informing the user
        ERROR_REPORT = System.Windows.Forms.MessageBox.Show("An Unexpected Error Occurred In [" & THIS_NAME & "]" & System.Environment.NewLine & System.Environment.NewLine & "Would You Like To View The Error Generated?", System.Windows.Forms.Application.ProductName & " v" & System.Windows.Forms.Application.ProductVersion, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)
        'Dispaly the error (if requested)
        If ERROR_REPORT = System.Windows.Forms.DialogResult.Yes Then

            System.Windows.Forms.MessageBox.Show(ex.ToString, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None)

        End If

    End Sub

End Module
