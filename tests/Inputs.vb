Imports System.Drawing

''' <summary>
''' Inputs made at test time: a few seconds of PAL test picture with tone, muxed by ffmpeg, and a
''' DVD title set with two subtitle streams, English and French, made by spumux and dvdauthor.
''' </summary>
Module Inputs

    Sub Run(ByVal tool As String, ByVal arguments As String)
        Dim info As New ProcessStartInfo(tool, arguments) With {.UseShellExecute = False}
        info.EnvironmentVariables("VIDEO_FORMAT") = "PAL"
        Using p As Process = Process.Start(info)
            p.WaitForExit()
            Check(p.ExitCode = 0, tool & " " & arguments & " failed")
        End Using
    End Sub

    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath, "in" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' name's extension picks the container (.vob program stream, .ts transport stream); streams
    ''' are ffmpeg's output options for the audio tracks.
    ''' </summary>
    Function MakeMovie(ByVal name As String, ByVal streams As String, Optional ByVal rate As String = "25", Optional ByVal seconds As Integer = 3) As String
        Dim file As String = Path.Combine(NewFolder(), name)
        Dim format As String = If(name.EndsWith(".ts"), "mpegts", "vob")
        Run("ffmpeg", "-v fatal -y -f lavfi -i testsrc=size=720x576:rate=" & rate & " -f lavfi -i sine=sample_rate=48000 -t " & seconds & " -map 0 " & streams & " -c:v mpeg2video -b:v 2M -aspect 16:9 -f " & format & " """ & file & """")
        Return file
    End Function

    ''' <summary>
    ''' NTSC film: 23.976 pictures that mencoder flags for 3:2 pulldown (soft telecine).
    ''' </summary>
    Function MakeTelecine() As String
        Dim folder As String = NewFolder()
        Run("ffmpeg", "-v fatal -y -f lavfi -i testsrc=size=720x480:rate=24000/1001 -t 3 -c:v mpeg2video -b:v 3M -aspect 4:3 -f mpeg2video """ & Path.Combine(folder, "film.m2v") & """")
        Run("mencoder", """" & Path.Combine(folder, "film.m2v") & """ -really-quiet -of mpeg -mpegopts format=dvd:tsaf:telecine -ovc copy -nosound -ofps 24000/1001 -o """ & Path.Combine(folder, "telecine.mpg") & """")
        Return Path.Combine(folder, "telecine.mpg")
    End Function

    Function MakeDvd() As String
        Dim folder As String = NewFolder()
        Using picture As New Bitmap(200, 40)
            Using g As Graphics = Graphics.FromImage(picture)
                g.FillRectangle(Brushes.White, 10, 10, 180, 20)
            End Using
            picture.Save(Path.Combine(folder, "sub.png"), Imaging.ImageFormat.Png)
        End Using
        File.WriteAllText(Path.Combine(folder, "subs.xml"), "<subpictures format=""PAL""><stream><spu start=""00:00:00.50"" end=""00:00:02.50"" image=""" & Path.Combine(folder, "sub.png") & """ xoffset=""260"" yoffset=""500"" /></stream></subpictures>")
        Dim movie As String = Path.Combine(folder, "movie.mpg")
        Run("ffmpeg", "-v fatal -y -f lavfi -i testsrc=size=720x576:rate=25 -f lavfi -i sine=sample_rate=48000 -t 3 -c:v mpeg2video -b:v 3M -aspect 16:9 -c:a ac3 -b:a 192k -f dvd """ & movie & """")
        Run("bash", "-c ""cd '" & folder & "' && spumux -s0 subs.xml < movie.mpg > en.mpg 2>/dev/null && spumux -s1 subs.xml < en.mpg > subs.mpg 2>/dev/null && dvdauthor -o dvd -t -a ac3+en -s en,fr subs.mpg 2>/dev/null""")
        Return Path.Combine(folder, "dvd", "VIDEO_TS", "VTS_01_1.VOB")
    End Function

End Module
