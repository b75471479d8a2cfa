''' <summary>
''' A card of Oh Hell. Rank and Suit are the indexes Form1 reads RANKS, CARD_VALUES and SUITS with:
''' Rank 0 = ace ... 12 = king, Suit 0 = ♥, 1 = ♦, 2 = ♣, 3 = ♠.
''' </summary>
Public Class Card
    Private Shared ReadOnly RANKS() As String = {"A", "2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K"}
    Private Shared ReadOnly SUITS() As String = {"♥", "♦", "♣", "♠"}

    Public Property Rank As Integer
    Public Property Suit As Integer

    Public Sub New(rank As Integer, suit As Integer)
        Me.Rank = rank
        Me.Suit = suit
    End Sub

    ''' <summary>
    ''' Orders a hand by suit, then by rank with the ace high, as CARD_VALUES ranks them.
    ''' </summary>
    Public Function GetSortValue() As Integer
        Return Suit * 100 + If(Rank = 0, 14, Rank + 1)
    End Function

    ''' <summary>
    ''' The card as its button shows it, e.g. "A♥" or "10♠".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RANKS(Rank) & SUITS(Suit)
    End Function
End Class
