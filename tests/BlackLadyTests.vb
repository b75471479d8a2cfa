Imports Xunit
Imports Game = BlackLady.Form1

''' <summary>
''' Tests of the Black Lady form, driven through its private fields by the shared helpers; each test
''' opens a fresh form, and the GameTest base closes it afterwards.
''' </summary>
Public Class BlackLadyTests
    Inherits GameTest

    ''' <summary>
    ''' The form keeps its hands as an array of string lists, one per seat from 0; the live list
    ''' comes back, so SetHands can change a hand in place.
    ''' </summary>
    Private Shared Function Hand(game As Game, seat As Integer) As List(Of String)
        Return CType(CType(GetF(game, "playerHands"), Array).GetValue(seat), List(Of String))
    End Function

    ''' <summary>
    ''' Start must come before Deal, and every test here begins from a dealt game.
    ''' </summary>
    Private Function Dealt() As Game
        Dim game = Open(Of Game)()
        Click(Btn(game, "btnStart"))
        Click(Btn(game, "btnDeal"))
        Return game
    End Function

    ''' <summary>Gives each seat the cards, and shows the hand of the seat on turn.</summary>
    Private Shared Sub SetHands(game As Game, ParamArray hands()() As String)
        ' Hands may be shorter than thirteen cards; the turn's panel is redrawn afterwards because
        ' its PictureBoxes are built from the hand only when DisplayPlayerCards runs.
        For seat = 0 To 3
            Hand(game, seat).Clear()
            Hand(game, seat).AddRange(hands(seat))
        Next
        CallM(game, "DisplayPlayerCards", CInt(GetF(game, "currentPlayer")))
    End Sub

    ''' <summary>The card on the panel of the seat on turn, whose cards must all lie where they can be seen.</summary>
    Private Shared Function CardBox(game As Game, card As String) As PictureBox
        Dim panel = CType(CType(GetF(game, "playerPanels"), Array).GetValue(CInt(GetF(game, "currentPlayer"))), Panel)
        ' Single fails the test if the card is missing from the panel or shown twice.
        Dim box = panel.Controls.OfType(Of PictureBox).Single(Function(p) card.Equals(p.Tag))
        Assert.All(panel.Controls.OfType(Of PictureBox), Sub(p) Assert.True(panel.DisplayRectangle.Contains(p.Bounds)))
        Return box
    End Function

    ''' <summary>
    ''' Selects the card, then presses Play, and returns the boxes the play showed; an empty list
    ''' means the play was accepted.
    ''' </summary>
    Private Shared Function Play(game As Game, card As String) As List(Of String)
        Click(CardBox(game, card))
        Return Boxes(Sub() Click(Btn(game, "btnPlay")))
    End Function

    <Fact>
    Public Sub StartThenDealGivesThirteenSortedEach()
        Dim game = Dealt()
        For seat = 0 To 3
            Dim cards = Hand(game, seat)
            Assert.Equal(13, cards.Count)
            ' Expected order is clubs, diamonds, spades, hearts by suit letter, then rank from 2
            ' up to ace, so "10C" sorts before "JC" and "AC" is the last club.
            Assert.Equal(cards.OrderBy(Function(c) "CDSH".IndexOf(c.Last())).ThenBy(Function(c) Array.IndexOf({"2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K", "A"}, c.Substring(0, c.Length - 1))), cards)
        Next
        ' Fifty-two distinct cards across the four hands means no card was dealt twice.
        Assert.Equal(52, Enumerable.Range(0, 4).SelectMany(Function(s) Hand(game, s)).Distinct().Count())
        Assert.Equal("Cards dealt! Player 1's turn", CType(GetF(game, "lblStatus"), Label).Text)
    End Sub

    <Fact>
    Public Sub PlayNeedsASelectedCardThatFollowsSuit()
        Dim game = Dealt()
        SetHands(game, {"2C", "5H"}, {"3C", "9D"}, {"4S", "6S"}, {"7H", "8H"})
        Assert.Equal({"|Please select a card to play!"}, Boxes(Sub() Click(Btn(game, "btnPlay"))))
        Click(CardBox(game, "5H"))
        ' The Fixed3D border is how the selected card is marked.
        Assert.Equal(BorderStyle.Fixed3D, CardBox(game, "5H").BorderStyle)
        Play(game, "2C")
        ' 9D is refused because seat 2 still holds 3C of the led club suit.
        Assert.Equal({"|You must follow suit!"}, Play(game, "9D"))
        Assert.Empty(Play(game, "3C"))
        Assert.Equal({"2C", "3C"}, CType(GetF(game, "trickCards"), List(Of String)))
    End Sub

    <Fact>
    Public Sub TheLedSuitsHighestTakesTheQueenOfSpadesAndHearts()
        Dim game = Dealt()
        ' Spades are led, so seat 2's QS beats 9S and 5S; AH follows nothing and cannot win, but
        ' it adds its point: 13 for the queen plus 1 for the heart makes 14.
        SetHands(game, {"5S", "2C"}, {"QS", "3C"}, {"AH", "4C"}, {"9S", "5C"})
        Dim shown As New List(Of String)
        For Each card In {"5S", "QS", "AH", "9S"}
            shown.AddRange(Play(game, card))
        Next
        Assert.Equal({"|Player 2 wins the trick! (14 points)"}, shown)
        ' Scores are indexed by seat from 0, so index 1 is Player 2.
        Assert.Equal(14, CType(GetF(game, "scores"), Integer())(1))
        ' The winner leads the next trick, and its cards are told by seat from there.
        Assert.Equal("Player 2's turn", CType(GetF(game, "lblStatus"), Label).Text)
        shown.Clear()
        ' Play runs from seat 2: 3C, 4C, 5C, then seat 1's 2C; the 5C is the highest club, so seat
        ' 4 wins a trick with no points.
        For Each card In {"3C", "4C", "5C", "2C"}
            shown.AddRange(Play(game, card))
        Next
        Assert.Equal("|Player 4 wins the trick! (0 points)", shown(0))
    End Sub

    <Fact>
    Public Sub ShootingTheMoonGivesTheOthersTwentySix()
        Dim game = Dealt()
        ' With one card each, this trick ends the round, so round scoring follows it.
        SetHands(game, {"AH"}, {"2H"}, {"3H"}, {"4H"})
        ' Player 1's 22 plus this trick's 4 hearts makes 26, the whole round's points, which sets
        ' Player 1 to 0 and gives every other seat 26.
        SetF(game, "scores", New Integer() {22, 0, 0, 0})
        Dim shown As New List(Of String)
        For Each card In {"AH", "2H", "3H", "4H"}
            shown.AddRange(Play(game, card))
        Next
        Assert.Equal("|Player 1 wins the trick! (4 points)", shown(0))
        Assert.EndsWith("Player 1 shot the moon!", shown(1))
        Assert.Equal({0, 26, 26, 26}, CType(GetF(game, "scores"), Integer()))
    End Sub

    <Fact>
    Public Sub AWholeRoundOfThirteenTricksScoresTwentySix()
        Dim game = Dealt()
        Dim shown As New List(Of String)
        ' Fifty-two plays make thirteen tricks; each play follows the led suit when it can, and
        ' otherwise plays the first card.
        For turn = 1 To 52
            Dim cards = Hand(game, CInt(GetF(game, "currentPlayer")))
            Dim led = CStr(GetF(game, "trickSuit"))
            ' With no suit led yet, the guard skips the search, so the leader plays cards(0).
            shown.AddRange(Play(game, If(cards.FirstOrDefault(Function(c) led <> "" AndAlso c.EndsWith(led)), cards(0))))
        Next
        Assert.Equal(13, shown.Where(Function(s) s.Contains("wins the trick")).Count())
        Assert.StartsWith("|Round Scores:", shown.Last())
        Dim scores = CType(GetF(game, "scores"), Integer())
        ' The sum is 26 in a normal round, or 78 when one seat shot the moon and the other three
        ' took 26 each.
        Assert.True(scores.Sum() = 26 OrElse scores.Sum() = 78)
        Assert.Equal("Round ended! Click Start for new game", CType(GetF(game, "lblStatus"), Label).Text)
    End Sub
End Class
