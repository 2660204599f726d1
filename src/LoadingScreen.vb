''' <summary>
''' Splash shown while the program loads; Form1's loadRunSplash worker advances ProgressBar1 and
''' hides the form when it reaches 100.
''' </summary>
Public Class LoadingScreen

End Class
