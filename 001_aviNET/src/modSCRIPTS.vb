' Builds AviSynth scripts for the movie at MOVIE(CurrentMovie) and writes them to that movie's
' INPUT_FILE_AVS path. Every writer first deletes the file and then recreates it, so each call
' replaces whatever script an earlier call left there. Each script loads its plugins from the
' Files folder under the application's startup path and decodes the indexed D2V file with
' MPEG2Source. It then applies crop, resize and optional filters in a fixed order. Preview,
' compression-test and conversion scripts use the movie's stored crop and size, while the two
' Initial scripts work out the output height inside AviSynth itself. On any exception a writer
' shows a message box and sets _Error to True for the caller to check.
Option Strict On

Imports System.IO
Imports System.Windows.Forms

Module modSCRIPTS

#Region "**********  DECLARATIONS  **********"

#End Region

#Region "**********  WRITE AVISYNTH FILES  **********"

    ''' <summary>
    ''' Writes the preview script, the only one here that can dub audio onto the video. The plugin
    ''' loads at the top are paired with the filter calls further down. Decomb goes with
    ''' FieldDeinterlace, UnFilter goes with the sharp and smooth steps, and VSFilter goes with
    ''' VobSub. If a load condition is changed without its filter condition, the script calls a
    ''' function that no loaded plugin provides.
    ''' </summary>
    Public Sub WriteAVS_PREVIEW()
        Dim SW As StreamWriter
        Dim AudioFormat, AudioBit As Integer
        Try
            If File.Exists(MOVIE(CurrentMovie).INPUT_FILE_AVS) Then
                File.Delete(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            End If
            SW = File.CreateText(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            SW.WriteLine("# avi.NET Generated Script #")
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Index\DGDecode.dll"")")
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\autocrop.dll"")")
            If MOVIE(CurrentMovie).FILTER_DEINTERLACE Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\Decomb.dll"")")
            End If
            ' Both FILTER_SHARP and FILTER_SMOOTH may be True at once, so one load serves either
            ' or both UnFilter lines written later.
            If MOVIE(CurrentMovie).FILTER_SHARP Or MOVIE(CurrentMovie).FILTER_SMOOTH Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\UnFilter.dll"")")
            End If
            If MOVIE(CurrentMovie).SUBS_PRESENT Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\VSFilter.dll"")")
            End If
            SW.WriteLine("#")
            ' Audio is only attached when neither HDTV flag is set. This matches the overlay
            ' written at 79, which says the HDTV preview plays without audio.
            If MOVIE(CurrentMovie).AUDIO_PRESENT And Not MOVIE(CurrentMovie).INPUT_HDTV_SIZE And Not MOVIE(CurrentMovie).INPUT_HDTV_DOUBLEFRAME Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\NicAudio.dll"")")
                ' Each Case assigns the script variable audio, which AudioDub at 54 combines with
                ' video.
                Select Case (Path.GetExtension(MOVIE(CurrentMovie).AUDIO_FILENAME))
                    Case ".ac3"
                        SW.WriteLine("audio=NicAC3Source(""" & MOVIE(CurrentMovie).AUDIO_FILENAME & """)")
                    Case ".mpa"
                        SW.WriteLine("audio=NicMPASource(""" & MOVIE(CurrentMovie).AUDIO_FILENAME & """)")
                    Case ".wav"
                        ' The .wav name must contain "bit " with the rate in thousands six
                        ' characters before it and the bit depth two before it. For example, "48K
                        ' 16bit " gives 48 and 16, written as 48000 and 16. Without "bit ",
                        ' IndexOf returns -1, Substring throws, and the Catch closes the script
                        ' and reports it.
                        AudioFormat = Integer.Parse(MOVIE(CurrentMovie).AUDIO_FILENAME.Substring(MOVIE(CurrentMovie).AUDIO_FILENAME.IndexOf("bit ") - 6, 2))
                        AudioBit = Integer.Parse(MOVIE(CurrentMovie).AUDIO_FILENAME.Substring(MOVIE(CurrentMovie).AUDIO_FILENAME.IndexOf("bit ") - 2, 2))
                        ' For "48K 16bit " this writes NicLPCMSource("...",48000,16,2); the
                        ' trailing 2 is a fixed channel count.
                        SW.WriteLine("audio=NicLPCMSource(""" & MOVIE(CurrentMovie).AUDIO_FILENAME & """," & AudioFormat & "000," & AudioBit & ",2)")
                End Select
                ' Both the video and the audio are bound to named variables, so the AudioDub
                ' result becomes the clip that the later filter lines act on.
                SW.WriteLine("video=MPEG2Source(""" & MOVIE(CurrentMovie).INPUT_FILE_D2V & """)")
                SW.WriteLine("AudioDub(video,audio)")
                SW.WriteLine("#")
            Else
                ' Left unassigned, the source clip becomes AviSynth's implicit last clip, so the
                ' following unnamed filter lines apply to it.
                SW.WriteLine("MPEG2Source(""" & MOVIE(CurrentMovie).INPUT_FILE_D2V & """)")
                SW.WriteLine("#")
            End If
            If MOVIE(CurrentMovie).FILTER_DEINTERLACE Then
                SW.WriteLine("FieldDeinterlace(chroma=true)")
            End If
            ' SelectEven keeps frames 0, 2, 4 and so on, which halves the frame count of a
            ' double-frame HDTV source. It runs after deinterlacing and before cropping.
            If MOVIE(CurrentMovie).INPUT_HDTV_DOUBLEFRAME Then
                SW.WriteLine("SelectEven()")
            End If
            ' Autocrop rounds the crop to multiples of 4 in width and height and uses
            ' FILTER_AUTOCROP as its threshold. The four SCREEN_CUT values are passed as extra
            ' per-side amounts. Cropping comes before LanczosResize, so only the kept picture is
            ' scaled to the target size.
            SW.WriteLine("autocrop(mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(CurrentMovie).FILTER_AUTOCROP _
             & ",samplestartframe=0,leftadd=" & MOVIE(CurrentMovie).SCREEN_CUTLEFT & ",rightadd=" & MOVIE(CurrentMovie).SCREEN_CUTRIGHT _
             & ",topadd=" & MOVIE(CurrentMovie).SCREEN_CUTTOP & ",bottomadd=" & MOVIE(CurrentMovie).SCREEN_CUTBOTTOM & ")")
            SW.WriteLine("LanczosResize(" & MOVIE(CurrentMovie).SCREEN_WIDTH & "," & MOVIE(CurrentMovie).SCREEN_HEIGHT & ")")
            ' The sharp and smooth calls differ only in the sign of the first argument, 20 or -20.
            ' They run after the resize, so they work on the output-size frame.
            If MOVIE(CurrentMovie).FILTER_SHARP Then
                SW.WriteLine("UnFilter(20,0)")
            End If
            If MOVIE(CurrentMovie).FILTER_SMOOTH Then
                SW.WriteLine("UnFilter(-20,0)")
            End If
            ' Subtitles are rendered after resizing and filtering, so they are drawn at the final
            ' frame size and are not sharpened or softened.
            If MOVIE(CurrentMovie).SUBS_PRESENT Then
                SW.WriteLine("VobSub(""" & MOVIE(CurrentMovie).SUBS_FILENAME & """)")
            End If
            If MOVIE(CurrentMovie).INPUT_HDTV_SIZE Then
                SW.WriteLine("Subtitle(""HDTV DETECTED"",size=22,x=-1,y=128)")
                SW.WriteLine("Subtitle(""Preview Will Be Slow & Play Without Audio"",size=22,x=-1,y=160)")
            End If
            SW.Flush()
            SW.Close()
            SW = Nothing
        Catch ex As Exception
            ' The writer is only closed here when it is still set. A successful run clears it at
            ' 85, and that is the last step inside the Try.
            If SW IsNot Nothing Then SW.Close()
            MessageBox.Show(ex.Message, " Error [WRITEAVS - PREVIEW]", MessageBoxButtons.OK)
            ' This module only ever sets _Error to True, so clearing it is left to the callers.
            _Error = True
        End Try
    End Sub


    ''' <summary>
    ''' Writes the compression-test script. It has no audio and no HDTV overlay, it resizes to
    ''' COMPTEST_WIDTH by COMPTEST_HEIGHT rather than to the screen size, and it ends by sampling
    ''' frames.
    ''' </summary>
    Public Sub WriteAVS_COMPTEST()
        Dim SW As StreamWriter
        Try
            If File.Exists(MOVIE(CurrentMovie).INPUT_FILE_AVS) Then
                File.Delete(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            End If
            SW = File.CreateText(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            SW.WriteLine("# avi.NET Generated Script #")
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Index\DGDecode.dll"")")
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\autocrop.dll"")")
            If MOVIE(CurrentMovie).FILTER_DEINTERLACE Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\Decomb.dll"")")
            End If
            If MOVIE(CurrentMovie).FILTER_SHARP Or MOVIE(CurrentMovie).FILTER_SMOOTH Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\UnFilter.dll"")")
            End If
            If MOVIE(CurrentMovie).SUBS_PRESENT Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\VSFilter.dll"")")
            End If
            SW.WriteLine("#")
            SW.WriteLine("MPEG2Source(""" & MOVIE(CurrentMovie).INPUT_FILE_D2V & """)")
            SW.WriteLine("#")
            If MOVIE(CurrentMovie).FILTER_DEINTERLACE Then
                SW.WriteLine("FieldDeinterlace(chroma=true)")
            End If
            If MOVIE(CurrentMovie).INPUT_HDTV_DOUBLEFRAME Then
                SW.WriteLine("SelectEven()")
            End If
            SW.WriteLine("autocrop(mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(CurrentMovie).FILTER_AUTOCROP _
             & ",samplestartframe=0,leftadd=" & MOVIE(CurrentMovie).SCREEN_CUTLEFT & ",rightadd=" & MOVIE(CurrentMovie).SCREEN_CUTRIGHT _
             & ",topadd=" & MOVIE(CurrentMovie).SCREEN_CUTTOP & ",bottomadd=" & MOVIE(CurrentMovie).SCREEN_CUTBOTTOM & ")")
            SW.WriteLine("LanczosResize(" & MOVIE(CurrentMovie).COMPTEST_WIDTH & "," & MOVIE(CurrentMovie).COMPTEST_HEIGHT & ")")
            If MOVIE(CurrentMovie).FILTER_SHARP Then
                SW.WriteLine("UnFilter(20,0)")
            End If
            If MOVIE(CurrentMovie).FILTER_SMOOTH Then
                SW.WriteLine("UnFilter(-20,0)")
            End If
            If MOVIE(CurrentMovie).SUBS_PRESENT Then
                SW.WriteLine("VobSub(""" & MOVIE(CurrentMovie).SUBS_FILENAME & """)")
            End If
            ' Keeps a 14-frame run out of every 560 frames, which is 2.5 percent. A 56,000-frame
            ' movie gives 100 runs, or 1,400 frames. Because this line comes last, every sampled
            ' frame has already passed through the whole filter chain.
            SW.WriteLine("SelectRangeEvery(560,14)")
            SW.Flush()
            SW.Close()
            SW = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [WRITEAVS - COMPTEST]", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes the full conversion script. Its video chain matches the preview's no-audio path at
    ''' SCREEN_WIDTH by SCREEN_HEIGHT, but it has no HDTV caption and no frame sampling.
    ''' </summary>
    Public Sub WriteAVS_CONVERSION()
        Dim SW As StreamWriter
        Try
            If File.Exists(MOVIE(CurrentMovie).INPUT_FILE_AVS) Then
                File.Delete(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            End If
            SW = File.CreateText(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            SW.WriteLine("# avi.NET Generated Script #")
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Index\DGDecode.dll"")")
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\autocrop.dll"")")
            If MOVIE(CurrentMovie).FILTER_DEINTERLACE Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\Decomb.dll"")")
            End If
            If MOVIE(CurrentMovie).FILTER_SHARP Or MOVIE(CurrentMovie).FILTER_SMOOTH Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\UnFilter.dll"")")
            End If
            If MOVIE(CurrentMovie).SUBS_PRESENT Then
                SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\VSFilter.dll"")")
            End If
            SW.WriteLine("#")
            SW.WriteLine("MPEG2Source(""" & MOVIE(CurrentMovie).INPUT_FILE_D2V & """)")
            SW.WriteLine("#")
            If MOVIE(CurrentMovie).FILTER_DEINTERLACE Then
                SW.WriteLine("FieldDeinterlace(chroma=true)")
            End If
            If MOVIE(CurrentMovie).INPUT_HDTV_DOUBLEFRAME Then
                SW.WriteLine("SelectEven()")
            End If
            SW.WriteLine("autocrop(mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(CurrentMovie).FILTER_AUTOCROP _
             & ",samplestartframe=0,leftadd=" & MOVIE(CurrentMovie).SCREEN_CUTLEFT & ",rightadd=" & MOVIE(CurrentMovie).SCREEN_CUTRIGHT _
             & ",topadd=" & MOVIE(CurrentMovie).SCREEN_CUTTOP & ",bottomadd=" & MOVIE(CurrentMovie).SCREEN_CUTBOTTOM & ")")
            SW.WriteLine("LanczosResize(" & MOVIE(CurrentMovie).SCREEN_WIDTH & "," & MOVIE(CurrentMovie).SCREEN_HEIGHT & ")")
            If MOVIE(CurrentMovie).FILTER_SHARP Then
                SW.WriteLine("UnFilter(20,0)")
            End If
            If MOVIE(CurrentMovie).FILTER_SMOOTH Then
                SW.WriteLine("UnFilter(-20,0)")
            End If
            If MOVIE(CurrentMovie).SUBS_PRESENT Then
                SW.WriteLine("VobSub(""" & MOVIE(CurrentMovie).SUBS_FILENAME & """)")
            End If
            SW.Flush()
            SW.Close()
            SW = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [WRITEAVS - CONVERSION]", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes a script that works out the output height itself from the cropped picture, given
    ''' SCREEN_WIDTH and SCREEN_ASPECT_SEED. Filters, audio and the user's cut values are all left
    ''' out here.
    ''' </summary>
    Public Sub WriteAVSInitial()
        Try
            If File.Exists(MOVIE(CurrentMovie).INPUT_FILE_AVS) Then
                File.Delete(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            End If
            Dim SW As StreamWriter = File.CreateText(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Index\DGDecode.dll"")")
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\autocrop.dll"")")
            SW.WriteLine("movie=MPEG2Source(""" & MOVIE(CurrentMovie).INPUT_FILE_D2V & """)")
            ' This first autocrop, with Aspect=0, is only used to measure the cropped width and
            ' height. The clip that is actually output comes from the second autocrop at 215.
            SW.WriteLine("cropclip=autocrop(movie,mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(CurrentMovie).FILTER_AUTOCROP & ",samplestartframe=0,leftadd=0,rightadd=0,topadd=0,bottomadd=0)")
            SW.WriteLine("fixed_aspect=" & MOVIE(CurrentMovie).SCREEN_ASPECT_SEED)
            SW.WriteLine("c_width=width(cropclip)")
            ' The cropped height is divided by fixed_aspect, so input_par is the ratio of the
            ' cropped picture after that correction.
            SW.WriteLine("c_height=round(height(cropclip)/fixed_aspect)")
            SW.WriteLine("input_par = float(c_width)/float(c_height)")
            ' Ratios of 1.4 or less are replaced by 4/3. For example, 720 by 576 gives 1.25, which
            ' becomes 1.333, so an out_width of 640 gives an out_height of 480.
            SW.WriteLine("input_par = input_par > 1.4 ? input_par : (4.0/3.0)")
            SW.WriteLine("out_width=" & MOVIE(CurrentMovie).SCREEN_WIDTH)
            SW.WriteLine("out_height=round(float(out_width)/input_par)")
            ' hmod is the remainder of out_height divided by 16. For example, 347 gives 347 - 336
            ' = 11.
            SW.WriteLine("hmod=out_height-(floor(out_height/16) * 16)")
            ' Rounds the height to a multiple of 16, going up only when the remainder is more than
            ' 4. So 347 (remainder 11) becomes 352, and 340 (remainder 4) becomes 336.
            SW.WriteLine("out_height=(hmod > 4) ? (out_height+(16-hmod)) : (out_height-hmod)")
            ' Dividing by fixed_aspect reverses the correction applied to c_height, so the second
            ' crop is made in the source's own pixel terms.
            SW.WriteLine("new_aspect=(float(out_width)/float(out_height))/fixed_aspect")
            ' The crop is taken again from the untouched movie clip, with Aspect=new_aspect, so
            ' the crop shape matches the rounded output size before LanczosResize scales it.
            SW.WriteLine("autocrop(movie,mode=0,wmultof=4,hmultof=4,samples=16,Aspect=new_aspect,threshold=" & MOVIE(CurrentMovie).FILTER_AUTOCROP & ",samplestartframe=0,leftadd=0,rightadd=0,topadd=0,bottomadd=0)")
            SW.WriteLine("LanczosResize(out_width,out_height)")
            SW.Flush()
            SW.Close()
            SW = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [WRITEAVS INITIAL]", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same height calculation as WriteAVSInitial. The only difference is that the target
    ''' width comes from INDEX_PICTURESIZE_X instead of SCREEN_WIDTH.
    ''' </summary>
    Public Sub WriteAVSInitial_COMPTEST()
        Try
            If File.Exists(MOVIE(CurrentMovie).INPUT_FILE_AVS) Then
                File.Delete(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            End If
            Dim SW As StreamWriter = File.CreateText(MOVIE(CurrentMovie).INPUT_FILE_AVS)
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Index\DGDecode.dll"")")
            SW.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\Filters\autocrop.dll"")")
            SW.WriteLine("movie=MPEG2Source(""" & MOVIE(CurrentMovie).INPUT_FILE_D2V & """)")
            SW.WriteLine("cropclip=autocrop(movie,mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(CurrentMovie).FILTER_AUTOCROP & ",samplestartframe=0,leftadd=0,rightadd=0,topadd=0,bottomadd=0)")
            SW.WriteLine("fixed_aspect=" & MOVIE(CurrentMovie).SCREEN_ASPECT_SEED)
            SW.WriteLine("c_width=width(cropclip)")
            SW.WriteLine("c_height=round(height(cropclip)/fixed_aspect)")
            SW.WriteLine("input_par = float(c_width)/float(c_height)")
            SW.WriteLine("input_par = input_par > 1.4 ? input_par : (4.0/3.0)")
            SW.WriteLine("out_width=" & MOVIE(CurrentMovie).INDEX_PICTURESIZE_X)
            SW.WriteLine("out_height=round(float(out_width)/input_par)")
            SW.WriteLine("hmod=out_height-(floor(out_height/16) * 16)")
            SW.WriteLine("out_height=(hmod > 4) ? (out_height+(16-hmod)) : (out_height-hmod)")
            SW.WriteLine("new_aspect=(float(out_width)/float(out_height))/fixed_aspect")
            SW.WriteLine("autocrop(movie,mode=0,wmultof=4,hmultof=4,samples=16,Aspect=new_aspect,threshold=" & MOVIE(CurrentMovie).FILTER_AUTOCROP & ",samplestartframe=0,leftadd=0,rightadd=0,topadd=0,bottomadd=0)")
            SW.WriteLine("LanczosResize(out_width,out_height)")
            SW.Flush()
            SW.Close()
            SW = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [WRITEAVS INITIAL COMPTEST]", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub

#End Region

End Module
