Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property C4ConfigDB() As String
            Get
                Return CType(Me("C4ConfigDB"),String)
            End Get
            Set
                Me("C4ConfigDB") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=SQLNCLI11; Server=(local)\MSSQLSERVER; Database=Cedar5Config; Trusted_Connectio"& _ 
            "n=yes; Connect Timeout=15; DataTypeCompatibility=80")>  _
        Public Property C5ConfigDB() As String
            Get
                Return CType(Me("C5ConfigDB"),String)
            End Get
            Set
                Me("C5ConfigDB") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=SQLNCLI11; Server=(local)\MSSQLSERVER; Database=Cedar5Data; Trusted_Connection"& _ 
            "=yes; Connect Timeout=15; DataTypeCompatibility=80")>  _
        Public Property C5DataDB() As String
            Get
                Return CType(Me("C5DataDB"),String)
            End Get
            Set
                Me("C5DataDB") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property EmissionsXMLFile() As String
            Get
                Return CType(Me("EmissionsXMLFile"),String)
            End Get
            Set
                Me("EmissionsXMLFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UnitID() As String
            Get
                Return CType(Me("UnitID"),String)
            End Get
            Set
                Me("UnitID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-602-3-00-00")>  _
        Public Property UnitLoadPID() As String
            Get
                Return CType(Me("UnitLoadPID"),String)
            End Get
            Set
                Me("UnitLoadPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-430-3-60-00")>  _
        Public Property UnitOpTimePID() As String
            Get
                Return CType(Me("UnitOpTimePID"),String)
            End Get
            Set
                Me("UnitOpTimePID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-120-3-75-00")>  _
        Public Property SO2PID() As String
            Get
                Return CType(Me("SO2PID"),String)
            End Get
            Set
                Me("SO2PID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-100-3-75-00")>  _
        Public Property NOxPID() As String
            Get
                Return CType(Me("NOxPID"),String)
            End Get
            Set
                Me("NOxPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-230-3-75-00")>  _
        Public Property CO2PID() As String
            Get
                Return CType(Me("CO2PID"),String)
            End Get
            Set
                Me("CO2PID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-240-3-75-00")>  _
        Public Property O2DryPID() As String
            Get
                Return CType(Me("O2DryPID"),String)
            End Get
            Set
                Me("O2DryPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-245-3-75-00")>  _
        Public Property O2WetPID() As String
            Get
                Return CType(Me("O2WetPID"),String)
            End Get
            Set
                Me("O2WetPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MoisturePID() As String
            Get
                Return CType(Me("MoisturePID"),String)
            End Get
            Set
                Me("MoisturePID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-260-3-75-00")>  _
        Public Property StackFlowPID() As String
            Get
                Return CType(Me("StackFlowPID"),String)
            End Get
            Set
                Me("StackFlowPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("PNG")>  _
        Public Property ADFuel() As String
            Get
                Return CType(Me("ADFuel"),String)
            End Get
            Set
                Me("ADFuel") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-405-3-00-00")>  _
        Public Property ADFuelOpTimePID() As String
            Get
                Return CType(Me("ADFuelOpTimePID"),String)
            End Get
            Set
                Me("ADFuelOpTimePID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-404-3-00-00")>  _
        Public Property ADFuelVolFlowPID() As String
            Get
                Return CType(Me("ADFuelVolFlowPID"),String)
            End Get
            Set
                Me("ADFuelVolFlowPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-400-3-00-00")>  _
        Public Property ADFuelMassFlowPID() As String
            Get
                Return CType(Me("ADFuelMassFlowPID"),String)
            End Get
            Set
                Me("ADFuelMassFlowPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0-440-3-00-00")>  _
        Public Property ADFuelGCVPID() As String
            Get
                Return CType(Me("ADFuelGCVPID"),String)
            End Get
            Set
                Me("ADFuelGCVPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0-512-3-00-00")>  _
        Public Property ADFuelDensityPID() As String
            Get
                Return CType(Me("ADFuelDensityPID"),String)
            End Get
            Set
                Me("ADFuelDensityPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property StackFlowMultiplier() As String
            Get
                Return CType(Me("StackFlowMultiplier"),String)
            End Get
            Set
                Me("StackFlowMultiplier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property ADFuelVolFlowMultiplier() As String
            Get
                Return CType(Me("ADFuelVolFlowMultiplier"),String)
            End Get
            Set
                Me("ADFuelVolFlowMultiplier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property ADFuelMassFlowMultiplier() As String
            Get
                Return CType(Me("ADFuelMassFlowMultiplier"),String)
            End Get
            Set
                Me("ADFuelMassFlowMultiplier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute(".01")>  _
        Public Property ADFuelGCVMultiplier() As String
            Get
                Return CType(Me("ADFuelGCVMultiplier"),String)
            End Get
            Set
                Me("ADFuelGCVMultiplier") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("110")>  _
        Public Property Cal1CID() As String
            Get
                Return CType(Me("Cal1CID"),String)
            End Get
            Set
                Me("Cal1CID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("L")>  _
        Public Property Cal1Span() As String
            Get
                Return CType(Me("Cal1Span"),String)
            End Get
            Set
                Me("Cal1Span") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-100-8-75-00")>  _
        Public Property Cal1ZeroPID() As String
            Get
                Return CType(Me("Cal1ZeroPID"),String)
            End Get
            Set
                Me("Cal1ZeroPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-100-8-75-01")>  _
        Public Property Cal1UpscalePID() As String
            Get
                Return CType(Me("Cal1UpscalePID"),String)
            End Get
            Set
                Me("Cal1UpscalePID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LOW")>  _
        Public Property Cal1InstSpan() As String
            Get
                Return CType(Me("Cal1InstSpan"),String)
            End Get
            Set
                Me("Cal1InstSpan") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property Cal1AllowableDrift() As String
            Get
                Return CType(Me("Cal1AllowableDrift"),String)
            End Get
            Set
                Me("Cal1AllowableDrift") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("110")>  _
        Public Property Cal2CID() As String
            Get
                Return CType(Me("Cal2CID"),String)
            End Get
            Set
                Me("Cal2CID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("H")>  _
        Public Property Cal2Span() As String
            Get
                Return CType(Me("Cal2Span"),String)
            End Get
            Set
                Me("Cal2Span") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-100-8-75-10")>  _
        Public Property Cal2ZeroPID() As String
            Get
                Return CType(Me("Cal2ZeroPID"),String)
            End Get
            Set
                Me("Cal2ZeroPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-100-8-75-11")>  _
        Public Property Cal2UpscalePID() As String
            Get
                Return CType(Me("Cal2UpscalePID"),String)
            End Get
            Set
                Me("Cal2UpscalePID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HIGH")>  _
        Public Property Cal2InstSpan() As String
            Get
                Return CType(Me("Cal2InstSpan"),String)
            End Get
            Set
                Me("Cal2InstSpan") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property Cal2AllowableDrift() As String
            Get
                Return CType(Me("Cal2AllowableDrift"),String)
            End Get
            Set
                Me("Cal2AllowableDrift") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("120")>  _
        Public Property Cal3CID() As String
            Get
                Return CType(Me("Cal3CID"),String)
            End Get
            Set
                Me("Cal3CID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("H")>  _
        Public Property Cal3Span() As String
            Get
                Return CType(Me("Cal3Span"),String)
            End Get
            Set
                Me("Cal3Span") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-240-8-75-00")>  _
        Public Property Cal3ZeroPID() As String
            Get
                Return CType(Me("Cal3ZeroPID"),String)
            End Get
            Set
                Me("Cal3ZeroPID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1-240-8-75-01")>  _
        Public Property Cal3UpscalePID() As String
            Get
                Return CType(Me("Cal3UpscalePID"),String)
            End Get
            Set
                Me("Cal3UpscalePID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("SINGLE")>  _
        Public Property Cal3InstSpan() As String
            Get
                Return CType(Me("Cal3InstSpan"),String)
            End Get
            Set
                Me("Cal3InstSpan") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property Cal3AllowableDrift() As String
            Get
                Return CType(Me("Cal3AllowableDrift"),String)
            End Get
            Set
                Me("Cal3AllowableDrift") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property O2DryEnabled() As Boolean
            Get
                Return CType(Me("O2DryEnabled"),Boolean)
            End Get
            Set
                Me("O2DryEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property O2WetEnabled() As Boolean
            Get
                Return CType(Me("O2WetEnabled"),Boolean)
            End Get
            Set
                Me("O2WetEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CO2Enabled() As Boolean
            Get
                Return CType(Me("CO2Enabled"),Boolean)
            End Get
            Set
                Me("CO2Enabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property NOxEnabled() As Boolean
            Get
                Return CType(Me("NOxEnabled"),Boolean)
            End Get
            Set
                Me("NOxEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SO2Enabled() As Boolean
            Get
                Return CType(Me("SO2Enabled"),Boolean)
            End Get
            Set
                Me("SO2Enabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property UnitOpTimeEnabled() As Boolean
            Get
                Return CType(Me("UnitOpTimeEnabled"),Boolean)
            End Get
            Set
                Me("UnitOpTimeEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property UnitLoadEnabled() As Boolean
            Get
                Return CType(Me("UnitLoadEnabled"),Boolean)
            End Get
            Set
                Me("UnitLoadEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Cal3Enabled() As Boolean
            Get
                Return CType(Me("Cal3Enabled"),Boolean)
            End Get
            Set
                Me("Cal3Enabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Cal2Enabled() As Boolean
            Get
                Return CType(Me("Cal2Enabled"),Boolean)
            End Get
            Set
                Me("Cal2Enabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Cal1Enabled() As Boolean
            Get
                Return CType(Me("Cal1Enabled"),Boolean)
            End Get
            Set
                Me("Cal1Enabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MoistureEnabled() As Boolean
            Get
                Return CType(Me("MoistureEnabled"),Boolean)
            End Get
            Set
                Me("MoistureEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property StackFlowEnabled() As Boolean
            Get
                Return CType(Me("StackFlowEnabled"),Boolean)
            End Get
            Set
                Me("StackFlowEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ADFuelOpTimeEnabled() As Boolean
            Get
                Return CType(Me("ADFuelOpTimeEnabled"),Boolean)
            End Get
            Set
                Me("ADFuelOpTimeEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ADFuelVolFlowEnabled() As Boolean
            Get
                Return CType(Me("ADFuelVolFlowEnabled"),Boolean)
            End Get
            Set
                Me("ADFuelVolFlowEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ADFuelMassFlowEnabled() As Boolean
            Get
                Return CType(Me("ADFuelMassFlowEnabled"),Boolean)
            End Get
            Set
                Me("ADFuelMassFlowEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ADFuelGCVEnabled() As Boolean
            Get
                Return CType(Me("ADFuelGCVEnabled"),Boolean)
            End Get
            Set
                Me("ADFuelGCVEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ADFuelDensityEnabled() As Boolean
            Get
                Return CType(Me("ADFuelDensityEnabled"),Boolean)
            End Get
            Set
                Me("ADFuelDensityEnabled") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsUpgraded() As Boolean
            Get
                Return CType(Me("IsUpgraded"),Boolean)
            End Get
            Set
                Me("IsUpgraded") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-6")>  _
        Public Property Cal1C5MinutesToAdd() As String
            Get
                Return CType(Me("Cal1C5MinutesToAdd"),String)
            End Get
            Set
                Me("Cal1C5MinutesToAdd") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-6")>  _
        Public Property Cal2C5MinutesToAdd() As String
            Get
                Return CType(Me("Cal2C5MinutesToAdd"),String)
            End Get
            Set
                Me("Cal2C5MinutesToAdd") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-16")>  _
        Public Property Cal3C5MinutesToAdd() As String
            Get
                Return CType(Me("Cal3C5MinutesToAdd"),String)
            End Get
            Set
                Me("Cal3C5MinutesToAdd") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property C4DataDB() As String
            Get
                Return CType(Me("C4DataDB"),String)
            End Get
            Set
                Me("C4DataDB") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property C4UserDB() As String
            Get
                Return CType(Me("C4UserDB"),String)
            End Get
            Set
                Me("C4UserDB") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Server=(local)\MSSQLSERVER; Database=Cedar5Data; Trusted_Connection=yes; Connect Timeou"& _ 
            "t=15")>  _
        Public Property C5DataDBDotNet() As String
            Get
                Return CType(Me("C5DataDBDotNet"),String)
            End Get
            Set
                Me("C5DataDBDotNet") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property C5SiteID() As String
            Get
                Return CType(Me("C5SiteID"),String)
            End Get
            Set
                Me("C5SiteID") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Lantarel.Breeze.UI.Tools.XMLToCedarLoader.My.MySettings
            Get
                Return Global.Lantarel.Breeze.UI.Tools.XMLToCedarLoader.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
