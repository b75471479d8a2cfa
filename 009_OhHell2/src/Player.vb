Public Class Player
    Public Property Name As String
    Public Property Score As Integer
    ' The hand starts empty. DealCards fills it and CardButton_Click removes played cards.
    Public Property Hand As New List(Of Card)

    Public Sub New(name As String, score As Integer)
        Me.Name = name
        Me.Score = score
    End Sub
End Class
