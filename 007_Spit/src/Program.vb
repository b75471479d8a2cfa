''' <summary>
''' Enables visual styles and text rendering defaults before the first window is created, then runs
''' the card game form's message loop until it closes.
''' </summary>
Module Program
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Form1())
    End Sub
End Module
