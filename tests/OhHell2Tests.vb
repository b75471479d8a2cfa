Imports Xunit
Imports OhHell2
Imports Game = OhHell2.Form1

Public Class OhHell2Tests
    Inherits GameTest

    ''' <summary>New Game, then Deal Cards for the round.</summary>
    Private Function Deal(Optional round As Integer = 1) As Game
        ' The round is set after New Game and before Deal; round N deals N cards to each seat.
        Dim game = Open(Of Game)()
        Click(Btn(game, "btnNewGame"))
        SetF(game, "currentRound", round)
        Click(Btn(game, "btnDeal"))
        Return game
    End Function

    ''' <summary>Gives each seat the cards (rank, suit index pairs) and the trump suit.</summary>
    Private Shared Sub SetHands(game As Game, trump As Integer, ParamArray hands()() As Integer)
        ' Each hand is a flat list of pairs: rank 0 is the ace and 12 the king; suits 0 to 3 are ♥
        ' ♦ ♣ ♠, the order the trump label uses.
        Dim players = CType(GetF(game, "players"), List(Of Player))
        For seat = 0 To 3
            players(seat).Hand.Clear()
            For i = 0 To hands(seat).Length - 1 Step 2
                players(seat).Hand.Add(New Card(hands(seat)(i), hands(seat)(i + 1)))
            Next
        Next
        SetF(game, "trumpSuit", trump)
        ' Only seat 0's buttons are redrawn, so the buttons show the hand just set.
        CallM(game, "DisplayPlayerCards", 0)
    End Sub

    Private Shared Function Bid(game As Game, ParamArray bids() As String) As List(Of String)
        Dim boxes = CType(GetF(game, "bidTextBoxes"), List(Of TextBox))
        For i = 0 To 3
            boxes(i).Text = bids(i)
        Next
        ' Each message box shown during the click is returned as "title|text" and answered No; an
        ' empty list means the bids were accepted.
        Return Helpers.Boxes(Sub() Click(Btn(game, "btnStartBidding")), DialogResult.No)
    End Function

    ''' <summary>The card buttons that can be clicked now.</summary>
    Private Shared Function Playable(game As Game) As List(Of Button)
        ' Card buttons are rebuilt as play goes on, so disposed ones are skipped; an enabled
        ' button is a card that may be played now.
        Return CType(GetF(game, "cardButtons"), List(Of Button)).Where(Function(b) Not b.IsDisposed AndAlso b.Enabled).ToList()
    End Function

    ''' <summary>The player on turn clicks a card, the first or the one with the text; all can be reached.</summary>
    Private Shared Sub Play(game As Game, Optional text As String = Nothing)
        ' Every playable button must lie inside its parent's display area, so no card is cut off.
        Assert.All(Playable(game), Sub(b) Assert.True(b.Parent.DisplayRectangle.Contains(b.Bounds)))
        Click(Playable(game).First(Function(b) text Is Nothing OrElse b.Text = text))
    End Sub

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "lblStatus"), Label).Text
    End Function

    <Fact>
    Public Sub NewGameSeatsFourPlayersAtZero()
        Dim game = Open(Of Game)()
        ' The score is set to 12 first so the check below shows that New Game resets it.
        CType(GetF(game, "players"), List(Of Player))(0).Score = 12
        Click(Btn(game, "btnNewGame"))
        Dim players = CType(GetF(game, "players"), List(Of Player))
        Assert.Equal({"Player 1", "Player 2", "Player 3", "Player 4"}, players.Select(Function(p) p.Name))
        Assert.All(players, Sub(p) Assert.Equal(0, p.Score))
        Assert.True(Btn(game, "btnDeal").Enabled)
    End Sub

    <Fact>
    Public Sub DealGivesRoundCardsEachSortedAndShowsTrump()
        Dim game = Deal(5)
        Dim players = CType(GetF(game, "players"), List(Of Player))
        Assert.All(players, Sub(p) Assert.Equal(5, p.Hand.Count))
        ' The hand's order must equal its order by GetSortValue.
        Assert.All(players, Sub(p) Assert.Equal(p.Hand.OrderBy(Function(c) c.GetSortValue()), p.Hand))
        Dim deck = CType(GetF(game, "deck"), List(Of Card))
        ' Round 5 deals 4 × 5 = 20 of 52 cards, leaving 32; the trump is the suit of the deck's
        ' card at index 0.
        Assert.Equal(32, deck.Count)
        Assert.Equal("Trump: " & {"♥", "♦", "♣", "♠"}(deck(0).Suit), CType(GetF(game, "lblTrump"), Label).Text)
        Assert.Equal("Bidding Phase - Enter your bids", Status(game))
    End Sub

    <Fact>
    Public Sub BidsAreCheckedOnceAndNoKeepsBiddingOpen()
        Dim game = Deal()
        ' A card clicked before the bids are in is not played.
        Click(CType(GetF(game, "cardButtons"), List(Of Button))(0))
        Assert.Single(CType(GetF(game, "players"), List(Of Player))(0).Hand)
        ' The checks come in order: empty bid, not a number, out of range 0 to the round's cards,
        ' then the total; each call shows one box.
        Assert.Equal({"Bid Required|Player 1 must enter a bid!"}, Bid(game, "", "0", "0", "0"))
        Assert.Equal({"Invalid Bid|Please enter a valid number for bid"}, Bid(game, "0", "x", "0", "0"))
        Assert.Equal({"Invalid Bid|Bid must be between 0 and 1"}, Bid(game, "0", "0", "2", "0"))
        ' 0 + 0 + 0 + 1 = 1 equals the one card dealt, so a warning comes up; answering No leaves
        ' play disabled and the bid boxes shown.
        Assert.StartsWith("Warning|Total bids (1) equals cards in round (1).", Bid(game, "0", "0", "0", "1").Single())
        Assert.False(Btn(game, "btnPlayCard").Enabled)
        Assert.All(CType(GetF(game, "bidTextBoxes"), List(Of TextBox)), Sub(t) Assert.True(t.Visible))
        ' A total of 0 differs from 1, so no box comes up and play begins.
        Assert.Empty(Bid(game, "0", "0", "0", "0"))
        Assert.Equal("Playing Phase - Player 1's turn to lead", Status(game))
        ' Four plays make the one trick of round 1, which ends the round.
        For played = 1 To 4
            Play(game)
        Next
        Assert.StartsWith("Round 1 complete!", Status(game))
    End Sub

    <Fact>
    Public Sub OnlyThePlayerOnTurnPlaysCardsStillHeldAndFourMakeATrick()
        Dim game = Deal(2)
        Bid(game, "0", "0", "1", "0")
        Dim players = CType(GetF(game, "players"), List(Of Player))
        For played = 1 To 8
            Dim seat = CInt(GetF(game, "currentPlayerIndex"))
            ' The playable buttons must be exactly the cards of the seat on turn.
            Assert.Equal(players(seat).Hand.Select(Function(c) c.ToString()).OrderBy(Function(t) t), Playable(game).Select(Function(b) b.Text).OrderBy(Function(t) t))
            Play(game)
            ' The trick list is emptied after its fourth card, so its count is the plays Mod 4.
            Assert.Equal(played Mod 4, CType(GetF(game, "trickCards"), List(Of Card)).Count)
        Next
        Assert.All(players, Sub(p) Assert.Empty(p.Hand))
    End Sub

    <Fact>
    Public Sub TrumpOrTheBestSuitsHigherCardWinsTheWinnerLeadsAndTheRoundIsScored()
        Dim game = Deal(2)
        ' Trump spades. Trick 1: 5♥ K♥ 2♠ A♥, the trump wins; trick 2: 3♣ 4♣ A♣ K♦, the ace.
        SetHands(game, 3, {4, 0, 0, 2}, {12, 0, 12, 1}, {1, 3, 2, 2}, {0, 0, 3, 2})
        Bid(game, "0", "0", "1", "0")
        For Each card In {"5♥", "K♥", "2♠", "A♥"}
            Play(game, card)
        Next
        ' tricksWon is keyed by seat: Player 3 (seat 2) won with the only trump and leads next.
        Assert.Equal(1, CType(GetF(game, "tricksWon"), Dictionary(Of Integer, Integer))(2))
        Assert.Equal("Playing Phase - Player 3's turn to lead", Status(game))
        ' Clubs were led: K♦ follows no suit and cannot win, and the ace wins for seat 0.
        For Each card In {"3♣", "4♣", "A♣", "K♦"}
            Play(game, card)
        Next
        ' Bid made: 10 + tricks; missed: minus the difference. Then the next round deals.
        Assert.Equal({-1, 10, 11, 10}, CType(GetF(game, "players"), List(Of Player)).Select(Function(p) p.Score))
        Assert.Equal("Round 2 complete! Click 'Deal Cards' for next round.", Status(game))
        Click(Btn(game, "btnDeal"))
        ' The next deal is round 3, so three cards each.
        Assert.All(CType(GetF(game, "players"), List(Of Player)), Sub(p) Assert.Equal(3, p.Hand.Count))
    End Sub

    <Fact>
    Public Sub GameIsOverAfterRoundThirteen()
        Dim game = Open(Of Game)()
        ' Round 13 deals every card, so no trump is left over from an earlier round.
        SetF(game, "trumpSuit", 2)
        Click(Btn(game, "btnNewGame"))
        SetF(game, "currentRound", 13)
        Click(Btn(game, "btnDeal"))
        Assert.Equal(-1, CInt(GetF(game, "trumpSuit")))
        Assert.Equal("Trump: None", CType(GetF(game, "lblTrump"), Label).Text)
        ' Bids total 14, not 13, so no warning; 52 plays are 13 tricks.
        Bid(game, "13", "0", "1", "0")
        For played = 1 To 52
            Play(game)
        Next
        Assert.StartsWith("Game Over! Final Scores: Player 1: ", Status(game))
        Assert.False(Btn(game, "btnDeal").Enabled)
    End Sub
End Class
