''' <summary>
''' Runs the sdexample form as the application's main window, with visual styles on.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New sdexample)
    End Sub
End Module
