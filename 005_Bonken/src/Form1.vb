Public Class Form1
    ' Game state variables
    Private deck As New List(Of Card)
    Private players As New List(Of Player)
    Private currentPlayerIndex As Integer = 0
    Private gameStarted As Boolean = False
    Private WithEvents turnTimer As New Timer()

    ' UI elements
    Private mainPanel As Panel
    Private playerPanels As New List(Of Panel)
    Private handPanels As New List(Of FlowLayoutPanel)
    Private scoreLabels As New List(Of Label)
    Private messageLabel As Label
    Private statusLabel As Label
    Private startButton As Button
    Private askButton As Button
    Private drawButton As Button

    ' Card UI elements
    Private cardButtons As New List(Of Button)

    ' Class to represent a playing card
    Private Class Card
        Public Property Suit As String
        Public Property Rank As String
        Public Property Value As Integer

        Public Overrides Function ToString() As String
            Return $"{Rank} of {Suit}"
        End Function

        Public Function GetImageName() As String
            ' For example, Rank "10" and Suit "Hearts" give "10_of_hearts".
            Return $"{Rank}_of_{Suit}".ToLower()
        End Function
    End Class

    ' Class to represent a player
    Private Class Player
        Public Property Name As String
        Public Property Hand As New List(Of Card)
        Public Property Sets As New List(Of List(Of Card))
        Public Property Score As Integer = 0
        Public Property IsAI As Boolean = False

        Public Sub New(playerName As String, Optional isAiPlayer As Boolean = False)
            Me.Name = playerName
            Me.IsAI = isAiPlayer
        End Sub
    End Class

    Public Sub New()
        InitializeForm()
        InitializeGame()
    End Sub

    Private Sub InitializeForm()
        ' Set up form appearance and layout
        Me.Text = "Bonken - Dutch Card Game"
        Me.Size = New Size(1200, 800)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = Color.DarkGreen ' Classic card game table color

        ' Create main panel that fills the form
        mainPanel = New Panel()
        mainPanel.Dock = DockStyle.Fill
        mainPanel.BackColor = Color.DarkGreen
        Me.Controls.Add(mainPanel)

        ' Create status label at the top
        statusLabel = New Label()
        statusLabel.Text = "Welcome to Bonken! Click Start Game to begin."
        statusLabel.Font = New Font("Arial", 14, FontStyle.Bold)
        statusLabel.ForeColor = Color.White
        statusLabel.Size = New Size(800, 30)
        statusLabel.Location = New Point(200, 20)
        statusLabel.TextAlign = ContentAlignment.MiddleCenter
        mainPanel.Controls.Add(statusLabel)

        ' Create message label displayed in the center
        messageLabel = New Label()
        messageLabel.Text = ""
        messageLabel.Font = New Font("Arial", 12)
        messageLabel.ForeColor = Color.Yellow
        messageLabel.Size = New Size(800, 30)
        messageLabel.Location = New Point(200, 60)
        messageLabel.TextAlign = ContentAlignment.MiddleCenter
        mainPanel.Controls.Add(messageLabel)

        ' Create start game button
        startButton = New Button()
        startButton.Text = "Start New Game"
        startButton.Font = New Font("Arial", 12)
        startButton.Size = New Size(150, 40)
        startButton.Location = New Point(50, 20)
        startButton.BackColor = Color.LightBlue
        AddHandler startButton.Click, AddressOf StartGame_Click
        mainPanel.Controls.Add(startButton)

        ' Create ask button
        askButton = New Button()
        askButton.Text = "Ask for Card"
        askButton.Font = New Font("Arial", 12)
        askButton.Size = New Size(150, 40)
        askButton.Location = New Point(50, 70)
        askButton.BackColor = Color.LightGreen
        askButton.Enabled = False
        AddHandler askButton.Click, AddressOf AskButton_Click
        mainPanel.Controls.Add(askButton)

        ' Create draw button
        drawButton = New Button()
        drawButton.Text = "Draw from Deck"
        drawButton.Font = New Font("Arial", 12)
        drawButton.Size = New Size(150, 40)
        drawButton.Location = New Point(50, 120)
        drawButton.BackColor = Color.LightCoral
        drawButton.Enabled = False
        AddHandler drawButton.Click, AddressOf DrawButton_Click
        mainPanel.Controls.Add(drawButton)

        ' Configure AI turn timer
        turnTimer.Interval = 2000 ' 2 seconds delay for AI actions
        AddHandler turnTimer.Tick, AddressOf AITurn

        ' Create player panels
        CreatePlayerPanels()
    End Sub

    Private Sub CreatePlayerPanels()
        ' Clear any existing panels
        For Each panel In playerPanels
            mainPanel.Controls.Remove(panel)
        Next
        playerPanels.Clear()
        handPanels.Clear()
        scoreLabels.Clear()

        ' Positions for player panels (human at bottom, AIs at other positions)
        Dim positions As New List(Of Point) From {
            New Point(250, 500), ' Player 1 (bottom, human)
            New Point(800, 300), ' Player 2 (right)
            New Point(250, 100), ' Player 3 (top)
            New Point(50, 300)   ' Player 4 (left)
        }

        ' Create panel for each player
        For i As Integer = 0 To 3
            ' Create panel
            Dim panel As New Panel()
            panel.Size = New Size(300, 180)
            panel.Location = positions(i)
            ' An alpha of 100 out of 255 makes the panel partly see-through white over the green
            ' table.
            panel.BackColor = Color.FromArgb(100, 255, 255, 255)
            panel.BorderStyle = BorderStyle.FixedSingle

            ' Create name label
            Dim nameLabel As New Label()
            nameLabel.Text = If(i = 0, "You", $"AI Player {i}")
            nameLabel.Font = New Font("Arial", 12, FontStyle.Bold)
            nameLabel.ForeColor = Color.Black
            nameLabel.Location = New Point(10, 10)
            nameLabel.Size = New Size(150, 25)
            panel.Controls.Add(nameLabel)

            ' Create score label
            Dim scoreLabel As New Label()
            scoreLabel.Text = "Score: 0"
            scoreLabel.Font = New Font("Arial", 10)
            scoreLabel.ForeColor = Color.DarkBlue
            scoreLabel.Location = New Point(10, 40)
            scoreLabel.Size = New Size(150, 20)
            panel.Controls.Add(scoreLabel)
            scoreLabels.Add(scoreLabel)

            ' Create hand panel
            Dim handPanel As New FlowLayoutPanel()
            handPanel.Size = New Size(280, 100)
            handPanel.Location = New Point(10, 70)
            handPanel.BackColor = Color.Transparent
            handPanel.AutoScroll = True
            panel.Controls.Add(handPanel)
            handPanels.Add(handPanel)

            ' Create sets label
            Dim setsLabel As New Label()
            setsLabel.Text = "Sets: 0"
            setsLabel.Font = New Font("Arial", 10)
            setsLabel.ForeColor = Color.DarkGreen
            setsLabel.Location = New Point(170, 40)
            setsLabel.Size = New Size(100, 20)
            setsLabel.Name = "setsLabel"
            panel.Controls.Add(setsLabel)

            ' Create current player indicator
            Dim indicator As New Label()
            indicator.Text = "▶"
            indicator.Font = New Font("Arial", 16, FontStyle.Bold)
            indicator.ForeColor = Color.Red
            indicator.Location = New Point(270, 10)
            indicator.Size = New Size(20, 20)
            indicator.Visible = False
            indicator.Name = $"indicator_{i}"
            panel.Controls.Add(indicator)

            playerPanels.Add(panel)
            mainPanel.Controls.Add(panel)
        Next
    End Sub

    Private Sub InitializeGame()
        ' Initialize a standard 52-card deck
        Dim suits As String() = {"Hearts", "Diamonds", "Clubs", "Spades"}
        Dim ranks As String() = {"Ace", "2", "3", "4", "5", "6", "7", "8", "9", "10", "Jack", "Queen", "King"}

        deck.Clear()
        For Each suit In suits
            For Each rank In ranks
                Dim card As New Card() With {
                    .Suit = suit,
                    .Rank = rank,
                    .Value = Array.IndexOf(ranks, rank) + 1
                }
                deck.Add(card)
            Next
        Next

        ' Initialize players (1 human, 3 AI)
        players.Clear()
        players.Add(New Player("You", False))
        For i As Integer = 1 To 3
            players.Add(New Player($"AI Player {i}", True))
        Next
    End Sub

    Private Sub ShuffleDeck()
        ' Shuffle the deck using the Fisher-Yates algorithm
        Dim random As New Random()
        Dim n As Integer = deck.Count
        While n > 1
            n -= 1
            ' k ranges over 0..n inclusive, so a card can stay in place. On the first pass n is
            ' 51, and any of the 52 positions may swap into the last slot.
            Dim k As Integer = random.Next(n + 1)
            Dim temp As Card = deck(k)
            deck(k) = deck(n)
            deck(n) = temp
        End While
    End Sub

    Private Sub DealCards()
        ' Deal 5 cards to each player
        For Each player In players
            player.Hand.Clear()
            For i As Integer = 1 To 5
                If deck.Count > 0 Then
                    ' Index 0 is the top of the deck, and DrawFromDeck and AITurn take from the
                    ' same end. Four players times five cards leaves 32 in the deck.
                    player.Hand.Add(deck(0))
                    deck.RemoveAt(0)
                End If
            Next
        Next

        ' Check for sets in each hand after dealing
        For Each player In players
            ' A five-card hand can already hold four of a kind, so sets are collected before the
            ' first turn.
            CheckForSets(player)
        Next
    End Sub

    Private Sub StartGame_Click(sender As Object, e As EventArgs)
        ' Initialize and start a new game
        InitializeGame()
        ShuffleDeck()
        DealCards()
        gameStarted = True
        currentPlayerIndex = 0

        ' Update UI
        startButton.Enabled = False
        askButton.Enabled = True
        drawButton.Enabled = True

        ' Update display
        UpdateUI()

        UpdateStatus("Game started! Your turn. Select a card to ask for.")
    End Sub

    Private Sub UpdateUI()
        ' Clear card buttons
        For Each btn In cardButtons
            mainPanel.Controls.Remove(btn)
        Next
        cardButtons.Clear()

        ' Update each player's hand and score
        For i As Integer = 0 To players.Count - 1
            Dim player = players(i)
            Dim panel = handPanels(i)
            Dim scoreLabel = scoreLabels(i)

            ' Clearing the hand panel removes the previous card buttons and card backs before they
            ' are rebuilt from the current hand; they are disposed to release their handles.
            For Each old As Control In panel.Controls.Cast(Of Control)().ToList()
                old.Dispose()
            Next
            panel.Controls.Clear()
            scoreLabel.Text = $"Score: {player.Score}"

            ' Update sets count
            Dim setsLabel = CType(playerPanels(i).Controls.Find("setsLabel", True)(0), Label)
            setsLabel.Text = $"Sets: {player.Sets.Count}"

            ' Update current player indicator
            Dim indicator = CType(playerPanels(i).Controls.Find($"indicator_{i}", True)(0), Label)
            ' The marker shows only on the panel whose index equals currentPlayerIndex.
            indicator.Visible = (i = currentPlayerIndex)

            ' Only show cards for human player
            If i = 0 Then
                For Each card As Card In player.Hand
                    Dim btn As New Button()
                    ' The first letters H, D, C and S are distinct, so one letter is enough to
                    ' tell the suits apart.
                    btn.Text = $"{card.Rank}{vbCrLf}{card.Suit.Substring(0, 1)}" ' Show rank and first letter of suit
                    btn.Font = New Font("Arial", 10)
                    btn.Size = New Size(60, 80)

                    ' Color cards according to suit
                    Select Case card.Suit
                        Case "Hearts"
                            btn.ForeColor = Color.Red
                            btn.BackColor = Color.White
                        Case "Diamonds"
                            btn.ForeColor = Color.Red
                            btn.BackColor = Color.LightYellow
                        Case "Clubs"
                            btn.ForeColor = Color.Black
                            btn.BackColor = Color.White
                        Case "Spades"
                            btn.ForeColor = Color.Black
                            btn.BackColor = Color.LightGray
                    End Select

                    ' CardButton_Click reads the Card back from Tag, and the ask uses only its
                    ' rank.
                    btn.Tag = card ' Store the card object in the button's Tag property
                    AddHandler btn.Click, AddressOf CardButton_Click

                    panel.Controls.Add(btn)
                    cardButtons.Add(btn)
                Next
            Else
                ' For AI players, show back of cards
                For Each card As Card In player.Hand
                    Dim lbl As New Label()
                    lbl.Text = "🂠" ' Card back image
                    lbl.Font = New Font("Arial", 20)
                    lbl.Size = New Size(60, 80)
                    lbl.TextAlign = ContentAlignment.MiddleCenter
                    lbl.BackColor = Color.Blue
                    lbl.ForeColor = Color.White
                    panel.Controls.Add(lbl)
                Next
            End If
        Next

        ' Update deck count
        Dim deckLabel As Label = If(mainPanel.Controls.ContainsKey("deckLabel"), CType(mainPanel.Controls("deckLabel"), Label), New Label())
        deckLabel.Name = "deckLabel"
        deckLabel.Text = $"Deck: {deck.Count} cards"
        deckLabel.Font = New Font("Arial", 12, FontStyle.Bold)
        deckLabel.ForeColor = Color.White
        deckLabel.Size = New Size(150, 30)
        deckLabel.Location = New Point(50, 180)
        deckLabel.TextAlign = ContentAlignment.MiddleCenter

        If Not mainPanel.Controls.ContainsKey("deckLabel") Then
            mainPanel.Controls.Add(deckLabel)
        End If

        ' Check for game end conditions
        If deck.Count = 0 AndAlso AllHandsEmpty() Then
            EndGame()
        End If
    End Sub

    Private Sub CardButton_Click(sender As Object, e As EventArgs)
        ' Only allow card selection when it's the human player's turn
        If Not gameStarted OrElse currentPlayerIndex <> 0 Then Return

        Dim btn As Button = CType(sender, Button)
        Dim selectedCard As Card = CType(btn.Tag, Card)

        ' Handle card selection - used for asking other players
        AskForCard(selectedCard)
    End Sub

    Private Sub AskButton_Click(sender As Object, e As EventArgs)
        ' Only allow asking when it's the human player's turn
        If Not gameStarted OrElse currentPlayerIndex <> 0 Then Return

        ' Remind the player to pick a card from the hand first
        If messageLabel.Text.Contains("Select a card") Then
            UpdateStatus("Please select a card from your hand first.")
        End If
    End Sub

    Private Sub DrawButton_Click(sender As Object, e As EventArgs)
        ' Only allow drawing when it's the human player's turn
        If Not gameStarted OrElse currentPlayerIndex <> 0 Then Return

        ' Draw a card from the deck
        DrawFromDeck()
    End Sub

    Private Sub AskForCard(selectedCard As Card)
        ' Current player asks for all cards of selectedCard.Rank from other players
        Dim requestingPlayer = players(currentPlayerIndex)
        Dim requestedRank = selectedCard.Rank

        ' Search through other players' hands for matching cards
        Dim cardsReceived As Boolean = False

        ' Opponents are checked in seat order after the asker, e.g. seat 2 checks seats 3, 0, 1.
        ' Only the first opponent holding the rank gives cards.
        For i As Integer = 1 To players.Count - 1
            ' Check each opponent in turn order
            Dim targetIndex = (currentPlayerIndex + i) Mod players.Count
            Dim targetPlayer = players(targetIndex)

            ' Find matching cards
            Dim matchingCards = targetPlayer.Hand.Where(Function(c) c.Rank = requestedRank).ToList()

            If matchingCards.Count > 0 Then
                ' Transfer matching cards to the requesting player
                For Each card In matchingCards
                    targetPlayer.Hand.Remove(card)
                    requestingPlayer.Hand.Add(card)
                Next

                UpdateStatus($"{requestingPlayer.Name} got {matchingCards.Count} {requestedRank}(s) from {targetPlayer.Name}!")
                cardsReceived = True

                ' Check for sets after transfer
                CheckForSets(requestingPlayer)
                Exit For ' Only ask one player per turn
            End If
        Next

        ' A human miss passes the turn without drawing, and a hit keeps the turn. CardButton_Click
        ' then lets the human ask again.
        If Not cardsReceived Then
            UpdateStatus($"{requestingPlayer.Name} asked for {requestedRank} but no one had it. Go fish!")
            ' If no cards were received, end turn
            NextPlayer()
        End If

        ' Update the UI
        UpdateUI()
    End Sub

    Private Sub DrawFromDeck()
        Dim currentPlayer = players(currentPlayerIndex)

        If deck.Count > 0 Then
            Dim drawnCard = deck(0)
            deck.RemoveAt(0)
            currentPlayer.Hand.Add(drawnCard)

            UpdateStatus($"{currentPlayer.Name} drew a card from the deck.")

            ' Check for sets after drawing
            CheckForSets(currentPlayer)
        Else
            UpdateStatus("Deck is empty!")
        End If

        ' End the player's turn after drawing
        NextPlayer()
        UpdateUI()
    End Sub

    Private Sub CheckForSets(player As Player)
        ' Group cards by rank
        Dim groups = player.Hand.GroupBy(Function(c) c.Rank)

        ' Check for sets of 4 of a kind
        For Each group In groups
            ' Each rank has four cards in the deck, so a count of 4 or more always means exactly
            ' four. Take(4) then takes the whole rank.
            If group.Count() >= 4 Then
                Dim [set] = group.Take(4).ToList()

                ' Remove the cards from the player's hand
                For Each card In [set]
                    player.Hand.Remove(card)
                Next

                ' Add the set to the player's sets and increment score
                player.Sets.Add([set])
                ' Score rises by one per set, so it always equals Sets.Count. The 13 ranks give 13
                ' sets at most across all players.
                player.Score += 1

                UpdateStatus($"{player.Name} collected a set of {group.Key}s!")
            End If
        Next
    End Sub

    Private Sub NextPlayer()
        ' Move to the next player
        currentPlayerIndex = (currentPlayerIndex + 1) Mod players.Count

        ' Skip players with empty hands once the deck is empty too; before that they draw
        Dim skipCount = 0
        ' skipCount caps the search at one full lap. If every hand is empty the loop stops instead
        ' of spinning, and the index ends where it started.
        While players(currentPlayerIndex).Hand.Count = 0 AndAlso deck.Count = 0 AndAlso skipCount < players.Count
            currentPlayerIndex = (currentPlayerIndex + 1) Mod players.Count
            skipCount += 1
        End While

        ' If it's the human player's turn, update buttons
        If currentPlayerIndex = 0 Then
            UpdateStatus("Your turn. Select a card to ask for.")
            askButton.Enabled = True
            drawButton.Enabled = True
        Else
            ' If it's an AI player's turn, start the timer for AI actions
            UpdateStatus($"{players(currentPlayerIndex).Name}'s turn...")
            askButton.Enabled = False
            drawButton.Enabled = False
            ' The AI acts on the timer's tick, 2 seconds later, and the ask and draw buttons stay
            ' disabled until the turn returns to seat 0.
            turnTimer.Start()
        End If
    End Sub

    Private Sub AITurn(sender As Object, e As EventArgs)
        ' The timer is stopped at once so the next tick cannot start a second AI turn while this
        ' one runs. Only NextPlayer or a successful ask restarts it.
        turnTimer.Stop()

        ' Implement basic AI logic
        Dim aiPlayer = players(currentPlayerIndex)

        If aiPlayer.Hand.Count > 0 Then
            ' Choose a random card from hand to ask for
            Dim random As New Random()
            ' The AI only asks for a rank it already holds, because the rank comes from a card in
            ' its own hand.
            Dim requestedCard As Card = aiPlayer.Hand(random.Next(aiPlayer.Hand.Count))
            Dim requestedRank = requestedCard.Rank

            ' Look for other players with this card
            Dim cardsReceived = False

            For i As Integer = 1 To players.Count - 1
                ' Check each opponent in turn order
                Dim targetIndex = (currentPlayerIndex + i) Mod players.Count
                Dim targetPlayer = players(targetIndex)

                ' Find matching cards
                Dim matchingCards = targetPlayer.Hand.Where(Function(c) c.Rank = requestedRank).ToList()

                If matchingCards.Count > 0 Then
                    ' Transfer matching cards to the requesting player
                    For Each card In matchingCards
                        targetPlayer.Hand.Remove(card)
                        aiPlayer.Hand.Add(card)
                    Next

                    UpdateStatus($"{aiPlayer.Name} received {matchingCards.Count} {requestedRank}(s) from {targetPlayer.Name}.")
                    CheckForSets(aiPlayer)
                    cardsReceived = True
                    UpdateUI()

                    ' AI gets another turn if it got cards
                    If gameStarted Then turnTimer.Start()
                    Return
                End If
            Next

            ' Unlike the human, an AI that misses draws a card before its turn passes.
            If Not cardsReceived Then
                ' If no cards were received, draw from deck
                If deck.Count > 0 Then
                    Dim drawnCard = deck(0)
                    deck.RemoveAt(0)
                    aiPlayer.Hand.Add(drawnCard)
                    UpdateStatus($"{aiPlayer.Name} goes fishing and draws a card.")
                    CheckForSets(aiPlayer)
                Else
                    UpdateStatus($"{aiPlayer.Name} wanted to fish, but the deck is empty.")
                End If

                ' End turn
                NextPlayer()
                UpdateUI()
            End If
        Else
            ' Player has no cards: it draws one while the deck lasts, then the turn ends
            DrawFromDeck()
        End If
    End Sub

    Private Function AllHandsEmpty() As Boolean
        For Each player In players
            If player.Hand.Count > 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Sub EndGame()
        gameStarted = False
        ' The timer is stopped so that no AI tick fires after the results are shown.
        turnTimer.Stop()

        ' Update UI
        askButton.Enabled = False
        drawButton.Enabled = False
        startButton.Enabled = True

        ' Find the winner (most sets)
        Dim winner = players.OrderByDescending(Function(p) p.Score).First()

        ' Display final scores
        Dim resultMessage = "Game Over!" & vbCrLf & vbCrLf
        For Each player In players
            resultMessage &= $"{player.Name}: {player.Score} sets" & vbCrLf
        Next
        resultMessage &= vbCrLf & $"Winner: {winner.Name}!"

        MessageBox.Show(resultMessage, "Game Over", MessageBoxButtons.OK, MessageBoxIcon.Information)
        UpdateStatus($"Game Over! Winner: {winner.Name}")
    End Sub

    Private Sub UpdateStatus(message As String)
        ' Update status and message labels
        statusLabel.Text = message
        messageLabel.Text = message
    End Sub
End Class
