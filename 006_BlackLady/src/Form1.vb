''' <summary>
''' Runs a four-seat trick-taking card game in a WinForms window, with each card held as a string of
''' rank followed by one suit letter. Start zeroes the hands and scores and rebuilds the deck. Deal
''' shuffles, deals and sorts the hands and shows seat 0's cards. Each Play Card click then moves
''' the card stored in btnPlay.Tag into the current trick. The hands, trickCards, trickSuit,
''' currentPlayer and scores fields are shared by these handlers, and the buttons are enabled one
''' after another to keep that order. After four cards DetermineTrickWinner scores the trick and
''' picks the next leader, and CalculateScores ends the round once the hands are empty.
''' </summary>
Public Class Form1
    Private WithEvents btnStart As Button
    Private WithEvents btnDeal As Button
    Private WithEvents btnPlay As Button
    Private WithEvents lblStatus As Label
    Private playerPanels(3) As Panel
    Private playerLabels(3) As Label
    ''' <summary>
    ''' Holds the PictureBoxes built for each seat's hand by DisplayPlayerCards; Card_Click walks
    ''' the current seat's list to reset every border before marking the clicked card.
    ''' </summary>
    Private playerCards(3) As List(Of PictureBox)
    ''' <summary>
    ''' Cards are strings such as "10H" or "QS": every parser here takes the last character as the
    ''' suit and everything before it as the rank, which is how the two-character "10" is handled.
    ''' </summary>
    Private deck As New List(Of String)
    Private playerHands(3) As List(Of String)
    ''' <summary>
    ''' Seat index from 0 to 3 of the player to act; it advances by one, modulo 4, for each card and
    ''' is set to the trick winner after each trick.
    ''' </summary>
    Private currentPlayer As Integer = 0
    Private trickCards As New List(Of String)
    ''' <summary>
    ''' An empty string means no card has been led yet; the first card of a trick stores its suit
    ''' letter here.
    ''' </summary>
    Private trickSuit As String = ""
    Private scores(3) As Integer

    Public Sub New()
        MyBase.New

        ' Form settings
        Me.Text = "Black Lady Card Game"
        Me.Size = New Size(1200, 900)
        Me.StartPosition = FormStartPosition.CenterScreen

        ' Initialize arrays
        For i As Integer = 0 To 3
            playerCards(i) = New List(Of PictureBox)
            playerHands(i) = New List(Of String)
        Next

        InitializeControls()
        ' Builds the ordered deck once here; Deal stays disabled until Start has cleared and
        ' rebuilt it, so this copy is never dealt.
        InitializeDeck()
    End Sub

    Private Sub InitializeControls()
        ' Create status label
        Me.lblStatus = New Label()
        Me.lblStatus.Text = "Click Start to begin game"
        Me.lblStatus.Location = New Point(20, 20)
        Me.lblStatus.Size = New Size(300, 30)
        Me.lblStatus.Font = New Font("Arial", 12, FontStyle.Bold)
        Me.Controls.Add(Me.lblStatus)

        ' Create Start Button
        Me.btnStart = New Button()
        Me.btnStart.Text = "Start Game"
        Me.btnStart.Location = New Point(350, 20)
        Me.btnStart.Size = New Size(100, 30)
        Me.Controls.Add(Me.btnStart)

        ' Create Deal Button
        Me.btnDeal = New Button()
        Me.btnDeal.Text = "Deal Cards"
        Me.btnDeal.Location = New Point(460, 20)
        Me.btnDeal.Size = New Size(100, 30)
        ' Deal and Play stay disabled until Start, which enforces the order Start, Deal, Play;
        ' btnPlay.Enabled also gates Card_Click.
        Me.btnDeal.Enabled = False
        Me.Controls.Add(Me.btnDeal)

        ' Create Play Button
        Me.btnPlay = New Button()
        Me.btnPlay.Text = "Play Card"
        Me.btnPlay.Location = New Point(570, 20)
        Me.btnPlay.Size = New Size(100, 30)
        Me.btnPlay.Enabled = False
        Me.Controls.Add(Me.btnPlay)

        ' Create player panels and labels
        Dim playerLocations As Point() = {
            New Point(50, 100),
            New Point(50, 275),
            New Point(50, 450),
            New Point(50, 625)
        }

        ' The panels are stacked 175 pixels apart, which leaves a 25-pixel gap below each
        ' 150-pixel-tall panel.
        Dim playerSizes As Size() = {
            New Size(800, 150),
            New Size(800, 150),
            New Size(800, 150),
            New Size(800, 150)
        }

        For i As Integer = 0 To 3
            ' Create panel
            playerPanels(i) = New Panel()
            playerPanels(i).Location = playerLocations(i)
            playerPanels(i).Size = playerSizes(i)
            playerPanels(i).BorderStyle = BorderStyle.FixedSingle
            playerPanels(i).BackColor = Color.LightGreen
            ' A hand wraps to a second row below the panel's edge: scrolling brings it into view.
            playerPanels(i).AutoScroll = True

            ' Create player label
            playerLabels(i) = New Label()
            playerLabels(i).Text = "Player " & (i + 1)
            playerLabels(i).Location = New Point(10, 10)
            playerLabels(i).Font = New Font("Arial", 10, FontStyle.Bold)

            playerPanels(i).Controls.Add(playerLabels(i))
            Me.Controls.Add(playerPanels(i))
        Next

        ' Add center card display panel
        Dim centerPanel As New Panel()
        centerPanel.Location = New Point(900, 325)
        centerPanel.Size = New Size(200, 200)
        centerPanel.BackColor = Color.LightYellow
        centerPanel.BorderStyle = BorderStyle.FixedSingle
        ' btnPlay_Click finds this panel by its tag prefix to empty it after a trick, while
        ' DisplayPlayedCard finds it by its LightYellow colour.
        centerPanel.Tag = "CenterCard"
        Me.Controls.Add(centerPanel)
    End Sub

    Private Sub InitializeDeck()
        ' Ranks and suit letters combine as rank then suit, giving 52 distinct strings from "2H"
        ' to "AS".
        Dim suits As String() = {"H", "D", "C", "S"}
        Dim values As String() = {"2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K", "A"}

        For Each suit As String In suits
            For Each value As String In values
                ' Appends rather than replaces, so deck must be empty beforehand to end up with 52
                ' cards.
                deck.Add(value & suit)
            Next
        Next
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        lblStatus.Text = "Game started! Click Deal to distribute cards"
        btnStart.Enabled = False
        btnDeal.Enabled = True

        ' Clear existing cards and scores
        For i As Integer = 0 To 3
            playerHands(i).Clear()
            scores(i) = 0
        Next
        ' Without this Clear, InitializeDeck would append a second set of 52 cards to the existing
        ' ones.
        deck.Clear()
        InitializeDeck()
    End Sub

    Private Sub btnDeal_Click(sender As Object, e As EventArgs) Handles btnDeal.Click
        lblStatus.Text = "Dealing cards..."
        btnDeal.Enabled = False
        ShuffleDeck()

        ' Deal 13 cards to each player
        For i As Integer = 0 To 51
            playerHands(i Mod 4).Add(deck(i))
        Next

        ' Sort each player's hand
        For i As Integer = 0 To 3
            ' CardComparer groups each hand by suit, clubs first and hearts last, then orders it
            ' by rank within each suit.
            playerHands(i).Sort(AddressOf CardComparer)
        Next

        DisplayPlayerCards(0)
        lblStatus.Text = "Cards dealt! Player 1's turn"
        btnPlay.Enabled = True
        currentPlayer = 0
    End Sub

    Private Sub ShuffleDeck()
        ' Fisher–Yates shuffle: position i swaps with a random j in 0..i, because Random.Next
        ' excludes its upper bound i + 1; position 0 needs no turn of its own, since earlier swaps
        ' have already settled it.
        Dim rng As New Random()
        Dim n As Integer = deck.Count
        For i As Integer = n - 1 To 1 Step -1
            Dim j = rng.Next(0, i + 1)
            Dim temp = deck(i)
            deck(i) = deck(j)
            deck(j) = temp
        Next
    End Sub

    ''' <summary>
    ''' Returns a negative, zero or positive number for Sort. Suits rank clubs 0, diamonds 1, spades
    ''' 2 and hearts 3, and only equal suits fall through to rank, with the ace as 14. For "AS"
    ''' against "10H" the suits give 2 against 3, so "AS" sorts first despite its higher rank.
    ''' </summary>
    Private Function CardComparer(card1 As String, card2 As String) As Integer
        Dim suitValues As New Dictionary(Of String, Integer) From {
            {"C", 0}, {"D", 1}, {"S", 2}, {"H", 3}
        }
        Dim valueValues As New Dictionary(Of String, Integer) From {
            {"2", 2}, {"3", 3}, {"4", 4}, {"5", 5}, {"6", 6}, {"7", 7},
            {"8", 8}, {"9", 9}, {"10", 10}, {"J", 11}, {"Q", 12}, {"K", 13}, {"A", 14}
        }

        Dim suit1 = card1.Substring(card1.Length - 1)
        Dim suit2 = card2.Substring(card2.Length - 1)
        ' The rank is everything before the suit letter, so "10D" yields "10" and looks up 10.
        Dim value1 = card1.Substring(0, card1.Length - 1)
        Dim value2 = card2.Substring(0, card2.Length - 1)

        If suitValues(suit1) <> suitValues(suit2) Then
            Return suitValues(suit1).CompareTo(suitValues(suit2))
        Else
            Return valueValues(value1).CompareTo(valueValues(value2))
        End If
    End Function

    Private Sub DisplayPlayerCards(playerIndex As Integer)
        ' Clear previous cards
        For Each panel As Panel In playerPanels
            ' Disposing a control removes it from its panel's Controls, so the loop counts down to
            ' keep valid the indices still to be visited. Every panel is emptied, so only one
            ' seat's hand is on screen at a time.
            For i As Integer = panel.Controls.Count - 1 To 0 Step -1
                If TypeOf panel.Controls(i) Is PictureBox Then
                    ' The card's bitmap is disposed with it.
                    DirectCast(panel.Controls(i), PictureBox).Image?.Dispose()
                    panel.Controls(i).Dispose()
                End If
            Next
        Next
        ' Only this seat's list is rebuilt below; it is the list Card_Click reads while this seat
        ' is currentPlayer.
        playerCards(playerIndex).Clear()

        ' Display sorted cards
        Dim currentX As Integer = 50
        Dim currentY As Integer = 50

        For i As Integer = 0 To playerHands(playerIndex).Count - 1
            Dim card As New PictureBox()
            card.Size = New Size(60, 90)
            card.Location = New Point(currentX, currentY)
            card.BorderStyle = BorderStyle.FixedSingle
            card.BackColor = Color.White
            ' Card_Click later copies this card string into btnPlay.Tag.
            card.Tag = playerHands(playerIndex)(i)
            card.Cursor = Cursors.Hand

            ' Create image for the card
            Dim bmp As New Bitmap(60, 90)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                Dim cardText As String = GetCardDisplay(playerHands(playerIndex)(i))
                Dim cardFont As New Font("Arial", 10)
                Dim textColor As Brush = If(playerHands(playerIndex)(i).EndsWith("H") OrElse playerHands(playerIndex)(i).EndsWith("D"), Brushes.Red, Brushes.Black)
                g.DrawString(cardText, cardFont, textColor, 5, 5)

                ' Draw suit symbol
                Dim suit As String = GetSuitSymbol(playerHands(playerIndex)(i).Substring(playerHands(playerIndex)(i).Length - 1))
                Dim suitFont As New Font("Arial", 20)
                g.DrawString(suit, suitFont, textColor, 15, 30)
                cardFont.Dispose()
                suitFont.Dispose()
            End Using
            card.Image = bmp

            ' Add click event handler
            AddHandler card.Click, AddressOf Card_Click

            ' Add card to player's panel
            playerPanels(playerIndex).Controls.Add(card)
            playerCards(playerIndex).Add(card)

            ' Update position for next card
            currentX += 70
            ' Cards step 70 pixels to the right and wrap once x passes 700: a 13-card hand puts
            ' ten cards at x 50 to 680 on y 50 and the last three on y 150.
            If currentX > 700 Then
                currentX = 50
                currentY += 100
            End If
        Next
    End Sub

    ''' <summary>
    ''' Drops the suit letter, so "10H" becomes "10" and "QS" becomes "Q".
    ''' </summary>
    Private Function GetCardDisplay(card As String) As String
        Return card.Substring(0, card.Length - 1)
    End Function

    Private Function GetSuitSymbol(suit As String) As String
        Select Case suit
            Case "H"
                Return "♥"
            Case "D"
                Return "♦"
            Case "C"
                Return "♣"
            Case "S"
                Return "♠"
            Case Else
                Return ""
        End Select
    End Function

    Private Sub Card_Click(sender As Object, e As EventArgs)
        ' Selection only works while Play Card is enabled, that is, from the deal until the round
        ' ends.
        If btnPlay.Enabled Then
            ' Deselect all cards in current player's hand
            Dim clickedCard As PictureBox = DirectCast(sender, PictureBox)
            Dim selectedCard As String = clickedCard.Tag.ToString()

            ' Resetting every border in the current hand first leaves at most one card marked as
            ' selected.
            For Each card As PictureBox In playerCards(currentPlayer)
                card.BorderStyle = BorderStyle.FixedSingle
            Next

            ' Select the clicked card
            clickedCard.BorderStyle = BorderStyle.Fixed3D
            ' btnPlay.Tag carries the choice to btnPlay_Click.
            btnPlay.Tag = selectedCard
        End If
    End Sub

    Private Sub btnPlay_Click(sender As Object, e As EventArgs) Handles btnPlay.Click
        ' Nothing here means no card has been clicked since the last play, so the turn does not
        ' advance.
        If btnPlay.Tag Is Nothing Then
            MessageBox.Show("Please select a card to play!")
            Return
        End If

        Dim cardToPlay As String = btnPlay.Tag.ToString()

        ' Player must follow suit if they can
        If trickSuit <> "" AndAlso playerHands(currentPlayer).Any(Function(c) c.EndsWith(trickSuit)) Then
            ' The rule applies only when a suit has been led and the hand still holds that suit; a
            ' hand void in the suit may play anything. The early Return keeps btnPlay.Tag, so the
            ' selection survives the warning.
            If Not cardToPlay.EndsWith(trickSuit) Then
                MessageBox.Show("You must follow suit!")
                Return
            End If
        End If

        ' Remove card from player's hand
        playerHands(currentPlayer).Remove(cardToPlay)
        ' Removing by value is unambiguous because each card string occurs once in the deck.
        trickCards.Add(cardToPlay)

        ' The first card of the trick sets the suit
        If trickSuit = "" Then
            trickSuit = cardToPlay.Substring(cardToPlay.Length - 1)
        End If

        ' Display played card in center
        DisplayPlayedCard(cardToPlay, currentPlayer)

        ' Move to next player
        currentPlayer = (currentPlayer + 1) Mod 4

        ' If trick is complete (4 cards played)
        If trickCards.Count = 4 Then
            ' By now currentPlayer has advanced four times and is back on the trick's leader,
            ' which DetermineTrickWinner needs to map trick positions to seats; that method then
            ' replaces currentPlayer with the winner.
            DetermineTrickWinner()
            trickCards.Clear()
            trickSuit = ""

            ' Clear center play area
            For Each c As Control In Me.Controls
                ' This matches the center panel's tag "CenterCard"; played cards tagged
                ' "CenterCard_n" sit inside that panel, so clearing its controls removes them.
                ' They are disposed, with their bitmaps, to release their handles.
                If c.Tag IsNot Nothing AndAlso c.Tag.ToString().StartsWith("CenterCard") Then
                    ' ToList takes a snapshot because disposing each card removes it from
                    ' c.Controls while the loop runs.
                    For Each played As PictureBox In c.Controls.OfType(Of PictureBox)().ToList()
                        played.Image.Dispose()
                        played.Dispose()
                    Next
                    c.Controls.Clear()
                End If
            Next
        End If

        ' Continue with the next player, or end the round when all cards are played
        If playerHands(currentPlayer).Count > 0 Then
            ' Hands shrink in step, so in mid-trick the next seat still holds one more card than
            ' the leader. A count of zero first appears after the thirteenth trick, when
            ' currentPlayer is the winner.
            DisplayPlayerCards(currentPlayer)
            lblStatus.Text = "Player " & (currentPlayer + 1) & "'s turn"
        Else
            ' Calculate final scores
            CalculateScores()
            lblStatus.Text = "Round ended! Click Start for new game"
            btnStart.Enabled = True
            btnPlay.Enabled = False
        End If

        ' Reset selected card
        btnPlay.Tag = Nothing
    End Sub

    ''' <summary>
    ''' Draws the played card the same way as a hand card and places it in the centre panel at a
    ''' spot chosen by seat.
    ''' </summary>
    Private Sub DisplayPlayedCard(card As String, playerIndex As Integer)
        ' Position the card based on player index
        Dim locations As Point() = {
            New Point(100, 50),
            New Point(10, 50),
            New Point(130, 50),
            New Point(100, 10)
        }

        Dim playedCard As New PictureBox()
        playedCard.Size = New Size(60, 90)
        ' The array is indexed by seat from 0 to 3, so each seat's card lands at its own spot in
        ' the 200-by-200 centre panel.
        playedCard.Location = locations(playerIndex)
        playedCard.BackColor = Color.White
        playedCard.BorderStyle = BorderStyle.FixedSingle
        playedCard.Tag = "CenterCard_" & playerIndex

        ' Create card image
        Dim bmp As New Bitmap(60, 90)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            Dim cardText As String = GetCardDisplay(card)
            Dim cardFont As New Font("Arial", 10)
            Dim textColor As Brush = If(card.EndsWith("H") OrElse card.EndsWith("D"), Brushes.Red, Brushes.Black)
            g.DrawString(cardText, cardFont, textColor, 5, 5)

            ' Draw suit symbol
            Dim suit As String = GetSuitSymbol(card.Substring(card.Length - 1))
            Dim suitFont As New Font("Arial", 20)
            g.DrawString(suit, suitFont, textColor, 15, 30)
            cardFont.Dispose()
            suitFont.Dispose()
        End Using
        playedCard.Image = bmp

        ' Add to center panel
        For Each c As Control In Me.Controls
            ' The centre panel is the only LightYellow control the form creates; the player panels
            ' are LightGreen.
            If c.BackColor = Color.LightYellow Then
                c.Controls.Add(playedCard)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scores the four cards in trickCards and sets currentPlayer to the winner; on entry
    ''' currentPlayer must still hold the trick's leader.
    ''' </summary>
    Private Sub DetermineTrickWinner()
        ' Find the highest card of the leading suit
        Dim winningPlayer As Integer = 0
        ' The led card always matches trickSuit, so it is a valid starting winner, and an off-suit
        ' card can never take the trick.
        Dim winningCard As String = trickCards(0)

        For i As Integer = 1 To 3
            ' trickCards(i) was played i seats after the leader: four cards bring currentPlayer
            ' back to the leader, so the seat is (currentPlayer + i) Mod 4.
            If IsCardHigher(trickCards(i), winningCard, trickSuit) Then
                winningCard = trickCards(i)
                winningPlayer = i
            End If
        Next
        ' Converts the trick position into a seat: if seat 2 led and the card at position 3 won,
        ' the winner is seat (2 + 3) Mod 4 = 1.
        winningPlayer = (currentPlayer + winningPlayer) Mod 4
        ' The winner leads the next trick.
        currentPlayer = winningPlayer

        ' Calculate points for this trick
        Dim points As Integer = 0
        For Each card As String In trickCards
            ' The queen of spades is worth 13 and each heart 1, so the whole deck carries 26
            ' points; a trick holding the queen and two hearts scores 15.
            If card = "QS" Then
                points += 13  ' Queen of Spades
            ElseIf card.EndsWith("H") Then  ' Any heart
                points += 1
            End If
        Next

        ' Add points to winning player
        scores(winningPlayer) += points

        MessageBox.Show("Player " & (winningPlayer + 1) & " wins the trick! (" & points & " points)")
    End Sub

    ''' <summary>
    ''' Returns True only when card1 follows leadSuit and either card2 does not, or card1 has the
    ''' higher rank. Two off-suit cards compare as False.
    ''' </summary>
    Private Function IsCardHigher(card1 As String, card2 As String, leadSuit As String) As Boolean
        Dim valueValues As New Dictionary(Of String, Integer) From {
            {"2", 2}, {"3", 3}, {"4", 4}, {"5", 5}, {"6", 6}, {"7", 7},
            {"8", 8}, {"9", 9}, {"10", 10}, {"J", 11}, {"Q", 12}, {"K", 13}, {"A", 14}
        }

        Dim suit1 As String = card1.Substring(card1.Length - 1)
        Dim suit2 As String = card2.Substring(card2.Length - 1)
        Dim value1 As String = card1.Substring(0, card1.Length - 1)
        Dim value2 As String = card2.Substring(0, card2.Length - 1)

        ' Card must follow suit to win
        If suit1 = leadSuit AndAlso suit2 <> leadSuit Then
            Return True
        ElseIf suit1 <> leadSuit AndAlso suit2 = leadSuit Then
            Return False
        ElseIf suit1 = leadSuit AndAlso suit2 = leadSuit Then
            ' When both cards follow suit the rank decides, so "AH" beats "KH" as 14 against 13.
            Return valueValues(value1) > valueValues(value2)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the message from the scores as they stand and then applies the 26-point rule, so the
    ''' listed totals come before any moon adjustment.
    ''' </summary>
    Private Sub CalculateScores()
        Dim scoreText As String = "Round Scores:" & vbCrLf
        For i As Integer = 0 To 3
            scoreText &= "Player " & (i + 1) & ": " & scores(i) & " points" & vbCrLf
        Next

        ' Check if anyone shot the moon (got all 26 points)
        For i As Integer = 0 To 3
            ' 26 is every penalty point in the deck, so at most one seat can reach it, and Exit
            ' For stops after the first match.
            If scores(i) = 26 Then
                ' Reset scores according to shooting the moon rules
                scores(i) = 0
                ' The taker drops to 0, and each of the other three seats is set to 26.
                For j As Integer = 0 To 3
                    If j <> i Then
                        scores(j) = 26
                    End If
                Next
                scoreText &= vbCrLf & "Player " & (i + 1) & " shot the moon!"
                Exit For
            End If
        Next

        MessageBox.Show(scoreText)
    End Sub

    ''' <summary>
    ''' The title is painted on the form's surface at y 60, in the gap between the button row and
    ''' the first player panel at y 100.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        ' Draw game title
        Using titleFont As New Font("Arial", 16, FontStyle.Bold)
            e.Graphics.DrawString("BLACK LADY CARD GAME", titleFont, Brushes.DarkBlue, New PointF(300, 60))
        End Using
    End Sub

End Class
