Option Strict On
Option Explicit On

Namespace Lantarel.Breeze.UI.Properties

    ''' <summary>
    ''' The user settings of the Breeze program that the VB part reads. The program's C# start
    ''' (Program.cs) keeps them, and IsUpgraded, in its Properties.Settings1; this class has that
    ''' class's full name, so both read and write one section of the program's user.config: a value
    ''' set through one is read through the other. My.Settings is this class's Default.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend NotInheritable Class Settings1
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As Settings1 = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New Settings1), Settings1)

#Region "My.Settings Auto-Save Functionality"
        ' The program has no VB application framework, whose shutdown would save My.Settings: they
        ' are saved when the program's message loop ends.
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            defaultInstance.Save()
        End Sub
#End Region

        Public Shared ReadOnly Property [Default]() As Settings1
            Get
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler Global.System.Windows.Forms.Application.ApplicationExit, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property FacilityFile() As String
            Get
                Return CType(Me("FacilityFile"), String)
            End Get
            Set(ByVal value As String)
                Me("FacilityFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()> _
        Public Property SelectedQuarter() As Date
            Get
                Return CType(Me("SelectedQuarter"), Date)
            End Get
            Set(ByVal value As Date)
                Me("SelectedQuarter") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property SelectedORIS() As Integer
            Get
                Return CType(Me("SelectedORIS"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SelectedORIS") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SelectedUnit() As String
            Get
                Return CType(Me("SelectedUnit"), String)
            End Get
            Set(ByVal value As String)
                Me("SelectedUnit") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    ''' <summary>
    ''' The name the forms bind to (Global.My.MySettings.Default).
    ''' </summary>
    Friend NotInheritable Class MySettings
        Public Shared ReadOnly Property [Default]() As Global.Lantarel.Breeze.UI.Properties.Settings1
            Get
                Return Global.Lantarel.Breeze.UI.Properties.Settings1.Default
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.Lantarel.Breeze.UI.Properties.Settings1
            Get
                Return Global.Lantarel.Breeze.UI.Properties.Settings1.Default
            End Get
        End Property
    End Module
End Namespace
