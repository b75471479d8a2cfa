Imports Xunit
Imports Game = Jokeren.Form1

''' <summary>
''' Tests of the Jokeren form, whose single card panel shows the hand of the player on turn.
''' </summary>
Public Class JokerenTests
    Inherits GameTest

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "statusLabel"), Label).Text
    End Function

    Private Shared Function Seats(game As Game) As List(Of Object)
        Return Items(GetF(game, "players"))
    End Function

    Private Shared Function CardButtons(game As Game) As List(Of Button)
        ' Buttons come in panel order, which Play uses as card places.
        Return CType(GetF(game, "cardPanel"), Panel).Controls.OfType(Of Button).ToList()
    End Function

    Private Function Dealt() As Game
        Dim game = Open(Of Game)()
        Click(Btn(game, "startButton"))
        Click(Btn(game, "dealButton"))
        Return game
    End Function

    ''' <summary>The player on turn selects the cards at these places and plays them.</summary>
    Private Shared Sub Play(game As Game, ParamArray places() As Integer)
        ' Places refer to the buttons as they were before any click.
        Dim buttons = CardButtons(game)
        For Each place In places
            Click(buttons(place))
        Next
        Click(Btn(game, "playButton"))
    End Sub

    <Fact>
    Public Sub StartSeatsFourPlayers()
        Dim game = Open(Of Game)()
        Click(Btn(game, "startButton"))
        Assert.Equal({"Player 1", "Player 2", "Player 3", "Player 4"}, Seats(game).Select(Function(p) CStr(p.Name)))
        Assert.True(Btn(game, "dealButton").Enabled)
    End Sub

    <Fact>
    Public Sub DealGivesThirteenEachFromFiftyFourSortedByValue()
        Dim game = Dealt()
        For Each seat In Seats(game)
            Dim values = Items(seat.Hand).Select(Function(c) CInt(c.Value)).ToList()
            Assert.Equal(13, values.Count)
            ' Each hand must be in ascending order of card value.
            Assert.Equal(values.OrderBy(Function(v) v), values)
        Next
        ' The deck list still holds all 54 cards after the deal.
        Assert.Equal(54, Items(GetF(game, "deck")).Count)
        Assert.Equal(13, CardButtons(game).Count)
    End Sub

    <Fact>
    Public Sub SelectingACardTogglesIt()
        Dim game = Dealt()
        Dim card = CardButtons(game)(4)
        Click(card)
        Assert.Equal(Color.LightBlue, card.BackColor)
        Assert.Equal("Selected 1 card(s)", Status(game))
        Click(card)
        Assert.Equal(Color.White, card.BackColor)
        Assert.Empty(Items(GetF(game, "selectedCards")))
    End Sub

    <Fact>
    Public Sub PlayTakesTheSelectedCardsAndPassesTheTurn()
        Dim game = Dealt()
        Assert.Equal({"No Cards Selected|Please select at least one card to play."}, Boxes(Sub() Click(Btn(game, "playButton"))))
        ' Tags are the cards themselves, so the test can check that they left the hand.
        Dim played = {CardButtons(game)(0).Tag, CardButtons(game)(5).Tag}
        Play(game, 0, 5)
        Dim hand = Items(Seats(game)(0).Hand)
        Assert.Equal(11, hand.Count)
        Assert.DoesNotContain(played(0), hand)
        Assert.DoesNotContain(played(1), hand)
        Assert.Equal("Player 2's turn. Select cards to play.", Status(game))
        ' The panel now shows Player 2's hand, in hand order.
        Assert.Same(Items(Seats(game)(1).Hand)(0), CardButtons(game)(0).Tag)
    End Sub

    <Fact>
    Public Sub PlayingOutEndsTheRoundAndTheOthersCardsCountAgainstThem()
        Dim game = Dealt()
        ' Playing all thirteen cards at once empties Player 1's hand.
        Play(game, Enumerable.Range(0, 13).ToArray())
        Assert.Equal("Round complete! Click 'Score Round' to calculate scores.", Status(game))
        Assert.False(Btn(game, "playButton").Enabled)
        Dim left = Seats(game).Select(Function(p) Items(p.Hand).Sum(Function(c) CInt(c.Value))).ToList()
        Assert.Equal(0, left(0))
        Click(Btn(game, "scoreButton"))
        ' Each player scores minus the value of the cards still held, so Player 1 scores 0.
        Assert.Equal(left.Select(Function(v) -v), Seats(game).Select(Function(p) CInt(p.Score)))
        Assert.Equal(54, Items(GetF(game, "deck")).Count)
        Click(Btn(game, "dealButton"))
        Assert.All(Seats(game), Sub(p) Assert.Equal(13, Items(p.Hand).Count))
    End Sub

    <Fact>
    Public Sub ResetStartsAgain()
        Dim game = Dealt()
        Play(game, 0)
        ' Reset is pressed mid-round, after one play.
        Click(Btn(game, "resetButton"))
        Assert.Equal("Game reset. Click 'Start Game' to begin.", Status(game))
        Assert.True(Btn(game, "startButton").Enabled)
        Assert.False(Btn(game, "playButton").Enabled)
        Assert.Empty(CardButtons(game))
        Assert.All(Seats(game), Sub(p) Assert.Equal(0, CInt(p.Score)))
    End Sub

    <Fact>
    Public Sub ClosingAsksAndNoKeepsTheGameOpen()
        Dim game = Dealt()
        ' Answering No cancels the close, and the form stays visible.
        Assert.Equal({"Quit Game|Are you sure you want to quit?"}, Boxes(Sub() game.Close(), DialogResult.No))
        Assert.True(game.Visible)
        Boxes(Sub() game.Close(), DialogResult.Yes)
        Assert.False(game.Visible)
    End Sub
End Class
