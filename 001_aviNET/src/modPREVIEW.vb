''' <summary>
''' Prepares the movie at MOVIE(n) for preview. It runs indexing on a worker thread while keeping
''' the window responsive, then reads picture, frame-rate and field-order values from the D2V index
''' text at fixed line offsets, and may rewrite that index as 23.976 film. It also lists the demuxed
''' audio and subtitle tracks in MainForm's combo boxes and writes AviSynth scripts for crop
''' detection and preview. Every method works on the shared MOVIE(n) entry and sends exceptions to
''' GlobalErrorHandler instead of raising them. IndexFilmCHECK relies on the stream, MPEG and
''' movie-type fields that IndexInfoCHECK sets, AudioInfo reads the combo labels that ParseAudio
''' builds, and SynthPreview uses the audio fields that AudioInfo fills.
''' </summary>
Module modPREVIEW

    ''' <summary>
    ''' Form whose comboAUDIO, comboSUBS and checkAC3 controls are filled and read here; it must be
    ''' assigned before ParseAudio, AudioInfo or ParseSubs runs, because they use it directly.
    ''' </summary>
    Public MainForm As Form1

    ''' <summary>
    ''' Holds the worker only while IndexPreview waits on it, and is cleared once the worker has
    ''' stopped.
    ''' </summary>
    Private INDEX_THREAD As System.Threading.Thread

    ''' <summary>
    ''' Blocks the caller until mod_AV.IndexPreviewTHREAD finishes, polling every 25 ms and calling
    ''' DoEvents so the form keeps painting and handling input. Because DoEvents re-enters the
    ''' message loop, UI event handlers can run inside this wait.
    ''' </summary>
    Public Sub IndexPreview()
        INDEX_THREAD = New System.Threading.Thread(AddressOf mod_AV.IndexPreviewTHREAD)
        INDEX_THREAD.Start()
        ' ThreadState is a flags value, so the loop ends only when the state equals Stopped
        ' exactly.
        While INDEX_THREAD.ThreadState <> System.Threading.ThreadState.Stopped
            Threading.Thread.Sleep(25)
            System.Windows.Forms.Application.DoEvents()
        End While
        INDEX_THREAD = Nothing

        If StopPressed Or _Error Then Exit Sub
    End Sub
    Public Sub IndexInfoCHECK()
        Try

            'determine if we got everything we wanted on this sucker
            Dim MOVIE_INDEX_INFO As System.IO.StreamReader
            ' The folder and file name are joined directly, so INPUT_FOLDER_TEMP must end with a
            ' path separator.
            MOVIE_INDEX_INFO = System.IO.File.OpenText(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V)
            Dim MOVIE_INDEX_INFO_STRING As String = MOVIE_INDEX_INFO.ReadToEnd()
            ' Dropping CR before splitting on LF treats CRLF and LF files alike, so no line
            ' carries a trailing CR into Integer.Parse.
            MOVIE_INDEX_INFO_STRING = MOVIE_INDEX_INFO_STRING.Replace(Convert.ToChar(13), String.Empty)
            Dim MOVIE_INDEX_INFO_LINE() As String = MOVIE_INDEX_INFO_STRING.Split(Convert.ToChar(10))
            Dim TEMP_LINE() As String
            MOVIE_INDEX_INFO.Close()
            MOVIE_INDEX_INFO = Nothing
            MOVIE_INDEX_INFO_STRING = Nothing

            MOVIE(n).INDEX_VERSION = MOVIE_INDEX_INFO_LINE(0)
            MOVIE(n).INDEX_FILECOUNT = Integer.Parse(MOVIE_INDEX_INFO_LINE(1))
            TEMP_LINE = MOVIE_INDEX_INFO_LINE(4 + (MOVIE(n).INDEX_FILECOUNT - 1)).Split(Convert.ToChar("="))
            MOVIE(n).INDEX_STREAMTYPE = Integer.Parse(TEMP_LINE(1))
            Dim linefix As Integer = 0
            ' Stream type 2 adds one line after the stream-type line, so every offset from the
            ' MPEG type onward moves down by one.
            If MOVIE(n).INDEX_STREAMTYPE = 2 Then linefix = 1
            TEMP_LINE = MOVIE_INDEX_INFO_LINE(5 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix).Split(Convert.ToChar("="))
            MOVIE(n).INDEX_MPEGTYPE = Integer.Parse(TEMP_LINE(1))
            TEMP_LINE = MOVIE_INDEX_INFO_LINE(10 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix).Split(Convert.ToChar("="))
            MOVIE(n).INDEX_ASPECTRATIO = TEMP_LINE(1)
            TEMP_LINE = MOVIE_INDEX_INFO_LINE(11 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix).Split(Convert.ToChar("="))
            Dim TEMPSTRG As String = TEMP_LINE(1)
            ' The picture size is held as width x height, for example "720x576", which splits into
            ' 720 and 576.
            TEMP_LINE = TEMPSTRG.Split(Convert.ToChar("x"))
            MOVIE(n).INDEX_PICTURESIZE_X = Integer.Parse(TEMP_LINE(0))
            MOVIE(n).INDEX_PICTURESIZE_Y = Integer.Parse(TEMP_LINE(1))
            MOVIE(n).INDEX_HDTV_SIZE = False
            ' A width of 1280 or more marks HDTV, while 1279 does not. SynthPreview then drops
            ' audio and overlays an HDTV notice.
            If MOVIE(n).INDEX_PICTURESIZE_X > 1279 Then MOVIE(n).INDEX_HDTV_SIZE = True
            TEMP_LINE = MOVIE_INDEX_INFO_LINE(13 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix).Split(Convert.ToChar("="))
            ' Only the first two characters of the rate are kept, so "29970 (30000/1001)" becomes
            ' "29", which is then classed as NTSC.
            MOVIE(n).INDEX_FRAMERATE = TEMP_LINE(1).Substring(0, 2)
            ' A rate not listed below leaves INDEX_MOVIE_TYPE and INDEX_HDTV_DOUBLEFRAME
            ' unchanged. The 50, 59 and 60 cases set the double-frame flag, which makes
            ' SynthPreview add SelectEven().
            Select Case MOVIE(n).INDEX_FRAMERATE
                Case Is = "23"
                    MOVIE(n).INDEX_MOVIE_TYPE = "FILM"
                    MOVIE(n).INDEX_HDTV_DOUBLEFRAME = False
                Case Is = "24"
                    MOVIE(n).INDEX_MOVIE_TYPE = "FILM"
                    MOVIE(n).INDEX_HDTV_DOUBLEFRAME = False
                Case Is = "25"
                    MOVIE(n).INDEX_MOVIE_TYPE = "PAL"
                    MOVIE(n).INDEX_HDTV_DOUBLEFRAME = False
                Case Is = "29"
                    MOVIE(n).INDEX_MOVIE_TYPE = "NTSC"
                    MOVIE(n).INDEX_HDTV_DOUBLEFRAME = False
                Case Is = "30"
                    MOVIE(n).INDEX_MOVIE_TYPE = "NTSC"
                    MOVIE(n).INDEX_HDTV_DOUBLEFRAME = False
                Case Is = "50"
                    MOVIE(n).INDEX_MOVIE_TYPE = "PAL"
                    MOVIE(n).INDEX_HDTV_DOUBLEFRAME = True
                Case Is = "59"
                    MOVIE(n).INDEX_MOVIE_TYPE = "NTSC"
                    MOVIE(n).INDEX_HDTV_DOUBLEFRAME = True
                Case Is = "60"
                    MOVIE(n).INDEX_MOVIE_TYPE = "NTSC"
                    MOVIE(n).INDEX_HDTV_DOUBLEFRAME = True
            End Select
            MOVIE(n).INDEX_TFF = False
            ' The seventh space-separated token is parsed as a hex byte, and bit 2 sets
            ' top-field-first. For example, "2" or "3" sets it, while "0" or "1" does not. A token
            ' that is not hex throws and goes to the handler.
            TEMP_LINE = MOVIE_INDEX_INFO_LINE(16 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix).Split(Convert.ToChar(" "))
            If (Convert.ToByte(TEMP_LINE(6), 16) And 2) Then MOVIE(n).INDEX_TFF = True

            MOVIE_INDEX_INFO_LINE = Nothing
            TEMP_LINE = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Re-reads the D2V and takes the end marker from its last data line. The file is rewritten as
    ''' 23.976 film only if the MPEG type is not 1, the movie type is not already FILM, the end type
    ''' is "FILM" and the end value is above 79. IndexInfoCHECK must have run first to set the
    ''' fields tested here.
    ''' </summary>
    Public Sub IndexFilmCHECK()
        Try
            'if we got a PAL that has 30fps and needs 24fps again
            'determine if we got everything we wanted on this sucker

            Dim MOVIE_INDEX_INFO As System.IO.StreamReader
            MOVIE_INDEX_INFO = System.IO.File.OpenText(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V)
            Dim MOVIE_INDEX_INFO_STRING As String = MOVIE_INDEX_INFO.ReadToEnd()
            MOVIE_INDEX_INFO_STRING = MOVIE_INDEX_INFO_STRING.Replace(Convert.ToChar(13), String.Empty)
            Dim MOVIE_INDEX_INFO_LINE() As String = MOVIE_INDEX_INFO_STRING.Split(Convert.ToChar(10))
            Dim TEMP_LINE() As String
            MOVIE_INDEX_INFO.Close()
            MOVIE_INDEX_INFO = Nothing
            MOVIE_INDEX_INFO_STRING = Nothing
            MOVIE(n).INDEX_FILECOUNT = Integer.Parse(MOVIE_INDEX_INFO_LINE(1))
            ' The text is taken to end with a line break, so the last split element is empty and
            ' the one before it is the last data line. Its fourth token is the end type, and its
            ' third token up to the '.' is the value; for example, tokens "a b 85.20 FILM" give
            ' FILM and 85. A third token without '.' makes Substring throw.
            TEMP_LINE = MOVIE_INDEX_INFO_LINE(MOVIE_INDEX_INFO_LINE.GetUpperBound(0) - 1).Split(Convert.ToChar(" "))
            MOVIE(n).INDEX_ENDTYPE = TEMP_LINE(3)
            MOVIE(n).INDEX_ENDVALUE = CInt(TEMP_LINE(2).Substring(0, TEMP_LINE(2).IndexOf(".")))

            ' An MPEG type of 1 keeps the index unchanged.
            If MOVIE(n).INDEX_MPEGTYPE = 1 Then
                MOVIE_INDEX_INFO_LINE = Nothing
                TEMP_LINE = Nothing
                Exit Sub
            End If

            'we already detected 24fps
            If MOVIE(n).INDEX_MOVIE_TYPE = "FILM" Then
                MOVIE_INDEX_INFO_LINE = Nothing
                TEMP_LINE = Nothing
                Exit Sub
            End If

            'we got NTSC we want that for now
            If MOVIE(n).INDEX_ENDTYPE <> "FILM" Then
                MOVIE_INDEX_INFO_LINE = Nothing
                TEMP_LINE = Nothing
                Exit Sub
            End If

            'we got a film but not one with the telecine at ending
            If MOVIE(n).INDEX_ENDVALUE <= 79 Then
                MOVIE_INDEX_INFO_LINE = Nothing
                TEMP_LINE = Nothing
                Exit Sub
            End If

            'correct framerate to 23.976
            MOVIE(n).INDEX_MOVIE_TYPE = "FILM"
            ' Stream type 2 has one extra line, as in IndexInfoCHECK.
            Dim linefix As Integer = 0
            If MOVIE(n).INDEX_STREAMTYPE = 2 Then linefix = 1
            MOVIE_INDEX_INFO_LINE(12 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix) = MOVIE_INDEX_INFO_LINE(12 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix).Replace("Field_Operation=0", "Field_Operation=1")
            MOVIE_INDEX_INFO_LINE(13 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix) = MOVIE_INDEX_INFO_LINE(13 + (MOVIE(n).INDEX_FILECOUNT - 1) + linefix).Replace("Frame_Rate=29970 (30000/1001)", "Frame_Rate=23976 (24000/1001)")

            ' The new text goes to a .TEMP file first, and the original is deleted and replaced
            ' only after that write completes, so a failure while writing leaves the original
            ' index in place.
            If System.IO.File.Exists(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V & ".TEMP") = True Then System.IO.File.Delete(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V & ".TEMP")
            Dim MOVIE_INDEX_INFO_NEW As System.IO.StreamWriter
            MOVIE_INDEX_INFO_NEW = System.IO.File.CreateText(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V & ".TEMP")
            ' Stopping one short of the upper bound drops the trailing empty element. WriteLine
            ' ends each line with the platform newline.
            For j As Integer = 0 To (MOVIE_INDEX_INFO_LINE.GetUpperBound(0) - 1)
                MOVIE_INDEX_INFO_NEW.WriteLine(MOVIE_INDEX_INFO_LINE(j))
            Next
            MOVIE_INDEX_INFO_NEW.Flush()
            MOVIE_INDEX_INFO_NEW.Close()
            MOVIE_INDEX_INFO_NEW = Nothing

            If System.IO.File.Exists(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V) = True Then System.IO.File.Delete(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V)
            System.IO.File.Move(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V & ".TEMP", MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V)
            MOVIE_INDEX_INFO_LINE = Nothing
            TEMP_LINE = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the demuxed audio in the temp folder by matching files that start with the MPG's base
    ''' name. DTS files are deleted; AC3, MPA and WAV names are then appended to AudioTracks in that
    ''' order. Each track gets a combo label built from the space-separated parts of its name, the
    ''' first entry is selected, and AudioInfo is called to load it.
    ''' </summary>
    Public Sub ParseAudio()
        Try
            MOVIE(n).AUDIO_PRESENT = False
            ' This leaves one empty slot, so AudioTracks holds a single Nothing entry when no
            ' audio is found.
            ReDim AudioTracks(0)
            Dim i, f, a, aa As Integer

            ' DTS files are deleted on every call, so they are never listed as tracks.
            Dim DTS As String() = System.IO.Directory.GetFiles(MOVIE(n).INPUT_FOLDER_TEMP, System.IO.Path.GetFileNameWithoutExtension(MOVIE(n).INPUT_FILE_MPG) & "*.dts")
            If DTS.Length <> 0 Then
                For i = 0 To DTS.GetUpperBound(0)
                    If System.IO.File.Exists(DTS(i)) Then System.IO.File.Delete(DTS(i))
                Next
            End If
            DTS = Nothing

            Dim AC3 As String() = System.IO.Directory.GetFiles(MOVIE(n).INPUT_FOLDER_TEMP, System.IO.Path.GetFileNameWithoutExtension(MOVIE(n).INPUT_FILE_MPG) & "*.ac3")
            If AC3.Length <> 0 Then
                ' After the For loop, f is one past the last index, which equals the AC3 count; f
                ' is 0 when there are no AC3 files. This count is the starting index for the MPA
                ' entries.
                ReDim Preserve AudioTracks(CInt(AC3.Length - 1))
                For f = 0 To AC3.GetUpperBound(0)
                    AudioTracks(f) = System.IO.Path.GetFileName(AC3(f))
                Next
                MOVIE(n).AUDIO_PRESENT = True
                MainForm.checkAC3.Enabled = True
            End If
            AC3 = Nothing

            Dim MPA As String() = System.IO.Directory.GetFiles(MOVIE(n).INPUT_FOLDER_TEMP, System.IO.Path.GetFileNameWithoutExtension(MOVIE(n).INPUT_FILE_MPG) & "*.mpa")
            If MPA.Length <> 0 Then
                ' For example, with 2 AC3 files and 1 MPA file, f is 2, the array is resized to
                ' upper bound 2, and the MPA file goes into slot 2. In the same way, a ends as the
                ' MPA count for the WAV offset.
                ReDim Preserve AudioTracks(CInt((MPA.Length - 1) + f))
                For a = 0 To MPA.GetUpperBound(0)
                    AudioTracks(a + f) = System.IO.Path.GetFileName(MPA(a))
                Next
                MOVIE(n).AUDIO_PRESENT = True
            End If
            MPA = Nothing

            Dim WAV As String() = System.IO.Directory.GetFiles(MOVIE(n).INPUT_FOLDER_TEMP, System.IO.Path.GetFileNameWithoutExtension(MOVIE(n).INPUT_FILE_MPG) & "*.wav")
            If WAV.Length <> 0 Then
                ReDim Preserve AudioTracks(CInt((WAV.Length - 1) + f + a))
                For aa = 0 To WAV.GetUpperBound(0)
                    AudioTracks(aa + a + f) = System.IO.Path.GetFileName(WAV(aa))
                Next
                MOVIE(n).AUDIO_PRESENT = True
            End If
            WAV = Nothing

            i = 0 : f = 0 : a = 0 : aa = 0
            If MOVIE(n).AUDIO_PRESENT Then
                MainForm.comboAUDIO.Items.Clear()
                Dim TrackInfo As String()
                For j As Integer = 0 To CInt(AudioTracks.Length - 1)
                    ' Removes the "<base name> " prefix and splits the rest on spaces, then picks
                    ' tokens by position for each type: 0, 1, 2 and 4 for AC3, 0 and 2 for MPA,
                    ' and 0 to 3 for WAV. A name with too few tokens throws, leaving the combo
                    ' partly filled. Each label starts with a space, which AudioInfo relies on.
                    TrackInfo = System.IO.Path.GetFileNameWithoutExtension(AudioTracks(j)).Replace(System.IO.Path.GetFileNameWithoutExtension(MOVIE(n).INPUT_FILE_MPG) & " ", String.Empty).Split(Convert.ToChar(" "))
                    Select Case System.IO.Path.GetExtension(AudioTracks(j))
                        Case Is = ".ac3"
                            MainForm.comboAUDIO.Items.Add(" " & TrackInfo(0) & " " & TrackInfo(1) & " " & TrackInfo(2) & " " & TrackInfo(4) & " AC3")
                        Case Is = ".mpa"
                            MainForm.comboAUDIO.Items.Add(" " & TrackInfo(0) & " " & TrackInfo(2) & " MPA")
                        Case Is = ".wav"
                            MainForm.comboAUDIO.Items.Add(" " & TrackInfo(0) & " " & TrackInfo(1) & " " & TrackInfo(2) & " " & TrackInfo(3) & " WAV")
                    End Select
                    TrackInfo = Nothing
                Next
                MainForm.comboAUDIO.SelectedIndex = 0
                AudioInfo()
            End If

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Parses the selected combo label back into track, bitrate and delay. The leading space in the
    ''' label makes Split return an empty string at index 0, so the first label token is at index 1.
    ''' The track number drops that token's first character, the bitrate drops the last four
    ''' characters of the AC3 bitrate token, and the delay drops the last two characters of its
    ''' token.
    ''' </summary>
    Public Sub AudioInfo()
        Try
            Dim TrackInfo As String() = MainForm.comboAUDIO.SelectedItem.ToString.Split(Convert.ToChar(" "))
            ' The file type is taken from AudioTracks at the combo's index, which depends on
            ' ParseAudio adding labels in the same order as AudioTracks.
            Select Case System.IO.Path.GetExtension(AudioTracks(MainForm.comboAUDIO.SelectedIndex))
                Case Is = ".ac3"
                    MOVIE(n).AUDIO_TRACK = Integer.Parse(TrackInfo(1).Substring(1))
                    MOVIE(n).AUDIO_BITRATE = Integer.Parse(TrackInfo(3).Substring(0, TrackInfo(3).Length - 4))
                    ' When AUDIO_AC3 is off, the bitrate is forced to 128 whatever the label says.
                    If Not MOVIE(n).AUDIO_AC3 Then MOVIE(n).AUDIO_BITRATE = 128
                    ' The delay is kept as text, and SynthPreview converts it with CDbl.
                    MOVIE(n).AUDIO_DELAY = TrackInfo(4).Substring(0, TrackInfo(4).Length - 2)
                    MOVIE(n).AUDIO_FILENAME = AudioTracks(MainForm.comboAUDIO.SelectedIndex)

                Case Is = ".mpa"
                    MOVIE(n).AUDIO_TRACK = Integer.Parse(TrackInfo(1).Substring(1))
                    MOVIE(n).AUDIO_BITRATE = 128
                    MOVIE(n).AUDIO_DELAY = TrackInfo(2).Substring(0, TrackInfo(2).Length - 2)
                    MOVIE(n).AUDIO_FILENAME = AudioTracks(MainForm.comboAUDIO.SelectedIndex)

                Case Is = ".wav"
                    MOVIE(n).AUDIO_TRACK = Integer.Parse(TrackInfo(1).Substring(1))
                    MOVIE(n).AUDIO_BITRATE = 128
                    ' WAV labels carry no delay token, and "0" makes SynthPreview skip DelayAudio.
                    MOVIE(n).AUDIO_DELAY = "0"
                    MOVIE(n).AUDIO_FILENAME = AudioTracks(MainForm.comboAUDIO.SelectedIndex)

            End Select
            TrackInfo = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the subtitle combo to its placeholder entries and works out the IFO for DVD title-set
    ''' VOB names, taking subsPGC and subsANGLE from the name parts. If subs.idx exists in the temp
    ''' folder, the list is rebuilt from it. SUBS_PRESENT, SUBS_FORCED and SUBS_EXTERNAL are cleared
    ''' on every call that does not throw.
    ''' </summary>
    Public Sub ParseSubs()
        Try
            MainForm.comboSUBS.Items.Clear()

            MOVIE(n).SUBS_PRESENT = False
            MainForm.comboSUBS.Items.Add(" Subtitles Not Yet Indexed.....")
            MainForm.comboSUBS.Items.Add(" Select To Index Subtitles Now!")

            'determine if we have an IFO file for the selected VOB file
            If System.IO.Path.GetFileNameWithoutExtension(MOVIE(n).INPUT_FILE_MPG).Length > 5 Then
                ' And evaluates both sides. Substring(4, 2) takes the two-digit title number, so
                ' "VTS_01_1.VOB" gives "01".
                If MOVIE(n).INPUT_FILE_MPG.Substring(0, 4) = "VTS_" And System.IO.File.Exists(MOVIE(n).INPUT_FOLDER & "VTS_" & MOVIE(n).INPUT_FILE_MPG.Substring(4, 2) & "_0.IFO") Then
                    ' The title-set IFO is copied in the source folder to share this VOB's name,
                    ' so it still exists under its VTS_xx_0 name for the other VOBs. For
                    ' "VTS_01_PGC_02_1.VOB", "VTS_01_0.IFO" is copied to "VTS_01_PGC_02_0.IFO".
                    If Not System.IO.File.Exists(MOVIE(n).INPUT_FOLDER & MOVIE(n).INPUT_FILE_MPG.Substring(0, MOVIE(n).INPUT_FILE_MPG.Length - 5) & "0.IFO") Then System.IO.File.Copy(MOVIE(n).INPUT_FOLDER & "VTS_" & MOVIE(n).INPUT_FILE_MPG.Substring(4, 2) & "_0.IFO", MOVIE(n).INPUT_FOLDER & MOVIE(n).INPUT_FILE_MPG.Substring(0, MOVIE(n).INPUT_FILE_MPG.Length - 5) & "0.IFO")
                End If

                ' Swaps the last five characters for "0.IFO", so "VTS_01_1.VOB" becomes
                ' "VTS_01_0.IFO". This is set for any base name longer than five characters, not
                ' only VTS names.
                MOVIE(n).INPUT_FILE_IFO = MOVIE(n).INPUT_FILE_MPG.Substring(0, MOVIE(n).INPUT_FILE_MPG.Length - 5) & "0.IFO"
                If System.IO.File.Exists(MOVIE(n).INPUT_FOLDER & MOVIE(n).INPUT_FILE_IFO) Then
                    MainForm.comboSUBS.Enabled = True
                    MainForm.comboSUBS.SelectedIndex = 0
                    subsPGC = 1
                    subsANGLE = 1
                    ' "VTS_01_PGC_02_1.VOB" splits into VTS, 01, PGC, 02 and 1.VOB, which gives
                    ' subsPGC 2. A sixth part supplies the angle from its first character. Both
                    ' values default to 1.
                    Dim IFO_SPLIT As String() = MOVIE(n).INPUT_FILE_MPG.Split(Convert.ToChar("_"))
                    If IFO_SPLIT(2) = "PGC" Then subsPGC = CInt(IFO_SPLIT(3))
                    If IFO_SPLIT.GetUpperBound(0) > 4 Then subsANGLE = CInt(IFO_SPLIT(5).Substring(0, 1))
                End If
            End If

            If System.IO.File.Exists(MOVIE(n).INPUT_FOLDER_TEMP & "subs.idx") = True Then
                'parse the VOBSUB index into useful information
                Dim SUBS_INFO As System.IO.StreamReader
                SUBS_INFO = System.IO.File.OpenText(MOVIE(n).INPUT_FOLDER_TEMP & "subs.idx")
                Dim SUBS_INFO_STRING As String = SUBS_INFO.ReadToEnd()
                ' Splitting only on LF leaves a CR at the end of each line, which the IndexOf(CR)
                ' calls below use to end their substrings.
                Dim SUBS_LINE As String() = SUBS_INFO_STRING.Split(Convert.ToChar(10))
                SUBS_INFO.Close()
                SUBS_INFO = Nothing

                MainForm.comboSUBS.Items.Clear()
                MainForm.comboSUBS.Items.Add(" No Subtitles Selected....")
                MainForm.comboSUBS.SelectedIndex = 0

                For f As Integer = 0 To (SUBS_LINE.GetUpperBound(0) - 1)
                    If SUBS_LINE(f).Length > 2 Then
                        ' For a VobSub "id: en, index: 0" line, characters 4 and 5 give the
                        ' language and the number starts at character 15. The label is the
                        ' previous line from character 2 up to its CR. The "0#" format pads the
                        ' number, so 3 shows as "03".
                        If SUBS_LINE(f).StartsWith("i") Then
                            Dim SUBS_INDEX As Integer = CInt(SUBS_LINE(f).Substring(15, SUBS_LINE(f).IndexOf(Convert.ToChar(13)) - 15))
                            MainForm.comboSUBS.Items.Add(" Index: " & SUBS_INDEX.ToString("0#") & " " & SUBS_LINE(f).Substring(4, 2).ToUpper & "    " & SUBS_LINE(f - 1).Substring(2, SUBS_LINE(f - 1).IndexOf(Convert.ToChar(13)) - 2))
                        End If
                    End If
                Next
                MainForm.comboSUBS.SelectedIndex = 0

                'make sure to get rid of the stuff we used !
                SUBS_INFO_STRING = Nothing
                SUBS_LINE = Nothing
            End If

            MOVIE(n).SUBS_FORCED = False
            MOVIE(n).SUBS_EXTERNAL = False

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a script that autocrops the source and derives the output height from SCREEN_WIDTH
    ''' and the cropped shape, scaled by SCREEN_ASPECT_SEED. It rounds that height to a multiple of
    ''' 16 and crops again to match before the Lanczos resize.
    ''' </summary>
    Public Sub SynthInitial()
        Try
            If System.IO.File.Exists(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_AVS) = True Then System.IO.File.Delete(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_AVS)

            'SAUCE TIME !!!!!
            Dim AVS_FILE As System.IO.StreamWriter
            AVS_FILE = System.IO.File.CreateText(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_AVS)
            ' Plugins load from the Files and Filters folders under the application's startup
            ' path.
            AVS_FILE.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\DGDecode.dll"")")
            AVS_FILE.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Filters\AutoCrop.dll"")")
            AVS_FILE.WriteLine("movie = MPEG2Source(""" & MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V & """)")

            'autocrop
            AVS_FILE.WriteLine("cropclip = autocrop(movie,mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(n).FILTER_AUTOCROP.ToString & ",samplestartframe=0,leftadd=0,rightadd=0,topadd=0,bottomadd=0)")
            AVS_FILE.WriteLine("fixed_aspect = " & SCREEN_ASPECT_SEED)
            AVS_FILE.WriteLine("c_width = width(cropclip)")
            ' For example, a 720x576 crop with fixed_aspect 1.0 gives input_par 1.25. Since that
            ' is not below 1.25, it snaps to 4/3, and with out_width 640 the output height becomes
            ' 480.
            AVS_FILE.WriteLine("c_height = round(height(cropclip) / fixed_aspect)")
            AVS_FILE.WriteLine("input_par = float(c_width) / float(c_height)")
            ' Ratios from 1.25 to 1.4 inclusive are treated as 4:3, and all other ratios are kept
            ' as measured.
            AVS_FILE.WriteLine("input_par = (input_par > 1.4) || (input_par < 1.25) ? input_par : (4.0/3.0)")
            AVS_FILE.WriteLine("out_width = " & MOVIE(n).SCREEN_WIDTH)
            AVS_FILE.WriteLine("out_height = round(float(out_width) / input_par)")
            ' A remainder up to 4 rounds the height down, and a larger one rounds it up. For
            ' example, 270 leaves 14 and becomes 272, while 484 leaves 4 and becomes 480.
            AVS_FILE.WriteLine("hmod = out_height - (floor(out_height / 16) * 16)")
            AVS_FILE.WriteLine("out_height = (hmod > 4) ? (out_height + (16 - hmod)) : (out_height - hmod)")
            AVS_FILE.WriteLine("new_aspect = (float(out_width) / float(out_height)) / fixed_aspect")
            AVS_FILE.WriteLine("autocrop(movie,mode=0,wmultof=4,hmultof=4,samples=16,Aspect=new_aspect,threshold=" & MOVIE(n).FILTER_AUTOCROP.ToString & ",samplestartframe=0,leftadd=0,rightadd=0,topadd=0,bottomadd=0)")
            AVS_FILE.WriteLine("LanczosResize(out_width,out_height)")

            AVS_FILE.Flush()
            AVS_FILE.Close()
            AVS_FILE = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the preview script. Plugins load only for the filters in use, and audio is dubbed in
    ''' for non-HDTV sources. The chain then runs frame halving, deinterlace, an autocrop that adds
    ''' the user's trims, a resize, UnFilter and VobSub, and ends with text overlays for the trim
    ''' and HDTV status.
    ''' </summary>
    Public Sub SynthPreview()
        Try
            If System.IO.File.Exists(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_AVS) = True Then System.IO.File.Delete(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_AVS)

            'SAUCE TIME !!!!!
            Dim AVS_FILE As System.IO.StreamWriter
            AVS_FILE = System.IO.File.CreateText(MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_AVS)
            AVS_FILE.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Files\DGDecode.dll"")")
            AVS_FILE.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Filters\AutoCrop.dll"")")

            'deinterlace requires a plugin
            If MOVIE(n).FILTER_DEINTERLACE Then AVS_FILE.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Filters\Decomb.dll"")")

            'adjust smoothing test
            If MOVIE(n).FILTER_SMOOTH <> 0 Then AVS_FILE.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Filters\UnFilter.dll"")")

            'subtitles, only VOBSUBS
            If MOVIE(n).SUBS_PRESENT Then AVS_FILE.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Filters\VSFilter.dll"")")

            ' HDTV-size sources get video only, even when an audio track is selected.
            If MOVIE(n).AUDIO_PRESENT And Not MOVIE(n).INDEX_HDTV_SIZE Then
                AVS_FILE.WriteLine("LoadPlugin(""" & Application.StartupPath & "\Filters\NicAudio.dll"")")
                Select Case System.IO.Path.GetExtension(MOVIE(n).AUDIO_FILENAME)
                    Case Is = ".ac3"
                        AVS_FILE.WriteLine("audio=NicAC3Source(""" & MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).AUDIO_FILENAME & """)")
                    Case Is = ".mpa"
                        AVS_FILE.WriteLine("audio=NicMPASource(""" & MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).AUDIO_FILENAME & """)")
                    Case Is = ".wav"
                        Dim WAV_CHANNEL, WAV_BITRATE As Integer
                        ' The two digits six characters before "bit " are written with "000"
                        ' appended as NicLPCMSource's rate, so 48 becomes 48000. The two digits
                        ' just before "bit " give the bit depth, and the channel count is fixed at
                        ' 2.
                        WAV_CHANNEL = Integer.Parse(MOVIE(n).AUDIO_FILENAME.Substring(MOVIE(n).AUDIO_FILENAME.IndexOf("bit ") - 6, 2))
                        WAV_BITRATE = Integer.Parse(MOVIE(n).AUDIO_FILENAME.Substring(MOVIE(n).AUDIO_FILENAME.IndexOf("bit ") - 2, 2))
                        AVS_FILE.WriteLine("audio=NicLPCMSource(""" & MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).AUDIO_FILENAME & """," & WAV_CHANNEL & "000," & WAV_BITRATE & ",2)")
                End Select
                AVS_FILE.WriteLine("video=MPEG2Source(""" & MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V & """)")
                AVS_FILE.WriteLine("AudioDub(video,audio)")
                If CDbl(MOVIE(n).AUDIO_DELAY) <> 0 Then
                    ' Converts the delay from milliseconds to seconds, so "-80" becomes -0.08. The
                    ' comma is replaced because ToString follows the current culture, while the
                    ' script expects a '.' decimal point.
                    AVS_FILE.WriteLine("DelayAudio(" & (CDbl(MOVIE(n).AUDIO_DELAY) / 1000).ToString.Replace(",", ".") & ")")
                End If
            Else
                AVS_FILE.WriteLine("MPEG2Source(""" & MOVIE(n).INPUT_FOLDER_TEMP & MOVIE(n).INPUT_FILE_D2V & """)")
            End If

            'hdtv double frame
            If MOVIE(n).INDEX_HDTV_DOUBLEFRAME Then AVS_FILE.WriteLine("SelectEven()")

            'deinterlace
            If MOVIE(n).FILTER_DEINTERLACE Then AVS_FILE.WriteLine("FieldDeinterlace(chroma=true)")

            'autocrop
            AVS_FILE.WriteLine("autocrop(mode=0,wmultof=4,hmultof=4,samples=16,Aspect=0,threshold=" & MOVIE(n).FILTER_AUTOCROP.ToString & ",samplestartframe=0,leftadd=" & MOVIE(n).SCREEN_CUT_HORIZONTAL & ",rightadd=" & MOVIE(n).SCREEN_CUT_HORIZONTAL & ",topadd=" & MOVIE(n).SCREEN_CUT_VERTICAL & ",bottomadd=" & MOVIE(n).SCREEN_CUT_VERTICAL & ")")

            'bicubicresize and unfilter and subtitles
            Select Case MOVIE(n).SCREEN_WIDTH
                ' Bicubic is used when the output is narrower than the source width, and Lanczos
                ' when it is equal or wider.
                Case Is < MOVIE(n).INDEX_PICTURESIZE_X
                    AVS_FILE.WriteLine("BicubicResize(" & MOVIE(n).SCREEN_WIDTH & "," & MOVIE(n).SCREEN_HEIGHT & ")")
                Case Else
                    AVS_FILE.WriteLine("LanczosResize(" & MOVIE(n).SCREEN_WIDTH & "," & MOVIE(n).SCREEN_HEIGHT & ")")
            End Select

            ' Passes the strength and half of it in whole numbers, so 10 gives UnFilter(10,5).
            If MOVIE(n).FILTER_SMOOTH <> 0 Then AVS_FILE.WriteLine("UnFilter(" & MOVIE(n).FILTER_SMOOTH.ToString & "," & (MOVIE(n).FILTER_SMOOTH \ 2).ToString & ")")
            ' VobSub is applied after the resize, so subtitles are drawn at the output size.
            If MOVIE(n).SUBS_PRESENT Then AVS_FILE.WriteLine("VobSub(""" & MOVIE(n).INPUT_FOLDER_TEMP & "subs.idx" & """)")
            If MOVIE(n).SCREEN_CUT_HORIZONTAL <> 0 Or MOVIE(n).SCREEN_CUT_VERTICAL <> 0 Then
                AVS_FILE.WriteLine("Subtitle(""Trim: H" & MOVIE(n).SCREEN_CUT_HORIZONTAL & " V" & MOVIE(n).SCREEN_CUT_VERTICAL & """,size=16,x=8,y=8)")
            End If
            ' In AviSynth's Subtitle, x=-1 and y=-1 centre the text.
            If MOVIE(n).INDEX_HDTV_SIZE Then AVS_FILE.WriteLine("Subtitle(""HDTV DETECTED"",size=24,x=-1,y=-1)")

            AVS_FILE.Flush()
            AVS_FILE.Close()
            AVS_FILE = Nothing

        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try
    End Sub
End Module
