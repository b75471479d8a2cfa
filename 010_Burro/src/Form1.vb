''' <summary>
''' Builds a card-table window in code around a BurroGame and keeps it in step with the game's
''' state. Every change (new game, successful play or draw) goes through UpdateDisplay, which
''' disposes all card controls and recreates them from the game's deck, discard and hand. Each hand
''' card carries its hand position in Tag, so a click can pass that position to PlayCard, while the
''' deck card and the Draw Card button both call DrawCard. CheckGameEnd runs only after a successful
''' play and offers to restart.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to these buttons once they are created.
    ''' </summary>
    Private WithEvents btnNewGame As Button
    Private WithEvents btnDrawCard As Button
    Private WithEvents btnQuit As Button
    Private lblStatus As Label
    Private lblDeckCount As Label
    Private lblDiscardCount As Label
    Private pnlPlayerHand As Panel
    Private pnlDiscardPile As Panel
    Private pnlDeck As Panel

    Private game As BurroGame
    ''' <summary>
    ''' Holds the hand controls built by the last refresh so the next refresh can remove and dispose
    ''' them.
    ''' </summary>
    Private playerCards As New List(Of CardControl)
    Private discardCard As CardControl
    Private deckCard As CardControl

    ' Card size constants
    Private Const CARD_WIDTH As Integer = 70
    Private Const CARD_HEIGHT As Integer = 100
    Private Const CARD_SPACING As Integer = 20

    Public Sub New()
        InitializeComponent()
        ' The controls must exist before StartNewGame, because UpdateDisplay writes to the labels
        ' and panels created here.
        InitializeGameControls()
        StartNewGame()
    End Sub

    Private Sub InitializeGameControls()
        ' Set form properties
        Me.Text = "Burro Card Game"
        Me.Size = New Size(900, 700)
        Me.BackColor = Color.DarkGreen

        ' Create status label
        lblStatus = New Label()
        lblStatus.Location = New Point(20, 20)
        lblStatus.Size = New Size(400, 30)
        lblStatus.Font = New Font("Arial", 14, FontStyle.Bold)
        lblStatus.ForeColor = Color.White
        lblStatus.Text = "Burro Card Game"
        Me.Controls.Add(lblStatus)

        ' Create deck count label
        lblDeckCount = New Label()
        lblDeckCount.Location = New Point(20, 60)
        lblDeckCount.Size = New Size(200, 20)
        lblDeckCount.Font = New Font("Arial", 10)
        lblDeckCount.ForeColor = Color.White
        Me.Controls.Add(lblDeckCount)

        ' Create discard count label
        lblDiscardCount = New Label()
        lblDiscardCount.Location = New Point(20, 85)
        lblDiscardCount.Size = New Size(200, 20)
        lblDiscardCount.Font = New Font("Arial", 10)
        lblDiscardCount.ForeColor = Color.White
        Me.Controls.Add(lblDiscardCount)

        ' Create deck panel
        pnlDeck = New Panel()
        pnlDeck.Location = New Point(50, 120)
        pnlDeck.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
        pnlDeck.BackColor = Color.DarkBlue
        pnlDeck.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(pnlDeck)

        ' Create discard pile panel
        pnlDiscardPile = New Panel()
        pnlDiscardPile.Location = New Point(200, 120)
        pnlDiscardPile.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
        pnlDiscardPile.BackColor = Color.DarkRed
        pnlDiscardPile.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(pnlDiscardPile)

        ' Create player hand panel
        pnlPlayerHand = New Panel()
        pnlPlayerHand.Location = New Point(50, 250)
        pnlPlayerHand.Size = New Size(800, 150)
        pnlPlayerHand.BackColor = Color.FromArgb(0, 100, 0) ' Slightly darker green
        pnlPlayerHand.BorderStyle = BorderStyle.FixedSingle
        ' Past nine cards the hand is wider than the panel: scrolling brings each card into view.
        pnlPlayerHand.AutoScroll = True
        Me.Controls.Add(pnlPlayerHand)

        ' Create new game button
        btnNewGame = New Button()
        btnNewGame.Location = New Point(400, 20)
        btnNewGame.Size = New Size(100, 30)
        btnNewGame.Text = "New Game"
        btnNewGame.BackColor = Color.LightBlue
        Me.Controls.Add(btnNewGame)

        ' Create draw card button
        btnDrawCard = New Button()
        btnDrawCard.Location = New Point(400, 60)
        btnDrawCard.Size = New Size(100, 30)
        btnDrawCard.Text = "Draw Card"
        btnDrawCard.BackColor = Color.LightGreen
        Me.Controls.Add(btnDrawCard)

        ' Create quit button
        btnQuit = New Button()
        btnQuit.Location = New Point(400, 100)
        btnQuit.Size = New Size(100, 30)
        btnQuit.Text = "Quit"
        btnQuit.BackColor = Color.LightCoral
        Me.Controls.Add(btnQuit)
    End Sub

    Private Sub StartNewGame()
        ' A fresh game object replaces all previous state; the form keeps no other game data that
        ' would need resetting.
        game = New BurroGame()
        UpdateDisplay()
    End Sub

    Private Sub UpdateDisplay()
        ' Clear existing cards, disposing them so their window handles are released
        For Each shownCard In playerCards
            pnlPlayerHand.Controls.Remove(shownCard)
            shownCard.Dispose()
        Next
        playerCards.Clear()

        ' discardCard stays Nothing after a refresh in which the game had no top discard, so it is
        ' checked before removal.
        If discardCard IsNot Nothing Then
            pnlDiscardPile.Controls.Remove(discardCard)
            discardCard.Dispose()
            discardCard = Nothing
        End If

        If deckCard IsNot Nothing Then
            pnlDeck.Controls.Remove(deckCard)
            deckCard.Dispose()
            deckCard = Nothing
        End If

        ' Update labels
        lblDeckCount.Text = $"Deck: {game.DeckCount} cards"
        lblDiscardCount.Text = $"Discard: {game.DiscardCount} cards"
        lblStatus.Text = game.StatusMessage

        ' Create deck card (face down)
        deckCard = New CardControl(Nothing, Nothing)
        deckCard.Location = New Point(0, 0)
        deckCard.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
        deckCard.IsFaceDown = True
        ' The handler belongs to this new control; the old deck control was disposed above.
        AddHandler deckCard.Click, AddressOf DeckCard_Click
        pnlDeck.Controls.Add(deckCard)

        ' Create top discard card if exists
        If game.TopDiscardCard IsNot Nothing Then
            discardCard = New CardControl(game.TopDiscardCard.Suit, game.TopDiscardCard.Rank)
            discardCard.Location = New Point(0, 0)
            discardCard.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
            pnlDiscardPile.Controls.Add(discardCard)
        End If

        ' Add player's cards
        Dim xPos As Integer = 10
        For i As Integer = 0 To game.PlayerHand.Count - 1
            Dim handCard = game.PlayerHand(i)
            Dim handCardControl As New CardControl(handCard.Suit, handCard.Rank)
            handCardControl.Location = New Point(xPos, 10)
            handCardControl.Size = New Size(CARD_WIDTH, CARD_HEIGHT)
            ' The index matches game.PlayerHand as of this refresh, which is why every successful
            ' play rebuilds the controls before another click can use a stale position.
            handCardControl.Tag = i ' Store the index for clicking
            AddHandler handCardControl.Click, AddressOf PlayerCard_Click
            playerCards.Add(handCardControl)
            pnlPlayerHand.Controls.Add(handCardControl)
            xPos += CARD_WIDTH + CARD_SPACING
        Next

        ' Enable/disable draw button
        btnDrawCard.Enabled = game.CanDrawCard
    End Sub

    Private Sub PlayerCard_Click(sender As Object, e As EventArgs)
        If TypeOf sender Is CardControl Then
            Dim clickedCard As CardControl = DirectCast(sender, CardControl)
            ' Tag holds the boxed Integer set in UpdateDisplay, so CInt unboxes it directly.
            Dim cardIndex As Integer = CInt(clickedCard.Tag)

            ' On failure nothing is rebuilt; only the status label changes, prefixed to whatever
            ' message the game now reports.
            If game.PlayCard(cardIndex) Then
                UpdateDisplay()
                ' The check runs after the refresh, so the final hand and discard are already
                ' drawn behind the dialog.
                CheckGameEnd()
            Else
                lblStatus.Text = "Invalid move! " & game.StatusMessage
            End If
        End If
    End Sub

    Private Sub DeckCard_Click(sender As Object, e As EventArgs)
        ' Clicking the deck behaves like the Draw Card button; the display is refreshed only when
        ' DrawCard reports success.
        If game.DrawCard() Then
            UpdateDisplay()
        End If
    End Sub

    Private Sub CheckGameEnd()
        If game.IsGameOver Then
            Dim result = MessageBox.Show($"Game Over! {game.StatusMessage}" & vbCrLf & "Start a new game?",
                                       "Game Finished", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            ' Answering No leaves the finished game on screen until New Game is pressed.
            If result = DialogResult.Yes Then
                StartNewGame()
            End If
        End If
    End Sub

    Private Sub btnNewGame_Click(sender As Object, e As EventArgs) Handles btnNewGame.Click
        StartNewGame()
    End Sub

    Private Sub btnDrawCard_Click(sender As Object, e As EventArgs) Handles btnDrawCard.Click
        If game.DrawCard() Then
            UpdateDisplay()
        End If
    End Sub

    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub
End Class
