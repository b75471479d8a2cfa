''' <summary>
''' Holds a playing card's suit, rank and numeric value, all set by the constructor and writable
''' afterwards, and prints it as rank then suit.
''' </summary>
Public Class Card
    Public Property Suit As String
    Public Property Rank As String
    ''' <summary>
    ''' Stored as passed in and not worked out from Rank, so the caller keeps the two in step.
    ''' </summary>
    Public Property Value As Integer

    Public Sub New(suit As String, rank As String, value As Integer)
        Me.Suit = suit
        Me.Rank = rank
        Me.Value = value
    End Sub

    Public Overrides Function ToString() As String
        ' Reads rank then suit, e.g. "10 of ♥".
        Return $"{Rank} of {Suit}"
    End Function
End Class
