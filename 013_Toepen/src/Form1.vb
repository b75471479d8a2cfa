''' <summary>
''' Runs a card game between the player and a computer opponent on a form whose controls are all
''' built in code. The Start button resets the scores, deals four cards to each side and gives the
''' player the first turn. Each player action (playing a selected card, drawing or passing) ends by
''' calling OpponentTurn directly, which plays one card and hands the turn back. The hands, deck,
''' discard pile and suit to follow are shared fields that the handlers change. UpdateCardDisplays
''' rebuilds the card controls after each change so that their Tag indexes match hand positions.
''' </summary>
Public Class Form1
    ' Game state variables
    Private deck As New List(Of String)
    Private playerHand As New List(Of String)
    Private opponentHand As New List(Of String)
    ''' <summary>
    ''' Only its last entry is shown, and it is cleared on every deal.
    ''' </summary>
    Private discardPile As New List(Of String)
    ''' <summary>
    ''' Suit of the last played card, held as a one-character string; empty means no card has been
    ''' played this round, so any card is allowed.
    ''' </summary>
    Private currentSuit As String = ""
    ''' <summary>
    ''' Set to 1 just before the opponent moves and back to 0 afterwards; the turn label is the only
    ''' place it is read.
    ''' </summary>
    Private currentPlayer As Integer = 0 ' 0 = Player, 1 = Opponent
    Private playerScore As Integer = 0
    Private opponentScore As Integer = 0
    ''' <summary>
    ''' Decides whether UpdateCardDisplays writes the turn label; it is false before the first game
    ''' and after a game ends.
    ''' </summary>
    Private gameStarted As Boolean = False
    
    ' UI Controls
    Private WithEvents btnStartGame As Button
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach the click handlers once InitializeControls
    ''' assigns these fields.
    ''' </summary>
    Private WithEvents btnDrawCard As Button
    Private WithEvents btnPlayCard As Button
    Private WithEvents btnPass As Button
    Private lblPlayerScore As Label
    Private lblOpponentScore As Label
    Private lblCurrentTurn As Label
    Private lblDiscardPile As Label
    ''' <summary>
    ''' Rebuilt from the hand lists by UpdateCardDisplays, so the order of the child panels follows
    ''' the order of the hand.
    ''' </summary>
    Private flowPlayerCards As FlowLayoutPanel
    Private flowOpponentCards As FlowLayoutPanel
    Private pnlGameBoard As Panel
    
    ' Selected card index for playing
    Private selectedCardIndex As Integer = -1
    
    ''' <summary>
    ''' The controls must exist before any game method runs, because UpdateCardDisplays writes to
    ''' them; the deck built here is rebuilt when a game starts.
    ''' </summary>
    Public Sub New()
        ' Set form properties
        Me.Text = "Toepen - Dutch Card Game"
        Me.Size = New Size(1000, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = Color.DarkGreen
        
        ' Initialize UI controls
        InitializeControls()
        
        ' Initialize game
        InitializeDeck()
    End Sub
    
    ''' <summary>
    ''' Places every control at fixed pixel coordinates; apart from the title, all sit on
    ''' pnlGameBoard, so their locations are relative to that panel. Draw, Play and Pass start
    ''' disabled, which leaves Start as the only action.
    ''' </summary>
    Private Sub InitializeControls()
        ' Title Label
        Dim lblTitle As New Label With {
            .Text = "TOEPEN - Dutch Card Game",
            .Font = New Font("Arial", 16, FontStyle.Bold),
            .ForeColor = Color.White,
            .Size = New Size(400, 30),
            .Location = New Point(300, 10),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        Me.Controls.Add(lblTitle)
        
        ' Game Board Panel
        pnlGameBoard = New Panel With {
            .BackColor = Color.ForestGreen,
            .Size = New Size(950, 600),
            .Location = New Point(25, 50),
            .BorderStyle = BorderStyle.FixedSingle
        }
        Me.Controls.Add(pnlGameBoard)
        
        ' Player Score Label
        lblPlayerScore = New Label With {
            .Text = "Player Score: 0",
            .Font = New Font("Arial", 12, FontStyle.Bold),
            .ForeColor = Color.White,
            .Size = New Size(150, 25),
            .Location = New Point(50, 20)
        }
        pnlGameBoard.Controls.Add(lblPlayerScore)
        
        ' Opponent Score Label
        lblOpponentScore = New Label With {
            .Text = "Opponent Score: 0",
            .Font = New Font("Arial", 12, FontStyle.Bold),
            .ForeColor = Color.White,
            .Size = New Size(190, 25),
            .Location = New Point(750, 20)
        }
        pnlGameBoard.Controls.Add(lblOpponentScore)
        
        ' Current Turn Label
        lblCurrentTurn = New Label With {
            .Text = "Current Turn: -",
            .Font = New Font("Arial", 12, FontStyle.Bold),
            .ForeColor = Color.Yellow,
            .Size = New Size(200, 25),
            .Location = New Point(375, 20)
        }
        pnlGameBoard.Controls.Add(lblCurrentTurn)
        
        ' Discard Pile Label
        lblDiscardPile = New Label With {
            .Text = "Discard Pile: Empty",
            .Font = New Font("Arial", 10),
            .ForeColor = Color.White,
            .Size = New Size(200, 25),
            .Location = New Point(400, 250)
        }
        pnlGameBoard.Controls.Add(lblDiscardPile)
        
        ' Opponent Cards Label
        Dim lblOpponentCards As New Label With {
            .Text = "Opponent's Cards",
            .Font = New Font("Arial", 10, FontStyle.Bold),
            .ForeColor = Color.White,
            .Size = New Size(150, 25),
            .Location = New Point(400, 50)
        }
        pnlGameBoard.Controls.Add(lblOpponentCards)
        
        ' Opponent Cards Flow Panel
        flowOpponentCards = New FlowLayoutPanel With {
            .Size = New Size(400, 80),
            .Location = New Point(275, 80),
            .BackColor = Color.Transparent
        }
        pnlGameBoard.Controls.Add(flowOpponentCards)
        
        ' Player Cards Label
        Dim lblPlayerCards As New Label With {
            .Text = "Your Cards",
            .Font = New Font("Arial", 10, FontStyle.Bold),
            .ForeColor = Color.White,
            .Size = New Size(150, 25),
            .Location = New Point(400, 400)
        }
        pnlGameBoard.Controls.Add(lblPlayerCards)
        
        ' Player Cards Flow Panel
        ' Past six cards the hand wraps below the panel's edge: scrolling brings it into view.
        flowPlayerCards = New FlowLayoutPanel With {
            .Size = New Size(400, 120),
            .AutoScroll = True,
            .Location = New Point(275, 430),
            .BackColor = Color.Transparent
        }
        pnlGameBoard.Controls.Add(flowPlayerCards)
        
        ' Start Game Button
        btnStartGame = New Button With {
            .Text = "Start New Game",
            .Font = New Font("Arial", 10, FontStyle.Bold),
            .Size = New Size(150, 40),
            .Location = New Point(425, 300),
            .BackColor = Color.DarkOrange,
            .ForeColor = Color.White
        }
        pnlGameBoard.Controls.Add(btnStartGame)
        
        ' Draw Card Button
        btnDrawCard = New Button With {
            .Text = "Draw Card",
            .Font = New Font("Arial", 10, FontStyle.Bold),
            .Size = New Size(120, 40),
            .Location = New Point(200, 350),
            .BackColor = Color.DodgerBlue,
            .ForeColor = Color.White,
            .Enabled = False
        }
        pnlGameBoard.Controls.Add(btnDrawCard)
        
        ' Play Card Button
        btnPlayCard = New Button With {
            .Text = "Play Card",
            .Font = New Font("Arial", 10, FontStyle.Bold),
            .Size = New Size(120, 40),
            .Location = New Point(350, 350),
            .BackColor = Color.LimeGreen,
            .ForeColor = Color.White,
            .Enabled = False
        }
        pnlGameBoard.Controls.Add(btnPlayCard)
        
        ' Pass Button
        btnPass = New Button With {
            .Text = "Pass",
            .Font = New Font("Arial", 10, FontStyle.Bold),
            .Size = New Size(120, 40),
            .Location = New Point(500, 350),
            .BackColor = Color.Crimson,
            .ForeColor = Color.White,
            .Enabled = False
        }
        pnlGameBoard.Controls.Add(btnPass)
    End Sub
    
    ''' <summary>
    ''' Rebuilds the full deck from scratch, 4 suits times 8 values for 32 cards, dropping whatever
    ''' was left in the old deck. The value comes before the suit, so the suit is always the last
    ''' character, and every suit check reads it with Last().
    ''' </summary>
    Private Sub InitializeDeck()
        Dim suits() As String = {"♠", "♥", "♦", "♣"}
        Dim values() As String = {"7", "8", "9", "10", "J", "Q", "K", "A"}
        
        deck.Clear()
        
        For Each suit In suits
            For Each value In values
                deck.Add(value & suit)
            Next
        Next
        
        ShuffleDeck()
    End Sub
    
    ''' <summary>
    ''' Sorts the cards by a random key drawn once per card, giving a new order on each call.
    ''' </summary>
    Private Sub ShuffleDeck()
        Dim rng As New Random()
        deck = deck.OrderBy(Function(x) rng.Next()).ToList()
    End Sub
    
    ''' <summary>
    ''' Takes cards from the top in turn, player first, for four passes, so each hand gets 4 cards
    ''' and 24 remain. It needs a freshly built deck, and it also resets the suit to follow and any
    ''' selection.
    ''' </summary>
    Private Sub DealCards()
        playerHand.Clear()
        opponentHand.Clear()
        discardPile.Clear()
        currentSuit = ""
        selectedCardIndex = -1
        
        ' Deal 4 cards to each player
        For i As Integer = 1 To 4
            playerHand.Add(deck(0))
            deck.RemoveAt(0)
            opponentHand.Add(deck(0))
            deck.RemoveAt(0)
        Next
        
        UpdateCardDisplays()
    End Sub
    
    ''' <summary>
    ''' Discards and recreates every card control from the hand lists. Each card's Tag is its
    ''' current index in the hand, so after a card is removed the rest are renumbered: removing
    ''' index 1 from four cards gives the card that was at index 2 the tag 1.
    ''' </summary>
    Private Sub UpdateCardDisplays()
        ' Clear existing cards, disposing them to release their handles
        For Each flow In {flowPlayerCards, flowOpponentCards}
            ' The children are copied into a list first, because disposing a control changes the
            ' collection being looped over.
            For Each old As Control In flow.Controls.Cast(Of Control)().ToList()
                old.Dispose()
            Next
        Next
        ' Clears anything the dispose loop left, so both panels start empty.
        flowPlayerCards.Controls.Clear()
        flowOpponentCards.Controls.Clear()
        
        ' Display opponent's cards (face down)
        For i As Integer = 0 To opponentHand.Count - 1
            ' The face-down backs show only how many cards the opponent holds.
            Dim cardPanel As New Panel With {
                .Size = New Size(60, 90),
                .BackColor = Color.DarkBlue,
                .BorderStyle = BorderStyle.FixedSingle,
                .Tag = i
            }
            
            Dim lblBack As New Label With {
                .Text = "?",
                .Font = New Font("Arial", 24, FontStyle.Bold),
                .ForeColor = Color.White,
                .Size = New Size(60, 90),
                .TextAlign = ContentAlignment.MiddleCenter
            }
            cardPanel.Controls.Add(lblBack)
            flowOpponentCards.Controls.Add(cardPanel)
        Next
        
        ' Display player's cards (face up)
        For i As Integer = 0 To playerHand.Count - 1
            Dim card As String = playerHand(i)
            Dim cardPanel As New Panel With {
                .Size = New Size(60, 90),
                .BackColor = Color.White,
                .BorderStyle = BorderStyle.FixedSingle,
                .Tag = i
            }
            
            ' Determine card color
            Dim textColor As Color = If(card.EndsWith("♥") OrElse card.EndsWith("♦"), Color.Red, Color.Black)
            
            ' Only the label gets the click handler, and it is the same size as its panel, so a
            ' click on the card face selects it.
            Dim lblCard As New Label With {
                .Text = card,
                .Font = New Font("Arial", 14, FontStyle.Bold),
                .ForeColor = textColor,
                .Size = New Size(60, 90),
                .TextAlign = ContentAlignment.MiddleCenter,
                .Tag = i
            }
            
            ' Add click handler for card selection
            AddHandler lblCard.Click, AddressOf CardLabel_Click
            
            cardPanel.Controls.Add(lblCard)
            flowPlayerCards.Controls.Add(cardPanel)
        Next
        
        ' Update discard pile display
        If discardPile.Count > 0 Then
            ' Only the top card is shown; its suit is the one held in currentSuit.
            lblDiscardPile.Text = "Discard Pile: " & discardPile.Last()
        Else
            lblDiscardPile.Text = "Discard Pile: Empty"
        End If
        
        ' Update scores
        lblPlayerScore.Text = "Player Score: " & playerScore
        lblOpponentScore.Text = "Opponent Score: " & opponentScore
        
        ' Update current turn indicator
        If gameStarted Then
            ' Before a game starts, the label keeps its initial text.
            lblCurrentTurn.Text = "Current Turn: " & If(currentPlayer = 0, "Player", "Opponent")
        End If
    End Sub
    
    ''' <summary>
    ''' Reads the clicked card's hand index from the label's Tag and highlights that card's panel.
    ''' The panel's position equals the index because panels are added in hand order.
    ''' </summary>
    Private Sub CardLabel_Click(sender As Object, e As EventArgs)
        Dim clickedLabel As Label = CType(sender, Label)
        Dim cardIndex As Integer = CInt(clickedLabel.Tag)
        
        ' Highlight selected card
        selectedCardIndex = cardIndex
        
        ' Every card is reset to white first, so only one card looks selected.
        For Each panel As Panel In flowPlayerCards.Controls
            panel.BackColor = Color.White
        Next
        
        If selectedCardIndex >= 0 AndAlso selectedCardIndex < flowPlayerCards.Controls.Count Then
            flowPlayerCards.Controls(selectedCardIndex).BackColor = Color.LightBlue
        End If
        
        ' Enabling Play here is the only route to PlayCard.
        btnPlayCard.Enabled = True
    End Sub
    
    ''' <summary>
    ''' Checks the index, enforces following suit, then moves the card to the discard pile. A card
    ''' of another suit is refused only when the player holds the suit to follow: with currentSuit
    ''' "♥", playing "K♠" is refused if the hand has "7♥" and accepted if it has no hearts. A
    ''' refused play changes nothing.
    ''' </summary>
    Private Sub PlayCard(cardIndex As Integer)
        If cardIndex < 0 OrElse cardIndex >= playerHand.Count Then Return
        
        Dim playedCard As String = playerHand(cardIndex)
        
        ' Check if player must follow suit (Toepen rule)
        If discardPile.Count > 0 Then
            ' The suit is the last character, so "10♦" gives "♦" even though its value has two
            ' characters.
            Dim playedSuit As String = CStr(playedCard.Last())
            
            ' If we have a current suit and the played card is not that suit, check if we have cards of that suit
            If currentSuit <> "" AndAlso playedSuit <> currentSuit Then
                Dim hasSuit As Boolean = False
                For Each card As String In playerHand
                    Dim cardSuit As String = CStr(card.Last())
                    If cardSuit = currentSuit Then
                        hasSuit = True
                        Exit For
                    End If
                Next
                
                If hasSuit Then
                    MessageBox.Show("You must follow suit!", "Invalid Move", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End If
        End If
        
        ' Remove card from player's hand and add to discard pile
        playerHand.RemoveAt(cardIndex)
        discardPile.Add(playedCard)
        ' The played card's suit becomes the suit the next card must follow.
        currentSuit = playedCard.Last()
        
        ' Check for round end (Toepen)
        If playerHand.Count = 0 Then
            ' Player won the round
            MessageBox.Show("You won the round!", "Round Over", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The score is raised before StartNewRound so that its game-over check sees the new
            ' point.
            playerScore += 1
            StartNewRound()
        Else
            ' Switch turn to opponent
            currentPlayer = 1
            UpdateCardDisplays()
            btnPlayCard.Enabled = False
            selectedCardIndex = -1
            
            ' Opponent's turn
            OpponentTurn()
        End If
    End Sub
    
    ''' <summary>
    ''' Plays one opponent card chosen at random, preferring cards in the suit to follow, then hands
    ''' the turn back. Every card qualifies when no suit is set. When no card matches, any card may
    ''' be played. Emptying the hand ends the round with a point to the opponent.
    ''' </summary>
    Private Sub OpponentTurn()
        ' Simple AI: Try to play a card that follows suit if possible
        Dim playableCards As New List(Of Integer)
        
        For i As Integer = 0 To opponentHand.Count - 1
            Dim card As String = opponentHand(i)
            Dim cardSuit As String = CStr(card.Last())
            
            If currentSuit = "" OrElse cardSuit = currentSuit Then
                playableCards.Add(i)
            End If
        Next
        
        ' If no suit-following cards, choose any card
        If playableCards.Count = 0 Then
            ' With nothing in the suit to follow, every index becomes a candidate.
            For i As Integer = 0 To opponentHand.Count - 1
                playableCards.Add(i)
            Next
        End If
        
        ' Choose a random playable card
        If playableCards.Count > 0 Then
            Dim rng As New Random()
            Dim chosenIndex As Integer = playableCards(rng.Next(playableCards.Count))
            Dim playedCard As String = opponentHand(chosenIndex)
            
            opponentHand.RemoveAt(chosenIndex)
            discardPile.Add(playedCard)
            currentSuit = playedCard.Last()
            
            ' Check for round end (Toepen)
            If opponentHand.Count = 0 Then
                ' Opponent won the round
                MessageBox.Show("Opponent won the round!", "Round Over", MessageBoxButtons.OK, MessageBoxIcon.Information)
                opponentScore += 1
                StartNewRound()
                ' Return skips handing the turn back, because StartNewRound has already set up the
                ' next round or ended the game.
                Return
            End If
        End If
        
        ' Switch turn back to player
        currentPlayer = 0
        UpdateCardDisplays()
        ' Draw and Pass are enabled again, while Play stays disabled until a card is clicked.
        btnDrawCard.Enabled = True
        btnPass.Enabled = True
    End Sub
    
    ''' <summary>
    ''' Called after each point. When either side reaches five, it shows the final scores, announces
    ''' the winner and leaves only Start enabled. Otherwise it rebuilds and reshuffles the deck,
    ''' deals fresh hands and gives the player the first turn.
    ''' </summary>
    Private Sub StartNewRound()
        ' Check if game is over (first to 5 points)
        If playerScore >= 5 Or opponentScore >= 5 Then
            Dim winner As String = If(playerScore >= 5, "Player", "Opponent")
            ' The display is refreshed first, so the labels show the final score behind the
            ' message box.
            UpdateCardDisplays()
            MessageBox.Show(winner & " wins the game!", "Game Over", MessageBoxButtons.OK, MessageBoxIcon.Information)
            gameStarted = False
            btnStartGame.Enabled = True
            btnDrawCard.Enabled = False
            btnPlayCard.Enabled = False
            btnPass.Enabled = False
            Return
        End If
        
        ' Start new round
        InitializeDeck()
        DealCards()
        currentPlayer = 0
        UpdateCardDisplays()
        btnDrawCard.Enabled = True
        btnPass.Enabled = True
    End Sub
    
    ''' <summary>
    ''' Scores are reset and gameStarted is set before dealing, so the rebuilt display includes the
    ''' turn label. The label is then set directly, because currentPlayer still holds its earlier
    ''' value when DealCards refreshes.
    ''' </summary>
    Private Sub btnStartGame_Click(sender As Object, e As EventArgs) Handles btnStartGame.Click
        gameStarted = True
        playerScore = 0
        opponentScore = 0
        
        InitializeDeck()
        DealCards()
        currentPlayer = 0 ' Player starts
        
        btnStartGame.Enabled = False
        btnDrawCard.Enabled = True
        btnPass.Enabled = True
        lblCurrentTurn.Text = "Current Turn: Player"
    End Sub
    
    ''' <summary>
    ''' Draws the top card only while the deck has cards and the hand holds fewer than 8. Drawing
    ''' ends the player's turn, so Draw and Pass stay disabled until OpponentTurn enables them
    ''' again.
    ''' </summary>
    Private Sub btnDrawCard_Click(sender As Object, e As EventArgs) Handles btnDrawCard.Click
        ' Check if deck has cards
        If deck.Count > 0 AndAlso playerHand.Count < 8 Then
            playerHand.Add(deck(0))
            deck.RemoveAt(0)
            UpdateCardDisplays()
            btnDrawCard.Enabled = False
            btnPass.Enabled = False
            
            ' Opponent's turn
            OpponentTurn()
        Else
            MessageBox.Show("Cannot draw more cards!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    
    Private Sub btnPlayCard_Click(sender As Object, e As EventArgs) Handles btnPlayCard.Click
        If selectedCardIndex >= 0 Then
            PlayCard(selectedCardIndex)
        End If
    End Sub
    
    ''' <summary>
    ''' Asks for confirmation first, and on No nothing changes. On Yes all three player buttons are
    ''' disabled and the opponent moves, after which OpponentTurn enables Draw and Pass again.
    ''' </summary>
    Private Sub btnPass_Click(sender As Object, e As EventArgs) Handles btnPass.Click
        ' Player passes - opponent's turn
        Dim result As DialogResult = MessageBox.Show("Are you sure you want to pass?", "Pass Turn", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        
        If result = DialogResult.Yes Then
            btnDrawCard.Enabled = False
            btnPass.Enabled = False
            btnPlayCard.Enabled = False
            
            ' Opponent's turn
            OpponentTurn()
        End If
    End Sub
End Class
