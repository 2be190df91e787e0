' A control that runs an uninstall sequence on a background worker and shows each step's text and
' percentage in a label and progress bar centred inside it. StartProcess begins the run. DoWork
' performs the steps in a fixed order: close the running program, turn off its startup entry, undo
' native image generation, optionally delete the config folder, delete the files in the
' application base directory, then remove uninstall data. Most steps repeat until they succeed or
' App.DisplayError returns Ignore, and Abort ends the process through FailFast. Progress updates
' reach the controls on the UI thread, and completion resets the bar and moves BaseForm to its
' next step.
Partial Friend NotInheritable Class UninstallProgressContent
    Inherits System.Windows.Forms.Control

    Private WithEvents Worker As New System.ComponentModel.BackgroundWorker

    Friend Sub New()
        ' ReportProgress throws unless WorkerReportsProgress is true, so this must be set before
        ' any run starts.
        Me.Worker.WorkerReportsProgress = True
        Me.InitializeComponent()
    End Sub

    Friend Sub StartProcess()
        ' RunWorkerAsync throws if the worker is already busy, so this should be called only once
        ' per run.
        Me.Worker.RunWorkerAsync()
    End Sub

    Private Sub Me_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' For a 600x400 control, X=300 and Y=200, which puts the label at (145,168) and the bar at
        ' (150,202), both 300 wide and stacked around the centre.
        Dim X As Integer = Me.Width \ 2, Y As Integer = Me.Height \ 2
        Me.ProgressLabel.Bounds = New Drawing.Rectangle(X - 155, Y - 32, 300, 30)
        Me.ProgressBar.Bounds = New Drawing.Rectangle(X - 150, Y + 2, 300, 30)
    End Sub

    Private Sub Worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        Do
            Try
                Me.Worker.ReportProgress(0, Core.Localization.GetString("Uninstall.ExitShotty"))
                ' Each matching process is asked to close its main window, given five seconds to
                ' exit, and then killed if it is still running.
                Dim Found As Process() = Process.GetProcessesByName("Shotty")
                Try
                    For Each P As Process In Found
                        P.CloseMainWindow()
                        P.WaitForExit(5000)
                        If Not P.HasExited Then P.Kill()
                    Next
                Finally
                    ' Disposing in Finally releases every process handle even when closing throws
                    ' and the step is retried.
                    For Each P As Process In Found : P.Dispose() : Next
                End Try
                Exit Do
            Catch ex As System.Exception
                ' Any result other than Abort or Ignore falls through, and Loop runs the step
                ' again.
                Select Case App.DisplayError(ex)
                    Case DialogResult.Abort : Environment.FailFast(ex.Message)
                    Case DialogResult.Ignore : Exit Do
                End Select
            End Try
        Loop
        ' This executable path is shared by the startup step and the native image step that
        ' follow.
        Dim ShottyPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Shotty.exe")
        Do
            Try
                Me.Worker.ReportProgress(20, Core.Localization.GetString("Uninstall.DisableAutorun"))
                App.RunInStartup(ShottyPath) = False
                Exit Do
            Catch ex As System.Exception
                Select Case App.DisplayError(ex)
                    Case DialogResult.Abort : Environment.FailFast(ex.Message)
                    Case DialogResult.Ignore : Exit Do
                End Select
            End Try
        Loop
        ' Failures here are swallowed with no retry prompt, so the sequence always moves on.
        Try
            Me.Worker.ReportProgress(40, Core.Localization.GetString("Uninstall.NGen"))
            App.NGen(ShottyPath, False)
        Catch
        End Try
        Do
            Try
                Me.Worker.ReportProgress(60, Core.Localization.GetString("Uninstall.RemoveConfig"))
                Dim ConfigFolder As String = IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "Shotty")
                ' The folder is deleted recursively, and only when the App flag is set and the
                ' folder exists.
                If App.UninstallConfig_RemoveConfig AndAlso IO.Directory.Exists(ConfigFolder) = True Then IO.Directory.Delete(ConfigFolder, True)
                Exit Do
            Catch ex As System.Exception
                Select Case App.DisplayError(ex)
                    Case DialogResult.Abort : Environment.FailFast(ex.Message)
                    Case DialogResult.Ignore : Exit Do
                End Select
            End Try
        Loop
        Do
            Try
                For Each File As String In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
                    ' Each file's error is ignored, so one locked file does not stop the rest; the
                    ' outer handler only sees failures from GetFiles itself.
                    Try
                        ' The localized text is formatted with the bare file name as its argument.
                        Me.Worker.ReportProgress(75, String.Format(System.Globalization.CultureInfo.InvariantCulture, Core.Localization.GetString("Uninstall.RemoveFile"), IO.Path.GetFileName(File)))
                        IO.File.Delete(File)
                    Catch
                    End Try
                Next
                Exit Do
            Catch ex As System.Exception
                Select Case App.DisplayError(ex)
                    Case DialogResult.Abort : Environment.FailFast(ex.Message)
                    Case DialogResult.Ignore : Exit Do
                End Select
            End Try
        Loop
        Do
            Try
                Me.Worker.ReportProgress(90, Core.Localization.GetString("Uninstall.RemoveUninstall"))
                App.RemoveUninstallData()
                Exit Do
            Catch ex As System.Exception
                Select Case App.DisplayError(ex)
                    Case DialogResult.Abort : Environment.FailFast(ex.Message)
                    Case DialogResult.Ignore : Exit Do
                End Select
            End Try
        Loop
    End Sub

    Private Sub Worker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles Worker.ProgressChanged
        Me.ProgressLabel.Text = CType(e.UserState, String)
        ' A value of -1 switches the bar to marquee; none of the steps in DoWork reports -1.
        If e.ProgressPercentage = -1 Then
            Me.ProgressBar.State = ProgressBarEx.vState.Marquee
        Else
            Me.ProgressBar.State = ProgressBarEx.vState.Normal
            Me.ProgressBar.Value = e.ProgressPercentage
        End If
        ' Pumping pending messages lets the label and bar repaint at once.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub Worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        ' Resetting here also clears any marquee state left from the last report.
        Me.ProgressBar.State = ProgressBarEx.vState.Normal
        Me.ProgressBar.Value = 0
        ' This runs after DoWork returns, including when steps were skipped through Ignore.
        BaseForm.GotoNextStep()
    End Sub

End Class
