Option Explicit On

Module mod_SCRIPTS
    ''' <summary>
    ''' Writes a probe script with no audio or filters. It derives an output height from the cropped
    ''' source and crops again to match it.
    ''' </summary>
    Public Sub SYNTH_INITIAL()
        Try
            ' All three builders write to the same path, so each call replaces whatever script the
            ' previous one left there.
            If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS) Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)
            Dim instruction As IO.StreamWriter = IO.File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)
            instruction.WriteLine("LoadPlugin(""" & Application.StartupPath & "\DGIndex\DGDecode.dll"")")
            instruction.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Filters\AutoCrop.dll"")")
            instruction.WriteLine("movie = MPEG2Source(""" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_D2V & """)")
            ' This first crop uses Aspect=0 and serves only to measure the usable picture size.
            instruction.WriteLine("cropclip = autocrop(movie,mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(c).FILTER_AUTOCROP.ToString & ",samplestartframe=10,leftadd=4,rightadd=4,topadd=2,bottomadd=2)") 'get workable crop-clip
            ' SCREEN_ASPECT_SEED is pasted into the script as raw text, so it must already be a
            ' valid AviSynth number.
            instruction.WriteLine("fixed_aspect = " & SCREEN_ASPECT_SEED)
            instruction.WriteLine("c_width = width(cropclip)") ' width
            instruction.WriteLine("c_height = round(height(cropclip) / fixed_aspect)") ' height
            instruction.WriteLine("input_par = float(c_width) / float(c_height)")
            ' Ratios from 1.25 to 1.4 inclusive snap to exactly 4/3. Anything outside that band is
            ' kept as measured.
            instruction.WriteLine("input_par = (input_par > 1.4) || (input_par < 1.25) ? input_par : (4.0/3.0)") ' determine if anamorphic *roughly*
            instruction.WriteLine("out_width = " & MOVIE(c).SCREEN_WIDTH)
            instruction.WriteLine("out_height = round(float(out_width) / input_par)") ' this is the native height in the new par 
            instruction.WriteLine("hmod = out_height - (floor(out_height / 16) * 16)") 'get the difference to the next mod16 resize
            ' Rounds to a multiple of 16, going up only when more than 4 lines short. Example: 360
            ' gives hmod 8, so 368. 354 gives hmod 2, so 352.
            instruction.WriteLine("out_height = (hmod > 4) ? (out_height + (16 - hmod)) : (out_height - hmod)") ' if closest mod16 too far away, get the lower value
            instruction.WriteLine("new_aspect = (float(out_width) / float(out_height)) / fixed_aspect") ' we need the new aspect ratio, the resized value will not match the wanted par, but a *related* value with a negligible difference in par, very much on purpose because else we'd see small black bars and/or distortion
            ' The second crop targets new_aspect, so the cropped frame has the same ratio as
            ' out_width:out_height and the resize adds no distortion.
            instruction.WriteLine("autocrop(movie,mode=0,wmultof=4,hmultof=4,samples=16,Aspect=new_aspect,threshold=" & MOVIE(c).FILTER_AUTOCROP.ToString & ",samplestartframe=10,leftadd=4,rightadd=4,topadd=2,bottomadd=2)") 'crop to the new aspect
            instruction.WriteLine("BicubicResize(out_width,out_height)")
            instruction.Flush()
            instruction.Close()
            instruction = Nothing
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The order matters. AUDIO_SCRIPT opens the source clip, so it must come after the plugins and
    ''' before every filter.
    ''' </summary>
    Public Sub SYNTH_PREVIEW()
        Try
            If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS) Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)
            Dim instruction As IO.StreamWriter = IO.File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)
            instruction.WriteLine(LOAD_PLUGINS_SCRIPT)
            instruction.WriteLine(AUDIO_SCRIPT)
            instruction.WriteLine(HALVE_FRAMERATE)
            instruction.WriteLine(DEINTERLACE_SCRIPT)
            instruction.WriteLine(CROP_RESIZE_SCRIPT)
            instruction.WriteLine(SMOOTH_SHARP_SCRIPT)
            instruction.WriteLine(SUBTITLE_SCRIPT)
            instruction.Flush()
            instruction.Close()
            instruction = Nothing
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The conversion script is video only. It opens the source directly instead of going through
    ''' AUDIO_SCRIPT.
    ''' </summary>
    Public Sub SynthCONVERT()
        Try
            If IO.File.Exists(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS) Then IO.File.Delete(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)
            Dim instruction As IO.StreamWriter = IO.File.CreateText(MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS)
            instruction.WriteLine(LOAD_PLUGINS_SCRIPT)
            instruction.WriteLine("MPEG2Source(""" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_D2V & """)")
            instruction.WriteLine(HALVE_FRAMERATE)
            instruction.WriteLine(DEINTERLACE_SCRIPT)
            instruction.WriteLine(CROP_RESIZE_SCRIPT)
            instruction.WriteLine(SMOOTH_SHARP_SCRIPT)
            ' Subtitles of type EXT are never burned in.
            If MOVIE(c).SUBS_TYPE <> "EXT" Then instruction.WriteLine(SUBTITLE_SCRIPT)
            instruction.Flush()
            instruction.Close()
            instruction = Nothing
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub

#Region "Components"
    ''' <summary>
    ''' Each optional load here is gated by the same flag as its filter below. Change them together,
    ''' or a filter gets called without its plugin.
    ''' </summary>
    Private Function LOAD_PLUGINS_SCRIPT() As String
        Dim myScript As String
        myScript = "LoadPlugin(""" & Application.StartupPath & "\DGIndex\DGDecode.dll"")" & Environment.NewLine & _
        "LoadPlugin(""" & Application.StartupPath & "\Filters\AutoCrop.dll"")"
        If MOVIE(c).FILTER_DEINTERLACE Then ' decomb 
            myScript &= Environment.NewLine & "LoadPlugin(""" & Application.StartupPath & "\Filters\Decomb.dll"")"
        End If
        If MOVIE(c).FILTER_SMOOTH Then 'UnFilter
            myScript &= Environment.NewLine & "LoadPlugin(""" & Application.StartupPath & "\Filters\UnFilter.dll"")"
        End If
        'VSFilter 
        'TextSub
        If MOVIE(c).SUBS_PRESENT Then
            myScript &= Environment.NewLine & "LoadPlugin(""" & Application.StartupPath & "\Filters\VSFilter.dll"")" 'vobsub
        ElseIf MOVIE(c).SUBS_CC Then
            myScript &= Environment.NewLine & "LoadPlugin(""" & Application.StartupPath & "\Filters\VSFilter.dll"")" 'closed captions
        End If
        Return myScript
    End Function
    Private Function AUDIO_SCRIPT() As String
        ' Without audio, the component is just the bare source clip.
        If Not MOVIE(c).AUDIO_PRESENT Then Return "MPEG2Source(""" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_D2V & """)"
        Dim myScript As String = "LoadPlugin(""" & Application.StartupPath & "\Filters\NicAudio.dll"")"
        Dim audioExtension As String = System.IO.Path.GetExtension(MOVIE(c).AUDIO_FILENAME).ToLower
        ' The extension is lower-cased, so ".AC3" matches too. Only these three set audio, and
        ' AudioDub below needs it.
        If audioExtension = ".ac3" Then
            myScript &= Environment.NewLine & "audio=NicAC3Source(""" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & """)"
        ElseIf audioExtension = ".mpa" Then
            myScript &= Environment.NewLine & "audio=NicMPG123Source(""" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & """)"
        ElseIf audioExtension = ".wav" Then
            myScript &= Environment.NewLine & "audio=WAVSource(""" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).AUDIO_FILENAME & """)"
        End If
        myScript &= Environment.NewLine & "video=MPEG2Source(""" & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_D2V & """)" & _
        Environment.NewLine & "AudioDub(video,audio)"
        If MOVIE(c).AUDIO_DELAY <> 0 Then
            ' Milliseconds become seconds with a dot decimal. Example: "250" gives "0.25", even on
            ' a comma-decimal culture.
            myScript &= Environment.NewLine & "DelayAudio(" & (CDbl(MOVIE(c).AUDIO_DELAY) / 1000).ToString.Replace(",", ".") & ")"
        End If
        Return myScript
    End Function
    Private Function HALVE_FRAMERATE() As String 'for half-length output in hdtv-input mode
        ' SelectEven keeps every second frame, halving frame count and rate. It runs before
        ' deinterlacing.
        If Not MOVIE(c).INDEX_HDTV_DOUBLEFRAME Then Return String.Empty
        Return "SelectEven()"
    End Function
    Private Function DEINTERLACE_SCRIPT() As String
        ' DEINTMESSAGE is reassigned before each test, so on return it names the branch actually
        ' taken.
        DEINTMESSAGE = DEINT.NONE
        If Not MOVIE(c).FILTER_DEINTERLACE Then Return String.Empty
        DEINTMESSAGE = DEINT.MOSTLYFILM

        ' The FILM test must stay first. An NTSC FILM source would otherwise fall into the mode=1
        ' branch.
        If MOVIE(c).INDEX_MOVIE_TYPE = "NTSC" And MOVIE(c).INDEX_ENDTYPE = "FILM" Then
            'restore to 23.976. Unlike SMP, that method only drops those frames that remain doubled after Decomb
            'NicDecomb tries to do something else, too, and looks very promising, but dropped out during basic testing unless special settings are given
            Return "Telecide(guide=1)" & Environment.NewLine & _
            "Decimate(mode=3,threshold=1.0)"
        End If
        DEINTMESSAGE = DEINT.MOSTLYNTSC
        If MOVIE(c).INDEX_MOVIE_TYPE = "NTSC" And MOVIE(c).INDEX_ENDVALUE < 90 Then
            Return "Telecide(guide=1)" & Environment.NewLine & _
            "Decimate(mode=1,threshold=1.0)" 'DECOMB.DLL
        End If
        DEINTMESSAGE = DEINT.NORMAL
        Return "FieldDeinterlace()"
    End Function
    Private Function CROP_RESIZE_SCRIPT() As String
        ' This crop has no clip argument, so it acts on the current clip. User cuts add to the
        ' fixed margins. Example: a vertical cut of 8 gives leftadd=rightadd=12.
        Dim myScript As String = _
        "autocrop(mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(c).FILTER_AUTOCROP.ToString & _
        ",samplestartframe=10,leftadd=" & (MOVIE(c).SCREEN_CUT_VERTICAL + 4) & ",rightadd=" & (MOVIE(c).SCREEN_CUT_VERTICAL + 4) & _
        ",topadd=" & (MOVIE(c).SCREEN_CUT_HORIZONTAL + 2) & ",bottomadd=" & (MOVIE(c).SCREEN_CUT_HORIZONTAL + 2) & ")"
        'from moviesetings- in CHECK_SYSTEM and OPTION_DEFAULT
        'samples define the check-area !  
        If MOVIE(c).SCREEN_WIDTH < MOVIE(c).INDEX_PICTURESIZE_X Then
            ' Bicubic is used only when the target width is narrower than the source. Equal or
            ' wider widths use Lanczos.
            myScript &= Environment.NewLine & "BicubicResize(" & MOVIE(c).SCREEN_WIDTH & "," & MOVIE(c).SCREEN_HEIGHT & ")"
        Else
            myScript &= Environment.NewLine & "LanczosResize(" & MOVIE(c).SCREEN_WIDTH & "," & MOVIE(c).SCREEN_HEIGHT & ")"
        End If
        'Lanczos maxes out at +-1000 intensity when up-adding
        Return myScript
    End Function
    Private Function SMOOTH_SHARP_SCRIPT() As String
        ' Zero means off. The second UnFilter argument is half the first, in whole numbers.
        ' Example: 20 gives "UnFilter(20,10)", 5 gives "UnFilter(5,2)".
        If MOVIE(c).FILTER_SMOOTH Then Return "UnFilter(" & MOVIE(c).FILTER_SMOOTH.ToString & "," & (MOVIE(c).FILTER_SMOOTH \ 2).ToString & ")"
        Return String.Empty
    End Function
    Private Function SUBTITLE_SCRIPT() As String
        ' VobSub subtitles take precedence when both flags are set.
        If MOVIE(c).SUBS_PRESENT Then Return "VobSub(""" & MOVIE(c).INPUT_FOLDER_TEMP & "subs.idx"")"
        If MOVIE(c).SUBS_CC Then Return "TextSub(""" & MOVIE(c).INPUT_FOLDER_TEMP & "subs.cc.srt"")"
        Return String.Empty
    End Function
#End Region

End Module
