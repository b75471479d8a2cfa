''' <summary>
''' A Windows Forms card game in which one human seat plays against three computer seats, and each
''' play must beat the cards on the table. StartGame builds the seats, deals a shuffled 52-card deck
''' round-robin and sorts each hand by value. The human acts through the PlayCards and PassTurn
''' button handlers, and computer seats act through ComputerTurn, which calls itself until the turn
''' reaches the human seat or the game ends. The shared state in currentCards, currentPlayerIndex
''' and passesToClear is set whenever cards are laid, and CountPass and NextPlayer use it;
''' NextPlayer skips seats with empty hands. A seat that empties its hand takes the next title from
''' GetNextRank, and EndTurn calls FinishGame once one seat or none still holds cards.
''' </summary>
Public Class Form1
    ' Game variables
    Private players As New List(Of Player)
    ''' <summary>
    ''' Index into players of the seat to act. StartGame resets it to 0, which is always the human
    ''' seat, and afterwards only NextPlayer moves it.
    ''' </summary>
    Private currentPlayerIndex As Integer = 0
    ''' <summary>
    ''' Cards now on the table, all of one rank. When it is empty the next seat leads freely.
    ''' Otherwise its first card's Value is the value to beat and its Count is the number of cards a
    ''' reply must have.
    ''' </summary>
    Private currentCards As New List(Of Card)
    Private gameDeck As New Deck()
    ''' <summary>
    ''' Set by StartGame and cleared by FinishGame; the button handlers and ComputerTurn do nothing
    ''' while it is False.
    ''' </summary>
    Private gameStarted As Boolean = False
    ''' <summary>
    ''' Passes still wanted to clear the table: one from each other seat that held cards when the
    ''' cards on it were laid.
    ''' </summary>
    Private passesToClear As Integer = 0

    ''' <summary>
    ''' One check box per card in the human hand, in hand order. UpdatePlayerHand rebuilds it after
    ''' every change to the hand, so each Tag index stays aligned with Hand.
    ''' </summary>
    Private cardCheckBoxes As New List(Of CheckBox)

    ' Player class definition
    Private Class Player
        Public Property Name As String
        Public Property Hand As List(Of Card)
        ''' <summary>
        ''' Starts as "Citizen", which GetNextRank and FinishGame both read as "has not finished
        ''' yet".
        ''' </summary>
        Public Property Rank As String
        Public Property IsHuman As Boolean

        Public Sub New(name As String, isHuman As Boolean)
            Me.Name = name
            Me.IsHuman = isHuman
            Hand = New List(Of Card)
            Rank = "Citizen"
        End Sub

        ''' <summary>
        ''' NextPlayer uses this to skip finished seats, and the passesToClear counts use it to
        ''' ignore them.
        ''' </summary>
        Public Function HasCards() As Boolean
            Return Hand.Count > 0
        End Function
    End Class

    ' Card and Deck classes
    Private Class Card
        Public Property Rank As String
        Public Property Suit As String
        ''' <summary>
        ''' Strength used in comparisons, set by Deck from the rank's position: "3" is 3, "A" is 14
        ''' and "2" is 15, so a 2 beats everything.
        ''' </summary>
        Public Property Value As Integer

        Public Sub New(rank As String, suit As String, value As Integer)
            Me.Rank = rank
            Me.Suit = suit
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return $"{Rank} of {Suit}"
        End Function
    End Class

    Private Class Deck
        Private cards As List(Of Card)
        ''' <summary>
        ''' Listed from weakest to strongest, because InitializeDeck derives each card's Value from
        ''' its position in this array.
        ''' </summary>
        Private Shared ReadOnly ranks() As String = {"3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K", "A", "2"}
        Private Shared ReadOnly suits() As String = {"♠", "♥", "♦", "♣"}

        Public Sub New()
            cards = New List(Of Card)()
            InitializeDeck()
        End Sub

        Private Sub InitializeDeck()
            cards.Clear()
            For Each suit In suits
                For rankIndex As Integer = 0 To ranks.Length - 1
                    ' Position plus 3 makes the number cards' values equal their face; for
                    ' example, "10" at index 7 gets 10 and "J" at index 8 gets 11.
                    Dim value As Integer = rankIndex + 3
                    cards.Add(New Card(ranks(rankIndex), suit, value))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Fisher–Yates shuffle working back from the end: each step swaps position n with a random
        ''' position from 0 to n inclusive, because Next(n + 1) excludes its upper bound.
        ''' </summary>
        Public Sub Shuffle()
            Dim rnd As New Random()
            Dim n As Integer = cards.Count
            While n > 1
                n -= 1
                Dim i As Integer = rnd.Next(n + 1)
                Dim temp As Card = cards(i)
                cards(i) = cards(n)
                cards(n) = temp
            End While
        End Sub

        ''' <summary>
        ''' Deals from the front of the list and returns Nothing once the deck is empty; StartGame
        ''' checks Count first, so it never receives Nothing.
        ''' </summary>
        Public Function DealCard() As Card
            If cards.Count = 0 Then Return Nothing
            Dim card As Card = cards(0)
            cards.RemoveAt(0)
            Return card
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return cards.Count
            End Get
        End Property
    End Class

    Public Sub New()
        Me.Text = "President Card Game"
        Me.Size = New Size(900, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        ' All controls are created in code at fixed pixel positions rather than by a designer
        ' layout.
        CreateControls()
    End Sub

    Private Sub CreateControls()
        ' Title label
        Dim titleLabel As New Label()
        titleLabel.Text = "PRESIDENT CARD GAME"
        titleLabel.Font = New Font("Arial", 16, FontStyle.Bold)
        titleLabel.ForeColor = Color.DarkBlue
        titleLabel.Size = New Size(300, 30)
        titleLabel.Location = New Point(300, 10)
        Me.Controls.Add(titleLabel)

        ' Start Game button
        btnStartGame = New Button()
        btnStartGame.Text = "Start New Game"
        btnStartGame.Size = New Size(150, 40)
        btnStartGame.Location = New Point(50, 50)
        btnStartGame.Font = New Font("Arial", 10, FontStyle.Bold)
        btnStartGame.BackColor = Color.LightGreen
        Me.Controls.Add(btnStartGame)

        ' Play Cards button
        btnPlayCards = New Button()
        btnPlayCards.Text = "Play Selected Cards"
        btnPlayCards.Size = New Size(150, 40)
        btnPlayCards.Location = New Point(220, 50)
        btnPlayCards.Font = New Font("Arial", 10)
        btnPlayCards.BackColor = Color.LightBlue
        ' Play and Pass stay disabled until StartGame enables them, so neither handler can run
        ' before any hands exist.
        btnPlayCards.Enabled = False
        Me.Controls.Add(btnPlayCards)

        ' Pass button
        btnPass = New Button()
        btnPass.Text = "Pass Turn"
        btnPass.Size = New Size(150, 40)
        btnPass.Location = New Point(390, 50)
        btnPass.Font = New Font("Arial", 10)
        btnPass.BackColor = Color.LightCoral
        btnPass.Enabled = False
        Me.Controls.Add(btnPass)

        ' Status label
        lblStatus = New Label()
        lblStatus.Text = "Game not started"
        lblStatus.Size = New Size(400, 30)
        lblStatus.Location = New Point(50, 100)
        lblStatus.Font = New Font("Arial", 10, FontStyle.Bold)
        lblStatus.ForeColor = Color.DarkRed
        Me.Controls.Add(lblStatus)

        ' Current player label
        lblCurrentPlayer = New Label()
        lblCurrentPlayer.Text = "Current Player: None"
        lblCurrentPlayer.Size = New Size(300, 30)
        lblCurrentPlayer.Location = New Point(50, 130)
        lblCurrentPlayer.Font = New Font("Arial", 10)
        Me.Controls.Add(lblCurrentPlayer)

        ' Current cards on table label
        lblCurrentCards = New Label()
        lblCurrentCards.Text = "Cards on table: None"
        lblCurrentCards.Size = New Size(300, 30)
        lblCurrentCards.Location = New Point(50, 160)
        lblCurrentCards.Font = New Font("Arial", 10)
        Me.Controls.Add(lblCurrentCards)

        ' Players list box
        lstPlayers = New ListBox()
        lstPlayers.Size = New Size(200, 300)
        lstPlayers.Location = New Point(50, 200)
        lstPlayers.Font = New Font("Arial", 10)
        Me.Controls.Add(lstPlayers)

        ' Player hand panel
        pnlPlayerHand = New Panel()
        pnlPlayerHand.Size = New Size(600, 200)
        pnlPlayerHand.Location = New Point(270, 200)
        pnlPlayerHand.BackColor = Color.WhiteSmoke
        pnlPlayerHand.AutoScroll = True
        pnlPlayerHand.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(pnlPlayerHand)

        ' Instructions label
        Dim instructionsLabel As New Label()
        instructionsLabel.Text = "Instructions:" & vbCrLf &
                                "1. Click Start Game to begin" & vbCrLf &
                                "2. Select cards from your hand" & vbCrLf &
                                "3. Play cards of same rank" & vbCrLf &
                                "4. Higher value beats lower value" & vbCrLf &
                                "5. 2 is the highest card"
        instructionsLabel.Size = New Size(300, 120)
        instructionsLabel.Location = New Point(50, 510)
        instructionsLabel.Font = New Font("Arial", 9)
        instructionsLabel.BackColor = Color.LightYellow
        instructionsLabel.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(instructionsLabel)
    End Sub

    ''' <summary>
    ''' Seats are added with the human first; PlayCards and UpdatePlayerHand rely on the human being
    ''' at index 0.
    ''' </summary>
    Private Sub StartGame() Handles btnStartGame.Click
        ' Initialize players
        players.Clear()
        players.Add(New Player("You", True))
        players.Add(New Player("Computer 1", False))
        players.Add(New Player("Computer 2", False))
        players.Add(New Player("Computer 3", False))

        ' Shuffle and deal cards
        gameDeck = New Deck()
        gameDeck.Shuffle()

        ' Deal cards to players
        While gameDeck.Count > 0
            For Each player As Player In players
                ' The inner check stops dealing partway through a pass once the deck runs out.
                ' With 52 cards and four seats the deal comes out even at 13 cards each.
                If gameDeck.Count > 0 Then
                    player.Hand.Add(gameDeck.DealCard())
                End If
            Next
        End While

        ' Sort each player's hand
        For Each player As Player In players
            ' Sorting ascending by Value puts each seat's lowest card at index 0, which
            ' ComputerTurn uses when leading. Later removals keep this order, so hands are sorted
            ' only here.
            player.Hand.Sort(Function(c1, c2) c1.Value.CompareTo(c2.Value))
        Next

        ' Reset game state
        currentPlayerIndex = 0
        currentCards.Clear()
        gameStarted = True

        ' Update UI
        UpdatePlayerList()
        UpdatePlayerHand()
        UpdateCurrentCards()
        UpdateStatus("Game started! You go first.")
        UpdateCurrentPlayer()

        ' Enable buttons
        btnStartGame.Enabled = False
        btnPlayCards.Enabled = True
        btnPass.Enabled = True

        ' If first player is computer, make it play automatically
        If Not players(currentPlayerIndex).IsHuman Then
            ComputerTurn()
        End If
    End Sub

    Private Sub UpdatePlayerList()
        lstPlayers.Items.Clear()
        For Each player As Player In players
            lstPlayers.Items.Add($"{player.Name}: {player.Hand.Count} cards - {player.Rank}")
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the whole hand view from players(0) on every call rather than updating single
    ''' cards.
    ''' </summary>
    Private Sub UpdatePlayerHand()
        ' The old check boxes are disposed, to release their handles.
        For Each old As Control In pnlPlayerHand.Controls.Cast(Of Control)().ToList()
            old.Dispose()
        Next
        ' The list of check boxes is cleared together with the panel so that stale boxes cannot be
        ' read by PlayCards.
        pnlPlayerHand.Controls.Clear()
        cardCheckBoxes.Clear()

        Dim player As Player = players(0) ' Only show human player's hand
        If player Is Nothing OrElse player.Hand.Count = 0 Then Return

        Dim cardWidth As Integer = 80
        Dim cardHeight As Integer = 120
        Dim spacing As Integer = 10
        Dim startX As Integer = 10
        Dim startY As Integer = 10

        ' Each card is a panel holding rank and suit labels, a hidden value label and a selection
        ' check box.
        For i As Integer = 0 To player.Hand.Count - 1
            Dim card As Card = player.Hand(i)

            ' Create card panel
            Dim cardPanel As New Panel()
            cardPanel.Size = New Size(cardWidth, cardHeight)
            cardPanel.Location = New Point(startX, startY)
            ' Hearts and diamonds get a pink background and red text; the other two suits get
            ' white and black.
            cardPanel.BackColor = If(card.Suit = "♥" Or card.Suit = "♦", Color.LightPink, Color.White)
            cardPanel.BorderStyle = BorderStyle.FixedSingle

            ' Card rank label
            Dim rankLabel As New Label()
            rankLabel.Text = card.Rank
            rankLabel.Font = New Font("Arial", 14, FontStyle.Bold)
            rankLabel.ForeColor = If(card.Suit = "♥" Or card.Suit = "♦", Color.Red, Color.Black)
            rankLabel.Location = New Point(5, 5)
            rankLabel.Size = New Size(30, 26)
            cardPanel.Controls.Add(rankLabel)

            ' Card suit label
            Dim suitLabel As New Label()
            suitLabel.Text = card.Suit
            suitLabel.Font = New Font("Arial", 24)
            suitLabel.ForeColor = If(card.Suit = "♥" Or card.Suit = "♦", Color.Red, Color.Black)
            suitLabel.Location = New Point(25, 40)
            suitLabel.Size = New Size(40, 40)
            cardPanel.Controls.Add(suitLabel)

            ' Card value label (hidden)
            Dim valueLabel As New Label()
            valueLabel.Text = card.Value.ToString()
            valueLabel.Visible = False
            cardPanel.Controls.Add(valueLabel)

            ' Checkbox for selection
            Dim cb As New CheckBox()
            cb.Text = "" ' Ensure the text is empty to avoid displaying anything
            cb.Size = New Size(20, 20) ' Adjust the size to make it smaller
            cb.Location = New Point(cardWidth - 25, 5) ' Adjust the location to fit within the card panel
            ' The Tag links the box to a position in Hand; PlayCards reads it back, so the index
            ' holds only until the hand changes again.
            cb.Tag = i ' Store the card index
            cardCheckBoxes.Add(cb)
            cardPanel.Controls.Add(cb)

            pnlPlayerHand.Controls.Add(cardPanel)

            ' Update position for next card
            startX += cardWidth + spacing
            ' Wrap to next row if needed
            If startX + cardWidth > pnlPlayerHand.Width - 20 Then
                startX = 10
                startY += cardHeight + spacing
            End If
        Next
    End Sub

    Private Sub UpdateStatus(message As String)
        lblStatus.Text = message
    End Sub

    Private Sub UpdateCurrentPlayer()
        ' The range check keeps the label unchanged if the index is outside the seat list.
        If currentPlayerIndex >= 0 AndAlso currentPlayerIndex < players.Count Then
            Dim currentPlayer As Player = players(currentPlayerIndex)
            lblCurrentPlayer.Text = $"Current Player: {currentPlayer.Name}"
            lblCurrentPlayer.ForeColor = If(currentPlayer.IsHuman, Color.DarkGreen, Color.DarkBlue)
        End If
    End Sub

    Private Sub UpdateCurrentCards()
        If currentCards.Count = 0 Then
            lblCurrentCards.Text = "Cards on table: None"
            Return
        End If

        Dim cardsText As String = ""
        For Each card As Card In currentCards
            cardsText &= card.ToString() & ", "
        Next

        ' TrimEnd removes every trailing comma and space, so "3 of ♠, 3 of ♥, " becomes "3 of ♠, 3
        ' of ♥".
        lblCurrentCards.Text = "Cards on table: " & cardsText.TrimEnd(", ".ToCharArray())
    End Sub

    Private Sub PlayCards() Handles btnPlayCards.Click
        If Not gameStarted Then Return

        Dim player As Player = players(0)
        If Not player.IsHuman Then Return

        ' Get selected card indices
        Dim selectedIndices As New List(Of Integer)
        For Each cb As CheckBox In cardCheckBoxes
            If cb.Checked Then
                selectedIndices.Add(CInt(cb.Tag))
            End If
        Next

        If selectedIndices.Count = 0 Then
            UpdateStatus("Please select at least one card to play!")
            Return
        End If

        ' Get selected cards
        Dim selectedCards As New List(Of Card)
        For Each index As Integer In selectedIndices
            selectedCards.Add(player.Hand(index))
        Next

        ' Check if all selected cards have same rank
        Dim firstRank As String = selectedCards(0).Rank
        ' Cards of one rank share one Value, so from here on comparing only selectedCards(0)
        ' stands for the whole selection.
        For Each card As Card In selectedCards
            If card.Rank <> firstRank Then
                UpdateStatus("All selected cards must be of the same rank!")
                Return
            End If
        Next

        ' Check if play is valid (must be higher than current cards)
        If currentCards.Count > 0 Then
            ' Must play same number of cards
            If selectedCards.Count <> currentCards.Count Then
                UpdateStatus($"You must play {currentCards.Count} card(s) to beat the current play!")
                Return
            End If

            ' Must be higher value
            If selectedCards(0).Value <= currentCards(0).Value Then
                UpdateStatus("Your cards must have higher value than the current cards!")
                Return
            End If
        End If

        ' Play the cards
        selectedIndices.Sort()
        selectedIndices.Reverse() ' Remove from highest index to lowest

        currentCards.Clear()
        For Each index As Integer In selectedIndices
            currentCards.Add(player.Hand(index))
            player.Hand.RemoveAt(index)
        Next
        ' Counted at the moment of the play: with all four seats holding cards this is 3. The
        ' player who laid the cards is excluded even if they still hold cards.
        passesToClear = players.Where(Function(p) p IsNot player AndAlso p.HasCards()).Count()

        UpdateCurrentCards()
        UpdatePlayerHand()

        ' Check if player finished
        If player.Hand.Count = 0 Then
            UpdateStatus("Congratulations! You won this round!")
            player.Rank = GetNextRank()
            EndTurn()
        Else
            UpdatePlayerList()
            NextPlayer()

            If players(currentPlayerIndex).IsHuman Then
                UpdateStatus("Your turn! Select cards to play.")
            Else
                UpdateStatus("Computer's turn...")
                ComputerTurn()
            End If
        End If
    End Sub

    Private Sub PassTurn() Handles btnPass.Click
        If Not gameStarted Then Return

        Dim player As Player = players(currentPlayerIndex)
        If Not player.IsHuman Then Return

        ' The pass is counted before advancing. If it clears the table, the seat that NextPlayer
        ' reaches then leads on an empty table.
        CountPass()

        NextPlayer()

        If players(currentPlayerIndex).IsHuman Then
            UpdateStatus("Your turn! Select cards to play.")
        Else
            UpdateStatus("Computer's turn...")
            ComputerTurn()
        End If
    End Sub

    ''' <summary>
    ''' Computer seats lead with their single lowest card. To follow, they play the cheapest rank
    ''' that beats the table in the required count, and they pass if there is none.
    ''' </summary>
    Private Sub ComputerTurn()
        If Not gameStarted Then Return

        Dim player As Player = players(currentPlayerIndex)
        If player.IsHuman Then Return

        ' Computer AI logic
        Dim playedCards As New List(Of Card)

        If currentCards.Count = 0 Then
            ' Playing first turn in a round - play lowest card
            If player.Hand.Count >= 1 Then
                ' Index 0 is the lowest card because the hands stay sorted ascending from
                ' StartGame.
                playedCards.Add(player.Hand(0)) ' Lowest card at index 0
            End If
        Else
            ' Must play higher cards
            Dim minValue As Integer = currentCards(0).Value + 1
            Dim requiredCards As Integer = currentCards.Count

            ' Find cards that are higher
            For Each card As Card In player.Hand
                ' The scan runs in ascending order, so the first rank that qualifies is the
                ' cheapest one. For example, against two 7s a hand of 5, 8, J, J, Q skips the 5,
                ' rejects the lone 8 and plays both Js.
                If card.Value >= minValue Then
                    ' Check if we have enough of this rank
                    Dim sameRankCount As Integer = 0
                    For Each c As Card In player.Hand
                        If c.Rank = card.Rank Then sameRankCount += 1
                    Next

                    If sameRankCount >= requiredCards Then
                        ' Play requiredCards number of cards of this rank
                        For i As Integer = 0 To requiredCards - 1
                            ' Find the card to play (find the card with matching rank)
                            For Each c As Card In player.Hand
                                ' The Contains check stops the same card object from being picked
                                ' twice when several copies of the rank are collected.
                                If c.Rank = card.Rank AndAlso Not playedCards.Contains(c) Then
                                    playedCards.Add(c)
                                    Exit For
                                End If
                            Next
                        Next
                        ' Leaves the scan after the first rank that qualifies, so no higher rank
                        ' is considered.
                        Exit For
                    End If
                End If
            Next
        End If

        ' Play the cards if possible
        If playedCards.Count > 0 Then
            currentCards.Clear()
            For Each card As Card In playedCards
                ' Cards are removed by reference, which keeps the rest of the hand in its sorted
                ' order.
                player.Hand.Remove(card)
                currentCards.Add(card)
            Next
            passesToClear = players.Where(Function(p) p IsNot player AndAlso p.HasCards()).Count()

            UpdateCurrentCards()
            UpdateStatus($"{player.Name} played {playedCards.Count} card(s)")

            ' Check if player finished
            If player.Hand.Count = 0 Then
                UpdateStatus($"{player.Name} won this round!")
                player.Rank = GetNextRank()
                EndTurn()
                ' EndTurn has already moved the turn on and may have started further computer
                ' turns, so the hand-off below must not run a second time.
                Return
            End If
        Else
            UpdateStatus($"{player.Name} passed.")
            CountPass()
        End If

        UpdatePlayerList()
        NextPlayer()

        If players(currentPlayerIndex).IsHuman Then
            UpdateStatus("Your turn! Select cards to play.")
        Else
            ' Continue with next computer player
            ComputerTurn()
        End If
    End Sub

    ''' <summary>
    ''' Once every other seat still holding cards has passed since the last cards were laid, the
    ''' table clears, and NextPlayer then comes to the seat that laid them, or, if it has finished,
    ''' to the next seat with cards.
    ''' </summary>
    Private Sub CountPass()
        passesToClear -= 1
        ' Testing <= 0 rather than = 0 also clears the table on any pass made while the count is
        ' already zero or below, such as a pass on an empty table before anything has been laid.
        If passesToClear <= 0 Then
            ' Everyone passed, clear the table
            currentCards.Clear()
            UpdateCurrentCards()
            UpdateStatus("Round cleared! New round starts.")
        End If
    End Sub

    Private Sub NextPlayer()
        If players.Count = 0 Then Return

        ' The Do…Loop While form always moves at least one seat. Mod wraps the index, so from seat
        ' 3 of four it goes to seat 0, and seats whose hands are empty are stepped over.
        Do
            currentPlayerIndex = (currentPlayerIndex + 1) Mod players.Count
        Loop While Not players(currentPlayerIndex).HasCards()

        UpdateCurrentPlayer()
    End Sub

    ''' <summary>
    ''' Counts the titles already given out and returns the next one. It must be called before the
    ''' finisher's own Rank is set, while it still reads "Citizen".
    ''' </summary>
    Private Function GetNextRank() As String
        Dim existingRanks As New List(Of String)
        For Each player As Player In players
            If player.Rank <> "Citizen" Then
                existingRanks.Add(player.Rank)
            End If
        Next

        ' Simple rank assignment based on who finishes first
        Select Case existingRanks.Count
            ' With four seats the first finisher gets "President", the second "Vice President" and
            ' the third the title in the next case. The fourth seat is titled by FinishGame,
            ' because the third finish ends the game.
            Case 0 : Return "President"
            Case 1 : Return "Vice President"
            Case 2 : Return "Vice Asshole"
            Case Else : Return "Asshole"
        End Select
    End Function

    ''' <summary>
    ''' Runs after a seat empties its hand. The table and passesToClear are left as they were, so
    ''' the remaining seats can still beat or pass on the finisher's cards.
    ''' </summary>
    Private Sub EndTurn()
        UpdatePlayerList()

        ' Check if game should end (only one player left with cards)
        Dim playersWithCards As Integer = 0
        For Each player As Player In players
            If player.Hand.Count > 0 Then playersWithCards += 1
        Next

        ' One seat or fewer with cards means no more play is possible, so the game ends here
        ' instead of moving the turn on.
        If playersWithCards <= 1 Then
            FinishGame()
        Else
            NextPlayer()
            If players(currentPlayerIndex).IsHuman Then
                UpdateStatus("Your turn!")
            Else
                ComputerTurn()
            End If
        End If
    End Sub

    Private Sub FinishGame()
        ' Assign last place
        For Each player As Player In players
            ' Any seat still holding cards and not yet titled gets last place; seats that finished
            ' already keep their titles.
            If player.Hand.Count > 0 AndAlso player.Rank = "Citizen" Then
                player.Rank = "Asshole"
            End If
        Next

        UpdatePlayerList()

        ' Show final rankings
        Dim finalMessage As String = "Game Over!" & vbCrLf & vbCrLf
        For Each player As Player In players
            finalMessage &= $"{player.Name}: {player.Rank}" & vbCrLf
        Next

        ' The rankings are shown in a modal box, and the buttons reset only after it is closed.
        MessageBox.Show(finalMessage, "Final Rankings")

        ' Clearing the flag makes the play and pass handlers and ComputerTurn return at once until
        ' StartGame runs again.
        gameStarted = False
        btnStartGame.Enabled = True
        btnPlayCards.Enabled = False
        btnPass.Enabled = False
        UpdateStatus("Game finished. Click Start New Game to play again.")
    End Sub

End Class
