''' <summary>
''' A splash window with the program's default caption, centred on the screen.
''' </summary>
Public Class SplashScreen
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Text = DEFAULT_FORM_CAPTION
        StartPosition = FormStartPosition.CenterScreen
    End Sub

End Class
