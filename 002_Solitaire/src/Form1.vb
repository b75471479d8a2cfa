Imports System.Windows.Forms

Public Class form1

    ''' <summary>
    ''' Suit must be one of the four names used in InitializeGame for colour and symbol lookup. Rank
    ''' runs from 1 to 13.
    ''' </summary>
    Private Class Card
        Public Property Suit As String
        Public Property Rank As Integer
        Public Property FaceUp As Boolean
        Public Property PictureBox As PictureBox

        Public Sub New(suit As String, rank As Integer)
            Me.Suit = suit
            Me.Rank = rank
            ' Cards start face down; dealing and turning stock cards flip them.
            Me.FaceUp = False
        End Sub

        Public Function GetColor() As Color
            ' Only "Hearts" and "Diamonds" are red; any other suit string counts as black.
            If Suit = "Hearts" OrElse Suit = "Diamonds" Then
                Return Color.Red
            Else
                Return Color.Black
            End If
        End Function

        Public Function GetRankSymbol() As String
            Select Case Rank
                Case 1 : Return "A"
                Case 11 : Return "J"
                Case 12 : Return "Q"
                Case 13 : Return "K"
                ' Ranks 2 to 10 are shown as their digits.
                Case Else : Return Rank.ToString()
            End Select
        End Function


    End Class

    ' Constants
    Private Const CARD_WIDTH As Integer = 73
    Private Const CARD_HEIGHT As Integer = 97
    Private Const CARD_SPACING As Integer = 25
    Private Const PILE_OFFSET As Integer = 20

    ' Game piles
    Private stockPile As New List(Of Card)()
    Private wastePile As New List(Of Card)()
    Private foundationPiles(3) As List(Of Card)
    Private tableauPiles(6) As List(Of Card)

    ' Controls
    Private stockPicture As PictureBox
    Private wastePicture As PictureBox
    Private foundationPictures(3) As PictureBox
    Private tableauPictures(6) As List(Of PictureBox)
    Private draggedCards As New List(Of PictureBox)()
    Private dragOffset As Point

    ' Game state
    Private deck As New List(Of Card)()
    Private random As New Random()
    Private dragging As Boolean = False
    Private dragCard As Card = Nothing
    Private dragSourcePile As String = ""
    Private dragSourceIndex As Integer = -1
    Private dragVisual As PictureBox = Nothing

    Public Sub New()
        Text = "Solitaire"
        Size = New Size(800, 600)
        BackColor = Color.DarkGreen
        DoubleBuffered = True ' Reduce flickering

        ' InitializeGame creates the pile lists and CreateControls the pile boxes. DealCards needs
        ' both, because it redraws through UpdateDisplay.
        InitializeGame()
        CreateControls()
        DealCards()
    End Sub

    Private Sub InitializeGame()
        ' Initialize foundation and tableau piles
        For i As Integer = 0 To 3
            foundationPiles(i) = New List(Of Card)()
        Next

        For i As Integer = 0 To 6
            tableauPiles(i) = New List(Of Card)()
            tableauPictures(i) = New List(Of PictureBox)()
        Next

        ' Create a standard deck of cards
        Dim suits() As String = {"Hearts", "Diamonds", "Clubs", "Spades"}

        For Each suit As String In suits
            For rank As Integer = 1 To 13
                deck.Add(New Card(suit, rank))
            Next
        Next

        ' Shuffle the deck
        ShuffleDeck()
    End Sub

    Private Sub ShuffleDeck()
        Dim n As Integer = deck.Count - 1

        ' Fisher–Yates shuffle: Next(i + 1) returns 0 to i inclusive, so a card may stay where it
        ' is, and each swap only touches cards that are not yet fixed.
        For i As Integer = n To 0 Step -1
            Dim j As Integer = random.Next(i + 1)
            Dim temp As Card = deck(i)
            deck(i) = deck(j)
            deck(j) = temp
        Next
    End Sub

    Private Sub CreateControls()
        ' Create the stock pile picture box
        stockPicture = New PictureBox With {
            .Size = New Size(CARD_WIDTH, CARD_HEIGHT),
            .Location = New Point(PILE_OFFSET, PILE_OFFSET),
            .BackColor = Color.White,
            .BorderStyle = BorderStyle.FixedSingle,
            .Tag = "Stock"
        }
        AddHandler stockPicture.MouseDown, AddressOf Stock_MouseDown
        Controls.Add(stockPicture)

        ' Create the waste pile picture box
        wastePicture = New PictureBox With {
            .Size = New Size(CARD_WIDTH, CARD_HEIGHT),
            .Location = New Point(stockPicture.Right + PILE_OFFSET, PILE_OFFSET),
            .BackColor = Color.LightGray,
            .BorderStyle = BorderStyle.FixedSingle,
            .Tag = "Waste"
        }
        AddHandler wastePicture.MouseDown, AddressOf Waste_MouseDown
        Controls.Add(wastePicture)

        ' Create the foundation pile picture boxes
        For i As Integer = 0 To 3
            ' Foundations start 40 px right of the waste and are 83 px apart. With the waste
            ' ending at x = 186, pile 0 is at 226 and pile 1 at 309.
            foundationPictures(i) = New PictureBox With {
                .Size = New Size(CARD_WIDTH, CARD_HEIGHT),
                .Location = New Point(wastePicture.Right + 40 + (i * (CARD_WIDTH + 10)), PILE_OFFSET),
                .BackColor = Color.LightGray,
                .BorderStyle = BorderStyle.FixedSingle,
                .Tag = "Foundation" & i
            }
            AddHandler foundationPictures(i).MouseDown, AddressOf Foundation_MouseDown
            Controls.Add(foundationPictures(i))
        Next

        ' Create the tableau pile picture boxes
        For i As Integer = 0 To 6
            Dim tableauPicture As New PictureBox With {
                .Size = New Size(CARD_WIDTH, 347),
                .Location = New Point(PILE_OFFSET + (i * (CARD_WIDTH + 10)), 150),
                .BackColor = Color.Transparent,
                .BorderStyle = BorderStyle.FixedSingle,
                .Tag = "Tableau" & i
            }
            AddHandler tableauPicture.MouseDown, AddressOf Tableau_MouseDown
            Controls.Add(tableauPicture)
        Next
    End Sub

    Private Sub DealCards()
        ' Clear all piles
        stockPile.Clear()
        wastePile.Clear()

        For i As Integer = 0 To 3
            foundationPiles(i).Clear()
        Next

        For i As Integer = 0 To 6
            tableauPiles(i).Clear()
        Next

        ' Add cards to the stock pile
        stockPile.AddRange(deck)

        ' Deal cards to tableau piles
        For i As Integer = 0 To 6
            ' Pass i adds one card to each pile from i to 6, so pile j receives j + 1 cards (1 to
            ' 7). That is 28 in all, which leaves 24 in the stock.
            For j As Integer = i To 6
                ' The front of the list (index 0) is treated as the top of the stock, both here
                ' and when turning cards.
                Dim card As Card = stockPile(0)
                stockPile.RemoveAt(0)
                tableauPiles(j).Add(card)

                ' Place only the top card face up in each pile
                If j = i Then
                    card.FaceUp = True
                End If
            Next
        Next

        ' Update the display
        UpdateDisplay()
    End Sub

    Private Sub UpdateDisplay()
        ' Clear and redraw all piles
        ' First remove any existing card visuals
        For Each ctrl As Control In Controls
            If TypeOf ctrl Is PictureBox AndAlso ctrl.Tag IsNot Nothing AndAlso
                (DirectCast(ctrl.Tag, String).StartsWith("Card_") OrElse DirectCast(ctrl.Tag, String).StartsWith("WasteCard_")) Then
                Controls.Remove(ctrl)
                ctrl.Dispose()
            End If
        Next

        ' Display the stock pile
        If stockPile.Count > 0 Then
            stockPicture.BackColor = Color.White
            stockPicture.Image = Nothing
        Else
            ' Empty stock pile - show it as an empty slot
            stockPicture.BackColor = Color.LightGray
        End If

        ' Display the waste pile (show only top card)
        DisplayWastePile()

        ' Display the foundation piles
        For i As Integer = 0 To 3
            DisplayFoundationPile(i)
        Next

        ' Display the tableau piles
        For i As Integer = 0 To 6
            DisplayTableauPile(i)
        Next
    End Sub

    Private Sub DisplayWastePile()
        If wastePile.Count > 0 Then
            ' Only show the top card of the waste pile face up
            Dim topCard As Card = wastePile(wastePile.Count - 1)

            ' Create a new PictureBox for the top waste card
            Dim cardPicture As New PictureBox With {
                .Size = New Size(CARD_WIDTH, CARD_HEIGHT),
                .Location = wastePicture.Location,
                .BackColor = Color.White,
                .BorderStyle = BorderStyle.FixedSingle,
                .Tag = "WasteCard_Top"
            }

            ' topCard is captured, so the box paints the card that was on top when it was built.
            ' Every UpdateDisplay builds a fresh box.
            AddHandler cardPicture.Paint, Sub(sender, e) DrawCard(e.Graphics, topCard, New Rectangle(0, 0, CARD_WIDTH, CARD_HEIGHT))
            AddHandler cardPicture.MouseDown, AddressOf WasteCard_MouseDown

            Controls.Add(cardPicture)

            ' Bring to front so it's visible
            cardPicture.BringToFront()
        End If
    End Sub

    Private Sub DisplayFoundationPile(index As Integer)
        ' One paint handler at most, removed first, so only the current top card is drawn.
        RemoveHandler foundationPictures(index).Paint, AddressOf FoundationPicture_Paint
        If foundationPiles(index).Count > 0 Then
            ' Set the image for the foundation PictureBox
            foundationPictures(index).BackColor = Color.White

            ' Add a paint event handler to draw the top card
            AddHandler foundationPictures(index).Paint, AddressOf FoundationPicture_Paint
        Else
            ' Empty foundation pile
            foundationPictures(index).BackColor = Color.LightGray
            foundationPictures(index).Image = Nothing
        End If
        foundationPictures(index).Invalidate()
    End Sub

    Private Sub FoundationPicture_Paint(sender As Object, e As PaintEventArgs)
        ' Substring(10) strips "Foundation" from the Tag and leaves the pile number.
        Dim pile As List(Of Card) = foundationPiles(Integer.Parse(DirectCast(sender, PictureBox).Tag.ToString().Substring(10)))
        DrawCard(e.Graphics, pile(pile.Count - 1), New Rectangle(0, 0, CARD_WIDTH, CARD_HEIGHT))
    End Sub

    Private Sub DisplayTableauPile(index As Integer)
        ' Display tableau cards with offset
        Dim xPos As Integer = PILE_OFFSET + (index * (CARD_WIDTH + 10))
        Dim yPos As Integer = 150 ' Start position for the first card

        ' Remove any existing card visuals for this pile
        For Each ctrl As Control In Controls.OfType(Of Control)().ToList()
            If TypeOf ctrl Is PictureBox AndAlso ctrl.Tag IsNot Nothing AndAlso
                DirectCast(ctrl.Tag, String).StartsWith("TableauCard_" & index & "_") Then
                Controls.Remove(ctrl)
                ' Disposed, so a redraw leaves no window handle behind.
                ctrl.Dispose()
            End If
        Next

        ' Draw each card in the tableau with slight offset
        For i As Integer = 0 To tableauPiles(index).Count - 1
            Dim card As Card = tableauPiles(index)(i)

            ' Create a new PictureBox for this card
            Dim cardPicture As New PictureBox With {
                .Size = New Size(CARD_WIDTH, CARD_HEIGHT),
                .Location = New Point(xPos, yPos + (i * PILE_OFFSET)),
                .BackColor = Color.White,
                .BorderStyle = BorderStyle.FixedSingle,
                .Tag = String.Format("TableauCard_{0}_{1}", index, i)
            }

            If card.FaceUp Then
                ' card is declared inside the loop, so each Paint lambda keeps its own card.
                AddHandler cardPicture.Paint, Sub(sender, e) DrawCard(e.Graphics, card, New Rectangle(0, 0, CARD_WIDTH, CARD_HEIGHT))
            Else
                cardPicture.BackColor = Color.Blue ' Back of card
            End If

            ' Add mouse events for each card in the tableau
            AddHandler cardPicture.MouseDown, AddressOf TableauCard_MouseDown

            ' Adding and bringing each card to the front in index order stacks later cards over
            ' earlier ones, so each lower card shows only a 20 px strip.
            Controls.Add(cardPicture)

            ' Bring to front so it's visible
            cardPicture.BringToFront()
        Next
    End Sub

    Private Sub DrawCard(g As Graphics, card As Card, rect As Rectangle)
        ' Draw the card background
        g.FillRectangle(Brushes.White, rect)
        g.DrawRectangle(Pens.Black, rect)

        ' Draw the card details
        Using font As New Font("Arial", 12), bigFont As New Font("Arial", 20)
            Dim brush As Brush = If(card.GetColor() = Color.Red, Brushes.Red, Brushes.Black)

            ' Draw rank in top-left corner
            g.DrawString(card.GetRankSymbol(), font, brush, 5, 5)

            ' Draw suit in top-left corner (with smaller font)
            g.DrawString(card.Suit.Substring(0, 1), font, brush, 5, 25)

            ' Draw a larger symbol in the center
            Dim suitSymbol As String = GetSuitSymbol(card.Suit)
            ' Offsets the symbol about 10 px from the centre. On a 73 x 97 card it is drawn at (26,
            ' 38).
            g.DrawString(suitSymbol, bigFont, brush, rect.Width \ 2 - 10, rect.Height \ 2 - 10)
        End Using
    End Sub

    Private Function GetSuitSymbol(suit As String) As String
        Select Case suit
            Case "Hearts" : Return "♥"
            Case "Diamonds" : Return "♦"
            Case "Clubs" : Return "♣"
            Case "Spades" : Return "♠"
            ' An unknown suit draws no centre symbol.
            Case Else : Return ""
        End Select
    End Function

    Private Sub Stock_MouseDown(sender As Object, e As MouseEventArgs)
        ' Turn over cards from the stock pile to the waste pile
        If stockPile.Count > 0 Then
            ' Takes fewer than three when the stock runs low. With 2 left, both move and the next
            ' click recycles the waste.
            Dim numCardsToDeal As Integer = Math.Min(3, stockPile.Count) ' Draw 3 cards at a time

            For i As Integer = 1 To numCardsToDeal
                Dim card As Card = stockPile(0)
                stockPile.RemoveAt(0)
                card.FaceUp = True
                ' Each card is appended, so the last card turned becomes the waste top that is
                ' shown and dragged.
                wastePile.Add(card)
            Next

            UpdateDisplay()
        Else
            ' Reset stock pile
            For i As Integer = wastePile.Count - 1 To 0 Step -1
                Dim card As Card = wastePile(i)
                card.FaceUp = False
                stockPile.Insert(0, card)
            Next

            ' Clear must come after the loop, because the loop reads the waste by index.
            wastePile.Clear()
            UpdateDisplay()
        End If
    End Sub

    Private Sub Waste_MouseDown(sender As Object, e As MouseEventArgs)
        ' Handle click on the waste pile area
    End Sub

    Private Sub WasteCard_MouseDown(sender As Object, e As MouseEventArgs)
        If wastePile.Count = 0 Then
            Return
        End If

        ' Start dragging the top card from the waste pile
        Dim card As Card = wastePile(wastePile.Count - 1)

        ' Start the drag operation
        StartDragging(sender, card, "Waste", wastePile.Count - 1, e)
    End Sub

    Private Sub Foundation_MouseDown(sender As Object, e As MouseEventArgs)
        ' Substring(10) skips the 10 letters of "Foundation" and leaves the pile digit, e.g.
        ' "Foundation2" gives 2.
        Dim index As Integer = Integer.Parse(DirectCast(sender, PictureBox).Tag.ToString().Substring(10))

        If foundationPiles(index).Count > 0 Then
            ' Start dragging a card from the foundation pile back to tableau
            Dim card As Card = foundationPiles(index)(foundationPiles(index).Count - 1)

            ' Start the drag operation
            StartDragging(sender, card, "Foundation" & index, foundationPiles(index).Count - 1, e)
        End If
    End Sub

    Private Sub Tableau_MouseDown(sender As Object, e As MouseEventArgs)
        ' Handle click on the tableau pile area when empty
    End Sub

    Private Sub TableauCard_MouseDown(sender As Object, e As MouseEventArgs)
        ' Get the pile index and card index from the tag
        Dim tagParts() As String = DirectCast(sender, PictureBox).Tag.ToString().Split("_"c)
        Dim pileIndex As Integer = Integer.Parse(tagParts(1))
        Dim cardIndex As Integer = Integer.Parse(tagParts(2))

        ' Get the clicked card
        Dim card As Card = tableauPiles(pileIndex)(cardIndex)

        ' Only allow dragging if the card is face up
        If Not card.FaceUp Then
            Return
        End If

        ' Start dragging
        StartDragging(sender, card, "Tableau" & pileIndex, cardIndex, e)
    End Sub

    Private Sub TableauCard_MouseDown2(sender As Object, e As MouseEventArgs)
        ' Get the pile index and card index from the tag
        Dim tagParts() As String = DirectCast(sender, PictureBox).Tag.ToString().Split("_"c)
        Dim pileIndex As Integer = Integer.Parse(tagParts(1))
        Dim cardIndex As Integer = Integer.Parse(tagParts(2))

        ' Get the clicked card
        Dim card As Card = tableauPiles(pileIndex)(cardIndex)

        ' Only allow dragging if the card is face up
        If Not card.FaceUp Then
            Return
        End If

        ' Start dragging
        StartDragging(sender, card, "Tableau" & pileIndex, cardIndex, e)
    End Sub

    Private Sub StartDragging(sender As Control, card As Card, sourcePile As String, sourceIndex As Integer, e As MouseEventArgs)
        dragging = True
        dragCard = card
        dragSourcePile = sourcePile
        dragSourceIndex = sourceIndex
        ' This is the grab point relative to the clicked card. OnMouseMove subtracts it so that
        ' same point stays under the cursor.
        dragOffset = e.Location

        ' Create a visual representation of the card being dragged
        dragVisual = New PictureBox With {
            .Size = New Size(CARD_WIDTH, CARD_HEIGHT),
            .Location = sender.Parent.PointToClient(sender.PointToScreen(Point.Empty)),
            .BackColor = Color.White,
            .BorderStyle = BorderStyle.FixedSingle
        }

        AddHandler dragVisual.Paint, Sub(s, pe) DrawCard(pe.Graphics, dragCard, New Rectangle(0, 0, CARD_WIDTH, CARD_HEIGHT))
        Controls.Add(dragVisual)
        dragVisual.BringToFront()

        ' Allow the form to handle mouse movement and mouse up events during drag
        Capture = True
    End Sub

    Private Sub Game_MouseMove(sender As Object, e As MouseEventArgs)
        ' Only move cards if we're in a drag operation
        If dragging AndAlso draggedCards.Count > 0 Then
            ' Update the position of all dragged cards
            For Each cardPicture As PictureBox In draggedCards
                cardPicture.Location = New Point(e.X - dragOffset.X, e.Y - dragOffset.Y)
            Next
        End If
    End Sub

    Private Sub Game_MouseUp(sender As Object, e As MouseEventArgs)
        ' Only handle drop if we're in a drag operation
        If dragging Then
            ' Reset dragging state
            dragging = False

            ' Remove these event handlers to avoid duplicates
            RemoveHandler MouseMove, AddressOf Game_MouseMove
            RemoveHandler MouseUp, AddressOf Game_MouseUp

            ' Determine where the cards were dropped
            Dim dropPoint As Point = e.Location

            ' Check if the cards can be moved to a foundation pile
            For i As Integer = 0 To 3
                If foundationPictures(i).Bounds.Contains(dropPoint) Then
                    ' Potential drop on a foundation pile
                    If CanMoveToFoundation(dragCard, i) Then
                    End If
                End If
            Next

            ' Check if the cards can be moved to a tableau pile
            For i As Integer = 0 To 6
                Dim tableauArea As New Rectangle(PILE_OFFSET + (i * (CARD_WIDTH + 10)), 150, CARD_WIDTH, 347)
                If tableauArea.Contains(dropPoint) Then
                    ' Potential drop on a tableau pile
                    If CanMoveToTableau(dragCard, i) Then
                    End If
                End If
            Next

            ' Remove all dragged cards from UI
            For Each cardPicture As PictureBox In draggedCards
                Controls.Remove(cardPicture)
            Next
            draggedCards.Clear()

            ' Restore the original display
            UpdateDisplay()
        End If
    End Sub

    ''' <summary>
    ''' An empty foundation takes only an ace. Otherwise it takes the same suit, one rank higher,
    ''' e.g. 5 of Hearts onto 4 of Hearts.
    ''' </summary>
    Private Function CanMoveToFoundation(card As Card, foundationIndex As Integer) As Boolean
        Dim foundation As List(Of Card) = foundationPiles(foundationIndex)

        ' Check if the foundation pile is empty
        If foundation.Count = 0 Then
            ' Valid if the card is an Ace
            Return card.Rank = 1
        Else
            ' Get the top card of the foundation pile
            Dim topCard As Card = foundation.Last()

            ' Check if the foundation pile and the card correspond to the same suit
            ' and if the card is sequential in ascending order
            Return topCard.Suit = card.Suit AndAlso card.Rank = topCard.Rank + 1
        End If
    End Function

    ''' <summary>
    ''' An empty column takes only a king. Otherwise it takes a card one rank lower in the other
    ''' colour, e.g. a red 7 onto a black 8.
    ''' </summary>
    Private Function CanMoveToTableau(card As Card, tableauIndex As Integer) As Boolean
        Dim tableau As List(Of Card) = tableauPiles(tableauIndex)

        ' Check if the tableau pile is empty
        If tableau.Count = 0 Then
            ' Valid if the card is a King
            Return card.Rank = 13
        Else
            ' Get the top card of the tableau pile
            Dim topCard As Card = tableau.Last()

            ' Check if the top card is face up
            If Not topCard.FaceUp Then
                ' A face-down top card never accepts a card.
                Return False
            End If

            ' Check if colors are different and the card's rank is one less than top card
            Return topCard.GetColor() <> card.GetColor() AndAlso topCard.Rank = card.Rank + 1
        End If
    End Function


    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)

        ' Only move cards if we're in a drag operation
        If dragging AndAlso dragVisual IsNot Nothing Then
            ' Update the position of the dragged card visual
            dragVisual.Left = e.X - dragOffset.X
            dragVisual.Top = e.Y - dragOffset.Y
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)

        ' Only handle drop if we're in a drag operation
        If dragging Then
            ' Release mouse capture
            Capture = False

            ' Determine where the cards were dropped
            Dim dropPoint As Point = e.Location
            ' Ensures at most one destination receives the card, and a drop outside every pile
            ' leaves the piles unchanged.
            Dim moved As Boolean = False

            ' Check if the card can be moved to a foundation pile
            For i As Integer = 0 To 3
                If foundationPictures(i).Bounds.Contains(dropPoint) Then
                    If CanMoveToFoundation(dragCard, i) AndAlso CardsOnDraggedCard().Count = 0 Then
                        MoveCardToFoundation(i)
                        moved = True
                    End If
                    Exit For
                End If
            Next

            ' If not moved to foundation, check tableau piles
            If Not moved Then
                For i As Integer = 0 To 6
                    ' Columns use the same x formula as CreateControls and DisplayTableauPile (20
                    ' + i * 83). The band runs from y = 150 to 550, so a drop anywhere down a long
                    ' pile counts.
                    Dim tableauArea As New Rectangle(PILE_OFFSET + (i * (CARD_WIDTH + 10)), 150, CARD_WIDTH, 400)
                    If tableauArea.Contains(dropPoint) Then
                        If CanMoveToTableau(dragCard, i) Then
                            MoveCardToTableau(i)
                            moved = True
                        End If
                        Exit For
                    End If
                Next
            End If

            ' Remove the dragged card visual
            If dragVisual IsNot Nothing Then
                Controls.Remove(dragVisual)
                ' Disposing releases the copy's window handle; a new one is made for each drag.
                dragVisual.Dispose()
                dragVisual = Nothing
            End If

            ' Reset dragging state
            dragCard = Nothing
            dragSourcePile = ""
            dragSourceIndex = -1
            dragging = False

            ' Update the display
            UpdateDisplay()
        End If
    End Sub

    Private Sub MoveCardToFoundation(foundationIndex As Integer)
        ' Remove the card from the source pile
        RemoveDraggedCardFromSource()

        ' Add the card to the foundation pile
        foundationPiles(foundationIndex).Add(dragCard)

        ' Check if we need to turn over a new card in the source pile
        RevealNextTableauCard(dragSourcePile)
    End Sub

    Private Sub MoveCardToTableau(tableauIndex As Integer)
        Dim carried As List(Of Card) = CardsOnDraggedCard()
        ' Remove the card, with the cards on it, from the source pile
        RemoveDraggedCardFromSource()

        ' Add the card to the tableau pile, and the cards that lay on it on top
        tableauPiles(tableauIndex).Add(dragCard)
        tableauPiles(tableauIndex).AddRange(carried)

        ' Check if we need to turn over a new card in the source pile
        RevealNextTableauCard(dragSourcePile)
    End Sub

    Private Sub RemoveDraggedCardFromSource()
        If dragSourcePile = "Waste" Then
            ' For the waste, dragSourceIndex is always the last index, set in WasteCard_MouseDown.
            wastePile.RemoveAt(dragSourceIndex)
        ElseIf dragSourcePile.StartsWith("Foundation") Then
            ' Substring(10) strips "Foundation" and leaves the pile number.
            Dim index As Integer = Integer.Parse(dragSourcePile.Substring(10))
            foundationPiles(index).RemoveAt(dragSourceIndex)
        ElseIf dragSourcePile.StartsWith("Tableau") Then
            ' Substring(7) strips "Tableau" and leaves the pile number.
            Dim index As Integer = Integer.Parse(dragSourcePile.Substring(7))
            tableauPiles(index).RemoveRange(dragSourceIndex, tableauPiles(index).Count - dragSourceIndex)
        End If
    End Sub

    ''' <summary>
    ''' The cards that lie on the dragged card; only a tableau card can have any.
    ''' </summary>
    Private Function CardsOnDraggedCard() As List(Of Card)
        If Not dragSourcePile.StartsWith("Tableau") Then Return New List(Of Card)()
        Return tableauPiles(Integer.Parse(dragSourcePile.Substring(7))).Skip(dragSourceIndex + 1).ToList()
    End Function

    Private Sub RevealNextTableauCard(sourcePile As String)
        ' Check if the source pile is a tableau pile and turn over its top card
        If sourcePile.StartsWith("Tableau") Then
            ' Substring(7) strips "Tableau" and leaves the pile number.
            Dim pileIndex As Integer = Integer.Parse(sourcePile.Substring(7))
            ' The pile may be empty once its last card leaves. In that case nothing is flipped.
            If tableauPiles(pileIndex).Count > 0 Then
                Dim topCard As Card = tableauPiles(pileIndex)(tableauPiles(pileIndex).Count - 1)
                topCard.FaceUp = True
            End If
        End If
    End Sub

    Public Shared Sub Main()
        Application.EnableVisualStyles()
        ' This must run before the first window is created, so it comes before Application.Run.
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New form1())
    End Sub

End Class
