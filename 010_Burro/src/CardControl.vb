''' <summary>
''' Paints one playing card as a custom control. Face down, it fills a blue back labelled BURRO.
''' Face up, it draws the rank and suit in a corner and a large suit symbol, coloured by suit.
''' Changing Suit, Rank or IsFaceDown repaints the control, so callers only set properties.
''' </summary>
Public Class CardControl
    Inherits Control

    Public Property Suit As String
        Get
            Return _suit
        End Get
        Set(value As String)
            _suit = value
            ' Invalidate queues a repaint, so the new value appears without the caller refreshing
            ' the control.
            Invalidate()
        End Set
    End Property

    Public Property Rank As String
        Get
            Return _rank
        End Get
        Set(value As String)
            _rank = value
            Invalidate()
        End Set
    End Property

    Public Property IsFaceDown As Boolean
        Get
            Return _isFaceDown
        End Get
        Set(value As Boolean)
            _isFaceDown = value
            Invalidate()
        End Set
    End Property

    Private _suit As String
    Private _rank As String
    Private _isFaceDown As Boolean = False

    Public Sub New(suit As String, rank As String)
        Me.Suit = suit
        Me.Rank = rank
        Me.Size = New Size(70, 100)
        Me.BackColor = Color.White
        Me.Cursor = Cursors.Hand
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        If _isFaceDown Then
            ' Draw back of card
            e.Graphics.FillRectangle(Brushes.Blue, 0, 0, Me.Width, Me.Height)
            ' Width - 1 and Height - 1 keep the one-pixel outline inside the client area; a
            ' full-size rectangle would lose its right and bottom edges.
            e.Graphics.DrawRectangle(Pens.White, 0, 0, Me.Width - 1, Me.Height - 1)

            Using backFont As New Font("Arial", 8)
                e.Graphics.DrawString("BURRO", backFont, Brushes.Yellow, 5, 40)
            End Using
        Else
            ' Draw face of card
            e.Graphics.FillRectangle(Brushes.White, 0, 0, Me.Width, Me.Height)
            e.Graphics.DrawRectangle(Pens.Black, 0, 0, Me.Width - 1, Me.Height - 1)

            ' Set color based on suit
            Dim cardColor As Brush
            ' Only the heart and diamond symbols count as red; any other suit string, including
            ' Nothing, draws black.
            If _suit = "♥" OrElse _suit = "♦" Then
                cardColor = Brushes.Red
            Else
                cardColor = Brushes.Black
            End If

            ' Draw rank and suit in corner
            Using cornerFont As New Font("Arial", 14, FontStyle.Bold)
                e.Graphics.DrawString(_rank, cornerFont, cardColor, 5, 5)
                e.Graphics.DrawString(_suit, cornerFont, cardColor, 5, 25)
            End Using

            ' Draw large centered suit
            Using largeFont As New Font("Arial", 24, FontStyle.Bold)
                ' The position is a fixed offset rather than one computed from Width, so the
                ' symbol is only roughly centred at the default 70 by 100 size.
                e.Graphics.DrawString(_suit, largeFont, cardColor, 20, 40)
            End Using
        End If
    End Sub
End Class
