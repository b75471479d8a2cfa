''' <summary>
''' Runs a game of twenty-one between the player and a dealer, in a window whose controls are all
''' built in code. The constructor lays out the form, then StartNewGame clears the hands, builds and
''' shuffles a 52-card deck, and deals two cards to each side. Every deal takes the card at index 0
''' of the deck, adds a label to that hand's panel and recomputes that hand's score, so the score
''' fields stay in step with the card lists. Hit deals to the player and ends the round on a bust.
''' Stand lets the dealer draw until reaching 17, then DetermineWinner sets gameOver, which blocks
''' Hit and Stand until New Game resets it. Card holds a suit and a value string and formats them
''' for a label.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Index 0 is the top of the deck; the deal methods always remove from there.
    ''' </summary>
    Private deck As New List(Of Card)
    Private playerCards As New List(Of Card)
    Private dealerCards As New List(Of Card)
    ''' <summary>
    ''' The scores are recomputed from the whole hand after every deal rather than added to.
    ''' </summary>
    Private currentPlayerScore As Integer = 0
    Private currentDealerScore As Integer = 0
    Private gameOver As Boolean = False

    Private WithEvents btnHit As Button
    Private WithEvents btnStand As Button
    Private WithEvents btnNewGame As Button
    Private lblPlayerScore As Label
    Private lblDealerScore As Label
    Private lblGameStatus As Label
    Private pnlPlayerCards As Panel
    Private pnlDealerCards As Panel

    ''' <summary>
    ''' InitializeControls must run before StartNewGame, which uses the panels, labels and buttons
    ''' it creates.
    ''' </summary>
    Public Sub New()
        InitializeForm()
        InitializeControls()
        StartNewGame()
    End Sub

    Private Sub InitializeForm()
        Me.Text = "Twenty-One Card Game"
        Me.Size = New Size(800, 600)
        Me.BackColor = Color.DarkGreen
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub InitializeControls()
        ' Title Label
        Dim lblTitle As New Label()
        lblTitle.Text = "TWENTY-ONE CARD GAME"
        lblTitle.Font = New Font("Arial", 20, FontStyle.Bold)
        lblTitle.ForeColor = Color.Gold
        lblTitle.Size = New Size(400, 40)
        lblTitle.Location = New Point(200, 10)
        lblTitle.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(lblTitle)

        ' Dealer Label
        Dim lblDealerLabel As New Label()
        lblDealerLabel.Text = "DEALER"
        lblDealerLabel.Font = New Font("Arial", 14, FontStyle.Bold)
        lblDealerLabel.ForeColor = Color.White
        lblDealerLabel.Size = New Size(100, 30)
        lblDealerLabel.Location = New Point(50, 60)
        Me.Controls.Add(lblDealerLabel)

        ' Dealer Cards Panel
        pnlDealerCards = New Panel()
        pnlDealerCards.Size = New Size(700, 120)
        pnlDealerCards.Location = New Point(50, 90)
        pnlDealerCards.BackColor = Color.Transparent
        Me.Controls.Add(pnlDealerCards)

        ' Dealer Score
        lblDealerScore = New Label()
        lblDealerScore.Text = "Score: 0"
        lblDealerScore.Font = New Font("Arial", 12, FontStyle.Bold)
        lblDealerScore.ForeColor = Color.White
        lblDealerScore.Size = New Size(100, 25)
        lblDealerScore.Location = New Point(650, 60)
        Me.Controls.Add(lblDealerScore)

        ' Player Label
        Dim lblPlayerLabel As New Label()
        lblPlayerLabel.Text = "PLAYER"
        lblPlayerLabel.Font = New Font("Arial", 14, FontStyle.Bold)
        lblPlayerLabel.ForeColor = Color.White
        lblPlayerLabel.Size = New Size(100, 30)
        lblPlayerLabel.Location = New Point(50, 250)
        Me.Controls.Add(lblPlayerLabel)

        ' Player Cards Panel
        pnlPlayerCards = New Panel()
        pnlPlayerCards.Size = New Size(700, 120)
        pnlPlayerCards.Location = New Point(50, 280)
        pnlPlayerCards.BackColor = Color.Transparent
        Me.Controls.Add(pnlPlayerCards)

        ' Player Score
        lblPlayerScore = New Label()
        lblPlayerScore.Text = "Score: 0"
        lblPlayerScore.Font = New Font("Arial", 12, FontStyle.Bold)
        lblPlayerScore.ForeColor = Color.White
        lblPlayerScore.Size = New Size(100, 25)
        lblPlayerScore.Location = New Point(650, 250)
        Me.Controls.Add(lblPlayerScore)

        ' Game Status
        lblGameStatus = New Label()
        lblGameStatus.Text = "Game in progress..."
        lblGameStatus.Font = New Font("Arial", 14, FontStyle.Bold)
        lblGameStatus.ForeColor = Color.Yellow
        lblGameStatus.Size = New Size(400, 30)
        lblGameStatus.Location = New Point(200, 420)
        lblGameStatus.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(lblGameStatus)

        ' Hit Button
        btnHit = New Button()
        btnHit.Text = "HIT"
        btnHit.Font = New Font("Arial", 12, FontStyle.Bold)
        btnHit.Size = New Size(100, 40)
        btnHit.Location = New Point(200, 470)
        btnHit.BackColor = Color.LightBlue
        Me.Controls.Add(btnHit)

        ' Stand Button
        btnStand = New Button()
        btnStand.Text = "STAND"
        btnStand.Font = New Font("Arial", 12, FontStyle.Bold)
        btnStand.Size = New Size(100, 40)
        btnStand.Location = New Point(350, 470)
        btnStand.BackColor = Color.LightCoral
        Me.Controls.Add(btnStand)

        ' New Game Button
        btnNewGame = New Button()
        btnNewGame.Text = "NEW GAME"
        btnNewGame.Font = New Font("Arial", 12, FontStyle.Bold)
        btnNewGame.Size = New Size(150, 40)
        btnNewGame.Location = New Point(500, 470)
        btnNewGame.BackColor = Color.LightGreen
        Me.Controls.Add(btnNewGame)
    End Sub

    Private Sub StartNewGame()
        deck.Clear()
        playerCards.Clear()
        dealerCards.Clear()
        ' The old labels are disposed, to release their handles.
        For Each panel In {pnlPlayerCards, pnlDealerCards}
            ' A snapshot list is iterated because disposing a control removes it from its parent's
            ' Controls collection.
            For Each old As Control In panel.Controls.Cast(Of Control)().ToList()
                old.Dispose()
            Next
        Next
        pnlPlayerCards.Controls.Clear()
        pnlDealerCards.Controls.Clear()
        currentPlayerScore = 0
        currentDealerScore = 0
        gameOver = False

        ' CreateDeck appends to the deck, so without the Clear above a second game would start
        ' with 104 cards.
        CreateDeck()
        ShuffleDeck()

        ' Initial deal
        DealCardToPlayer()
        DealCardToPlayer()
        DealCardToDealer()
        DealCardToDealer()

        UpdateScores()
        UpdateGameStatus("Your turn. Hit or Stand?")
        ' This enables Hit and Stand only because gameOver was set back to False above.
        UpdateButtonStates(True)
    End Sub

    ''' <summary>
    ''' Four suits times thirteen values gives 52 cards, grouped by suit until ShuffleDeck runs.
    ''' </summary>
    Private Sub CreateDeck()
        Dim suits() As String = {"♥", "♦", "♣", "♠"}
        Dim values() As String = {"A", "2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K"}

        For Each suit In suits
            For Each value In values
                deck.Add(New Card(suit, value))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Walks from the last card down to index 1 and swaps each card with a random one at or below
    ''' it. Random.Next excludes its upper bound, hence i + 1.
    ''' </summary>
    Private Sub ShuffleDeck()
        Dim rng As New Random()
        For i As Integer = deck.Count - 1 To 1 Step -1
            Dim j As Integer = rng.Next(0, i + 1)
            Dim temp As Card = deck(i)
            deck(i) = deck(j)
            deck(j) = temp
        Next
    End Sub

    Private Sub DealCardToPlayer()
        If deck.Count > 0 Then
            Dim card As Card = deck(0)
            deck.RemoveAt(0)
            playerCards.Add(card)
            ' The count is read after Add, so the first card gets index 1.
            DisplayCard(card, pnlPlayerCards, playerCards.Count)
            UpdatePlayerScore()
        End If
    End Sub

    Private Sub DealCardToDealer()
        If deck.Count > 0 Then
            Dim card As Card = deck(0)
            deck.RemoveAt(0)
            dealerCards.Add(card)
            DisplayCard(card, pnlDealerCards, dealerCards.Count)
            UpdateDealerScore()
        End If
    End Sub

    Private Sub DisplayCard(card As Card, panel As Panel, cardIndex As Integer)
        Dim cardLabel As New Label()
        cardLabel.Text = card.GetDisplayText()
        cardLabel.Font = New Font("Arial", 14, FontStyle.Bold)
        cardLabel.Size = New Size(60, 90)
        ' Cards step 65 pixels apart, leaving a 5-pixel gap between 60-pixel labels; the third
        ' card sits at x = 130. From the eleventh card on (x = 650), labels run past the 700-pixel
        ' panel.
        cardLabel.Location = New Point((cardIndex - 1) * 65, 0)
        cardLabel.TextAlign = ContentAlignment.MiddleCenter
        cardLabel.BackColor = Color.White
        cardLabel.BorderStyle = BorderStyle.FixedSingle

        ' Set color based on suit
        If card.Suit = "♥" OrElse card.Suit = "♦" Then
            cardLabel.ForeColor = Color.Red
        Else
            cardLabel.ForeColor = Color.Black
        End If

        panel.Controls.Add(cardLabel)
    End Sub

    Private Sub UpdatePlayerScore()
        currentPlayerScore = CalculateScore(playerCards)
        lblPlayerScore.Text = $"Score: {currentPlayerScore}"
    End Sub

    Private Sub UpdateDealerScore()
        currentDealerScore = CalculateScore(dealerCards)
        lblDealerScore.Text = $"Score: {currentDealerScore}"
    End Sub

    Private Sub UpdateScores()
        UpdatePlayerScore()
        UpdateDealerScore()
    End Sub

    ''' <summary>
    ''' Every ace first counts 11, then aces drop to 1 one at a time while the hand is over 21. A,
    ''' A, 9 gives 31, then 21; A, K, 5 gives 26, then 16. Integer.Parse handles "2" to "10"; any
    ''' other value string would throw.
    ''' </summary>
    Private Function CalculateScore(cards As List(Of Card)) As Integer
        Dim score As Integer = 0
        Dim aceCount As Integer = 0

        For Each card In cards
            Select Case card.Value
                Case "A"
                    score += 11
                    aceCount += 1
                Case "K", "Q", "J"
                    score += 10
                Case Else
                    score += Integer.Parse(card.Value)
            End Select
        Next

        ' Handle aces as 1 instead of 11 if score exceeds 21
        While score > 21 AndAlso aceCount > 0
            score -= 10
            aceCount -= 1
        End While

        Return score
    End Function

    Private Sub UpdateGameStatus(message As String)
        lblGameStatus.Text = message
    End Sub

    Private Sub UpdateButtonStates(enabled As Boolean)
        ' Passing True does not re-enable the buttons once gameOver is set. New Game is disabled
        ' only while the dealer draws.
        btnHit.Enabled = enabled AndAlso Not gameOver
        btnStand.Enabled = enabled AndAlso Not gameOver
    End Sub

    Private Sub DealerPlay()
        ' The buttons are disabled first because DoEvents below can process queued clicks; New
        ' Game too, so no new game starts inside the dealer's draw.
        UpdateButtonStates(False)
        btnNewGame.Enabled = False

        ' The dealer stands on any total of 17 or more, including an ace counted as 11 with a 6.
        While currentDealerScore < 17
            DealCardToDealer()
            ' DoEvents repaints so each new card shows before the 500 ms Sleep, which blocks the
            ' UI thread.
            Application.DoEvents()
            System.Threading.Thread.Sleep(500)
        End While
        ' This is re-enabled before the result is shown, so a new game can be started right after
        ' the dealer finishes.
        btnNewGame.Enabled = True

        DetermineWinner()
    End Sub

    ''' <summary>
    ''' The player bust is checked first, so a busting player loses even if the dealer would also
    ''' bust. Equal totals give a push.
    ''' </summary>
    Private Sub DetermineWinner()
        ' gameOver is set before UpdateButtonStates, which keeps Hit and Stand off.
        gameOver = True

        If currentPlayerScore > 21 Then
            UpdateGameStatus("BUST! You went over 21. Dealer wins!")
        ElseIf currentDealerScore > 21 Then
            UpdateGameStatus("Dealer busts! You win!")
        ElseIf currentPlayerScore > currentDealerScore Then
            UpdateGameStatus("You win! Your score is higher.")
        ElseIf currentDealerScore > currentPlayerScore Then
            UpdateGameStatus("Dealer wins! Dealer score is higher.")
        Else
            UpdateGameStatus("Push! It's a tie.")
        End If

        UpdateButtonStates(False)
    End Sub

    Private Sub BtnHit_Click(sender As Object, e As EventArgs) Handles btnHit.Click
        If gameOver Then Return

        DealCardToPlayer()
        ' A bust ends the round at once, without the dealer drawing. A player at 21 must still
        ' press Stand.
        If currentPlayerScore > 21 Then
            DetermineWinner()
        End If
    End Sub

    Private Sub BtnStand_Click(sender As Object, e As EventArgs) Handles btnStand.Click
        If gameOver Then Return

        ' Stand always runs the dealer's turn to the end and decides the round.
        DealerPlay()
    End Sub

    Private Sub BtnNewGame_Click(sender As Object, e As EventArgs) Handles btnNewGame.Click
        ' New Game works mid-round too, abandoning the current hands.
        StartNewGame()
    End Sub
End Class

''' <summary>
''' Suit is compared against the symbols in Form1, and Value must be "A", "J", "Q", "K" or a number
''' that Integer.Parse accepts.
''' </summary>
Public Class Card
    Public Property Suit As String
    Public Property Value As String

    Public Sub New(suit As String, value As String)
        Me.Suit = suit
        Me.Value = value
    End Sub

    ''' <summary>
    ''' Puts the value and the suit on two lines, for example "10" above "♠".
    ''' </summary>
    Public Function GetDisplayText() As String
        Return $"{Value}{vbCrLf}{Suit}"
    End Function
End Class
