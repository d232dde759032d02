''' <summary>
''' Entry point: runs the game through RunGame on an STA thread, as Windows Forms requires.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        RunGame()
    End Sub
End Module
