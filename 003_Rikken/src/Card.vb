''' <summary>
''' Holds a playing card's rank and suit as text, and ToString shows them as "rank of suit".
''' </summary>
Public Class Card
    Public Property Rank As String
    Public Property Suit As String

    Public Sub New(rank As String, suit As String)
        Me.Rank = rank
        Me.Suit = suit
    End Sub

    Public Overrides Function ToString() As String
        Return Rank & " of " & Suit
    End Function
End Class
