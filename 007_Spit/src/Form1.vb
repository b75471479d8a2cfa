''' <summary>
''' Holds the whole game state and draws every card as a child control; cards are the integers 1 to
''' 52 and each panel is rebuilt from the lists on every redraw.
''' </summary>
Public Class Form1
    ' Constants for card layout
    Private Const CARD_WIDTH As Integer = 60
    Private Const CARD_HEIGHT As Integer = 90
    Private Const CARD_SPACING As Integer = 5

    ' Game elements
    Private deck As List(Of Integer)
    Private player1Hand As List(Of Integer)
    Private player2Hand As List(Of Integer)
    Private centerPiles As List(Of Integer)()
    Private currentPlayer As Integer
    Private gameActive As Boolean

    ''' <summary>
    ''' The form is built before the game lists exist, so anything that redraws cards must wait
    ''' until InitializeGame has run.
    ''' </summary>
    Public Sub New()
        ' Initialize form
        InitializeForm()

        ' Initialize game components
        InitializeGame()
    End Sub

    Private Sub InitializeForm()
        ' Form properties
        Me.Text = "Spit Card Game"
        ' Setting Size raises OnResize before CreateControls runs, which is why OnResize checks
        ' lblStatus for Nothing.
        Me.Size = New Size(1000, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = Color.DarkGreen

        ' Create controls manually
        CreateControls()

        ' Arrange controls
        ArrangeControls()
    End Sub

    Private Sub CreateControls()
        ' Create labels
        lblStatus = New Label()
        lblStatus.Text = "Click 'New Game' to start"
        lblStatus.ForeColor = Color.White
        lblStatus.Font = New Font("Arial", 12, FontStyle.Bold)
        lblStatus.TextAlign = ContentAlignment.MiddleCenter

        lblPlayer1 = New Label()
        lblPlayer1.Text = "Player 1 (Bottom)"
        lblPlayer1.ForeColor = Color.White
        lblPlayer1.Font = New Font("Arial", 10, FontStyle.Bold)

        lblPlayer2 = New Label()
        lblPlayer2.Text = "Player 2 (Top)"
        lblPlayer2.ForeColor = Color.White
        lblPlayer2.Font = New Font("Arial", 10, FontStyle.Bold)

        lblCenterPiles = New Label()
        lblCenterPiles.Text = "Center Piles"
        lblCenterPiles.ForeColor = Color.White
        lblCenterPiles.Font = New Font("Arial", 10, FontStyle.Bold)

        ' Create panels for card display
        pnlPlayer1 = New Panel()
        pnlPlayer1.BackColor = Color.FromArgb(0, 100, 0)
        pnlPlayer1.BorderStyle = BorderStyle.FixedSingle
        ' 26 cards are wider than the panel: scrolling brings each one into view.
        pnlPlayer1.AutoScroll = True

        pnlPlayer2 = New Panel()
        pnlPlayer2.BackColor = Color.FromArgb(0, 100, 0)
        pnlPlayer2.BorderStyle = BorderStyle.FixedSingle
        pnlPlayer2.AutoScroll = True

        pnlCenter = New Panel()
        pnlCenter.BackColor = Color.FromArgb(0, 100, 0)
        pnlCenter.BorderStyle = BorderStyle.FixedSingle

        ' Create buttons
        btnNewGame = New Button()
        btnNewGame.Text = "New Game"
        btnNewGame.BackColor = Color.SteelBlue
        btnNewGame.ForeColor = Color.White
        btnNewGame.Font = New Font("Arial", 10, FontStyle.Bold)

        btnDeal = New Button()
        btnDeal.Text = "Deal Cards"
        btnDeal.BackColor = Color.SteelBlue
        btnDeal.ForeColor = Color.White
        btnDeal.Font = New Font("Arial", 10, FontStyle.Bold)
        btnDeal.Enabled = False

        btnSpit = New Button()
        btnSpit.Text = "Spit!"
        btnSpit.BackColor = Color.Crimson
        btnSpit.ForeColor = Color.White
        btnSpit.Font = New Font("Arial", 10, FontStyle.Bold)
        btnSpit.Enabled = False

        ' Add controls to form
        Me.Controls.AddRange(New Control() {
            lblStatus, lblPlayer1, lblPlayer2, lblCenterPiles,
            pnlPlayer1, pnlPlayer2, pnlCenter,
            btnNewGame, btnDeal, btnSpit
        })
    End Sub

    ''' <summary>
    ''' Every size and position is taken from ClientSize, so this runs again on each resize.
    ''' </summary>
    Private Sub ArrangeControls()
        ' Status label at the top
        lblStatus.Size = New Size(ClientSize.Width - 20, 40)
        lblStatus.Location = New Point(10, 10)

        ' Center piles panel in the middle
        pnlCenter.Size = New Size(ClientSize.Width - 40, 150)
        pnlCenter.Location = New Point(20, 60)

        lblCenterPiles.Size = New Size(150, 20)
        lblCenterPiles.Location = New Point(pnlCenter.Left, pnlCenter.Top - 25)

        ' Player 2 panel at the top
        pnlPlayer2.Size = New Size(ClientSize.Width - 40, 150)
        pnlPlayer2.Location = New Point(20, 220)

        lblPlayer2.Size = New Size(150, 20)
        lblPlayer2.Location = New Point(pnlPlayer2.Left, pnlPlayer2.Top - 25)

        ' Player 1 panel at the bottom
        pnlPlayer1.Size = New Size(ClientSize.Width - 40, 150)
        pnlPlayer1.Location = New Point(20, 380)

        lblPlayer1.Size = New Size(150, 20)
        lblPlayer1.Location = New Point(pnlPlayer1.Left, pnlPlayer1.Top - 25)

        ' Arrange buttons at the bottom
        Dim buttonWidth As Integer = 120
        Dim buttonHeight As Integer = 40
        ' Leaves 30 pixels below the 40-pixel-high buttons.
        Dim buttonY As Integer = ClientSize.Height - 70

        btnNewGame.Size = New Size(buttonWidth, buttonHeight)
        btnNewGame.Location = New Point(50, buttonY)

        btnDeal.Size = New Size(buttonWidth, buttonHeight)
        btnDeal.Location = New Point(200, buttonY)

        btnSpit.Size = New Size(buttonWidth, buttonHeight)
        btnSpit.Location = New Point(350, buttonY)
    End Sub

    ''' <summary>
    ''' Creates new lists rather than clearing the old ones, so a new game drops all earlier hands
    ''' and piles.
    ''' </summary>
    Private Sub InitializeGame()
        ' Initialize game elements
        deck = New List(Of Integer)()
        player1Hand = New List(Of Integer)()
        player2Hand = New List(Of Integer)()

        ' Initialize center piles (one pile for each player to start)
        centerPiles = New List(Of Integer)() {New List(Of Integer)(), New List(Of Integer)()}

        currentPlayer = 1
        gameActive = False
    End Sub

    Private Sub CreateDeck()
        deck.Clear()

        ' Add all 52 cards (1-52 represents all cards from Ace to King in all suits)
        For i As Integer = 1 To 52
            deck.Add(i)
        Next

        ' Shuffle the deck
        Dim rng As New Random()
        ' Random sort keys give the shuffle; the instance is seeded from the clock, so each game
        ' gets a different order.
        deck = deck.OrderBy(Function(x) rng.Next()).ToList()
    End Sub

    ''' <summary>
    ''' Expects CreateDeck to have filled all 52 cards: positions 0 to 25 go to player 1 and 26 to
    ''' 51 to player 2.
    ''' </summary>
    Private Sub DealCards()
        player1Hand.Clear()
        player2Hand.Clear()

        ' Deal 26 cards to each player
        For i As Integer = 0 To 25
            player1Hand.Add(deck(i))
            player2Hand.Add(deck(i + 26))
        Next

        ' Sort hands for better organization (optional)
        player1Hand.Sort()
        player2Hand.Sort()
    End Sub

    Private Sub DisplayCards()
        ' Clear existing cards from panels, disposing them to release their handles
        For Each panel In {pnlPlayer1, pnlPlayer2, pnlCenter}
            For Each old As Control In panel.Controls.Cast(Of Control)().ToList()
                old.Dispose()
            Next
        Next
        pnlPlayer1.Controls.Clear()
        pnlPlayer2.Controls.Clear()
        pnlCenter.Controls.Clear()

        ' Display player 1's cards (visible)
        DisplayCardList(pnlPlayer1, player1Hand, False)

        ' Display player 2's cards (face down)
        DisplayCardList(pnlPlayer2, player2Hand, True)

        ' Display center piles
        DisplayCenterPiles()
    End Sub

    Private Sub DisplayCardList(panel As Panel, cards As List(Of Integer), showFaceDown As Boolean)
        Dim xPos As Integer = 5

        For Each card As Integer In cards
            Dim cardPanel As New Panel()
            cardPanel.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
            ' Centres the card vertically, for example (150 - 90) \ 2 = 30.
            cardPanel.Location = New Point(xPos, (panel.Height - CARD_HEIGHT) \ 2)
            cardPanel.BackColor = Color.White
            cardPanel.BorderStyle = BorderStyle.FixedSingle

            If showFaceDown Then
                ' Show card back
                cardPanel.BackColor = Color.Blue
                ' Face-down cards have no label, so the panel itself carries the card value and
                ' the click handler.
                AddHandler cardPanel.Click, AddressOf Card_Click
                cardPanel.Tag = card
            Else
                ' Show card face
                Dim cardLabel As New Label()
                cardLabel.Text = GetCardDisplay(card)
                cardLabel.Font = New Font("Arial", 10, FontStyle.Bold)
                cardLabel.ForeColor = GetCardColor(card)
                cardLabel.Dock = DockStyle.Fill
                cardLabel.TextAlign = ContentAlignment.MiddleCenter
                ' The label fills the panel and receives the clicks, so it needs the same Tag and
                ' handler as the panel.
                cardLabel.Tag = card
                AddHandler cardLabel.Click, AddressOf Card_Click

                cardPanel.Controls.Add(cardLabel)
                AddHandler cardPanel.Click, AddressOf Card_Click
                cardPanel.Tag = card
            End If

            panel.Controls.Add(cardPanel)

            ' Each card takes 65 pixels: 60 wide plus a 5-pixel gap.
            xPos += CARD_WIDTH + CARD_SPACING
        Next
    End Sub

    Private Sub DisplayCenterPiles()
        Dim pileWidth As Integer = 120
        ' Centres two 120-pixel piles with a 5-pixel gap, which is 245 pixels in total.
        Dim pileX As Integer = (pnlCenter.Width - (pileWidth * 2 + 5)) \ 2

        For i As Integer = 0 To 1
            Dim pilePanel As New Panel()
            pilePanel.Size = New Size(pileWidth, CARD_HEIGHT)
            pilePanel.Location = New Point(pileX + i * (pileWidth + 5), (pnlCenter.Height - CARD_HEIGHT) \ 2)
            pilePanel.BackColor = Color.DarkGray
            pilePanel.BorderStyle = BorderStyle.Fixed3D

            ' An empty pile is shown as a grey box with no card and no pile label.
            If centerPiles(i).Count > 0 Then
                ' Get top card of the pile
                Dim topCard As Integer = centerPiles(i).Last()

                ' Display the top card face up
                Dim cardLabel As New Label()
                cardLabel.Text = GetCardDisplay(topCard)
                cardLabel.Font = New Font("Arial", 12, FontStyle.Bold)
                cardLabel.ForeColor = GetCardColor(topCard)
                cardLabel.Dock = DockStyle.Fill
                cardLabel.TextAlign = ContentAlignment.MiddleCenter

                pilePanel.Controls.Add(cardLabel)

                ' Add pile label
                Dim pileLabel As New Label()
                pileLabel.Text = $"Pile {i + 1}"
                pileLabel.Font = New Font("Arial", 8)
                pileLabel.ForeColor = Color.White
                pileLabel.Location = New Point(5, 5)
                pilePanel.Controls.Add(pileLabel)
            End If

            pnlCenter.Controls.Add(pilePanel)
        Next
    End Sub

    Private Function GetCardDisplay(cardValue As Integer) As String
        ' Convert card value to display
        ' 1-13: Spades, 14-26: Hearts, 27-39: Diamonds, 40-52: Clubs
        Dim suit As String = ""
        ' Maps a card to its rank from 1 to 13, for example 27 to ((26 Mod 13) + 1) = 1, an Ace.
        Dim value As Integer = ((cardValue - 1) Mod 13) + 1

        ' Suit
        Dim suitNum As Double = Math.Ceiling(cardValue / 13)
        If suitNum = 1 Then suit = "♠" ' Spades
        If suitNum = 2 Then suit = "♥" ' Hearts
        If suitNum = 3 Then suit = "♦" ' Diamonds
        If suitNum = 4 Then suit = "♣" ' Clubs

        ' Value
        Dim valueStr As String = value.ToString()
        If value = 1 Then valueStr = "A"
        If value = 11 Then valueStr = "J"
        If value = 12 Then valueStr = "Q"
        If value = 13 Then valueStr = "K"

        Return $"{valueStr}{suit}"
    End Function

    Private Function GetCardColor(cardValue As Integer) As Color
        ' Red for hearts and diamonds, black for spades and clubs
        Dim suitNum As Integer = CInt(Math.Ceiling(cardValue / 13))
        If suitNum = 2 OrElse suitNum = 3 Then
            Return Color.Red
        Else
            Return Color.Black
        End If
    End Function

    Private Sub Card_Click(sender As Object, e As EventArgs)
        ' After a win, or before Spit! is pressed, clicks on cards do nothing.
        If Not gameActive Then Return

        ' When a card is clicked, check if it's the player's turn
        Dim clicked As Control = CType(sender, Control)
        Dim cardValue As Integer = CInt(clicked.Tag)

        ' A click on the other player's card fails the hand check and is ignored, with no status
        ' message.
        If currentPlayer = 1 AndAlso player1Hand.Contains(cardValue) Then
            PlayCard(1, cardValue)
        ElseIf currentPlayer = 2 AndAlso player2Hand.Contains(cardValue) Then
            PlayCard(2, cardValue)
        End If
    End Sub

    ''' <summary>
    ''' Pile 0 is tried before pile 1, and the card goes on the first pile that takes it; each
    ''' successful play passes the turn.
    ''' </summary>
    Private Sub PlayCard(player As Integer, cardValue As Integer)
        ' Find the center pile with the matching card above or below
        For i As Integer = 0 To 1
            If centerPiles(i).Count = 0 Then
                ' Empty pile, no matching needed
                centerPiles(i).Add(cardValue)
                RemoveFromHand(player, cardValue)
                SwitchPlayer()
                UpdateGame()
                Return
            Else
                ' Check if top card of pile has 1 more or 1 less value than played card
                Dim topCard As Integer = centerPiles(i).Last()
                If IsValidPlay(topCard, cardValue) Then
                    ' Every card number appears only once in the deck, so Remove takes out exactly
                    ' the played card.
                    centerPiles(i).Add(cardValue)
                    RemoveFromHand(player, cardValue)
                    SwitchPlayer()
                    UpdateGame()
                    Return
                End If
            End If
        Next

        ' If we got here, invalid play
        lblStatus.Text = "Invalid move! Try another card."
    End Sub

    ''' <summary>
    ''' Only rank is compared and suit is ignored; for example K on A, A on K and 5 on 6 are all
    ''' valid.
    ''' </summary>
    Private Function IsValidPlay(topCard As Integer, newCard As Integer) As Boolean
        ' Card can be played if it's one higher or one lower than the top card
        ' Ace and King are treated as adjacent
        Dim topValue As Integer = ((topCard - 1) Mod 13) + 1
        Dim newValue As Integer = ((newCard - 1) Mod 13) + 1

        Return (topValue = 1 AndAlso newValue = 13) OrElse
               (topValue = 13 AndAlso newValue = 1) OrElse
               (Math.Abs(topValue - newValue) = 1)
    End Function

    Private Sub RemoveFromHand(player As Integer, cardValue As Integer)
        If player = 1 Then
            player1Hand.Remove(cardValue)
        Else
            player2Hand.Remove(cardValue)
        End If
    End Sub

    Private Sub SwitchPlayer()
        currentPlayer = If(currentPlayer = 1, 2, 1)
    End Sub

    Private Sub UpdateGame()
        DisplayCards()

        ' Update status display
        lblStatus.Text = $"Player {currentPlayer}'s turn. Cards: P1={player1Hand.Count}, P2={player2Hand.Count}"
        ' When the player on turn holds no card one rank from a pile, Spit! lays each player's next card.
        btnSpit.Enabled = Not If(currentPlayer = 1, player1Hand, player2Hand).Any(Function(c) centerPiles.Any(Function(p) p.Count = 0 OrElse IsValidPlay(p.Last(), c)))

        ' Check for win
        If player1Hand.Count = 0 Then
            lblStatus.Text = "Player 1 wins!"
            gameActive = False
            btnSpit.Enabled = False
        ElseIf player2Hand.Count = 0 Then
            lblStatus.Text = "Player 2 wins!"
            gameActive = False
            btnSpit.Enabled = False
        End If
    End Sub

    Private Sub btnNewGame_Click(sender As Object, e As EventArgs) Handles btnNewGame.Click
        ' InitializeGame must run before CreateDeck and DealCards, because they fill the lists it
        ' creates.
        InitializeGame()
        CreateDeck()
        DealCards()
        DisplayCards()
        btnDeal.Enabled = True
        btnSpit.Enabled = False

        lblStatus.Text = "Cards dealt. Click 'Spit!' to start game."
    End Sub

    Private Sub btnDeal_Click(sender As Object, e As EventArgs) Handles btnDeal.Click
        ' Reset center piles
        centerPiles(0).Clear()
        centerPiles(1).Clear()

        DisplayCards()
        btnDeal.Enabled = False
        btnSpit.Enabled = True

        lblStatus.Text = "Ready to spit! Click 'Spit!' to begin."
    End Sub

    Private Sub btnSpit_Click(sender As Object, e As EventArgs) Handles btnSpit.Click
        ' Start the game with both players playing the top card at the same time
        If player1Hand.Count > 0 AndAlso player2Hand.Count > 0 Then
            centerPiles(0).Add(player1Hand(0))
            player1Hand.RemoveAt(0)

            centerPiles(1).Add(player2Hand(0))
            player2Hand.RemoveAt(0)

            ' The first Spit! of a game starts with player 1; a later one hands the stuck turn on.
            If gameActive Then SwitchPlayer() Else currentPlayer = 1
            gameActive = True
            btnSpit.Enabled = False
            UpdateGame()
        End If
    End Sub

    ' Handle form resizing
    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' lblStatus is Nothing during the resize raised while the form is still being built.
        If lblStatus IsNot Nothing Then
            ArrangeControls()
            DisplayCards()
        End If
    End Sub
End Class
