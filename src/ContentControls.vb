' Builds the installer's screens: a language picker, an install progress page, an uninstall option
' page and an uninstall-finished page. Each is a Control that places its children around its own
' center on every resize. The language picker sets Localization.Language and has BaseForm reload
' its text. The progress page does its work on a BackgroundWorker once StartProcess is called. It
' unpacks an embedded packet into a dictionary of relative path to bytes, then acts on the
' InstallConfig flags, reports text and percentage to the UI thread, and finally calls
' BaseForm.GotoNextStep.
Imports Install.Core

#Region "Content Controls"
''' <summary>
''' Picks the UI language. Building it selects item 0, and the change handler then sets the 'native'
''' language choice before the page is shown.
''' </summary>
Friend NotInheritable Class LangSelectContent
    Inherits Control

    Private LanguageLabel As New Label
    ''' <summary>
    ''' WithEvents is required so the Handles clause on the selection handler can bind to this combo
    ''' box.
    ''' </summary>
    Private WithEvents LanguageCombobox As New ComboBox

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LangSelectContent" /> class.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        LanguageLabel.Text = Localization.GetString("LanguageLabel")
        LanguageLabel.TextAlign = ContentAlignment.BottomLeft
        LanguageLabel.Font = New Font(Font, FontStyle.Bold)

        LanguageCombobox.DropDownStyle = ComboBoxStyle.DropDownList
        LanguageCombobox.Items.AddRange(Localization.GetString("Languages").Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries))

        LanguageCombobox.SelectedIndex = 0 'implicit selection change event

        Controls.AddRange(New Control() {LanguageLabel, LanguageCombobox})
    End Sub

    ''' <summary>
    ''' Centers two 300-pixel-wide rows. With a 600x400 control the label gets x=145, y=168 and ends
    ''' at y=198, and the combo box gets x=150, y=202, leaving a 4-pixel gap at the middle.
    ''' </summary>
    Private Sub Me_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim halfWidth As Integer = Me.Width \ 2
        Dim halfHeight As Integer = Me.Height \ 2

        LanguageLabel.Bounds = New Rectangle(halfWidth - 155, halfHeight - 32, 300, 30)
        LanguageCombobox.Bounds = New Rectangle(halfWidth - 150, halfHeight + 2, 300, 30)
    End Sub

    ''' <summary>
    ''' Maps the chosen index to a language code, relocalizes this page and the rest of the form,
    ''' then reselects the same index in the rebuilt list.
    ''' </summary>
    Private Sub LanguageCombobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LanguageCombobox.SelectedIndexChanged
        ' Static keeps the value between calls and acts as a reentrancy guard. While a change is
        ' in progress it holds the chosen index, so the nested SelectedIndexChanged events raised
        ' by clearing and reselecting the list return at once.
        Static IntoChange As Integer = -1
        If IntoChange <> -1 Then Return
        IntoChange = LanguageCombobox.SelectedIndex
        ' Indexes past 2 leave Localization.Language unchanged but still rebuild the list.
        Select Case LanguageCombobox.SelectedIndex
            Case 0 'native
                Localization.Language = ""
            Case 1
                Localization.Language = "en"
            Case 2
                Localization.Language = "de"
        End Select

        LanguageLabel.Text = Localization.GetString("LanguageLabel")
        ' The list is rebuilt from the new language's "Languages" string, so the entries must stay
        ' in the same order in every language for the index mapping above to hold.
        LanguageCombobox.Items.Clear()
        LanguageCombobox.Items.AddRange(Localization.GetString("Languages").Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries))

        BaseForm.ResetLanguage()

        ' Picking "de" (index 2) stores 2, rebuilds the list in German, and reselects entry 2
        ' here; the nested event this raises is ignored because the guard is still 2.
        LanguageCombobox.SelectedIndex = IntoChange
        IntoChange = -1
    End Sub
End Class

''' <summary>
''' Runs the install or portable extraction in the background and shows progress text and a
''' percentage bar that is also mirrored on the taskbar.
''' </summary>
Friend NotInheritable Class InstallProgressContent
    Inherits Control

    Private WithEvents Worker As New System.ComponentModel.BackgroundWorker
    Private ProgressLabel As New Label
    Private ProgressBar As New ProgressBarEx

    ''' <summary>
    ''' Initializes a new instance of the <see cref="InstallProgressContent" /> class.
    ''' </summary>
    Friend Sub New()
        ' Must be set before the first ReportProgress call, which otherwise throws
        ' InvalidOperationException.
        Worker.WorkerReportsProgress = True
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        ProgressLabel.Text = Localization.GetString("Initializing")
        ProgressLabel.TextAlign = ContentAlignment.BottomLeft
        ProgressLabel.Font = New Font(Font, FontStyle.Bold)

        Controls.AddRange(New Control() {ProgressLabel, ProgressBar})
    End Sub

    ''' <summary>
    ''' RunWorkerAsync throws if the worker is still busy, so this is meant to be called once per
    ''' run.
    ''' </summary>
    Friend Sub StartProcess()
        Worker.RunWorkerAsync()
    End Sub

    Private Sub Me_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim halfWidth As Integer = Me.Width \ 2
        Dim halfHeight As Integer = Me.Height \ 2

        ProgressLabel.Bounds = New Rectangle(halfWidth - 155, halfHeight - 32, 300, 30)
        ProgressBar.Bounds = New Rectangle(halfWidth - 150, halfHeight + 2, 300, 30)
    End Sub

    ''' <summary>
    ''' Every step uses the same loop: success leaves through Exit Do, and on an exception
    ''' DisplayError decides. Ignore skips the step, Abort ends the process immediately via
    ''' FailFast, and any other result repeats the step from its start.
    ''' </summary>
    Private Sub Worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        Dim files As Dictionary(Of String, Byte()) = Nothing
        Do
            Try
                ' The resource bytes are copied into a stream and rewound to position 0, because
                ' writing leaves the position at the end and UnpackPacketFile reads from the
                ' current position.
                Using mS As New System.IO.MemoryStream
                    Dim mpBytes As Byte() = Resources.GetFile("Install.Shotty.mp")
                    mS.Write(mpBytes, 0, mpBytes.Length)
                    mS.Position = 0
                    files = MpFile.UnpackPacketFile(mS)
                    Exit Do
                End Using
            Catch ex As Exception
                Select Case DisplayError(ex)
                    Case DialogResult.Ignore
                        Exit Do
                    Case DialogResult.Abort
                        Environment.FailFast(ex.Message)
                End Select
            End Try
        Loop

        Dim i As Integer
        ' Install and portable blocks are independent Ifs, so both run in order when both flags
        ' are set.
        If InstallConfig_Install Then
            'Installation
            Do 'Create directory
                Try
                    If Not System.IO.Directory.Exists(InstallConfig_Directory) Then
                        Worker.ReportProgress(0, Localization.GetString("Install.CreateDir"))
                        System.IO.Directory.CreateDirectory(InstallConfig_Directory)
                    End If
                    Exit Do
                Catch ex As Exception
                    Select Case DisplayError(ex)
                        Case DialogResult.Ignore
                            Exit Do
                        Case DialogResult.Abort
                            Environment.FailFast(ex.Message)
                    End Select
                End Try
            Loop
            Do 'Unpack files
                Try
                    ' File progress fills 0–75 percent: with 10 files, the fifth file (i = 4)
                    ' reports CInt(75 / 10 * 4) = 30.
                    For Each file In files
                        'Report Progress
                        Worker.ReportProgress(CInt(75 / files.Count * i), String.Format(Globalization.CultureInfo.InvariantCulture, Localization.GetString("Install.CopyFile"), file.Key))

                        ' Leading backslashes are trimmed because Path.Combine returns the second
                        ' path alone when it is rooted, which would place the file outside the
                        ' target directory.
                        Dim fileName = System.IO.Path.Combine(InstallConfig_Directory, file.Key.TrimStart("\"c))
                        Dim fileDirectory = System.IO.Path.GetDirectoryName(fileName)
                        If Not System.IO.Directory.Exists(fileDirectory) Then System.IO.Directory.CreateDirectory(fileDirectory)
                        System.IO.File.WriteAllBytes(fileName, file.Value)

                        i += 1
                    Next
                    ' Copies the running executable into the target as Install.exe, overwriting
                    ' any existing copy.
                    Worker.ReportProgress(80, String.Format(Globalization.CultureInfo.InvariantCulture, Localization.GetString("Install.CopyFile"), "Install.exe"))
                    System.IO.File.Copy(System.Windows.Forms.Application.ExecutablePath, System.IO.Path.Combine(InstallConfig_Directory, "Install.exe"), True)
                    Exit Do
                Catch ex As Exception
                    Select Case DisplayError(ex)
                        Case DialogResult.Ignore
                            Exit Do
                        Case DialogResult.Abort
                            Environment.FailFast(ex.Message)
                    End Select
                End Try
            Loop

            ' The installed executable path is shared by the uninstall entry, shortcut, autorun
            ' and NGen steps below.
            Dim exe = System.IO.Path.Combine(InstallConfig_Directory, "Shotty.exe")
            Do 'Write Uninstall Info
                Try
                    Worker.ReportProgress(85, Localization.GetString("Install.WriteUninstall"))
                    WriteUninstallInfo(exe)
                    Exit Do
                Catch ex As Exception
                    Select Case DisplayError(ex)
                        Case DialogResult.Ignore
                            Exit Do
                        Case DialogResult.Abort
                            Environment.FailFast(ex.Message)
                    End Select
                End Try
            Loop

            Do 'Create Desktop-Shortcut
                Try
                    If InstallConfig_Shortcut Then
                        Worker.ReportProgress(90, Localization.GetString("Install.CreateShortcut"))
                        CreateShortcut(exe)
                    End If
                    Exit Do
                Catch ex As Exception
                    Select Case DisplayError(ex)
                        Case DialogResult.Ignore
                            Exit Do
                        Case DialogResult.Abort
                            Environment.FailFast(ex.Message)
                    End Select
                End Try
            Loop

            Do 'Create Autorun
                Try
                    If InstallConfig_Autorun Then
                        Worker.ReportProgress(95, Localization.GetString("Install.SetAutorun"))
                        RunInStartup(exe) = True
                    End If
                    Exit Do
                Catch ex As Exception
                    Select Case DisplayError(ex)
                        Case DialogResult.Ignore
                            Exit Do
                        Case DialogResult.Abort
                            Environment.FailFast(ex.Message)
                    End Select
                End Try
            Loop

            ' A percentage of -1 switches the bar to marquee in ProgressChanged, since NGen
            ' reports no progress of its own.
            Worker.ReportProgress(-1, Localization.GetString("Install.NGen"))
            Try
                ' Any failure here is swallowed without a prompt or retry, and the worker then
                ' completes normally.
                NGen(exe, True)
            Catch 'Whatever happens, ignore it.
            End Try
        End If

        If InstallConfig_Portable Then
            'Portable Version
            Do 'Create directory
                Try
                    If Not System.IO.Directory.Exists(InstallConfig_Directory) Then
                        Worker.ReportProgress(0, Localization.GetString("Install.CreateDir"))
                        System.IO.Directory.CreateDirectory(InstallConfig_Directory)
                    End If
                    Exit Do
                Catch ex As Exception
                    Select Case DisplayError(ex)
                        Case DialogResult.Ignore
                            Exit Do
                        Case DialogResult.Abort
                            Environment.FailFast(ex.Message)
                    End Select
                End Try
            Loop

            Dim i2 As Integer
            Do 'Unpack files
                Try
                    ' Without the extra setup steps, portable extraction scales over the full
                    ' range: 4 files give 0, 25, 50, 75.
                    For Each file In files
                        'Report Progress
                        Worker.ReportProgress(CInt(100 / files.Count * i2), String.Format(Globalization.CultureInfo.InvariantCulture, Localization.GetString("Install.CopyFile"), file.Key))

                        Dim fileName = System.IO.Path.Combine(InstallConfig_Directory, file.Key.TrimStart("\"c))
                        Dim fileDirectory = System.IO.Path.GetDirectoryName(fileName)
                        If Not System.IO.Directory.Exists(fileDirectory) Then System.IO.Directory.CreateDirectory(fileDirectory)
                        System.IO.File.WriteAllBytes(fileName, file.Value)

                        i2 += 1
                    Next
                    Exit Do
                Catch ex As Exception
                    Select Case DisplayError(ex)
                        Case DialogResult.Ignore
                            Exit Do
                        Case DialogResult.Abort
                            Environment.FailFast(ex.Message)
                    End Select
                End Try
            Loop
        End If
    End Sub

    ''' <summary>
    ''' BackgroundWorker raises this on the UI thread, so the controls can be updated directly;
    ''' UserState is always the status string passed to ReportProgress.
    ''' </summary>
    Private Sub Worker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles Worker.ProgressChanged
        ProgressLabel.Text = DirectCast(e.UserState, String)
        If e.ProgressPercentage = -1 Then
            ProgressBar.State = ProgressBarEx.vState.Marquee
        Else
            ProgressBar.State = ProgressBarEx.vState.Normal
            ProgressBar.Value = e.ProgressPercentage
        End If
        ' Pumps pending messages so the label and bar repaint between reports.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Resets the bar to an empty normal state, which also clears the taskbar indicator, before
    ''' advancing the form to the next step.
    ''' </summary>
    Private Sub Worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        ProgressBar.State = ProgressBarEx.vState.Normal
        ProgressBar.Value = 0
        BaseForm.GotoNextStep()
    End Sub
End Class

''' <summary>
''' Screen for choosing whether to remove settings on uninstall. The checkbox mirrors
''' UninstallConfig_RemoveConfig in both directions.
''' </summary>
Friend NotInheritable Class UninstallConfigContent
    Inherits Control

    Private WithEvents RemoveConfigCheckbox As New CheckBox

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        RemoveConfigCheckbox.Text = Localization.GetString("Uninstall.RemoveSettings")
        RemoveConfigCheckbox.Checked = UninstallConfig_RemoveConfig
        Controls.Add(RemoveConfigCheckbox)
    End Sub

    ''' <summary>
    ''' Centers a 300x30 checkbox both horizontally and vertically.
    ''' </summary>
    Private Sub Me_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Dim halfWidth As Integer = Me.Width \ 2
        Dim halfHeight As Integer = Me.Height \ 2

        RemoveConfigCheckbox.Bounds = New Rectangle(halfWidth - 150, halfHeight - 15, 300, 30)
    End Sub

    Private Sub RemoveConfigCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveConfigCheckbox.CheckedChanged
        UninstallConfig_RemoveConfig = RemoveConfigCheckbox.Checked
    End Sub
End Class

''' <summary>
''' Final uninstall page with a bold heading and an info line, laid out like the language page.
''' </summary>
Friend NotInheritable Class UninstallFinishedContent
    Inherits Control

    Private FinishedLabel As New Label
    Private FinishedInfo As New Label

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        FinishedLabel.Text = Localization.GetString("Uninstall.FinishedLabel")
        FinishedLabel.TextAlign = ContentAlignment.BottomLeft
        FinishedLabel.Font = New Font(Font, FontStyle.Bold)

        FinishedInfo.Text = Localization.GetString("Uninstall.FinishedInfo")

        Controls.AddRange(New Control() {FinishedLabel, FinishedInfo})
    End Sub

    Private Sub Me_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Dim halfWidth As Integer = Me.Width \ 2
        Dim halfHeight As Integer = Me.Height \ 2

        FinishedLabel.Bounds = New Rectangle(halfWidth - 155, halfHeight - 32, 300, 30)
        FinishedInfo.Bounds = New Rectangle(halfWidth - 150, halfHeight + 2, 300, 30)
    End Sub
End Class
#End Region
