''' <summary>
''' Start of the program: the splash shows while InitGlobalVars runs, then the main window runs
''' until it closes, and the settings are saved.
''' </summary>
Module Program

    Public Sub Main()
        Splash = New SplashScreen
        Splash.Show()
        Application.DoEvents()
        InitGlobalVars()
        Splash.Close()
        Application.Run(frmStartScreen.DefInstance)
        SaveGlobalVars()
    End Sub

End Module
