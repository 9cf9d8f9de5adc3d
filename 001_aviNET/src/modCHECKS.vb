' Pre-flight checks for the encoding front end. Most functions test one condition (codec registry
' entries, AviSynth or VobSub DLLs, drive type, form input state, quality factor, duplicate output
' paths, the saved job list file). When a check fails, the function fills the shared dialog_ERROR
' form's buttons and labels and shows it modally. The DialogResult-returning checks give
' DialogResult.None (the default of an unassigned Function result) when they pass without a
' dialog, so callers can tell a pass from a button press. The job list readers open avi.jl
' unconditionally, so they rely on check_JOB_LIST_EXISTS having passed first.
Imports Microsoft.Win32
Imports System.IO
Module modCHECKS

    ''' <summary>
    ''' Looks for an XVID or DIVX compressor value under the Drivers32 key in HKLM. If either is
    ''' present it closes the key and returns DialogResult.None; otherwise it shows a one-button
    ''' notice.
    ''' </summary>
    Friend Function check_CODEC() As DialogResult
        ' The key is opened read-only (False), so the check needs no write access to HKLM.
        Dim MYREGISTRY As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\Drivers32\", False)
        ' Or does not short-circuit, so both values are read; either one being present is enough
        ' to pass.
        If Not MYREGISTRY.GetValue("vidc.XVID") Is Nothing Or Not MYREGISTRY.GetValue("vidc.DIVX") Is Nothing Then
            MYREGISTRY.Close()
            MYREGISTRY = Nothing
        Else

            ' dialog_ERROR is one form shared by every check, so each caller sets every button,
            ' label and caption itself; anything left unset would keep whatever the previous check
            ' put there.
            With dialog_ERROR
                ' Hiding OK leaves Cancel as the only button, relabelled "OK", which gives a
                ' single-button notice.
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"

                .Label1.Text = "Cannot Function As No Video Codecs Are Installed..."
                .Label2.Text = "Install the XVID v1.2.1 or DIVX v6.5+ Video Codec."

                .Text = " Information"

            End With
            ' The key is closed before the modal dialog is shown, so it is not held open while the
            ' dialog waits.
            MYREGISTRY.Close()
            MYREGISTRY = Nothing

            ' The result is whatever DialogResult the pressed dialog button yields.
            Return dialog_ERROR.ShowDialog()
        End If
    End Function
    ''' <summary>
    ''' Passes with DialogResult.None when avisynth.dll is in the Windows system folder; the empty
    ''' Then branch is the pass case.
    ''' </summary>
    Friend Function check_AVISYNTH() As DialogResult
        If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System) & "\avisynth.dll") Then
        Else
            With dialog_ERROR
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"

                .Label1.Text = "Cannot Function as AVISYNTH Is Not Installed..."
                .Label2.Text = "Install AVISYNTH v2.5.8"

                .Text = " Information"
            End With
            Return dialog_ERROR.ShowDialog
        End If
    End Function

    ''' <summary>
    ''' Blocks once c reaches 16 and returns DialogResult.None below that. For example, c = 15
    ''' passes while c = 16 shows the notice.
    ''' </summary>
    Friend Function check_MAXIMUM_FILE_COUNT() As DialogResult
        If c >= 16 Then
            With dialog_ERROR
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"

                .Label1.Text = "You Have Reached The Maximum Jobs..."
                .Label2.Text = "Start And Encode Current Jobs First."

                .Text = " Information"
            End With
            Return dialog_ERROR.ShowDialog
        End If
    End Function
    ''' <summary>
    ''' Returns True after showing a notice when the source is on an optical drive, so True means
    ''' the source is rejected and False means it may be used.
    ''' </summary>
    Friend Function check_CDROM(ByVal Source As String) As Boolean
        ' The first three characters give the drive root such as "C:\", so Source must be a rooted
        ' path of at least three characters. The value 5 matches DriveType.CDRom, compared against
        ' the numeric text that GetDriveType returns.
        If GetDriveType(Source.Substring(0, 3)) = 5 Then
            With dialog_ERROR
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"

                .Label1.Text = "You Chose a CD-ROM or DVD-ROM..."
                .Label2.Text = "You Must Select a File That's On a Normal Hard Drive."

                .Text = " Information"
            End With
            dialog_ERROR.ShowDialog()
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Module-level holder for the DriveInfo used by GetDriveType; it is reset to Nothing after
    ''' each call rather than kept between calls.
    ''' </summary>
    Dim drvInfo As DriveInfo = Nothing

    Private Function GetDriveType(ByVal Drive As String) As String
        drvInfo = New DriveInfo(Drive)

        ' Assigning the DriveType enum to a String stores its numeric value as text (a CD/DVD
        ' drive gives "5"), which check_CDROM compares with the number 5.
        Dim S As String = drvInfo.DriveType

        drvInfo = Nothing
        Return S
    End Function

    ''' <summary>
    ''' Applies only when MOVIE(c).CODEC_ONEPASS is not True; otherwise it returns
    ''' DialogResult.None. A red foreground on textVIDEOSIZE marks a typed size not confirmed with
    ''' RETURN, and that case shows a notice.
    ''' </summary>
    Friend Function check_VIDEOSIZE() As DialogResult
        If Not MOVIE(c).CODEC_ONEPASS = True Then
            If Form1.textVIDEOSIZE.ForeColor = Color.Red Then
                With dialog_ERROR
                    .OK_Button.Visible = False
                    .OK_Button.Text = String.Empty

                    .Cancel_Button.Visible = True
                    .Cancel_Button.Text = "OK"

                    .Label1.Text = "You Did Not Press RETURN After Selecting Your Video Size..."
                    .Label2.Text = "Go Select The Correct Size."

                    .Text = " Information"
                End With
                Return dialog_ERROR.ShowDialog
            End If
        Else
        End If
    End Function

    ''' <summary>
    ''' Same rule as check_VIDEOSIZE, applied to textBITRATE: a red bitrate box on a non-one-pass
    ''' encode produces a one-button notice.
    ''' </summary>
    Friend Function check_BITRATE() As DialogResult
        If Not MOVIE(c).CODEC_ONEPASS = True Then
            If Form1.textBITRATE.ForeColor = Color.Red Then
                With dialog_ERROR
                    .OK_Button.Visible = False
                    .OK_Button.Text = String.Empty

                    .Cancel_Button.Visible = True
                    .Cancel_Button.Text = "OK"

                    .Label1.Text = "You Did Not Press RETURN After Selecting Your Bitrate..."
                    .Label2.Text = "Go Select The Correct Bitrate."

                    .Text = " Information"
                End With
                Return dialog_ERROR.ShowDialog
            End If
        Else
        End If
    End Function

    ''' <summary>
    ''' Asks for confirmation when a non-one-pass quality factor lies outside the open range 0.06 to
    ''' 0.41. It uses YES and NO buttons so the caller can read the choice from the returned
    ''' DialogResult.
    ''' </summary>
    Friend Function check_QUALITY_FACTOR() As DialogResult
        If Not MOVIE(c).CODEC_ONEPASS = True Then
            ' Any value not strictly between 0.06 and 0.41 reaches the Select. 0.06 goes to the
            ' low case (0.06 < 0.07) and 0.41 to the high case (0.41 > 0.4), while 0.065 or 0.405
            ' pass with no dialog.
            If Not (MOVIE(c).QUALITY_FACTOR > 0.06 And MOVIE(c).QUALITY_FACTOR < 0.41) Then
                Select Case MOVIE(c).QUALITY_FACTOR
                    Case Is < 0.07
                        With dialog_ERROR
                            .OK_Button.Visible = True
                            .OK_Button.Text = "YES"

                            .Cancel_Button.Visible = True
                            .Cancel_Button.Text = "NO"

                            .Label1.Text = "Your QF Value Is Very Low (Poor Quality)..."
                            .Label2.Text = "Are You Sure You Want To Continue?"

                            .Text = " Information"
                        End With
                        Return dialog_ERROR.ShowDialog
                    Case Is > 0.4
                        With dialog_ERROR
                            .OK_Button.Visible = True
                            .OK_Button.Text = "YES"

                            .Cancel_Button.Visible = True
                            .Cancel_Button.Text = "NO"

                            .Label1.Text = "Your QF Value Is Very High (Excessive Bitrate For Size)..."
                            .Label2.Text = "Are You Sure You Want To Continue?"

                            .Text = " Information"
                        End With
                        Return dialog_ERROR.ShowDialog
                    Case Else
                        'not possible
                End Select
            End If
        End If
    End Function

    ''' <summary>
    ''' Compares MOVIE(c)'s output folder plus AVI name with each of MOVIE(0) through MOVIE(c - 1)
    ''' and stops at the first match with a notice. With c = 0 it returns DialogResult.None at once.
    ''' </summary>
    Friend Function check_SAMEAVI() As DialogResult
        If Not c = 0 Then
            Dim TotalLoops As Integer = c - 1
            Dim i As Integer

            For i = 0 To TotalLoops
                ' Folder and file name are joined before comparing, so two entries whose joined
                ' text matches count as the same even if the text is split differently between
                ' folder and file.
                If MOVIE(c).OUTPUT_FOLDER & MOVIE(c).OUTPUT_FILE_AVI = MOVIE(i).OUTPUT_FOLDER & MOVIE(i).OUTPUT_FILE_AVI Then
                    With dialog_ERROR
                        .OK_Button.Visible = False
                        .OK_Button.Text = String.Empty

                        .Cancel_Button.Visible = True
                        .Cancel_Button.Text = "OK"

                        .Label1.Text = "The Same Path And Filename Has Already Been Chosen..."
                        .Label2.Text = "Select a Different 'OUT' Filename Or Path."
                        .Text = " Information"
                    End With
                    Return dialog_ERROR.ShowDialog
                End If
            Next
        End If
    End Function

    Friend Function check_SAVED_JOB_LIST() As DialogResult
        If File.Exists(Application.StartupPath & "\avi.jl") Then
            Dim sr As StreamReader = File.OpenText(Application.StartupPath & "\avi.jl")

            Dim BATCH_JOB_VERSION As String
            Dim SAVED_JOBS_COUNT As Integer

            sr.ReadLine()
            BATCH_JOB_VERSION = sr.ReadLine

            ' A version mismatch is treated as nothing worth keeping, so the reader is closed and
            ' no question is asked.
            If Not BATCH_JOB_VERSION = Application.ProductVersion Then
                BATCH_JOB_VERSION = Nothing
                sr.Close()
                sr = Nothing

            Else
                ' The third line is converted implicitly to Integer; a missing line (ReadLine
                ' returning Nothing) becomes 0, while non-numeric text raises a conversion
                ' exception.
                SAVED_JOBS_COUNT = sr.ReadLine
                sr.Close()
                sr = Nothing
                If SAVED_JOBS_COUNT = 0 Then
                    SAVED_JOBS_COUNT = 0
                Else
                    With dialog_ERROR
                        .OK_Button.Visible = True
                        .OK_Button.Text = "YES"

                        .Cancel_Button.Visible = True
                        .Cancel_Button.Text = "NO"

                        .Label1.Text = "You Already Have " & SAVED_JOBS_COUNT & " Jobs Saved..."
                        .Label2.Text = "Save Over Old Jobs?"

                        .Text = " Information"
                    End With
                    Return dialog_ERROR.ShowDialog
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns DialogResult.None when avi.jl exists in the startup folder. It must pass before
    ''' check_JOB_LIST_VERSION or check_JOB_LIST_COUNT run.
    ''' </summary>
    Friend Function check_JOB_LIST_EXISTS() As DialogResult
        If Not File.Exists(Application.StartupPath & "\avi.jl") Then
            With dialog_ERROR
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"

                .Label1.Text = "Job List Does Not Yet Exist..."
                .Label2.Text = "Add and Save Jobs First."

                .Text = " Information"
            End With
            Return dialog_ERROR.ShowDialog
        End If
    End Function
    Friend Function check_JOB_LIST_VERSION() As DialogResult
        ' File.OpenText throws if avi.jl is absent, hence the need for check_JOB_LIST_EXISTS to
        ' pass first.
        Dim sr As StreamReader = File.OpenText(Application.StartupPath & "\avi.jl")
        Dim BATCH_JOB_VERSION As String
        sr.ReadLine()
        BATCH_JOB_VERSION = sr.ReadLine
        sr.Close()
        sr = Nothing
        ' Only the second line is compared with Application.ProductVersion; a mismatch shows a
        ' notice and a match returns DialogResult.None.
        If Not BATCH_JOB_VERSION = Application.ProductVersion Then
            With dialog_ERROR
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"

                .Label1.Text = "Job List Is From a Different Program Version..."
                .Label2.Text = "Add and Save Jobs Using Current Version."

                .Text = " Information"
            End With
            Return dialog_ERROR.ShowDialog
        Else
            BATCH_JOB_VERSION = Nothing
        End If
    End Function
    Friend Function check_JOB_LIST_COUNT() As DialogResult
        Dim sr As StreamReader = File.OpenText(Application.StartupPath & "\avi.jl")
        Dim SAVED_JOBS_COUNT As Integer

        ' Skips the first two lines and reads the third as the saved job count; a nonzero count
        ' passes with DialogResult.None, and zero shows a notice.
        sr.ReadLine()
        sr.ReadLine()
        SAVED_JOBS_COUNT = sr.ReadLine
        sr.Close()
        sr = Nothing
        If SAVED_JOBS_COUNT <> 0 Then
            SAVED_JOBS_COUNT = 0
        Else
            With dialog_ERROR
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"

                .Label1.Text = "You Have No Jobs Saved..."
                .Label2.Text = "Add and Save Jobs First."

                .Text = " Information"
            End With
            Return dialog_ERROR.ShowDialog
        End If
    End Function
    ''' <summary>
    ''' When c is nonzero, asks YES/NO about loading the saved batch; with c = 0 it returns
    ''' DialogResult.None straight away.
    ''' </summary>
    Friend Function check_JOBS_LIST_OVERWRITE() As DialogResult
        If Not c = 0 Then
            With dialog_ERROR
                .OK_Button.Visible = True
                .OK_Button.Text = "YES"

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "NO"

                .Label1.Text = "You Already Have Jobs Listed..."
                .Label2.Text = "Load The Saved Batch?"
                .Text = " Information"
            End With
            Return dialog_ERROR.ShowDialog
        End If
    End Function
    ''' <summary>
    ''' Returns True when MOVIE(c)'s source file (folder joined with file name) exists. Otherwise it
    ''' shows a notice and returns False, the opposite sense to check_CDROM.
    ''' </summary>
    Friend Function IN_EXISTS() As Boolean
        If Not File.Exists(MOVIE(c).INPUT_FOLDER & MOVIE(c).INPUT_FILE_MPG) Then
            With dialog_ERROR
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"

                .Label1.Text = "A Critical Problem Has Been Encountered..."
                .Label2.Text = "The Original Source File Is Missing."

                .Text = " Information"
            End With
            dialog_ERROR.ShowDialog()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Shows the dialog with a single button labelled "CANCEL!" and hands its result back to the
    ''' caller, which acts on the shutdown request.
    ''' </summary>
    Friend Function dialog_SHUTDOWN() As DialogResult
        With dialog_ERROR
            .OK_Button.Visible = False
            .OK_Button.Text = String.Empty

            .Cancel_Button.Visible = True
            .Cancel_Button.Text = "CANCEL!"

            .Label1.Text = "PC Has Been Instructed To Shutdown..."
            .Label2.Text = "Press 'CANCEL!' To Stop The Request Within 15 Seconds."

            .Text = " Information"
        End With
        Return dialog_ERROR.ShowDialog
    End Function

    ''' <summary>
    ''' Same pattern as check_AVISYNTH, testing for vobsub.dll in the system folder.
    ''' </summary>
    Friend Function check_VOBSUB() As DialogResult
        If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System) & "\vobsub.dll") Then
        Else
            With dialog_ERROR
                .OK_Button.Visible = False
                .OK_Button.Text = String.Empty

                .Cancel_Button.Visible = True
                .Cancel_Button.Text = "OK"
                .Label1.Text = "Cannot Use Subtitles As VobSub Is Not Installed..."
                .Label2.Text = "Install VobSub"
                .Text = " Information"
            End With
            Return dialog_ERROR.ShowDialog
        End If
    End Function

    ''' <summary>
    ''' Sets _Error, then reports the failing method by name and offers the full exception text.
    ''' </summary>
    Friend Sub GlobalErrorHandler(ByVal ex As Exception)
        _Error = True
        ' DoEvents lets pending window messages run before the message boxes appear.
        Application.DoEvents()
        ' Frame 1 is the method that called GlobalErrorHandler, so the name shown is where the
        ' exception was caught, not necessarily where it was thrown.
        Dim st As New Diagnostics.StackFrame(1) ' 1 = caller
        Dim mb As System.Reflection.MethodBase = st.GetMethod
        Dim S As String = mb.Name
        ' Button2 makes No the default, so pressing Enter skips the details.
        Dim UNEXPECTED As DialogResult = MessageBox.Show("An Unexpected Error Occurred In [" & S & "]" & Environment.NewLine & Environment.NewLine & "Would You Like To View The Error Generated?", Application.ProductName & " v" & Application.ProductVersion, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If UNEXPECTED = Windows.Forms.DialogResult.Yes Then
            ' ex.ToString includes the exception type, message and stack trace.
            MessageBox.Show(ex.ToString, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.None)
        End If
    End Sub
End Module
