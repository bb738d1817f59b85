Imports Lantarel.Common.General

Namespace Lantarel.Breeze.UI
Friend Module SplashScreenFunctions

    Private mSplashScreen As SplashScreen

    Public Sub ShowSplashScreen(Optional minimumDisplayMsec As Integer = 0)
        If mSplashScreen Is Nothing Then
            mSplashScreen = New SplashScreen
        End If
        ''with the default splash screen, Show() does not work correctly w/o being followed
        ''    immediately by a refresh
        mSplashScreen.Show()
        mSplashScreen.Refresh()
        ' Zero or less leaves the timer off, so the screen closes as soon as loading is reported
        ' done.
        If minimumDisplayMsec > 0 Then
            mSplashScreen.MinimumDisplayMsec = minimumDisplayMsec
        End If
    End Sub

    Public Sub HideSplashScreen()
        If mSplashScreen IsNot Nothing Then
            mSplashScreen.AppIsDoneLoading = True
            ' Only the reference is dropped; the form closes itself once its minimum time has also
            ' passed.
            mSplashScreen = Nothing
        End If
    End Sub
End Module
End Namespace
