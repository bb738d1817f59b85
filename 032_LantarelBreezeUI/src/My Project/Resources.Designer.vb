Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property disk_yellow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("disk_yellow", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pencil2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pencil2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property media_play_green() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("media_play_green", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property breez75x_logo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("breez75x_logo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  A new facility/unit configuration file: one facility with one unit and one DAHS entry, all blank.
        '''</summary>
        Friend ReadOnly Property Breeze75FacilityInfo_BlankXML() As String
            Get
                Return ResourceManager.GetString("Breeze75FacilityInfo_BlankXML", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
