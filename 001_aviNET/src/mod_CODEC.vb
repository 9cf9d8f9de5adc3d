' Writes encoder settings into the current user's registry ahead of an encode. The XVID_ routines
' fill the key at REG_PATH_XVID with many named values, while the DIVX_ routines build one option
' string and store it under the key at REG_PATH_DIVX. Each public routine first calls its matching
' reset routine, then opens the key for writing, writes values taken from MOVIE(c), PROGRAM_DATA
' and KeyFrames, and closes the key. The Advanced flag switches between two groups of quality
' settings. On the XVID_ side it also chooses which pair of the 64-entry byte matrices is written.
Option Strict On
Option Explicit On
Imports Microsoft.Win32
Module mod_CODEC

    ''' <summary>
    ''' Path under HKEY_CURRENT_USER; XVID_RESET deletes and recreates this whole tree, so anything
    ''' stored beneath it is lost on every XVID_ call.
    ''' </summary>
    Private Const REG_PATH_XVID As String = "Software\GNU\XviD"
    ''' <summary>
    ''' Path under HKEY_CURRENT_USER whose unnamed default value supplies the name of the value that
    ''' the DIVX_ routines overwrite.
    ''' </summary>
    Private Const REG_PATH_DIVX As String = "Software\DivXNetworks\DivX4Windows\State"

    ''' <summary>
    ''' Written as qmatrix_intra when Advanced is False; its 64 entries are read row by row as an 8
    ''' by 8 table, and passing a Byte() to SetValue stores a binary registry value.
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

    ''' <summary>
    ''' Inter counterpart of MATRIX_INTRA_DEFAULT_XVID, written as qmatrix_inter under the same
    ''' conditions.
    ''' </summary>
    Private MATRIX_INTER_DEFAULT_XVID() As Byte = _
    {16, 17, 18, 19, 20, 21, 22, 23, _
    17, 18, 19, 20, 21, 22, 23, 24, _
    18, 19, 20, 21, 22, 23, 24, 25, _
    19, 20, 21, 22, 23, 24, 26, 27, _
    20, 21, 22, 23, 25, 26, 27, 28, _
    21, 22, 23, 24, 26, 27, 28, 30, _
    22, 23, 24, 26, 27, 28, 30, 31, _
    23, 24, 25, 27, 28, 30, 31, 33}

    'Log mode Quantizer Matrix
    Private EQM_V3LR_INTRA() As Byte = _
    {8, 14, 14, 14, 15, 15, 18, 21, _
    14, 14, 14, 14, 15, 16, 19, 22, _
    14, 14, 15, 15, 17, 19, 22, 25, _
    14, 14, 15, 18, 21, 23, 27, 31, _
    15, 15, 17, 21, 26, 30, 35, 40, _
    15, 16, 19, 23, 30, 38, 46, 56, _
    18, 19, 22, 27, 35, 46, 61, 76, _
    21, 22, 25, 31, 40, 56, 76, 99}

    ''' <summary>
    ''' Paired with EQM_V3LR_INTRA; the two are always written together, never mixed with the HR
    ''' pair.
    ''' </summary>
    Private EQM_V3LR_INTER() As Byte = _
    {19, 19, 19, 19, 20, 21, 24, 28, _
    19, 19, 19, 19, 20, 22, 26, 29, _
    19, 19, 20, 21, 23, 26, 29, 34, _
    19, 19, 21, 24, 28, 31, 36, 42, _
    20, 20, 23, 28, 35, 41, 48, 55, _
    21, 22, 26, 31, 41, 51, 63, 76, _
    24, 26, 29, 36, 48, 63, 83, 103, _
    28, 29, 34, 42, 55, 76, 103, 134}

    ''' <summary>
    ''' Paired with EQM_V3HR_INTER and used in Advanced mode when the LR pair is not: in
    ''' XVID_SINGLEPASS when VIDEO_QUANT_XVID is 250 or less, in both multipass routines when
    ''' VIDEO_BITRATE is 1250 or more.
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

    ''' <summary>
    ''' Writes a single-pass configuration that encodes at the fixed quantizer VIDEO_QUANT_XVID;
    ''' because XVID_RESET empties the key first, the key afterwards holds only the values written
    ''' here.
    ''' </summary>
    Public Sub XVID_SINGLEPASS(ByVal Advanced As Boolean)

        ' Must come before OpenSubKey: it recreates the key so the open can find it, and deleting
        ' the tree after opening would leave RegKey pointing at a removed key.
        XVID_RESET()

        Dim RegKey As RegistryKey
        ' The True argument opens the key writable; a read-only key would make every SetValue
        ' below throw UnauthorizedAccessException.
        RegKey = Registry.CurrentUser.OpenSubKey(REG_PATH_XVID, True)

        'General
        RegKey.SetValue("profile", "Home")
        ' Only a width of exactly 320 switches to Mobile; 321 or 352 keeps Home. The same test
        ' turns use_bvop off a few lines below.
        If MOVIE(c).SCREEN_WIDTH = 320 Then
            RegKey.SetValue("profile", "Mobile")
        End If

        RegKey.SetValue("ar_mode", 0) 'Pixel ratio
        RegKey.SetValue("par_x", 1)
        RegKey.SetValue("par_y", 1)
        RegKey.SetValue("lum_masking", 0)
        RegKey.SetValue("interlacing", 0)
        RegKey.SetValue("tff", 0)
        RegKey.SetValue("qpel", 0)
        RegKey.SetValue("gmc", 0)
        RegKey.SetValue("use_bvop", 1)
        If MOVIE(c).SCREEN_WIDTH = 320 Then
            RegKey.SetValue("use_bvop", 0)
        End If
        RegKey.SetValue("max_bframes", 1)
        RegKey.SetValue("packed", 0)

        'Options
        RegKey.SetValue("mode", 0)
        ' All three XVID_ routines point stats at this same file under PROGRAM_DATA.
        RegKey.SetValue("stats", PROGRAM_DATA & "\video.pass")
        RegKey.SetValue("rc_reaction_delay_factor", 16)
        RegKey.SetValue("rc_averaging_period", 100)
        RegKey.SetValue("rc_buffer", 100)
        RegKey.SetValue("desired_quant", MOVIE(c).VIDEO_QUANT_XVID)
        RegKey.SetValue("quality", "(User defined)")
        RegKey.SetValue("motion_search", 6)
        RegKey.SetValue("vhq_bframe", 1)
        RegKey.SetValue("chromame", 1)
        RegKey.SetValue("frame_drop_ratio", 0)
        ' KeyFrames re-reads MOVIE(c).INDEX_MOVIE_TYPE on each call, e.g. 250 for PAL; Integer
        ' arguments are stored as DWORD values.
        RegKey.SetValue("max_key_interval", KeyFrames)
        RegKey.SetValue("min_iquant", 1)
        RegKey.SetValue("max_iquant", 15)
        RegKey.SetValue("min_pquant", 1)
        RegKey.SetValue("max_pquant", 15)
        RegKey.SetValue("min_bquant", 1)
        RegKey.SetValue("max_bquant", 15)
        RegKey.SetValue("trellis_quant", 1)

        RegKey.SetValue("fourcc_used", 0)
        RegKey.SetValue("debug", 0)
        RegKey.SetValue("display_status", 0)
        RegKey.SetValue("vop_debug", 0)
        RegKey.SetValue("container_type", 1)

        'Undefined
        RegKey.SetValue("num_zones", 0)
        RegKey.SetValue("num_threads", 0)

        'Advanced Options
        If Advanced = False Then
            RegKey.SetValue("vhq_mode", 1) 'High quality (slow!)
            RegKey.SetValue("quant_type", 0) 'H263
            RegKey.SetValue("bquant_ratio", 150)
            RegKey.SetValue("bquant_offset", 100)
            RegKey.SetValue("turbo", 1)
            RegKey.SetValue("qmatrix_intra", MATRIX_INTRA_DEFAULT_XVID)
            RegKey.SetValue("qmatrix_inter", MATRIX_INTER_DEFAULT_XVID)
        ElseIf Advanced = True Then
            RegKey.SetValue("vhq_mode", 2) 'Most Quality (VERY SLOW!)
            RegKey.SetValue("quant_type", 2) 'MPEG4
            RegKey.SetValue("bquant_ratio", 162)
            RegKey.SetValue("bquant_offset", 0)
            RegKey.SetValue("turbo", 0)
            ' This threshold is on the quantizer rather than the bitrate used by the multipass
            ' routines: 251 or more selects the LR pair, 250 or less the HR pair.
            If MOVIE(c).VIDEO_QUANT_XVID > 250 Then
                RegKey.SetValue("qmatrix_intra", EQM_V3LR_INTRA)
                RegKey.SetValue("qmatrix_inter", EQM_V3LR_INTER)
            Else
                RegKey.SetValue("qmatrix_intra", EQM_V3HR_INTRA)
                RegKey.SetValue("qmatrix_inter", EQM_V3HR_INTER)
            End If
        End If

        ' Closing releases the handle before the next routine's reset tries to delete this tree.
        RegKey.Close()
        RegKey = Nothing

    End Sub

    ''' <summary>
    ''' Configures the analysis pass (mode 1). No quantizer limits or bitrate are written, and stats
    ''' points at the file that XVID_MULTIPASS_2 also names.
    ''' </summary>
    Public Sub XVID_MULTIPASS_1(ByVal Advanced As Boolean)

        XVID_RESET()

        Dim RegKey As RegistryKey
        RegKey = Registry.CurrentUser.OpenSubKey(REG_PATH_XVID, True)

        'General
        RegKey.SetValue("profile", "Home")
        If MOVIE(c).SCREEN_WIDTH = 320 Then
            RegKey.SetValue("profile", "Mobile")
        End If

        RegKey.SetValue("ar_mode", 0) 'Pixel ratio
        RegKey.SetValue("par_x", 1)
        RegKey.SetValue("par_y", 1)
        RegKey.SetValue("lum_masking", 0)
        RegKey.SetValue("interlacing", 0)
        RegKey.SetValue("tff", 0)
        RegKey.SetValue("qpel", 0)
        RegKey.SetValue("gmc", 0)
        RegKey.SetValue("use_bvop", 1)
        If MOVIE(c).SCREEN_WIDTH = 320 Then
            RegKey.SetValue("use_bvop", 0)
        End If
        RegKey.SetValue("max_bframes", 1)
        RegKey.SetValue("packed", 0)

        'Options
        RegKey.SetValue("mode", 1)
        RegKey.SetValue("stats", PROGRAM_DATA & "\video.pass")
        RegKey.SetValue("full1pass", 0)
        RegKey.SetValue("discard1pass", 1)
        RegKey.SetValue("quality", "(User defined)")
        RegKey.SetValue("motion_search", 6)
        RegKey.SetValue("vhq_bframe", 1)
        RegKey.SetValue("chromame", 1)
        RegKey.SetValue("frame_drop_ratio", 0)
        RegKey.SetValue("max_key_interval", KeyFrames)
        RegKey.SetValue("trellis_quant", 1)

        RegKey.SetValue("fourcc_used", 0)
        RegKey.SetValue("debug", 0)
        RegKey.SetValue("display_status", 0)
        RegKey.SetValue("vop_debug", 0)
        RegKey.SetValue("container_type", 1)

        'Undefined
        RegKey.SetValue("num_zones", 0)
        RegKey.SetValue("num_threads", 0)

        'Advanced Options
        If Advanced = False Then
            RegKey.SetValue("vhq_mode", 1) 'High quality (slow!)
            RegKey.SetValue("quant_type", 0) 'H263
            RegKey.SetValue("bquant_ratio", 150)
            RegKey.SetValue("bquant_offset", 100)
            RegKey.SetValue("turbo", 1)
            RegKey.SetValue("qmatrix_intra", MATRIX_INTRA_DEFAULT_XVID)
            RegKey.SetValue("qmatrix_inter", MATRIX_INTER_DEFAULT_XVID)
        ElseIf Advanced = True Then
            RegKey.SetValue("vhq_mode", 2) 'Most Quality (VERY SLOW!)
            RegKey.SetValue("quant_type", 2) 'MPEG4
            RegKey.SetValue("bquant_ratio", 162)
            RegKey.SetValue("bquant_offset", 0)
            RegKey.SetValue("turbo", 0)
            ' VIDEO_BITRATE below 1250 selects the LR pair, so 1000 gives LR and exactly 1250
            ' gives HR. Pass 2 uses the same rule, so both passes get the same matrices.
            If MOVIE(c).VIDEO_BITRATE < 1250 Then
                RegKey.SetValue("qmatrix_intra", EQM_V3LR_INTRA)
                RegKey.SetValue("qmatrix_inter", EQM_V3LR_INTER)
            Else
                RegKey.SetValue("qmatrix_intra", EQM_V3HR_INTRA)
                RegKey.SetValue("qmatrix_inter", EQM_V3HR_INTER)
            End If
        End If

        RegKey.Close()
        RegKey = Nothing

    End Sub

    ''' <summary>
    ''' Configures the second pass (mode 2), which targets VIDEO_BITRATE plus an allowance. It also
    ''' writes curve and overflow settings and quantizer limits of 1 to 15 for every frame type.
    ''' </summary>
    Public Sub XVID_MULTIPASS_2(ByVal Advanced As Boolean)

        XVID_RESET()

        Dim RegKey As RegistryKey
        RegKey = Registry.CurrentUser.OpenSubKey(REG_PATH_XVID, True)

        'General
        RegKey.SetValue("profile", "Home")
        If MOVIE(c).SCREEN_WIDTH = 320 Then
            RegKey.SetValue("profile", "Mobile")
        End If

        RegKey.SetValue("lum_masking", 0)
        RegKey.SetValue("ar_mode", 0) 'Pixel ratio
        RegKey.SetValue("par_x", 1)
        RegKey.SetValue("par_y", 1)
        RegKey.SetValue("overflow_control_strength", 5)
        RegKey.SetValue("twopass_max_overflow_improvement", 10)
        RegKey.SetValue("twopass_max_overflow_degradation", 15)
        RegKey.SetValue("curve_compression_high", 5)
        RegKey.SetValue("curve_compression_low", 5)
        RegKey.SetValue("min_iquant", 1)
        RegKey.SetValue("max_iquant", 15)
        RegKey.SetValue("min_pquant", 1)
        RegKey.SetValue("max_pquant", 15)
        RegKey.SetValue("min_bquant", 1)
        RegKey.SetValue("max_bquant", 15)

        RegKey.SetValue("interlacing", 0)
        RegKey.SetValue("tff", 0)
        RegKey.SetValue("qpel", 0)
        RegKey.SetValue("gmc", 0)
        RegKey.SetValue("use_bvop", 1)
        If MOVIE(c).SCREEN_WIDTH = 320 Then
            RegKey.SetValue("use_bvop", 0)
        End If
        RegKey.SetValue("max_bframes", 1)
        RegKey.SetValue("packed", 0)

        'Options
        RegKey.SetValue("mode", 2)
        RegKey.SetValue("stats", PROGRAM_DATA & "\video.pass")
        RegKey.SetValue("keyframe_boost", 10)
        RegKey.SetValue("kfthreshold", 1)
        RegKey.SetValue("kfreduction", 20)

        RegKey.SetValue("use_2pass_bitrate", 1)
        ' Multiplies 128 by FRAMES, divides by (LENGTH / 1000), then integer-divides by 1000. For
        ' example, FRAMES 25000 and LENGTH 1000000 give 128 * 25000 / 1000 = 3200, and 3200 \ 1000
        ' = 3. It is evaluated before the mode check, so a LENGTH of 0 raises an exception here
        ' even outside BITRATE mode.
        Dim AddBitrate As Integer = CInt(CLng(128 * MOVIE(c).FRAMES / (MOVIE(c).LENGTH / 1000)) \ 1000)
        ' Only BITRATE mode keeps the allowance; any other CONVERSION_MODE leaves the written
        ' bitrate equal to VIDEO_BITRATE.
        If MOVIE(c).CONVERSION_MODE <> "BITRATE" Then AddBitrate = 0
        RegKey.SetValue("bitrate", MOVIE(c).VIDEO_BITRATE + AddBitrate)
        RegKey.SetValue("quality", "(User defined)")
        RegKey.SetValue("motion_search", 6)
        RegKey.SetValue("vhq_bframe", 1)
        RegKey.SetValue("chromame", 1)
        RegKey.SetValue("frame_drop_ratio", 0)
        RegKey.SetValue("max_key_interval", KeyFrames)
        RegKey.SetValue("trellis_quant", 1)

        RegKey.SetValue("qmatrix_intra", MATRIX_INTRA_DEFAULT_XVID)
        RegKey.SetValue("qmatrix_inter", MATRIX_INTER_DEFAULT_XVID)

        RegKey.SetValue("fourcc_used", 0)
        RegKey.SetValue("debug", 0)
        RegKey.SetValue("display_status", 0)
        RegKey.SetValue("vop_debug", 0)
        RegKey.SetValue("container_type", 1)

        'Undefined
        RegKey.SetValue("num_zones", 0)
        RegKey.SetValue("num_threads", 0)

        'Advanced Options
        If Advanced = False Then
            RegKey.SetValue("vhq_mode", 1) 'High quality (slow!)
            RegKey.SetValue("quant_type", 0) 'H263
            RegKey.SetValue("bquant_ratio", 150)
            RegKey.SetValue("bquant_offset", 100)
            RegKey.SetValue("turbo", 1)
            RegKey.SetValue("qmatrix_intra", MATRIX_INTRA_DEFAULT_XVID)
            RegKey.SetValue("qmatrix_inter", MATRIX_INTER_DEFAULT_XVID)
        ElseIf Advanced = True Then
            RegKey.SetValue("vhq_mode", 2) 'Most Quality (VERY SLOW!)
            RegKey.SetValue("quant_type", 2) 'MPEG4
            RegKey.SetValue("bquant_ratio", 162)
            RegKey.SetValue("bquant_offset", 0)
            RegKey.SetValue("turbo", 0)
            If MOVIE(c).VIDEO_BITRATE < 1250 Then
                RegKey.SetValue("qmatrix_intra", EQM_V3LR_INTRA)
                RegKey.SetValue("qmatrix_inter", EQM_V3LR_INTER)
            Else
                RegKey.SetValue("qmatrix_intra", EQM_V3HR_INTRA)
                RegKey.SetValue("qmatrix_inter", EQM_V3HR_INTER)
            End If
        End If

        RegKey.Close()
        RegKey = Nothing

    End Sub

    ''' <summary>
    ''' Builds one constant-quantizer option string from VIDEO_QUANT. For example, Advanced True,
    ''' width 320 and a PAL movie give -bv1q, the quant, -vbv 600000,655360,655360, -dir with the
    ''' quoted PROGRAM_DATA, -pq 7670, -b 0, -key 250, -profile=2, -quantization=2 and
    ''' -thread_delay=1, in that order.
    ''' </summary>
    Public Sub DIVX_SINGLEPASS(ByVal Advanced As Boolean)

        DIVX_RESET()

        Dim RegKey As RegistryKey
        RegKey = Registry.CurrentUser.OpenSubKey(REG_PATH_DIVX, True)

        Dim s As String = ""
        ' Each fragment begins with its own space, so concatenation needs no separators and an
        ' empty fragment simply drops out.
        Dim profile As String = " -profile=3"
        Dim b As String = " -b 1"
        Dim vbv As String = " -vbv 4854000,3145728,3145728"
        Dim pq As String = ""
        Dim quant As String = ""

        ' Advanced False leaves pq and quant empty, so neither -pq nor -quantization appears in
        ' the string.
        If Advanced = True Then
            pq = " -pq 7670"
            quant = " -quantization=2"
        End If

        ' A width of exactly 320 swaps in the smaller -vbv triple, -profile=2 and -b 0, matching
        ' the XVID_ routines, which switch to Mobile and drop B-frames at that width.
        If MOVIE(c).SCREEN_WIDTH = 320 Then
            vbv = " -vbv 600000,655360,655360"
            profile = " -profile=2"
            b = " -b 0"
        End If

        ' The doubled quote characters put literal double quotes around PROGRAM_DATA inside the
        ' option string.
        s = "-bv1q " & MOVIE(c).VIDEO_QUANT & vbv & " -dir """ & PROGRAM_DATA & """" & pq & b & " -key " & KeyFrames.ToString & profile & quant & " -thread_delay=1"

        ' The key's unnamed default value supplies the name of the value that receives s, so
        ' whatever wrote that default value decides where the string lands.
        Dim Value As String = CStr(RegKey.GetValue(""))
        RegKey.SetValue(Value, s)

        RegKey.Close()
        RegKey = Nothing

        Value = Nothing
        quant = Nothing
        pq = Nothing
        vbv = Nothing
        b = Nothing
        profile = Nothing
        s = Nothing

    End Sub

    ''' <summary>
    ''' Uses the same fragments as DIVX_SINGLEPASS for a bitrate-targeted first pass. It writes
    ''' -bvn1 followed by VIDEO_BITRATE times 1000, so 1100 becomes 1100000, and adds -w after the
    ''' directory.
    ''' </summary>
    Public Sub DIVX_MULTIPASS_1(ByVal Advanced As Boolean)

        DIVX_RESET()

        Dim RegKey As RegistryKey
        RegKey = Registry.CurrentUser.OpenSubKey(REG_PATH_DIVX, True)

        Dim s As String = ""
        Dim profile As String = " -profile=3"
        Dim b As String = " -b 1"
        Dim vbv As String = " -vbv 4854000,3145728,3145728"
        Dim pq As String = ""
        Dim quant As String = ""

        If Advanced = True Then
            pq = " -pq 7670"
            quant = " -quantization=2"
        End If

        If MOVIE(c).SCREEN_WIDTH = 320 Then
            vbv = " -vbv 600000,655360,655360"
            profile = " -profile=2"
            b = " -b 0"
        End If

        s = "-bvn1 " & CStr(MOVIE(c).VIDEO_BITRATE * 1000) & vbv & " -dir """ & PROGRAM_DATA & """ -w" & pq & b & " -key " & KeyFrames.ToString & profile & quant & " -thread_delay=1"

        Dim Value As String = CStr(RegKey.GetValue(""))
        RegKey.SetValue(Value, s)

        RegKey.Close()
        RegKey = Nothing

        Value = Nothing
        quant = Nothing
        pq = Nothing
        vbv = Nothing
        b = Nothing
        profile = Nothing
        s = Nothing

    End Sub

    ''' <summary>
    ''' Second pass with -bvnn, the same bitrate scaling and -w. Unlike the other two DIVX_ routines
    ''' it appends no -key fragment, so KeyFrames is not consulted here.
    ''' </summary>
    Public Sub DIVX_MULTIPASS_2(ByVal Advanced As Boolean)

        DIVX_RESET()

        Dim RegKey As RegistryKey
        RegKey = Registry.CurrentUser.OpenSubKey(REG_PATH_DIVX, True)

        Dim s As String = ""
        Dim profile As String = " -profile=3"
        Dim b As String = " -b 1"
        Dim vbv As String = " -vbv 4854000,3145728,3145728"
        Dim pq As String = ""
        Dim quant As String = ""

        If Advanced = True Then
            pq = " -pq 7670"
            quant = " -quantization=2"
        End If

        If MOVIE(c).SCREEN_WIDTH = 320 Then
            vbv = " -vbv 600000,655360,655360"
            profile = " -profile=2"
            b = " -b 0"
        End If

        s = "-bvnn " & CStr(MOVIE(c).VIDEO_BITRATE * 1000) & vbv & " -dir """ & PROGRAM_DATA & """ -w" & pq & b & profile & quant & " -thread_delay=1"

        Dim Value As String = CStr(RegKey.GetValue(""))
        RegKey.SetValue(Value, s)

        RegKey.Close()
        RegKey = Nothing

        Value = Nothing
        quant = Nothing
        pq = Nothing
        vbv = Nothing
        b = Nothing
        profile = Nothing
        s = Nothing

    End Sub

    ''' <summary>
    ''' Maximum keyframe interval used by every XVID_ routine and by DIVX_SINGLEPASS and
    ''' DIVX_MULTIPASS_1. FILM gives 240, PAL gives 250, and any other value, including Nothing,
    ''' falls through to 300.
    ''' </summary>
    Private Function KeyFrames() As Integer

        Select Case MOVIE(c).INDEX_MOVIE_TYPE

            Case "FILM" 'Film, or NTSC Film
                Return 240
            Case "PAL"
                Return 250
            Case Else
                Return 300

        End Select

    End Function

    ''' <summary>
    ''' Deletes the whole REG_PATH_XVID tree if it exists and recreates it empty, so values from an
    ''' earlier configuration never survive. Any exception goes to GlobalErrorHandler and is not
    ''' rethrown, so the caller carries on.
    ''' </summary>
    Private Sub XVID_RESET()
        Try

            Dim RegKey As RegistryKey
            RegKey = Registry.CurrentUser.OpenSubKey(REG_PATH_XVID, True)

            If RegKey IsNot Nothing Then
                ' The open serves only as an existence test, since DeleteSubKeyTree throws
                ' ArgumentException for a missing key; the handle is closed before the tree is
                ' deleted.
                RegKey.Close()
                Registry.CurrentUser.DeleteSubKeyTree(REG_PATH_XVID)
            End If

            RegKey = Registry.CurrentUser.CreateSubKey(REG_PATH_XVID)

            RegKey.Close()
            RegKey = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike XVID_RESET this deletes nothing: it creates REG_PATH_DIVX when OpenSubKey returns
    ''' Nothing, and the later CreateSubKey opens the existing key. Exceptions go to
    ''' GlobalErrorHandler and are not rethrown.
    ''' </summary>
    Private Sub DIVX_RESET()
        Try

            Dim RegKey As RegistryKey
            RegKey = Registry.CurrentUser.OpenSubKey(REG_PATH_DIVX, True)
            If RegKey Is Nothing Then
                RegKey = Registry.CurrentUser.CreateSubKey(REG_PATH_DIVX)
            End If
            RegKey.Close()

            RegKey = Registry.CurrentUser.CreateSubKey(REG_PATH_DIVX)

            RegKey.Close()
            RegKey = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

End Module
