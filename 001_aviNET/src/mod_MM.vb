' Plays a video through the Windows MCI string interface and can also end the Windows session.
' Each playback routine sends one or more text commands to the device opened under the alias
' MOVIE. A nonzero code is turned into readable text by GetMciError and shown in a warning box,
' and the load-time queries also set CRITICAL_ERROR. One of the two open routines must run before
' any other command, because every command names that alias; the query routines then parse the
' text replies into fields of MOVIE(c). DoExitWindows is separate: it enables the shutdown
' privilege on the process token and then calls ExitWindowsEx.
Imports System.Runtime.InteropServices

Module mod_MM

    ''' <summary>
    ''' Holds the code of the last MCI command sent by any routine in this module, where zero means
    ''' success; each call overwrites it.
    ''' </summary>
    Private retVal As Integer

    ''' <summary>
    ''' Access rights and attribute used only by DoExitWindows; TOKEN_ADJUST_PRIVILEGES Or
    ''' TOKEN_QUERY gives 40.
    ''' </summary>
    Private Const SE_PRIVILEGE_ENABLED = 2
    Private Const TOKEN_QUERY = 8
    Private Const TOKEN_ADJUST_PRIVILEGES = 32
    Private Const SE_SHUTDOWN_NAME = "SeShutdownPrivilege"

    ''' <summary>
    ''' Flags for DoExitWindows, combined with Or; for example EWX_SHUTDOWN Or EWX_FORCE gives 5.
    ''' </summary>
    Public Const EWX_LOGOFF = 0
    Public Const EWX_SHUTDOWN = 1
    Public Const EWX_REBOOT = 2
    Public Const EWX_FORCE = 4
    Public Const EWX_POWEROFF = 8
    Public Const EWX_FORCEIFHUNG = &H10

    ''' <summary>
    ''' With Pack 1 the fields sit at byte offsets 0, 4 and 12, giving 16 bytes. That is the layout
    ''' of TOKEN_PRIVILEGES holding one LUID_AND_ATTRIBUTES entry, which is why it can be passed
    ''' ByRef as the new state to AdjustTokenPrivileges.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
        Friend Structure Luid
        Public Count As Integer
        Public Value As Long
        Public Attr As Integer
    End Structure

    ''' <summary>
    ''' The ANSI entry point takes the command as text and writes any reply into the StringBuilder,
    ''' up to uReturnLength characters; passing Nothing for the length sends 0.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="mciSendStringA")> _
    Private Function mciSendString(ByVal lpstrCommand As String, _
                                ByVal lpstrReturnString As System.Text.StringBuilder, _
                                ByVal uReturnLength As Integer, _
                                ByVal hwndCallback As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Returns nonzero when it found text for the code, which is why GetMciError treats zero as "no
    ''' message".
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="mciGetErrorStringA")> _
    Private Function mciGetErrorString(ByVal dwError As Integer, _
                                        ByVal lpstrBuffer As System.Text.StringBuilder, _
                                        ByVal uLength As Integer) As Integer
    End Function

    <DllImport("kernel32.dll", ExactSpelling:=True, _
       EntryPoint:="GetCurrentProcess")> Public Function GetCurrentProcess() _
       As IntPtr
    End Function

    <DllImport("advapi32.dll", SetLastError:=True, _
        EntryPoint:="OpenProcessToken")> Public Function OpenProcessToken(ByVal h _
       As IntPtr, ByVal acc As Integer, ByRef phtok As IntPtr) _
       As Boolean
    End Function

    ''' <summary>
    ''' Passing Nothing as host looks the name up on the local system; the 64-bit identifier is
    ''' written straight into the Long passed ByRef.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True, _
     EntryPoint:="LookupPrivilegeValue")> Friend Function LookupPrivilegeValue(ByVal host _
      As String, ByVal name As String, _
      ByRef pluid As Long) As Boolean
    End Function

    ''' <summary>
    ''' With disall False the privileges in newst are applied; len 0 together with a zero prev means
    ''' the earlier state is not returned.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True, ExactSpelling:=True, _
     EntryPoint:="AdjustTokenPrivileges")> Friend Function _
     AdjustTokenPrivileges(ByVal htok As IntPtr, _
     ByVal disall As Boolean, ByRef newst As Luid, _
     ByVal len As Integer, ByVal prev As IntPtr, ByVal relen As _
     IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True, ExactSpelling:=True, _
        EntryPoint:="ExitWindowsEx")> Friend Function ExitWindowsEx(ByVal flg As Integer,
        ByVal rea As Integer) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True, _
        EntryPoint:="CloseHandle")> Friend Function CloseHandle(ByVal h As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns the MCI text for an error code, or an empty string when the lookup fails, so the
    ''' message boxes then show only the routine name.
    ''' </summary>
    Private Function GetMciError(ByVal ErrorCode As Integer) As String
        Dim buffer As New System.Text.StringBuilder(255)
        If mciGetErrorString(ErrorCode, buffer, buffer.Capacity) = 0 Then
            Return String.Empty
        Else
            Return buffer.ToString
        End If
    End Function

    Public Function MOVIE_OPEN_INITIAL() As Boolean
        ' The alias MOVIE can be open only once, so any earlier device is closed first. Its result
        ' is overwritten straight away, so closing when nothing is open does no harm. The path is
        ' wrapped in Convert.ToChar(34) quotes so that spaces in it survive MCI parsing.
        Try
            ' (1) CLEAR POSSIBLE PREVIOUS MOVIE
            retVal = mciSendString("CLOSE MOVIE", Nothing, Nothing, Nothing)
            ' (2) OPEN NEW MOVIE
            retVal = mciSendString("OPEN " & Convert.ToChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS & Convert.ToChar(34) & " TYPE MPEGVIDEO ALIAS MOVIE", Nothing, Nothing, Nothing)
            ' Unlike the other routines, failure here shows no message box; the caller gets False
            ' and CRITICAL_ERROR is set.
            If retVal = 0 Then
                Return True
            Else
                CRITICAL_ERROR = True
            End If
        Catch ex As Exception
            ' Any exception thrown while building or sending the command is caught here as well,
            ' so the function still returns False.
            CRITICAL_ERROR = True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' hWnd is joined in as a decimal handle. PARENT together with STYLE CHILD makes the video
    ''' window a child of that window, which MOVIE_SIZE_LOCATION can then position.
    ''' </summary>
    Public Sub MOVIE_OPEN_IN_WINDOW(ByVal hWnd As Integer)
        ' (1) CLEAR POSSIBLE PREVIOUS MOVIE
        retVal = mciSendString("CLOSE MOVIE", Nothing, Nothing, Nothing)
        ' (2) OPEN NEW MOVIE
        retVal = mciSendString("OPEN " & Convert.ToChar(34) & MOVIE(c).INPUT_FOLDER_TEMP & MOVIE(c).INPUT_FILE_AVS & Convert.ToChar(34) & " TYPE MPEGVIDEO ALIAS MOVIE PARENT " & hWnd & " STYLE CHILD ", Nothing, Nothing, Nothing)
        ' VERIFICA
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_OPEN_IN_WINDOW]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        If Not retVal = 0 Then CRITICAL_ERROR = True
        ' A new device opens at full volume, so the saved level is applied again.
        If retVal = 0 Then MOVIE_SET_VOLUME(My.Settings.VOLUME)
    End Sub

    Public Sub MOVIE_PLAY()
        ' PLAY without FROM or WAIT returns at once and plays from the current position.
        retVal = mciSendString("PLAY MOVIE", Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_PLAY]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' The menu items are switched only when PLAY succeeded, so a failed play can be retried.
        Form1.MenuPreview_PLAY.Enabled = False
        Form1.MenuPreview_PAUSE.Enabled = True
    End Sub

    Public Sub stopMovie()
        ' STOP leaves the device open, so PLAY or SEEK can follow; only MOVIE_CLOSE releases it.
        retVal = mciSendString("STOP MOVIE", Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [stopMovie]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub MOVIE_CLOSE()
        retVal = mciSendString("CLOSE MOVIE", Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_CLOSE]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub MOVIE_CLOSE_ALL()
        ' CLOSE ALL closes every MCI device this application opened, not only the alias MOVIE.
        retVal = mciSendString("CLOSE ALL", Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_CLOSE_ALL]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Volume runs from 0 (mute) to 1000 (full), the levels Form1's preview menu sends.
    ''' </summary>
    Public Sub MOVIE_SET_VOLUME(ByVal Volume As Integer)
        retVal = mciSendString("SETAUDIO MOVIE VOLUME TO " & Volume.ToString, Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_SET_VOLUME]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub MOVIE_PAUSE()
        ' A paused device keeps its position, and resumeMovie continues from there.
        retVal = mciSendString("PAUSE MOVIE", Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_PAUSE]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub resumeMovie()
        retVal = mciSendString("RESUME MOVIE", Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [resumeMovie]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub MOVIE_GET_DIMENSIONS()
        Dim buffer As New System.Text.StringBuilder(255)
        ' The reply describes the destination rectangle inside the video window.
        retVal = mciSendString("WHERE MOVIE DESTINATION", buffer, buffer.Capacity, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_GET_DIMENSIONS]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' A failed query leaves an empty reply, so the size is kept and the caller told.
            CRITICAL_ERROR = True
            Exit Sub
        End If
        Dim returnValue As String = buffer.ToString
        ' The reply is "left top width height", so items 2 and 3 are the size; "0 0 640 480" gives
        ' 640 by 480.
        Dim returnValueArray As String() = returnValue.Split(" "c)
        ' Integer.Parse throws if the reply has fewer than four items or a part that is not a
        ' number; nothing here catches that.
        MOVIE(c).SCREEN_WIDTH = Integer.Parse(returnValueArray(2))
        MOVIE(c).SCREEN_HEIGHT = Integer.Parse(returnValueArray(3))
    End Sub

    Public Sub MOVIE_SIZE_LOCATION(ByVal leftPos As Integer, _
                                    ByVal top As Integer, _
                                    ByVal Width As Integer, _
                                    ByVal Height As Integer)
        ' The four numbers are joined with spaces, so (0, 0, 640, 480) sends "PUT MOVIE WINDOW AT
        ' 0 0 640 480".
        retVal = mciSendString("PUT MOVIE WINDOW AT " & leftPos & " " & top & " " & Width & " " & Height, Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_SIZE_LOCATION]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub ForwardBySeconds(ByVal Seconds As Integer)
        ' Sets the time format so that the FROM value below is read in milliseconds.
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, Nothing, Nothing)
        ' Position 12000 with Seconds 5 plays from 17000; unlike BackwardsBySeconds, no bound is
        ' applied.
        retVal = mciSendString("PLAY MOVIE FROM " & MOVIE_GET_POSITION_MS() + (1000 * Seconds), Nothing, Nothing, Nothing)

        If retVal <> 0 Then
            MessageBox.Show("Routine - [ForwardBySeconds]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub BackwardsBySeconds(ByVal Seconds As Integer)
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, Nothing, Nothing)
        ' Stops at zero: position 3000 and Seconds 5 plays from 0.
        retVal = mciSendString("PLAY MOVIE FROM " & Math.Max(0, MOVIE_GET_POSITION_MS() - (1000 * Seconds)), Nothing, Nothing, Nothing)

        If retVal <> 0 Then
            MessageBox.Show("Routine - [BackwardsBySeconds]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Function MOVIE_GET_POSITION_MS() As Integer
        Dim buffer As New System.Text.StringBuilder(255)
        ' The time format belongs to the device and GetPosistionInFrames switches it to frames, so
        ' it is set again before every read.
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, Nothing, Nothing)
        retVal = mciSendString("STATUS MOVIE POSITION", buffer, buffer.Capacity, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_GET_POSITION_MS]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' When the status call fails the buffer stays empty, so the start is returned.
            Return 0
        End If
        ' The reply is plain digits, so "83450" gives 83450.
        Return Integer.Parse(buffer.ToString)
    End Function

    Public Sub MOVIE_SET_POSITION_MS(ByVal MilliSeconds As Integer)
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, Nothing, Nothing)
        retVal = mciSendString("SEEK MOVIE TO " & MilliSeconds.ToString, Nothing, Nothing, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_SET_POSITION_MS]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Same steps as MOVIE_GET_POSITION_MS but counted in frames. It leaves the device in frame
    ''' format until another routine sets milliseconds.
    ''' </summary>
    Public Function GetPosistionInFrames() As Integer
        Dim buffer As New System.Text.StringBuilder(255)
        retVal = mciSendString("SET MOVIE TIME FORMAT FRAMES", Nothing, Nothing, Nothing)
        retVal = mciSendString("STATUS MOVIE POSITION", buffer, buffer.Capacity, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [GetPosistionInFrames]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If
        Return Integer.Parse(buffer.ToString)
    End Function

    ''' <summary>
    ''' Stores the length in milliseconds in MOVIE(c).LENGTH; on failure the field is left
    ''' unchanged.
    ''' </summary>
    Public Sub MOVIE_DURATION_MS()
        Dim buffer As New System.Text.StringBuilder(255)
        retVal = mciSendString("SET MOVIE TIME FORMAT MS", Nothing, Nothing, Nothing)
        retVal = mciSendString("STATUS MOVIE LENGTH", buffer, buffer.Capacity, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_DURATION_MS]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CRITICAL_ERROR = True
            Exit Sub
        End If
        MOVIE(c).LENGTH = Integer.Parse(buffer.ToString)

    End Sub

    Public Sub MOVIE_FRAME_RATE()
        Dim buffer As New System.Text.StringBuilder(255)
        ' WAIT makes the call return only once the status is ready. The reply is parsed as an
        ' Integer, so text that is not a whole number throws.
        retVal = mciSendString("STATUS MOVIE NOMINAL FRAME RATE WAIT", buffer, buffer.Capacity, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_FRAME_RATE]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CRITICAL_ERROR = True
            Exit Sub
        End If
        MOVIE(c).FPS = Integer.Parse(buffer.ToString)
    End Sub

    Public Function MOVIE_STATUS() As String
        Dim buffer As New System.Text.StringBuilder(255)
        retVal = mciSendString("STATUS MOVIE MODE", buffer, buffer.Capacity, Nothing)
        If retVal <> 0 Then
            MessageBox.Show("Routine - [MOVIE_STATUS]" & Environment.NewLine & Environment.NewLine & GetMciError(retVal), "MCI ERROR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        ' Upper-casing makes the match ignore case. Any other mode, or the empty buffer left by a
        ' failed call, gives "UNKNOWN".
        Select Case buffer.ToString.ToUpper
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

    ''' <summary>
    ''' Steps run in a fixed order: open this process's token with adjust and query rights, look up
    ''' the shutdown privilege identifier into tmpLuid.Value, enable it on the token, call
    ''' ExitWindowsEx with flg and reason 0, then close the token.
    ''' </summary>
    Public Sub DoExitWindows(ByVal flg As Integer)
        Dim hdlProcessHandle As IntPtr
        Dim hdlTokenHandle As IntPtr
        Dim tmpLuid As New Luid
        ' GetCurrentProcess returns a pseudo-handle that needs no closing; only the token handle
        ' is closed below.
        hdlProcessHandle = GetCurrentProcess()
        hdlTokenHandle = IntPtr.Zero
        OpenProcessToken(hdlProcessHandle, _
         (TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY), _
         hdlTokenHandle)
        ' Count 1 tells the API that exactly one privilege entry follows, and Attr marks it
        ' enabled.
        tmpLuid.Count = 1
        tmpLuid.Value = 0
        tmpLuid.Attr = SE_PRIVILEGE_ENABLED
        LookupPrivilegeValue(Nothing, SE_SHUTDOWN_NAME, tmpLuid.Value)
        AdjustTokenPrivileges(hdlTokenHandle, False, _
         tmpLuid, 0, IntPtr.Zero, IntPtr.Zero)
        ExitWindowsEx(flg, 0)
        ' ExitWindowsEx only starts the shutdown and returns, so this close still runs.
        CloseHandle(hdlTokenHandle)
    End Sub

End Module
