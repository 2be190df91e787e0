' Runs a step-based install or uninstall wizard in one form, with IsInstall choosing which set of
' pages and texts is used. Shared ResetLanguage and GotoNextStep forward to the most recently
' constructed instance. Every step change adjusts CurrentStep and then calls InitForm. InitForm
' disposes the old page, adds the page for the new step and mode, and enables only the buttons
' that step allows. Step 4 adds no page: it starts the installed program or runs uninstall
' cleanup, then exits.
Option Strict On
Option Explicit On
Option Infer Off

Friend NotInheritable Class BaseForm
	Inherits Form
	''' <summary>
	''' Set only in the constructor, so the shared wrappers fail with a null reference if no form
	''' has been built yet.
	''' </summary>
	Private Shared MyInstance As BaseForm
	''' <summary>
	''' A "/u" argument after the executable path selects uninstall mode. The match is
	''' case-sensitive. This is a field initializer, so it is set before InitializeComponent
	''' reads it.
	''' </summary>
	Private IsInstall As Boolean = Array.IndexOf(Environment.GetCommandLineArgs(), "/u", 1) < 0
	Friend Sub New()
		' Assigned before InitForm builds the first page, so the shared wrappers already reach
		' this form while that page is constructed.
		MyInstance = Me
		InitializeComponent()
		InitForm()
	End Sub
	Friend Shared Sub ResetLanguage()
		MyInstance.ResetLanguageInternal()
	End Sub
	Private Sub ResetLanguageInternal()
		' Title and both headers depend on IsInstall, but button captions do not. NextButton is
		' reset to its plain caption here, so calling this on step 3 replaces the Finish caption.
		Me.Text = If(IsInstall, Core.Localization.GetString("InstallTitle"), Core.Localization.GetString("UninstallTitle"))
		HeaderLabel1.Text = If(IsInstall, Core.Localization.GetString("Install.Header1"), Core.Localization.GetString("Uninstall.Header1"))
		HeaderLabel2.Text = If(IsInstall, Core.Localization.GetString("Install.Header2"), Core.Localization.GetString("Uninstall.Header2"))
		BackButton.Text = Core.Localization.GetString("BackButton")
		NextButton.Text = Core.Localization.GetString("NextButton")
	End Sub
	''' <summary>
	''' Starts at 0, the language page. There is no range check, so a value outside 0 to 4 leaves
	''' the panel empty with both buttons disabled.
	''' </summary>
	Private CurrentStep As Integer
	Friend Shared Sub GotoNextStep()
		MyInstance.GotoNextStepInternal()
	End Sub
	''' <summary>
	''' Does the same as a Next click. Step 2 enables neither button, so leaving the progress page
	''' depends on a call to GotoNextStep.
	''' </summary>
	Private Sub GotoNextStepInternal()
		CurrentStep += 1
		InitForm()
	End Sub
	Private Sub BackButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackButton.Click
		CurrentStep -= 1
		InitForm()
	End Sub
	Private Sub NextButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NextButton.Click
		CurrentStep += 1
		InitForm()
	End Sub
	Private Sub InitForm()
		' Leaves a 12-pixel margin on every side: a 400x300 panel gives (12, 12, 376, 276).
		Dim RequiredBounds As New Rectangle(12, 12, ContentPanel.Width - 24, ContentPanel.Height - 24)
		' Both buttons start disabled, and each case re-enables only what its step permits.
		BackButton.Enabled = False
		NextButton.Enabled = False
		' Only the first control is disposed. The panel never holds more than one page, because
		' each step clears it before adding a single page.
		If ContentPanel.Controls.Count > 0 Then
			ContentPanel.Controls(0).Dispose()
			ContentPanel.Controls.Clear()
		End If
		Select Case CurrentStep
			Case 0 'Language select page (installer+uninstaller)
				Dim ThisPage As New LangSelectContent
				ThisPage.Bounds = RequiredBounds
				ContentPanel.Controls.Add(ThisPage)
				NextButton.Enabled = True
			Case 1 'Configuration page (installer+uninstaller)
				If IsInstall Then
					Dim ThisPage As New InstallConfigContent
					ThisPage.Bounds = RequiredBounds
					ContentPanel.Controls.Add(ThisPage)
				Else
					Dim ThisPage As New UninstallConfigContent
					ThisPage.Bounds = RequiredBounds
					ContentPanel.Controls.Add(ThisPage)
				End If
				BackButton.Enabled = True
				NextButton.Enabled = True
			Case 2 'Progress page (installer+uninstaller)
				If IsInstall Then
					Dim ThisPage As New InstallProgressContent
					ThisPage.Bounds = RequiredBounds
					ContentPanel.Controls.Add(ThisPage)
					ThisPage.StartProcess()
				Else
					Dim ThisPage As New UninstallProgressContent
					ThisPage.Bounds = RequiredBounds
					ContentPanel.Controls.Add(ThisPage)
					ThisPage.StartProcess()
				End If
			Case 3 'Finished page (installer+uninstaller)
				If IsInstall Then
					Dim ThisPage As New InstallFinishedContent
					ThisPage.Bounds = RequiredBounds
					ContentPanel.Controls.Add(ThisPage)
				Else
					Dim ThisPage As New UninstallFinishedContent
					ThisPage.Bounds = RequiredBounds
					ContentPanel.Controls.Add(ThisPage)
				End If
				' The finished page relabels Next as Finish, and clicking it moves to step 4.
				NextButton.Text = Core.Localization.GetString("FinishButton")
				NextButton.Enabled = True
			Case 4 'Finish up and quit (installer+uninstaller)
				If IsInstall Then
					If App.InstallConfig_StartShotty Then
						Process.Start(IO.Path.Combine(App.InstallConfig_Directory, "Shotty.exe"))
					End If
				Else
					App.ExecuteUninstallCleanup()
				End If
				Application.Exit()
		End Select
	End Sub
	''' <summary>
	''' Returns a panel-sized 24-bit bitmap filled with the panel's back color, with a dark line on
	''' the top and bottom pixel rows. A clone is returned because the Using block disposes NewMap
	''' on exit, so the caller owns the copy.
	''' </summary>
	Private Function CreateContentBG() As Bitmap
		Using NewMap As New Bitmap(ContentPanel.Width, ContentPanel.Height, Imaging.PixelFormat.Format24bppRgb)
			Using GFX As Graphics = Graphics.FromImage(NewMap)
				GFX.Clear(ContentPanel.BackColor)
				Using LinePen As New Pen(SystemColors.ControlDarkDark)
					GFX.DrawLine(LinePen, 0, 0, ContentPanel.Width, 0)
					GFX.DrawLine(LinePen, 0, ContentPanel.Height - 1, ContentPanel.Width, ContentPanel.Height - 1)
				End Using
			End Using
			Return DirectCast(NewMap.Clone, Bitmap)
		End Using
	End Function
End Class
