Imports Xunit
Imports Game = Bonken.Form1

''' <summary>
''' Tests of the Bonken form: a game of asking the other seats for a rank, with three computer seats
''' run by a timer.
''' </summary>
Public Class BonkenTests
    Inherits GameTest

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "statusLabel"), Label).Text
    End Function

    ''' <summary>
    ''' Seats, hands and cards come back as Object lists, so their Rank, Suit, Hand, Sets and Score
    ''' are reached late-bound.
    ''' </summary>
    Private Shared Function Seats(game As Game) As List(Of Object)
        Return Items(GetF(game, "players"))
    End Function

    ''' <summary>
    ''' Each card's name is its rank and suit with a space, e.g. "5 Hearts".
    ''' </summary>
    Private Shared Function Names(hand As Object) As String()
        Return Items(hand).Select(Function(c) CStr(c.Rank & " " & c.Suit)).ToArray()
    End Function

    ''' <summary>Starts a game, then gives each seat the named cards ("5 Hearts"), the rest in the deck.</summary>
    Private Function Started(ParamArray hands()() As String) As Game
        Dim game = Open(Of Game)()
        Click(Btn(game, "startButton"))
        ' With no hands given, the random deal stands.
        If hands.Length = 0 Then Return game
        Dim deck = GetF(game, "deck")
        ' Every hand goes back into the deck first, so the named cards can then be taken out of it
        ' and the rest stay in the deck.
        For Each seat In Seats(game)
            For Each card In Items(seat.Hand)
                deck.Add(card)
            Next
            seat.Hand.Clear()
        Next
        For i = 0 To 3
            For Each name In hands(i)
                ' First throws if a named card is not in the deck, for instance when the same card
                ' is named twice.
                Dim card = Items(deck).First(Function(c) c.Rank & " " & c.Suit = name)
                deck.Remove(card)
                Seats(game)(i).Hand.Add(card)
            Next
        Next
        ' UpdateUI rebuilds the card buttons from the new hands.
        CallM(game, "UpdateUI")
        Return game
    End Function

    Private Shared Sub AskFor(game As Game, card As String)
        ' Stopping turnTimer keeps the computer seats from moving while the test checks the
        ' result.
        Click(CType(GetF(game, "cardButtons"), List(Of Button)).First(Function(b) card.Equals(b.Tag.Rank & " " & b.Tag.Suit)))
        CType(GetF(game, "turnTimer"), Timer).Stop()
    End Sub

    <Fact>
    Public Sub StartDealsFiveEach()
        Dim game = Started()
        ' Each completed set held four of the five dealt cards, so hand plus four per set must
        ' come to 5.
        Assert.All(Seats(game), Sub(p) Assert.Equal(5, Items(p.Hand).Count + 4 * Items(p.Sets).Count))
        ' 52 cards less 5 for each of 4 seats leaves 32.
        Assert.Equal(32, Items(GetF(game, "deck")).Count)
        Assert.Equal(5, CType(GetF(game, "cardButtons"), List(Of Button)).Count + 4 * Items(Seats(game)(0).Sets).Count)
        Assert.Equal("Game started! Your turn. Select a card to ask for.", Status(game))
    End Sub

    <Fact>
    Public Sub AskingTakesTheFirstHoldersMatchesOrGoesFish()
        ' Seats 1 and 2 both hold a 5, but an ask takes only from the first holder, seat 1.
        Dim game = Started({"5 Hearts", "9 Clubs"}, {"5 Spades", "2 Clubs"}, {"5 Diamonds"}, {"King Clubs"})
        Dim oldCard = CType(GetF(game, "cardButtons"), List(Of Button))(0)
        AskFor(game, "5 Hearts")
        ' A change in the hand rebuilds the buttons, and the old ones are disposed.
        Assert.True(oldCard.IsDisposed)
        Assert.Equal("You got 1 5(s) from AI Player 1!", Status(game))
        Assert.Equal({"5 Hearts", "9 Clubs", "5 Spades"}, Names(Seats(game)(0).Hand))
        Assert.Equal({"5 Diamonds"}, Names(Seats(game)(2).Hand))
        ' A successful ask keeps the turn with you.
        Assert.Equal(0, CInt(GetF(game, "currentPlayerIndex")))
        ' No other seat holds a 9, so the ask fails and the turn passes to seat 1.
        AskFor(game, "9 Clubs")
        Assert.Equal("AI Player 1's turn...", Status(game))
        Assert.Equal(1, CInt(GetF(game, "currentPlayerIndex")))
    End Sub

    <Fact>
    Public Sub AskButtonRemindsToSelectACard()
        Dim game = Started()
        Click(Btn(game, "askButton"))
        Assert.Equal("Please select a card from your hand first.", Status(game))
    End Sub

    <Fact>
    Public Sub DrawTakesOneCardAndPassesTheTurn()
        Dim game = Started({"5 Hearts"}, {}, {"3 Clubs"}, {"4 Clubs"})
        Dim top = Items(GetF(game, "deck"))(0)
        Click(Btn(game, "drawButton"))
        CType(GetF(game, "turnTimer"), Timer).Stop()
        ' The drawn card is the deck's top, appended after your one card.
        Assert.Same(top, Items(Seats(game)(0).Hand)(1))
        ' A seat with an empty hand still gets its turn while the deck lasts, and draws.
        Assert.Equal(1, CInt(GetF(game, "currentPlayerIndex")))
        top = Items(GetF(game, "deck"))(0)
        ' AITurn is the handler the timer would call, so it is invoked directly with no sender.
        CallM(game, "AITurn", Nothing, EventArgs.Empty)
        CType(GetF(game, "turnTimer"), Timer).Stop()
        Assert.Same(top, Items(Seats(game)(1).Hand).Single())
    End Sub

    <Fact>
    Public Sub ComputerTurnsAskTakeOrFish()
        Dim game = Started({"4 Spades", "Queen Clubs"}, {"4 Hearts"}, {"2 Clubs"}, {"3 Clubs"})
        ' Handing the turn to seat 1 makes a computer seat do the asking.
        SetF(game, "currentPlayerIndex", 1)
        CallM(game, "AITurn", Nothing, EventArgs.Empty)
        Assert.Equal("AI Player 1 received 1 4(s) from You.", Status(game))
        Assert.Equal({"4 Hearts", "4 Spades"}, Names(Seats(game)(1).Hand))
        Assert.True(CType(GetF(game, "turnTimer"), Timer).Enabled)
        ' A lone jack that no seat holds makes the next ask fail, so seat 1 draws the top card and
        ' passes the turn to seat 2.
        Seats(game)(1).Hand.Clear()
        Seats(game)(1).Hand.Add(Items(GetF(game, "deck")).First(Function(c) c.Rank = "Jack" AndAlso c.Suit = "Hearts"))
        Dim top = Items(GetF(game, "deck"))(0)
        CallM(game, "AITurn", Nothing, EventArgs.Empty)
        Assert.Equal({"Queen Clubs"}, Names(Seats(game)(0).Hand))
        Assert.Same(top, Items(Seats(game)(1).Hand)(1))
        Assert.Equal(2, CInt(GetF(game, "currentPlayerIndex")))
        CType(GetF(game, "turnTimer"), Timer).Stop()
    End Sub

    <Fact>
    Public Sub FourOfARankLeaveTheHandAsASetWorthOne()
        ' You hold three 7s, so taking seat 1's 7 completes a set of four.
        Dim game = Started({"7 Hearts", "7 Spades", "7 Clubs", "2 Hearts"}, {"7 Diamonds"}, {"3 Clubs"}, {"4 Clubs"})
        AskFor(game, "7 Hearts")
        Assert.Equal({"2 Hearts"}, Names(Seats(game)(0).Hand))
        Assert.Equal(1, CInt(Seats(game)(0).Score))
        Assert.Single(Items(Seats(game)(0).Sets))
        ' Find with True searches the whole panel, so setsLabel is found at any depth.
        Assert.Equal("Sets: 1", CType(CType(GetF(game, "playerPanels"), List(Of Panel))(0).Controls.Find("setsLabel", True)(0), Label).Text)
    End Sub

    <Fact>
    Public Sub TheGameEndsWhenDeckAndHandsAreEmpty()
        ' Seats 2 and 3 start empty and the deck is cleared below, so the set of 3s empties every
        ' hand and the deck.
        Dim game = Started({"3 Hearts", "3 Spades", "3 Clubs"}, {"3 Diamonds"}, {}, {})
        GetF(game, "deck").Clear()
        Dim shown = Boxes(Sub() AskFor(game, "3 Hearts"))
        Assert.Equal({"Game Over|Game Over!" & vbCrLf & vbCrLf & "You: 1 sets" & vbCrLf & "AI Player 1: 0 sets" & vbCrLf & "AI Player 2: 0 sets" & vbCrLf & "AI Player 3: 0 sets" & vbCrLf & vbCrLf & "Winner: You!"}, shown)
        Assert.True(Btn(game, "startButton").Enabled)
    End Sub
End Class
