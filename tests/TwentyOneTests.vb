Imports Xunit
Imports _21
Imports Game = _21.Form1

Public Class TwentyOneTests
    Inherits GameTest

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "lblGameStatus"), Label).Text
    End Function

    Private Shared Function Cards(ParamArray values() As String) As IEnumerable(Of Card)
        ' All cards are spades because only the value matters to the score.
        Return values.Select(Function(v) New Card("♠", v))
    End Function

    ''' <summary>Sets both hands and the next cards of the deck.</summary>
    Private Shared Sub SetTable(game As Game, player() As String, dealer() As String, ParamArray nextCards() As String)
        ' Both hands are emptied and refilled, and the given cards go to the front of the deck.
        ' Hit and Stand in these tests then draw them in the order listed.
        For Each side In {"playerCards", "dealerCards"}
            CType(GetF(game, side), List(Of Card)).Clear()
        Next
        CType(GetF(game, "playerCards"), List(Of Card)).AddRange(Cards(player))
        CType(GetF(game, "dealerCards"), List(Of Card)).AddRange(Cards(dealer))
        CType(GetF(game, "deck"), List(Of Card)).InsertRange(0, Cards(nextCards))
        ' UpdateScores recomputes the scores from the lists just set.
        CallM(game, "UpdateScores")
    End Sub

    <Fact>
    Public Sub StartAndNewGameDealTwoEach()
        Dim game = Open(Of Game)()
        Assert.Equal(2, CType(GetF(game, "playerCards"), List(Of Card)).Count)
        Assert.Equal(2, CType(GetF(game, "dealerCards"), List(Of Card)).Count)
        ' Two cards each leave 52 − 4 = 48 in the deck.
        Assert.Equal(48, CType(GetF(game, "deck"), List(Of Card)).Count)
        Click(Btn(game, "btnHit"))
        Click(Btn(game, "btnNewGame"))
        Assert.Equal(2, CType(GetF(game, "playerCards"), List(Of Card)).Count)
        Assert.Equal(2, CType(GetF(game, "pnlPlayerCards"), Panel).Controls.Count)
        Assert.Equal("Your turn. Hit or Stand?", Status(game))
    End Sub

    <Fact>
    Public Sub HitCountsAcesAsOneWhileOverTwentyOne()
        Dim game = Open(Of Game)()
        ' A and 9 make 20. Drawing an ace gives 11 + 9 + 11 = 31, so one ace drops to 1 for a
        ' score of 21. Drawing a king gives 1 + 9 + 1 + 10 = 21. At 21 Hit stays enabled.
        SetTable(game, {"A", "9"}, {"10", "7"}, "A", "K")
        Click(Btn(game, "btnHit"))
        Assert.Equal(21, CInt(GetF(game, "currentPlayerScore")))
        Click(Btn(game, "btnHit"))
        Assert.Equal(21, CInt(GetF(game, "currentPlayerScore")))
        Assert.Equal("Score: 21", CType(GetF(game, "lblPlayerScore"), Label).Text)
        Assert.True(Btn(game, "btnHit").Enabled)
    End Sub

    <Fact>
    Public Sub ABustEndsTheHandAndTurnsTheButtonsOff()
        Dim game = Open(Of Game)()
        ' K and 9 make 19, and drawing the 5 gives 24, which is over 21.
        SetTable(game, {"K", "9"}, {"10", "7"}, "5")
        Click(Btn(game, "btnHit"))
        Assert.Equal("BUST! You went over 21. Dealer wins!", Status(game))
        Assert.False(Btn(game, "btnHit").Enabled)
        Assert.False(Btn(game, "btnStand").Enabled)
    End Sub

    <Fact>
    Public Sub StandLetsTheDealerDrawToSeventeenThenDecides()
        Dim game = Open(Of Game)()
        ' The dealer's 10 and 2 make 12. Drawing the 3 gives 15 and drawing the 5 gives 20, which
        ' is at least 17, so the dealer stops with four cards and the 9 stays in the deck. 20
        ' beats the player's 19.
        SetTable(game, {"K", "9"}, {"10", "2"}, "3", "5", "9")
        Click(Btn(game, "btnStand"))
        Assert.Equal(4, CType(GetF(game, "dealerCards"), List(Of Card)).Count)
        Assert.Equal("Dealer wins! Dealer score is higher.", Status(game))
        Assert.False(Btn(game, "btnStand").Enabled)
        ' Each pair holds a dealer hand and the status expected after Stand. For the push the
        ' player holds K and 7 for 17 against the dealer's 17; otherwise the player holds 19. The
        ' dealer's 10 and 6 make 16 and draw the inserted king to reach 26, while 9 and 8 stand at
        ' 17 below 19.
        For Each hand In {({"10", "7"}, "Push! It's a tie."), ({"10", "6"}, "Dealer busts! You win!"), ({"9", "8"}, "You win! Your score is higher.")}
            Click(Btn(game, "btnNewGame"))
            SetTable(game, {"K", If(hand.Item2 = "Push! It's a tie.", "7", "9")}, hand.Item1, "K")
            Click(Btn(game, "btnStand"))
            Assert.Equal(hand.Item2, Status(game))
        Next
    End Sub
End Class
