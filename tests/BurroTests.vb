Imports Xunit
Imports Burro
Imports Game = Burro.Form1

''' <summary>
''' Tests of the Burro form, whose rules and piles are held in the BurroGame object in its game
''' field.
''' </summary>
Public Class BurroTests
    Inherits GameTest

    Private Shared Function Rules(game As Game) As BurroGame
        Return CType(GetF(game, "game"), BurroGame)
    End Function

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "lblStatus"), Label).Text
    End Function

    Private Shared Function Pile(game As Game, name As String) As List(Of Card)
        Return CType(GetF(Rules(game), name), List(Of Card))
    End Function

    ''' <summary>
    ''' The suit is the last character and the rank the rest, so "10♠" gives rank "10" and suit "♠".
    ''' </summary>
    Private Shared Function Cards(ParamArray names() As String) As IEnumerable(Of Card)
        Return names.Select(Function(n) New Card(n.Substring(n.Length - 1), n.Substring(0, n.Length - 1), 0))
    End Function

    ''' <summary>Sets your hand and the pile's top card ("5♠"), as a play would leave them.</summary>
    Private Shared Sub SetTable(game As Game, top As String, ParamArray hand() As String)
        Rules(game).PlayerHand.Clear()
        Rules(game).PlayerHand.AddRange(Cards(hand))
        ' The top card is added on top of the discards already there, and the current suit and
        ' rank are set to match it.
        Pile(game, "discardPile").Add(Cards(top).Single())
        SetF(Rules(game), "currentSuit", top.Substring(top.Length - 1))
        SetF(Rules(game), "currentRank", top.Substring(0, top.Length - 1))
        ' UpdateDisplay rebuilds the hand's card controls from the new hand.
        CallM(game, "UpdateDisplay")
    End Sub

    ''' <summary>Clicks your card at the place; every card of the hand must lie in view.</summary>
    Private Shared Sub ClickCard(game As Game, place As Integer)
        Dim hand = CType(GetF(game, "pnlPlayerHand"), Panel)
        Assert.All(hand.Controls.OfType(Of CardControl), Sub(c) Assert.True(hand.DisplayRectangle.Contains(c.Bounds)))
        ' Each card control's Tag is its place in the hand.
        Click(hand.Controls.OfType(Of CardControl).Single(Function(c) CInt(c.Tag) = place))
    End Sub

    <Fact>
    Public Sub StartAndNewGameDealSevenAndOneUp()
        Dim game = Open(Of Game)()
        Dim first = Rules(game)
        Assert.Equal(7, first.PlayerHand.Count)
        Assert.Equal(1, first.DiscardCount)
        ' 52 less 7 in hand and 1 face up leaves 44.
        Assert.Equal(44, first.DeckCount)
        Click(Btn(game, "btnNewGame"))
        ' New Game replaces the rules object instead of resetting it.
        Assert.NotSame(first, Rules(game))
        Assert.Equal(7, Rules(game).PlayerHand.Count)
        Assert.Equal("Your turn! Play a card or draw from the deck.", Status(game))
    End Sub

    <Fact>
    Public Sub APlayMustMatchSuitOrRankAndAnEightChangesTheSuit()
        Dim game = Open(Of Game)()
        SetTable(game, "5♠", "9♣", "5♥", "8♦", "K♣", "2♥")
        ' 9♣ matches neither the ♠ suit nor the rank 5.
        ClickCard(game, 0)
        Assert.Equal("Invalid move! Cannot play 9 of ♣. Must match ♠ or 5 or play an 8.", Status(game))
        Dim oldCard = CType(GetF(game, "playerCards"), List(Of CardControl))(0)
        ' After 5♥ leaves place 1, 8♦ moves into it; after the eight, K♣ is at place 1 and matches
        ' the new suit ♣.
        ClickCard(game, 1)
        Assert.True(oldCard.IsDisposed)
        Assert.Equal("Card played: 5 of ♥", Status(game))
        ClickCard(game, 1)
        Assert.Equal("Eight played! Suit changed to ♣", Status(game))
        ClickCard(game, 1)
        Assert.Equal({"9♣", "2♥"}, Rules(game).PlayerHand.Select(Function(c) c.Rank & c.Suit))
    End Sub

    <Fact>
    Public Sub DrawingTakesTheTopAndAnEmptyDeckReshufflesTheDiscardsUnderTheTop()
        Dim game = Open(Of Game)()
        ' Index 0 of the deck list is its top.
        Dim top = Pile(game, "deck")(0)
        Click(Btn(game, "btnDrawCard"))
        Assert.Same(top, Rules(game).PlayerHand(7))
        top = Pile(game, "deck")(0)
        ' Clicking the deck picture draws as well.
        Click(CType(GetF(game, "deckCard"), Control))
        Assert.Same(top, Rules(game).PlayerHand(8))
        SetTable(game, "5♠", "9♣")
        Pile(game, "deck").Clear()
        ' With the deck empty, the draw reshuffles the discards under the top; here the only one
        ' is the original face-up card, so that card is drawn.
        Dim pileTop = Rules(game).TopDiscardCard, under = Pile(game, "discardPile")(0)
        Click(CType(GetF(game, "deckCard"), Control))
        Assert.Equal("Card drawn. Your turn!", Status(game))
        Assert.Same(under, Rules(game).PlayerHand(1))
        Assert.Equal({pileTop}, Pile(game, "discardPile"))
    End Sub

    <Fact>
    Public Sub EveryCardOfALongHandCanBePlayed()
        Dim game = Open(Of Game)()
        ' A twelve-card hand; A♠ at place 11 matches ♠, so the last card must be in view and
        ' playable.
        SetTable(game, "5♠", "9♣", "2♥", "3♥", "4♥", "6♥", "7♥", "9♥", "10♥", "J♥", "Q♥", "K♥", "A♠")
        ClickCard(game, 11)
        Assert.Equal("Card played: A of ♠", Status(game))
        Assert.Equal(11, Rules(game).PlayerHand.Count)
    End Sub

    <Fact>
    Public Sub GameOverAsksForANewGame()
        Dim game = Open(Of Game)()
        SetTable(game, "5♠", "6♠")
        ' Answering No leaves the finished game in place; the Yes below starts a new deal of
        ' seven.
        Dim shown = Boxes(Sub() ClickCard(game, 0), DialogResult.No)
        Assert.Equal({"Game Finished|Game Over! Card played: 6 of ♠" & vbCrLf & "Start a new game?"}, shown)
        Assert.Empty(Rules(game).PlayerHand)
        SetTable(game, "5♠", "6♠")
        Boxes(Sub() ClickCard(game, 0), DialogResult.Yes)
        Assert.Equal(7, Rules(game).PlayerHand.Count)
        ' An empty deck ends nothing while discards under the top can be reshuffled.
        SetTable(game, "5♠", "6♠", "7♣")
        Pile(game, "deck").Clear()
        Assert.Empty(Boxes(Sub() ClickCard(game, 0)))
    End Sub

    <Fact>
    Public Sub QuitCloses()
        Dim game = Open(Of Game)()
        Click(Btn(game, "btnQuit"))
        ' Quit leaves the form no longer visible.
        Assert.False(game.Visible)
    End Sub
End Class
