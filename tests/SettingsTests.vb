Imports System.IO
Imports Xunit

''' <summary>Jobs 1 to 3: start, save settings and restart, restore settings at start.</summary>
Public Class SettingsTests
    Inherits FormTest

    Private Function SavedSettings() As String
        ' Reads the whole settings file as text, so tests can look for single XML elements in it.
        Return File.ReadAllText(Path.Combine(DataFolder, "otssettings.pgm"))
    End Function

    <Fact>
    Public Sub StartOpensTheGraphicsLinkAndArmsTheStartUp()
        ' StartForm is not used here, so tmrStart keeps the state that the form's own start-up
        ' gave it.
        Form = New frmMain()
        Form.Show()

        ' Showing the form is expected to open one connection to the listener on port 1001.
        Assert.True(Graphics.WaitFor(Function() Graphics.Clients.Count = 1))
        Assert.True(Form.tmrStart.Enabled)
    End Sub

    <Fact>
    Public Sub SaveKeepsDelayAndGamesInRangeAndRestarts()
        StartForm()
        Form.txtURL.Text = "http://127.0.0.1:1/scores.xml"
        Form.txtDelay.Text = "12"
        ' A delay of 12 and a games count of 0 are both out of range, and both come back as 5.
        Form.txtGamesPerPage.Text = "0"
        Form.cbox_NameSRC.SelectedItem = "alias"

        Form.btnSave.PerformClick()

        Assert.Equal("5", Form.txtDelay.Text)
        Assert.Equal("5", Form.txtGamesPerPage.Text)
        Assert.Equal(5000, Form.tmrStepper.Interval)
        Assert.Contains("<PageDelay>5</PageDelay>", SavedSettings())
        Assert.Contains("<GamesPerPage>5</GamesPerPage>", SavedSettings())
        Assert.Contains("<XPathNameSrc>alias</XPathNameSrc>", SavedSettings())
        ' Saving arms tmrStart again, which is how the restart shows.
        Assert.True(Form.tmrStart.Enabled)
    End Sub

    <Fact>
    Public Sub SaveWithABlankUrlOrANonNumericFieldOnlyShowsAMessage()
        StartForm()
        ' The cases are a blank URL, a non-numeric delay and a non-numeric games count. Each must
        ' open exactly one message box and write no file.
        For Each entry In {({"", "3", "2"}), ({"http://127.0.0.1:1/", "x", "2"}), ({"http://127.0.0.1:1/", "3", "x"})}
            Form.txtURL.Text = entry(0)
            Form.txtDelay.Text = entry(1)
            Form.txtGamesPerPage.Text = entry(2)

            ' AnswerMessageBoxes clicks OK, so the modal box does not block the test.
            Assert.Equal(1, AnswerMessageBoxes("OK", Sub() Form.btnSave.PerformClick()))
            Assert.False(File.Exists(Path.Combine(DataFolder, "otssettings.pgm")))
            Assert.False(Form.tmrStart.Enabled)
        Next
    End Sub

    <Fact>
    Public Sub SavedSettingsComeBackIntoEveryControlAtStart()
        StartForm()
        Form.txtURL.Text = "http://127.0.0.1:1/scores.xml"
        Form.txtUserName.Text = "user"
        Form.txtPassword.Text = "secret"
        Form.txtDelay.Text = "2"
        Form.txtGamesPerPage.Text = "3"
        Form.txtTimeAdj.Text = "-3"
        Form.cbox_NameSRC.SelectedItem = "name"
        Form.chkShowPreGame.Checked = True
        ' Unchecking two boxes checks that False values are saved and restored, not only left at
        ' their defaults.
        Form.chkShowFinalGames.Checked = False
        Form.chkOnlyGamesFromToday.Checked = False
        Form.btnSave.PerformClick()

        Restart()
        ' The start-up tick reads the saved file back into both the controls and the settings
        ' object.
        Tick(Form.tmrStart)

        Assert.Equal("http://127.0.0.1:1/scores.xml", Form.txtURL.Text)
        Assert.Equal("user", Form.txtUserName.Text)
        Assert.Equal("secret", Form.txtPassword.Text)
        Assert.Equal("2", Form.txtDelay.Text)
        Assert.Equal("3", Form.txtGamesPerPage.Text)
        Assert.Equal("-3", Form.txtTimeAdj.Text)
        Assert.Equal("name", Form.cbox_NameSRC.SelectedItem)
        Assert.True(Form.chkShowPreGame.Checked)
        Assert.False(Form.chkShowFinalGames.Checked)
        Assert.False(Settings.ShowFinalGame)
        Assert.False(Form.chkOnlyGamesFromToday.Checked)
        ' A saved URL is expected to make start-up arm the download timer.
        Assert.True(Form.tmrGetXML.Enabled)
    End Sub

    <Fact>
    Public Sub ACorruptSettingsFileStartsNothingAndIsLeftFreeForSave()
        Directory.CreateDirectory(DataFolder)
        ' The XML is cut off, so reading it must fail without arming tmrStart.
        File.WriteAllText(Path.Combine(DataFolder, "otssettings.pgm"), "<clsTSNSettings><broken")
        Form = New frmMain()
        Form.Show()

        Assert.False(Form.tmrStart.Enabled)
        ' Overwriting the file checks that the form no longer holds it open.
        File.WriteAllText(Path.Combine(DataFolder, "otssettings.pgm"), "")
    End Sub

    <Fact>
    Public Sub AStartWithoutSettingsRunsOnDefaultsAndAsksForAUrl()
        StartForm()
        ' With no settings file present, the start-up runs on defaults.
        Tick(Form.tmrStart)

        Assert.Equal("", Form.txtURL.Text)
        ' "Only games from today" is on by default.
        Assert.True(Form.chkOnlyGamesFromToday.Checked)
        Assert.Contains("[ERROR] URL is Null - Define URL, Save and Restart", LogText())
        ' Without a URL, neither downloading nor paging starts.
        Assert.False(Form.tmrGetXML.Enabled)
        Assert.False(Form.tmrStepper.Enabled)
    End Sub

End Class
