''' <summary>
''' A single-player Burro game. The constructor builds a 52-card deck, shuffles it, deals seven
''' cards to the hand and turns one card onto the discard pile to set what must be matched. PlayCard
''' and DrawCard are the player's moves: each returns whether it succeeded and writes a message that
''' StatusMessage exposes. The top of the discard pile is the last list element, while cards are
''' drawn from index 0 of the deck. currentSuit and currentRank hold the suit and rank the next card
''' must match, and after an eight the suit can differ from the top card's.
''' </summary>
Public Class BurroGame
    ' Game data
    Private deck As New List(Of Card)()
    Private discardPile As New List(Of Card)()
    Private _playerHand As New List(Of Card)()

    ' Game state
    Private currentSuit As String
    Private currentRank As String
    Private gameStatus As String
    Private random As New Random()

    ' Properties
    Public ReadOnly Property PlayerHand As List(Of Card)
        Get
            Return _playerHand
        End Get
    End Property

    Public ReadOnly Property TopDiscardCard As Card
        Get
            If discardPile.Count > 0 Then
                Return discardPile(discardPile.Count - 1)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property DeckCount As Integer
        Get
            Return deck.Count
        End Get
    End Property

    Public ReadOnly Property DiscardCount As Integer
        Get
            Return discardPile.Count
        End Get
    End Property

    Public ReadOnly Property StatusMessage As String
        Get
            Return gameStatus
        End Get
    End Property

    ''' <summary>
    ''' An empty deck can still be drawn from while DrawCard has discards under the top to reshuffle.
    ''' </summary>
    Public ReadOnly Property CanDrawCard As Boolean
        Get
            ' More than one discard is needed because DrawCard leaves the top card on the pile
            ' when it reshuffles. With an empty deck and a single discard, nothing can be drawn.
            Return deck.Count > 0 OrElse discardPile.Count > 1
        End Get
    End Property

    Public ReadOnly Property IsGameOver As Boolean
        Get
            ' The game ends either by emptying the hand or by running out of cards to draw.
            Return PlayerHand.Count = 0 OrElse Not CanDrawCard
        End Get
    End Property

    ' Constructor
    Public Sub New()
        InitializeDeck()
        ShuffleDeck()
        DealCards()
        StartGame()
    End Sub

    ' Methods for game operations
    Private Sub InitializeDeck()
        deck.Clear()
        Dim suits As String() = {"♥", "♦", "♣", "♠"}
        Dim ranks As String() = {"A", "2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K"}
        
        For Each suit In suits
            For i As Integer = 0 To ranks.Length - 1
                ' Values run from 1 to 13 in rank order, so A is 1, 10 is 10 and K is 13.
                Dim value As Integer = i + 1
                deck.Add(New Card(suit, ranks(i), value))
            Next
        Next
    End Sub

    Private Sub ShuffleDeck()
        ' This is a Fisher–Yates shuffle. Random.Next(i + 1) returns 0 to i inclusive, so a card
        ' may also stay where it is.
        For i As Integer = deck.Count - 1 To 1 Step -1
            Dim j As Integer = random.Next(i + 1)
            
            Dim temp As Card = deck(i)
            deck(i) = deck(j)
            deck(j) = temp
        Next
    End Sub

    Private Sub DealCards()
        PlayerHand.Clear()
        
        ' Deal 7 cards
        For cardsDealt As Integer = 1 To 7
            If deck.Count > 0 Then
                PlayerHand.Add(deck(0))
                deck.RemoveAt(0)
            End If
        Next
    End Sub

    Private Sub StartGame()
        ' After the seven-card deal, 45 cards remain, and the first of them starts the discard
        ' pile.
        If deck.Count > 0 Then
            discardPile.Add(deck(0))
            deck.RemoveAt(0)
            currentSuit = TopDiscardCard.Suit
            currentRank = TopDiscardCard.Rank
        End If

        gameStatus = "Your turn! Play a card or draw from the deck."
    End Sub

    Public Function PlayCard(cardIndex As Integer) As Boolean
        ' Rejects any index outside the hand, including every index when the hand is empty.
        If cardIndex < 0 OrElse cardIndex >= PlayerHand.Count Then
            gameStatus = "Invalid card selection!"
            Return False
        End If
        
        Dim cardToPlay As Card = PlayerHand(cardIndex)
        
        ' With a top card of 5♥, a 5♣, a K♥ or any eight can be played.
        If cardToPlay.Suit = currentSuit OrElse cardToPlay.Rank = currentRank OrElse cardToPlay.Rank = "8" Then
            ' Card can be played
            PlayerHand.RemoveAt(cardIndex)
            discardPile.Add(cardToPlay)
            
            currentSuit = cardToPlay.Suit
            currentRank = cardToPlay.Rank
            
            If cardToPlay.Rank = "8" Then
                ' The new suit is taken from the first card left in the hand
                If PlayerHand.Count > 0 Then
                    ' If the eight was the last card in the hand, the suit stays the eight's own
                    ' suit.
                    currentSuit = PlayerHand(0).Suit
                End If
                gameStatus = "Eight played! Suit changed to " & currentSuit
            Else
                gameStatus = "Card played: " & cardToPlay.ToString()
            End If
            
            Return True
        Else
            gameStatus = "Cannot play " & cardToPlay.ToString() & ". Must match " & _
                        currentSuit & " or " & currentRank & " or play an 8."
            Return False
        End If
    End Function

    Public Function DrawCard() As Boolean
        If deck.Count = 0 Then
            ' Reshuffle discard pile into deck (except top card)
            If discardPile.Count > 1 Then
                Dim topCard As Card = discardPile(discardPile.Count - 1)
                ' The top card is removed before the rest are moved, so it stays on the pile. For
                ' example, 10 discards send 9 cards to the deck and leave 1.
                discardPile.RemoveAt(discardPile.Count - 1)
                
                deck.AddRange(discardPile)
                discardPile.Clear()
                discardPile.Add(topCard)
                
                ShuffleDeck()
                gameStatus = "Deck reshuffled!"
            Else
                gameStatus = "No cards left to draw!"
                Return False
            End If
        End If
        
        ' Draw a card
        If deck.Count > 0 Then
            PlayerHand.Add(deck(0))
            deck.RemoveAt(0)
            gameStatus = "Card drawn. Your turn!"
            Return True
        End If
        
        Return False
    End Function

End Class
