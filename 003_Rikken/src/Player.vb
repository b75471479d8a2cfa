''' <summary>
''' Holds a player's name, score, and a hand list that the constructor creates empty.
''' </summary>
Public Class Player
    Public Property Name As String
    Public Property Hand As List(Of Card)
    Public Property Score As Integer

    Public Sub New(name As String)
        Me.Name = name
        Me.Hand = New List(Of Card)
    End Sub
End Class
