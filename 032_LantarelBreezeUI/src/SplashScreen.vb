' Shows a splash form that closes only after two things have happened: the loading code has set
' AppIsDoneLoading, and the minimum display time has run out. Setting MinimumDisplayMsec clears
' the expired flag and starts MinDisplayTimer, and its Tick sets the flag again. Whichever of the
' setter or the Tick comes second closes the form, and a double-click closes it at once. On load,
' the title comes from the installer info, then the assembly title, then the assembly file name.
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.UI
Public NotInheritable Class SplashScreen

    Private mAppIsDoneLoading As Boolean = False
    ''' <summary>
    ''' Starts True, so if MinimumDisplayMsec is never set, setting AppIsDoneLoading closes the form
    ''' straight away.
    ''' </summary>
    Private mMinTimeHasExpired As Boolean = True

    Public Property AppIsDoneLoading As Boolean
        Get
            Return mAppIsDoneLoading
        End Get
        Set(value As Boolean)
            mAppIsDoneLoading = value
            If mAppIsDoneLoading = True AndAlso mMinTimeHasExpired = True Then
                Me.Close()
            End If
        End Set
    End Property

    Public Property MinimumDisplayMsec As Integer
        Get
            Return MinDisplayTimer.Interval
        End Get
        Set(value As Integer)
            ' The flag is cleared before the timer starts. For example, with 2000 ms set and
            ' loading done at 500 ms, the setter sees the flag still False and keeps the form
            ' open, and the Tick at 2000 ms closes it.
            mMinTimeHasExpired = False
            MinDisplayTimer.Interval = value
            MinDisplayTimer.Enabled = True
        End Set
    End Property

    Private Sub SplashScreen_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        Me.Close()
    End Sub

    Private Sub SplashScreen_Load(sender As Object, e As EventArgs) Handles Me.Load
        'use the installer info if available
        Dim InstallerInfo As New WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.breeze)

        'set the product name if we have a valid reply from the installer
        Me.ApplicationTitle.Text = InstallerInfo.InstalledProductName

        'otherwise use the project info
        If String.IsNullOrEmpty(Me.ApplicationTitle.Text) Then
            'Application title
            ' If the application title is missing, use the application name, without the extension
            If Not String.IsNullOrEmpty(My.Application.Info.Title) Then
                Me.ApplicationTitle.Text = My.Application.Info.Title
            Else
                Me.ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
            End If
        End If

        Me.Copyright.Text = My.Application.Info.Copyright
    End Sub

    Private Sub MinDisplayTimer_Tick(ByVal sender As Object, _
                                  ByVal e As EventArgs) Handles MinDisplayTimer.Tick
        mMinTimeHasExpired = True
        If mAppIsDoneLoading = True AndAlso mMinTimeHasExpired = True Then
            Me.Close()
        End If

    End Sub

End Class
End Namespace
