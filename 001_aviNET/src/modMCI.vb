' Drives Windows MCI playback of MOVIE(c).INPUT_FILE_AVS through winmm's mciSendString, addressing
' the opened device by the alias MOVIE. One of the open routines must run first; the other
' routines send commands to that alias. On a nonzero result they show the text from GetMciError.
' The time format is a device setting that persists between calls, so each position or length
' query sets MS or FRAMES just before asking. Sizes, length and frame rate are parsed from the
' reply buffer and written into MOVIE(c).
Imports System.Runtime.InteropServices
Imports System.Text

Module modMCI

#Region "Function Declarations"
    'Play Back MCI
    Private retVal As Integer          'MCI Return Value

    'Opens AVI in MCI Module
    Private Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As System.Text.StringBuilder, ByVal uReturnLength As Integer, ByVal hwndCallback As IntPtr) As Integer
    ''' <summary>
    ''' The ANSI entry points are used, matching the Ansi default of Declare; mciGetErrorString
    ''' turns an MCI error code into readable text.
    ''' </summary>
    Private Declare Function mciGetErrorString Lib "winmm.dll" Alias "mciGetErrorStringA" (ByVal dwError As Integer, ByVal lpstrBuffer As StringBuilder, ByVal uLength As Integer) As Integer

#End Region

#Region "Error Handling"

    ''' <summary>
    ''' Fills a 255-character buffer with the description of ErrorCode; a zero return from
    ''' mciGetErrorString means no text was found, so the message box gets an empty string.
    ''' </summary>
    Private Function GetMciError(ByVal ErrorCode As Integer) As String
        ' specify the length of the string
        ' that receives the error description.
        Dim sb As New StringBuilder(255)
        ' get the description
        If mciGetErrorString(ErrorCode, sb, sb.Capacity) = 0 Then
            Return String.Empty
        Else
            Return sb.ToString()
        End If
    End Function

#End Region

#Region "Open | Play | Close"

    Public Sub openMovie()
        ' Closing first frees the MOVIE alias so the open below can reuse it; its result is
        ' overwritten, so an error here, such as nothing being open yet, is never shown.
        retVal = mciSendString("CLOSE MOVIE", Nothing, 0, IntPtr.Zero)
        ' The path is wrapped in quote characters (char 34) so spaces in it survive MCI's command
        ' parsing.
        retVal = mciSendString("OPEN " + Convert.ToChar(34) + MOVIE(c).INPUT_FILE_AVS + Convert.ToChar(34) + " TYPE MPEGVIDEO ALIAS MOVIE", Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [openMovie]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        If retVal <> 0 Then _Error = True
    End Sub

    Public Sub openMovieInWindow(ByVal hWnd As Integer)
        retVal = mciSendString("CLOSE MOVIE", Nothing, 0, IntPtr.Zero)
        ' PARENT with STYLE CHILD makes MCI draw the video inside the given window handle rather
        ' than in its own top-level window.
        retVal = mciSendString("OPEN " + Convert.ToChar(34) + MOVIE(c).INPUT_FILE_AVS + Convert.ToChar(34) + " TYPE MPEGVIDEO ALIAS MOVIE PARENT " & hWnd & " STYLE CHILD ", Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [openMovieInWindow]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        If retVal <> 0 Then _Error = True
    End Sub

    Public Sub playMovie()
        retVal = mciSendString("PLAY MOVIE", Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [playMovie]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Sub stopMovie()
        retVal = mciSendString("STOP MOVIE", Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [stopMovie]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Sub closeMovie()
        ' CLOSE ALL closes every MCI device this process has open, not only the MOVIE alias.
        retVal = mciSendString("CLOSE ALL", Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [closeMovie]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Sub pauseMovie()
        retVal = mciSendString("PAUSE MOVIE", Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [pauseMovie]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Sub resumeMovie()
        retVal = mciSendString("RESUME MOVIE", Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [resumeMovie]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

#End Region

#Region "Size | Position"

    Public Sub GetSizeLocateMovie()
        Dim buf As StringBuilder
        Dim s() As String
        buf = New StringBuilder(255)
        ' WHERE DESTINATION replies "left top width height"; a reply of "0 0 640 480" stores width
        ' 640 and height 480. A reply with fewer than four numeric fields makes the indexing or
        ' Integer.Parse throw to the caller, as there is no Try here.
        retVal = mciSendString("WHERE MOVIE DESTINATION", buf, buf.Capacity, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [GetSizeLocateMovie]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        s = buf.ToString().Split(" "c)   '"The delimiter char for each item"
        MOVIE(c).SCREEN_WIDTH = Integer.Parse(s(2))
        MOVIE(c).SCREEN_HEIGHT = Integer.Parse(s(3))
    End Sub

    Public Sub GetSizeLocateMovie_CompressionTest()
        Dim buf As StringBuilder
        Dim s() As String
        buf = New StringBuilder(255)
        ' Same query as GetSizeLocateMovie, with the result stored in the COMPTEST fields instead
        ' of the SCREEN ones.
        retVal = mciSendString("WHERE MOVIE DESTINATION", buf, buf.Capacity, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [GetSizeLocateMovie_CompressionTest]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        s = buf.ToString().Split(" "c)   '"The delimiter char for each item"
        MOVIE(c).COMPTEST_WIDTH = Integer.Parse(s(2))
        MOVIE(c).COMPTEST_HEIGHT = Integer.Parse(s(3))
    End Sub

    Public Sub SetSizeLocateMovie(ByVal leftPos As Integer, ByVal top As Integer, ByVal Width As Integer, ByVal Height As Integer)
        'Use Keyword ‘PUT’ To Reposition A Movie Window
        retVal = mciSendString("PUT MOVIE WINDOW AT " & leftPos & " " & top & " " & Width & " " & Height, Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [SetSizeLocateMovie]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ' The requested size is stored whatever retVal is, so these fields hold the request rather
        ' than a confirmed result.
        MOVIE(c).SCREEN_WIDTH = Width
        MOVIE(c).SCREEN_HEIGHT = Height
    End Sub

#End Region

#Region "Status"


    Public Function MovieStatus() As String
        Dim buf As StringBuilder
        buf = New StringBuilder(255)
        retVal = mciSendString("STATUS MOVIE MODE", buf, buf.Capacity, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [MovieStatus]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        ' The reply is upper-cased and mapped onto three known modes; any other mode, or an empty
        ' buffer after an error, yields "UNKNOWN".
        Select Case buf.ToString().ToUpper()
            Case "PLAYING"
                Return "PLAYING"
            Case "PAUSED"
                Return "PAUSED"
            Case "STOPPED"
                Return "STOPPED"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function

#End Region

#Region "Forward | Backwards"

    Public Sub ForwardBySeconds(ByVal Seconds As Integer)
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, 0, IntPtr.Zero)
        ' Plays from Seconds past the current millisecond position; at 5000 ms with Seconds = 3 it
        ' sends "PLAY MOVIE FROM 8000". The target is not limited to the movie length, and only
        ' the PLAY result is checked.
        retVal = mciSendString("PLAY MOVIE FROM " & GetPositionInMS() + (1000 * Seconds), Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [ForwardBySeconds]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Sub BackwardsBySeconds(ByVal Seconds As Integer)
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, 0, IntPtr.Zero)
        ' The target stops at zero. At 2000 ms with Seconds = 3 this sends "FROM 0", and any
        ' error MCI returns is shown.
        retVal = mciSendString("PLAY MOVIE FROM " & Math.Max(0, GetPositionInMS() - (1000 * Seconds)), Nothing, 0, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [BackwardsBySeconds]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

#End Region

#Region "Position | Length"

    'Set / Get Movie Position
    Public Function GetPositionInMS() As Integer
        ' Sets MS each time because GetPosistionInFrames leaves the device in FRAMES; without this
        ' the value read would be a frame count. Integer.Parse throws if the reply is empty or not
        ' a number.
        Dim buf As New StringBuilder(260)
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, 0, IntPtr.Zero)
        retVal = mciSendString("STATUS MOVIE POSITION", buf, buf.Capacity, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [GetPositionInMS]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return Integer.Parse(buf.ToString())
    End Function

    Public Sub SetPositionInMS(ByVal MilliSeconds As Integer)
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, 0, IntPtr.Zero)

        ' PLAY FROM moves the position and keeps playing; SEEK moves it without starting playback,
        ' so a paused or stopped movie stays still.
        If MovieStatus() = "PLAYING" Then
            'player is playing now use ‘Play To’ to change the position
            retVal = mciSendString("PLAY MOVIE FROM " & MilliSeconds.ToString(), Nothing, 0, IntPtr.Zero)
        Else
            'player is stopped/paused so use ‘Seek To’ to change the position
            retVal = mciSendString("SEEK MOVIE TO " & MilliSeconds.ToString(), Nothing, 0, IntPtr.Zero)
        End If
        If retVal <> 0 Then MessageBox.Show("Routine - [SetPositionInMS]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Public Function GetPosistionInFrames() As Integer
        Dim buf As New StringBuilder(255)
        ' Leaves the device in FRAMES format; the millisecond routines set MS again before
        ' reading.
        retVal = mciSendString("SET MOVIE TIME FORMAT FRAMES", Nothing, 0, IntPtr.Zero)
        retVal = mciSendString("STATUS MOVIE POSITION", buf, buf.Capacity, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [GetPosistionInFrames]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return Integer.Parse(buf.ToString())
    End Function

    'Get Movie Length
    Public Sub durationInMS()
        ' The length lands in MOVIE(c).LENGTH in milliseconds because the format is set to MS
        ' before the query.
        Dim buf As New StringBuilder(255)
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, 0, IntPtr.Zero)
        retVal = mciSendString("STATUS MOVIE LENGTH", buf, buf.Capacity, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [durationInMS]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        MOVIE(c).LENGTH = Integer.Parse(buf.ToString())
    End Sub

#End Region

#Region "FPS"

    'NTSC = 29.97
    'PAL = 25.00
    Public Sub nominalFrameRate()
        Dim buf As New StringBuilder(255)
        ' WAIT makes mciSendString return only once the status is available; Integer.Parse accepts
        ' only a whole-number reply, so a fractional one throws to the caller.
        retVal = mciSendString("STATUS MOVIE NOMINAL FRAME RATE WAIT", buf, buf.Capacity, IntPtr.Zero)
        If retVal <> 0 Then MessageBox.Show("Routine - [NominalFrameRate]" & System.Environment.NewLine & System.Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        MOVIE(c).FPS = Integer.Parse(buf.ToString())
    End Sub

#End Region

End Module
