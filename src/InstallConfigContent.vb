''' <summary>
''' Lets the user pick install or portable mode, a target directory, and shortcut and autorun
''' options, writing each change straight into App's InstallConfig fields. On resize it stacks the
''' controls in a 300-pixel column centered horizontally: a width of 500 gives a left edge of 100.
''' The column holds the mode choice, then a directory row (a 250-wide textbox plus a 50-wide
''' button), then two checkboxes. Both mode handlers set Install and Portable to opposite values and
''' enable the shortcut and autorun options only in install mode. The directory button opens a
''' folder browser at the current App directory and updates App and the textbox only when the user
''' clicks OK.
''' </summary>
Friend NotInheritable Class InstallConfigContent
	Inherits Control
	Friend Sub New()
		InitializeComponent()
	End Sub
	Private Sub Me_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
		Dim halfWidth As Integer = Width \ 2
		Dim centerleft As Integer = halfWidth - 150
		Dim topY As Integer = -5
		ModeLabel.Bounds = New Rectangle(centerleft - 5, topY, 300, 30)
		ModeInstall.Bounds = New Rectangle(centerleft, topY + 34, 300, 25)
		ModePortable.Bounds = New Rectangle(centerleft, topY + 59, 300, 25)
		topY += 84
		DirectoryLabel.Bounds = New Rectangle(centerleft - 5, topY, 300, 32)
		DirectoryTextbox.Bounds = New Rectangle(centerleft, topY + 34, 250, 25)
		DirectoryButton.Bounds = New Rectangle(centerleft + 250, topY + 34, 50, 22)
		topY += 69
		ShortcutCheckbox.Bounds = New Rectangle(centerleft, topY, 300, 25)
		topY += 25
		AutorunCheckbox.Bounds = New Rectangle(centerleft, topY, 300, 25)
	End Sub
	Private Sub DirectoryButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DirectoryButton.Click
		Using Dialog As New FolderBrowserDialog
			Dialog.ShowNewFolderButton = True
			Dialog.SelectedPath = App.InstallConfig_Directory
			If Dialog.ShowDialog = DialogResult.OK Then
				App.InstallConfig_Directory = Dialog.SelectedPath
				DirectoryTextbox.Text = Dialog.SelectedPath
			End If
		End Using
	End Sub
	Private Sub ShortcutCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShortcutCheckbox.CheckedChanged
		App.InstallConfig_Shortcut = ShortcutCheckbox.Checked
	End Sub
	Private Sub AutorunCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AutorunCheckbox.CheckedChanged
		App.InstallConfig_Autorun = AutorunCheckbox.Checked
	End Sub
	Private Sub ModeInstall_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ModeInstall.CheckedChanged
		App.InstallConfig_Install = ModeInstall.Checked
		App.InstallConfig_Portable = Not ModeInstall.Checked
		ShortcutCheckbox.Enabled = App.InstallConfig_Install
		AutorunCheckbox.Enabled = App.InstallConfig_Install
	End Sub
	Private Sub ModePortable_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ModePortable.CheckedChanged
		App.InstallConfig_Install = Not ModePortable.Checked
		App.InstallConfig_Portable = ModePortable.Checked
		ShortcutCheckbox.Enabled = App.InstallConfig_Install
		AutorunCheckbox.Enabled = App.InstallConfig_Install
	End Sub
End Class
