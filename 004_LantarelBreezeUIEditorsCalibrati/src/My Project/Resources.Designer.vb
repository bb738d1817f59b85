Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The images of the editor's tool strips and grids (blank placeholders).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Lantarel.Breeze.UI.Editors.CalibrationData.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property arrow_down_green() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_down_green", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_up_green() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_up_green", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property disk_blue() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("disk_blue", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property disk_yellow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("disk_yellow", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Error_14x14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Error_14x14", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Error_26x14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Error_26x14", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ErrorAndWarning_26x14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ErrorAndWarning_26x14", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property information2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("information2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pencil2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pencil2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property refresh() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("refresh", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property warning() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("warning", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Warning_14x14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Warning_14x14", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Warning_26x14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Warning_26x14", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
