Partial Class InstallConfigContent
	Private ModeLabel As New Label
	Private WithEvents ModeInstall As New RadioButton, ModePortable As New RadioButton
	Private DirectoryLabel As New Label, DirectoryTextbox As New TextBox
	Private WithEvents DirectoryButton As New Button
	Private WithEvents ShortcutCheckbox As New CheckBox, AutorunCheckbox As New CheckBox
	Private Sub InitializeComponent()
		ModeLabel.Text = Core.Localization.GetString("ModeLabel")
		ModeLabel.TextAlign = ContentAlignment.BottomLeft
		ModeLabel.Font = New Font(Me.Font, FontStyle.Bold)
		ModeInstall.Text = Core.Localization.GetString("ModeInstall")
		ModeInstall.Checked = App.InstallConfig_Install
		ModePortable.Text = Core.Localization.GetString("ModePortable")
		ModePortable.Checked = App.InstallConfig_Portable
		DirectoryLabel.Text = Core.Localization.GetString("DirectoryLabel")
		DirectoryLabel.TextAlign = ContentAlignment.BottomLeft
		DirectoryLabel.Font = New Font(Me.Font, FontStyle.Bold)
		DirectoryTextbox.Text = App.InstallConfig_Directory
		DirectoryTextbox.ReadOnly = True
		DirectoryButton.Text = "..."
		DirectoryButton.UseVisualStyleBackColor = True
		ShortcutCheckbox.Text = Core.Localization.GetString("ShortcutCheckbox")
		ShortcutCheckbox.Checked = App.InstallConfig_Shortcut
		AutorunCheckbox.Text = Core.Localization.GetString("AutorunCheckbox")
		AutorunCheckbox.Checked = App.InstallConfig_Autorun
		Me.Controls.AddRange(New Control() {ModeLabel, ModeInstall, ModePortable, DirectoryLabel, DirectoryTextbox, DirectoryButton, ShortcutCheckbox, AutorunCheckbox})
	End Sub
End Class
