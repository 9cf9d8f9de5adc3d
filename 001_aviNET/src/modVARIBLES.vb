''' <summary>
''' Global state shared across the program, including the job queue and the index of the movie being
''' processed.
''' </summary>
Module modVARIBLES

    Public _sTime, _
           _sTimeV, _
           _sTimeA, _
           _eTime, _
           _eTimeV, _
           _eTimeA As DateTime

    Public _dTime As TimeSpan

    Public FPS As Integer
    Public AudioTracks() As String
    Public ErrorOccured As Boolean
    Public StopPressed As Boolean
    Public MovieLoaded As Boolean
    Public _Error As Boolean
    Public subsPGC As Integer
    Public subsANGLE As Integer

    ''' <summary>
    ''' This is a Structure, so a local copy of MOVIE(c) does not change the array. Code that writes
    ''' through MOVIE(c) directly, as the BITRATE increment does, changes the stored entry.
    ''' </summary>
    Public Structure CURRENT_FILE

        Dim INPUT_FILE_MPG As String      'Input filename(s) mpeg format
        Dim INPUT_FILE_D2V As String      'Input filename d2v
        Dim INPUT_FILE_AVS As String      'Input filename avs
        Dim INPUT_FOLDER As String        'Where the extracted streams will be
        Dim INPUT_FOLDER_TEMP As String   'Where the extracted streams will be
        Dim OUTPUT_FILE_AVI As String     'Output avi filename
        Dim OUTPUT_FOLDER As String       'Ouput drectory to save the files
        Dim INPUT_FILE_IFO As String

        Dim CODEC_ONEPASS As Boolean      'Codec OnePass
        ''' <summary>
        ''' Used by the single-pass subs: multiplied by 100 for XviD, and written as text for DivX.
        ''' A value above 2.5 selects the LR matrices.
        ''' </summary>
        Dim CODEC_QUANT As Single         'Codec Quant
        Dim VIDEOSIZE As Integer          'Size of the video(should be removed)
        Dim BITRATE_CHECKED As Boolean    'Is bitrate checked
        ''' <summary>
        ''' Read by the multipass subs and multiplied by 1000 for DivX. It is raised by 2 after each
        ''' XviD second pass when BITRATE_CHECKED is set.
        ''' </summary>
        Dim BITRATE As Integer            'Codec Bitrate
        Dim QUALITY_FACTOR As Single      'Quality Factor for bitrate calc.
        Dim FOURCC As String
        Dim FRAMES As Integer             'Total Number of Frames extracted
        Dim LENGTH As Integer             'Total Length of the video(unextracted)
        Dim FPS As Integer                'FPS of the movie(should be eliminated)

        Dim AUDIO_PRESENT As Boolean      'Indicates if there is audio present
        Dim AUDIO_FILENAME As String      'Audio filename in mpeg if available
        Dim AUDIO_TRACK As String         'Audio track to be extracted/encoded
        Dim AUDIO_BITRATE As Integer      'Audio Bitrate
        Dim AUDIO_AC3 As Boolean          'Indicates the track is AC3(true-AC3,false-MPG)
        Dim AUDIO_DELAY As String

        Dim SUBS_PRESENT As Boolean       'Indicates if there are subs to be added
        Dim SUBS_INDEX As Integer         'Index of subs
        Dim SUBS_FORCED As Boolean        'Indicates if there it's a forced subtitle
        Dim SUBS_EXTERNAL As Boolean

        ''' <summary>
        ''' A width of exactly 320 switches both codecs to the smaller profile with B-frames turned
        ''' off.
        ''' </summary>
        Dim SCREEN_WIDTH As Integer       'Screen width 352, 320, etc
        Dim SCREEN_HEIGHT As Integer      'Screen height 240, 480, etc
        Dim SCREEN_CUT_HORIZONTAL As Integer 'How much smaller the screen is vertically 0,1,2,3,4...
        Dim SCREEN_CUT_VERTICAL As Integer 'How much smaller the screen is horizontally 0,1,2,3,4...

        Dim FILTER_DEINTERLACE As Boolean 'Force all PG withi FILM to be Progressive Frames(used to force all CDRIP to Progressive)
        Dim FILTER_SMOOTH As Decimal      'Amount of smoothing to be applied(0-no smooth; .5-light; 1-average; 3-heavy)
        Dim FILTER_AUTOCROP As Integer    'Autocrop video
    
        Dim ADVANCED As Boolean           'indicate an advanced imput for xvid/divx

        Dim DELETE As Boolean             'Marks the movie to be deleted if abort is pressed

        Dim INDEX_VERSION As String       '0.2
        Dim INDEX_FILECOUNT As Integer    'X video files found
        Dim INDEX_STREAMTYPE As Integer   '0 - Program, 1 - Transport, 2 - Elementary
        Dim INDEX_MPEGTYPE As Integer     '0 - MPEG1, 1 - MPEG 2
        Dim INDEX_ASPECTRATIO As String   'WidthXHeight
        Dim INDEX_PICTURESIZE_X As Integer
        Dim INDEX_PICTURESIZE_Y As Integer
        Dim INDEX_FRAMERATE As Integer    '0 - 23.97(FILM)/5 - 25(PAL)/6 - 30(NTSC)
        ''' <summary>
        ''' KeyFrames matches only "FILM" and "PAL". Any other value gets the 300-frame interval.
        ''' </summary>
        Dim INDEX_MOVIE_TYPE As String    'FILM - PAL - NTSC
        Dim INDEX_HDTV_DOUBLEFRAME As Boolean
        Dim INDEX_TFF As Boolean
        Dim INDEX_ENDTYPE As String       'Minutes or frames codec will process
        Dim INDEX_ENDVALUE As Integer     'Minutes or frames
        Dim DURATION_INDEX As String      'Total video duration based on index generation
        Dim DURATION_AUDIO As String      'Total length of the audio file (ac3/mp2)
        Dim DURATION_VIDEO As String      'Total length of the final std. mpeg file
        Dim DURATION_TOTAL As String      'Total length(both vid. and audio)
        Dim DURATION_FPS0 As Integer      'Progressive Frames
        Dim DURATION_FPS1 As Integer      'Film Frames
        Dim DURATION_FPS2 As Integer      'Progressive Sequence MPEG2

    End Structure

    'Defines an array that will contain all the movies in the que
    Public MOVIE(15) As CURRENT_FILE
    Public COUNTDOWN_TO_SHUTDOWN As Integer

    Public Const JOBS_LIST As String = "avi.jl"
    ''' <summary>
    ''' The index into MOVIE of the movie being encoded. A value outside 0 to 15 throws
    ''' IndexOutOfRangeException in every codec sub.
    ''' </summary>
    Public c As Integer
    Public SCREENSAVER_VALUE As String
    Public CURRENT_TIME As DateTime
    Public SCREEN_ASPECT_SEED As String

End Module
