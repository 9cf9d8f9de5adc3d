''' <summary>
''' Holds the application-wide state shared by the forms, including a fixed array of per-file
''' records sized by the input limit and flags for critical errors. It also provides helper checks
''' that explain a rejection in dialog_INFO and return a Boolean. MAXIMUM_FILES_COUNT returns True
''' when a job would exceed the limit, while SOURCE_HDD returns True only for a path on a fixed
''' drive letter. GlobalErrorHandler sets CRITICAL_ERROR to -1 and reports which method called it.
''' </summary>
Module mod_MAIN

    'DECLARATIONS (GENERAL)
    Public COUNTER As Integer
    Public PROGRAM_DATA As String = String.Empty
    Public MOVIE_COUNT As Integer
    ''' <summary>
    ''' The upper bound is MAXIMUM_INPUT_FILES - 1, so indexes 0 to 255 give exactly 256 slots,
    ''' matching the limit enforced below.
    ''' </summary>
    Public MOVIE(MAXIMUM_INPUT_FILES - 1) As CURRENT_FILE
    Public SELECTED_IFO As String
    Public SOURCE_EXTRACTION_PATH As String
    Public CRITICAL_ERROR As Integer
    Public CRITICAL_STOP As Integer
    Public WORKER As String
    Public VOBSUB As Boolean
    Public FORCE_FILM_VALUE As Integer
    Public COLOUR_CHANGE_SYSTEM As System.Drawing.Color
    Public COLOUR_CHANGE_COUNT As Integer

    Public Structure CURRENT_FILE
        Public INPUT_FILE_MPG As String
        Public INPUT_FILE_D2V As String
        Public INPUT_FOLDER As String
        Public INPUT_FOLDER_TEMP As String
        Public INPUT_COLOUR As Integer
        Public INPUT_ICON As Integer
    End Structure

    'MODULE CONSTANTS
    Public Const JOBS_LIST As String = "\index.NET.joblist"
    Public Const RELEASE_DATE As String = "22nd August 2010"
    Public Const MAXIMUM_INPUT_FILES As Integer = 256

    'SUBS
    Public Function MAXIMUM_FILES_COUNT(ByVal Count As Integer) As Boolean

        ' True means rejected. A count of 256 passes, while 257 shows the dialog and returns True.
        If (Count > mod_MAIN.MAXIMUM_INPUT_FILES) Then

            dialog_INFO.Label1.Text = "You are trying to add too many files in one job..."
            dialog_INFO.Label2.Text = "Maximum files per job is " & mod_MAIN.MAXIMUM_INPUT_FILES.ToString & "."
            dialog_INFO.ShowDialog()
            Return True

        Else

            Return False

        End If

    End Function

    Public Function SOURCE_HDD(ByVal Drive As String) As Boolean

        ' Only a leading letter followed by a colon matches, so UNC paths such as \\server\share
        ' skip the drive check and reach the warning.
        Dim DRIVE_PATTERN As New System.Text.RegularExpressions.Regex("^[a-z]:")

        If (DRIVE_PATTERN.IsMatch(Drive.ToLower)) Then

            DRIVE_PATTERN = Nothing
            Dim THIS_DRIVE As New System.IO.DriveInfo(Drive)

            ' Removable, CD-ROM, network and other drive types fall through to the shared warning
            ' below.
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

    'GLOBAL ERROR HANDLER
    Public Sub GlobalErrorHandler(ByVal ex As System.Exception)

        'Set the CRITICAL ERROR flag
        mod_MAIN.CRITICAL_ERROR = -1
        'Process windows messages
        System.Windows.Forms.Application.DoEvents()
        ' Frame 1 skips this handler's own frame, so the name shown is that of the method that
        ' passed the exception in.
        Dim THIS_FUNCTION As New System.Diagnostics.StackFrame(1)
        Dim THIS_METHOD As System.Reflection.MethodBase = THIS_FUNCTION.GetMethod
        Dim THIS_NAME As String = THIS_METHOD.Name
        ' The prompt defaults to No (Button2), so pressing Enter skips the detailed report.
        Dim ERROR_REPORT As System.Windows.Forms.DialogResult
        'Display a message box informing the user
        ERROR_REPORT = System.Windows.Forms.MessageBox.Show("An Unexpected Error Occurred In [" & THIS_NAME & "]" & System.Environment.NewLine & System.Environment.NewLine & "Would You Like To View The Error Generated?", System.Windows.Forms.Application.ProductName & " v" & System.Windows.Forms.Application.ProductVersion, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)
        'Dispaly the error (if requested)
        If ERROR_REPORT = System.Windows.Forms.DialogResult.Yes Then

            ' ex.ToString includes the exception type, message and stack trace.
            System.Windows.Forms.MessageBox.Show(ex.ToString, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None)

        End If

    End Sub

End Module
