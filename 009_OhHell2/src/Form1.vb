Public Class Form1
    '  Constants
    Private Const CARD_WIDTH As Integer = 75
    Private Const CARD_HEIGHT As Integer = 105
    Private Const PLAYER_COUNT As Integer = 4
    Private Const MAX_ROUNDS As Integer = 13

    ' Card display settings
    Private ReadOnly SUITS() As String = {"♥", "♦", "♣", "♠"}
    ''' <summary>
    ''' Index 0 is the ace. RANKS and CARD_VALUES are read with the same rank index.
    ''' </summary>
    Private ReadOnly RANKS() As String = {"A", "2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K"}
    Private ReadOnly CARD_VALUES() As Integer = {14, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13} 'A=14 (high)

    ' Game state variables
    Private deck As New List(Of Card)
    Private players As New List(Of Player)
    Private currentRound As Integer = 1
    Private currentTrick As Integer = 1
    Private currentPlayerIndex As Integer = 0
    Private cardsInRound As Integer
    Private trumpSuit As Integer = -1
    Private trickCards As New List(Of Card)
    Private trickLeaderIndex As Integer = 0
    Private bids As New Dictionary(Of Integer, Integer)
    Private tricksWon As New Dictionary(Of Integer, Integer)

    Private WithEvents btnNewGame As Button
    Private WithEvents btnDeal As Button
    Private WithEvents btnStartBidding As Button
    Private WithEvents btnPlayCard As Button
    Private lblRound, lblTrump As Label
    Private lblStatus As Label
    Private flowPlayerPanels As New FlowLayoutPanel()
    Private playerPanels As New List(Of Panel)
    Private cardButtons As New List(Of Button)
    Private bidTextBoxes As New List(Of TextBox)
    Private trickPanel As New Panel

    ''' <summary>
    ''' Controls must exist before InitializeGame, because CreatePlayerPanels fills
    ''' flowPlayerPanels.
    ''' </summary>
    Public Sub New()
        CreateControls()
        ' Initialize game after UI is ready
        InitializeGame()

    End Sub
    Private Sub CreateControls()
        ' Form properties
        Me.Text = "Oh Hell Card Game"
        Me.Size = New Size(1000, 800)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.CenterToScreen()

        Me.MaximizeBox = False
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.Font = New Font("Consolas", 10)

        ' Control panel at top
        Dim controlPanel As New Panel With {.Dock = DockStyle.Top, .Height = 50, .BackColor = Color.DarkGreen}

        btnNewGame = New Button With {.Text = "New Game", .Location = New Point(10, 10), .ForeColor = Color.White, .Size = New Size(90, 30)}
        btnDeal = New Button With {.Text = "Deal Cards", .Location = New Point(110, 10), .ForeColor = Color.White, .Size = New Size(106, 30), .Enabled = False}
        btnStartBidding = New Button With {.Text = "Start Bidding", .Location = New Point(226, 10), .ForeColor = Color.White, .Size = New Size(122, 30), .Enabled = False}
        btnPlayCard = New Button With {.Text = "Play Card", .Location = New Point(358, 10), .ForeColor = Color.White, .Size = New Size(90, 30), .Enabled = False}

        ' Info labels
        lblRound = New Label With {.Text = "Round: 1", .Location = New Point(474, 10), .Size = New Size(90, 30), .ForeColor = Color.White, .Font = New Font("Arial", 10, FontStyle.Bold)}
        lblTrump = New Label With {.Text = "Trump: None", .Location = New Point(568, 10), .Size = New Size(100, 30), .ForeColor = Color.White, .Font = New Font("Arial", 10, FontStyle.Bold)}

        ' Status label at bottom
        lblStatus = New Label With {.Text = "Welcome to Oh Hell!", .Dock = DockStyle.Bottom, .Height = 30, .BackColor = Color.Navy, .ForeColor = Color.Yellow, .Font = New Font("Arial", 11, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleCenter}

        ' Add controls to panel
        controlPanel.Controls.AddRange({btnNewGame, btnDeal, btnStartBidding, btnPlayCard, lblRound, lblTrump})

        ' Player panels container with FlowLayoutPanel for better organization
        flowPlayerPanels.Dock = DockStyle.Fill
        flowPlayerPanels.BackColor = Color.ForestGreen

        ' Trick display panel in the center
        trickPanel.Size = New Size(300, 166)
        trickPanel.BackColor = Color.DarkGreen
        trickPanel.BorderStyle = BorderStyle.Fixed3D
        trickPanel.Location = New Point((Me.Width - trickPanel.Width) \ 2, 250)
        trickPanel.Visible = False

        ' Add all main components to form
        Me.Controls.AddRange({controlPanel, flowPlayerPanels, lblStatus, trickPanel})
    End Sub


    Private Sub InitializeGame()
        ' Create players
        players.Clear()
        For i As Integer = 0 To PLAYER_COUNT - 1
            ' Players are recreated, so every score starts again at 0.
            players.Add(New Player($"Player {i + 1}", 0))
        Next

        ' Create player panels
        CreatePlayerPanels()
    End Sub

    Private Sub CreatePlayerPanels()
        ' The old panels are disposed with their controls, to release their handles.
        For Each old As Control In flowPlayerPanels.Controls.Cast(Of Control)().ToList()
            old.Dispose()
        Next
        flowPlayerPanels.Controls.Clear()
        playerPanels.Clear()
        bidTextBoxes.Clear()

        For i As Integer = 0 To PLAYER_COUNT - 1
            ' Player panel
            ' A hand of more than six cards reaches below the panel's edge: scrolling brings it into view.
            Dim playerPanel As New Panel With {
            .Size = New Size(200, 240),
            .AutoScroll = True,
            .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.LightGreen
        }

            ' Player name label
            Dim lblName As New Label With {
            .Text = players(i).Name,
            .Location = New Point(10, 58),
            .Size = New Size(120, 20),
            .Font = New Font("Arial", 9, FontStyle.Bold)
        }

            ' Score label
            Dim lblScore As New Label With {
            .Text = $"Score: {players(i).Score}",
            .Location = New Point(10, 88),
            .Size = New Size(120, 20),
            .Name = $"lblScore{i}"
        }

            ' Bid label
            Dim lblBid As New Label With {
            .Text = "Bid: 0",
            .Location = New Point(10, 108),
            .Size = New Size(120, 20),
            .Name = $"lblBid{i}"
        }

            ' Tricks won label
            Dim lblTricks As New Label With {
            .Text = "Tricks: 0",
            .Location = New Point(10, 128),
            .Size = New Size(120, 20),
            .Name = $"lblTricks{i}"
        }

            ' Bid textbox (initially hidden)
            Dim txtBid As New TextBox With {
            .Location = New Point(10, 148),
            .Size = New Size(50, 20),
            .Visible = False,
            .Name = $"txtBid{i}"
        }

            ' Add controls to player panel
            playerPanel.Controls.AddRange({lblName, lblScore, lblBid, lblTricks, txtBid})

            ' Add to flow layout panel
            flowPlayerPanels.Controls.Add(playerPanel)
            playerPanels.Add(playerPanel)
            bidTextBoxes.Add(txtBid)
        Next
    End Sub

    Private Sub UpdatePlayerDisplay()
        For i As Integer = 0 To players.Count - 1
            ' These lookups use the Name keys set in CreatePlayerPanels. Renaming a label there
            ' breaks this cast.
            Dim lblScore As Label = DirectCast(playerPanels(i).Controls($"lblScore{i}"), Label)
            Dim lblBid As Label = DirectCast(playerPanels(i).Controls($"lblBid{i}"), Label)
            Dim lblTricks As Label = DirectCast(playerPanels(i).Controls($"lblTricks{i}"), Label)

            lblScore.Text = $"Score: {players(i).Score}"
            ' Before bidding there are no keys, so 0 is shown.
            lblBid.Text = $"Bid: {(If(bids.ContainsKey(i), bids(i), 0))}"
            lblTricks.Text = $"Tricks: {(If(tricksWon.ContainsKey(i), tricksWon(i), 0))}"
        Next
    End Sub

    Private Sub CreateDeck()
        deck.Clear()
        ' Suit indexes follow the order of SUITS.
        For suit As Integer = 0 To 3 ' 0=hearts, 1=diamonds, 2=clubs, 3=spades
            ' Rank indexes 0 to 12 share positions in RANKS and CARD_VALUES.
            For rank As Integer = 0 To 12
                deck.Add(New Card(rank, suit))
            Next
        Next
    End Sub

    Private Sub ShuffleDeck()
        Dim rng As New Random()
        Dim n As Integer = deck.Count
        While n > 1
            n -= 1
            ' Fisher–Yates step: Next(n + 1) returns 0 to n inclusive, so a card may stay in
            ' place. Each of the 52 orders is equally likely.
            Dim k = rng.Next(n + 1)
            Dim temp = deck(k)
            deck(k) = deck(n)
            deck(n) = temp
        End While
    End Sub

    Private Sub DealCards()
        ' Clear existing card buttons
        For Each btn As Button In cardButtons
            btn.Dispose()
        Next
        cardButtons.Clear()

        ' Determine how many cards to deal
        cardsInRound = currentRound

        ' Make sure we don't deal more cards than available
        If cardsInRound * 4 > deck.Count Then
            ' With a 52-card deck and at most 13 rounds, 13 * 4 = 52 never exceeds the deck, so
            ' this cap only matters for a shorter deck.
            cardsInRound = deck.Count \ 4
        End If

        ' Deal cards to players
        For i As Integer = 0 To PLAYER_COUNT - 1
            players(i).Hand.Clear()
            For j As Integer = 0 To cardsInRound - 1
                players(i).Hand.Add(deck(0))
                ' Taking from the top and removing each card ensures no card lands in two hands.
                deck.RemoveAt(0)
            Next
            ' Sort player's hand by sort value
            players(i).Hand.Sort(Function(c1, c2) c1.GetSortValue().CompareTo(c2.GetSortValue()))
        Next

        ' Set trump card (next card from deck)
        If deck.Count > 0 Then
            ' The trump card is only looked at, not removed, and nobody holds it.
            trumpSuit = deck(0).Suit
            lblTrump.Text = $"Trump: {SUITS(trumpSuit)}"
        Else
            ' Every card is dealt, so this round has no trump.
            trumpSuit = -1
            lblTrump.Text = "Trump: None"
        End If

        ' Display first player's cards
        DisplayPlayerCards(0)
    End Sub

    Private Sub DisplayPlayerCards(playerIndex As Integer)
        Dim panel As Panel = playerPanels(playerIndex)


        ' Clear existing card buttons for this player
        Dim yOffset As Integer = 120 'where the cards will start
        ' ToList takes a snapshot, because removing controls while enumerating panel.Controls
        ' directly would break the enumeration.
        For Each ctrl As Button In panel.Controls.OfType(Of Button).ToList()
            If ctrl.Name.StartsWith("card") Then
                panel.Controls.Remove(ctrl)
                ctrl.Dispose()
            End If
        Next


        ' Create card buttons for this player's hand (3 per row)
        For i As Integer = 0 To players(playerIndex).Hand.Count - 1
            Dim card As Card = players(playerIndex).Hand(i)

            Dim btn As New Button With {
                .Text = $"{RANKS(card.Rank)}{SUITS(card.Suit)}",
                .Location = New Point(10 + (i Mod 3) * 50, yOffset + (i \ 3) * 30 + 60),
                .Size = New Size(45, 30),
                .Tag = card,
                .Name = $"card{playerIndex}_{i}",
                .BackColor = If(card.Suit < 2, Color.LightCoral, Color.LightGray)
            }
            AddHandler btn.Click, AddressOf CardButton_Click
            panel.Controls.Add(btn)
            ' cardButtons is the list StartPlayingPhase scans to enable the current player's
            ' cards, and the list DealCards disposes at the next deal.
            cardButtons.Add(btn)
        Next
    End Sub

    Private Sub StartBiddingPhase()
        lblStatus.Text = "Bidding Phase - Enter your bids"

        ' Show bid text boxes for all players
        For i As Integer = 0 To PLAYER_COUNT - 1
            Dim txtBid As TextBox = bidTextBoxes(i)
            txtBid.Visible = True
            txtBid.Text = ""
            txtBid.Focus()
        Next

        ' Disable other controls during bidding
        btnPlayCard.Enabled = False
        For Each btn As Button In cardButtons
            btn.Enabled = False
        Next
        ' This button submits the bids, so it stays enabled throughout bidding.
        btnStartBidding.Enabled = True
    End Sub


    Private Sub StartBiddingPhase2()
        lblStatus.Text = "Bidding Phase - Enter your bids"

        ' Show bid text boxes for all players
        For Each txtBid As TextBox In bidTextBoxes
            txtBid.Visible = True
            txtBid.Text = ""
        Next

        ' Disable other controls during bidding
        btnPlayCard.Enabled = False
    End Sub

    Private Sub StartPlayingPhase()
        lblStatus.Text = $"Playing Phase - {players(currentPlayerIndex).Name}'s turn to lead"

        ' Highlight current player
        HighlightCurrentPlayer()

        ' Clear trick display
        trickCards.Clear()
        trickPanel.Controls.Clear()
        trickPanel.Visible = True
        ' trickPanel was added last, so it sits at the back of the z-order behind the docked
        ' flowPlayerPanels. Bringing it to the front makes it visible above the player panels.
        trickPanel.BringToFront()

        ' Enable only the cards the current player still holds
        For Each btn As Button In cardButtons
            ' The underscore makes the prefix exact: "card1_" does not match buttons of any other
            ' seat.
            btn.Enabled = btn.Name.StartsWith($"card{currentPlayerIndex}_") AndAlso players(currentPlayerIndex).Hand.Contains(CType(btn.Tag, Card))

            If btn.Enabled Then
                ' Player's own cards - give them appropriate background
                Dim card As Card = CType(btn.Tag, Card)
                btn.BackColor = If(card.Suit < 2, Color.LightCoral, Color.LightGray)
            Else
                ' Other players' cards - set to control default color
                btn.BackColor = SystemColors.Control
            End If
        Next

        ' Enable play card button
        btnPlayCard.Enabled = True
        ' Disabled during play so bids cannot be submitted again mid-round.
        btnStartBidding.Enabled = False
    End Sub

    Private Sub StartPlayingPhase2()
        lblStatus.Text = $"Playing Phase - {players(currentPlayerIndex).Name}'s turn"

        ' Clear trick display
        trickCards.Clear()
        trickPanel.Controls.Clear()
        trickPanel.Visible = True

        ' Enable play card button
        btnPlayCard.Enabled = True

        ' Enable current player's cards
        For Each btn As Button In cardButtons
            btn.Enabled = btn.Name.StartsWith($"card{currentPlayerIndex}_")
        Next
    End Sub

    Private Sub CardButton_Click(sender As Object, e As EventArgs)
        Dim button As Button = CType(sender, Button)
        Dim card As Card = CType(button.Tag, Card)

        ' Disable the clicked card
        button.Enabled = False
        ' This color is set before the trick label copies button.BackColor, so played cards appear
        ' light blue in the trick area.
        button.BackColor = Color.LightBlue

        ' Add card to trick
        trickCards.Add(card)

        ' Remove card from player's hand
        players(currentPlayerIndex).Hand.Remove(card)

        ' Display card in trick area
        Dim cardLabel As New Label With {
            .Text = $"{players(currentPlayerIndex).Name}: {button.Text}",
            .Size = New Size(100, 30), ' Wider to show player name
            .BackColor = button.BackColor,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Arial", 8, FontStyle.Bold),
            .Location = New Point(10, 10 + (trickCards.Count - 1) * 35) ' Stack vertically
        }
        trickPanel.Controls.Add(cardLabel)

        ' Move to next player
        Dim leader As Integer = currentPlayerIndex
        ' Mod 4 wraps seat 3 back to seat 0.
        currentPlayerIndex = (currentPlayerIndex + 1) Mod 4

        ' A trick is complete at four cards, one per player.
        If trickCards.Count < 4 Then
            lblStatus.Text = $"Playing Phase - {players(currentPlayerIndex).Name}'s turn"
            ' The player who just played waits for the next trick.
            For Each btn As Button In cardButtons.Where(Function(b) b.Name.StartsWith($"card{leader}_"))
                btn.Enabled = False
            Next
            DisplayPlayerCards(currentPlayerIndex)
            ' Highlight current player
            HighlightCurrentPlayer()
        Else
            ' All cards played - determine trick winner
            DetermineTrickWinner()
        End If
    End Sub

    Private Sub HighlightCurrentPlayer()
        For i As Integer = 0 To playerPanels.Count - 1
            If i = currentPlayerIndex Then
                playerPanels(i).BackColor = Color.Gold
                playerPanels(i).BorderStyle = BorderStyle.Fixed3D
            Else
                playerPanels(i).BackColor = Color.LightGreen
                playerPanels(i).BorderStyle = BorderStyle.FixedSingle
            End If
        Next
    End Sub

    Private Sub CardButton2_Click(sender As Object, e As EventArgs)
        Dim button As Button = CType(sender, Button)

        ' Disable the clicked card
        button.Enabled = False
        button.BackColor = Color.LightBlue

        ' Get the card
        Dim card As Card = CType(button.Tag, Card)

        ' Add to trick
        trickCards.Add(card)

        ' Remove from player's hand
        players(currentPlayerIndex).Hand.Remove(card)

        ' Display in trick area
        Dim cardLabel As New Label With {
            .Text = button.Text,
            .Size = New Size(45, 30),
            .BackColor = button.BackColor,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Location = New Point(10 + trickCards.Count * 60, 50)
        }
        trickPanel.Controls.Add(cardLabel)

        ' Move to next player
        currentPlayerIndex = (currentPlayerIndex + 1) Mod 4

        ' Check if trick is complete
        If trickCards.Count = 4 Then
            DetermineTrickWinner()
        Else
            lblStatus.Text = $"Playing Phase - {players(currentPlayerIndex).Name}'s turn"
            DisplayPlayerCards(currentPlayerIndex)
        End If
    End Sub

    Private Sub DetermineTrickWinner()
        ' Simple winner determination: highest card of the led suit or highest trump
        Dim bestCard As Card = trickCards(0)
        Dim winnerIndex As Integer = 0
        Dim leadSuit As Integer = bestCard.Suit

        ' Compare each played card against the current best
        For i As Integer = 1 To trickCards.Count - 1
            Dim card As Card = trickCards(i)
            ' Cards are compared with the current best card's suit, not the led suit. Once a trump
            ' is best, only a higher trump can beat it. A card of neither the best suit nor trump
            ' never takes the trick.
            If card.Suit = bestCard.Suit Then
                ' Strength comes from CARD_VALUES, not the rank index, so an ace (index 0, value
                ' 14) beats a king (index 12, value 13).
                If CARD_VALUES(card.Rank) > CARD_VALUES(bestCard.Rank) Then
                    bestCard = card
                    winnerIndex = i
                End If
            ElseIf card.Suit = trumpSuit AndAlso bestCard.Suit <> trumpSuit Then
                bestCard = card
                winnerIndex = i
            End If
        Next

        ' Determine winning player
        Dim winningPlayer As Integer = (trickLeaderIndex + winnerIndex) Mod 4

        ' Update tricks won
        tricksWon(winningPlayer) += 1

        ' Highlight winning player
        For i As Integer = 0 To playerPanels.Count - 1
            If i = winningPlayer Then
                playerPanels(i).BackColor = Color.Gold
            Else
                playerPanels(i).BackColor = Color.LightGreen
            End If
        Next

        ' Update display
        lblStatus.Text = $"{players(winningPlayer).Name} wins the trick with {bestCard}!"
        UpdatePlayerDisplay()

        ' Prepare for next trick
        currentTrick += 1
        ' The winner leads the next trick. trickLeaderIndex must equal the seat of the first card
        ' played, or the winner calculation above points at the wrong player.
        trickLeaderIndex = winningPlayer
        ' This must be set before StartPlayingPhase, which reads currentPlayerIndex to choose
        ' whose cards to enable.
        currentPlayerIndex = trickLeaderIndex
        trickCards.Clear()

        ' Check if round is complete
        If currentTrick > cardsInRound Then
            EndRound()
        Else
            trickPanel.Controls.Clear()
            ' Start next trick
            StartPlayingPhase()
        End If
    End Sub

    Private Sub EndRound()
        ' Calculate scores
        For i As Integer = 0 To PLAYER_COUNT - 1
            ' Indexing throws if a seat has no bid. All four bids are stored before play can
            ' start.
            Dim bid As Integer = bids(i)
            Dim tricks As Integer = tricksWon(i)

            ' Scoring examples: bid 2 and take 2 gives +12; bid 3 and take 1 gives -2.
            If bid = tricks Then
                ' Made bid - 10 points + tricks
                players(i).Score += 10 + tricks
            Else
                ' Missed bid - lose points based on difference
                players(i).Score -= Math.Abs(bid - tricks)
            End If
        Next

        ' Update display
        UpdatePlayerDisplay()

        ' Check if game is over
        If currentRound >= MAX_ROUNDS Then
            lblStatus.Text = "Game Over! Final Scores: " &
                            $"{String.Join(", ", players.Select(Function(p) $"{p.Name}: {p.Score}"))}"
            btnDeal.Enabled = False
            btnStartBidding.Enabled = False
            btnPlayCard.Enabled = False
        Else
            ' Prepare for next round
            currentRound += 1
            currentTrick = 1
            lblRound.Text = $"Round: {currentRound}"
            lblStatus.Text = $"Round {currentRound - 1} complete! Click 'Deal Cards' for next round."
            btnDeal.Enabled = True
            btnStartBidding.Enabled = False
            btnPlayCard.Enabled = False
        End If
    End Sub

    Private Sub btnNewGame_Click(sender As Object, e As EventArgs) Handles btnNewGame.Click
        InitializeGame()
        currentRound = 1
        lblRound.Text = "Round: 1"
        lblTrump.Text = "Trump: None"
        lblStatus.Text = "New game started. Click 'Deal Cards' to begin."
        btnDeal.Enabled = True
        btnStartBidding.Enabled = False
        btnPlayCard.Enabled = False
        trickPanel.Visible = False
    End Sub

    ''' <summary>
    ''' The deck is rebuilt each round because dealing removes cards from it. It must be shuffled
    ''' before DealCards takes from the top.
    ''' </summary>
    Private Sub btnDeal_Click(sender As Object, e As EventArgs) Handles btnDeal.Click
        CreateDeck()
        ShuffleDeck()
        DealCards()
        lblStatus.Text = $"Cards dealt! {cardsInRound} cards each."
        btnDeal.Enabled = False
        btnStartBidding.Enabled = True
        ' Auto-start bidding phase
        StartBiddingPhase()
    End Sub

    Private Sub btnDeal2_Click(sender As Object, e As EventArgs)
        CreateDeck()
        ShuffleDeck()
        DealCards()
        lblStatus.Text = $"Cards dealt! {cardsInRound} cards each."
        btnDeal.Enabled = False
        btnStartBidding.Enabled = True
    End Sub

    Private Sub btnStartBidding_Click(sender As Object, e As EventArgs) Handles btnStartBidding.Click
        Dim totalBids As Integer = 0

        ' Validate all bids
        For i As Integer = 0 To PLAYER_COUNT - 1
            Dim txtBid As TextBox = bidTextBoxes(i)

            If String.IsNullOrWhiteSpace(txtBid.Text) Then
                MessageBox.Show($"{players(i).Name} must enter a bid!", "Bid Required")
                txtBid.Focus()
                Return
            End If

            Dim bidValue As Integer = 0
            If Integer.TryParse(txtBid.Text, bidValue) Then
                ' A bid can range from zero tricks up to every card in the hand.
                If bidValue < 0 OrElse bidValue > cardsInRound Then
                    MessageBox.Show($"Bid must be between 0 and {cardsInRound}", "Invalid Bid")
                    txtBid.Focus()
                    txtBid.SelectAll()
                    Return
                End If
            Else
                MessageBox.Show("Please enter a valid number for bid", "Invalid Bid")
                txtBid.Focus()
                txtBid.SelectAll()
                Return
            End If


        Next

        ' Record bids and reset tricks won
        bids.Clear()
        tricksWon.Clear()
        For i As Integer = 0 To PLAYER_COUNT - 1
            Dim bid As Integer = Integer.Parse(bidTextBoxes(i).Text)
            bids(i) = bid
            tricksWon(i) = 0
            totalBids += bid

            bidTextBoxes(i).Visible = False
        Next

        ' Check if total bids equals number of cards in round (common rule)
        If totalBids = cardsInRound Then
            Dim result As DialogResult = MessageBox.Show(
            $"Total bids ({totalBids}) equals cards in round ({cardsInRound})." &
            vbCrLf & "This is not allowed in standard rules." &
            vbCrLf & "Do you want to continue anyway?",
            "Warning",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Warning)
            If result = DialogResult.No Then
                ' Let user change their bid
                For Each txtBid As TextBox In bidTextBoxes
                    txtBid.Visible = True
                    txtBid.Focus()
                Next
                Return
            End If
        End If

        ' Update display
        UpdatePlayerDisplay()
        lblStatus.Text = $"Bidding complete! Starting trick {currentTrick} of {cardsInRound}"

        ' Start playing phase from first player in hand.
        trickLeaderIndex = 0
        currentPlayerIndex = trickLeaderIndex
        StartPlayingPhase()

    End Sub

    Private Sub btnStartBidding2_Click(sender As Object, e As EventArgs)
        ' Collect and validate bids
        bids.Clear()
        tricksWon.Clear()

        For i As Integer = 0 To PLAYER_COUNT - 1
            Dim txtBid As TextBox = bidTextBoxes(i)

            If Integer.TryParse(txtBid.Text, 0) Then
                Dim bid As Integer = Integer.Parse(txtBid.Text)
                If bid >= 0 AndAlso bid <= cardsInRound Then
                    bids(i) = bid
                    tricksWon(i) = 0
                    txtBid.Visible = False
                Else
                    MessageBox.Show($"Bid must be between 0 and {cardsInRound}", "Invalid Bid")
                    Return
                End If
            Else
                MessageBox.Show("Please enter a valid number for bid", "Invalid Bid")
                Return
            End If
        Next

        ' Update display
        UpdatePlayerDisplay()

        ' Start playing phase
        StartPlayingPhase()
    End Sub

    Private Sub btnPlayCard_Click(sender As Object, e As EventArgs) Handles btnPlayCard.Click
        ' This button is handled by CardButton_Click
    End Sub


End Class
