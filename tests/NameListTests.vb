Imports System.IO
Imports Xunit

''' <summary>Jobs 9 and 10: exclusions, and team-name replacements.</summary>
Public Class NameListTests
    Inherits FormTest

    ''' <summary>
    ''' Parses two fixed games and returns the home names that remain after exclusions and
    ''' replacements.
    ''' </summary>
    Private Function HomeNames() As String()
        Return Parse(Game("Boston", "Miami"), Game("Chicago", "Denver")).Select(Function(g) g.HomeName).ToArray()
    End Function

    ''' <summary>Opens the list's tab, as a user must before its buttons answer, and selects the name.</summary>
    Private Sub SelectName(list As ListBox, name As String)
        ' The buttons respond only while their tab is shown. The list's parent must be a TabPage,
        ' or CType throws.
        Form.tbMain.SelectedTab = CType(list.Parent, TabPage)
        ' The first test expects two calls to leave both names selected.
        list.SetSelected(list.Items.IndexOf(name), True)
    End Sub

    <Fact>
    Public Sub ExcludedNamesLeaveThePickerSkipTheirGamesAndComeBackAtStart()
        StartForm()
        ' Fills the team picker from a parse before any name can be selected.
        HomeNames()
        SelectName(Form.lstCurrentTeamNames, "Boston")
        SelectName(Form.lstCurrentTeamNames, "Denver")
        Form.btnAdd2Exclude.PerformClick()
        Form.btnSaveExclusions.PerformClick()

        Assert.Equal({"Chicago", "Miami"}, Form.lstCurrentTeamNames.Items.Cast(Of String))
        Assert.Equal({"Boston", "Denver"}, File.ReadAllLines(Path.Combine(DataFolder, "exclusions.txt")))
        ' Boston is excluded as a home team and Denver as a visitor, so neither game remains.
        Assert.Empty(HomeNames())

        Restart()
        ' The start-up tick reads exclusions.txt back into the exclusion list.
        Tick(Form.tmrStart)
        Assert.Equal({"Boston", "Denver"}, Form.lstCurrentExclusions.Items.Cast(Of String))
        Assert.Empty(HomeNames())

        SelectName(Form.lstCurrentExclusions, "Denver")
        ' Removing Denver lets the Chicago game through, while Boston stays excluded.
        Form.btnDelete.PerformClick()
        Assert.Equal({"Chicago"}, HomeNames())
    End Sub

    <Fact>
    Public Sub AReplacementIsSavedSentToTheGraphicsAndDroppedByRemoveSelected()
        StartForm()
        HomeNames()
        SelectName(Form.lstReplaceCurrNames, "Boston")
        Form.txtReplaceWith.Text = "Celtics"
        Form.btnUpdateReplace.PerformClick()
        ' The mapping is saved as "Boston>Celtics", the same "feed>replacement" form that the feed
        ' tests put in _lstReplaceNames.
        Assert.Equal({"Boston>Celtics"}, File.ReadAllLines(Path.Combine(DataFolder, "replace.txt")))

        Restart()
        Tick(Form.tmrStart)
        ' With one game per page, the first stepper tick sends a single game, whose home name
        ' shows the replacement.
        Settings.GamesPerPage = 1
        Form.txtGamesPerPage.Text = "1"
        HomeNames()
        Tick(Form.tmrStepper)
        Assert.Equal("[P0*Celtics*OTS0_HomeName*]", Graphics.WaitForCommands(1)(0))

        SelectName(Form.lstReplaceCurrNames, "Boston")
        Assert.Equal("Celtics", Form.txtReplaceWith.Text)
        Form.btnRemoveReplace.PerformClick()
        ' Removing the mapping clears the text box and the file line, and the feed name returns on
        ' the next parse.
        Assert.Equal("", Form.txtReplaceWith.Text)
        Assert.Empty(File.ReadAllLines(Path.Combine(DataFolder, "replace.txt")))
        Assert.Equal({"Boston", "Chicago"}, HomeNames())
    End Sub

    <Fact>
    Public Sub SavingABlankReplacementDropsTheMapping()
        StartForm()
        HomeNames()
        SelectName(Form.lstReplaceCurrNames, "Miami")
        Form.txtReplaceWith.Text = "Heat"
        Form.btnUpdateReplace.PerformClick()
        Form.txtReplaceWith.Text = ""
        ' Saving an empty replacement for a mapped name removes its line rather than writing a
        ' mapping with nothing after ">".
        Form.btnUpdateReplace.PerformClick()

        Assert.Empty(File.ReadAllLines(Path.Combine(DataFolder, "replace.txt")))
    End Sub

End Class
