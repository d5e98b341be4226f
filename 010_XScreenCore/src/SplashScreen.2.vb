Partial Class SplashScreen

    ''' <summary>
    ''' Closes the splash on its own thread and forgets it, so later SetProgress calls only log.
    ''' </summary>
    Public Shared Sub HideSplash()
        Dim splash As SplashScreen = Globals.SplashScreen
        Globals.SplashScreen = Nothing
        If splash IsNot Nothing AndAlso Not splash.IsDisposed Then
            splash.Invoke(New HideSplashDelegate(AddressOf splash.HideSplashWorker))
        End If
    End Sub

End Class
