Imports Xunit

''' <summary>Job 5: reading the games out of the feed.</summary>
Public Class FeedTests
    Inherits FormTest

    ''' <summary>
    ''' Every test here needs a started form, because Parse and Settings both reach into it.
    ''' </summary>
    Public Sub New()
        StartForm()
    End Sub

    Private Shared Function Statuses(games As List(Of clsGame)) As String()
        ' Takes the status text of each game in list order. Comparing the whole array checks both
        ' the order and the count.
        Return games.Select(Function(g) g.Status).ToArray()
    End Function

    <Fact>
    Public Sub TodaysGameIsReadWithScoresAndQuarterText()
        ' Quarter "3", with the default in-progress status "2", is expected to read "3rd Qtr".
        Dim games = Parse(Game("Boston", "Miami", quarter:="3", homeScore:="71", visitorScore:="68"))

        Assert.Single(games)
        Assert.Equal({"Boston", "71", "Miami", "68", "3rd Qtr"},
                     {games(0).HomeName, games(0).HomeScore, games(0).VisitorName, games(0).VisitorScore, games(0).Status})
    End Sub

    <Fact>
    Public Sub OnlyTodaysGamesPassUnlessTheFilterIsOff()
        ' Uses the same "yyyy-M-d" form as Game, moved back one day, so only the date filter
        ' decides.
        Dim yesterday As String = Date.Today.AddDays(-1).ToString("yyyy-M-d")

        Assert.Equal(1, Parse(Game("Boston", "Miami"), Game("Chicago", "Denver", day:=yesterday)).Count)
        ' The settings object is read straight away at parse time, so no save is needed between
        ' the two parses.
        Settings.OnlyGamesToday = False
        Assert.Equal(2, Parse(Game("Boston", "Miami"), Game("Chicago", "Denver", day:=yesterday)).Count)
    End Sub

    <Fact>
    Public Sub PreGameAndFinalGamesPassOnlyWithTheirOptions()
        Dim preGame = Game("Chicago", "Denver", status:="1")
        Dim final = Game("Dallas", "Utah", status:="4", quarter:="4")
        Settings.ShowPreGame = False
        Settings.ShowFinalGame = False
        ' With both options off, only the in-progress game passes.
        Assert.Equal({"1st Qtr"}, Statuses(Parse(Game("Boston", "Miami"), preGame, final)))

        Settings.ShowPreGame = True
        Settings.ShowFinalGame = True
        ' A pre-game game shows its start time: the default 19:30 becomes "7:30P". Status 4 shows
        ' "Final".
        Assert.Equal({"1st Qtr", "7:30P", "Final"}, Statuses(Parse(Game("Boston", "Miami"), preGame, final)))
    End Sub

    <Fact>
    Public Sub APreGameGameShowsItsStartTimeShiftedByTheAdjustment()
        Settings.ShowPreGame = True
        ' With an adjustment of -2 hours, 14:05 becomes "12:05P" and 11:15 becomes "9:15A". A time
        ' whose hour and minute are both empty shows "PreGame".
        Settings.GameTimeAdjust = -2

        Assert.Equal({"12:05P", "9:15A", "PreGame"},
                     Statuses(Parse(Game("Boston", "Miami", status:="1", time:="14:05"),
                                    Game("Chicago", "Denver", status:="1", time:="11:15"),
                                    Game("Dallas", "Utah", status:="1", time:=":"))))
    End Sub

    <Fact>
    Public Sub TeamNamesComeFromTheChosenSourceAndAMissingScoreIsZero()
        ' "other" is not one of the named sources, so names come from the city, as with "city".
        For Each source In {"city", "name", "alias", "other"}
            Settings.XPathNameSrc = source
            ' Blank score attributes are expected to read as "0".
            Dim games = Parse(Game("Boston", "Miami", homeScore:="", visitorScore:=""))

            Dim expected = If(source = "name", {"Bostons", "Miamis"}, If(source = "alias", {"BOS", "MIA"}, {"Boston", "Miami"}))
            Assert.Equal(expected, {games(0).HomeName, games(0).VisitorName})
            Assert.Equal({"0", "0"}, {games(0).HomeScore, games(0).VisitorScore})
        Next
    End Sub

    <Fact>
    Public Sub AGameWithAnImpossibleDateIsDropped()
        Settings.OnlyGamesToday = False

        ' Month 13 is not a valid date, so that game is dropped and the rest are kept.
        Dim games = Parse(Game("Boston", "Miami"), Game("Chicago", "Denver", day:="2026-13-1"))

        Assert.Equal({"Boston"}, games.Select(Function(g) g.HomeName))
    End Sub

    <Fact>
    Public Sub ExclusionsMatchTheFeedNameAndReplacementsIgnoreCase()
        ' The exclusion matches the feed name "Miami", which drops the game Miami plays as
        ' visitor. "CHICAGO>Bulls" renames Chicago even though the case differs.
        CType(Field("lstExclusions"), List(Of String)).Add("Miami")
        CType(Field("_lstReplaceNames"), List(Of String)).AddRange({"miami>Heat", "CHICAGO>Bulls"})

        Dim games = Parse(Game("Boston", "Miami"), Game("Chicago", "Denver"))

        Assert.Equal({"Bulls"}, games.Select(Function(g) g.HomeName))
        ' The replacement picker lists the feed names, including the one that is excluded.
        Assert.Contains("Miami", Form.lstReplaceCurrNames.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub AFeedWithoutGamesKeepsThePreviousList()
        Parse(Game("Boston", "Miami"))

        ' Parsing a feed with no games leaves the earlier Boston list in place.
        Assert.Equal({"Boston"}, Parse().Select(Function(g) g.HomeName))
    End Sub

End Class
