Imports Xunit
Imports Game = Solitaire.form1

Public Class SolitaireTests
    Inherits GameTest

    Private Shared Function PileOf(game As Game, name As String, Optional index As Integer = -1) As Object
        Dim field = GetF(game, name)
        Return If(index < 0, field, CType(field, Array).GetValue(index))
    End Function

    ''' <summary>Empties every pile, then lays the named cards ("Spades 1") face up on a column.</summary>
    Private Shared Sub Lay(game As Game, column As Integer, ParamArray cards() As String)
        ' Each name is matched against "Suit Rank" of a deck card, so "Spades 1" finds the card
        ' whose Suit is Spades and Rank is 1. First throws if nothing matches, so a misspelt name
        ' fails the test here. The card is appended, so later names in the call sit above earlier
        ' ones.
        Dim pile = PileOf(game, "tableauPiles", column)
        For Each name In cards
            Dim card = Items(GetF(game, "deck")).First(Function(c) c.Suit & " " & c.Rank = name)
            ' Every laid card is face up; tests that need a hidden card turn it down afterwards,
            ' as in ColumnsTakeOneLowerInTheOtherColourAndAKingWhenEmpty.
            card.FaceUp = True
            pile.Add(card)
        Next
    End Sub

    ''' <summary>
    ''' Clears the seven tableau columns, the four foundations, the stock and the waste, so a test
    ''' starts from a table holding only the cards it lays.
    ''' </summary>
    Private Shared Sub ClearTable(game As Game)
        For i = 0 To 6
            PileOf(game, "tableauPiles", i).Clear()
        Next
        For i = 0 To 3
            PileOf(game, "foundationPiles", i).Clear()
        Next
        PileOf(game, "stockPile").Clear()
        PileOf(game, "wastePile").Clear()
    End Sub

    ''' <summary>Presses on a control as the mouse does, and lets go at a point of the form.</summary>
    Private Shared Sub Drag(game As Game, from As Control, dropAt As Point)
        ' The press goes to the dragged control at (5, 5) in its own coordinates, and the release
        ' goes to the form at a form point. The press must come first so the release has something
        ' to drop.
        CallM(from, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        CallM(game, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, dropAt.X, dropAt.Y, 0))
    End Sub

    Private Shared Function ColumnCard(game As Game, column As Integer, index As Integer) As Control
        ' Single throws unless exactly one control carries the tag "TableauCard_{column}_{index}",
        ' where index 0 is the first card laid in that column. Tests call UpdateDisplay after
        ' changing piles so these tags exist before a lookup.
        Return game.Controls.Cast(Of Control).Single(Function(c) $"TableauCard_{column}_{index}".Equals(c.Tag))
    End Function

    Private Shared Function ColumnAt(column As Integer) As Point
        ' The x value is 20 + column × 83 + 30 and y is fixed at 200, so column 0 gives (50, 200)
        ' and column 2 gives (216, 200).
        Return New Point(20 + column * 83 + 30, 200)
    End Function

    Private Shared Function FoundationAt(game As Game, index As Integer) As Point
        ' Aims 10 pixels right of and 10 below the foundation picture's top-left corner, which
        ' puts the drop inside that control.
        Dim bounds = CType(PileOf(game, "foundationPictures", index), Control).Bounds
        Return New Point(bounds.X + 10, bounds.Y + 10)
    End Function

    Private Shared Function Names(list As Object) As String()
        ' Uses the same "Suit Rank" form as Lay, so assertions can compare a pile directly with
        ' the names that were laid.
        Return Items(list).Select(Function(c) CStr(c.Suit & " " & c.Rank)).ToArray()
    End Function

    ''' <summary>What a foundation's own paint draws, on a magenta ground.</summary>
    Private Shared Function Painted(game As Game, index As Integer) As Bitmap
        ' The bitmap has the control's size and is cleared to magenta before OnPaint is called on
        ' it, so any pixel still magenta afterwards was not drawn by the foundation.
        Dim box = CType(PileOf(game, "foundationPictures", index), Control)
        Dim image As New Bitmap(box.Width, box.Height)
        Using g = Graphics.FromImage(image)
            g.Clear(Color.Magenta)
            CallM(box, "OnPaint", New PaintEventArgs(g, box.ClientRectangle))
        End Using
        Return image
    End Function

    <Fact>
    Public Sub StartLaysSevenColumnsTopUpAndTwentyFourInStock()
        Dim game = Open(Of Game)()
        For i = 0 To 6
            Dim column = Items(PileOf(game, "tableauPiles", i)), top = i
            Assert.Equal(i + 1, column.Count)
            ' The expected sequence is k = top, which is true only at the last index, so only the
            ' top card of each column may be face up. The seven columns hold 1 + … + 7 = 28 cards,
            ' leaving 52 − 28 = 24 for the stock.
            Assert.Equal(Enumerable.Range(0, i + 1).Select(Function(k) k = top), column.Select(Function(c) CBool(c.FaceUp)))
        Next
        Assert.Equal(24, Items(PileOf(game, "stockPile")).Count)
    End Sub

    <Fact>
    Public Sub StockDealsUpToThreeFaceUpThenTheWasteTurnsBack()
        Dim game = Open(Of Game)()
        Dim stock = CType(GetF(game, "stockPicture"), Control)
        ' The first three stock cards are recorded here so their order can be checked after
        ' dealing and again after the waste turns back.
        Dim first = Items(PileOf(game, "stockPile")).Take(3).ToList()
        ' This card control is kept so the test can show that dealing rebuilt the display and
        ' disposed the old controls.
        Dim oldCard = ColumnCard(game, 0, 0)
        ' Eight clicks of three cards each take 8 × 3 = 24 cards, which is the whole stock.
        For clicks = 1 To 8
            CallM(stock, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Next
        Assert.True(oldCard.IsDisposed)
        Dim waste = Items(PileOf(game, "wastePile"))
        Assert.Equal(24, waste.Count)
        Assert.Equal(first, waste.Take(3))
        Assert.All(waste, Sub(c) Assert.True(CBool(c.FaceUp)))
        ' A ninth click with the stock empty turns the waste back into the stock face down, with
        ' the first three cards at the front again.
        CallM(stock, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Empty(Items(PileOf(game, "wastePile")))
        Assert.Equal(first, Items(PileOf(game, "stockPile")).Take(3))
        Assert.All(Items(PileOf(game, "stockPile")), Sub(c) Assert.False(CBool(c.FaceUp)))
    End Sub

    <Fact>
    Public Sub FoundationsTakeAnAceThenTheSameSuitOneHigher()
        Dim game = Open(Of Game)()
        ClearTable(game)
        ' Column 0 holds the spade ace, column 1 the heart 2, column 2 the spade 3 and column 3
        ' the spade 2.
        Lay(game, 0, "Spades 1") : Lay(game, 1, "Hearts 2") : Lay(game, 2, "Spades 3") : Lay(game, 3, "Spades 2")
        CallM(game, "UpdateDisplay")
        ' Neither the heart 2 nor the spade 3 is an ace, so the empty foundation must refuse both.
        Drag(game, ColumnCard(game, 1, 0), FoundationAt(game, 0))
        Drag(game, ColumnCard(game, 2, 0), FoundationAt(game, 0))
        Assert.Empty(Items(PileOf(game, "foundationPiles", 0)))
        ' The ace is taken. The heart 2 is then refused because its suit differs, and the spade 2
        ' is taken.
        Drag(game, ColumnCard(game, 0, 0), FoundationAt(game, 0))
        Drag(game, ColumnCard(game, 1, 0), FoundationAt(game, 0))
        Drag(game, ColumnCard(game, 3, 0), FoundationAt(game, 0))
        Assert.Equal({"Spades 1", "Spades 2"}, Names(PileOf(game, "foundationPiles", 0)))
        Assert.Equal({"Hearts 2"}, Names(PileOf(game, "tableauPiles", 1)))
    End Sub

    <Fact>
    Public Sub ColumnsTakeOneLowerInTheOtherColourAndAKingWhenEmpty()
        Dim game = Open(Of Game)()
        ClearTable(game)
        Lay(game, 0, "Clubs 7") : Lay(game, 1, "Hearts 9", "Spades 6") : Lay(game, 2, "Hearts 6") : Lay(game, 3, "Diamonds 13") : Lay(game, 4, "Diamonds 7")
        ' Turns the heart 9 face down, so it is hidden under the spade 6.
        PileOf(game, "tableauPiles", 1)(0).FaceUp = False
        CallM(game, "UpdateDisplay")
        ' The spade 6 and the club 7 are both black, so the move is refused.
        Drag(game, ColumnCard(game, 1, 1), ColumnAt(0))
        Assert.Equal({"Hearts 9", "Spades 6"}, Names(PileOf(game, "tableauPiles", 1)))
        Drag(game, ColumnCard(game, 2, 0), ColumnAt(0))
        Assert.Equal({"Clubs 7", "Hearts 6"}, Names(PileOf(game, "tableauPiles", 0)))
        ' Column 2 is empty after the heart 6 left, so the spade 6 is refused there because it is
        ' not a king. It is then taken onto the red diamond 7.
        Drag(game, ColumnCard(game, 1, 1), ColumnAt(2))
        Drag(game, ColumnCard(game, 1, 1), ColumnAt(4))
        Assert.Equal({"Diamonds 7", "Spades 6"}, Names(PileOf(game, "tableauPiles", 4)))
        ' Moving the spade 6 uncovered the heart 9, which must now be face up.
        Assert.True(CBool(PileOf(game, "tableauPiles", 1)(0).FaceUp))
        ' A king on a 9 is refused, while the empty column 5 takes it.
        Drag(game, ColumnCard(game, 3, 0), ColumnAt(1))
        Assert.Equal({"Hearts 9"}, Names(PileOf(game, "tableauPiles", 1)))
        Drag(game, ColumnCard(game, 3, 0), ColumnAt(5))
        Assert.Equal({"Diamonds 13"}, Names(PileOf(game, "tableauPiles", 5)))
    End Sub

    <Fact>
    Public Sub ACoveredCardCarriesItsCoverAndNeverGoesToAFoundation()
        Dim game = Open(Of Game)()
        ClearTable(game)
        ' In column 2 the heart ace lies under the club king. In column 1 the spade queen is
        ' turned down below the heart 6 and the club 5.
        Lay(game, 0, "Clubs 7") : Lay(game, 1, "Spades 12", "Hearts 6", "Clubs 5") : Lay(game, 2, "Hearts 1", "Clubs 13")
        PileOf(game, "tableauPiles", 1)(0).FaceUp = False
        CallM(game, "UpdateDisplay")
        ' The ace is covered by the king, so it cannot go to a foundation.
        Drag(game, ColumnCard(game, 2, 0), FoundationAt(game, 0))
        Assert.Empty(Items(PileOf(game, "foundationPiles", 0)))
        ' Dragging the heart 6 carries the club 5 on it, and both land on the club 7 in order.
        Drag(game, ColumnCard(game, 1, 1), ColumnAt(0))
        Assert.Equal({"Clubs 7", "Hearts 6", "Clubs 5"}, Names(PileOf(game, "tableauPiles", 0)))
        Assert.Equal({"Spades 12"}, Names(PileOf(game, "tableauPiles", 1)))
        Assert.True(CBool(PileOf(game, "tableauPiles", 1)(0).FaceUp))
    End Sub

    <Fact>
    Public Sub AFoundationTopGoesBackToAColumnAndTheFoundationShowsWhatIsLeft()
        Dim game = Open(Of Game)()
        ClearTable(game)
        Lay(game, 0, "Spades 1") : Lay(game, 1, "Spades 2") : Lay(game, 2, "Hearts 3") : Lay(game, 3, "Diamonds 2")
        CallM(game, "UpdateDisplay")
        Dim foundation = CType(PileOf(game, "foundationPictures", 0), Control)
        Drag(game, ColumnCard(game, 0, 0), FoundationAt(game, 0))
        ' A snapshot of the foundation showing the ace alone, used later to prove the foundation
        ' draws its new top after losing a card.
        Dim aceAlone = Painted(game, 0)
        Drag(game, ColumnCard(game, 1, 0), FoundationAt(game, 0))
        ' Dragging the foundation picture moves only its top card, the spade 2, onto the red heart
        ' 3.
        Drag(game, foundation, ColumnAt(2))
        Assert.Equal({"Hearts 3", "Spades 2"}, Names(PileOf(game, "tableauPiles", 2)))
        Assert.Equal({"Spades 1"}, Names(PileOf(game, "foundationPiles", 0)))
        Dim shown = Painted(game, 0)
        ' One pixel at (8, 8) and the column x = 12 for y from 0 to 59 must match the ace-only
        ' image.
        Assert.Equal(aceAlone.GetPixel(8, 8), shown.GetPixel(8, 8))
        Assert.Equal(Enumerable.Range(0, 60).Select(Function(y) aceAlone.GetPixel(12, y)), Enumerable.Range(0, 60).Select(Function(y) shown.GetPixel(12, y)))
        ' The spade ace goes onto the red diamond 2, since it is one lower and the other colour.
        ' That empties the foundation, and the empty foundation leaves (20, 20) magenta.
        Drag(game, foundation, ColumnAt(3))
        Assert.Empty(Items(PileOf(game, "foundationPiles", 0)))
        Assert.Equal(Color.Magenta.ToArgb(), Painted(game, 0).GetPixel(20, 20).ToArgb())
    End Sub
End Class
