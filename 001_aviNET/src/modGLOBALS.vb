' Program-wide state shared by the forms and the check functions: settings constants, timing and
' status flags, and the job table MOVIE, whose slot c is the job being edited. Each CURRENT_FILE
' entry gathers one job's paths and its codec, audio, subtitle, cropping, filter and index
' settings, and the dialog checks read these fields to decide whether to warn. Because these are
' module-level fields, every caller sees and changes the same values.
Option Explicit On
Option Strict On

Imports Microsoft.Win32
Imports System.IO
Module modGLOBALS

#Region "Global Constants"

	Public Const REG_PATH_AVI_NET As String = "Software\CalnoLin\avi.NET"
	''' <summary>
	''' File name of the saved job list; modDIALOGS builds the same name inline as "\avi.jl" under
	''' Application.StartupPath.
	''' </summary>
	Public Const JOBS_LIST As String = "avi.jl"

#End Region

#Region "Variables"

	Public FPS As Integer

	Public AudioTracks() As String

	Public _sTime As Date
	Public _sTimeV As Date
	Public _sTimeA As Date
	Public _eTime As Date
	Public _eTimeV As Date
	Public _eTimeA As Date
	Public _dTime As TimeSpan

	Public ErrorOccured As Boolean
	Public StopPressed As Boolean
	Public MovieLoaded As Boolean
	Public _Error As Boolean

	''' <summary>
	''' Sixteen job slots, indices 0 to 15, because VB array bounds are inclusive.
	''' </summary>
	Public MOVIE(15) As CURRENT_FILE

	Public subsPGC As Integer
	Public subsANGLE As Integer

#End Region

#Region "Declarations"

	''' <summary>
	''' Index into MOVIE of the current job, which also equals the number of slots before it;
	''' check_SAMEAVI scans those slots, and check_JOBS_LIST_OVERWRITE treats 0 as an empty list.
	''' </summary>
	Public c As Integer
	Public SCREENSAVER_VALUE As String
	Public COUNTDOWN_TO_SHUTDOWN As Integer
	Public CURRENT_TIME As Date
	''' <summary>
	''' Shared registry key handle; check_VIDC and check_CODEC open it, close it and set it back to
	''' Nothing.
	''' </summary>
	Public HLKey As Microsoft.Win32.RegistryKey

#End Region

#Region "Structures"

	''' <summary>
	''' One job's settings; as a Structure, each MOVIE slot holds its own copy, and its String
	''' fields start as Nothing.
	''' </summary>
	Structure CURRENT_FILE

#Region "File"

		Public INPUT_NAME As String
		''' <summary>
		''' Its first three characters are used by check_CDROM as the drive root.
		''' </summary>
		Public INPUT_FILE_MPG As String
		Public INPUT_FILE_D2V As String
		Public INPUT_FILE_AVS As String
		Public INPUT_FILE_IFO As String
		Public INPUT_FOLDER As String
		Public INPUT_FOLDER_TEMP As String
		Public INPUT_FOLDER_SUBS As String
		''' <summary>
		''' Must differ from every earlier job's output path, as check_SAMEAVI enforces.
		''' </summary>
		Public OUTPUT_FILE_AVI As String

#End Region

#Region "VideoCodec"

		''' <summary>
		''' When True, the size, bitrate and QF checks all exit without a dialog.
		''' </summary>
		Public CODEC_ONEPASS As Boolean
		Public CODEC_QUANT As Single
		Public VIDEOSIZE As Integer
		Public BITRATE_CHECKED As Boolean
		Public BITRATE As Integer
		Public QUALITY_FACTOR As Single
		Public FOURCC As String
		Public TFF As Boolean
		Public MOVIE_TYPE As String

#End Region

#Region "Audio/Subs"

		Public FRAMES As Integer
		Public LENGTH As Integer
		''' <summary>
		''' Per-job frame rate, separate from the module-level FPS.
		''' </summary>
		Public FPS As Integer
		Public OVERHEAD As Integer

		Public AUDIO_PRESENT As Boolean
		Public AUDIO_FILENAME As String
		Public AUDIO_AC3 As Boolean
		Public AUDIO_DELAY As String

		Public SUBS_PRESENT As Boolean
		Public SUBS_FILENAME As String
		Public SUBS_INDEX As Integer
		Public SUBS_FORCED As Boolean
		Public SUBS_EXTERNAL As Boolean

#End Region

#Region "Screen"

		Public SCREEN_ASPECT_SEED As String
		Public SCREEN_NEW_ASPECT_RATIO As String
		Public SCREEN_WIDTH As Integer
		Public SCREEN_HEIGHT As Integer
		Public SCREEN_CUTTOP As Integer
		Public SCREEN_CUTBOTTOM As Integer
		Public SCREEN_CUTLEFT As Integer
		Public SCREEN_CUTRIGHT As Integer

#End Region

#Region "Filters"

		Public FILTER_DEINTERLACE As Boolean
		Public FILTER_SHARP As Boolean
		Public FILTER_SMOOTH As Boolean
		Public FILTER_AUTOCROP As String

#End Region

#Region "Job"

		Public DELETE As Boolean
		Public COMPTEST As Boolean

#End Region

#Region "Index"

		Public INDEX_VERSION As String
		Public INDEX_FILECOUNT As Integer
		Public INDEX_STREAMTYPE As Integer
		Public INDEX_MPEGTYPE As Integer
		Public INDEX_ASPECTRATIO As String
		Public INDEX_PICTURESIZE_X As Integer
		Public INDEX_PICTURESIZE_Y As Integer
		Public INDEX_FRAMERATE As Integer
		Public INDEX_ENDTYPE As String
		Public INDEX_PID_AUDIO As String
		Public INDEX_PID_VIDEO As String

#End Region

#Region "DVB"

		Public INPUT_HDTV_SIZE As Boolean
		Public INPUT_HDTV_DOUBLEFRAME As Boolean
		Public INPUT_HDTV_DVB As Boolean

#End Region

#Region "Duration"

		Public DURATION_AUDIO As String
		Public DURATION_VIDEO As String
		Public DURATION_TOTAL As String
		Public DURATION_FPS0 As Integer
		Public DURATION_FPS1 As Integer
		Public DURATION_FPS2 As Integer

#End Region

#Region "Misc"

		Public COMPTEST_VALUE As Integer
		Public COMPTEST_WIDTH As Integer
		Public COMPTEST_HEIGHT As Integer

#End Region

	End Structure

#End Region

End Module
