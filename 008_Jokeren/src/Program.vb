''' <summary>
''' Enables visual styles, then runs Form1 as the main window.
''' </summary>
Module Program
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Form1())
    End Sub
End Module
