''' <summary>
''' Centers a label and a checkbox in a 300-pixel column around the page midpoint, and copies the
''' checkbox state into App.InstallConfig_StartShotty, which the wizard's final step reads.
''' </summary>
Friend NotInheritable Class InstallFinishedContent
	Inherits Control
	Friend Sub New()
		InitializeComponent()
	End Sub
	Private Sub Me_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
		Dim halfWidth As Integer = Width \ 2, halfHeight As Integer = Height \ 2
		FinishedLabel.Bounds = New Rectangle(halfWidth - 155, halfHeight - 32, 300, 30)
		StartShottyCheckbox.Bounds = New Rectangle(halfWidth - 150, halfHeight + 2, 300, 30)
	End Sub
	Private Sub StartShottyCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles StartShottyCheckbox.CheckedChanged
		App.InstallConfig_StartShotty = StartShottyCheckbox.Checked
	End Sub
End Class
