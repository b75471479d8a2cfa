' Runs a four-player card game in one window: a shuffled 54-card deck is built, thirteen cards go
' to each player, the current player plays cards from their hand, and each hand is scored by the
' cards left in it. The buttons drive a cycle held in currentPhase: Start, then Deal, then Play
' until a hand empties, then Score, which rebuilds the deck and returns to Deal. Each handler
' enables only the next button. Cards are shared between the deck, the hands, selectedCards and
' their on-screen buttons, and each card's IsSelected flag decides what Play removes. Every
' display refresh reads players and currentPlayerIndex, so those are updated first.
Public Partial Class Form1
    Inherits Form

    ' Game logic variables
    Private deck As New List(Of Card)
    ''' <summary>
    ''' Filled only by InitializePlayers, so it stays empty until Start Game is clicked.
    ''' </summary>
    Private players As New List(Of Player)
    ''' <summary>
    ''' Index into players of the player whose turn it is; it wraps with Mod players.Count after
    ''' each play.
    ''' </summary>
    Private currentPlayerIndex As Integer = 0
    ''' <summary>
    ''' Cards toggled on in the shown hand, kept in step with each card's IsSelected flag by
    ''' CardButton_Click.
    ''' </summary>
    Private selectedCards As New List(Of Card)
    Private gameStarted As Boolean = False
    ''' <summary>
    ''' Only the Deal handler checks this phase; the other steps depend on which buttons are
    ''' enabled.
    ''' </summary>
    Private currentPhase As GamePhase = GamePhase.NotStarted

    ' Game phases
    Private Enum GamePhase
        NotStarted
        Dealing
        Playing
        Scoring
    End Enum

    ' Card class
    Private Class Card
        ''' <summary>
        ''' Holds "Joker" for jokers; colouring and suit symbols compare against the full suit
        ''' names.
        ''' </summary>
        Public Property Suit As String
        Public Property Rank As String
        ''' <summary>
        ''' Rank strength and penalty points: 2 to 14 for ranks "2" to "Ace", and 15 for jokers.
        ''' </summary>
        Public Property Value As Integer
        Public Property IsJoker As Boolean
        ''' <summary>
        ''' The button currently showing this card, reassigned each time the hand is redrawn.
        ''' </summary>
        Public Property Button As Button
        Public Property IsSelected As Boolean

        Public Overrides Function ToString() As String
            If IsJoker Then
                Return "Joker"
            Else
                Return $"{Rank} of {Suit}"
            End If
        End Function

        ''' <summary>
        ''' Suit initial plus rank, e.g. "H10" for the ten of hearts or "SAce" for the ace of
        ''' spades.
        ''' </summary>
        Public Function GetImageName() As String
            If IsJoker Then
                Return "Joker"
            Else
                Return $"{Suit.Substring(0, 1)}{Rank}"
            End If
        End Function
    End Class

    ' Player class
    Private Class Player
        Public Property Name As String
        ''' <summary>
        ''' Sorting and playing replace this with a new list rather than changing the old one in
        ''' place.
        ''' </summary>
        Public Property Hand As New List(Of Card)
        Public Property Score As Integer
        ''' <summary>
        ''' Built by CreatePlayerPanels; UpdatePlayerDisplays reads its second and third child
        ''' controls as the score and card-count labels.
        ''' </summary>
        Public Property Panel As Panel
    End Class

    ''' <summary>
    ''' Builds the window and a shuffled deck. Players are created only when Start Game is clicked.
    ''' </summary>
    Public Sub New()
        InitializeForm()
        CreateControls()
        InitializeDeck()
    End Sub

    Private Sub InitializeForm()
        Me.Text = "Jokeren - Dutch Card Game"
        Me.Size = New Size(1200, 800)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = Color.DarkGreen
    End Sub

    Private Sub CreateControls()
        ' Control panel at the top
        Dim controlPanel As New Panel With {
            .Size = New Size(1180, 50),
            .Location = New Point(10, 10),
            .BackColor = Color.ForestGreen,
            .BorderStyle = BorderStyle.FixedSingle
        }

        ' Start Game button
        startButton = CreateButton("Start Game", 10, 10, 100)

        ' Deal Cards button
        dealButton = CreateButton("Deal Cards", 120, 10, 100)

        ' Play Cards button
        playButton = CreateButton("Play Cards", 230, 10, 100)

        ' Score Round button
        scoreButton = CreateButton("Score Round", 340, 10, 100)

        ' Reset button
        resetButton = CreateButton("Reset Game", 450, 10, 100)

        ' Set initial button states
        dealButton.Enabled = False
        playButton.Enabled = False
        scoreButton.Enabled = False

        ' Add buttons to control panel
        controlPanel.Controls.AddRange({startButton, dealButton, playButton, scoreButton, resetButton})

        ' Score label
        scoreLabel = New Label With {
            .Text = "Scores: ",
            .Location = New Point(560, 15),
            .Size = New Size(300, 25),
            .ForeColor = Color.White,
            .Font = New Font("Arial", 10, FontStyle.Bold)
        }
        controlPanel.Controls.Add(scoreLabel)

        ' Status label
        statusLabel = New Label With {
            .Text = "Game not started",
            .Location = New Point(10, 70),
            .Size = New Size(1180, 25),
            .ForeColor = Color.White,
            .Font = New Font("Arial", 12, FontStyle.Bold),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        ' Current player label
        currentPlayerLabel = New Label With {
            .Text = "Current player: None",
            .Location = New Point(10, 100),
            .Size = New Size(1180, 25),
            .ForeColor = Color.Yellow,
            .Font = New Font("Arial", 11, FontStyle.Bold),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        ' Card panel to display cards
        cardPanel = New Panel With {
            .Size = New Size(1180, 300),
            .Location = New Point(10, 130),
            .BackColor = Color.ForestGreen,
            .BorderStyle = BorderStyle.FixedSingle,
            .AutoScroll = True
        }

        ' Player panel to display player info
        playerPanel = New Panel With {
            .Size = New Size(1180, 300),
            .Location = New Point(10, 440),
            .BackColor = Color.DarkOliveGreen,
            .BorderStyle = BorderStyle.FixedSingle
        }

        ' The card panel covers y 130 to 430 and the player panel y 440 to 740, both below the two
        ' status labels.
        Me.Controls.AddRange({controlPanel, statusLabel, currentPlayerLabel, cardPanel, playerPanel})
    End Sub

    ''' <summary>
    ''' All action buttons share height 30 and styling; only caption, position and width vary.
    ''' </summary>
    Private Function CreateButton(caption As String, x As Integer, y As Integer, buttonWidth As Integer) As Button
        Return New Button With {
            .Text = caption,
            .Location = New Point(x, y),
            .Size = New Size(buttonWidth, 30),
            .BackColor = Color.Gold,
            .ForeColor = Color.Black,
            .Font = New Font("Arial", 9, FontStyle.Bold)
        }
    End Function

    ''' <summary>
    ''' Clears first, so calling this again after scoring or reset gives a fresh full deck instead
    ''' of adding to the old one.
    ''' </summary>
    Private Sub InitializeDeck()
        deck.Clear()

        ' Create a 54-card deck with proper ranks and suits
        Dim suits = {"Hearts", "Diamonds", "Clubs", "Spades"}
        Dim ranks = {"2", "3", "4", "5", "6", "7", "8", "9", "10", "Jack", "Queen", "King", "Ace"}

        For Each suit In suits
            ' Value is the rank's index plus 2, so "Jack" at index 9 gets 11 and "Ace" at index 12
            ' gets 14.
            For i As Integer = 0 To ranks.Length - 1
                Dim newCard As New Card With {
                    .Suit = suit,
                    .Rank = ranks(i),
                    .Value = i + 2, ' First card is 2, so value is index + 2
                    .IsJoker = False
                }
                deck.Add(newCard)
            Next
        Next

        ' Add 2 jokers
        For i As Integer = 1 To 2
            Dim joker As New Card With {
                .Suit = "Joker",
                .Rank = "Joker",
                .Value = 15, ' Jokers count as 15 points each
                .IsJoker = True
            }
            deck.Add(joker)
        Next

        ' Shuffle the deck
        ShuffleDeck()
    End Sub

    ''' <summary>
    ''' Fisher-Yates shuffle: n walks down from the last index and each slot is swapped with a
    ''' random index k from 0 to n, giving each ordering an equal chance given a uniform random
    ''' source.
    ''' </summary>
    Private Sub ShuffleDeck()
        Dim rng As New Random()
        Dim n As Integer = deck.Count

        While n > 1
            n -= 1
            ' Random.Next(n + 1) returns 0 to n inclusive, so a card may stay where it is.
            Dim k As Integer = rng.Next(n + 1)

            ' Swap cards
            Dim tempCard As Card = deck(k)
            deck(k) = deck(n)
            deck(n) = tempCard
        End While
    End Sub

    Private Sub StartButton_Click(sender As Object, e As EventArgs) Handles startButton.Click
        ' The flag stops a second Start from rebuilding players in the middle of a game; Reset
        ' clears it.
        If Not gameStarted Then
            ' Players must exist before the display updates below, which index
            ' players(currentPlayerIndex).
            InitializePlayers()
            gameStarted = True
            currentPhase = GamePhase.Dealing
            startButton.Enabled = False
            dealButton.Enabled = True
            statusLabel.Text = "Game started! Click 'Deal Cards' to begin."
            UpdateScoreDisplay()
            UpdateCurrentPlayerDisplay()
        End If
    End Sub

    Private Sub InitializePlayers()
        ' Clearing first lets Reset call this again without doubling the player list.
        players.Clear()

        ' Create 4 players
        For i As Integer = 1 To 4
            Dim newPlayer As New Player With {
                .Name = $"Player {i}",
                .Score = 0
            }
            players.Add(newPlayer)
        Next

        ' Create player panels
        CreatePlayerPanels()
    End Sub

    Private Sub CreatePlayerPanels()
        playerPanel.Controls.Clear()

        ' Integer division binds before subtraction, so 1180 \ 4 - 20 gives 275 and the four
        ' panels sit at x 10, 295, 580 and 865.
        Dim panelWidth As Integer = playerPanel.Width \ players.Count - 20
        For i As Integer = 0 To players.Count - 1
            Dim newPanel As New Panel With {
                .Size = New Size(panelWidth, 280),
                .Location = New Point(10 + i * (panelWidth + 10), 10),
                .BackColor = Color.SeaGreen,
                .BorderStyle = BorderStyle.FixedSingle
            }

            Dim nameLabel As New Label With {
                .Text = players(i).Name,
                .Location = New Point(10, 10),
                .Size = New Size(panelWidth - 20, 25),
                .ForeColor = Color.White,
                .Font = New Font("Arial", 10, FontStyle.Bold),
                .TextAlign = ContentAlignment.MiddleCenter
            }

            Dim scoreLabel As New Label With {
                .Text = $"Score: {players(i).Score}",
                .Location = New Point(10, 40),
                .Size = New Size(panelWidth - 20, 25),
                .ForeColor = Color.Yellow,
                .Font = New Font("Arial", 9),
                .TextAlign = ContentAlignment.MiddleCenter
            }

            Dim cardsLabel As New Label With {
                .Text = "Cards: 0",
                .Location = New Point(10, 70),
                .Size = New Size(panelWidth - 20, 25),
                .ForeColor = Color.White,
                .Font = New Font("Arial", 9),
                .TextAlign = ContentAlignment.MiddleCenter
            }

            ' This order matters: UpdatePlayerDisplays reads Controls(1) as the score label and
            ' Controls(2) as the card count.
            newPanel.Controls.AddRange({nameLabel, scoreLabel, cardsLabel})
            players(i).Panel = newPanel
            playerPanel.Controls.Add(newPanel)
        Next
    End Sub

    Private Sub DealButton_Click(sender As Object, e As EventArgs) Handles dealButton.Click
        If currentPhase = GamePhase.Dealing Then
            ' Clear previous hands
            For Each gamePlayer In players
                gamePlayer.Hand.Clear()
            Next

            ' Deal cards to players (13 cards each, or until deck is empty)
            Dim cardIndex As Integer = 0
            ' Deals round-robin, one card per player on each pass. With four players, deck indices
            ' 0 to 51 go out and the last two shuffled cards stay undealt.
            For round As Integer = 0 To 12 ' 13 cards per player
                For Each gamePlayer In players
                    ' This guard only takes effect if players times 13 exceeds the deck size.
                    If cardIndex < deck.Count Then
                        gamePlayer.Hand.Add(deck(cardIndex))
                        cardIndex += 1
                    End If
                Next
            Next

            ' Sort each player's hand by value
            For Each gamePlayer In players
                ' Cards with equal Value are ordered by suit name alphabetically. Jokers, with
                ' value 15, end up last.
                gamePlayer.Hand = gamePlayer.Hand.OrderBy(Function(c) c.Value).ThenBy(Function(c) c.Suit).ToList()
            Next

            ' Update game state
            currentPhase = GamePhase.Playing
            ' Each round starts with the first player, whoever finished the previous round.
            currentPlayerIndex = 0
            ' Drops any earlier selection so the first play of the round starts empty.
            selectedCards.Clear()
            dealButton.Enabled = False
            playButton.Enabled = True
            UpdatePlayerDisplays()
            DisplayCurrentPlayerHand()
            statusLabel.Text = $"Cards dealt! {players(currentPlayerIndex).Name}'s turn."
            UpdateCurrentPlayerDisplay()
        End If
    End Sub

    Private Sub DisplayCurrentPlayerHand()
        ' The old card buttons are disposed, so their window handles do not pile up.
        For Each old As Control In cardPanel.Controls.Cast(Of Control)().ToList()
            old.Dispose()
        Next
        cardPanel.Controls.Clear()

        Dim currentPlayer As Player = players(currentPlayerIndex)
        Dim cardWidth As Integer = 80
        Dim cardHeight As Integer = 120
        Dim startX As Integer = 10
        Dim startY As Integer = 10

        For i As Integer = 0 To currentPlayer.Hand.Count - 1
            Dim handCard As Card = currentPlayer.Hand(i)

            ' Buttons sit in one row 90 pixels apart, so 13 cards reach x 1170 and the panel's
            ' AutoScroll covers longer rows. The Tag carries the card so CardButton_Click can find
            ' it.
            Dim cardButton As New Button With {
                .Text = GetCardDisplayText(handCard),
                .Tag = handCard,
                .Size = New Size(cardWidth, cardHeight),
                .Location = New Point(startX + (i * (cardWidth + 10)), startY),
                .BackColor = If(handCard.IsSelected, Color.LightBlue, Color.White),
                .ForeColor = If(handCard.Suit = "Hearts" OrElse handCard.Suit = "Diamonds", Color.Red, Color.Black),
                .Font = New Font("Arial", 8),
                .FlatStyle = FlatStyle.Flat
            }

            AddHandler cardButton.Click, AddressOf CardButton_Click
            handCard.Button = cardButton
            cardPanel.Controls.Add(cardButton)
        Next
    End Sub

    ''' <summary>
    ''' Builds a two-line label with the short rank above the suit symbol, e.g. "Q" over "♥" for the
    ''' queen of hearts.
    ''' </summary>
    Private Function GetCardDisplayText(cardItem As Card) As String
        If cardItem.IsJoker Then
            Return "JOKER"
        Else
            Dim rankText As String = cardItem.Rank
            If rankText = "Jack" Then rankText = "J"
            If rankText = "Queen" Then rankText = "Q"
            If rankText = "King" Then rankText = "K"
            If rankText = "Ace" Then rankText = "A"

            Dim suitSymbol As String = ""

            Select Case cardItem.Suit
                Case "Hearts"
                    suitSymbol = "♥"
                Case "Diamonds"
                    suitSymbol = "♦"
                Case "Clubs"
                    suitSymbol = "♣"
                Case "Spades"
                    suitSymbol = "♠"
            End Select

            Return $"{rankText}{vbCrLf}{suitSymbol}"
        End If
    End Function

    ''' <summary>
    ''' Toggles the clicked card in or out of selectedCards, keeping the list, IsSelected and the
    ''' button colour in agreement.
    ''' </summary>
    Private Sub CardButton_Click(sender As Object, e As EventArgs)
        Dim clickedButton As Button = DirectCast(sender, Button)
        Dim clickedCard As Card = DirectCast(clickedButton.Tag, Card)

        ' Toggle selection
        clickedCard.IsSelected = Not clickedCard.IsSelected

        If clickedCard.IsSelected Then
            selectedCards.Add(clickedCard)
            clickedButton.BackColor = Color.LightBlue
        Else
            selectedCards.Remove(clickedCard)
            clickedButton.BackColor = Color.White
        End If

        statusLabel.Text = $"Selected {selectedCards.Count} card(s)"
    End Sub

    Private Sub PlayButton_Click(sender As Object, e As EventArgs) Handles playButton.Click
        ' Any non-empty selection is accepted as a play; an empty one only shows a warning.
        If selectedCards.Count > 0 Then
            ' Remove selected cards from current player's hand
            Dim currentPlayer As Player = players(currentPlayerIndex)

            ' Remove selected cards from hand
            currentPlayer.Hand = currentPlayer.Hand.Where(Function(c) Not c.IsSelected).ToList()

            ' Reset selection
            For Each selectedCard In selectedCards
                ' Flags are cleared only after the filter above, because that filter chooses the
                ' cards to remove by IsSelected.
                selectedCard.IsSelected = False
            Next
            selectedCards.Clear()

            ' Move to next player
            currentPlayerIndex = (currentPlayerIndex + 1) Mod players.Count

            ' Check if the player who just played has emptied the hand
            If currentPlayer.Hand.Count = 0 Then
                ' The others keep their cards for Score Round; the turn has already passed on, so
                ' the highlighted panel is the next player's.
                currentPhase = GamePhase.Scoring
                ' From here, only Score Round is enabled.
                playButton.Enabled = False
                scoreButton.Enabled = True
                statusLabel.Text = "Round complete! Click 'Score Round' to calculate scores."
            Else
                ' The redraw shows the next player's hand, because currentPlayerIndex has already
                ' moved on.
                DisplayCurrentPlayerHand()
                statusLabel.Text = $"{players(currentPlayerIndex).Name}'s turn. Select cards to play."
            End If

            UpdatePlayerDisplays()
            UpdateCurrentPlayerDisplay()
        Else
            MessageBox.Show("Please select at least one card to play.", "No Cards Selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Each card left in a hand costs its Value, e.g. a King (13) and a joker (15) make -28. A
    ''' player who emptied the hand scores 0 for the round.
    ''' </summary>
    Private Sub ScoreButton_Click(sender As Object, e As EventArgs) Handles scoreButton.Click
        ' Calculate scores
        For Each gamePlayer In players
            Dim roundScore As Integer = 0

            ' Calculate points from remaining cards in hand
            For Each handCard In gamePlayer.Hand
                roundScore -= handCard.Value
            Next

            gamePlayer.Score += roundScore
            gamePlayer.Hand.Clear()
        Next

        ' Start new round
        InitializeDeck()
        ' InitializeDeck has rebuilt and reshuffled all 54 cards, so played and undealt cards both
        ' return for the next deal.
        currentPhase = GamePhase.Dealing
        scoreButton.Enabled = False
        dealButton.Enabled = True
        UpdateScoreDisplay()
        UpdatePlayerDisplays()
        statusLabel.Text = "Scores updated! Click 'Deal Cards' for next round."
    End Sub

    ''' <summary>
    ''' Rebuilds the deck and the players, which sets every score back to 0 and replaces the player
    ''' panels.
    ''' </summary>
    Private Sub ResetButton_Click(sender As Object, e As EventArgs) Handles resetButton.Click
        ' Reset game state
        gameStarted = False
        currentPhase = GamePhase.NotStarted
        currentPlayerIndex = 0
        selectedCards.Clear()

        ' Reset buttons
        startButton.Enabled = True
        dealButton.Enabled = False
        playButton.Enabled = False
        scoreButton.Enabled = False

        ' Reset deck
        InitializeDeck()

        ' Reset players
        InitializePlayers()

        ' Clear displays
        cardPanel.Controls.Clear()
        statusLabel.Text = "Game reset. Click 'Start Game' to begin."
        UpdateScoreDisplay()
        ' With gameStarted false, this shows "None" rather than indexing players.
        UpdateCurrentPlayerDisplay()
    End Sub

    Private Sub UpdatePlayerDisplays()
        For i As Integer = 0 To players.Count - 1
            Dim gamePlayer As Player = players(i)
            ' Skips any panel that lacks the three labels built by CreatePlayerPanels.
            If gamePlayer.Panel IsNot Nothing AndAlso gamePlayer.Panel.Controls.Count >= 3 Then
                Dim scoreLabel As Label = DirectCast(gamePlayer.Panel.Controls(1), Label)
                scoreLabel.Text = $"Score: {gamePlayer.Score}"

                Dim cardsLabel As Label = DirectCast(gamePlayer.Panel.Controls(2), Label)
                cardsLabel.Text = $"Cards: {gamePlayer.Hand.Count}"

                ' Highlight current player's panel
                If i = currentPlayerIndex Then
                    ' The highlight follows currentPlayerIndex, so it moves as soon as
                    ' PlayButton_Click passes the turn.
                    gamePlayer.Panel.BackColor = Color.Goldenrod
                Else
                    gamePlayer.Panel.BackColor = Color.SeaGreen
                End If
            End If
        Next
    End Sub

    Private Sub UpdateScoreDisplay()
        Dim scoreText As String = "Scores: "
        For Each gamePlayer In players
            scoreText &= $"{gamePlayer.Name}: {gamePlayer.Score} | "
        Next
        ' TrimEnd strips trailing space and pipe characters, so "Player 4: 0 | " becomes "Player
        ' 4: 0".
        scoreLabel.Text = scoreText.TrimEnd(" | ".ToCharArray())
    End Sub

    Private Sub UpdateCurrentPlayerDisplay()
        ' players is empty before Start, so it is indexed only after the game has started.
        If gameStarted Then
            currentPlayerLabel.Text = $"Current player: {players(currentPlayerIndex).Name}"
        Else
            currentPlayerLabel.Text = "Current player: None"
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation on every close; answering No sets Cancel and keeps the form open.
    ''' </summary>
    Private Sub JokerenGame_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim result = MessageBox.Show("Are you sure you want to quit?", "Quit Game", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = DialogResult.No Then
            e.Cancel = True
        End If
    End Sub
End Class
