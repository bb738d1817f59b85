Option Strict On
Option Explicit On

Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Folder of the last EDR file chosen with Browse; the default file name is put there.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PADEPDir() As String
            Get
                Return CType(Me("PADEPDir"), String)
            End Get
            Set(ByVal value As String)
                Me("PADEPDir") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Lantarel.PADEPEDRUtility.My.MySettings
            Get
                Return Global.Lantarel.PADEPEDRUtility.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
