''' <summary>
''' The start screen: the product's title and the maker's address, filled in by
''' frmZappy400.InitSplashScreen. SetScreens finds it by its Name "SplashScreen".
''' </summary>
Public Class SplashScreen
End Class
