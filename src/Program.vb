''' <summary>
''' Entry point that initializes DownloadModule, runs MainForm until it closes, then calls
''' DownloadModule.Cleanup and saves user settings.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        DownloadModule.Initialize()
        Application.Run(New MainForm)
        DownloadModule.Cleanup()
        My.Settings.Save()
    End Sub
End Module
