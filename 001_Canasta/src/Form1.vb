' Runs a one-player Canasta table on a Windows form. It builds a double deck with four jokers,
' shuffles it, deals eleven cards to one hand and turns one card face up; the player can then
' draw, take the whole discard pile, form melds and discard. All game state lives in the deck,
' discardPile, playerHand and playerMelds lists. Each action changes those lists and then calls
' UpdateDisplay, which rebuilds every card button from them. A card is selected only by painting
' its hand button yellow, and closing the form reports melded values minus the values still held
' in the hand.
Partial Public Class Form1
    ''' <summary>
    ''' Rank and suit are plain strings; the constructor derives the point value and the wild, joker
    ''' and red-three flags from them when the card is made.
    ''' </summary>
    Private Class Card
        Public Property Suit As String
        Public Property Rank As String
        Public Property Value As Integer
        Public Property IsWild As Boolean
        Public Property IsJoker As Boolean
        Public Property IsRedThree As Boolean
        Public Property Button As Button
        Public Sub New(cardSuit As String, cardRank As String)
            Me.Suit = cardSuit
            Me.Rank = cardRank
            Me.IsJoker = (cardRank = "Joker")
            ' A red three is a "3" of Hearts or Diamonds; jokers carry the suit "Joker", so they
            ' never qualify.
            Me.IsRedThree = (cardRank = "3" AndAlso (cardSuit = "Hearts" OrElse cardSuit = "Diamonds"))
            ' Value ladder, for example: Joker 50 and wild, "2" 20 and wild, "A" 20, "7" 5, "3" of
            ' Clubs 5, "3" of Hearts 100; a rank outside these branches keeps Value 0.
            If Me.IsJoker Then
                Me.Value = 50
                Me.IsWild = True
            ElseIf cardRank = "2" Then
                Me.Value = 20
                Me.IsWild = True
            ElseIf cardRank = "A" Then
                Me.Value = 20
            ElseIf cardRank = "K" OrElse cardRank = "Q" OrElse cardRank = "J" OrElse cardRank = "10" Then
                Me.Value = 10
            ElseIf cardRank = "9" OrElse cardRank = "8" OrElse cardRank = "7" OrElse cardRank = "6" OrElse cardRank = "5" OrElse cardRank = "4" Then
                Me.Value = 5
            ElseIf cardRank = "3" AndAlso Me.IsRedThree = False Then
                Me.Value = 5
            ElseIf IsRedThree Then
                Me.Value = 100
            End If
        End Sub
        Public Overrides Function ToString() As String
            Return $"{Rank} of {Suit}"
        End Function
    End Class
    ''' <summary>
    ''' Index 0 is the top of the deck, so dealing and drawing always take from the front.
    ''' </summary>
    Private deck As New List(Of Card)()
    ''' <summary>
    ''' The last element is the face-up top card, and new discards are appended after it.
    ''' </summary>
    Private discardPile As New List(Of Card)()
    Private drawPilePanel As Panel
    Private discardPilePanel As Panel
    Private playerHandPanel As Panel
    Private meldAreaPanel As Panel
    Private WithEvents btnDraw As Button
    Private WithEvents btnTakeDiscard As Button
    Private WithEvents btnMeld As Button
    Private WithEvents btnDiscard As Button
    Private playerHand As New List(Of Card)()
    ''' <summary>
    ''' Each inner list is one accepted meld, kept in creation order; CalculateScore adds its card
    ''' values.
    ''' </summary>
    Private playerMelds As New List(Of List(Of Card))()
    Private currentPlayerIndex As Integer = 0
    ''' <summary>
    ''' Set only after the first deal and checked on close, so a final score is shown only once a
    ''' game exists.
    ''' </summary>
    Private gameStarted As Boolean = False
    Public Sub New()
        MyBase.New()
        Text = "Canasta Card Game"
        Size = New Size(1200, 800)
        StartPosition = FormStartPosition.CenterScreen
        ' The order matters: the deck must be filled before StartNewGame shuffles it, and the
        ' panels and buttons must exist before UpdateDisplay fills them and UpdateButtonStates
        ' enables them.
        InitializeGame()
        SetupControls()
        StartNewGame()
    End Sub
    Private Sub InitializeGame()
        Dim suits() As String = {"Hearts", "Diamonds", "Clubs", "Spades"}
        Dim ranks() As String = {"A", "2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K"}
        ' Each of the two passes adds 52 suited cards and two jokers, giving 108 cards with four
        ' jokers.
        For i As Integer = 1 To 2
            For Each suit In suits
                For Each rank In ranks
                    deck.Add(New Card(suit, rank))
                Next
            Next
            For j As Integer = 1 To 2
                deck.Add(New Card("Joker", "Joker"))
            Next
        Next
    End Sub
    Private Sub SetupControls()
        drawPilePanel = New Panel() With {
            .Location = New Point(50, 50),
            .Size = New Size(100, 150),
            .BackColor = Color.DarkGreen,
            .BorderStyle = BorderStyle.FixedSingle
        }
        Controls.Add(drawPilePanel)
        discardPilePanel = New Panel() With {
            .Location = New Point(200, 50),
            .Size = New Size(100, 150),
            .BackColor = Color.LightGray,
            .BorderStyle = BorderStyle.FixedSingle
        }
        Controls.Add(discardPilePanel)
        playerHandPanel = New Panel() With {
            .Location = New Point(50, 250),
            .Size = New Size(1100, 150),
            .BackColor = Color.LightBlue,
            .BorderStyle = BorderStyle.FixedSingle,
            .AutoScroll = True
        }
        Controls.Add(playerHandPanel)
        meldAreaPanel = New Panel() With {
            .Location = New Point(50, 450),
            .Size = New Size(1100, 250),
            .BackColor = Color.Beige,
            .BorderStyle = BorderStyle.FixedSingle,
            .AutoScroll = True
        }
        Controls.Add(meldAreaPanel)
        btnDraw = New Button() With {
            .Text = "Draw Card",
            .Location = New Point(350, 50),
            .Size = New Size(100, 40),
            .Enabled = True
        }
        Controls.Add(btnDraw)
        btnTakeDiscard = New Button() With {
            .Text = "Take Discard",
            .Location = New Point(350, 100),
            .Size = New Size(100, 40),
            .Enabled = False
        }
        Controls.Add(btnTakeDiscard)
        btnMeld = New Button() With {
            .Text = "Make Meld",
            .Location = New Point(350, 150),
            .Size = New Size(100, 40),
            .Enabled = False
        }
        Controls.Add(btnMeld)
        btnDiscard = New Button() With {
            .Text = "Discard Card",
            .Location = New Point(350, 200),
            .Size = New Size(100, 40),
            .Enabled = False
        }
        Controls.Add(btnDiscard)
        Dim lblStatus As New Label() With {
            .Text = "Game Status: Ready",
            .Location = New Point(500, 50),
            .Size = New Size(300, 30),
            .Font = New Font("Arial", 12)
        }
        Controls.Add(lblStatus)
    End Sub
    Private Sub StartNewGame()
        ShuffleDeck()
        DealInitialCards()
        SetupDiscardPile()
        UpdateDisplay()
        gameStarted = True
    End Sub
    Private Sub ShuffleDeck()
        Dim rng As New Random()
        ' Sorting by a random key per card produces a new order, and the deck field is replaced by
        ' the sorted copy.
        deck = deck.OrderBy(Function(x) rng.Next()).ToList()
    End Sub
    Private Sub DealInitialCards()
        playerHand.Clear()
        ' Takes eleven cards from the top; if the deck runs out first, the hand is simply shorter.
        For i As Integer = 1 To 11
            If deck.Count > 0 Then
                playerHand.Add(deck(0))
                deck.RemoveAt(0)
            End If
        Next
    End Sub
    Private Sub SetupDiscardPile()
        ' The pile is cleared first so a restart leaves nothing behind, then it starts with the
        ' next card from the top of the deck.
        discardPile.Clear()
        If deck.Count > 0 Then
            discardPile.Add(deck(0))
            deck.RemoveAt(0)
        End If
    End Sub
    Private Sub UpdateDisplay()
        ' The old cards are disposed, so their window handles do not pile up over a game.
        For Each panel In {drawPilePanel, discardPilePanel, playerHandPanel, meldAreaPanel}
            ' A copy of the collection is iterated so the loop is unaffected if disposing a
            ' control removes it from its panel.
            For Each old As Control In panel.Controls.Cast(Of Control)().ToList()
                old.Dispose()
            Next
        Next
        drawPilePanel.Controls.Clear()
        discardPilePanel.Controls.Clear()
        playerHandPanel.Controls.Clear()
        meldAreaPanel.Controls.Clear()
        ' With an empty deck no deck button is drawn, so clicking the pile can no longer draw; the
        ' label shows how many cards remain.
        If deck.Count > 0 Then
            Dim drawCountLabel As New Label() With {
                .Text = $"Draw: {deck.Count}",
                .Location = New Point(10, 10),
                .ForeColor = Color.White,
                .Font = New Font("Arial", 10)
            }
            drawPilePanel.Controls.Add(drawCountLabel)
            Dim drawButton As New Button() With {
                .Text = "Deck",
                .Location = New Point(10, 40),
                .Size = New Size(80, 100),
                .BackColor = Color.Blue,
                .ForeColor = Color.White,
                .Font = New Font("Arial", 8)
            }
            ' This in-panel deck button and the btnDraw button both lead to DrawCard_Click.
            AddHandler drawButton.Click, AddressOf DrawCard_Click
            drawPilePanel.Controls.Add(drawButton)
        End If
        ' Only the top card is shown, but clicking it takes the whole pile through
        ' DiscardPile_Click.
        If discardPile.Count > 0 Then
            Dim topCard = discardPile.Last()
            Dim discardButton As New Button() With {
                .Text = $"{topCard.Rank}" & vbCrLf & $"{topCard.Suit}",
                .Location = New Point(10, 40),
                .Size = New Size(80, 100),
                .BackColor = GetCardColor(topCard),
                .ForeColor = Color.Black,
                .Font = New Font("Arial", 8),
                .Tag = topCard
            }
            AddHandler discardButton.Click, AddressOf DiscardPile_Click
            discardPilePanel.Controls.Add(discardButton)
        End If
        ' Hand buttons sit 75 px apart (70 wide plus a 5 px gap). For example, the 11th card
        ' starts at 10 + 10 × 75 = 760, and AutoScroll covers hands wider than the panel.
        Dim xPos As Integer = 10
        For i As Integer = 0 To playerHand.Count - 1
            Dim handCard = playerHand(i)
            Dim cardButton As New Button() With {
                .Text = $"{handCard.Rank}" & vbCrLf & $"{handCard.Suit}",
                .Location = New Point(xPos, 10),
                .Size = New Size(70, 120),
                .BackColor = GetCardColor(handCard),
                .ForeColor = Color.Black,
                .Font = New Font("Arial", 8),
                .Tag = handCard
            }
            ' Tag links the button back to its Card for selection. Every rebuild repaints buttons
            ' in suit colours, so any selection is lost after each action.
            AddHandler cardButton.Click, AddressOf PlayerCard_Click
            playerHandPanel.Controls.Add(cardButton)
            xPos += 75
        Next
        xPos = 10
        For Each meld In playerMelds
            ' The group width fits its cards at 55 px each, with a minimum of 200. A 3-card meld
            ' gets 200, a 5-card meld gets 10 + 275 = 285, and the next group starts 10 px past
            ' this one.
            Dim meldGroupPanel As New Panel() With {
                .Location = New Point(xPos, 10),
                .Size = New Size(Math.Max(200, 10 + meld.Count * 55), 100),
                .BackColor = Color.LightGreen,
                .BorderStyle = BorderStyle.FixedSingle
            }
            Dim meldX As Integer = 5
            For Each meldCard In meld
                ' Meld buttons get no Tag and no click handler, so melded cards cannot be selected
                ' or moved back.
                Dim cardButton As New Button() With {
                    .Text = $"{meldCard.Rank}" & vbCrLf & $"{meldCard.Suit}",
                    .Location = New Point(meldX, 10),
                    .Size = New Size(50, 80),
                    .BackColor = GetCardColor(meldCard),
                    .ForeColor = Color.Black,
                    .Font = New Font("Arial", 7)
                }
                meldGroupPanel.Controls.Add(cardButton)
                meldX += 55
            Next
            meldAreaPanel.Controls.Add(meldGroupPanel)
            xPos += meldGroupPanel.Width + 10
        Next
        UpdateButtonStates()
    End Sub
    Private Function GetCardColor(card As Card) As Color
        If card.Suit = "Hearts" OrElse card.Suit = "Diamonds" Then
            Return Color.LightPink
        ElseIf card.Suit = "Joker" Then
            Return Color.Purple
        Else
            Return Color.LightGray
        End If
    End Function
    Private Sub UpdateButtonStates()
        ' Take Discard needs both a pile and a non-empty hand, Meld needs at least three cards in
        ' hand, and Discard needs any card; btnDraw is not changed here.
        btnTakeDiscard.Enabled = (discardPile.Count > 0 AndAlso playerHand.Count > 0)
        btnMeld.Enabled = (playerHand.Count >= 3)
        btnDiscard.Enabled = (playerHand.Count > 0)
    End Sub
    Private Sub DrawCard_Click(sender As Object, e As EventArgs)
        ' Does nothing on an empty deck; otherwise the top card goes to the end of the hand.
        If deck.Count > 0 Then
            playerHand.Add(deck(0))
            deck.RemoveAt(0)
            UpdateDisplay()
        End If
    End Sub
    Private Sub DiscardPile_Click(sender As Object, e As EventArgs)
        If discardPile.Count > 0 Then
            ' The whole pile moves into the hand in pile order, bottom card first, leaving the
            ' pile empty.
            playerHand.AddRange(discardPile)
            discardPile.Clear()
            UpdateDisplay()
        End If
    End Sub
    Private Sub PlayerCard_Click(sender As Object, e As EventArgs)
        Dim clickedButton = DirectCast(sender, Button)
        Dim clickedCard = DirectCast(clickedButton.Tag, Card)
        ' Toggles the card: a suit-coloured button turns yellow (selected), and any other colour
        ' reverts to the suit colour. This works because yellow differs from every colour
        ' GetCardColor returns.
        If clickedButton.BackColor = GetCardColor(clickedCard) Then
            clickedButton.BackColor = Color.Yellow
        Else
            clickedButton.BackColor = GetCardColor(clickedCard)
        End If
    End Sub
    Private Sub btnDraw_Click(sender As Object, e As EventArgs) Handles btnDraw.Click
        ' Reuses the pile handler; sender is btnDraw here, which DrawCard_Click ignores.
        DrawCard_Click(sender, e)
    End Sub
    Private Sub btnTakeDiscard_Click(sender As Object, e As EventArgs) Handles btnTakeDiscard.Click
        DiscardPile_Click(sender, e)
    End Sub
    Private Sub btnMeld_Click(sender As Object, e As EventArgs) Handles btnMeld.Click
        Dim selectedCards As New List(Of Card)()
        ' Selection is read by scanning hand buttons for yellow, in panel order, which follows
        ' hand order.
        For Each ctrl As Control In playerHandPanel.Controls
            If TypeOf ctrl Is Button Then
                Dim btn = DirectCast(ctrl, Button)
                If btn.BackColor = Color.Yellow AndAlso btn.Tag IsNot Nothing Then
                    selectedCards.Add(DirectCast(btn.Tag, Card))
                End If
            End If
        Next
        If selectedCards.Count >= 3 Then
            ' The base rank comes from the first non-wild card; if every selected card is wild, it
            ' stays the first card's rank and the meld passes. For example, 7, 2, 7 gives base "7"
            ' and is valid; with 7, 8, Joker the 8 fails the check.
            Dim baseRank = selectedCards(0).Rank
            For Each selCard In selectedCards
                If selCard.IsWild = False Then
                    baseRank = selCard.Rank
                    Exit For
                End If
            Next
            Dim validMeld = True
            For Each selCard In selectedCards
                If selCard.IsWild = False AndAlso selCard.Rank <> baseRank Then
                    validMeld = False
                    Exit For
                End If
            Next
            If validMeld Then
                For Each selCard In selectedCards
                    ' Card does not override Equals, so Remove takes out this exact object even
                    ' when both decks supply the same rank and suit.
                    playerHand.Remove(selCard)
                Next
                ' The selection list itself becomes the stored meld.
                playerMelds.Add(selectedCards)
                UpdateDisplay()
            Else
                MessageBox.Show("Invalid meld! Cards must be of same rank or wild cards.")
            End If
        Else
            MessageBox.Show("Select at least 3 cards for a meld!")
        End If
    End Sub
    Private Sub btnDiscard_Click(sender As Object, e As EventArgs) Handles btnDiscard.Click
        Dim selectedCard As Card = Nothing
        For Each ctrl As Control In playerHandPanel.Controls
            If TypeOf ctrl Is Button Then
                Dim btn = DirectCast(ctrl, Button)
                If btn.BackColor = Color.Yellow AndAlso btn.Tag IsNot Nothing Then
                    ' Only the first yellow card in panel order is discarded; any others lose
                    ' their highlight when UpdateDisplay rebuilds the hand.
                    selectedCard = DirectCast(btn.Tag, Card)
                    Exit For
                End If
            End If
        Next
        If selectedCard IsNot Nothing Then
            playerHand.Remove(selectedCard)
            ' Appending makes this card the visible top of the pile.
            discardPile.Add(selectedCard)
            UpdateDisplay()
        Else
            MessageBox.Show("Select a card to discard!")
        End If
    End Sub
    ''' <summary>
    ''' Melded values are added and held values subtracted. For example, a meld of 7, 7, 2 scores 5
    ''' + 5 + 20 = 30; holding A and K costs 30, giving 0. A red three left in hand costs 100.
    ''' </summary>
    Private Function CalculateScore() As Integer
        Dim score As Integer = 0
        For Each meld In playerMelds
            For Each meldCard In meld
                score += meldCard.Value
            Next
        Next
        For Each handCard In playerHand
            score -= handCard.Value
        Next
        Return score
    End Function
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' The score appears only after a deal has happened, and closing continues either way.
        If gameStarted Then
            Dim finalScore = CalculateScore()
            MessageBox.Show($"Game Over! Final Score: {finalScore}", "Canasta")
        End If
        ' The base call raises the FormClosing event for any other handlers.
        MyBase.OnFormClosing(e)
    End Sub
End Class
