' Writes encoder settings for the XviD and DivX codecs into the current user's registry before an
' encode, with one public routine per codec and pass type. Each public routine first runs its
' codec's reset routine, then opens that codec's key for writing and fills it from the queue entry
' MOVIE(c). The global index c must therefore select the movie being encoded before any call. XviD
' settings are stored as many separately named values, with the 8x8 byte matrices stored as binary
' data. DivX settings are built into one option string stored under a single value, and KeyFrames
' supplies the keyframe interval for both codecs.
Imports Microsoft.Win32

Module modCODEC

    ''' <summary>
    ''' Both paths are relative to HKEY_CURRENT_USER. XVID_RESET deletes and recreates this whole
    ''' key, so nothing written by an earlier run survives into the next one.
    ''' </summary>
    Public Const REG_PATH_XVID As String = "Software\GNU\XviD"
    Public Const REG_PATH_DIVX As String = "Software\DivXNetworks\DivX4Windows\State"

#Region "XVID DEFAULT MATRIX"
    ''' <summary>
    ''' Each matrix holds 64 bytes, written as eight rows of eight in row-major order. A Byte()
    ''' passed to RegistryKey.SetValue is stored as binary data, so the codec receives the raw 64
    ''' bytes.
    ''' </summary>
    Private MATRIX_INTRA_DEFAULT_XVID() As Byte = _
   {8, 17, 18, 19, 21, 23, 25, 27, _
    17, 18, 19, 21, 23, 25, 27, 28, _
    20, 21, 22, 23, 24, 26, 28, 30, _
    21, 22, 23, 24, 26, 28, 30, 32, _
    22, 23, 24, 26, 28, 30, 32, 35, _
    23, 24, 26, 28, 30, 32, 35, 38, _
    25, 26, 28, 30, 32, 35, 38, 41, _
    27, 28, 30, 32, 35, 38, 41, 45}

    Private MATRIX_INTER_DEFAULT_XVID() As Byte = _
   {16, 17, 18, 19, 20, 21, 22, 23, _
    17, 18, 19, 20, 21, 22, 23, 24, _
    18, 19, 20, 21, 22, 23, 24, 25, _
    19, 20, 21, 22, 23, 24, 26, 27, _
    20, 21, 22, 23, 25, 26, 27, 28, _
    21, 22, 23, 24, 26, 27, 28, 30, _
    22, 23, 24, 26, 27, 28, 30, 31, _
    23, 24, 25, 27, 28, 30, 31, 33}
#End Region

#Region "XVID V3 HOME LR"
    ''' <summary>
    ''' These two matrices are written only when Advanced is True. The single-pass routine picks
    ''' them when CODEC_QUANT is above 2.5, and the multipass routines pick them when BITRATE is
    ''' below 1250.
    ''' </summary>
    Private EQM_V3LR_INTRA() As Byte = _
   {8, 14, 14, 14, 15, 15, 18, 21, _
    14, 14, 14, 14, 15, 16, 19, 22, _
    14, 14, 15, 15, 17, 19, 22, 25, _
    14, 14, 15, 18, 21, 23, 27, 31, _
    15, 15, 17, 21, 26, 30, 35, 40, _
    15, 16, 19, 23, 30, 38, 46, 56, _
    18, 19, 22, 27, 35, 46, 61, 76, _
    21, 22, 25, 31, 40, 56, 76, 99}

    Private EQM_V3LR_INTER() As Byte = _
  {19, 19, 19, 19, 20, 21, 24, 28, _
    19, 19, 19, 19, 20, 22, 26, 29, _
    19, 19, 20, 21, 23, 26, 29, 34, _
    19, 19, 21, 24, 28, 31, 36, 42, _
    20, 20, 23, 28, 35, 41, 48, 55, _
    21, 22, 26, 31, 41, 51, 63, 76, _
    24, 26, 29, 36, 48, 63, 83, 103, _
    28, 29, 34, 42, 55, 76, 103, 134}
#End Region

#Region "XVID V3 HOME HR"
    ''' <summary>
    ''' This is the alternative pair for the same Advanced branches: CODEC_QUANT of 2.5 or less in
    ''' single pass, or BITRATE of 1250 or more in multipass.
    ''' </summary>
    Private EQM_V3HR_INTRA() As Byte = _
  {8, 10, 10, 10, 11, 11, 13, 15, _
    10, 10, 10, 10, 11, 12, 14, 16, _
    10, 10, 11, 11, 13, 14, 16, 18, _
    10, 10, 11, 13, 15, 17, 19, 23, _
    11, 11, 13, 15, 19, 22, 26, 29, _
    11, 12, 14, 17, 22, 28, 34, 41, _
    13, 14, 16, 19, 26, 34, 44, 55, _
    15, 16, 18, 23, 29, 41, 55, 72}

    Private EQM_V3HR_INTER() As Byte = _
   {16, 16, 16, 16, 16, 17, 19, 22, _
    16, 16, 16, 16, 16, 18, 20, 23, _
    16, 16, 16, 17, 19, 20, 23, 27, _
    16, 16, 17, 19, 22, 25, 29, 33, _
    16, 16, 19, 22, 28, 32, 38, 43, _
    17, 18, 20, 25, 32, 41, 50, 60, _
    19, 20, 23, 29, 38, 50, 66, 81, _
    22, 23, 27, 33, 43, 60, 81, 106}
#End Region

#Region "XVID SINGLEPASS"
    ''' <summary>
    ''' Fills the freshly reset XviD key with a constant-quantizer configuration, where CODEC_QUANT
    ''' drives desired_quant and the Advanced flag chooses between two sets of quantization values.
    ''' </summary>
    Public Sub XVID_SINGLEPASS(ByVal Advanced As Boolean)


        'Resets the Codec
        XVID_RESET()

        Dim REG_KEY As RegistryKey
        ' Opening for write only works because XVID_RESET has just recreated the key. If the reset
        ' failed, this call can return Nothing.
        REG_KEY = Registry.CurrentUser.OpenSubKey(REG_PATH_XVID, True)

        'basic
        REG_KEY.SetValue("profile", "Home")
        ' A width of exactly 320 overrides the "Home" profile written on the line above. The
        ' override must come after the default write, or the default would replace it.
        If MOVIE(c).SCREEN_WIDTH = 320 Then REG_KEY.SetValue("profile", "Mobile")
        REG_KEY.SetValue("lum_masking", 0)
        REG_KEY.SetValue("interlacing", 0)
        REG_KEY.SetValue("tff", 0)
        REG_KEY.SetValue("qpel", 0)
        REG_KEY.SetValue("gmc", 0)
        REG_KEY.SetValue("use_bvop", 1)
        ' For the same 320 width, B-frames are switched off by overwriting the default use_bvop of
        ' 1.
        If MOVIE(c).SCREEN_WIDTH = 320 Then REG_KEY.SetValue("use_bvop", 0)
        REG_KEY.SetValue("max_bframes", 1)
        REG_KEY.SetValue("packed", 0)
        REG_KEY.SetValue("mode", 0)
        ' All three XviD routines point stats at the same file in the application's startup
        ' folder, so data left there by one run is at the same path for the next.
        REG_KEY.SetValue("stats", Application.StartupPath & "\video.pass")
        REG_KEY.SetValue("rc_reaction_delay_factor", 16)
        REG_KEY.SetValue("rc_averaging_period", 100)
        REG_KEY.SetValue("rc_buffer", 100)
        ' The quantizer is scaled by 100 and stored as an integer. For example, a CODEC_QUANT of
        ' 2.5 gives 250.0, CStr turns that into "250", and the stored value is 250.
        REG_KEY.SetValue("desired_quant", Integer.Parse(CStr(MOVIE(c).CODEC_QUANT * 100)))
        REG_KEY.SetValue("quality", "(User defined)")
        REG_KEY.SetValue("motion_search", 6)
        REG_KEY.SetValue("vhq_bframe", 1)
        REG_KEY.SetValue("chromame", 1)
        REG_KEY.SetValue("frame_drop_ratio", 0)
        ' KeyFrames returns 240, 250 or 300 depending on INDEX_MOVIE_TYPE.
        REG_KEY.SetValue("max_key_interval", KeyFrames)
        REG_KEY.SetValue("min_iquant", 1)
        REG_KEY.SetValue("max_iquant", 15)
        REG_KEY.SetValue("min_pquant", 1)
        REG_KEY.SetValue("max_pquant", 15)
        REG_KEY.SetValue("min_bquant", 1)
        REG_KEY.SetValue("max_bquant", 15)
        REG_KEY.SetValue("trellis_quant", 1)

        'advanced defaults
        REG_KEY.SetValue("fourcc_used", 0)
        REG_KEY.SetValue("debug", 0)
        REG_KEY.SetValue("display_status", 0)
        REG_KEY.SetValue("vop_debug", 0)
        REG_KEY.SetValue("container_type", 1)
        REG_KEY.SetValue("num_zones", 0)
        REG_KEY.SetValue("num_threads", 0)
        ' Exactly one of the two branches runs, and each writes its own matrix pair, so
        ' qmatrix_intra and qmatrix_inter are always set.
        If Not Advanced Then
            REG_KEY.SetValue("vhq_mode", 1)
            REG_KEY.SetValue("quant_type", 0)
            REG_KEY.SetValue("bquant_ratio", 150)
            REG_KEY.SetValue("bquant_offset", 100)
            REG_KEY.SetValue("turbo", 1)
            REG_KEY.SetValue("qmatrix_intra", MATRIX_INTRA_DEFAULT_XVID)
            REG_KEY.SetValue("qmatrix_inter", MATRIX_INTER_DEFAULT_XVID)
        ElseIf Advanced = True Then
            REG_KEY.SetValue("vhq_mode", 2)
            REG_KEY.SetValue("quant_type", 2)
            REG_KEY.SetValue("bquant_ratio", 162)
            REG_KEY.SetValue("bquant_offset", 0)
            REG_KEY.SetValue("turbo", 0)
            ' The comparison is strict. A quantizer of 3 selects the LR matrices, while exactly
            ' 2.5 falls to the HR pair.
            If MOVIE(c).CODEC_QUANT > 2.5 Then
                REG_KEY.SetValue("qmatrix_intra", EQM_V3LR_INTRA)
                REG_KEY.SetValue("qmatrix_inter", EQM_V3LR_INTER)
            Else
                REG_KEY.SetValue("qmatrix_intra", EQM_V3HR_INTRA)
                REG_KEY.SetValue("qmatrix_inter", EQM_V3HR_INTER)
            End If
        End If

        REG_KEY.Close()
        REG_KEY = Nothing
    End Sub
#End Region

#Region "XVID MULTIPASS 1"
    ''' <summary>
    ''' Uses the same layout as the single-pass routine but writes mode 1 with the two first-pass
    ''' flags instead of the quantizer and rate-control values. In the Advanced branch, the matrix
    ''' choice depends on BITRATE rather than on CODEC_QUANT.
    ''' </summary>
    Public Sub XVID_MULTIPASS_1(ByVal Advanced As Boolean)

        'Resets the Codec
        XVID_RESET()

        Dim REG_KEY As RegistryKey
        REG_KEY = Registry.CurrentUser.OpenSubKey(REG_PATH_XVID, True)

        'basic
        REG_KEY.SetValue("profile", "Home")
        If MOVIE(c).SCREEN_WIDTH = 320 Then REG_KEY.SetValue("profile", "Mobile")
        REG_KEY.SetValue("lum_masking", 0)
        REG_KEY.SetValue("interlacing", 0)
        REG_KEY.SetValue("tff", 0)
        REG_KEY.SetValue("qpel", 0)
        REG_KEY.SetValue("gmc", 0)
        REG_KEY.SetValue("use_bvop", 1)
        If MOVIE(c).SCREEN_WIDTH = 320 Then REG_KEY.SetValue("use_bvop", 0)
        REG_KEY.SetValue("max_bframes", 1)
        REG_KEY.SetValue("packed", 0)
        REG_KEY.SetValue("mode", 1)
        REG_KEY.SetValue("stats", Application.StartupPath & "\video.pass")
        REG_KEY.SetValue("full1pass", 0)
        REG_KEY.SetValue("discard1pass", 1)
        REG_KEY.SetValue("quality", "(User defined)")
        REG_KEY.SetValue("motion_search", 6)
        REG_KEY.SetValue("vhq_bframe", 1)
        REG_KEY.SetValue("chromame", 1)
        REG_KEY.SetValue("frame_drop_ratio", 0)
        REG_KEY.SetValue("max_key_interval", KeyFrames)
        REG_KEY.SetValue("trellis_quant", 1)

        'advanced defaults
        REG_KEY.SetValue("fourcc_used", 0)
        REG_KEY.SetValue("debug", 0)
        REG_KEY.SetValue("display_status", 0)
        REG_KEY.SetValue("vop_debug", 0)
        REG_KEY.SetValue("container_type", 1)
        REG_KEY.SetValue("num_zones", 0)
        REG_KEY.SetValue("num_threads", 0)
        If Not Advanced Then
            REG_KEY.SetValue("vhq_mode", 1)
            REG_KEY.SetValue("quant_type", 0)
            REG_KEY.SetValue("bquant_ratio", 150)
            REG_KEY.SetValue("bquant_offset", 100)
            REG_KEY.SetValue("turbo", 1)
            REG_KEY.SetValue("qmatrix_intra", MATRIX_INTRA_DEFAULT_XVID)
            REG_KEY.SetValue("qmatrix_inter", MATRIX_INTER_DEFAULT_XVID)
        ElseIf Advanced = True Then
            REG_KEY.SetValue("vhq_mode", 2)
            REG_KEY.SetValue("quant_type", 2)
            REG_KEY.SetValue("bquant_ratio", 162)
            REG_KEY.SetValue("bquant_offset", 0)
            REG_KEY.SetValue("turbo", 0)
            ' The comparison is strict. A bitrate of 1000 selects the LR matrices, while exactly
            ' 1250 selects the HR pair.
            If MOVIE(c).BITRATE < 1250 Then
                REG_KEY.SetValue("qmatrix_intra", EQM_V3LR_INTRA)
                REG_KEY.SetValue("qmatrix_inter", EQM_V3LR_INTER)
            Else
                REG_KEY.SetValue("qmatrix_intra", EQM_V3HR_INTRA)
                REG_KEY.SetValue("qmatrix_inter", EQM_V3HR_INTER)
            End If
        End If

        REG_KEY.Close()
        REG_KEY = Nothing
    End Sub
#End Region

#Region "XVID MULTIPASS 2"
    ''' <summary>
    ''' Writes mode 2 together with the target bitrate and the overflow and curve settings, pointing
    ''' at the same stats file as the first pass.
    ''' </summary>
    Public Sub XVID_MULTIPASS_2(ByVal Advanced As Boolean)


        'Resets the Codec
        XVID_RESET()

        Dim REG_KEY As RegistryKey
        REG_KEY = Registry.CurrentUser.OpenSubKey(REG_PATH_XVID, True)

        'basic
        REG_KEY.SetValue("profile", "Home")
        If MOVIE(c).SCREEN_WIDTH = 320 Then REG_KEY.SetValue("profile", "Mobile")
        REG_KEY.SetValue("lum_masking", 0)
        REG_KEY.SetValue("overflow_control_strength", 5)
        REG_KEY.SetValue("twopass_max_overflow_improvement", 10)
        REG_KEY.SetValue("twopass_max_overflow_degradation", 15)
        REG_KEY.SetValue("curve_compression_high", 5)
        REG_KEY.SetValue("curve_compression_low", 5)
        REG_KEY.SetValue("min_iquant", 1)
        REG_KEY.SetValue("max_iquant", 15)
        REG_KEY.SetValue("min_pquant", 1)
        REG_KEY.SetValue("max_pquant", 15)
        REG_KEY.SetValue("min_bquant", 1)
        REG_KEY.SetValue("max_bquant", 15)
        REG_KEY.SetValue("interlacing", 0)
        REG_KEY.SetValue("tff", 0)
        REG_KEY.SetValue("qpel", 0)
        REG_KEY.SetValue("gmc", 0)
        REG_KEY.SetValue("use_bvop", 1)
        If MOVIE(c).SCREEN_WIDTH = 320 Then REG_KEY.SetValue("use_bvop", 0)
        REG_KEY.SetValue("max_bframes", 1)
        REG_KEY.SetValue("packed", 0)
        REG_KEY.SetValue("mode", 2)
        REG_KEY.SetValue("stats", Application.StartupPath & "\video.pass")
        REG_KEY.SetValue("keyframe_boost", 10)
        REG_KEY.SetValue("kfthreshold", 1)
        REG_KEY.SetValue("kfreduction", 20)
        REG_KEY.SetValue("use_2pass_bitrate", 1)
        ' The bitrate is written here, before the increment at the end of the routine, so this
        ' call stores the value as it was on entry.
        REG_KEY.SetValue("bitrate", MOVIE(c).BITRATE)
        REG_KEY.SetValue("quality", "(User defined)")
        REG_KEY.SetValue("motion_search", 6)
        REG_KEY.SetValue("vhq_bframe", 1)
        REG_KEY.SetValue("chromame", 1)
        REG_KEY.SetValue("frame_drop_ratio", 0)
        REG_KEY.SetValue("max_key_interval", KeyFrames)
        REG_KEY.SetValue("trellis_quant", 1)
        REG_KEY.SetValue("qmatrix_intra", MATRIX_INTRA_DEFAULT_XVID)
        REG_KEY.SetValue("qmatrix_inter", MATRIX_INTER_DEFAULT_XVID)

        'advanced
        REG_KEY.SetValue("fourcc_used", 0)
        REG_KEY.SetValue("debug", 0)
        REG_KEY.SetValue("display_status", 0)
        REG_KEY.SetValue("vop_debug", 0)
        REG_KEY.SetValue("container_type", 1)
        REG_KEY.SetValue("num_zones", 0)
        REG_KEY.SetValue("num_threads", 0)
        If Not Advanced Then
            REG_KEY.SetValue("vhq_mode", 1)
            REG_KEY.SetValue("quant_type", 0)
            REG_KEY.SetValue("bquant_ratio", 150)
            REG_KEY.SetValue("bquant_offset", 100)
            REG_KEY.SetValue("turbo", 1)
            REG_KEY.SetValue("qmatrix_intra", MATRIX_INTRA_DEFAULT_XVID)
            REG_KEY.SetValue("qmatrix_inter", MATRIX_INTER_DEFAULT_XVID)
        ElseIf Advanced = True Then
            REG_KEY.SetValue("vhq_mode", 2)
            REG_KEY.SetValue("quant_type", 2)
            REG_KEY.SetValue("bquant_ratio", 162)
            REG_KEY.SetValue("bquant_offset", 0)
            REG_KEY.SetValue("turbo", 0)
            ' The Advanced branch uses the same 1250 threshold as the first pass, so the two
            ' passes choose the same matrix pair for an unchanged BITRATE.
            If MOVIE(c).BITRATE < 1250 Then
                REG_KEY.SetValue("qmatrix_intra", EQM_V3LR_INTRA)
                REG_KEY.SetValue("qmatrix_inter", EQM_V3LR_INTER)
            Else
                REG_KEY.SetValue("qmatrix_intra", EQM_V3HR_INTRA)
                REG_KEY.SetValue("qmatrix_inter", EQM_V3HR_INTER)
            End If
        End If

        ' This changes the queue entry itself, after its value has already been stored. Each call
        ' with BITRATE_CHECKED set raises MOVIE(c).BITRATE by another 2, for example from 900 to
        ' 902, and later readers see the raised value.
        If MOVIE(c).BITRATE_CHECKED Then MOVIE(c).BITRATE += 2
        REG_KEY.Close()
        REG_KEY = Nothing
    End Sub
#End Region

#Region "DIVX SINGLEPASS"
    ''' <summary>
    ''' Builds one DivX option string for a quantizer-based run. It starts from defaults, lets
    ''' Advanced and a width of 320 replace individual pieces, then joins the pieces in a fixed
    ''' order.
    ''' </summary>
    Public Sub DIVX_SINGLEPASS(ByVal Advanced As Boolean)

        Dim REG_PATH As RegistryKey
        Dim DIVX_STRING As String
        Dim DEFAULT_STRING As String
        Dim DIVX_QUANT As String

        DIVX_RESET()

        REG_PATH = Registry.CurrentUser.OpenSubKey(REG_PATH_DIVX, True)

        DIVX_STRING = ""
        ' Each piece begins with its own leading space, so the pieces can be joined without adding
        ' separators.
        Dim DIVX_VBV As String = " -vbv 4854000,3145728,3145728"
        Dim DIVX_SIZE As String = ""
        Dim DIVX_PROFILE As String = " -profile=3"
        Dim DIVX_BVOP As String = " -b 1"

        DIVX_QUANT = ""

        ' Advanced only adds the two pieces set here; all other pieces keep their defaults.
        If Advanced Then
            DIVX_SIZE = " -pq 7670"
            DIVX_QUANT = " -quantization=2"
        End If


        ' A width of 320 replaces the VBV, profile and B-frame pieces together. It is checked
        ' after the Advanced block, but the two blocks set different variables.
        If MOVIE(c).SCREEN_WIDTH = 320 Then
            DIVX_VBV = " -vbv 600000,655360,655360"
            DIVX_PROFILE = " -profile=2"
            DIVX_BVOP = " -b 0"
        End If

        ' The quantizer text has any comma replaced by a period. Under a culture whose decimal
        ' separator is a comma, 2.5 would otherwise print as "2,5". The startup path is wrapped in
        ' double quotes so a folder name containing spaces stays one argument.
        DIVX_STRING = "-bv1q " & MOVIE(c).CODEC_QUANT.ToString.Replace(",", ".") _
            & DIVX_VBV _
            & " -dir """ & Application.StartupPath & """" _
            & DIVX_SIZE _
            & DIVX_BVOP _
            & " -key " & KeyFrames.ToString _
            & DIVX_PROFILE _
            & DIVX_QUANT _
            & " -thread_delay=1"

        ' The name of the value to write is taken from the key's unnamed default value, so the
        ' option string is stored under whatever name that default currently holds.
        DEFAULT_STRING = REG_PATH.GetValue("")
        REG_PATH.SetValue(DEFAULT_STRING, DIVX_STRING)

        REG_PATH.Close()
        REG_PATH = Nothing
        DEFAULT_STRING = Nothing
        DIVX_QUANT = Nothing
        DIVX_SIZE = Nothing
        DIVX_VBV = Nothing
        DIVX_BVOP = Nothing
        DIVX_PROFILE = Nothing
        DIVX_STRING = Nothing
    End Sub
#End Region

#Region "DIVX MULTIPASS 1"
    ''' <summary>
    ''' This routine differs from the single-pass one only in its opening option, which carries a
    ''' bitrate instead of a quantizer, and in the extra " -w" after the directory.
    ''' </summary>
    Public Sub DIVX_MULTIPASS_1(ByVal Advanced As Boolean)

        Dim REG_PATH As RegistryKey
        Dim DIVX_STRING As String
        Dim DEFAULT_STRING As String
        Dim DIVX_QUANT As String

        DIVX_RESET()
        REG_PATH = Registry.CurrentUser.OpenSubKey(REG_PATH_DIVX, True)

        DIVX_STRING = ""
        Dim DIVX_VBV As String = " -vbv 4854000,3145728,3145728"
        Dim DIVX_SIZE As String = ""
        Dim DIVX_PROFILE As String = " -profile=3"
        Dim DIVX_BVOP As String = " -b 1"

        DIVX_QUANT = ""

        If Advanced Then
            DIVX_SIZE = " -pq 7670"
            DIVX_QUANT = " -quantization=2"
        End If

        If MOVIE(c).SCREEN_WIDTH = 320 Then
            DIVX_VBV = " -vbv 600000,655360,655360"
            DIVX_PROFILE = " -profile=2"
            DIVX_BVOP = " -b 0"
        End If

        ' The bitrate is multiplied by 1000 before concatenation. For example, a BITRATE of 900
        ' produces "-bvn1 900000" followed by the VBV piece.
        DIVX_STRING = "-bvn1 " & (MOVIE(c).BITRATE * 1000) _
            & DIVX_VBV _
            & " -dir """ & Application.StartupPath & """ -w" _
            & DIVX_SIZE _
            & DIVX_BVOP _
            & " -key " & KeyFrames.ToString _
            & DIVX_PROFILE _
            & DIVX_QUANT _
            & " -thread_delay=1"

        DEFAULT_STRING = REG_PATH.GetValue("")
        REG_PATH.SetValue(DEFAULT_STRING, DIVX_STRING)

        REG_PATH.Close()
        REG_PATH = Nothing
        DEFAULT_STRING = Nothing
        DIVX_QUANT = Nothing
        DIVX_SIZE = Nothing
        DIVX_VBV = Nothing
        DIVX_BVOP = Nothing
        DIVX_PROFILE = Nothing
        DIVX_STRING = Nothing
    End Sub
#End Region

#Region "DIVX MULTIPASS 2"
    ''' <summary>
    ''' Builds the same kind of string as the first pass but with the "-bvnn" opening option.
    ''' </summary>
    Public Sub DIVX_MULTIPASS_2(ByVal Advanced As Boolean)

        Dim REG_PATH As RegistryKey
        Dim DIVX_STRING As String
        Dim DEFAULT_STRING As String
        Dim DIVX_QUANT As String

        DIVX_RESET()
        REG_PATH = Registry.CurrentUser.OpenSubKey(REG_PATH_DIVX, True)

        DIVX_STRING = ""
        Dim DIVX_VBV As String = " -vbv 4854000,3145728,3145728"
        Dim DIVX_SIZE As String = ""
        Dim DIVX_PROFILE As String = " -profile=3"
        Dim DIVX_BVOP As String = " -b 1"

        DIVX_QUANT = ""

        If Advanced Then
            DIVX_SIZE = " -pq 7670"
            DIVX_QUANT = " -quantization=2"
        End If

        If MOVIE(c).SCREEN_WIDTH = 320 Then
            DIVX_VBV = " -vbv 600000,655360,655360"
            DIVX_PROFILE = " -profile=2"
            DIVX_BVOP = " -b 0"
        End If

        ' Unlike the other two DivX routines, this string has no " -key" piece, so KeyFrames is
        ' not used here.
        DIVX_STRING = "-bvnn " & (MOVIE(c).BITRATE * 1000) _
            & DIVX_VBV _
            & " -dir """ & Application.StartupPath & """ -w" _
            & DIVX_SIZE _
            & DIVX_BVOP _
            & DIVX_PROFILE _
            & DIVX_QUANT _
            & " -thread_delay=1"

        DEFAULT_STRING = REG_PATH.GetValue("")
        REG_PATH.SetValue(DEFAULT_STRING, DIVX_STRING)

        REG_PATH.Close()
        REG_PATH = Nothing
        DEFAULT_STRING = Nothing
        DIVX_QUANT = Nothing
        DIVX_SIZE = Nothing
        DIVX_VBV = Nothing
        DIVX_BVOP = Nothing
        DIVX_PROFILE = Nothing
        DIVX_STRING = Nothing
    End Sub
#End Region

#Region "KEYFRAMES"
    ''' <summary>
    ''' Only the exact strings "FILM" and "PAL" are matched. "NTSC", an empty value or any other
    ''' text falls to Case Else and yields 300.
    ''' </summary>
    Private Function KeyFrames() As Integer
        Select Case MOVIE(c).INDEX_MOVIE_TYPE
            Case "FILM"
                Return 240
            Case "PAL"
                Return 250
            Case Else
                Return 300
        End Select
    End Function
#End Region

#Region "XVID RESET"
    ''' <summary>
    ''' Clears any existing XviD settings by deleting the whole key tree, then creates an empty key,
    ''' so every value the caller writes starts from nothing.
    ''' </summary>
    Private Sub XVID_RESET()

        Try

            Dim REG_KEY As RegistryKey
            REG_KEY = Registry.CurrentUser.OpenSubKey(REG_PATH_XVID, True)

            ' The handle opened above is closed before the delete, so this routine holds no open
            ' handle on the key it removes. When the key does not exist yet, only the create step
            ' runs.
            If Not REG_KEY Is Nothing Then
                REG_KEY.Close()
                Registry.CurrentUser.DeleteSubKeyTree(REG_PATH_XVID)
            End If

            REG_KEY = Registry.CurrentUser.CreateSubKey(REG_PATH_XVID)
            REG_KEY.Close()
            REG_KEY = Nothing

        Catch ex As Exception

            ' Exceptions are passed to GlobalErrorHandler instead of propagating, so the calling
            ' routine still goes on to its own OpenSubKey.
            GlobalErrorHandler(ex)

        End Try
    End Sub
#End Region

#Region "DIVX RESET"
    ''' <summary>
    ''' Only makes sure the DivX key exists. Unlike XVID_RESET, it deletes nothing, so values
    ''' already under the key remain, including the default value that the DivX routines read as the
    ''' name of the value to write.
    ''' </summary>
    Private Sub DIVX_RESET()
        Try
            Dim REG_KEY As RegistryKey
            REG_KEY = Registry.CurrentUser.OpenSubKey(REG_PATH_DIVX, True)

            If REG_KEY Is Nothing Then REG_KEY = Registry.CurrentUser.CreateSubKey(REG_PATH_DIVX)
            REG_KEY.Close()
            ' CreateSubKey opens the key if it already exists, so this second call succeeds
            ' whether or not the line above had to create the key.
            REG_KEY = Registry.CurrentUser.CreateSubKey(REG_PATH_DIVX)
            REG_KEY.Close()
            REG_KEY = Nothing

        Catch ex As Exception
            ' Failures go to GlobalErrorHandler in the same way as in XVID_RESET, and the calling
            ' DivX routine continues afterwards.
            GlobalErrorHandler(ex)
        End Try

    End Sub
#End Region

End Module
