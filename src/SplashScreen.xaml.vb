''' <summary>
''' Code-behind class paired with the SplashScreen markup; it adds no code here.
''' </summary>
Public Class SplashScreen

End Class
