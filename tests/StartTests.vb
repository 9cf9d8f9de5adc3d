Imports avi.NET

''' <summary>
''' Opens the main window for the first time and checks three things: the one-time 64-bit warning,
''' which buttons are enabled while idle, and that AviSynth and the codecs are found.
''' </summary>
Module StartTests

    Function All() As KeyValuePair(Of String, Action)()
        Return {New KeyValuePair(Of String, Action)("start: Form1 loads idle and warns of 64-bit once", AddressOf StartWarnsOnce)}
    End Function

    Sub StartWarnsOnce()
        Dim warning As String = Nothing
        Answer(Of dialog_ERROR)(Sub(d)
                                     warning = d.Label1.Text
                                     d.OK_Button.PerformClick()
                                 End Sub)
        Dim f As Form1 = OpenForm1()
        Check(warning IsNot Nothing AndAlso warning.Contains("64-bit"), "no 64-bit warning: " & warning)
        ' WARNING_X64 being set is what keeps the warning from appearing on the next start.
        Check(avi.NET.My.MySettings.Default.WARNING_X64, "warning flag not set")
        Check(f.bIN.Enabled And f.bLOAD.Enabled, "IN and LOAD are idle-enabled")
        Check(Not (f.bOUT.Enabled Or f.bADD.Enabled Or f.bSTART.Enabled Or f.bSAVE.Enabled), "OUT, ADD, START and SAVE wait for a movie")
        Check(f.bSTART.Text = "START" And Not f.gbSIZE.Enabled And Not f.MenuPreview.Enabled, "preview controls idle")
        Check(INFO.AVISYNTH And INFO.CODEC, "AviSynth and the codecs are found")
        CloseForm1()

        ' A restart reads the saved flag back and does not warn again.
        avi.NET.My.MySettings.Default.Reload()
        ' No dialog_ERROR answer is queued for this second open, so a repeated warning would be
        ' left without an answer.
        OpenForm1()
        CloseForm1()
    End Sub

End Module
