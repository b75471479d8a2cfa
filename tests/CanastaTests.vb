Imports Xunit
Imports Game = Canasta.Form1

''' <summary>
''' Tests of the Canasta form, whose deck, hand, discard pile and melds are reached as late-bound
''' lists.
''' </summary>
Public Class CanastaTests
    Inherits GameTest

    ''' <summary>Puts the named cards (rank, taken from the draw pile) in the hand alone.</summary>
    Private Shared Sub SetHand(game As Game, ParamArray ranks() As String)
        ' Cards are moved out of the draw pile, so none is duplicated; First throws if no card of
        ' that rank is left.
        Dim deck = GetF(game, "deck"), hand = GetF(game, "playerHand")
        hand.Clear()
        For Each rank In ranks
            Dim card = Items(deck).First(Function(c) c.Rank = rank)
            deck.Remove(card)
            hand.Add(card)
        Next
        CallM(game, "UpdateDisplay")
    End Sub

    Private Shared Function HandButtons(game As Game) As List(Of Button)
        ' Hand buttons are found at any depth below the hand panel.
        Return AllOf(Of Button)(CType(GetF(game, "playerHandPanel"), Control))
    End Function

    <Fact>
    Public Sub StartDeals11AndOneUpFrom108()
        Dim game = Open(Of Game)()
        Assert.Equal(11, GetF(game, "playerHand").Count)
        Assert.Equal(1, GetF(game, "discardPile").Count)
        ' 108 less 11 in hand and 1 face up leaves 96.
        Assert.Equal(96, GetF(game, "deck").Count)
        Assert.Equal(11, HandButtons(game).Count)
    End Sub

    <Fact>
    Public Sub DrawButtonAndDeckButtonTakeTheTopCard()
        Dim game = Open(Of Game)()
        Dim deck = GetF(game, "deck"), hand = GetF(game, "playerHand")
        Dim top = deck(0), oldCard = HandButtons(game)(0)
        Click(Btn(game, "btnDraw"))
        Assert.Same(top, hand(11))
        ' A draw rebuilds the hand's buttons and disposes the old ones.
        Assert.True(oldCard.IsDisposed)
        top = deck(0)
        ' The draw pile panel holds exactly one button.
        Click(AllOf(Of Button)(CType(GetF(game, "drawPilePanel"), Control)).Single())
        Assert.Same(top, hand(12))
        Assert.Equal(94, deck.Count)
    End Sub

    <Fact>
    Public Sub TakeDiscardByButtonOrPileTakesTheWholePile()
        Dim game = Open(Of Game)()
        Dim pile = GetF(game, "discardPile"), hand = GetF(game, "playerHand")
        Dim top = pile(0)
        ' Taking the discard moves the whole pile, here just the face-up card, to the end of the
        ' hand.
        Click(Btn(game, "btnTakeDiscard"))
        Assert.Equal(0, pile.Count)
        Assert.Same(top, hand(11))
        For Each times In {1, 2}
            ' Buttons are fetched again each time because a discard rebuilds them.
            Click(HandButtons(game)(0))
            Click(Btn(game, "btnDiscard"))
        Next
        Assert.Equal(2, pile.Count)
        Click(AllOf(Of Button)(CType(GetF(game, "discardPilePanel"), Control)).Single())
        Assert.Equal(0, pile.Count)
        Assert.Equal(12, hand.Count)
    End Sub

    <Fact>
    Public Sub ClickSelectsYellowAndAgainDeselects()
        Dim game = Open(Of Game)()
        Dim card = HandButtons(game)(0)
        Dim before = card.BackColor
        Click(card)
        Assert.Equal(Color.Yellow, card.BackColor)
        Click(card)
        Assert.Equal(before, card.BackColor)
    End Sub

    <Fact>
    Public Sub MeldTakesThreeOfARankWithWildsAndRefusesOthers()
        Dim game = Open(Of Game)()
        ' Hand places: 0 "7", 1 "2", 2 "Joker", 3 "7", 4 "8", 5 "7".
        SetHand(game, "7", "2", "Joker", "7", "8", "7")
        Dim buttons = HandButtons(game)
        Click(buttons(0)) : Click(buttons(1))
        Assert.Equal({"|Select at least 3 cards for a meld!"}, Boxes(Sub() Click(Btn(game, "btnMeld"))))
        ' A 7, a 2 and the 8 are refused as a meld.
        Click(buttons(4))
        Assert.StartsWith("|Invalid meld!", Boxes(Sub() Click(Btn(game, "btnMeld"))).Single())
        ' Deselecting the 8 and adding the Joker and the other two 7s gives five cards: three 7s
        ' and two wilds.
        Click(buttons(4)) : Click(buttons(2)) : Click(buttons(3)) : Click(buttons(5))
        Click(Btn(game, "btnMeld"))
        Assert.Equal(5, GetF(game, "playerMelds")(0).Count)
        Dim meld = AllOf(Of Panel)(CType(GetF(game, "meldAreaPanel"), Control)).Single()
        ' Every meld button must fit inside the meld panel's width.
        Assert.All(AllOf(Of Button)(meld), Sub(b) Assert.True(b.Right <= meld.ClientSize.Width))
        Assert.Equal("8", Items(GetF(game, "playerHand")).Single().Rank)
    End Sub

    <Fact>
    Public Sub DiscardPutsTheFirstSelectedOnThePile()
        Dim game = Open(Of Game)()
        Assert.Equal({"|Select a card to discard!"}, Boxes(Sub() Click(Btn(game, "btnDiscard"))))
        Dim buttons = HandButtons(game)
        ' Only the first selected card, buttons(3), is discarded.
        Click(buttons(3)) : Click(buttons(5))
        Click(Btn(game, "btnDiscard"))
        Dim pile = GetF(game, "discardPile")
        ' It lands above the face-up card at index 0.
        Assert.Same(buttons(3).Tag, pile(1))
        Assert.Equal(10, GetF(game, "playerHand").Count)
    End Sub

    <Fact>
    Public Sub ClosingScoresMeldsForAndHandAgainst()
        Dim game = Open(Of Game)()
        SetHand(game, "K", "K", "2", "A", "Joker")
        Dim buttons = HandButtons(game)
        Click(buttons(0)) : Click(buttons(1)) : Click(buttons(2))
        ' Places 0 to 2 are K, K and 2, leaving the ace and the Joker in hand.
        Click(Btn(game, "btnMeld"))
        ' Melded K 10 + K 10 + 2 20 = 40; left in hand A 20 + Joker 50 = 70.
        Assert.Equal({"Canasta|Game Over! Final Score: -30"}, Boxes(Sub() game.Close()))
    End Sub
End Class
