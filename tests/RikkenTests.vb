Imports Xunit
Imports Rikken
Imports Game = Rikken.Form1

Public Class RikkenTests
    Inherits GameTest

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "lblStatus"), Label).Text
    End Function

    ''' <summary>The card buttons shown, on the panel of the player on turn alone.</summary>
    Private Shared Function CardButtons(game As Game, seat As Integer) As List(Of Button)
        ' Only buttons whose names start "cardBtn_" are cards; other buttons on the panel are left
        ' out.
        Return AllOf(Of Button)(CType(GetF(game, "playerPanels"), List(Of Panel))(seat)).Where(Function(b) b.Name.StartsWith("cardBtn_")).ToList()
    End Function

    Private Shared Function TrickPanel(game As Game) As Panel
        ' The trick panel is found by its location; Single throws unless exactly one panel sits
        ' there.
        Return game.Controls.OfType(Of Panel).Single(Function(p) p.Location = New Point(400, 250))
    End Function

    Private Function Dealt() As Game
        Dim game = Open(Of Game)()
        Click(Btn(game, "btnStartGame"))
        Click(Btn(game, "btnDealCards"))
        Return game
    End Function

    <Fact>
    Public Sub StartGameResetsAndEnablesDeal()
        Dim game = Dealt()
        ' A score and a played card are set up before the restart, so each must be seen to be
        ' cleared.
        CType(GetF(game, "players"), List(Of Player))(1).Score = 30
        Click(CardButtons(game, 0)(0))
        Click(Btn(game, "btnPlayCard"))
        Click(Btn(game, "btnStartGame"))
        ' The trick panel's only label must read 0 cards, so the played card's label is gone.
        Assert.Equal("Current Trick (0 cards)", AllOf(Of Label)(TrickPanel(game)).Single().Text)
        Assert.Equal(32, CType(GetF(game, "deck"), List(Of Card)).Count)
        ' One sum checks score and hand together: the 30 set above or any held card would make it
        ' nonzero.
        Assert.All(CType(GetF(game, "players"), List(Of Player)), Sub(p) Assert.Equal(0, p.Score + p.Hand.Count))
        Assert.Empty(CType(GetF(game, "trickCards"), List(Of Card)))
        Assert.True(Btn(game, "btnDealCards").Enabled)
    End Sub

    <Fact>
    Public Sub DealGivesEightToEachOfFour()
        Dim game = Dealt()
        ' Four hands of 8 take all 32 cards, leaving the deck empty.
        Assert.All(CType(GetF(game, "players"), List(Of Player)), Sub(p) Assert.Equal(8, p.Hand.Count))
        Assert.Empty(CType(GetF(game, "deck"), List(Of Card)))
        Assert.False(Btn(game, "btnDealCards").Enabled)
    End Sub

    <Fact>
    Public Sub SelectHighlightsAndNamesTheCard()
        Dim game = Dealt()
        Dim card = CardButtons(game, 0)(5)
        Click(card)
        Assert.Equal(Color.Yellow, card.BackColor)
        Dim hand = CType(GetF(game, "players"), List(Of Player))(0).Hand
        Assert.Equal("Selected: " & hand(5).ToString() & " - Click 'Play Selected Card'", Status(game))
    End Sub

    <Fact>
    Public Sub PlayNeedsASelectionThenTheCardJoinsTheTrickAndTheTurnPasses()
        Dim game = Dealt()
        ' With nothing selected, Play shows this one box and plays no card.
        Assert.Equal({"No Card Selected|Please select a card first!"}, Boxes(Sub() Click(Btn(game, "btnPlayCard"))))
        ' Button 7 stands for hand card 7; the trick must then hold that same object.
        Dim card = CType(GetF(game, "players"), List(Of Player))(0).Hand(7)
        Click(CardButtons(game, 0)(7))
        Click(Btn(game, "btnPlayCard"))
        Assert.Same(card, CType(GetF(game, "trickCards"), List(Of Card)).Single())
        Assert.Equal("Player 2's turn", Status(game))
        ' The turn passes, so seat 0's panel shows no card buttons and seat 1's shows its 8.
        Assert.Empty(CardButtons(game, 0))
        Assert.Equal(8, CardButtons(game, 1).Count)
    End Sub

    <Fact>
    Public Sub ThirtyTwoPlaysOfTheNamedCardsEndTheRound()
        Dim game = Dealt()
        Dim players = CType(GetF(game, "players"), List(Of Player))
        ' 32 plays are all 8 cards of 4 players; the turn is taken to go round in seat order, so
        ' the seat is the play number Mod 4.
        For play = 0 To 31
            Dim seat = play Mod 4
            Dim buttons = CardButtons(game, seat)
            Dim panel = CType(GetF(game, "playerPanels"), List(Of Panel))(seat)
            Assert.All(buttons, Sub(b) Assert.True(panel.DisplayRectangle.Contains(b.Bounds)))
            ' The last button stands for the last card in the hand.
            Dim card = players(seat).Hand.Last()
            Click(buttons.Last())
            Assert.Contains(card.ToString(), Status(game))
            Click(Btn(game, "btnPlayCard"))
            Assert.Same(card, CType(GetF(game, "trickCards"), List(Of Card)).Last())
            Dim shown = AllOf(Of Label)(TrickPanel(game))
            ' The panel holds a heading plus one label per card of the current trick: at play 3
            ' that is 1 + 4 = 5, and at play 4 a new trick starts with 2.
            Assert.Equal(play Mod 4 + 2, shown.Count)
            ' Every label's right edge must stay within the panel's client width, so no card text
            ' runs off it.
            Assert.All(shown, Sub(l) Assert.True(l.Right <= TrickPanel(game).ClientSize.Width))
        Next
        Assert.Equal("Round over! Click 'Start Game' to play again.", Status(game))
        Assert.True(Btn(game, "btnStartGame").Enabled)
        Assert.False(Btn(game, "btnPlayCard").Enabled)
    End Sub
End Class
