''' <summary>
''' Starts the program by running the download_picture form's message loop on an STA thread.
''' </summary>
Module Program
    <STAThread()>
    Sub Main()
        Application.Run(New download_picture)
    End Sub
End Module
