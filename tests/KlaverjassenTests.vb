Imports Xunit
Imports Game = Klaverjassen.Form1

Public Class KlaverjassenTests
    Inherits GameTest

    ' Suits as the game numbers them: Clubs 0, Spades 1, Hearts 2, Diamonds 3; ranks 7 to 14 (ace).
    Private Const Clubs = 0, Spades = 1, Hearts = 2, Diamonds = 3

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "statusLabel"), Label).Text
    End Function

    Private Function Started() As Game
        Dim game = Open(Of Game)()
        Click(Btn(game, "startButton"))
        Return game
    End Function

    Private Shared Function Seat(game As Game, index As Integer) As Object
        Return CType(GetF(game, "players"), Array).GetValue(index)
    End Function

    ''' <summary>The deck's card of this rank and suit, as if played by the owner.</summary>
    Private Shared Function CardOf(game As Game, rank As Integer, suit As Integer, owner As Integer) As Object
        Dim card = Items(GetF(game, "deck")).First(Function(c) CInt(c.Rank) = rank AndAlso CInt(c.Suit) = suit)
        card.Owner = owner
        Return card
    End Function

    ''' <summary>
    ''' Lays a trick of the deck's cards (rank, suit pairs), played by seats 1 to 4 in turn,
    ''' scores it, and returns what the status then says.
    ''' </summary>
    Private Shared Function Evaluate(game As Game, ParamArray rankSuits() As Integer) As String
        Dim trick = GetF(game, "trick")
        trick.Clear()
        For owner = 0 To 3
            trick.Add(CardOf(game, rankSuits(2 * owner), rankSuits(2 * owner + 1), owner))
        Next
        CallM(game, "EvaluateTrick")
        Return Status(game)
    End Function

    ''' <summary>Your card buttons whose card may be played now.</summary>
    Private Shared Function Playable(game As Game) As List(Of Button)
        Dim hand = CType(GetF(game, "playerHandPanels"), Panel())(0)
        Return hand.Controls.OfType(Of Button).Where(Function(b) CBool(CallM(game, "IsValidMove", b.Tag, 0))).ToList()
    End Function

    <Fact>
    Public Sub StartDealsEightEachAndShowsTrumpFromTheLastCard()
        Dim game = Started()
        For i = 0 To 3
            Assert.Equal(8, Items(Seat(game, i).Hand).Count)
        Next
        Dim last = Items(GetF(game, "deck"))(31)
        Assert.Equal(CInt(last.Suit), CInt(GetF(game, "trumpSuit")))
        Assert.Equal("Trump: " & last.Suit.ToString(), CType(GetF(game, "trumpLabel"), Label).Text)
        Assert.Equal(8, CType(GetF(game, "playerHandPanels"), Panel())(0).Controls.Count)
    End Sub

    <Fact>
    Public Sub YouMustFollowTheLedSuitIfYouCan()
        Dim game = Started()
        Dim hand = Items(Seat(game, 0).Hand)
        Dim led = CInt(hand(0).Suit)
        Dim other = CType(GetF(game, "playerHandPanels"), Panel())(0).Controls.OfType(Of Button).FirstOrDefault(Function(b) CInt(b.Tag.Suit) <> led)
        If other Is Nothing Then Return
        Dim trick = GetF(game, "trick")
        trick.Add(Items(GetF(game, "deck")).First(Function(c) CInt(c.Suit) = led AndAlso Not hand.Contains(c)))
        Assert.Equal({"Invalid Move|Invalid move! You must follow suit if possible."}, Boxes(Sub() Click(other)))
        Assert.Equal(8, hand.Count)
    End Sub

    <Fact>
    Public Sub ComputersPlayTheirFirstValidCardInTurn()
        Dim game = Started()
        Dim firstValid As New List(Of Object)
        Dim card = Playable(game)(0)
        Dim led = CInt(card.Tag.Suit)
        For i = 1 To 3
            Dim hand = Items(Seat(game, i).Hand)
            firstValid.Add(If(hand.FirstOrDefault(Function(c) CInt(c.Suit) = led), hand(0)))
        Next
        Click(card)
        For i = 1 To 3
            Assert.DoesNotContain(firstValid(i - 1), Items(Seat(game, i).Hand))
            Assert.Equal(7, Items(Seat(game, i).Hand).Count)
        Next
        ' The four cards stay on the table, each wholly inside it.
        Dim table = CType(GetF(game, "tablePanel"), Panel)
        Assert.Equal({card.Text}.Concat(firstValid.Select(Function(c) CStr(CallM(game, "GetCardSymbol", c)))), table.Controls.Cast(Of Control).Select(Function(c) c.Text))
        Assert.All(table.Controls.Cast(Of Control), Sub(c) Assert.True(table.ClientRectangle.Contains(c.Bounds)))
    End Sub

    <Fact>
    Public Sub TrickGoesToTrumpJackAndNineHighOrTheLedSuit()
        Dim game = Started()
        SetF(game, "trumpSuit", Hearts)
        ' The lone trump wins: Player 3, 10 + 11 + 0 + 2 points.
        Assert.Equal("Player 3 wins the trick! 23 points to Team 1", Evaluate(game, 10, Clubs, 14, Clubs, 9, Hearts, 11, Clubs))
        ' Among trumps the jack beats the nine, and the nine the ace.
        Assert.Equal("Player 4 wins the trick! 24 points to Team 2", Evaluate(game, 14, Spades, 9, Hearts, 14, Hearts, 11, Hearts))
        Assert.StartsWith("Player 1 wins the trick!", Evaluate(game, 9, Hearts, 14, Hearts, 13, Spades, 10, Hearts))
        ' Without trump, the led suit's highest; another suit's ace takes nothing.
        Assert.Equal("Player 3 wins the trick! 15 points to Team 1", Evaluate(game, 7, Clubs, 14, Spades, 8, Clubs, 13, Diamonds))
        ' Outside trump the ten ranks just below the ace, above the king.
        Assert.StartsWith("Player 2 wins the trick!", Evaluate(game, 13, Clubs, 10, Clubs, 12, Clubs, 7, Clubs))
        Assert.Equal(23 + 15, CInt(Seat(game, 2).Score))
    End Sub

    <Fact>
    Public Sub AGameEndsWithTheScoresAndTheNextStartsAtZero()
        Dim game = Started()
        Dim shown As New List(Of String)
        For trick = 1 To 8
            shown.AddRange(Boxes(Sub() Click(Playable(game)(0))))
        Next
        Dim scores = Enumerable.Range(0, 4).Select(Function(i) CInt(Seat(game, i).Score)).ToList()
        Dim team1 = scores(0) + scores(2), team2 = scores(1) + scores(3)
        Assert.Equal(120, team1 + team2)
        Assert.Equal({$"Game Finished|Game Over!{vbCrLf}{vbCrLf}Team 1: {team1} points{vbCrLf}Team 2: {team2} points{vbCrLf}{vbCrLf}{If(team1 > team2, "Team 1 wins!", If(team2 > team1, "Team 2 wins!", "It's a tie!"))}"}, shown)
        Dim start = Btn(game, "startButton")
        Assert.Equal("New Game", start.Text)
        Click(start)
        Assert.Equal("Current Player: 1 | Team 1: 0 | Team 2: 0", Status(game))
        Assert.Empty(CType(GetF(game, "tablePanel"), Panel).Controls)
    End Sub
End Class
