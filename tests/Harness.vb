''' <summary>
''' Runs every test on the UI thread and answers the modal dialogs they raise from a timer, as a
''' user would; prints "N passed, N failed" last.
''' </summary>
Module Harness

    Private ReadOnly Pending As New List(Of Func(Of Form, Boolean))
    Private ReadOnly Unexpected As New List(Of String)
    Private ReadOnly Answered As New HashSet(Of Form)
    Private WithEvents Watch As New Timer With {.Interval = 100}

    ''' <summary>
    ''' The next modal dialog of type T gets act, which must close it. Answers are taken in order.
    ''' </summary>
    Sub Answer(Of T As Form)(ByVal act As Action(Of T))
        Pending.Add(Function(f As Form)
                        If Not TypeOf f Is T Then Return False
                        act(DirectCast(f, T))
                        Return True
                    End Function)
    End Sub

    ''' <summary>
    ''' A message box is answered by the text of one of its buttons.
    ''' </summary>
    Sub AnswerMessage(ByVal button As String, ByVal shown As List(Of String))
        Pending.Add(Function(f As Form)
                        If f.GetType.Name <> "MessageBoxForm" Then Return False
                        shown.Add(f.Text)
                        Press(f, button)
                        Return True
                    End Function)
    End Sub

    ''' <summary>
    ''' The next file dialog gets the path typed into its name box and is accepted.
    ''' </summary>
    Sub AnswerFile(ByVal path As String)
        Pending.Add(Function(f As Form)
                        If f.GetType.Name <> "DialogForm" Then Return False
                        FindAll(Of ComboBox)(f).First(Function(x) x.Visible And x.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                        FindAll(Of Button)(f).First(Function(x) x.Text.Replace("&", "") = "Open" Or x.Text.Replace("&", "") = "Save").PerformClick()
                        Return True
                    End Function)
    End Sub

    Function FindAll(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each ctl As Control In parent.Controls
            If TypeOf ctl Is T Then found.Add(DirectCast(ctl, T))
            found.AddRange(FindAll(Of T)(ctl))
        Next
        Return found
    End Function

    ''' <summary>
    ''' Raises a control's protected event method, as the mouse or keyboard would.
    ''' </summary>
    Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        target.GetType.GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, {e})
    End Sub

    Function Click() As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)
    End Function

    <Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="mciSendStringA")>
    Private Function mciSendString(ByVal command As String, ByVal answer As Text.StringBuilder, ByVal length As Integer, ByVal callback As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Asks the MCI stand-in the program talks to.
    ''' </summary>
    Function Mci(ByVal command As String) As String
        Dim answer As New Text.StringBuilder(255)
        mciSendString(command, answer, answer.Capacity, IntPtr.Zero)
        Return answer.ToString
    End Function

    ''' <summary>
    ''' Picks the file in IN's dialog and waits until the preview is loaded.
    ''' </summary>
    Sub LoadMovie(ByVal f As avi.NET.Form1, ByVal file As String)
        ' IN is on the first tab, which a loaded movie leaves for the options tab.
        f.TabControl1.SelectedIndex = 0
        AnswerFile(file)
        avi.NET.MovieLoaded = False
        f.bIN.PerformClick()
        Pump(Function() avi.NET.MovieLoaded, 60)
    End Sub

    Function Script() As String
        Return File.ReadAllText((avi.NET.MOVIE(avi.NET.c).INPUT_FOLDER_TEMP & avi.NET.MOVIE(avi.NET.c).INPUT_FILE_AVS).Replace("\", "/"))
    End Function

    Sub Press(ByVal parent As Control, ByVal text As String)
        For Each ctl As Control In parent.Controls
            If TypeOf ctl Is Button AndAlso ctl.Text = text Then DirectCast(ctl, Button).PerformClick() : Return
            Press(ctl, text)
        Next
    End Sub

    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            ' Progress dialogs have no button to press and close themselves.
            If Not f.Visible OrElse Not f.Modal OrElse FindAll(Of Button)(f).Count = 0 OrElse Answered.Contains(f) Then Continue For
            If Pending.Count > 0 AndAlso Pending(0)(f) Then
                Pending.RemoveAt(0)
                ' An answer may leave its dialog open for the program to close: it is not
                ' answered again until it has been hidden.
                If f.Visible AndAlso Answered.Add(f) Then AddHandler f.VisibleChanged, AddressOf Hidden
            ElseIf f.Visible Then
                ' Nothing waits for this dialog: note it and close it so the run goes on.
                Unexpected.Add(f.GetType.Name & ": " & f.Text)
                f.DialogResult = DialogResult.Cancel
            End If
            Return
        Next
    End Sub

    Private Sub Hidden(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Form = DirectCast(sender, Form)
        If f.Visible Then Return
        Answered.Remove(f)
        RemoveHandler f.VisibleChanged, AddressOf Hidden
    End Sub

    ''' <summary>
    ''' Lets the program run until done says so; fails after the timeout.
    ''' </summary>
    Sub Pump(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While Not done()
            If Date.Now > until Then Throw New Exception("timed out waiting")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Sub Check(ByVal condition As Boolean, ByVal message As String)
        If Not condition Then Throw New Exception(message)
    End Sub

    ''' <summary>
    ''' The program's main window, shown the way My.Application shows it.
    ''' </summary>
    Function OpenForm1() As avi.NET.Form1
        Dim f As avi.NET.Form1 = avi.NET.My.MyProject.Forms.Form1
        f.Show()
        Pump(Function() f.Visible)
        Return f
    End Function

    ''' <summary>
    ''' Closing the main window ends the program; the next test starts it afresh, so the globals
    ''' a new process would begin with are set back too.
    ''' </summary>
    Sub CloseForm1()
        avi.NET.My.MyProject.Forms.Form1.Close()
        Application.DoEvents()
        avi.NET.MovieLoaded = False
        avi.NET.c = 0
    End Sub

    <STAThread()>
    Sub Main()
        Dim tests As New List(Of KeyValuePair(Of String, Action))
        tests.AddRange(StartTests.All)
        tests.AddRange(MainRulesTests.All)
        tests.AddRange(LibraryTests.All)
        tests.AddRange(LoadTests.All)
        tests.AddRange(ConvertTests.All)
        tests.AddRange(WindowTests.All)
        Watch.Start()
        Dim passed, failed As Integer
        ' TESTS=word runs only the tests whose names hold it.
        Dim only As String = Environment.GetEnvironmentVariable("TESTS")
        If Not String.IsNullOrEmpty(only) Then avi.NET.My.MySettings.Default.WARNING_X64 = True
        For Each t In tests.Where(Function(x) String.IsNullOrEmpty(only) OrElse x.Key.Contains(only))
            Pending.Clear() : Unexpected.Clear()
            Try
                t.Value.Invoke()
                Check(Pending.Count = 0, "an expected dialog never appeared")
                Check(Unexpected.Count = 0, "unexpected dialog " & String.Join(", ", Unexpected))
                passed += 1
                Console.WriteLine("PASS " & t.Key)
            Catch ex As Exception
                failed += 1
                Console.WriteLine("FAIL " & t.Key & ": " & ex.ToString)
                CloseForm1()
            End Try
        Next
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Environment.Exit(If(failed = 0, 0, 1))
    End Sub

End Module
