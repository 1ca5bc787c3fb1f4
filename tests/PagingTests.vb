Imports Xunit

''' <summary>Jobs 6 and 7: paging the games to the graphics server, and the placeholders.</summary>
Public Class PagingTests
    Inherits FormTest

    Public Sub New()
        StartForm()
    End Sub

    ''' <summary>
    ''' Builds the expected commands. Slot i becomes "[P{i}*value*OTS{i\5}_field*]", with five
    ''' fields per game. For example, slot 7 is game 1's VisitorName, because 7\5 is 1 and 7 Mod 5
    ''' is 2.
    ''' </summary>
    Private Shared Function Page(ParamArray slots() As String) As List(Of String)
        Dim names = {"HomeName", "HomeScore", "VisitorName", "VisitorScore", "Status"}
        Return slots.Select(Function(value, i) String.Format("[P{0}*{1}*OTS{2}_{3}*]", i, value, i \ 5, names(i Mod 5))).ToList()
    End Function

    Private Function NextPage(ByRef seen As Integer) As List(Of String)
        Tick(Form.tmrStepper)
        ' Waits for ten more commands, the size of a two-game page, and returns only the new ones.
        Dim commands = Graphics.WaitForCommands(seen + 10)
        Dim page = commands.Skip(seen).ToList()
        seen = commands.Count
        Return page
    End Function

    <Fact>
    Public Sub EachTickSendsOnePageAndTheShortLastPageIsBlanked()
        Settings.GamesPerPage = 2
        Form.txtGamesPerPage.Text = "2"
        Form.txtDelay.Text = "3"
        ' Three games in pages of two leave the second page with one game and five blank slots.
        Parse(Game("Boston", "Miami", quarter:="2"), Game("Chicago", "Denver"), Game("Dallas", "Utah", homeScore:="7", visitorScore:="9"))
        Dim seen As Integer = 0

        Dim firstPage = Page("Boston", "1", "Miami", "2", "2nd Qtr", "Chicago", "1", "Denver", "2", "1st Qtr")
        Assert.Equal(firstPage, NextPage(seen))
        Assert.Equal(Page("Dallas", "7", "Utah", "9", "1st Qtr", "", "", "", "", ""), NextPage(seen))
        ' After the last page, the next tick wraps back to the first page.
        Assert.Equal(firstPage, NextPage(seen))
        ' A delay of "3" seconds becomes a 3000 ms interval.
        Assert.Equal(3000, Form.tmrStepper.Interval)
        Assert.True(Form.tmrStepper.Enabled)
    End Sub

    <Fact>
    Public Sub PagesAreCappedAtTheSavedCountAndABadDelayBecomesFiveSeconds()
        Settings.GamesPerPage = 1
        ' The box says 4, but paging uses the saved value of 1 game per page.
        Form.txtGamesPerPage.Text = "4"
        Form.txtDelay.Text = "12"
        Parse(Game("Boston", "Miami"), Game("Chicago", "Denver"))

        Tick(Form.tmrStepper)
        Tick(Form.tmrStepper)
        Tick(Form.tmrStepper)

        Assert.Equal(Page("Boston", "1", "Miami", "2", "1st Qtr").Concat(Page("Chicago", "1", "Denver", "2", "1st Qtr")).Concat(Page("Boston", "1", "Miami", "2", "1st Qtr")),
                     Graphics.WaitForCommands(15))
        ' "12" is out of range, so it is replaced by 5 seconds.
        Assert.Equal(5000, Form.tmrStepper.Interval)
    End Sub

    <Fact>
    Public Sub ANonNumericDelayStopsThePaging()
        Form.txtDelay.Text = "x"
        ' The timer is enabled first, so the test can see the tick turn it off.
        Form.tmrStepper.Enabled = True

        Tick(Form.tmrStepper)

        Assert.False(Form.tmrStepper.Enabled)
        Assert.Contains("[ERROR] Conversion to integer failed", LogText())
    End Sub

    <Fact>
    Public Sub CommandsCarryNumberValueAndDescriptionBetweenStars()
        ' The value is trimmed, a missing description leaves an empty third field, and a negative
        ' number gives an empty string.
        Assert.Equal("[P7*12*OTS1_HomeScore*]", Form.BuildSetVBLCMD(7, " 12 ", "OTS1_HomeScore"))
        Assert.Equal("[P3***]", Form.BuildSetVBLCMD(3, ""))
        Assert.Equal("", Form.BuildSetVBLCMD(-1, "12", "OTS0_HomeName"))
    End Sub

    <Fact>
    Public Sub PlaceholdersGoOutAtStartAndAllArriveBeforeTheLinkCloses()
        Settings.rssURL = "http://127.0.0.1:1/scores.xml"
        Settings.PageDelay = 2
        Settings.GamesPerPage = 2
        ' Two games per page give ten slots: each game's index in the name slots, "###" in the
        ' score slots, and "#:" plus the index in the status slot.
        Dim placeholders = Page("0", "###", "0", "###", "#:0", "1", "###", "1", "###", "#:1")

        Tick(Form.tmrStart)
        ' Stopping the stepper keeps any page from following the placeholders.
        Form.tmrStepper.Stop()
        Assert.Equal(placeholders, Graphics.WaitForCommands(10))

        Form.Close()
        ' Closing is expected to send the placeholders again and close the link. Closed = 1 means
        ' the reader reached the end, so every command sent before the close is already in Text.
        Assert.True(Graphics.WaitFor(Function() Graphics.Closed = 1))
        Assert.Equal(placeholders.Concat(placeholders), Graphics.Commands())
    End Sub

End Class
