Partial Class BaseForm
	Private HeaderLabel1 As New Label, HeaderLabel2 As New Label, HeaderImage As New PictureBox
	Private ContentPanel As New Panel
	Private WithEvents BackButton As New Button, NextButton As New Button
	Private Sub InitializeComponent()
		Me.AutoScaleMode = AutoScaleMode.Dpi
		Me.Font = SystemFonts.MessageBoxFont

		Me.FormBorderStyle = FormBorderStyle.FixedSingle
		Me.Size = New Size(500, 400)
		Me.Icon = Core.Resources.GetIcon("Install.Shotty.ico")
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.StartPosition = FormStartPosition.CenterScreen

		Me.Text = If(IsInstall, Core.Localization.GetString("InstallTitle"), Core.Localization.GetString("UninstallTitle"))

		'Header image/labels
		HeaderLabel1.Text = If(IsInstall, Core.Localization.GetString("Install.Header1"), Core.Localization.GetString("Uninstall.Header1"))
		HeaderLabel1.Bounds = New Rectangle(12, 12, ClientSize.Width - 100, 32)
		HeaderLabel1.Font = New Font(Me.Font.FontFamily, Me.Font.Size * 1.2F, FontStyle.Bold, Me.Font.Unit)
		HeaderLabel2.Text = If(IsInstall, Core.Localization.GetString("Install.Header2"), Core.Localization.GetString("Uninstall.Header2"))
		HeaderLabel2.Bounds = New Rectangle(12, 44, ClientSize.Width - 100, 32)
		HeaderImage.Bounds = New Rectangle(ClientSize.Width - 76, 12, 64, 64)
		HeaderImage.Image = Core.Resources.GetBitmap("Install.Shotty.png")

		'Content panel
		ContentPanel.Bounds = New Rectangle(0, 88, ClientSize.Width, ClientSize.Height - 137)
		ContentPanel.BackColor = Color.White
		ContentPanel.BackgroundImage = CreateContentBG()

		'Control buttons
		BackButton.Text = Core.Localization.GetString("BackButton")
		BackButton.Bounds = New Rectangle(ClientSize.Width - 218, ClientSize.Height - 37, 100, 25)
		NextButton.Text = Core.Localization.GetString("NextButton")
		NextButton.Bounds = New Rectangle(ClientSize.Width - 112, ClientSize.Height - 37, 100, 25)

		Me.Controls.AddRange(New Control() {HeaderLabel1, HeaderLabel2, HeaderImage, ContentPanel, BackButton, NextButton})
	End Sub
End Class
