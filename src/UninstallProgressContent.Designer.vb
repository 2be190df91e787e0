Partial Friend NotInheritable Class UninstallProgressContent

    Private ProgressLabel As New System.Windows.Forms.Label
    Private ProgressBar As New ProgressBarEx

    Private Sub InitializeComponent()
        Me.ProgressLabel.Text = Core.Localization.GetString("Initializing")
        Me.ProgressLabel.TextAlign = Drawing.ContentAlignment.BottomLeft
        Me.ProgressLabel.Font = New Drawing.Font(Me.Font, Drawing.FontStyle.Bold)

        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ProgressLabel, Me.ProgressBar})
    End Sub

End Class
