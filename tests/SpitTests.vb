Imports Xunit
Imports Game = Spit.Form1

Public Class SpitTests
    Inherits GameTest

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "lblStatus"), Label).Text
    End Function

    Private Shared Function Hand(game As Game, player As Integer) As List(Of Integer)
        ' The list is the game's own field, not a copy, so clearing or filling it changes the game
        ' directly.
        Return CType(GetF(game, $"player{player}Hand"), List(Of Integer))
    End Function

    Private Shared Function Piles(game As Game) As List(Of Integer)()
        Return CType(GetF(game, "centerPiles"), List(Of Integer)())
    End Function

    ''' <summary>
    ''' New game, deal and spit are pressed in that order, which leaves both piles started and a
    ''' turn ready to play.
    ''' </summary>
    Private Function Spat() As Game
        Dim game = Open(Of Game)()
        Click(Btn(game, "btnNewGame"))
        Click(Btn(game, "btnDeal"))
        Click(Btn(game, "btnSpit"))
        Return game
    End Function

    ''' <summary>Clicks the card (1 to 52) in the player's row; every card there must be in view.</summary>
    Private Shared Sub ClickCard(game As Game, player As Integer, card As Integer)
        ' Before clicking, every card panel in the row must lie inside the row's display
        ' rectangle, so a card pushed out of view fails the test. The clicked panel is the one
        ' whose Tag equals the card number.
        Dim row = CType(GetF(game, $"pnlPlayer{player}"), Panel)
        Assert.All(row.Controls.OfType(Of Panel), Sub(p) Assert.True(row.DisplayRectangle.Contains(p.Bounds)))
        Click(row.Controls.OfType(Of Panel).Single(Function(p) CInt(p.Tag) = card))
    End Sub

    ''' <summary>Sets the hands and the two piles' tops, then redraws.</summary>
    Private Shared Sub SetTable(game As Game, first() As Integer, second() As Integer, pile1 As Integer, pile2 As Integer)
        ' Hands and piles are refilled in place, and each pile gets a single card that becomes its
        ' top. UpdateGame then redraws the table from these lists.
        Hand(game, 1).Clear() : Hand(game, 1).AddRange(first)
        Hand(game, 2).Clear() : Hand(game, 2).AddRange(second)
        Piles(game)(0).Clear() : Piles(game)(0).Add(pile1)
        Piles(game)(1).Clear() : Piles(game)(1).Add(pile2)
        CallM(game, "UpdateGame")
    End Sub

    <Fact>
    Public Sub NewGameGivesTwentySixEach()
        Dim game = Open(Of Game)()
        Click(Btn(game, "btnNewGame"))
        Assert.Equal(26, Hand(game, 1).Count)
        Assert.Equal(26, Hand(game, 2).Count)
        ' Union drops duplicates, so a count of 52 means the two hands share no card.
        Assert.Equal(52, Hand(game, 1).Union(Hand(game, 2)).Count())
        Assert.True(Btn(game, "btnDeal").Enabled)
    End Sub

    <Fact>
    Public Sub DealClearsTheCenterPilesAndSpitStartsEachWithAFirstCard()
        Dim game = Open(Of Game)()
        Click(Btn(game, "btnNewGame"))
        ' A stray card in pile 0 shows that Deal clears the centre piles.
        Piles(game)(0).Add(7)
        Click(Btn(game, "btnDeal"))
        Assert.Empty(Piles(game)(0))
        ' Spit moves the first card of each hand onto that hand's pile, so these two cards are
        ' read before the click.
        Dim first1 = Hand(game, 1)(0), first2 = Hand(game, 2)(0)
        Click(Btn(game, "btnSpit"))
        Assert.Equal({first1}, Piles(game)(0))
        Assert.Equal({first2}, Piles(game)(1))
        Assert.Equal(25, Hand(game, 1).Count)
    End Sub

    <Fact>
    Public Sub ACardOneRankFromAPileIsPlayedAndTheTurnSwitches()
        Dim game = Spat()
        ' 5♠ and 9♠ against 4♠ and 7♥; the second holds A♥ (14) against a king.
        SetTable(game, {5, 9}, {14, 30}, 4, 20)
        ' Player 2 clicks out of turn and the hand stays unchanged.
        ClickCard(game, 2, 14)
        Assert.Equal({14, 30}, Hand(game, 2))
        ' 9 is not one away from 4 or from 20, so the play is refused with a status message.
        ClickCard(game, 1, 9)
        Assert.Equal("Invalid move! Try another card.", Status(game))
        ' This panel is kept to show that a valid play rebuilds player 1's row and disposes the
        ' old card controls.
        Dim oldCard = CType(GetF(game, "pnlPlayer1"), Panel).Controls(0)
        ClickCard(game, 1, 5)
        Assert.Equal({4, 5}, Piles(game)(0))
        Assert.True(oldCard.IsDisposed)
        Assert.Equal(2, CInt(GetF(game, "currentPlayer")))
        ' With 13 on top of pile 0, player 2's 14 is accepted and the turn passes back to player
        ' 1.
        Piles(game)(0).Add(13)
        ClickCard(game, 2, 14)
        Assert.Equal(14, Piles(game)(0).Last())
        Assert.Equal(1, CInt(GetF(game, "currentPlayer")))
    End Sub

    <Fact>
    Public Sub AStuckTurnOffersSpitAndAGameIsPlayedToItsWinner()
        Dim game = Spat()
        ' With pile tops 1 and 20, neither player's cards can play, so Spit must be enabled.
        SetTable(game, {5, 9}, {14, 30}, 1, 20)
        Assert.True(Btn(game, "btnSpit").Enabled)
        ' A later Spit! hands the stuck turn to the other player.
        Click(Btn(game, "btnSpit"))
        Assert.Equal(2, CInt(GetF(game, "currentPlayer")))
        For Each button In {"btnNewGame", "btnDeal", "btnSpit"}
            Click(Btn(game, button))
        Next
        ' The loop is capped at 500 turns. Each pass presses Spit if it is enabled, or else plays
        ' the current player's first card that IsValidPlay accepts on any pile top. If no such
        ' card exists, First throws and the test fails.
        For turn = 1 To 500
            If Status(game).EndsWith("wins!") Then Exit For
            If Btn(game, "btnSpit").Enabled Then
                Click(Btn(game, "btnSpit"))
                Continue For
            End If
            Dim player = CInt(GetF(game, "currentPlayer"))
            ClickCard(game, player, Hand(game, player).First(Function(c) Piles(game).Any(Function(p) CBool(CallM(game, "IsValidPlay", p.Last(), c)))))
        Next
        Assert.Matches("^Player [12] wins!$", Status(game))
        ' The winner is whoever emptied their hand, so one of the counts must be zero.
        Assert.Contains(0, {Hand(game, 1).Count, Hand(game, 2).Count})
    End Sub
End Class
