''' <summary>
''' A single-player Mau-Mau card game in a Windows Forms window, where the player empties a hand by
''' playing cards that match the top of the discard pile in suit or value. The constructor builds
''' the window, creates all controls, then deals a game. That order matters because dealing redraws
''' panels and buttons that must already exist. Three lists hold the state: the draw deck, the hand
''' and the discard pile. During a game, cards move only from deck to hand or pile, and from hand to
''' pile. Each button or card click changes these lists or the selected index, then calls
''' UpdateDisplay, which rebuilds all card controls from the lists and resets the button states.
''' </summary>
Public Class Form1

   ''' <summary>
   ''' One card's suit symbol and value string; ToString joins value then suit, so the ten of hearts
   ''' prints as "10♥", the form used in the status messages.
   ''' </summary>
   Private Class Card
      Public Property Suit As String
      Public Property Value As String
      Public Property Color As Color
      Public Property Panel As Panel

      Public Overrides Function ToString() As String
         Return Value & Suit
      End Function
   End Class


   Private WithEvents btnNewGame As Button
    Private WithEvents btnDrawCard As Button
    Private WithEvents btnPlayCard As Button

    Private lblPlayerHand As Label
    Private lblDiscardPile As Label
    Private lblDeck As Label
    Private lblStatus As Label

    Private playerHandPanel As Panel
    Private discardPilePanel As Panel
    Private deckPanel As Panel

    ' Game state
    Private playerCards As New List(Of Card)
    Private discardPile As New List(Of Card)
    Private deck As New List(Of Card)
    ''' <summary>
    ''' Position in playerCards of the selected card, or -1 when none is selected; it is set to -1
    ''' on a new deal and after a play, and UpdateDisplay enables Play only while it lies inside the
    ''' current hand.
    ''' </summary>
    Private selectedCardIndex As Integer = -1

    ' Card definitions
    Private suits As String() = {"♠", "♥", "♦", "♣"}
    ''' <summary>
    ''' Four suits times these eight values give a 32-card deck.
    ''' </summary>
    Private values As String() = {"7", "8", "9", "10", "J", "Q", "K", "A"}

   ''' <summary>
   ''' InitializeGame must run after CreateControls because it calls UpdateDisplay and UpdateStatus,
   ''' which use the panels, buttons and status label; the welcome text set in CreateControls is
   ''' therefore replaced by the start message before the window is shown.
   ''' </summary>
   Public Sub New()
      InitializeForm()
      CreateControls()
      InitializeGame()
   End Sub

   Private Sub InitializeForm()
      Me.Text = "Mau-Mau Card Game"
      Me.Size = New Size(900, 700)
      Me.StartPosition = FormStartPosition.CenterScreen
      Me.BackColor = Color.DarkGreen
   End Sub

   Private Sub CreateControls()
      ' Title label
      Dim lblTitle As New Label()
      lblTitle.Text = "♠♥♦♣ MAU-MAU ♣♦♥♠"
      lblTitle.Font = New Font("Arial", 24, FontStyle.Bold)
      lblTitle.ForeColor = Color.Gold
      lblTitle.Size = New Size(400, 40)
      lblTitle.Location = New Point(250, 10)
      lblTitle.TextAlign = ContentAlignment.MiddleCenter
      Me.Controls.Add(lblTitle)

      ' Status label
      lblStatus = New Label()
      lblStatus.Text = "Welcome to Mau-Mau! Click 'New Game' to start."
      lblStatus.Font = New Font("Arial", 12, FontStyle.Bold)
      lblStatus.ForeColor = Color.White
      lblStatus.Size = New Size(800, 30)
      lblStatus.Location = New Point(50, 60)
      lblStatus.TextAlign = ContentAlignment.MiddleCenter
      Me.Controls.Add(lblStatus)

      ' Deck panel (left side)
      lblDeck = New Label()
      lblDeck.Text = "DECK"
      lblDeck.Font = New Font("Arial", 10, FontStyle.Bold)
      lblDeck.ForeColor = Color.White
      lblDeck.Size = New Size(100, 20)
      lblDeck.Location = New Point(100, 120)
      lblDeck.TextAlign = ContentAlignment.MiddleCenter
      Me.Controls.Add(lblDeck)

      deckPanel = New Panel()
      deckPanel.Size = New Size(80, 120)
      deckPanel.Location = New Point(110, 150)
      deckPanel.BackColor = Color.DarkBlue
      deckPanel.BorderStyle = BorderStyle.FixedSingle
      Me.Controls.Add(deckPanel)

      ' Discard pile panel
      lblDiscardPile = New Label()
      lblDiscardPile.Text = "DISCARD PILE"
      lblDiscardPile.Font = New Font("Arial", 10, FontStyle.Bold)
      lblDiscardPile.ForeColor = Color.White
      lblDiscardPile.Size = New Size(120, 20)
      lblDiscardPile.Location = New Point(300, 120)
      lblDiscardPile.TextAlign = ContentAlignment.MiddleCenter
      Me.Controls.Add(lblDiscardPile)

      discardPilePanel = New Panel()
      discardPilePanel.Size = New Size(80, 120)
      discardPilePanel.Location = New Point(320, 150)
      discardPilePanel.BackColor = Color.DarkRed
      discardPilePanel.BorderStyle = BorderStyle.FixedSingle
      Me.Controls.Add(discardPilePanel)

      ' Player hand label
      lblPlayerHand = New Label()
      lblPlayerHand.Text = "YOUR HAND"
      lblPlayerHand.Font = New Font("Arial", 12, FontStyle.Bold)
      lblPlayerHand.ForeColor = Color.White
      lblPlayerHand.Size = New Size(200, 30)
      lblPlayerHand.Location = New Point(350, 350)
      lblPlayerHand.TextAlign = ContentAlignment.MiddleCenter
      Me.Controls.Add(lblPlayerHand)

      ' Player hand panel (bottom)
      playerHandPanel = New Panel()
      playerHandPanel.Size = New Size(800, 150)
      playerHandPanel.Location = New Point(50, 380)
      playerHandPanel.BackColor = Color.FromArgb(0, 50, 0)
      playerHandPanel.BorderStyle = BorderStyle.FixedSingle
      playerHandPanel.AutoScroll = True
      Me.Controls.Add(playerHandPanel)

      ' New Game button
      btnNewGame = New Button()
      btnNewGame.Text = "New Game"
      btnNewGame.Size = New Size(120, 40)
      btnNewGame.Location = New Point(100, 300)
      btnNewGame.Font = New Font("Arial", 10, FontStyle.Bold)
      btnNewGame.BackColor = Color.SteelBlue
      btnNewGame.ForeColor = Color.White
      Me.Controls.Add(btnNewGame)

      ' Draw Card button
      btnDrawCard = New Button()
      btnDrawCard.Text = "Draw Card"
      btnDrawCard.Size = New Size(120, 40)
      btnDrawCard.Location = New Point(250, 300)
      btnDrawCard.Font = New Font("Arial", 10, FontStyle.Bold)
      btnDrawCard.BackColor = Color.SteelBlue
      btnDrawCard.ForeColor = Color.White
      ' Draw and Play start disabled; UpdateDisplay then enables them from the deck size and the
      ' selection.
      btnDrawCard.Enabled = False
      Me.Controls.Add(btnDrawCard)

      ' Play Card button
      btnPlayCard = New Button()
      btnPlayCard.Text = "Play Card"
      btnPlayCard.Size = New Size(120, 40)
      btnPlayCard.Location = New Point(400, 300)
      btnPlayCard.Font = New Font("Arial", 10, FontStyle.Bold)
      btnPlayCard.BackColor = Color.SteelBlue
      btnPlayCard.ForeColor = Color.White
      btnPlayCard.Enabled = False
      Me.Controls.Add(btnPlayCard)
   End Sub

   ''' <summary>
   ''' Each call rebuilds and reshuffles a full 32-card deck, so a new game never carries cards
   ''' over; dealing takes cards from index 0, five to the hand and one to the discard pile, leaving
   ''' 26 in the deck.
   ''' </summary>
   Private Sub InitializeGame()
      ' Create deck
      deck.Clear()
      For Each suit In suits
         ' Hearts and diamonds get red, spades and clubs black; the colour is stored on the card
         ' and used for both labels when it is drawn.
         Dim cardColor As Color = If(suit = "♥" OrElse suit = "♦", Color.Red, Color.Black)
         For Each value In values
            deck.Add(New Card() With {.Suit = suit, .Value = value, .Color = cardColor})
         Next
      Next

      ' Shuffle deck
      ShuffleDeck()

      ' Deal initial hand (5 cards)
      playerCards.Clear()
      ' The old selection would point into the previous hand, so it is cleared before the new hand
      ' is dealt.
      selectedCardIndex = -1
      For i = 1 To 5
         If deck.Count > 0 Then
            playerCards.Add(deck(0))
            deck.RemoveAt(0)
         End If
      Next

      ' Start discard pile with one card
      discardPile.Clear()
      If deck.Count > 0 Then
         discardPile.Add(deck(0))
         deck.RemoveAt(0)
      End If

      ' Update display
      UpdateDisplay()
      UpdateStatus("Game started! Select a card from your hand.")
   End Sub

   ''' <summary>
   ''' Fisher–Yates shuffle: i walks down from the last index to 1 and swaps position i with a
   ''' random j from 0 to i inclusive, hence i + 1, since Random.Next excludes its upper bound; at i
   ''' = 31, j can be any of 0 to 31, and each position is final once passed.
   ''' </summary>
   Private Sub ShuffleDeck()
      Dim random As New Random()
      For i = deck.Count - 1 To 1 Step -1
         Dim j = random.Next(0, i + 1)
         Dim temp = deck(i)
         deck(i) = deck(j)
         deck(j) = temp
      Next
   End Sub

   ''' <summary>
   ''' Rebuilds every card control from the lists instead of updating them, so any change to deck,
   ''' hand, discard pile or selection is shown simply by calling this afterwards.
   ''' </summary>
   Private Sub UpdateDisplay()
      ' Clear panels, disposing the old cards to release their handles
      For Each panel In {playerHandPanel, discardPilePanel, deckPanel}
         ' The child controls are copied with ToList before disposing, because disposing a control
         ' removes it from its parent's Controls collection, which would otherwise change under
         ' the loop.
         For Each old As Control In panel.Controls.Cast(Of Control)().ToList()
            old.Dispose()
         Next
      Next
      playerHandPanel.Controls.Clear()
      discardPilePanel.Controls.Clear()
      deckPanel.Controls.Clear()

      ' Display deck (back)
      Dim lblDeckBack As New Label()
      ' The deck shows only its count, for example "26" over "Cards" right after dealing.
      lblDeckBack.Text = deck.Count.ToString() & vbCrLf & "Cards"
      lblDeckBack.Font = New Font("Arial", 10, FontStyle.Bold)
      lblDeckBack.ForeColor = Color.White
      lblDeckBack.Size = New Size(80, 120)
      lblDeckBack.TextAlign = ContentAlignment.MiddleCenter
      deckPanel.Controls.Add(lblDeckBack)

      ' Display discard pile
      If discardPile.Count > 0 Then
         ' Only the top card, the last in the list, is drawn; CanPlayCard compares against the
         ' same card.
         DisplayCard(discardPile.Last(), discardPilePanel, False)
      End If

      ' Display player's cards
      Dim xOffset = 10
      For i = 0 To playerCards.Count - 1
         Dim cardPanel = CreateCardPanel(playerCards(i), i)
         cardPanel.Location = New Point(xOffset, 10)
         playerHandPanel.Controls.Add(cardPanel)
         xOffset += 90
      Next

      ' Update button states
      btnDrawCard.Enabled = deck.Count > 0
      btnPlayCard.Enabled = selectedCardIndex >= 0 AndAlso selectedCardIndex < playerCards.Count
   End Sub

    ''' <summary>
    ''' The index stored in Tag is how CardPanel_Click knows which card was clicked; it stays valid
    ''' only until the next rebuild, when indexes are reassigned from the list order.
    ''' </summary>
    Private Function CreateCardPanel(card As Card, index As Integer) As Panel
        Dim panel As New Panel()
        panel.Size = New Size(80, 120)
        panel.BackColor = Color.White
        panel.BorderStyle = BorderStyle.FixedSingle
        panel.Tag = index

        ' Card suit in center
        Dim lblSuit As New Label()
        lblSuit.Text = card.Suit
        lblSuit.Font = New Font("Arial", 24, FontStyle.Bold)
        lblSuit.ForeColor = card.Color
        lblSuit.Size = New Size(40, 40)
        lblSuit.Location = New Point(20, 40)
        lblSuit.TextAlign = ContentAlignment.MiddleCenter
        panel.Controls.Add(lblSuit)

        ' Card value at top
        Dim lblValue As New Label()
        lblValue.Text = card.Value
        lblValue.Font = New Font("Arial", 14, FontStyle.Bold)
        lblValue.ForeColor = card.Color
        lblValue.Size = New Size(40, 26)
        lblValue.Location = New Point(20, 10)
        lblValue.TextAlign = ContentAlignment.MiddleCenter
        panel.Controls.Add(lblValue)

        ' Add click handler
        AddHandler panel.Click, AddressOf CardPanel_Click

        ' Highlight if selected
        If index = selectedCardIndex Then
            panel.BackColor = Color.LightYellow
            panel.BorderStyle = BorderStyle.Fixed3D
        End If

        Return panel
    End Function

   ''' <summary>
   ''' Same layout as CreateCardPanel but with no Tag, click handler or highlight, so the discard
   ''' card cannot be selected; the panel keeps its default location and fills the 80×120 container.
   ''' </summary>
   Private Sub DisplayCard(card As Card, container As Panel, interactive As Boolean)
      Dim panel As New Panel()
      panel.Size = New Size(80, 120)
      panel.BackColor = Color.White
      panel.BorderStyle = BorderStyle.FixedSingle

      ' Card suit in center
      Dim lblSuit As New Label()
      lblSuit.Text = card.Suit
      lblSuit.Font = New Font("Arial", 24, FontStyle.Bold)
      lblSuit.ForeColor = card.Color
      lblSuit.Size = New Size(40, 40)
      lblSuit.Location = New Point(20, 40)
      lblSuit.TextAlign = ContentAlignment.MiddleCenter
      panel.Controls.Add(lblSuit)

      ' Card value at top
      Dim lblValue As New Label()
      lblValue.Text = card.Value
      lblValue.Font = New Font("Arial", 14, FontStyle.Bold)
      lblValue.ForeColor = card.Color
      lblValue.Size = New Size(40, 26)
      lblValue.Location = New Point(20, 10)
      lblValue.TextAlign = ContentAlignment.MiddleCenter
      panel.Controls.Add(lblValue)

      container.Controls.Add(panel)
   End Sub

   Private Sub CardPanel_Click(sender As Object, e As EventArgs)
      Dim panel As Panel = DirectCast(sender, Panel)
      ' The clicked panel is itself disposed by the rebuild below; only the index read from its
      ' Tag is used afterwards.
      selectedCardIndex = CInt(panel.Tag)
      UpdateDisplay()
      UpdateStatus("Card selected: " & playerCards(selectedCardIndex).ToString())
   End Sub

   Private Sub UpdateStatus(message As String)
      lblStatus.Text = message
   End Sub

   ''' <summary>
   ''' With 9♠ on top, 9♥ or K♠ may be played but K♥ may not; an empty pile accepts any card,
   ''' although a deal always starts with one card on it.
   ''' </summary>
   Private Function CanPlayCard(card As Card) As Boolean
      ' A card can be played if it matches the top discard card's suit or value
      If discardPile.Count = 0 Then Return True

      Dim topCard = discardPile.Last()
      Return card.Suit = topCard.Suit OrElse card.Value = topCard.Value
   End Function

   Private Sub btnNewGame_Click(sender As Object, e As EventArgs) Handles btnNewGame.Click
      InitializeGame()
   End Sub

   Private Sub btnDrawCard_Click(sender As Object, e As EventArgs) Handles btnDrawCard.Click
      If deck.Count > 0 Then
         playerCards.Add(deck(0))
         deck.RemoveAt(0)
         ' Selects the newly drawn card, now last in the hand, so UpdateDisplay enables Play for
         ' it at once.
         selectedCardIndex = playerCards.Count - 1
         UpdateDisplay()
         UpdateStatus("You drew a card. Select it to play.")
      Else
         UpdateStatus("Deck is empty!")
      End If
   End Sub

   Private Sub btnPlayCard_Click(sender As Object, e As EventArgs) Handles btnPlayCard.Click
      ' If the index is out of range the click does nothing.
      If selectedCardIndex >= 0 AndAlso selectedCardIndex < playerCards.Count Then
         Dim card = playerCards(selectedCardIndex)

         If CanPlayCard(card) Then
            ' The card becomes the new top of the pile; the selection is cleared because the cards
            ' after it shift down one index.
            discardPile.Add(card)
            playerCards.RemoveAt(selectedCardIndex)
            selectedCardIndex = -1

            ' Check for win
            If playerCards.Count = 0 Then
               UpdateStatus("Congratulations! You won! Click 'New Game' to play again.")
               btnPlayCard.Enabled = False
               btnDrawCard.Enabled = False
            Else
               UpdateStatus("Card played: " & card.ToString())
            End If

            UpdateDisplay()
            ' UpdateDisplay enables Draw again whenever the deck still has cards, so after a win
            ' it is switched off once more here; Play stays off because the selection is -1.
            If playerCards.Count = 0 Then
               btnDrawCard.Enabled = False
            End If
         Else
            ' A rejected card leaves all lists and the selection unchanged; discardPile.Last() has
            ' a card to return here because CanPlayCard returns False only when the pile is
            ' non-empty.
            UpdateStatus("Cannot play " & card.ToString() & " on " & discardPile.Last().ToString())
         End If
      End If
   End Sub
End Class
