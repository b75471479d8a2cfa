''' <summary>
''' Runs a four-player card round in one Windows Forms window, with all players taking turns at the
''' same screen. The constructor builds the players and a 32-card deck, then the window and its
''' controls. Start Game resets that state and enables Deal Cards, which shuffles, deals eight cards
''' each and enables playing. Each Play Selected Card click moves the card picked through a card
''' button from the hand of the player on turn into the trick, then advances the turn. After each
''' change, UpdatePlayerDisplays and UpdateTrickDisplay rebuild labels and buttons from the shared
''' lists.
''' </summary>
Public Class Form1

    ' Rikken game instance variables
    Private players As New List(Of Player)
    ''' <summary>
    ''' Holds the 32 cards built by InitializeGame until DealCards moves every one of them into the
    ''' hands, so it is empty during play.
    ''' </summary>
    Private deck As New List(Of Card)
    ''' <summary>
    ''' Index into both players and playerPanels of the player on turn; btnPlayCard_Click steps it
    ''' through 0 to 3 and back to 0.
    ''' </summary>
    Private currentPlayerIndex As Integer = 0
    ''' <summary>
    ''' Cards of the current trick, in play order, as drawn by UpdateTrickDisplay.
    ''' </summary>
    Private trickCards As New List(Of Card)

    ' UI Controls
    Private WithEvents btnStartGame As Button
    Private WithEvents btnDealCards As Button
    Private WithEvents btnPlayCard As Button
    Private WithEvents lblStatus As Label
    ''' <summary>
    ''' One panel per player, in the same order as players, so UpdatePlayerDisplays pairs
    ''' playerPanels(i) with players(i).
    ''' </summary>
    Private playerPanels As New List(Of Panel)
    ''' <summary>
    ''' Position in the hand of the player on turn of the selected card button, or -1 when nothing is selected.
    ''' </summary>
    Private selectedCardIndex As Integer = -1

    ''' <summary>
    ''' Builds the game data first, then the window and its controls; no hands are dealt yet, so no
    ''' card buttons exist until Deal Cards is clicked.
    ''' </summary>
    Public Sub New()
        InitializeGame()
        SetupForm()
        CreateControls()
    End Sub

    ''' <summary>
    ''' Appends four players and 32 cards (four suits times eight ranks, 7 up to Ace) to the
    ''' existing lists, so callers must empty players and deck first, as ResetGame does.
    ''' </summary>
    Private Sub InitializeGame()
        ' Create 4 players
        players.Add(New Player("Player 1"))
        players.Add(New Player("Player 2"))
        players.Add(New Player("Player 3"))
        players.Add(New Player("Player 4"))

        ' Create a deck of cards
        Dim suits As String() = {"Hearts", "Diamonds", "Clubs", "Spades"}
        Dim ranks As String() = {"7", "8", "9", "10", "Jack", "Queen", "King", "Ace"}

        ' Suits form the outer loop, so the unshuffled deck runs from 7 of Hearts to Ace of
        ' Hearts, then through Diamonds, Clubs and Spades.
        For Each suit In suits
            For Each rank In ranks
                deck.Add(New Card(rank, suit))
            Next
        Next
    End Sub

    Private Sub SetupForm()
        Me.Text = "Rikken Dutch Card Game"
        Me.Size = New Size(1200, 800)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = Color.DarkGreen
    End Sub

    Private Sub CreateControls()
        ' Status label
        lblStatus = New Label()
        lblStatus.Text = "Welcome to Rikken! Click 'Start Game' to begin."
        lblStatus.Location = New Point(20, 20)
        lblStatus.Size = New Size(1140, 30)
        lblStatus.Font = New Font("Arial", 12, FontStyle.Bold)
        lblStatus.ForeColor = Color.White
        lblStatus.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(lblStatus)

        ' Start Game button
        btnStartGame = New Button()
        btnStartGame.Text = "Start Game"
        btnStartGame.Location = New Point(20, 60)
        btnStartGame.Size = New Size(150, 40)
        btnStartGame.Font = New Font("Arial", 10)
        btnStartGame.BackColor = Color.LightBlue
        Me.Controls.Add(btnStartGame)

        ' Deal Cards button
        btnDealCards = New Button()
        btnDealCards.Text = "Deal Cards"
        btnDealCards.Location = New Point(180, 60)
        btnDealCards.Size = New Size(150, 40)
        btnDealCards.Font = New Font("Arial", 10)
        btnDealCards.BackColor = Color.LightGreen
        btnDealCards.Enabled = False
        Me.Controls.Add(btnDealCards)

        ' Play Selected Card button
        btnPlayCard = New Button()
        btnPlayCard.Text = "Play Selected Card"
        btnPlayCard.Location = New Point(340, 60)
        btnPlayCard.Size = New Size(150, 40)
        btnPlayCard.Font = New Font("Arial", 10)
        btnPlayCard.BackColor = Color.LightCoral
        btnPlayCard.Enabled = False
        Me.Controls.Add(btnPlayCard)

        ' Create player panels: Player 1 bottom left (you), Player 2 top left,
        ' Player 3 top right, Player 4 bottom right
        Dim playerPositions As Point() = {
            New Point(100, 400),
            New Point(100, 100),
            New Point(900, 100),
            New Point(900, 400)
        }

        Dim playerNames As String() = {"Player 1 (You)", "Player 2", "Player 3", "Player 4"}

        ' Index i matches the players list, and each panel gets named labels that
        ' UpdatePlayerDisplays later finds again by Name.
        For i As Integer = 0 To 3
            Dim panel As New Panel()
            panel.Location = playerPositions(i)
            panel.Size = New Size(200, 200)
            panel.BackColor = Color.FromArgb(40, 40, 40)
            panel.BorderStyle = BorderStyle.FixedSingle
            ' Eight card buttons reach below the panel's edge: scrolling brings each one into view.
            panel.AutoScroll = True

            ' Player name
            Dim playerLabel As New Label()
            playerLabel.Text = playerNames(i)
            playerLabel.Location = New Point(10, 10)
            playerLabel.Size = New Size(180, 25)
            playerLabel.Font = New Font("Arial", 10, FontStyle.Bold)
            playerLabel.ForeColor = Color.White
            playerLabel.TextAlign = ContentAlignment.MiddleCenter
            panel.Controls.Add(playerLabel)

            ' Cards count label
            Dim cardsLabel As New Label()
            ' UpdatePlayerDisplays finds this label only by this Name, so renaming it here stops
            ' the card count from updating.
            cardsLabel.Name = "cardsLabel"
            cardsLabel.Text = "Cards: 0"
            cardsLabel.Location = New Point(10, 40)
            cardsLabel.Size = New Size(180, 25)
            cardsLabel.Font = New Font("Arial", 9)
            cardsLabel.ForeColor = Color.LightGray
            cardsLabel.TextAlign = ContentAlignment.MiddleLeft
            panel.Controls.Add(cardsLabel)

            ' Score label
            Dim scoreLabel As New Label()
            scoreLabel.Name = "scoreLabel"
            scoreLabel.Text = "Score: 0"
            scoreLabel.Location = New Point(10, 70)
            scoreLabel.Size = New Size(180, 25)
            scoreLabel.Font = New Font("Arial", 9)
            scoreLabel.ForeColor = Color.LightGray
            scoreLabel.TextAlign = ContentAlignment.MiddleLeft
            panel.Controls.Add(scoreLabel)

            playerPanels.Add(panel)
            Me.Controls.Add(panel)
        Next

        ' Create trick display area in the center
        Dim trickPanel As New Panel()
        trickPanel.Location = New Point(400, 250)
        trickPanel.Size = New Size(400, 150)
        trickPanel.BackColor = Color.FromArgb(60, 60, 60)
        trickPanel.BorderStyle = BorderStyle.Fixed3D

        ' Add trick panel label
        Dim trickLabel As New Label()
        trickLabel.Text = "Current Trick"
        trickLabel.Location = New Point(10, 10)
        trickLabel.Size = New Size(380, 25)
        trickLabel.Font = New Font("Arial", 11, FontStyle.Bold)
        trickLabel.ForeColor = Color.White
        trickLabel.TextAlign = ContentAlignment.MiddleCenter
        trickPanel.Controls.Add(trickLabel)

        Me.Controls.Add(trickPanel)
    End Sub

    ''' <summary>
    ''' Start Game stays enabled, so clicking it mid-round discards the hands in play and starts
    ''' over from an undealt deck.
    ''' </summary>
    Private Sub btnStartGame_Click(sender As Object, e As EventArgs) Handles btnStartGame.Click
        ResetGame()
        btnDealCards.Enabled = True
        lblStatus.Text = "Game started! Click 'Deal Cards' to begin."
    End Sub

    Private Sub btnDealCards_Click(sender As Object, e As EventArgs) Handles btnDealCards.Click
        ' DealCards always takes from the front of deck, so without this shuffle every round would
        ' hand each player the same cards.
        ShuffleDeck()
        DealCards()
        btnDealCards.Enabled = False
        btnPlayCard.Enabled = True
        lblStatus.Text = "Cards dealt! Player 1's turn. Select a card to play."
        UpdatePlayerDisplays()
    End Sub

    Private Sub btnPlayCard_Click(sender As Object, e As EventArgs) Handles btnPlayCard.Click
        ' -1 means no card button has been clicked since the last play or reset.
        If selectedCardIndex = -1 Then
            MessageBox.Show("Please select a card first!", "No Card Selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The index comes from the card buttons of players(currentPlayerIndex), whose hand it applies to.
        PlayCard(selectedCardIndex)
        ' Cleared because PlayCard removed the card, so the old index may now point at a different
        ' card or past the end of the hand.
        selectedCardIndex = -1

        ' Each play removes one card, so with eight cards dealt to each of four players this
        ' becomes true after the 32nd play.
        If players.All(Function(p) p.Hand.Count = 0) Then
            CalculateScores()
            lblStatus.Text = "Round over! Click 'Start Game' to play again."
            btnPlayCard.Enabled = False
            btnStartGame.Enabled = True
        Else
            ' Mod 4 wraps the turn from Player 4 (index 3) back to Player 1 (index 0).
            currentPlayerIndex = (currentPlayerIndex + 1) Mod 4
            lblStatus.Text = players(currentPlayerIndex).Name & "'s turn"
        End If
        ' Redrawn after the turn changes, so the card buttons now belong to the new player on
        ' turn.
        UpdatePlayerDisplays()
    End Sub

    Private Sub ResetGame()
        For Each player In players
            player.Hand.Clear()
            player.Score = 0
        Next

        ' Both lists are emptied before InitializeGame, which only appends; otherwise a second
        ' start would give eight players and 64 cards.
        deck.Clear()
        players.Clear()
        InitializeGame()
        ' With the trick emptied, the redraw leaves only the title label, showing 0 cards.
        trickCards.Clear()
        UpdateTrickDisplay()
        currentPlayerIndex = 0
        selectedCardIndex = -1
        UpdatePlayerDisplays()
    End Sub

    Private Sub ShuffleDeck()
        Dim rng As New Random()
        ' Sorting by a fresh random key for each card puts the 32 cards in random order, and deck
        ' is replaced by the new list.
        deck = deck.OrderBy(Function(x) rng.Next()).ToList()
    End Sub

    Private Sub DealCards()
        ' Deal 8 cards to each player
        For cardPosition As Integer = 0 To 7
            For Each player In players
                ' If the deck runs short, the remaining players are simply skipped rather than
                ' raising an error.
                If deck.Count > 0 Then
                    player.Hand.Add(deck(0))
                    deck.RemoveAt(0)
                End If
            Next
        Next
    End Sub

    Private Sub PlayCard(cardIndex As Integer)
        Dim currentPlayer = players(currentPlayerIndex)
        ' An out-of-range index is ignored, leaving both the hand and the trick unchanged.
        If cardIndex >= 0 AndAlso cardIndex < currentPlayer.Hand.Count Then
            Dim card = currentPlayer.Hand(cardIndex)
            ' A trick is four cards: the fifth starts a new one, so a finished trick stays shown
            ' until the next card.
            If trickCards.Count = 4 Then trickCards.Clear()
            trickCards.Add(card)
            ' RemoveAt shifts later cards down by one: playing index 2 from eight cards moves the
            ' old index 3 to 2, which is why the card buttons are rebuilt after every play.
            currentPlayer.Hand.RemoveAt(cardIndex)

            ' Update trick display
            UpdateTrickDisplay()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the contents of the center panel from trickCards: a title with the card count, then
    ''' one label per card in play order.
    ''' </summary>
    Private Sub UpdateTrickDisplay()
        ' Find and update the trick panel
        For Each ctrl In Me.Controls
            ' Player panels sit at other positions, so only the trick panel matches, and Exit For
            ' stops the loop once it is redrawn.
            If TypeOf ctrl Is Panel AndAlso CType(ctrl.Location, Point) = New Point(400, 250) Then
                Dim panel = DirectCast(ctrl, Panel)
                ' This clears every control, including the original title label, which is why the
                ' label is recreated below. The old labels are disposed to release their handles.
                For Each old As Control In panel.Controls.Cast(Of Control)().ToList()
                    old.Dispose()
                Next
                panel.Controls.Clear()

                ' Re-add the center label
                Dim trickLabel As New Label()
                trickLabel.Text = "Current Trick (" & trickCards.Count & " cards)"
                trickLabel.Location = New Point(10, 10)
                trickLabel.Size = New Size(380, 25)
                trickLabel.Font = New Font("Arial", 11, FontStyle.Bold)
                trickLabel.ForeColor = Color.White
                trickLabel.TextAlign = ContentAlignment.MiddleCenter
                panel.Controls.Add(trickLabel)

                ' Display played cards
                Dim xPos As Integer = 20
                For Each card In trickCards
                    Dim cardLabel As New Label()
                    cardLabel.Text = card.ToString()
                    cardLabel.Location = New Point(xPos, 50)
                    cardLabel.Size = New Size(80, 30)
                    cardLabel.Font = New Font("Arial", 9)
                    cardLabel.ForeColor = GetCardColor(card)
                    cardLabel.BackColor = Color.White
                    cardLabel.BorderStyle = BorderStyle.FixedSingle
                    cardLabel.TextAlign = ContentAlignment.MiddleCenter
                    panel.Controls.Add(cardLabel)
                    xPos += 85
                Next
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every refresh rebuilds the card buttons from scratch, so their Tag indexes always match the
    ''' current positions in the hand.
    ''' </summary>
    Private Sub UpdatePlayerDisplays()
        ' Relies on players and playerPanels having the same length; both hold four entries after
        ' construction and after ResetGame.
        For i As Integer = 0 To playerPanels.Count - 1
            Dim panel = playerPanels(i)
            Dim player = players(i)

            ' Update card count and score labels
            For Each ctrl In panel.Controls
                If ctrl.Name = "cardsLabel" Then
                    DirectCast(ctrl, Label).Text = "Cards: " & player.Hand.Count
                ElseIf ctrl.Name = "scoreLabel" Then
                    DirectCast(ctrl, Label).Text = "Score: " & player.Score
                End If
            Next

            ' Remove old card buttons
            Dim controlsToRemove As New List(Of Control)
            For Each ctrl In panel.Controls
                If TypeOf ctrl Is Button AndAlso ctrl.Name.StartsWith("cardBtn_") Then
                    controlsToRemove.Add(ctrl)
                End If
            Next
            For Each ctrl In controlsToRemove
                panel.Controls.Remove(ctrl)
                ctrl.Dispose()
            Next

            ' Only show the cards of the player on turn
            If i = currentPlayerIndex Then
                Dim yOffset As Integer = 100
                ' Buttons step 30 down from y 100, so a full hand of eight runs to y 310, below
                ' the 200-high panel.
                For cardIndex As Integer = 0 To player.Hand.Count - 1
                    Dim card = player.Hand(cardIndex)
                    Dim btn As New Button()
                    btn.Name = "cardBtn_" & cardIndex
                    btn.Text = card.ToString()
                    btn.Location = New Point(20, yOffset)
                    btn.Size = New Size(160, 25)
                    btn.Font = New Font("Arial", 9)
                    btn.ForeColor = GetCardColor(card)
                    btn.BackColor = Color.White
                    ' Tag carries the position in the hand, which CardButton_Click reads back as
                    ' selectedCardIndex.
                    btn.Tag = cardIndex
                    AddHandler btn.Click, AddressOf CardButton_Click
                    panel.Controls.Add(btn)
                    yOffset += 30
                Next
            End If
        Next
    End Sub

    Private Sub CardButton_Click(sender As Object, e As EventArgs)
        Dim btn = DirectCast(sender, Button)
        ' Picking another card just overwrites the previous index; nothing is played until Play
        ' Selected Card is clicked.
        selectedCardIndex = CInt(btn.Tag)

        ' Update button colors for selection
        For Each panel In playerPanels
            ' Only the panel of the player on turn holds card buttons, so only those are recoloured.
            For Each ctrl In panel.Controls
                If TypeOf ctrl Is Button AndAlso ctrl.Name.StartsWith("cardBtn_") Then
                    Dim cardBtn = DirectCast(ctrl, Button)
                    If CInt(cardBtn.Tag) = selectedCardIndex Then
                        cardBtn.BackColor = Color.Yellow
                    Else
                        cardBtn.BackColor = Color.White
                    End If
                End If
            Next
        Next

        ' The index is valid here because buttons exist only for the player on turn, and their
        ' Tags are positions in that hand.
        lblStatus.Text = "Selected: " & players(currentPlayerIndex).Hand(selectedCardIndex).ToString() & " - Click 'Play Selected Card'"
    End Sub

    ''' <summary>
    ''' Adds ten points per card still held, for example 30 for a hand of three; scores add up
    ''' across calls until ResetGame creates new players.
    ''' </summary>
    Private Sub CalculateScores()
        ' Simple scoring: 10 points per card remaining
        For Each player In players
            player.Score += player.Hand.Count * 10
        Next
    End Sub

    Private Function GetCardColor(card As Card) As Color
        ' Hearts and Diamonds are drawn red and every other suit black, on both the card buttons
        ' and the trick labels.
        If card.Suit = "Hearts" Or card.Suit = "Diamonds" Then
            Return Color.Red
        Else
            Return Color.Black
        End If
    End Function
End Class
