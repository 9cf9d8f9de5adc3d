' Pre-flight checks for the encoding job list. Each check fills in the shared Dialog1 form's
' buttons, labels and caption and shows it modally, most of them only when their condition holds.
' Most checks read the current job through MOVIE(c) from modGLOBALS; others read the registry, the
' system folder or the avi.jl file beside the executable. When no dialog is shown, a DialogResult
' function falls through and returns the default, None, so callers can tell that there was nothing
' to report from a button answer. Every check reconfigures the same Dialog1, so each one sets both
' buttons, both labels and the caption before ShowDialog rather than relying on earlier state.
Option Explicit On
Option Strict On

Imports avi.NET.modGLOBALS
Imports Microsoft.Win32
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Ports


Module modDIALOGS

#Region "check_SHUTDOWN"

	''' <summary>
	''' Shared DriveInfo slot used only by GetDriveType, which fills it and sets it back to Nothing
	''' before returning.
	''' </summary>
	Public drvInfo As DriveInfo = Nothing

	''' <summary>
	''' Always shows the dialog, with only the cancel button visible; no countdown runs inside this
	''' function, whatever the label text says.
	''' </summary>
	Public Function dialog_SHUTDOWN() As DialogResult

		Dialog1.OK_Button.Visible = False
		Dialog1.OK_Button.Text = String.Empty
		Dialog1.Cancel_Button.Visible = True
		Dialog1.Cancel_Button.Text = "CANCEL!"
		Dialog1.Label1.Text = "PC Has Been Instructed To Shutdown..."
		Dialog1.Label2.Text = "Press 'CANCEL!' To Stop The Request Within 15 Seconds."
		Dialog1.Text = " Information"
		Return Dialog1.ShowDialog()

	End Function

#End Region

#Region "check_CDROM"

	''' <summary>
	''' Returns True after the warning when the input file's drive root reports DriveType.CDRom,
	''' whose enum value is 5; any other drive type falls through and returns False. Example:
	''' "E:\video\a.mpg" gives "E:\", and if E: is an optical drive GetDriveType returns "5", which
	''' converts to 5 and shows the dialog.
	''' </summary>
	Public Function check_CDROM() As Boolean

		' INPUT_FILE_MPG must hold at least three characters, the drive root such as "C:\", or
		' Substring throws.
		If CDbl(GetDriveType(MOVIE(c).INPUT_FILE_MPG.Substring(0, 3))) = 5 Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "You Chose a CD-ROM or DVD-ROM..."
			Dialog1.Label2.Text = "You Must Select a File That's On a Normal Hard Drive."
			Dialog1.Text = " Information"
			Dialog1.ShowDialog()

			Return True

		End If

	End Function

	''' <summary>
	''' Converts the DriveType enum to its integer code and then to a string, so callers must
	''' convert it back before comparing it with a number.
	''' </summary>
	Public Function GetDriveType(ByVal Drive As String) As String

		drvInfo = New DriveInfo(Drive)
		GetDriveType = CStr(CInt(drvInfo.DriveType))
		drvInfo = Nothing

	End Function

#End Region

#Region "check_VIDEOSIZE"

	''' <summary>
	''' Skipped for one-pass jobs; otherwise red text in the size box is treated as a value that was
	''' not confirmed with RETURN.
	''' </summary>
	Public Function check_VIDEOSIZE() As DialogResult

		If MOVIE(c).CODEC_ONEPASS Then Exit Function

		If Form1.textVIDEOSIZE.ForeColor = Color.Red Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "You Did Not Press RETURN After Selecting Your Video Size..."
			Dialog1.Label2.Text = "Go Select The Correct Size."
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_BITRATE"

	''' <summary>
	''' Same rule as check_VIDEOSIZE, applied to the bitrate box.
	''' </summary>
	Public Function check_BITRATE() As DialogResult

		If MOVIE(c).CODEC_ONEPASS Then Exit Function

		If Form1.textBITRATE.ForeColor = Color.Red Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "You Did Not Press RETURN After Selecting Your Bitrate..."
			Dialog1.Label2.Text = "Go Select The Correct Bitrate."
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_QUALITY_FACTOR"

	''' <summary>
	''' QF values strictly between 0.13 and 0.34 pass silently. Values below 0.07 or above 0.5 get a
	''' YES/NO question, and values in the gaps from 0.07 to 0.13 and from 0.34 to 0.5 return None.
	''' Example: QF 0.05 hits the low case, 0.20 exits early, and 0.40 passes through the Select
	''' with no match.
	''' </summary>
	Public Function check_QUALITY_FACTOR() As DialogResult

		If MOVIE(c).CODEC_ONEPASS Then Exit Function

		If 0.13 < MOVIE(c).QUALITY_FACTOR And MOVIE(c).QUALITY_FACTOR < 0.34 Then Exit Function

		Select Case MOVIE(c).QUALITY_FACTOR

			Case Is < 0.07F

				Dialog1.OK_Button.Visible = True
				Dialog1.OK_Button.Text = "YES"
				Dialog1.Cancel_Button.Visible = True
				Dialog1.Cancel_Button.Text = "NO"
				Dialog1.Label1.Text = "Your QF Value Is Very Low (Poor Quality)..."
				Dialog1.Label2.Text = "Are You Sure You Want To Continue?"
				Dialog1.Text = " Information"
				Return Dialog1.ShowDialog()

			Case Is > 0.5F

				Dialog1.OK_Button.Visible = True
				Dialog1.OK_Button.Text = "YES"
				Dialog1.Cancel_Button.Visible = True
				Dialog1.Cancel_Button.Text = "NO"
				Dialog1.Label1.Text = "Your QF Value Is Very High (Excessive Bitrate For Size)..."
				Dialog1.Label2.Text = "Are You Sure You Want To Continue?"
				Dialog1.Text = " Information"
				Return Dialog1.ShowDialog()

		End Select

	End Function

#End Region

#Region "check_SAMEAVI"

	''' <summary>
	''' Compares the current job's output path with every earlier slot and warns at the first match;
	''' with c = 0 there is nothing earlier to compare, so it returns None.
	''' </summary>
	Public Function check_SAMEAVI() As DialogResult

		If c = 0 Then Exit Function

		Dim i As Integer = 0

		' Example: with c = 2 the loop checks MOVIE(0) and MOVIE(1) and stops when i reaches 2.
		Do While i <= (c - 1)

			If MOVIE(c).OUTPUT_FILE_AVI = MOVIE(i).OUTPUT_FILE_AVI Then

				Dialog1.OK_Button.Visible = False
				Dialog1.OK_Button.Text = String.Empty
				Dialog1.Cancel_Button.Visible = True
				Dialog1.Cancel_Button.Text = "OK"
				Dialog1.Label1.Text = "The Same Path And Filename Has Already Been Chosen..."
				Dialog1.Label2.Text = "Select a Different 'OUT' Filename Or Path."
				Dialog1.Text = " Information"
				Return Dialog1.ShowDialog()

			End If

			i += 1

		Loop

	End Function

#End Region

#Region "check_VIDC"

	''' <summary>
	''' Only tests that the Drivers32 key can be opened under HKEY_LOCAL_MACHINE; a missing key
	''' gives Nothing and the warning. Both branches leave the shared HLKey set to Nothing, and the
	''' key is closed when it was opened.
	''' </summary>
	Public Function check_VIDC() As DialogResult

		HLKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\Drivers32\")

		If HLKey Is Nothing Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "Your Hardware Device Video Codecs Do Not Exist..."
			Dialog1.Label2.Text = String.Empty
			Dialog1.Text = " Information"
			HLKey = Nothing
			Return Dialog1.ShowDialog()

		Else

			HLKey.Close()
			HLKey = Nothing

		End If

	End Function

#End Region

#Region "check_CODEC"

	''' <summary>
	''' Needs at least one of the vidc.XVID or vidc.DIVX values under Drivers32 and warns only when
	''' both are absent. GetValue is called on HLKey directly, so the key must exist, which is what
	''' check_VIDC tests.
	''' </summary>
	Public Function check_CODEC() As DialogResult

		HLKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\Drivers32\")

		If HLKey.GetValue("vidc.XVID") Is Nothing And HLKey.GetValue("vidc.DIVX") Is Nothing Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "Cannot Function As No Video Codecs Are Installed..."
			Dialog1.Label2.Text = "Install the XVID v1.1 or DIVX v6.0.3 Video Codec."
			Dialog1.Text = " Information"
			' The key is closed before ShowDialog, so the handle is not held while the modal
			' dialog waits.
			HLKey.Close()
			HLKey = Nothing

			Return Dialog1.ShowDialog()

		Else

			HLKey.Close()
			HLKey = Nothing

		End If

	End Function

#End Region

#Region "check_AVISYNTH"

	''' <summary>
	''' Looks for avisynth.dll in the Windows system folder from Environment.SpecialFolder.System;
	''' if it is absent, an OK-only warning is shown.
	''' </summary>
	Public Function check_AVISYNTH() As DialogResult

		If Not System.IO.File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\avisynth.dll") Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "Cannot Function As AVISYNTH Is Not Installed..."
			Dialog1.Label2.Text = "Install AVISYNTH"
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_MAXIMUM_FILE_COUNT"

	''' <summary>
	''' MOVIE has 16 slots, 0 to 15, so once c reaches 16 no further job fits.
	''' </summary>
	Public Function check_MAXIMUM_FILE_COUNT() As DialogResult

		If c >= 16 Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "You Have Reached The Maximum Jobs..."
			Dialog1.Label2.Text = String.Empty
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_VOBSUB"

	''' <summary>
	''' Same system-folder test as check_AVISYNTH, for vobsub.dll.
	''' </summary>
	Public Function check_VOBSUB() As DialogResult

		If Not System.IO.File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\vobsub.dll") Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "Cannot Use Subtitles As VOBSUB Is Not Installed..."
			Dialog1.Label2.Text = "Install VOBSUB"
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_DVB"

	''' <summary>
	''' Shows unconditionally; the decision that the video and audio PIDs were not found is made by
	''' the caller.
	''' </summary>
	Public Function check_DVB() As DialogResult

		Dialog1.OK_Button.Visible = False
		Dialog1.OK_Button.Text = String.Empty
		Dialog1.Cancel_Button.Visible = True
		Dialog1.Cancel_Button.Text = "OK"
		Dialog1.Label1.Text = "Couldn't Detect Both Video And Audio PID's..."
		Dialog1.Label2.Text = "Can Not Process This File."
		Dialog1.Text = " Information"
		Return Dialog1.ShowDialog()

	End Function

#End Region

#Region "check_SAVED_JOB_LIST"

	''' <summary>
	''' Reads avi.jl beside the executable: the first line is skipped, the second must equal
	''' Application.ProductVersion and the third is the job count. A missing file, a version
	''' mismatch or a count of zero returns None without asking; any other count asks whether to
	''' save over the old jobs. Example: a matching version with "3" on the third line shows "You
	''' Already Have 3 Jobs Saved...".
	''' </summary>
	Public Function check_SAVED_JOB_LIST() As DialogResult

		Dim sVersion As String
		Dim numJobs As Integer
		Dim sr As IO.StreamReader

		If Not System.IO.File.Exists(Application.StartupPath & "\avi.jl") Then Exit Function

		sr = System.IO.File.OpenText(Application.StartupPath & "\avi.jl")
		sr.ReadLine()
		sVersion = sr.ReadLine
		If sVersion <> Application.ProductVersion Then
			sVersion = Nothing
			sr.Close()
			sr = Nothing
			Exit Function
		End If

		numJobs = CInt(sr.ReadLine)
		sr.Close()
		sr = Nothing

		' An Integer compared with Nothing is compared with 0, so this branch means no saved jobs.
		If numJobs = Nothing Then
			numJobs = 0
		Else
			Dialog1.OK_Button.Visible = True
			Dialog1.OK_Button.Text = "YES"
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "NO"
			Dialog1.Label1.Text = "You Already Have " & numJobs & " Jobs Saved..."
			Dialog1.Label2.Text = "Save Over Old Jobs?"
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_JOB_LIST_EXIST"

	''' <summary>
	''' Tests only that avi.jl exists; the version and count checks open the file without testing.
	''' </summary>
	Public Function check_JOB_LIST_EXISTS() As DialogResult

		If Not System.IO.File.Exists(Application.StartupPath & "\avi.jl") Then

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "Job List Does Not Yet Exist..."
			Dialog1.Label2.Text = String.Empty
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_JOB_LIST_VERSION"

	''' <summary>
	''' The file must already exist here. The function returns None when the second line matches the
	''' product version and shows the mismatch notice otherwise.
	''' </summary>
	Public Function check_JOB_LIST_VERSION() As DialogResult

		Dim sVersion As String
		Dim sr As IO.StreamReader

		sr = System.IO.File.OpenText(Application.StartupPath & "\avi.jl")
		sr.ReadLine()
		sVersion = sr.ReadLine()
		sr.Close()
		sr = Nothing

		If sVersion = Application.ProductVersion Then

			sVersion = Nothing

		Else

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "Job List Is From a Different Program Version..."
			Dialog1.Label2.Text = String.Empty
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_JOB_LIST_COUNT"

	''' <summary>
	''' Skips the first two lines and reads the third as the count. Unlike check_SAVED_JOB_LIST, a
	''' nonzero count returns None here and a zero count shows the notice.
	''' </summary>
	Public Function check_JOB_LIST_COUNT() As DialogResult

		Dim numJobs As Integer
		Dim sr As IO.StreamReader

		sr = System.IO.File.OpenText(Application.StartupPath & "\avi.jl")
		sr.ReadLine()
		sr.ReadLine()

		numJobs = CInt(sr.ReadLine)
		sr.Close()
		sr = Nothing

		If numJobs <> Nothing Then

			numJobs = 0

		Else

			Dialog1.OK_Button.Visible = False
			Dialog1.OK_Button.Text = String.Empty
			Dialog1.Cancel_Button.Visible = True
			Dialog1.Cancel_Button.Text = "OK"
			Dialog1.Label1.Text = "You Have No Jobs Saved..."
			Dialog1.Label2.Text = String.Empty
			Dialog1.Text = " Information"
			Return Dialog1.ShowDialog()

		End If

	End Function

#End Region

#Region "check_JOBS_LIST_OVERWRITE"

	''' <summary>
	''' c = 0 means no job is listed yet, so there is nothing to ask about; otherwise the user
	''' answers YES or NO before the saved batch is loaded.
	''' </summary>
	Public Function check_JOBS_LIST_OVERWRITE() As DialogResult

		If c = 0 Then Exit Function

		Dialog1.OK_Button.Visible = True
		Dialog1.OK_Button.Text = "YES"
		Dialog1.Cancel_Button.Visible = True
		Dialog1.Cancel_Button.Text = "NO"
		Dialog1.Label1.Text = "You Already Have Jobs Listed..."
		Dialog1.Label2.Text = "Load The Saved Batch?"
		Dialog1.Text = " Information"
		Return Dialog1.ShowDialog()

	End Function

#End Region

End Module
