''' <summary>
''' Install.exe under Mono in a process of its own, worked through xdotool: Mono names each
''' control's X window by the control's text.
''' </summary>
Friend NotInheritable Class InstallerProcess
    Implements IDisposable

    Friend Shared ReadOnly BuiltInstaller As String = GetType(BaseForm).Assembly.Location
    Private ReadOnly Running As Process

    Friend Sub New(ByVal workingFolder As String, ByVal exe As String, Optional ByVal arguments As String = "")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & arguments) With {.WorkingDirectory = workingFolder, .UseShellExecute = False}
        ' The clicks find the controls by their English texts.
        info.EnvironmentVariables("LANG") = "C"
        ' Abort's FailFast would otherwise have Mono attach gdb for a backtrace, which can hang.
        info.EnvironmentVariables("MONO_DEBUG") = "no-gdb-backtrace"
        Running = Process.Start(info)
    End Sub

    Private Shared Function Windows(ByVal name As String) As String()
        Using search As Process = Process.Start(New ProcessStartInfo("xdotool", "search --onlyvisible --name ""^" & name & "$""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return search.StandardOutput.ReadToEnd().Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    Private Shared Sub WaitUntil(ByVal condition As Func(Of Boolean), ByVal what As String)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If clock.Elapsed.TotalSeconds > 30 Then Throw New TimeoutException(what)
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>
    ''' Waits for a window of that name, of any process, and returns the newest.
    ''' </summary>
    Friend Shared Function WaitFor(ByVal name As String) As String
        WaitUntil(Function() Windows(name).Length > 0, name)
        Return Windows(name).OrderBy(Function(id) CLng(id)).Last()
    End Function

    Friend Shared Function Click(ByVal name As String) As String
        Dim window As String = WaitFor(name)
        Process.Start("xdotool", "mousemove --window " & window & " 5 5 click 1").WaitForExit()
        Return window
    End Function

    ''' <summary>
    ''' Clicks a button of the error box and waits until that box is gone.
    ''' </summary>
    Friend Shared Sub Answer(ByVal button As String)
        Dim window As String = Click(button)
        WaitUntil(Function() Not Windows(button).Contains(window), button)
    End Sub

    Friend Function WaitForExit() As Integer
        Assert.True(Running.WaitForExit(30000), "the installer did not quit")
        Return Running.ExitCode
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Running.HasExited Then Running.Kill()
        Running.Dispose()
    End Sub
End Class
