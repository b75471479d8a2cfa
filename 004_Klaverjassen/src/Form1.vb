Public Class Form1
    ' Game constants
    Const CARD_WIDTH As Integer = 80
    Const CARD_HEIGHT As Integer = 120
    Const PLAYER_HAND_TOP As Integer = 400
    Const TABLE_LEFT As Integer = 200
    
    ' Game state variables
    Private deck As New List(Of Card)
    ''' <summary>
    ''' An upper bound of 3 gives four slots, indices 0 to 3.
    ''' </summary>
    Private players(3) As Player
    Private currentPlayer As Integer = 0
    Private trick As New List(Of Card)
    Private trumpSuit As CardSuit = CardSuit.Clubs
    Private gameStarted As Boolean = False
    
    ' UI elements
    Private playerHandPanels(3) As Panel
    Private tablePanel As Panel
    Private statusLabel As Label
    Private startButton As Button
    Private trumpLabel As Label
    
    Public Sub New()
        InitializeForm()
        InitializeControls()
        InitializeGame()
    End Sub

    Private Sub InitializeForm()
        Me.Text = "Klaverjassen - Dutch Card Game"
        Me.Size = New Size(900, 700)
        Me.BackColor = Color.DarkGreen
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub InitializeControls()
        ' Status label
        statusLabel = New Label()
        statusLabel.Text = "Welcome to Klaverjassen! Click Start Game"
        statusLabel.ForeColor = Color.White
        statusLabel.Font = New Font("Arial", 12, FontStyle.Bold)
        statusLabel.Size = New Size(400, 30)
        statusLabel.Location = New Point(250, 20)
        Me.Controls.Add(statusLabel)
        
        ' Trump label
        trumpLabel = New Label()
        trumpLabel.Text = "Trump: Not set"
        trumpLabel.ForeColor = Color.Gold
        trumpLabel.Font = New Font("Arial", 11, FontStyle.Bold)
        trumpLabel.Size = New Size(200, 25)
        trumpLabel.Location = New Point(350, 60)
        Me.Controls.Add(trumpLabel)
        
        ' Start button
        startButton = New Button()
        startButton.Text = "Start Game"
        startButton.Size = New Size(120, 40)
        startButton.Location = New Point(390, 100)
        startButton.Font = New Font("Arial", 10, FontStyle.Bold)
        AddHandler startButton.Click, AddressOf StartGame_Click
        Me.Controls.Add(startButton)
        
        ' Table panel for displaying played cards
        tablePanel = New Panel()
        tablePanel.Size = New Size(500, 300)
        tablePanel.Location = New Point(TABLE_LEFT, 150)
        tablePanel.BackColor = Color.ForestGreen
        tablePanel.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(tablePanel)
        
        ' Player hand panels
        For i As Integer = 0 To 3
            playerHandPanels(i) = New Panel()
            playerHandPanels(i).Size = New Size(800, 150)
            playerHandPanels(i).BackColor = Color.Transparent
            playerHandPanels(i).BorderStyle = BorderStyle.None
            Me.Controls.Add(playerHandPanels(i))
        Next
        
        ' Position player panels
        playerHandPanels(0).Location = New Point(50, PLAYER_HAND_TOP)  ' Bottom (human player)
        playerHandPanels(1).Location = New Point(50, 50)               ' West
        playerHandPanels(2).Location = New Point(50, 50)               ' North
        playerHandPanels(3).Location = New Point(700, 50)              ' East
    End Sub

    Private Sub InitializeGame()
        ' Initialize players
        For i As Integer = 0 To 3
            players(i) = New Player()
            players(i).Team = i Mod 2  ' Players 0 and 2 on team 0, players 1 and 3 on team 1
            players(i).IsHuman = (i = 0)  ' Player 0 is the human
        Next
        
        ' Initialize deck
        InitializeDeck()
    End Sub

    Private Sub InitializeDeck()
        deck.Clear()
        For Each suit As CardSuit In [Enum].GetValues(GetType(CardSuit))
            For Each rank As CardRank In [Enum].GetValues(GetType(CardRank))
                ' Only include ranks 7-14 (no 0-6)
                If rank >= 7 Then
                    Dim newCard As New Card()
                    newCard.Suit = suit
                    newCard.Rank = rank
                    deck.Add(newCard)
                End If
            Next
        Next
    End Sub

    Private Sub ShuffleDeck()
        Dim rng As New Random()
        
        ' This is a Fisher-Yates shuffle. Random.Next(i + 1) returns 0 to i inclusive, so a card
        ' may stay in place.
        For i As Integer = deck.Count - 1 To 1 Step -1
            Dim j As Integer = rng.Next(i + 1)
            Dim temp As Card = deck(j)
            deck(j) = deck(i)
            deck(i) = temp
        Next
    End Sub

    Private Sub DealCards()
        ' Clear player hands
        For Each p In players
            p.Hand.Clear()
        Next
        
        ' Shuffle the deck
        ShuffleDeck()
        
        ' Deal 8 cards to each player
        For i As Integer = 0 To 31
            Dim dealtCard As Card = deck(i)
            ' Integer division deals in blocks: cards 0-7 go to player 0, 8-15 to player 1, 16-23
            ' to player 2 and 24-31 to player 3.
            dealtCard.Owner = i \ 8
            players(dealtCard.Owner).Hand.Add(dealtCard)
        Next
        
        ' Sort each player's hand
        For Each p In players
            ' Suits are grouped in enum order Clubs, Spades, Hearts, Diamonds. Within a suit the
            ' highest raw rank comes first, so Ace 14 leads and Seven 7 ends, with no trump
            ' ordering.
            p.Hand.Sort(Function(c1, c2)
                            If c1.Suit = c2.Suit Then
                                Return c2.Rank.CompareTo(c1.Rank)
                            Else
                                Return c1.Suit.CompareTo(c2.Suit)
                            End If
                        End Function)
        Next
        
        ' Select the last card dealt as trump suit
        Dim lastCard As Card = deck(31)
        trumpSuit = lastCard.Suit
        trumpLabel.Text = $"Trump: {trumpSuit}"
        trumpLabel.ForeColor = GetSuitColor(trumpSuit)
    End Sub

    Private Sub DisplayPlayerHands()
        ' Clear existing controls, disposing them so their window handles are released
        For Each handPanel In playerHandPanels
            For Each old As Control In handPanel.Controls.Cast(Of Control)().ToList()
                old.Dispose()
            Next
            handPanel.Controls.Clear()
        Next
        
        ' Display human player's hand (bottom)
        For i As Integer = 0 To players(0).Hand.Count - 1
            Dim handCard As Card = players(0).Hand(i)
            Dim cardButton As New Button()
            cardButton.Text = GetCardSymbol(handCard)
            cardButton.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
            cardButton.Location = New Point(i * 85, 10)
            cardButton.Font = New Font("Arial", 14, FontStyle.Bold)
            cardButton.ForeColor = GetSuitColor(handCard.Suit)
            cardButton.BackColor = Color.White
            
            ' IsTrump is set only on the human's cards, and only when the hand is drawn.
            If handCard.Suit = trumpSuit Then
                cardButton.BackColor = Color.LightYellow
                handCard.IsTrump = True
            End If
            
            ' Card_Click reads the card back from Tag. DisplayPlayerHands rebuilds every button,
            ' so the Tag and the handler live on the new buttons.
            cardButton.Tag = handCard
            AddHandler cardButton.Click, AddressOf Card_Click
            handCard.Control = cardButton
            
            playerHandPanels(0).Controls.Add(cardButton)
        Next
        
        ' Display face-down cards for AI players
        For p As Integer = 1 To 3
            For i As Integer = 0 To players(p).Hand.Count - 1
                Dim cardButton As New Button()
                cardButton.Text = "?"
                cardButton.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
                cardButton.Location = New Point(i * 85, 10)
                cardButton.Font = New Font("Arial", 14, FontStyle.Bold)
                cardButton.BackColor = Color.DarkBlue
                cardButton.ForeColor = Color.White
                cardButton.Enabled = False
                
                playerHandPanels(p).Controls.Add(cardButton)
            Next
        Next
    End Sub

    Private Sub DisplayTable()
        ' Clear existing controls, disposing them so their window handles are released
        For Each old As Control In tablePanel.Controls.Cast(Of Control)().ToList()
            old.Dispose()
        Next
        tablePanel.Controls.Clear()
        
        ' Display cards in the current trick
        For i As Integer = 0 To trick.Count - 1
            Dim tableCard As Card = trick(i)
            Dim cardButton As New Button()
            cardButton.Text = GetCardSymbol(tableCard)
            cardButton.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
            cardButton.Font = New Font("Arial", 14, FontStyle.Bold)
            cardButton.ForeColor = GetSuitColor(tableCard.Suit)
            cardButton.BackColor = Color.White
            cardButton.Enabled = False
            
            ' Position cards in a circle around the center
            Dim angle As Double = i * Math.PI / 2  ' 90 degrees between cards
            Dim radius As Integer = 80
            ' The circle is centred in the table panel, so all four cards lie wholly inside it.
            ' Worked example for i = 0 on the 500 x 300 panel: x = 250 + 80 - 40 = 290 and
            ' y = 150 + 0 - 60 = 90. The Double result is rounded to Integer on assignment.
            Dim x As Integer = tablePanel.Width / 2 + radius * Math.Cos(angle) - CARD_WIDTH / 2
            Dim y As Integer = tablePanel.Height / 2 + radius * Math.Sin(angle) - CARD_HEIGHT / 2
            
            cardButton.Location = New Point(x, y)
            tablePanel.Controls.Add(cardButton)
        Next
    End Sub

    Private Sub Card_Click(sender As Object, e As EventArgs)
        ' Clicks are ignored before Start Game and whenever it is not the human's turn.
        If Not gameStarted OrElse currentPlayer <> 0 Then Return
        ' The last trick stays on the table until your next card is clicked.
        If trick.Count = 4 Then trick.Clear()
        
        Dim cardButton As Button = CType(sender, Button)
        Dim clickedCard As Card = CType(cardButton.Tag, Card)
        
        If IsValidMove(clickedCard, 0) Then
            ' Play the card
            PlayCard(clickedCard, 0)
            
            ' Disable the clicked card button
            cardButton.Enabled = False
            cardButton.BackColor = Color.LightGray
            
            ' Move to next player
            currentPlayer = (currentPlayer + 1) Mod 4
            
            ' Check if trick is complete
            If trick.Count = 4 Then
                EvaluateTrick()
                
                ' Set next player
                currentPlayer = DetermineNextPlayer()
            End If
            
            ' AI players play their turns
            If currentPlayer <> 0 Then
                ' PlayAITurn calls itself until the turn comes back to player 0. That is at most
                ' three AI plays after the human leads.
                PlayAITurn()
            End If
            
            UpdateStatus()
        Else
            ' Show an error message for invalid move
            MessageBox.Show("Invalid move! You must follow suit if possible.", "Invalid Move", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub PlayCard(theCard As Card, playerIndex As Integer)
        ' Remove the card from player's hand
        players(playerIndex).Hand.Remove(theCard)
        
        ' Add the card to the trick
        trick.Add(theCard)
        
        ' Update the display
        theCard.Owner = playerIndex
        DisplayTable()
        DisplayPlayerHands()
    End Sub

    Private Function IsValidMove(theCard As Card, playerIndex As Integer) As Boolean
        ' If this is the first card of the trick, any card can be played
        If trick.Count = 0 Then Return True
        
        ' Get the leading suit of the trick
        Dim leadingSuit As CardSuit = trick(0).Suit
        
        ' Check if the player can follow suit
        Dim canFollowSuit As Boolean = players(playerIndex).Hand.Exists(Function(c) c.Suit = leadingSuit)
        
        If canFollowSuit Then
            ' If the player can follow suit, they must do so
            Return theCard.Suit = leadingSuit
        Else
            ' If the player cannot follow suit, they can play any card
            Return True
        End If
    End Function

    Private Sub PlayAITurn()
        ' Simple AI: play the first valid card
        For Each aiCard In players(currentPlayer).Hand
            If IsValidMove(aiCard, currentPlayer) Then
                PlayCard(aiCard, currentPlayer)
                Exit For
            End If
        Next
        
        ' Move to next player
        currentPlayer = (currentPlayer + 1) Mod 4
        
        ' Check if trick is complete
        If trick.Count = 4 Then
            EvaluateTrick()
            
            ' Set next player
            currentPlayer = DetermineNextPlayer()
        End If
        
        ' If the next player is also AI, continue playing
        If currentPlayer <> 0 Then
            PlayAITurn()
        End If
    End Sub

    Private Sub EvaluateTrick()
        ' The winner search reads trick(0) through trick(3), so it runs only on a full trick.
        If trick.Count <> 4 Then Return
        
        ' Determine the winner of the trick
        Dim highestCard As Card = trick(0)
        Dim leadingSuit As CardSuit = highestCard.Suit
        
        For i As Integer = 1 To 3
            Dim currentCard As Card = trick(i)
            
            ' If the current card is a trump and the highest card is not, trump wins
            If currentCard.Suit = trumpSuit AndAlso highestCard.Suit <> trumpSuit Then
                highestCard = currentCard
                Continue For
            End If
            
            ' If both are trump, higher trump wins
            If currentCard.Suit = trumpSuit AndAlso highestCard.Suit = trumpSuit Then
                ' Trump order from GetCardValue is Jack 100, Nine 90, Ace 15, Ten 14, King 13,
                ' Queen 12, Eight 8, Seven 7.
                If GetCardValue(currentCard) > GetCardValue(highestCard) Then
                    highestCard = currentCard
                End If
                Continue For
            End If
            
            ' If both are the leading suit (but not trump), higher card wins
            If currentCard.Suit = leadingSuit AndAlso highestCard.Suit = leadingSuit Then
                If GetCardValue(currentCard) > GetCardValue(highestCard) Then
                    highestCard = currentCard
                End If
            End If
        Next
        
        ' Add points to the winning team
        Dim winningTeam As Integer = players(highestCard.Owner).Team
        ' Example: Jack, Queen, King and Ten give 2 + 3 + 4 + 10 = 19. Each suit holds 30 points,
        ' so the 8 tricks share 120 in total.
        Dim trickPoints As Integer = CalculateTrickPoints()
        
        players(highestCard.Owner).Score += trickPoints
        
        ' Show who won the trick
        statusLabel.Text = $"Player {highestCard.Owner + 1} wins the trick! {trickPoints} points to Team {winningTeam + 1}"
    End Sub

    Private Function CalculateTrickPoints() As Integer
        Dim points As Integer = 0
        
        For Each trickCard In trick
            points += GetCardPoints(trickCard)
        Next
        
        Return points
    End Function

    ''' <summary>
    ''' Points depend on rank only. A trump Jack or Nine scores the same as any other Jack or Nine.
    ''' </summary>
    Private Function GetCardPoints(theCard As Card) As Integer
        Select Case theCard.Rank
            Case CardRank.Jack : Return 2
            Case CardRank.Queen : Return 3
            Case CardRank.King : Return 4
            Case CardRank.Ten : Return 10
            Case CardRank.Ace : Return 11
            Case Else : Return 0
        End Select
    End Function

    Private Function GetCardValue(theCard As Card) As Integer
        ' For determining the winner of a trick, use the actual game values
        Dim value As Integer = CInt(theCard.Rank)
        
        ' Special ranking for trump cards
        If theCard.Suit = trumpSuit Then
            If theCard.Rank = CardRank.Jack Then Return 100  ' Trump Jack is highest
            If theCard.Rank = CardRank.Nine Then Return 90   ' Trump Nine is second highest
        End If
        ' In every suit the Ten ranks just below the Ace and above the King
        If theCard.Rank = CardRank.Ten Then Return 14
        If theCard.Rank = CardRank.Ace Then Return 15
        
        Return value
    End Function

    Private Function DetermineNextPlayer() As Integer
        ' This always returns 0, so the human leads every trick.
        Return 0
    End Function

    Private Sub StartGame_Click(sender As Object, e As EventArgs)
        ' DealCards overwrites trumpSuit, which is still the Clubs default before this point.
        gameStarted = True
        startButton.Enabled = False
        startButton.Text = "Game in Progress"
        ' New players and a new deck: each game starts at 0, with the last game's trick cleared.
        InitializeGame()
        trick.Clear()
        DisplayTable()
        
        ' Deal cards and display
        DealCards()
        DisplayPlayerHands()
        
        ' Start with player 0 (human)
        currentPlayer = 0
        UpdateStatus()
    End Sub

    Private Sub UpdateStatus()
        statusLabel.Text = $"Current Player: {currentPlayer + 1} | "
        statusLabel.Text &= $"Team 1: {players(0).Score + players(2).Score} | "
        statusLabel.Text &= $"Team 2: {players(1).Score + players(3).Score}"
        
        ' Check if the game is over
        If players(0).Hand.Count = 0 Then
            EndGame()
        End If
    End Sub

    Private Sub EndGame()
        gameStarted = False
        startButton.Enabled = True
        startButton.Text = "New Game"
        
        Dim team1Score As Integer = players(0).Score + players(2).Score
        Dim team2Score As Integer = players(1).Score + players(3).Score
        
        ' Equal scores are reported as a tie.
        Dim winningTeam As String = If(team1Score > team2Score, "Team 1 wins!", If(team2Score > team1Score, "Team 2 wins!", "It's a tie!"))
        
        MessageBox.Show($"Game Over!{vbCrLf}{vbCrLf}" &
                       $"Team 1: {team1Score} points{vbCrLf}" &
                       $"Team 2: {team2Score} points{vbCrLf}{vbCrLf}" &
                       winningTeam,
                        "Game Finished",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information)
    End Sub

    Private Function GetCardSymbol(theCard As Card) As String
        Dim rankSymbol As String = ""
        Select Case theCard.Rank
            Case CardRank.Jack : rankSymbol = "J"
            Case CardRank.Queen : rankSymbol = "Q"
            Case CardRank.King : rankSymbol = "K"
            Case CardRank.Ace : rankSymbol = "A"
            ' Seven through Ten are shown by their numeric enum value.
            Case Else : rankSymbol = CInt(theCard.Rank).ToString()
        End Select
        
        Dim suitSymbol As String = ""
        Select Case theCard.Suit
            Case CardSuit.Clubs : suitSymbol = "♣"
            Case CardSuit.Spades : suitSymbol = "♠"
            Case CardSuit.Hearts : suitSymbol = "♥"
            Case CardSuit.Diamonds : suitSymbol = "♦"
        End Select
        
        ' The line break puts the rank above the suit symbol on the card button.
        Return rankSymbol & vbCrLf & suitSymbol
    End Function

    Private Function GetSuitColor(suit As CardSuit) As Color
        Select Case suit
            Case CardSuit.Hearts, CardSuit.Diamonds
                Return Color.Red
            Case Else
                Return Color.Black
        End Select
    End Function

    ''' <summary>
    ''' Declaration order sets both the dealing order in InitializeDeck and the suit grouping in the
    ''' hand sort.
    ''' </summary>
    Private Enum CardSuit
        Clubs
        Spades
        Hearts
        Diamonds
    End Enum

    ''' <summary>
    ''' The numeric values matter: GetCardValue compares them directly, apart from the Ten and Ace,
    ''' and GetCardSymbol prints 7 to 10.
    ''' </summary>
    Private Enum CardRank
        Seven = 7
        Eight = 8
        Nine = 9
        Ten = 10
        Jack = 11
        Queen = 12
        King = 13
        Ace = 14
    End Enum

    ''' <summary>
    ''' Owner is -1 until the card is dealt or played. Control is set only for cards in the human's
    ''' hand.
    ''' </summary>
    Private Class Card
        Public Property Suit As CardSuit
        Public Property Rank As CardRank
        Public Property IsTrump As Boolean = False
        Public Property Owner As Integer = -1
        Public Property Control As Button = Nothing
        
        Public Overrides Function ToString() As String
            Return $"{Rank} of {Suit}"
        End Function
    End Class

    ''' <summary>
    ''' Team is 0 or 1 from i Mod 2, so players 0 and 2 are partners against players 1 and 3.
    ''' </summary>
    Private Class Player
        Public Property Hand As New List(Of Card)
        Public Property Score As Integer = 0
        Public Property IsHuman As Boolean = False
        Public Property Team As Integer
    End Class
End Class
