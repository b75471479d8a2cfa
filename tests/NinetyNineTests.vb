Imports Xunit
Imports Game = _99.Form1

''' <summary>
''' The computers' turns are called as their timers would call them; clicks go through
''' PerformClick alone, with no message loop, so no timer of the game ticks inside a test.
''' </summary>
Public Class NinetyNineTests
    Inherits GameTest

    ''' <summary>
    ''' Messages pile up in the log, so the tests look for text with Contains rather than checking
    ''' the whole log.
    ''' </summary>
    Private Shared Function Log(game As Game) As String
        Return CType(GetF(game, "gameLog"), TextBox).Text
    End Function

    Private Shared Function Scores(game As Game) As List(Of Integer)
        ' The live list is returned, so a test can set a seat's score directly before a play.
        Return CType(GetF(game, "scores"), List(Of Integer))
    End Function

    Private Shared Function HandButtons(game As Game) As List(Of Button)
        ' The hand is a list of buttons; each Tag holds the card's code (e.g. "AS"), and a played
        ' card's button is hidden.
        Return CType(GetF(game, "playerCards"), List(Of Button))
    End Function

    Private Shared Sub Press(game As Game, name As String)
        CType(GetF(game, name), Button).PerformClick()
    End Sub

    ''' <summary>Runs the message loop for a while, so the game's timers tick.</summary>
    Private Shared Sub Wait(milliseconds As Integer)
        ' Sleeping alone would let no timer fire; DoEvents is called every 10 ms or so until the
        ' deadline so the timers' ticks are handled.
        Dim until = Date.Now.AddMilliseconds(milliseconds)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>Starts a game; Reset after the test stops the computers' pending turns.</summary>
    Private Function Started() As Game
        Dim game = Open(Of Game)()
        Press(game, "startButton")
        Return game
    End Function

    <Fact>
    Public Sub StartDealsThirteenEachAndRefusesASecondStart()
        Dim game = Started()
        Dim hands = CType(GetF(game, "aiHands"), Dictionary(Of Integer, List(Of String)))
        ' The computers sit at seats 0, 1 and 3; seat 2 is you, shown in messages as Player 3
        ' (seat + 1).
        Assert.All({0, 1, 3}, Sub(seat) Assert.Equal(13, hands(seat).Count))
        Assert.All(HandButtons(game), Sub(b) Assert.True(b.Visible))
        ' Four hands of 13 give 52 distinct codes only if no card was dealt twice.
        Assert.Equal(52, hands.Values.SelectMany(Function(h) h).Concat(HandButtons(game).Select(Function(b) CStr(b.Tag))).Distinct().Count())
        Press(game, "startButton")
        Assert.Contains("Game already in progress!", Log(game))
        Press(game, "resetButton")
    End Sub

    <Fact>
    Public Sub YourCardPlaysOnlyOnYourTurn()
        Dim game = Started()
        ' The game opens on Player 1's turn, so your click is refused and the card stays visible.
        HandButtons(game)(0).PerformClick()
        Assert.Contains("Not your turn! It's Player 1's turn.", Log(game))
        Assert.True(HandButtons(game)(0).Visible)
        ' Two computer turns move the turn from seat 0 through seat 1 to you.
        CallM(game, "AIPlay") : CallM(game, "AIPlay")
        Dim card = CStr(HandButtons(game)(0).Tag)
        HandButtons(game)(0).PerformClick()
        Assert.False(HandButtons(game)(0).Visible)
        Assert.Contains("Player 3 played " & card, Log(game))
        ' currentPlayer is zero-based: 3 is Player 4, the next to play.
        Assert.Equal(3, CInt(GetF(game, "currentPlayer")))
        ' The trick is cleared before the next computer plays a second later, and that card stays.
        CallM(game, "AIPlay")
        Wait(1500)
        ' The table slots are indexed by seat: after the wait only seat 0, the next to lead, shows
        ' a card.
        Dim table = CType(GetF(game, "tableCards"), List(Of PictureBox))
        Assert.True(table(0).Visible)
        Assert.False(table(3).Visible)
        Press(game, "resetButton")
    End Sub

    <Fact>
    Public Sub CardsCountTheirPointsAndPastNinetyNineIsFlagged()
        Dim game = Started()
        ' The expected values: ace 11, king 4, queen 3, jack 2, other cards their face value.
        Dim points = {"AH", "KS", "QD", "JC", "10H", "9S", "2D"}.Select(Function(c) CInt(CallM(game, "CalculatePoints", c)))
        Assert.Equal({11, 4, 3, 2, 10, 9, 2}, points)
        CallM(game, "AIPlay") : CallM(game, "AIPlay")
        Scores(game)(2) = 95
        ' Changing the Tag changes the card played, since the click reads its card from the Tag:
        ' 95 + 11 for the ace gives 106.
        HandButtons(game)(0).Tag = "AS"
        HandButtons(game)(0).PerformClick()
        Assert.Equal(106, Scores(game)(2))
        Assert.Equal(Color.Red, CType(GetF(game, "scoreLabels"), List(Of Label))(2).ForeColor)
        Assert.Contains("Player 3 exceeded 99 points!", Log(game))
        Press(game, "resetButton")
    End Sub

    <Fact>
    Public Sub ComputersPlayTheirLowestCardThatKeepsThemAtNinetyNine()
        Dim game = Started()
        Dim hand = CType(GetF(game, "aiHands"), Dictionary(Of Integer, List(Of String)))(0)
        ' At 90 the cards would give 101, 95, 94 and 99; the king's 4 gives the lowest total not
        ' over 99, so it is played and the score becomes 94.
        hand.Clear() : hand.AddRange({"AH", "5S", "KD", "9C"})
        Scores(game)(0) = 90
        CallM(game, "AIPlay")
        Assert.Equal(94, Scores(game)(0))
        Assert.Equal({"AH", "5S", "9C"}, hand)
        ' At 95 both cards overshoot (106 and 104), and the ace is still the one returned.
        Assert.Equal("AH", CallM(game, "ChooseBestCard", New List(Of String) From {"AH", "9C"}, 95))
        Press(game, "resetButton")
    End Sub

    <Fact>
    Public Sub ThirteenTricksEndTheGameWithTheLowestScoreNotOverNinetyNine()
        Dim game = Started()
        ' Each pass plays one full trick, two computers, you, then the fourth seat; 13 tricks use
        ' every card of every hand.
        For trick = 1 To 13
            CallM(game, "AIPlay") : CallM(game, "AIPlay")
            ' The first visible button is a card you still hold.
            HandButtons(game).First(Function(b) b.Visible).PerformClick()
            CallM(game, "AIPlay")
        Next
        Assert.Equal("Game Over!", CType(GetF(game, "playerTurnLabel"), Label).Text)
        Dim allowed = Scores(game).Where(Function(s) s <= 99).ToList()
        If allowed.Count = 0 Then
            Assert.Contains("Game Over! All players exceeded 99 points!", Log(game))
        Else
            ' The winner is the lowest score not over 99; IndexOf gives the first seat with it,
            ' and + 1 turns the seat into the player number.
            Dim winner = Scores(game).IndexOf(allowed.Min())
            Assert.Contains($"Game Over! Player {winner + 1} wins with {allowed.Min()} points!", Log(game))
        End If
        Assert.False(CBool(GetF(game, "gameStarted")))
    End Sub

    <Fact>
    Public Sub ResetEndsTheGame()
        Dim game = Started()
        Press(game, "resetButton")
        ' A computer's turn pending from before the reset plays nothing in the next game.
        Press(game, "startButton")
        ' In the wait exactly one computer turn runs, moving currentPlayer from 0 to 1; a turn
        ' left from the reset game would have moved it further.
        Wait(1500)
        Assert.Equal(1, CInt(GetF(game, "currentPlayer")))
        Press(game, "resetButton")
        Assert.False(CBool(GetF(game, "gameStarted")))
        Assert.All(HandButtons(game), Sub(b) Assert.False(b.Visible))
        Assert.Equal("Game not started", CType(GetF(game, "playerTurnLabel"), Label).Text)
        ' The reset puts all 52 cards back in the deck.
        Assert.Equal(52, CType(GetF(game, "deck"), List(Of String)).Count)
    End Sub
End Class
