''' <summary>
''' Holds the program-wide state that the script builders read: a fixed array of per-movie settings,
''' system info, timers and flags. The routines in mod_SCRIPTS read only MOVIE(c), so the shared
''' index c must point at the right slot before any of them run. DEINTERLACE_SCRIPT writes its
''' decision back into DEINTMESSAGE as a DEINT value.
''' </summary>
Module mod_SETUP
    Public Structure SYSTEMINFO
        Dim CPU_NAME As String
        Dim CPU_ID As String
        Dim CPU_SPEED As String
        Dim OS_NAME As String
        Dim OS_TYPE As String
        Dim AVISYNTH As Boolean
        Dim VOBSUB As Boolean
        Dim CODEC As Boolean
    End Structure
    ''' <summary>
    ''' The scripts build paths by joining INPUT_FOLDER_TEMP directly to file names such as
    ''' "subs.idx", so that folder must end with a path separator.
    ''' </summary>
    Public Structure CURRENT_FILE
        Dim INPUT_FILE_MPG As String
        Dim INPUT_FILE_D2V As String
        Dim INPUT_FILE_AVS As String
        Dim INPUT_FOLDER As String ' input folder mpg
        Dim INPUT_FOLDER_TEMP As String ' temp 
        Dim OUTPUT_FILE_AVI As String
        Dim OUTPUT_FOLDER As String
        Dim INPUT_FILE_IFO As String 'subtitles and all that
        'parameters
        Dim CONVERSION_MODE As String ' NORMAL / SPLIT / JOIN
        Dim VIDEO_SIZE As Integer
        Dim VIDEO_BITRATE As Integer
        Dim VIDEO_QUANT As String ' CRF / QUANT 
        Dim VIDEO_QUANT_XVID As Integer ' CRF / QUANT 
        Dim VIDEO_FOURCC As String
        Dim QUALITY_FACTOR As String
        Dim FRAMES As Integer
        Dim LENGTH As Integer
        Dim FPS As Integer
        Dim AUDIO_PRESENT As Boolean
        Dim AUDIO_FILENAME As String
        Dim AUDIO_TRACK As String
        Dim AUDIO_BITRATE As Integer ' base it on the audio file brate 
        Dim AUDIO_AC3 As Boolean
        ''' <summary>
        ''' Milliseconds as text. The audio script converts it with CDbl and divides by 1000, so
        ''' "250" becomes DelayAudio(0.25). A value of "0" writes no delay line.
        ''' </summary>
        Dim AUDIO_DELAY As String
        Dim SUBS_PRESENT As Boolean
        Dim SUBS_INDEX As Integer
        Dim SUBS_CC As Boolean
        ''' <summary>
        ''' "EXT" only drops the subtitle line from the conversion script. The preview script still
        ''' adds it.
        ''' </summary>
        Dim SUBS_TYPE As String 'INT or EXT or EMB
        Dim SCREEN_WIDTH As Integer
        Dim SCREEN_HEIGHT As Integer
        ''' <summary>
        ''' Added to the autocrop margins: horizontal plus 2 on top and bottom, vertical plus 4 on
        ''' left and right. For example, 6 gives topadd=8 and bottomadd=8.
        ''' </summary>
        Dim SCREEN_CUT_HORIZONTAL As Integer
        Dim SCREEN_CUT_VERTICAL As Integer
        Dim FILTER_DEINTERLACE As Boolean
        Dim FILTER_SMOOTH As Integer
        Dim FILTER_AUTOCROP As Integer
        Dim HQ As Boolean
        Dim INDEX_VERSION As String
        Dim INDEX_FILECOUNT As Integer
        Dim INDEX_STREAMTYPE As Integer
        Dim INDEX_MPEGTYPE As Integer
        Dim INDEX_ASPECTRATIO As String
        Dim INDEX_PICTURESIZE_X As Integer
        Dim INDEX_PICTURESIZE_Y As Integer
        Dim INDEX_FRAMERATE As Integer
        Dim INDEX_MOVIE_TYPE As String
        Dim INDEX_HDTV_DOUBLEFRAME As Boolean ' cut half
        Dim INDEX_ENDTYPE As String
        ''' <summary>
        ''' For NTSC input whose end type is not FILM, a value below 90 selects Decimate mode 1.
        ''' Otherwise FieldDeinterlace is used.
        ''' </summary>
        Dim INDEX_ENDVALUE As Integer
        Dim DURATION_INDEX As String
        Dim DURATION_AUDIO As String
        Dim DURATION_VIDEO As String
        Dim DURATION_TOTAL As String
        Dim DURATION_FPS0 As Integer
        Dim DURATION_FPS1 As Integer
        Dim DURATION_FPS2 As Integer
    End Structure
    Public Enum DEINT
        NONE
        NORMAL
        MOSTLYFILM
        MOSTLYNTSC
    End Enum
#Region "Variables"
    Public PROGRAM_DATA As String = String.Empty
    Public INFO As SYSTEMINFO ' current system info
    Public _sTime As DateTime
    Public _sTimeV As DateTime
    Public _sTimeA As DateTime
    Public _eTime As DateTime
    Public _eTimeV As DateTime
    Public _eTimeA As DateTime
    Public _dTime As TimeSpan
    Public FPS As Integer
    Public AudioTracks() As String ' to feed the audio track combobox
    ''' <summary>
    ''' The upper bound is MAXIMUM_INPUT_FILES - 1, which gives 32 slots, 0 to 31. Any value of c
    ''' outside that range fails on access.
    ''' </summary>
    Public MOVIE(MAXIMUM_INPUT_FILES - 1) As CURRENT_FILE ' contains all file specific data
    Public MovieLoaded As Boolean
    Public CRITICAL_STOP As Boolean
    Public CRITICAL_ERROR As Boolean
    Public CONVERSION_ACTIVE As Boolean
    Public c As Integer ' movie-variable for arrays
    Public MOVIE_COUNT As Integer
    Public Const RELEASE_DATE As String = "22nd August 2010"
    Public Const JOBS_LIST As String = "\avi.NET.joblist"
    Public Const MAXIMUM_INPUT_FILES As Integer = 32
    Public SCREENSAVER_VALUE As String
    Public CURRENT_TIME As DateTime
    ''' <summary>
    ''' Written verbatim into the initial script as fixed_aspect, which divides the cropped height.
    ''' It must therefore be valid numeric script text.
    ''' </summary>
    Public SCREEN_ASPECT_SEED As String
    Public WORKER As String
    ''' <summary>
    ''' Stored as an Integer that holds a DEINT value. The initial 0 equals DEINT.NONE.
    ''' </summary>
    Public DEINTMESSAGE As Integer = 0
#End Region
End Module
