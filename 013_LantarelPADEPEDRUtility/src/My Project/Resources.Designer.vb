Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly-typed resources. The module's members are reached both as My.Resources.X and as
    '''  My.Resources.Resources.X.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Lantarel.PADEPEDRUtility.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property splashscreen_310x140_256color() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("splashscreen_310x140_256color"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property media_play_green() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("media_play_green"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
