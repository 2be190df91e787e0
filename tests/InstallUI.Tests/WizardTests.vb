<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The wizard's pages in this process, as Sub Main builds them. The test host has no /u
''' argument, so the wizard opens in install mode.
''' </summary>
Public Class WizardTests
    Implements IDisposable
    ''' <summary>
    ''' Builds and shows a fresh wizard for each test, so the tests start on the language page and
    ''' share no form state between them.
    ''' </summary>
    Private Shared Function OpenWizard() As BaseForm
        ' Sets the culture before the form is built so that the system-language choice resolves to
        ' the English texts the first test expects, whatever the host's own culture is.
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture
        Dim wizard As New BaseForm
        wizard.Show()
        Return wizard
    End Function

    ' BaseForm adds: header labels 0 and 1, the picture 2, the content panel 3, Back 4, Next 5.
    Private Shared Function Page(ByVal wizard As BaseForm) As Control
        ' Re-read after every navigation, because Next and Back swap the panel's child page object
        ' rather than reusing it.
        Return wizard.Controls(3).Controls(0)
    End Function

    <Fact>
    Public Sub OpensInInstallModeOnTheLanguagePage()
        Using wizard As BaseForm = OpenWizard()
            Assert.Equal({"Setup", "Welcome to setup", "This wizard installs the program on your computer."}, {wizard.Text, wizard.Controls(0).Text, wizard.Controls(1).Text})
            Assert.Equal(New Size(64, 64), DirectCast(wizard.Controls(2), PictureBox).Image.Size)
            Assert.Equal(32, wizard.Icon.Width)
            Assert.IsType(Of LangSelectContent)(Page(wizard))
            ' Back is off on the first page, while the configuration page enables it.
            Assert.False(wizard.Controls(4).Enabled)
            Assert.True(wizard.Controls(5).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub LanguageChoiceChangesEveryText()
        Using wizard As BaseForm = OpenWizard()
            Dim list As ComboBox = DirectCast(Page(wizard).Controls(1), ComboBox)
            ' Index 2 is German, going by the item list checked below.
            list.SelectedIndex = 2
            Assert.Equal({"Installation", "Willkommen zur Installation", "Der Assistent installiert das Programm.", "< Zurück", "Weiter >", "Sprache:"},
                         {wizard.Text, wizard.Controls(0).Text, wizard.Controls(1).Text, wizard.Controls(4).Text, wizard.Controls(5).Text, Page(wizard).Controls(0).Text})
            ' The list items themselves are translated, and the selection survives their rebuild
            ' at index 2.
            Assert.Equal({"Systemsprache", "Englisch", "Deutsch"}, list.Items.Cast(Of String)())
            Assert.Equal(2, list.SelectedIndex)
            ' Switching back to index 1 (English) restores every text.
            list.SelectedIndex = 1
            Assert.Equal({"Setup", "< Back", "Next >", "Language:"}, {wizard.Text, wizard.Controls(4).Text, wizard.Controls(5).Text, Page(wizard).Controls(0).Text})
            Assert.Equal({"System language", "English", "German"}, list.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub SystemLanguageFollowsTheUiCulture()
        Using wizard As BaseForm = OpenWizard()
            Dim list As ComboBox = DirectCast(Page(wizard).Controls(1), ComboBox)
            ' Moving to English first makes the next change to index 0 a real change, since
            ' setting the same index again raises no selection event.
            list.SelectedIndex = 1
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("de-DE")
            ' The system language is read from the current UI culture when the choice is made, so
            ' de-DE yields the German title.
            list.SelectedIndex = 0
            Assert.Equal("Installation", wizard.Text)
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("fr-FR")
            ' The toggle re-fires the choice under fr-FR, which ends in the English title, so a
            ' culture with no texts of its own falls back to English.
            list.SelectedIndex = 1
            list.SelectedIndex = 0
            Assert.Equal("Setup", wizard.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurationPageShowsTheDefaultsAndSwitchesMode()
        Using wizard As BaseForm = OpenWizard()
            ' Next leaves the language page for the configuration page.
            DirectCast(wizard.Controls(5), Button).PerformClick()
            ' InstallConfigContent adds: mode label 0, Install 1, Portable 2, folder label 3,
            ' folder 4, "..." 5, shortcut 6, autorun 7.
            Dim config As Control = Page(wizard)
            Dim installed As RadioButton = DirectCast(config.Controls(1), RadioButton), portable As RadioButton = DirectCast(config.Controls(2), RadioButton)
            Dim shortcut As CheckBox = DirectCast(config.Controls(6), CheckBox), autorun As CheckBox = DirectCast(config.Controls(7), CheckBox)
            Assert.True(installed.Checked)
            ' The default folder is Program Files joined with "Shotty".
            Assert.Equal(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "Shotty"), config.Controls(4).Text)
            Assert.True(shortcut.Checked)
            Assert.False(autorun.Checked)
            Assert.True(wizard.Controls(4).Enabled)

            ' Portable mode flips the shared App flags and disables shortcut and autorun, which
            ' apply only to an install.
            portable.Checked = True
            Assert.True(App.InstallConfig_Portable)
            Assert.False(App.InstallConfig_Install)
            Assert.False(shortcut.Enabled Or autorun.Enabled)
            installed.Checked = True
            Assert.True(App.InstallConfig_Install And shortcut.Enabled And autorun.Enabled)
            Assert.False(App.InstallConfig_Portable)

            ' Back returns to a new language page.
            DirectCast(wizard.Controls(4), Button).PerformClick()
            Assert.IsType(Of LangSelectContent)(Page(wizard))
        End Using
    End Sub

    <Fact>
    Public Sub ProgressBarShowsMarqueeAndValuesWithoutTheTaskbar()
        Using wizard As BaseForm = OpenWizard(), bar As New ProgressBarEx
            wizard.Controls.Add(bar)
            ' The Marquee state maps to the Marquee style, and Normal maps back to Blocks, where
            ' Value takes effect.
            bar.State = ProgressBarEx.vState.Marquee
            Assert.Equal(ProgressBarStyle.Marquee, bar.Style)
            bar.State = ProgressBarEx.vState.Normal
            bar.Value = 40
            Assert.Equal(ProgressBarStyle.Blocks, bar.Style)
            Assert.Equal(40, bar.Value)
        End Using
    End Sub

    ''' <summary>
    ''' Mono sends a closed window's end to the X server only when it next reads events; a
    ''' window left behind would catch the clicks of InstallerTests.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds a new instance for each test and disposes it afterwards, so this pump runs
        ' after every test.
        Application.DoEvents()
    End Sub
End Class
