<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Game components
    Private WithEvents startButton As Button
    Private WithEvents dealButton As Button
    Private WithEvents playButton As Button
    Private WithEvents scoreButton As Button
    Private WithEvents resetButton As Button

    Private cardPanel As Panel
    Private playerPanel As Panel
    Private scoreLabel As Label
    Private statusLabel As Label
    Private currentPlayerLabel As Label

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Text = "Form1"
    End Sub
End Class
