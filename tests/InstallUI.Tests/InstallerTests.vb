''' <summary>
''' The real start, Install.exe under Mono, in a fresh working folder. Program Files is empty
''' under Mono, so the default folder is Shotty under the working folder.
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random folder, because xUnit builds a new instance for every test and
    ''' Dispose deletes the folder afterwards.
    ''' </summary>
    Private ReadOnly Work As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Private ReadOnly Folder As String = IO.Path.Combine(Work, "Shotty")
    ''' <summary>
    ''' The desktop shortcut and the settings folder are shared by every run, so Dispose removes
    ''' both even after a failed assertion.
    ''' </summary>
    Private ReadOnly Shortcut As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "Shotty.url")
    Private ReadOnly Settings As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Shotty")
    ''' <summary>
    ''' These repeat App's private keys, so the tests can check what the installer wrote and
    ''' removed.
    ''' </summary>
    Private Const UninstallKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\Shotty"
    Private Const RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    Public Sub New()
        IO.Directory.CreateDirectory(Work)
    End Sub

    ''' <summary>
    ''' The first Next leaves the language page and the second starts installing. Start with Windows
    ''' begins off and Start the program now begins on, so each click flips that choice, and Finish
    ''' then leaves no program window open.
    ''' </summary>
    Private Sub Install(ByVal autorun As Boolean)
        Using wizard As New InstallerProcess(Work, InstallerProcess.BuiltInstaller)
            InstallerProcess.Click("Next >")
            If autorun Then InstallerProcess.Click("Start with Windows")
            InstallerProcess.Click("Next >")
            InstallerProcess.Click("Start the program now")
            InstallerProcess.Click("Finish")
            Assert.Equal(0, wizard.WaitForExit())
        End Using
    End Sub

    ''' <summary>
    ''' The expected names come from the same embedded payload the installer unpacks. They match
    ''' FolderFiles only while every key is a bare file name, since FolderFiles lists just the top
    ''' level of Folder.
    ''' </summary>
    Private Shared Function PayloadFiles() As IEnumerable(Of String)
        Return Core.MpFile.UnpackPacketFile(New IO.MemoryStream(Core.Resources.GetFile("Install.Shotty.mp"))).Keys.OrderBy(Function(name) name)
    End Function

    Private Function FolderFiles() As IEnumerable(Of String)
        Return IO.Directory.GetFiles(Folder).Select(Function(file) IO.Path.GetFileName(file)).OrderBy(Function(name) name)
    End Function

    <Fact>
    Public Sub InstallsThePayloadTheEntryTheShortcutAndAutorun()
        Install(autorun:=True)
        Assert.Equal(PayloadFiles().Concat({"Install.exe"}).OrderBy(Function(name) name), FolderFiles())
        Assert.Equal(IO.File.ReadAllBytes(InstallerProcess.BuiltInstaller), IO.File.ReadAllBytes(IO.Path.Combine(Folder, "Install.exe")))
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(UninstallKey)
            ' With an empty Program Files, the install folder is the relative path Shotty, so the
            ' uninstall entry holds Shotty/Install.exe rather than a full path.
            Assert.Equal("""" & IO.Path.Combine("Shotty", "Install.exe") & """ /u", key.GetValue("UninstallString"))
        End Using
        ' CreateShortcut passes the exe through GetFullPath, which resolves the relative path
        ' against Work, so the URL matches Folder's absolute file URI.
        Assert.Contains("URL=" & New Uri(IO.Path.Combine(Folder, "Shotty.exe")).AbsoluteUri, IO.File.ReadAllText(Shortcut))
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(RunKey)
            Assert.Equal("""" & IO.Path.Combine("Shotty", "Shotty.exe") & """", key.GetValue("Shotty"))
        End Using
    End Sub

    <Fact>
    Public Sub PortableUnpacksOnlyThePayloadAndFinishStartsTheProgram()
        Using wizard As New InstallerProcess(Work, InstallerProcess.BuiltInstaller)
            InstallerProcess.Click("Next >")
            ' xdotool treats names as regular expressions, so the parentheses are escaped.
            InstallerProcess.Click("Portable \(unpack only\)")
            InstallerProcess.Click("Next >")
            InstallerProcess.Click("Finish")
            Assert.Equal(0, wizard.WaitForExit())
        End Using
        ' Finish starts the unpacked program. Waiting for its window shows that it started, and
        ' windowkill then closes it.
        Process.Start("xdotool", "windowkill " & InstallerProcess.WaitFor("Installed program")).WaitForExit()
        Assert.Equal(PayloadFiles(), FolderFiles())
        Assert.Null(Registry.LocalMachine.OpenSubKey(UninstallKey))
        Assert.False(IO.File.Exists(Shortcut))
    End Sub

    <Fact>
    Public Sub AFolderThatCannotBeCreatedAsksAbortRetryIgnore()
        ' A file where the folder should go.
        IO.File.WriteAllText(Folder, "")
        Using wizard As New InstallerProcess(Work, InstallerProcess.BuiltInstaller)
            InstallerProcess.Click("Next >")
            InstallerProcess.Click("Next >")
            InstallerProcess.Answer("Ignore")
            ' Ignore goes on to copying, which fails for want of the folder.
            InstallerProcess.WaitFor("Copying .*")
            ' Abort ends the installer through FailFast, which gives a nonzero exit code.
            InstallerProcess.Click("Abort")
            Assert.NotEqual(0, wizard.WaitForExit())
        End Using
        Using wizard As New InstallerProcess(Work, InstallerProcess.BuiltInstaller)
            InstallerProcess.Click("Next >")
            InstallerProcess.Click("Next >")
            ' The error box must be up before the blocking file is deleted, so that the folder
            ' step succeeds on Retry.
            InstallerProcess.WaitFor("Retry")
            IO.File.Delete(Folder)
            InstallerProcess.Answer("Retry")
            InstallerProcess.WaitFor("Finish")
        End Using
        Assert.Contains("Install.exe", FolderFiles())
    End Sub

    <Fact>
    Public Sub UninstallRemovesEverythingAndClosesTheRunningProgram()
        Install(autorun:=True)
        IO.Directory.CreateDirectory(Settings)
        ' A native program named like the installed exe, which the uninstaller closes first.
        Dim native As String = IO.Path.Combine(Work, "native", "Shotty")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(native))
        ' Copying sleep gives a real process named Shotty. Its 60-second run outlasts the wizard,
        ' so HasExited below is true only if the uninstaller ended it.
        Process.Start("cp", "/bin/sleep " & native).WaitForExit()
        Using running As Process = Process.Start(native, "60"), uninstaller As New InstallerProcess(Work, IO.Path.Combine(Folder, "Install.exe"), "/u")
            InstallerProcess.WaitFor("Uninstall")
            InstallerProcess.WaitFor("Remove the program")
            InstallerProcess.Click("Next >")
            InstallerProcess.WaitFor("Remove the settings")
            InstallerProcess.Click("Next >")
            InstallerProcess.Click("Finish")
            Assert.Equal(0, uninstaller.WaitForExit())
            Assert.True(running.HasExited)
        End Using
        ' Under Mono the platform is not Win32NT, so the cleanup deletes the folder directly, and
        ' it is gone once the uninstaller has exited.
        Assert.False(IO.Directory.Exists(Folder))
        Assert.False(IO.File.Exists(Shortcut))
        Assert.False(IO.Directory.Exists(Settings))
        Assert.Null(Registry.LocalMachine.OpenSubKey(UninstallKey))
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(RunKey)
            Assert.Null(key.GetValue("Shotty"))
        End Using
    End Sub

    <Fact>
    Public Sub UninstallKeepsTheSettingsWhenNotChosen()
        Install(autorun:=False)
        IO.Directory.CreateDirectory(Settings)
        Using uninstaller As New InstallerProcess(Work, IO.Path.Combine(Folder, "Install.exe"), "/u")
            InstallerProcess.Click("Next >")
            ' The settings choice starts checked, so this click turns removal off.
            InstallerProcess.Click("Remove the settings")
            InstallerProcess.Click("Next >")
            InstallerProcess.Click("Finish")
            Assert.Equal(0, uninstaller.WaitForExit())
        End Using
        Assert.True(IO.Directory.Exists(Settings))
        Assert.False(IO.Directory.Exists(Folder))
        Assert.Null(Registry.LocalMachine.OpenSubKey(UninstallKey))
    End Sub

    ''' <summary>
    ''' RunInStartup does not use its exe argument when clearing, so an empty string is enough to
    ''' delete the Run value.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        App.RemoveUninstallData()
        App.RunInStartup("") = False
        IO.File.Delete(Shortcut)
        If IO.Directory.Exists(Settings) Then IO.Directory.Delete(Settings, True)
        IO.Directory.Delete(Work, True)
    End Sub
End Class
