' Fills the main form's audio and subtitle combo boxes for the current MOVIE(c) entry by scanning
' files on disk. audioSETUP gathers AC3, then MPA, then WAV files from the temp folder into
' AudioTracks. It adds one combo item per file in the same order, so a combo index doubles as an
' array index. subsSETUP derives an IFO path and program/angle numbers from the input name, then
' lists tracks parsed from SUBS_FILENAME when that file exists. Both routines report exceptions in
' a message box and set the shared _Error flag instead of throwing.
Imports System.IO

Module modINPUT

    ''' <summary>
    ''' Form whose controls both setup routines read and write; it must be assigned before either is
    ''' called, since every control access goes through it.
    ''' </summary>
    Public MainForm As Form1

#Region "SETUP"

    ''' <summary>
    ''' Rebuilds the audio list from scratch from files in INPUT_FOLDER_TEMP whose names begin with
    ''' the input's base name. AUDIO_PRESENT ends True only if at least one AC3, MPA or WAV file was
    ''' found.
    ''' </summary>
    Public Sub audioSETUP()
        Try
            Dim iFILE_COUNT_AC3 As Integer = 0
            Dim iFILE_COUNT_MPA As Integer = 0
            Dim iFILE_COUNT_WAV As Integer = 0
            Dim sAudioStreamNumber As String = String.Empty
            Dim sAudioStreamType As String = String.Empty
            Dim arrAudioStreamType() As String

            MainForm.comboAUDIO.Items.Clear()
            MainForm.comboAUDIO.Text = " [AUDIO] Not Available"
            MOVIE(c).AUDIO_PRESENT = False

            'Get AC3 Files
            Dim AudioFiles_AC3() As String = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_NAME) & "*.ac3")
            If AudioFiles_AC3.Length <> 0 Then
                ' ReDim without Preserve discards earlier AudioTracks contents, so the AC3 block
                ' starts the array afresh.
                ReDim AudioTracks(AudioFiles_AC3.Length - 1)
                ' After this loop the counter equals the AC3 file count (one past the upper
                ' bound), and the MPA and WAV blocks use it as their starting offset; with no AC3
                ' file it stays 0.
                For iFILE_COUNT_AC3 = 0 To AudioFiles_AC3.GetUpperBound(0)
                    ' Drops the base name and the one character after it, leaving the
                    ' space-separated suffix tokens; base "abc" and file "abc_x y z.ac3" give "x y
                    ' z".
                    sAudioStreamNumber = Path.GetFileNameWithoutExtension(AudioFiles_AC3(iFILE_COUNT_AC3)).Remove(0, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_NAME).Length + 1)
                    arrAudioStreamType = sAudioStreamNumber.Split(" "c)
                    ' Needs at least three tokens, or five on the HDTV/DVB path below; fewer raise
                    ' IndexOutOfRangeException, which the Catch reports.
                    sAudioStreamType = " " & arrAudioStreamType(0) & " " & arrAudioStreamType(1) & " " & arrAudioStreamType(2) & " [AC3]"
                    If MOVIE(c).INPUT_HDTV_DVB = True Then sAudioStreamType = " " & arrAudioStreamType(0) & " " & arrAudioStreamType(1) & " " & arrAudioStreamType(4) & " [AC3]"
                    'Update Controls
                    MainForm.comboAUDIO.Items.Add(sAudioStreamType)
                    AudioTracks(iFILE_COUNT_AC3) = AudioFiles_AC3(iFILE_COUNT_AC3)
                Next
                MOVIE(c).AUDIO_PRESENT = True
                MainForm.checkAC3.Enabled = True
            End If

            'Get MPA FIles
            Dim AudioFiles_MPA() As String = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_NAME) & "*.mpa")
            If AudioFiles_MPA.Length <> 0 Then
                ' Grows the array while keeping AC3 entries: with 2 AC3 and 3 MPA files the upper
                ' bound becomes 3 - 1 + 2 = 4, and MPA paths land at indexes 2 to 4.
                ReDim Preserve AudioTracks(AudioFiles_MPA.Length - 1 + iFILE_COUNT_AC3)
                For iFILE_COUNT_MPA = 0 To AudioFiles_MPA.GetUpperBound(0)
                    sAudioStreamNumber = Path.GetFileNameWithoutExtension(AudioFiles_MPA(iFILE_COUNT_MPA)).Remove(0, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_NAME).Length + 1)
                    arrAudioStreamType = sAudioStreamNumber.Split(" "c)
                    sAudioStreamType = " " & arrAudioStreamType(0) & " [MPA]"
                    If MOVIE(c).INPUT_HDTV_DVB = True Then sAudioStreamType = " " & arrAudioStreamType(1) & " " & arrAudioStreamType(2).ToUpper & " [MPA]"
                    'Update Controls
                    MainForm.comboAUDIO.Items.Add(sAudioStreamType)
                    AudioTracks(iFILE_COUNT_MPA + iFILE_COUNT_AC3) = AudioFiles_MPA(iFILE_COUNT_MPA)
                Next
                MOVIE(c).AUDIO_PRESENT = True
            End If

            'Get WAV
            Dim AudioFiles_WAV() As String = Directory.GetFiles(MOVIE(c).INPUT_FOLDER_TEMP, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_NAME) & "*.wav")
            If AudioFiles_WAV.Length <> 0 Then
                ' Offset is the sum of both earlier counts, so WAV entries follow the AC3 and MPA
                ' ones in the same order as the combo items.
                ReDim Preserve AudioTracks(AudioFiles_WAV.Length - 1 + iFILE_COUNT_AC3 + iFILE_COUNT_MPA)
                For iFILE_COUNT_WAV = 0 To AudioFiles_WAV.GetUpperBound(0)
                    sAudioStreamNumber = Path.GetFileNameWithoutExtension(AudioFiles_WAV(iFILE_COUNT_WAV)).Remove(0, Path.GetFileNameWithoutExtension(MOVIE(c).INPUT_NAME).Length + 1)
                    arrAudioStreamType = sAudioStreamNumber.Split(" "c)
                    sAudioStreamType = " " & arrAudioStreamType(0) & " [PCM]"
                    MainForm.comboAUDIO.Items.Add(sAudioStreamType)
                    AudioTracks(iFILE_COUNT_WAV + iFILE_COUNT_MPA + iFILE_COUNT_AC3) = AudioFiles_WAV(iFILE_COUNT_WAV)
                Next
                MOVIE(c).AUDIO_PRESENT = True
            End If

            If MOVIE(c).AUDIO_PRESENT = True Then
                ' Reading AudioTracks at the selected index relies on combo items and array
                ' entries having been added in step.
                MainForm.comboAUDIO.SelectedIndex = 0
                MOVIE(c).AUDIO_FILENAME = AudioTracks(MainForm.comboAUDIO.SelectedIndex)
            End If
            ' Reset on every call, even when an AC3 track was found.
            MOVIE(c).AUDIO_AC3 = False

            iFILE_COUNT_AC3 = 0
            iFILE_COUNT_MPA = 0
            iFILE_COUNT_WAV = 0

            AudioFiles_AC3 = Nothing
            AudioFiles_MPA = Nothing
            AudioFiles_WAV = Nothing
            arrAudioStreamType = Nothing
            sAudioStreamNumber = Nothing
            sAudioStreamType = Nothing


        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [FILE INPUT - AUDIO SETUP] ", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub


    ''' <summary>
    ''' Starts the subtitle combo with placeholder items, which are replaced only when SUBS_FILENAME
    ''' exists.
    ''' </summary>
    Public Sub subsSETUP()
        Try
            MainForm.comboSUBS.Items.Clear()
            MainForm.comboSUBS.Text = " [SUBTITLES] Not Available"
            MOVIE(c).SUBS_PRESENT = False

            MainForm.comboSUBS.Items.Add(" [SUBS] None Loaded....")
            MainForm.comboSUBS.Items.Add(" Index Subtitles Now!")

            ' Guards the Substring(0, 4) and Substring(4, 2) calls below, which need at least six
            ' characters.
            If MOVIE(c).INPUT_NAME.Length > 5 Then

                'Rename VTS_PGC_XX.IFO > VTS_PGC_XX_0.IFO
                If MOVIE(c).INPUT_NAME.Substring(0, 4) = "VTS_" And File.Exists(MOVIE(c).INPUT_FOLDER & "VTS_" & MOVIE(c).INPUT_NAME.Substring(4, 2) & "_0.IFO") Then
                    ' Renames the IFO to the path the next step checks: INPUT_FILE_MPG minus its
                    ' last five characters plus "0.IFO", so "X_1.mpg" gives "X_0.IFO".
                    File.Move(MOVIE(c).INPUT_FOLDER & "VTS_" & MOVIE(c).INPUT_NAME.Substring(4, 2) & "_0.IFO", MOVIE(c).INPUT_FILE_MPG.Substring(0, MOVIE(c).INPUT_FILE_MPG.Length - 5) & "0.IFO")
                End If

                'Check For Subtitle File(s)
                MOVIE(c).INPUT_FILE_IFO = MOVIE(c).INPUT_FILE_MPG.Substring(0, MOVIE(c).INPUT_FILE_MPG.Length - 5) & "0.IFO"
                If File.Exists(MOVIE(c).INPUT_FILE_IFO) Then
                    MainForm.comboSUBS.Enabled = True
                    MainForm.comboSUBS.SelectedIndex = 0

                    ' Defaults of 1 apply when the name has no PGC or angle part.
                    subsPGC = 1
                    subsANGLE = 1

                    ' Splitting "A_B_PGC_3_D_2x" on underscores gives six parts. Part 3 ("3")
                    ' becomes subsPGC. Because the upper bound 5 exceeds 4, the first character of
                    ' part 5 ("2") becomes subsANGLE. Names with fewer than three parts throw, and
                    ' the Catch reports it.
                    Dim tmpArray() As String = MOVIE(c).INPUT_NAME.Split("_"c)
                    If tmpArray(2) = "PGC" Then subsPGC = tmpArray(3)
                    If tmpArray.GetUpperBound(0) > 4 Then subsANGLE = tmpArray(5).Substring(0, 1)
                End If
            End If

            If File.Exists(MOVIE(c).SUBS_FILENAME) Then
                Dim txtStream As StreamReader = File.OpenText(MOVIE(c).SUBS_FILENAME)
                Dim fileContents As String = txtStream.ReadToEnd
                ' Splits on line feed only, so each row keeps its trailing carriage return, which
                ' the parsing below uses as an end marker.
                Dim fileRows() As String = fileContents.Split(Convert.ToChar(10))
                txtStream.Close()
                txtStream = Nothing

                MainForm.comboSUBS.Items.Clear()
                MainForm.comboSUBS.Items.Add(" No Subtitles Selected....")
                MainForm.comboSUBS.SelectedIndex = 0

                ' Stops one short of the last element, so text after the final line feed is not
                ' examined.
                For iLINE_COUNT As Integer = 0 To fileRows.GetUpperBound(0) - 1
                    If fileRows(iLINE_COUNT).Length > 2 AndAlso fileRows(iLINE_COUNT).StartsWith("i") Then
                        ' The stream number is the text from column 15 up to the carriage return.
                        ' The item reads " [NN] " (padded by "0#", so 3 becomes "03"), then
                        ' characters 4 and 5 of this row upper-cased, then the previous row from
                        ' column 2 up to its carriage return. A row without a carriage return
                        ' gives a negative length and throws.
                        Dim sTrackStreamNumber As Integer = CType(fileRows(iLINE_COUNT).Substring(15, fileRows(iLINE_COUNT).IndexOf(Convert.ToChar(13)) - 15), Integer)
                        'Update Controls
                        MainForm.comboSUBS.Items.Add(" [" & sTrackStreamNumber.ToString("0#") & "] " & fileRows(iLINE_COUNT).Substring(4, 2).ToUpper & " - " & fileRows(iLINE_COUNT - 1).Substring(2, fileRows(iLINE_COUNT - 1).IndexOf(Convert.ToChar(13)) - 2))
                    End If
                Next

                MainForm.comboSUBS.SelectedIndex = 0

                fileContents = Nothing
                fileRows = Nothing
            End If

            ' Both flags are reset on every call, whether or not tracks were found.
            MOVIE(c).SUBS_FORCED = False
            MOVIE(c).SUBS_EXTERNAL = False

        Catch ex As Exception
            MessageBox.Show(ex.Message, " Error [FILE INPUT - SUBTITLES SETUP] ", MessageBoxButtons.OK)
            _Error = True
        End Try
    End Sub

#End Region

End Module
