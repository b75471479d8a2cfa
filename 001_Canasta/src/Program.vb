''' <summary>
''' Enables visual styles and runs the Canasta form as the main window.
''' </summary>
Friend Module Program
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Form1())
    End Sub
End Module
