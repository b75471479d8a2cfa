''' <summary>
''' Starts the application with visual styles and runs the game form.
''' </summary>
Module Program
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Form1())
    End Sub
End Module
