Public Class Form1

    ' Game state variables
    Private playerCards As New List(Of Button)
    Private tableCards As New List(Of PictureBox)
    Private scores As New List(Of Integer)
    Private playerNames As New List(Of String) From {"Player 1", "Player 2", "Player 3", "Player 4"}
    Private currentPlayer As Integer = 0
    Private trickCount As Integer = 0
    Private gameStarted As Boolean = False
    Private scoreLabels As New List(Of Label)
    Private playerTurnLabel As Label
    Private trickLabel As Label
    Private startButton As Button
    Private resetButton As Button
    Private gameLog As TextBox
    Private deck As New List(Of String)
    Private suits() As String = {"H", "D", "C", "S"}
    Private values() As String = {"2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K", "A"}
    Private aiHands As New Dictionary(Of Integer, List(Of String))
    Private rnd As New Random()
    ''' <summary>
    ''' Counts the resets, so a computer's turn timer left from before a reset plays nothing.
    ''' </summary>
    Private gameNumber As Integer = 0

    ' Constructor
    Public Sub New()
        ' Size is set before CreateControls runs, because every control position below is computed
        ' from ClientSize at that moment. Positions are not recomputed if the window is resized
        ' later.
        Me.Text = "Negenennegentigen (99) Card Game"
        Me.Size = New Size(1200, 800)
        Me.StartPosition = FormStartPosition.CenterScreen

        ' Initialize game
        InitializeGame()
        CreateControls()
    End Sub

    Private Sub InitializeGame()
        ' Initialize scores
        scores.Clear()
        ' StartGame assigns scores(i) by index, so all four entries for players 0 to 3 must
        ' already exist here.
        For i As Integer = 0 To 3
            scores.Add(0)
        Next

        ' Create deck
        deck.Clear()
        ' This builds 4 suits × 13 values = 52 codes, each a value followed by a one-letter suit,
        ' such as "10H" or "AS". Every code is unique, which is what lets AIPlay remove a card by
        ' value.
        For Each suit As String In suits
            For Each value As String In values
                deck.Add(value & suit)
            Next
        Next

        ' Shuffle deck
        ShuffleDeck()
    End Sub

    Private Sub ShuffleDeck()
        Dim rnd As New Random()
        Dim n As Integer = deck.Count

        ' Fisher-Yates shuffle algorithm
        For i As Integer = n - 1 To 1 Step -1
            ' j runs from 0 to i inclusive, because the upper bound of Random.Next is exclusive.
            Dim j As Integer = rnd.Next(0, i + 1)
            Dim temp As String = deck(i)
            deck(i) = deck(j)
            deck(j) = temp
        Next
    End Sub

    Private Sub CreateControls()
        ' Create score labels (one for each player)
        For i As Integer = 0 To 3
            Dim scoreLabel As New Label()
            scoreLabel.Text = playerNames(i) & ": 0 points"
            scoreLabel.Font = New Font("Arial", 12, FontStyle.Bold)
            scoreLabel.ForeColor = Color.DarkBlue
            scoreLabel.Size = New Size(200, 30)

            Select Case i
                Case 0 ' Top player
                    ' Player index 2 is the human and sits at the bottom. Other code also relies
                    ' on index 2 meaning the human.
                    scoreLabel.Location = New Point(ClientSize.Width \ 2 - 100, 20)
                Case 1 ' Right player
                    scoreLabel.Location = New Point(ClientSize.Width - 220, ClientSize.Height \ 2 - 15)
                Case 2 ' Bottom player (human)
                    scoreLabel.Location = New Point(ClientSize.Width \ 2 - 100, ClientSize.Height - 50)
                Case 3 ' Left player
                    scoreLabel.Location = New Point(20, ClientSize.Height \ 2 - 15)
            End Select

            scoreLabels.Add(scoreLabel)
            Me.Controls.Add(scoreLabel)
        Next

        ' Create player turn indicator
        playerTurnLabel = New Label()
        playerTurnLabel.Text = "Game not started"
        playerTurnLabel.Font = New Font("Arial", 14, FontStyle.Bold)
        playerTurnLabel.ForeColor = Color.Red
        playerTurnLabel.Size = New Size(300, 30)
        playerTurnLabel.Location = New Point(ClientSize.Width \ 2 - 150, 60)
        Me.Controls.Add(playerTurnLabel)

        ' Create trick counter label
        trickLabel = New Label()
        trickLabel.Text = "Tricks: 0"
        trickLabel.Font = New Font("Arial", 12)
        trickLabel.Size = New Size(100, 25)
        trickLabel.Location = New Point(ClientSize.Width \ 2 - 50, 100)
        Me.Controls.Add(trickLabel)

        ' Create game control buttons
        startButton = New Button()
        startButton.Text = "Start Game"
        startButton.Font = New Font("Arial", 12)
        startButton.Size = New Size(120, 40)
        startButton.Location = New Point(ClientSize.Width \ 2 - 130, ClientSize.Height - 100)
        AddHandler startButton.Click, AddressOf StartGame
        Me.Controls.Add(startButton)

        resetButton = New Button()
        resetButton.Text = "Reset Game"
        resetButton.Font = New Font("Arial", 12)
        resetButton.Size = New Size(120, 40)
        resetButton.Location = New Point(ClientSize.Width \ 2 + 10, ClientSize.Height - 100)
        AddHandler resetButton.Click, AddressOf ResetGame
        Me.Controls.Add(resetButton)

        ' Create game log
        gameLog = New TextBox()
        gameLog.Multiline = True
        gameLog.ScrollBars = ScrollBars.Vertical
        gameLog.Font = New Font("Consolas", 10)
        gameLog.Size = New Size(300, 200)
        gameLog.Location = New Point(ClientSize.Width - 320, 150)
        gameLog.ReadOnly = True
        Me.Controls.Add(gameLog)

        ' Create table cards (4 slots, one for each player)
        For i As Integer = 0 To 3
            Dim tableCard As New PictureBox()
            tableCard.Size = New Size(80, 120)
            tableCard.BackColor = Color.LightGray
            tableCard.BorderStyle = BorderStyle.FixedSingle
            tableCard.Visible = False

            Select Case i
                Case 0 ' Top (player 1)
                    tableCard.Location = New Point(ClientSize.Width \ 2 - 40, ClientSize.Height \ 2 - 200)
                Case 1 ' Right (player 2)
                    tableCard.Location = New Point(ClientSize.Width \ 2 + 100, ClientSize.Height \ 2 - 60)
                Case 2 ' Bottom (player 3)
                    tableCard.Location = New Point(ClientSize.Width \ 2 - 40, ClientSize.Height \ 2 + 80)
                Case 3 ' Left (player 4)
                    tableCard.Location = New Point(ClientSize.Width \ 2 - 180, ClientSize.Height \ 2 - 60)
            End Select

            tableCards.Add(tableCard)
            Me.Controls.Add(tableCard)
        Next

        ' Create player cards (hidden initially)
        For i As Integer = 0 To 12 ' 13 cards per player
            Dim card As New Button()
            ' This Tag holds the button's position only until DealCards replaces it with the card
            ' code that PlayCard reads.
            card.Text = "Card " & (i + 1)
            card.Font = New Font("Arial", 8)
            card.Size = New Size(60, 90)
            card.Location = New Point(200 + (i * 65), ClientSize.Height - 150)
            card.Visible = False
            card.Tag = i
            AddHandler card.Click, AddressOf CardClicked

            playerCards.Add(card)
            Me.Controls.Add(card)
        Next
    End Sub

    Private Sub StartGame(sender As Object, e As EventArgs)
        If gameStarted Then
            LogMessage("Game already in progress!")
            Return
        End If

        ' Initialize game state
        gameStarted = True
        ' The turn always starts at player 0, which is an AI, so the timer below always runs at
        ' the start of a game.
        trickCount = 0
        currentPlayer = 0

        ' Reset scores
        For i As Integer = 0 To 3
            scores(i) = 0
            scoreLabels(i).Text = playerNames(i) & ": 0 points"
            scoreLabels(i).ForeColor = Color.DarkBlue
        Next

        ' Shuffle deck
        ShuffleDeck()

        ' Deal cards to players
        DealCards()

        ' Update UI
        playerTurnLabel.Text = playerNames(currentPlayer) & "'s turn"
        playerTurnLabel.ForeColor = Color.Green
        trickLabel.Text = "Tricks: " & trickCount

        ' Show player cards
        For Each card As Button In playerCards
            card.Visible = True
        Next

        ' If AI starts, make its move
        If currentPlayer <> 2 Then ' 2 is human player
            ' The handler stops and disposes its own timer before calling AIPlay, so the timer
            ' fires exactly once.
            Dim turnTimer As New Timer()
            Dim game As Integer = gameNumber
            turnTimer.Interval = 1000
            AddHandler turnTimer.Tick, Sub(s, ev)
                                           turnTimer.Stop()
                                           turnTimer.Dispose()
                                           If game = gameNumber Then AIPlay()
                                       End Sub
            turnTimer.Start()
        End If

        LogMessage("Game started! " & playerNames(currentPlayer) & " goes first.")
    End Sub

    Private Sub DealCards()
        ' Clear AI hands
        aiHands.Clear()
        ' No entry is made for key 2. The human hand lives in the button Tags, and AIPlay returns
        ' early for a player without a key.
        aiHands.Add(0, New List(Of String))
        aiHands.Add(1, New List(Of String))
        aiHands.Add(3, New List(Of String))

        ' Deal 13 cards to each player
        Dim deckIndex As Integer = 0

        ' Each round deals to players 0, 1, 2 (human) and 3 in that order. After 13 rounds
        ' deckIndex has used codes 0 to 51, which is the whole deck.
        For i As Integer = 0 To 12 ' 13 cards per player
            ' Deal to AI players
            aiHands(0).Add(deck(deckIndex))
            deckIndex += 1
            aiHands(1).Add(deck(deckIndex))
            deckIndex += 1

            ' Deal to human player (player at bottom)
            playerCards(i).Text = GetCardDisplay(deck(deckIndex))
            playerCards(i).Tag = deck(deckIndex) ' Store card code in Tag property
            deckIndex += 1

            ' Deal to AI player 4
            aiHands(3).Add(deck(deckIndex))
            deckIndex += 1
        Next
    End Sub

    Private Function GetCardDisplay(cardCode As String) As String
        ' Convert card code (e.g., "10H") to display format
        If cardCode.Length < 2 Then Return "??"

        ' Everything except the last character is the value, so "10H" gives "10" and "H". A suit
        ' letter that is not recognised leaves the symbol empty.
        Dim value As String = cardCode.Substring(0, cardCode.Length - 1)
        Dim suit As String = cardCode.Substring(cardCode.Length - 1)
        Dim symbol As String = ""

        Select Case suit
            Case "H"
                symbol = "♥"
            Case "D"
                symbol = "♦"
            Case "C"
                symbol = "♣"
            Case "S"
                symbol = "♠"
        End Select

        Return value & vbCrLf & symbol
    End Function

    Private Sub CardClicked(sender As Object, e As EventArgs)
        If Not gameStarted Then Return

        Dim cardButton As Button = CType(sender, Button)

        ' Check if it's the human player's turn
        If currentPlayer <> 2 Then
            LogMessage("Not your turn! It's " & playerNames(currentPlayer) & "'s turn.")
            Return
        End If

        ' Process card play
        PlayCard(cardButton)
    End Sub

    Private Sub PlayCard(cardButton As Button)
        ' Get card code from the button's Tag
        Dim cardCode As String = cardButton.Tag.ToString()

        ' Play card to the table
        tableCards(currentPlayer).BackColor = Color.White
        tableCards(currentPlayer).Image?.Dispose()
        tableCards(currentPlayer).Image = CreateCardImage(cardCode)
        tableCards(currentPlayer).Visible = True

        ' Hide the played card from player's hand
        cardButton.Visible = False

        ' Calculate points for this card
        Dim points As Integer = CalculatePoints(cardCode)

        ' Update score
        scores(currentPlayer) += points
        scoreLabels(currentPlayer).Text = playerNames(currentPlayer) & ": " & scores(currentPlayer) & " points"

        ' Check if player exceeded 99 points
        If scores(currentPlayer) > 99 Then
            scoreLabels(currentPlayer).ForeColor = Color.Red
            LogMessage(playerNames(currentPlayer) & " exceeded 99 points!")
        End If

        LogMessage(playerNames(currentPlayer) & " played " & cardCode & " worth " & points & " points")

        ' Move to next player
        currentPlayer = (currentPlayer + 1) Mod 4

        ' If it's the end of a round (all players played)
        If currentPlayer = 0 Then
            ' Check trick completion and update UI
            CompleteTrick()
            trickCount += 1
            trickLabel.Text = "Tricks: " & trickCount

            ' If all 13 tricks are played, end the game
            If trickCount >= 13 Then
                EndGame()
                Return
            End If
        End If

        ' Update player turn label
        playerTurnLabel.Text = playerNames(currentPlayer) & "'s turn"

        ' If next player is AI, play their turn
        If currentPlayer <> 2 And gameStarted Then
            Dim turnTimer As New Timer()
            Dim game As Integer = gameNumber
            turnTimer.Interval = 1000
            AddHandler turnTimer.Tick, Sub(s, ev)
                                           If game = gameNumber Then AIPlay()
                                           turnTimer.Stop()
                                           turnTimer.Dispose()
                                       End Sub
            turnTimer.Start()
        End If
    End Sub

    Private Sub AIPlay()
        ' Simple AI logic
        ' In a more complete game, this would have more sophisticated strategy

        ' Stop if the game was reset or ended meanwhile
        If Not gameStarted Then Return

        ' Check if AI has cards
        If Not aiHands.ContainsKey(currentPlayer) Then Return

        ' This can fail only if the dictionary lacks the key, which the check above rules out for
        ' the human index 2.
        Dim hand As List(Of String) = aiHands(currentPlayer)
        If hand.Count = 0 Then Return

        ' Choose card based on game state
        Dim chosenCardCode As String = ChooseBestCard(hand, scores(currentPlayer))
        ' Card codes are unique, so this removes exactly the chosen card.
        hand.Remove(chosenCardCode)

        ' Calculate points and update score
        Dim points As Integer = CalculatePoints(chosenCardCode)
        scores(currentPlayer) += points
        scoreLabels(currentPlayer).Text = playerNames(currentPlayer) & ": " & scores(currentPlayer) & " points"

        ' Play the card
        tableCards(currentPlayer).BackColor = Color.White
        tableCards(currentPlayer).Image?.Dispose()
        tableCards(currentPlayer).Image = CreateCardImage(chosenCardCode)
        tableCards(currentPlayer).Visible = True

        ' Check if player exceeded 99 points
        If scores(currentPlayer) > 99 Then
            scoreLabels(currentPlayer).ForeColor = Color.Red
        End If

        LogMessage(playerNames(currentPlayer) & " played " & chosenCardCode & " worth " & points & " points")

        ' Move to next player
        currentPlayer = (currentPlayer + 1) Mod 4

        ' If it's the end of a round (all players played)
        If currentPlayer = 0 Then
            ' Check trick completion and update UI
            CompleteTrick()
            trickCount += 1
            trickLabel.Text = "Tricks: " & trickCount

            ' If all 13 tricks are played, end the game
            If trickCount >= 13 Then
                EndGame()
                Return
            End If
        End If

        ' Update player turn label
        playerTurnLabel.Text = playerNames(currentPlayer) & "'s turn"

        ' If next player is AI, play their turn
        If currentPlayer <> 2 Then
            Dim turnTimer As New Timer()
            Dim game As Integer = gameNumber
            turnTimer.Interval = 1000
            AddHandler turnTimer.Tick, Sub(s, ev)
                                           turnTimer.Stop()
                                           turnTimer.Dispose()
                                           If game = gameNumber Then AIPlay()
                                       End Sub
            turnTimer.Start()
        End If
    End Sub

    Private Function CalculatePoints(cardCode As String) As Integer
        ' Calculate points for a card in 99
        ' Ace = 11, 4 = 4, 3 = 3, 2 = 2, 10 = 10, J = 2, Q = 3, K = 4, 9 = 9, 8 = 8, 7 = 7, 6 = 6, 5 = 5
        If String.IsNullOrEmpty(cardCode) Or cardCode.Length < 2 Then Return 0

        ' Only the value decides the points; the suit is ignored. For example, "10H" gives 10,
        ' "AS" gives 11 and "KD" gives 4.
        Dim value As String = cardCode.Substring(0, cardCode.Length - 1)

        Select Case value
            Case "A" : Return 11
            Case "K" : Return 4
            Case "Q" : Return 3
            Case "J" : Return 2
            Case "10" : Return 10
            Case "9" : Return 9
            Case "8" : Return 8
            Case "7" : Return 7
            Case "6" : Return 6
            Case "5" : Return 5
            Case "4" : Return 4
            Case "3" : Return 3
            Case "2" : Return 2
            Case Else : Return 0
        End Select
    End Function

    Private Sub CompleteTrick()
        ' Animate or highlight the card collection for the trick
        LogMessage("Trick completed!")

        ' Wait a moment before continuing: half a second, so the table is clear before the next
        ' computer plays one second after the trick
        Dim clearTimer As New Timer()
        clearTimer.Interval = 500
        AddHandler clearTimer.Tick, Sub(s, ev)
                                        ' Clear table cards
                                        For Each card As PictureBox In tableCards
                                            card.Visible = False
                                            card.Image?.Dispose()
                                            card.Image = Nothing
                                        Next
                                        clearTimer.Stop()
                                        clearTimer.Dispose()
                                    End Sub
        clearTimer.Start()
    End Sub

    Private Sub EndGame()
        ' Game over by reaching 13 tricks
        gameStarted = False
        playerTurnLabel.Text = "Game Over!"

        ' Find the player with the lowest score that didn't exceed 99
        Dim lowestScore As Integer = Integer.MaxValue
        Dim winnerIndex As Integer = -1

        For i As Integer = 0 To 3
            ' The comparison is a strict <, so on a tied score the lower player index wins.
            If scores(i) <= 99 And scores(i) < lowestScore Then
                lowestScore = scores(i)
                winnerIndex = i
            End If
        Next

        ' winnerIndex stays -1 only when every score is above 99.
        If winnerIndex >= 0 Then
            LogMessage("Game Over! " & playerNames(winnerIndex) & " wins with " & lowestScore & " points!")
        Else
            ' Special case: all players exceeded 99
            LogMessage("Game Over! All players exceeded 99 points!")
        End If
    End Sub

    Private Sub ResetGame(sender As Object, e As EventArgs)
        ' Reset game state
        gameStarted = False
        gameNumber += 1

        ' Hide all player cards
        For Each card As Button In playerCards
            card.Visible = False
        Next

        ' Clear table cards
        For Each card As PictureBox In tableCards
            card.Visible = False
            card.Image?.Dispose()
            card.Image = Nothing
        Next

        ' Reset UI
        playerTurnLabel.Text = "Game not started"
        trickLabel.Text = "Tricks: 0"

        ' Re-initialize game
        InitializeGame()

        LogMessage("Game reset. Click 'Start Game' to begin.")
    End Sub

    Private Function CreateCardImage(cardCode As String) As Image
        ' Create a simple bitmap for the card image
        Dim bmp As New Bitmap(80, 120)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' The rectangle is 79×119 because GDI+ draws the outline one pixel wider and taller
            ' than the given size, so this fills the 80×120 bitmap exactly.
            g.DrawRectangle(Pens.Black, 0, 0, 79, 119)

            ' Draw card value and suit
            If cardCode.Length >= 2 Then
                Dim value As String = cardCode.Substring(0, cardCode.Length - 1)
                Dim suit As String = cardCode.Substring(cardCode.Length - 1)

                ' Hearts and diamonds are drawn red; all other suits are drawn black.
                Dim cardColor As Color = If(suit = "H" Or suit = "D", Color.Red, Color.Black)
                Dim symbol As String = ""

                Select Case suit
                    Case "H" : symbol = "♥"
                    Case "D" : symbol = "♦"
                    Case "C" : symbol = "♣"
                    Case "S" : symbol = "♠"
                End Select

                Using textFont As New Font("Arial", 12, FontStyle.Bold)
                    Using textBrush As New SolidBrush(cardColor)
                        g.DrawString(value & symbol, textFont, textBrush, 5, 5)
                    End Using
                End Using
            End If
        End Using
        Return bmp
    End Function

    Private Sub LogMessage(message As String)
        gameLog.AppendText(DateTime.Now.ToString("HH:mm:ss") & " - " & message & vbCrLf)
        ' Moving the caret to the end and scrolling to it keeps the newest line visible.
        gameLog.SelectionStart = gameLog.Text.Length
        gameLog.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' This picks the lowest-point card that keeps the score at or under 99. On equal points the
    ''' earlier card wins. If no card fits, it falls back to hand(0). For example, with a score of
    ''' 95 and hand {"AH","3C","KD"}: AH would make 106 and is skipped, 3C makes 98, and KD makes 99
    ''' but is not lower, so "3C" is returned. With a score of 99 and hand {"2H","AS"}, nothing fits
    ''' and "2H" is returned.
    ''' </summary>
    Private Function ChooseBestCard(hand As List(Of String), currentScore As Integer) As String
        ' Simple function to choose a card for the AI
        ' In 99, try to play cards that don't exceed 99
        If hand.Count = 0 Then Return Nothing

        ' Default to first card if nothing else works
        Dim bestCard As String = hand(0)
        ' MaxValue ensures the first card that fits always becomes bestCard.
        Dim bestPoints As Integer = Integer.MaxValue

        ' Try to find a card that doesn't exceed 99
        For Each card As String In hand
            Dim points As Integer = CalculatePoints(card)
            If currentScore + points <= 99 Then
                If points < bestPoints Then
                    bestPoints = points
                    bestCard = card
                End If
            End If
        Next

        Return bestCard
    End Function

    Public Shared Sub Main()
        ' Both calls must run before Application.Run creates the first window.
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Form1())
    End Sub
End Class
