Imports Xunit
Imports Game = MauMau.Form1

Public Class MauMauTests
    Inherits GameTest

    Private Shared Function Status(game As Game) As String
        Return CType(GetF(game, "lblStatus"), Label).Text
    End Function

    Private Shared Function HandPanels(game As Game) As List(Of Panel)
        Return CType(GetF(game, "playerHandPanel"), Panel).Controls.OfType(Of Panel).ToList()
    End Function

    ''' <summary>Your hand and the pile's top, by the cards' text (e.g. "10♥"), then redrawn.</summary>
    Private Shared Sub SetTable(game As Game, top As String, ParamArray hand() As String)
        ' Cards are gathered from the deck, hand and pile before either list is cleared, so a
        ' named card is found wherever it lies; First takes the first card whose text matches and
        ' throws if none does.
        Dim all = Items(GetF(game, "deck")).Concat(Items(GetF(game, "playerCards"))).Concat(Items(GetF(game, "discardPile"))).ToList()
        GetF(game, "playerCards").Clear()
        For Each name In hand
            GetF(game, "playerCards").Add(all.First(Function(c) c.ToString() = name))
        Next
        GetF(game, "discardPile").Clear()
        GetF(game, "discardPile").Add(all.First(Function(c) c.ToString() = top))
        ' UpdateDisplay is called so the hand panels are rebuilt from the new hand before a test
        ' reads HandPanels.
        CallM(game, "UpdateDisplay")
    End Sub

    <Fact>
    Public Sub NewGameDealsFiveOneUpAndNothingSelected()
        Dim game = Open(Of Game)()
        ' A card is selected before New Game so the checks below show that New Game clears the
        ' selection: every panel white and Play disabled.
        Click(HandPanels(game)(1))
        Click(Btn(game, "btnNewGame"))
        Assert.Equal(5, GetF(game, "playerCards").Count)
        Assert.Equal(1, GetF(game, "discardPile").Count)
        ' 26 left in the deck after 5 dealt and 1 turned up: 26 + 5 + 1 = 32 cards in all.
        Assert.Equal(26, GetF(game, "deck").Count)
        Assert.All(HandPanels(game), Sub(p) Assert.Equal(Color.White, p.BackColor))
        Assert.False(Btn(game, "btnPlayCard").Enabled)
        ' The last label on the first card panel must fit: a preferred height above its actual
        ' height would mean its text is cut off.
        Dim value = HandPanels(game)(0).Controls.OfType(Of Label).Last()
        Assert.InRange(value.PreferredHeight, 0, value.Height)
    End Sub

    <Fact>
    Public Sub SelectHighlightsTheCardAndNamesIt()
        Dim game = Open(Of Game)()
        SetTable(game, "7♠", "8♥", "9♦")
        ' The panel is kept from before the click because selecting rebuilds every panel; the old
        ' one is disposed, so indexes must be read again after each click.
        Dim oldCard = HandPanels(game)(0)
        Click(HandPanels(game)(1))
        Assert.True(oldCard.IsDisposed)
        Assert.Equal(Color.LightYellow, HandPanels(game)(1).BackColor)
        Assert.Equal("Card selected: 9♦", Status(game))
        Assert.True(Btn(game, "btnPlayCard").Enabled)
    End Sub

    <Fact>
    Public Sub PlayTakesTheSameSuitOrValueOnly()
        Dim game = Open(Of Game)()
        ' On 7♠: 8♥ matches neither suit nor value and is refused; 7♦ matches the value and
        ' becomes the top; then 8♦ matches its suit.
        SetTable(game, "7♠", "8♥", "7♦", "8♦", "K♣")
        Click(HandPanels(game)(0))
        Click(Btn(game, "btnPlayCard"))
        Assert.Equal("Cannot play 8♥ on 7♠", Status(game))
        ' The refused play left the hand unchanged, so index 1 is still 7♦.
        Click(HandPanels(game)(1))
        Click(Btn(game, "btnPlayCard"))
        Assert.Equal("Card played: 7♦", Status(game))
        ' With 7♦ gone the hand is 8♥, 8♦, K♣, so index 1 is 8♦.
        Click(HandPanels(game)(1))
        Click(Btn(game, "btnPlayCard"))
        Assert.Equal("8♦", Items(GetF(game, "discardPile")).Last().ToString())
        Assert.Equal({"8♥", "K♣"}, Items(GetF(game, "playerCards")).Select(Function(c) c.ToString()))
    End Sub

    <Fact>
    Public Sub DrawnCardIsSelected()
        Dim game = Open(Of Game)()
        ' The card at the deck's index 0 is the one drawn; it is expected at the end of the
        ' six-card hand, index 5.
        Dim top = Items(GetF(game, "deck"))(0)
        Click(Btn(game, "btnDrawCard"))
        Assert.Same(top, Items(GetF(game, "playerCards"))(5))
        Assert.Equal(Color.LightYellow, HandPanels(game)(5).BackColor)
        Assert.True(Btn(game, "btnPlayCard").Enabled)
    End Sub

    <Fact>
    Public Sub EmptyingTheHandWins()
        Dim game = Open(Of Game)()
        ' A♠ on 7♠ matches by suit, so playing the one card empties the hand.
        SetTable(game, "7♠", "A♠")
        Click(HandPanels(game)(0))
        Click(Btn(game, "btnPlayCard"))
        Assert.Equal("Congratulations! You won! Click 'New Game' to play again.", Status(game))
        Assert.False(Btn(game, "btnDrawCard").Enabled)
    End Sub
End Class
