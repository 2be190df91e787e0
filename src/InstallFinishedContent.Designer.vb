Partial Class InstallFinishedContent
	Private FinishedLabel As New Label
	Private WithEvents StartShottyCheckbox As New CheckBox
	Private Sub InitializeComponent()
		FinishedLabel.Text = Core.Localization.GetString("Install.FinishedLabel")
		FinishedLabel.TextAlign = ContentAlignment.BottomLeft
		FinishedLabel.Font = New Font(Me.Font, FontStyle.Bold)
		StartShottyCheckbox.Text = Core.Localization.GetString("Install.StartShotty")
		StartShottyCheckbox.Checked = App.InstallConfig_StartShotty
		Me.Controls.AddRange(New Control() {FinishedLabel, StartShottyCheckbox})
	End Sub
End Class
