''' <summary>
''' Starts the wizard. Holds the choices that the pages read and write, and the system steps
''' that installing and uninstalling run.
''' </summary>
Friend Module App
    Private Const ProgramName As String = "Shotty"
    Private Const UninstallKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & ProgramName
    Private Const RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    Friend InstallConfig_Install As Boolean = True
    Friend InstallConfig_Portable As Boolean = False
    Friend InstallConfig_Directory As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), ProgramName)
    Friend InstallConfig_Shortcut As Boolean = True
    Friend InstallConfig_Autorun As Boolean = False
    Friend InstallConfig_StartShotty As Boolean = True
    Friend UninstallConfig_RemoveConfig As Boolean = True

    Friend Sub Main()
        Application.Run(New BaseForm)
    End Sub

    ''' <summary>
    ''' Shows the error and returns the user's answer: Abort, Retry or Ignore.
    ''' </summary>
    Friend Function DisplayError(ByVal ex As Exception) As DialogResult
        Return MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
    End Function

    Friend Sub WriteUninstallInfo(ByVal exe As String)
        Dim folder As String = IO.Path.GetDirectoryName(exe)
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(UninstallKey)
            key.SetValue("DisplayName", ProgramName)
            key.SetValue("DisplayIcon", exe)
            key.SetValue("InstallLocation", folder)
            key.SetValue("UninstallString", """" & IO.Path.Combine(folder, "Install.exe") & """ /u")
        End Using
    End Sub

    Friend Sub RemoveUninstallData()
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(UninstallKey, False)
    End Sub

    Private ReadOnly Property ShortcutPath As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), ProgramName & ".url")
        End Get
    End Property

    ''' <summary>
    ''' Puts an Internet Shortcut to the exe on the user's desktop.
    ''' </summary>
    Friend Sub CreateShortcut(ByVal exe As String)
        IO.File.WriteAllText(ShortcutPath, "[InternetShortcut]" & vbCrLf & "URL=" & New Uri(IO.Path.GetFullPath(exe)).AbsoluteUri & vbCrLf & "IconFile=" & exe & vbCrLf & "IconIndex=0" & vbCrLf)
    End Sub

    ''' <summary>
    ''' True starts the exe when the user logs on, False stops that.
    ''' </summary>
    Friend WriteOnly Property RunInStartup(ByVal exe As String) As Boolean
        Set(ByVal value As Boolean)
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RunKey)
                If value Then
                    key.SetValue(ProgramName, """" & exe & """")
                Else
                    key.DeleteValue(ProgramName, False)
                End If
            End Using
        End Set
    End Property

    ''' <summary>
    ''' Runs the framework's ngen.exe to install or uninstall the exe's native image, and waits.
    ''' </summary>
    Friend Sub NGen(ByVal exe As String, ByVal install As Boolean)
        Dim info As New ProcessStartInfo(IO.Path.Combine(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "ngen.exe"), If(install, "install", "uninstall") & " """ & exe & """")
        info.UseShellExecute = False
        info.CreateNoWindow = True
        info.WindowStyle = ProcessWindowStyle.Hidden
        Using ngenProcess As Process = Process.Start(info)
            ngenProcess.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Removes what the uninstall progress page leaves: the desktop shortcut, the running
    ''' Install.exe and the install folder.
    ''' </summary>
    Friend Sub ExecuteUninstallCleanup()
        IO.File.Delete(ShortcutPath)
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            ' Windows cannot delete the running exe, so a hidden cmd.exe removes the folder
            ' once this process has quit.
            Dim info As New ProcessStartInfo("cmd.exe", "/c timeout /t 3 /nobreak > nul & rd /s /q """ & folder & """")
            info.UseShellExecute = False
            info.CreateNoWindow = True
            info.WindowStyle = ProcessWindowStyle.Hidden
            Process.Start(info)
        Else
            IO.Directory.Delete(folder, True)
        End If
    End Sub
End Module
