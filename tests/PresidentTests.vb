Imports Xunit
Imports Game = President.Form1

Public Class PresidentTests
    Inherits GameTest

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "lblStatus"), Label).Text
    End Function

    Private Shared Function Seats(game As Game) As List(Of Object)
        Return Items(GetF(game, "players"))
    End Function

    Private Function Started() As Game
        Dim game = Open(Of Game)()
        Click(Btn(game, "btnStartGame"))
        Return game
    End Function

    ''' <summary>Deals the named cards ("rank suit", e.g. "10 ♠") anew: one list a seat.</summary>
    Private Shared Sub SetHands(game As Game, ParamArray hands()() As String)
        Dim all = Seats(game).SelectMany(Function(p) Items(p.Hand)).ToList()
        For seat = 0 To 3
            Dim hand = Seats(game)(seat).Hand
            hand.Clear()
            ' Sorted low to high, as the deal sorts them.
            For Each card In hands(seat).Select(Function(name) all.First(Function(c) c.Rank & " " & c.Suit = name)).OrderBy(Function(c) CInt(c.Value))
                hand.Add(card)
            Next
        Next
        CallM(game, "UpdatePlayerHand")
    End Sub

    ''' <summary>Ticks the check boxes of the cards at these places in your hand, then plays.</summary>
    Private Shared Sub Play(game As Game, ParamArray places() As Integer)
        Dim boxes = CType(GetF(game, "cardCheckBoxes"), List(Of CheckBox))
        For Each place In places
            Click(boxes(place))
        Next
        Click(Btn(game, "btnPlayCards"))
    End Sub

    Private Shared Function Table(game As Game) As String
        Return CType(GetF(game, "lblCurrentCards"), Label).Text
    End Function

    <Fact>
    Public Sub StartDealsThirteenSortedEachAndYouLead()
        Dim game = Started()
        For Each seat In Seats(game)
            Dim values = Items(seat.Hand).Select(Function(c) CInt(c.Value)).ToList()
            Assert.Equal(13, values.Count)
            Assert.Equal(values.OrderBy(Function(v) v), values)
        Next
        Assert.Equal(0, CInt(GetF(game, "currentPlayerIndex")))
        Assert.Equal("Game started! You go first.", Status(game))
        Assert.Equal(13, AllOf(Of CheckBox)(CType(GetF(game, "pnlPlayerHand"), Control)).Count)
        Dim rank = AllOf(Of Label)(CType(GetF(game, "pnlPlayerHand"), Control)).First()
        Assert.InRange(rank.PreferredHeight, 0, rank.Height)
    End Sub

    <Fact>
    Public Sub PlaysAreCheckedEachWithItsMessage()
        Dim game = Started()
        SetHands(game, {"4 ♠", "5 ♠", "5 ♥", "6 ♠", "6 ♥", "K ♠"}, {"7 ♠", "7 ♥"}, {"3 ♠"}, {"3 ♥"})
        Play(game)
        Assert.Equal("Please select at least one card to play!", Status(game))
        Play(game, 0, 1)
        Assert.Equal("All selected cards must be of the same rank!", Status(game))
        ' The ticks stay: 0 off and 2 on lays the pair of 5s; Computer 1 beats it with its 7s, the others pass.
        Play(game, 0, 2)
        Assert.Equal("Cards on table: 7 of ♠, 7 of ♥", Table(game))
        Assert.Equal(0, CInt(GetF(game, "currentPlayerIndex")))
        Play(game, 0)
        Assert.Equal("You must play 2 card(s) to beat the current play!", Status(game))
        Play(game, 0, 1, 2)
        Assert.Equal("Your cards must have higher value than the current cards!", Status(game))
        Assert.Equal(4, Items(Seats(game)(0).Hand).Count)
    End Sub

    <Fact>
    Public Sub ComputersBeatWithTheirLowestRankOrPass()
        Dim game = Started()
        SetHands(game, {"5 ♠", "A ♠"}, {"4 ♠", "6 ♥", "9 ♠"}, {"3 ♠", "3 ♥"}, {"7 ♥", "8 ♠", "K ♥"})
        Play(game, 0)
        ' Computer 1's lowest is the 4: too low, so the 6; Computer 2 passes; Computer 3 its 7.
        Assert.Equal("Cards on table: 7 of ♥", Table(game))
        Assert.Equal({"4", "9"}, Items(Seats(game)(1).Hand).Select(Function(c) CStr(c.Rank)))
        Assert.Equal(2, Items(Seats(game)(2).Hand).Count)
    End Sub

    <Fact>
    Public Sub PassHandsTheTurnOnAndAllPassesClearTheTable()
        Dim game = Started()
        SetHands(game, {"5 ♠", "A ♠"}, {"4 ♠", "9 ♠"}, {"3 ♠", "3 ♥"}, {"2 ♠", "7 ♥"})
        Click(Btn(game, "btnPass"))
        ' Computer 1 leads its 4, Computer 2 passes, Computer 3 beats it with the 7.
        Assert.Equal("Cards on table: 7 of ♥", Table(game))
        Play(game, 1)
        ' Your ace: Computer 1 and 2 pass, Computer 3 lays its 2 and, all passing, leads again.
        Click(Btn(game, "btnPass"))
        Assert.Equal(0, CInt(GetF(game, "currentPlayerIndex")))
        Assert.Equal("Cards on table: None", Table(game))
        ' Your last card: you are out, and your hand shows nothing.
        Assert.StartsWith("Final Rankings", Boxes(Sub() Play(game, 0)).Single())
        Assert.Empty(AllOf(Of CheckBox)(CType(GetF(game, "pnlPlayerHand"), Control)))
    End Sub

    <Fact>
    Public Sub AGamePlayedThroughEndsInTheFinalRankings()
        Dim game = Started()
        Dim shown As New List(Of String)
        For turn = 1 To 300
            If Not CBool(GetF(game, "gameStarted")) Then Exit For
            ' You lay your lowest card on an empty table, and pass otherwise.
            If Table(game) = "Cards on table: None" Then
                shown.AddRange(Boxes(Sub() Play(game, 0)))
            Else
                shown.AddRange(Boxes(Sub() Click(Btn(game, "btnPass"))))
            End If
        Next
        Dim rankings = shown.Single()
        Assert.StartsWith("Final Rankings|Game Over!", rankings)
        For Each title In {": President", ": Vice President", ": Vice Asshole", ": Asshole"}
            Assert.Single(rankings.Split({vbCrLf}, StringSplitOptions.None).Where(Function(l) l.EndsWith(title)))
        Next
        Assert.True(Btn(game, "btnStartGame").Enabled)
        Click(Btn(game, "btnStartGame"))
        Assert.Equal("Cards on table: None", Table(game))
    End Sub
End Class
