' Logs off, shuts down, reboots or powers off Windows, using the EWX flags passed to
' DoExitWindows. First the calling process's token is opened, and the shutdown privilege is looked
' up and enabled on it, because the system exit call needs that privilege. The Boolean results of
' the native calls are not used, and DoExitWindows returns nothing. Flags can be combined with Or;
' for example, EWX_SHUTDOWN Or EWX_FORCE gives 5.
Imports System.Runtime.InteropServices 'For Marshal

'----------------------------------------------------------------------------
' Name:    Log Off, ShutDown, Force ShutDown etc using VB.net
'----------------------------------------------------------------------------

Module modSHUTDOWN
    Public Const EWX_LOGOFF As Integer = 0
    Public Const EWX_SHUTDOWN As Integer = 1
    Public Const EWX_REBOOT As Integer = 2
    ''' <summary>
    ''' EWX_FORCE and EWX_FORCEIFHUNG are modifiers that are added to one of the base actions above
    ''' with Or.
    ''' </summary>
    Public Const EWX_FORCE As Integer = 4
    Public Const EWX_POWEROFF As Integer = 8
    Public Const EWX_FORCEIFHUNG As Integer = 16
    Private Const SE_PRIVILEGE_ENABLED As Integer = &H2
    Private Const TOKEN_QUERY As Integer = &H8
    Private Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
    Private Const SE_SHUTDOWN_NAME As String = "SeShutdownPrivilege"

    Public Sub DoExitWindows(ByVal flg As Integer)
        ' Get a token for this process. 
        Dim htok As IntPtr
        Dim hproc As IntPtr
        hproc = GetCurrentProcess()
        htok = IntPtr.Zero
        ' The token needs adjust rights to enable a privilege, and query rights as well. The
        ' handle is returned through htok.
        OpenProcessToken(hproc, (TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY), htok)

        ' Get the LUID for the shutdown privilege.  
        Dim tkp As Luid
        ' One entry whose attribute is SE_PRIVILEGE_ENABLED switches on exactly one privilege,
        ' whose LUID is filled in next.
        tkp.Count = 1
        tkp.Attr = SE_PRIVILEGE_ENABLED
        tkp.a = 0
        ' A Nothing host name looks up the privilege on the local system, and the LUID is written
        ' straight into tkp.a.
        LookupPrivilegeValue(Nothing, SE_SHUTDOWN_NAME, tkp.a)

        ' Get the shutdown privilege for this process.  
        AdjustTokenPrivileges(htok, False, tkp, 0, IntPtr.Zero, IntPtr.Zero)

        ' Shut down the system  
        ExitWindowsEx(flg, 0)
        ' Only the token handle is closed. The value from GetCurrentProcess is a pseudo-handle
        ' that needs no closing.
        CloseHandle(htok)
    End Sub

    ''' <summary>
    ''' Matches a TOKEN_PRIVILEGES block holding a single entry: a 4-byte count, an 8-byte LUID and
    ''' 4-byte attributes. Pack:=1 keeps the LUID directly after the count, with no padding between
    ''' them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Friend Structure Luid
        Public Count As Integer
        Public a As Long
        Public Attr As Integer
    End Structure

    <DllImport("kernel32.dll", ExactSpelling:=True)> _
    Public Function GetCurrentProcess() As IntPtr
    End Function

    <DllImport("advapi32.dll", SetLastError:=True)> _
    Public Function OpenProcessToken(ByVal h As IntPtr, ByVal acc As Integer, ByRef phtok As IntPtr) As Boolean
    End Function

    <DllImport("advapi32.dll", SetLastError:=True)> _
    Friend Function LookupPrivilegeValue(ByVal host As String, ByVal name As String, ByRef pluid As Long) As Boolean
    End Function

    ''' <summary>
    ''' Passing 0 and IntPtr.Zero for the last three arguments means the previous privilege state is
    ''' not returned.
    ''' </summary>
    <DllImport("advapi32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Friend Function AdjustTokenPrivileges(ByVal htok As IntPtr, ByVal disall As Boolean, ByRef newst As Luid, _
        ByVal len As Integer, ByVal prev As IntPtr, ByVal relen As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Friend Function ExitWindowsEx(ByVal flg As Integer, ByVal rea As Integer) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)> _
    Friend Function CloseHandle(ByVal h As IntPtr) As Boolean
    End Function

End Module
