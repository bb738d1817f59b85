Option Strict On
Option Explicit On
Option Infer Off

Imports Lantarel.C6.IOS.DataObjects

''' <summary>Encapsulates the parameters for channel simulation</summary>
Public Class IOSChannelSimulation

    ''' <summary>
    ''' Sine wave period in seconds. It is used when Period is zero or negative, and for the
    ''' name-based VMC defaults.
    ''' </summary>
    Private Const DefaultPeriod As Integer = 120

    Private mChannel As IOSChannelCore

    Protected mClockTimeAtLastUpdate As DateTime

#Region " Public Properties "

    ''' <summary>Gets or sets whether simulation is active</summary>
    Public Property SimulationIsActive() As Boolean

    ''' <summary>Gets or sets the simulation period (seconds) for simlation where an oscillating sine wave is simulated</summary>
    Public Property Period() As Integer

    ''' <summary>Gets or sets the minimum simulated value</summary>
    Public Property Min() As Decimal

    ''' <summary>Gets or sets the maximum simulated value</summary>
    Public Property Max() As Decimal

#End Region

#Region " Constructor "

    ''' <summary>Initializes an instance of this class with default simuation type.</summary>
    ''' <param name="channel">The channel to simulate</param>
    Friend Sub New(ByVal channel As IOSChannelCore)
        ' The SimulationType setter may replace Default with a type derived from the channel's
        ' attributes.
        MyClass.New(channel, IOSChannelSimulationType.Default)
    End Sub

    ''' <summary>Initializes and instance of this class and sets the simulation type</summary>
    ''' <param name="channel">The channel to simulate</param>
    ''' <param name="simulationType">Type of simulation desired</param>
    Friend Sub New(ByVal channel As IOSChannelCore, ByVal simulationType As IOSChannelSimulationType)

        mChannel = channel
        ' The type is assigned through the property, after mChannel, so the setter can
        ' override it from the channel's attributes. Writing mSimulationType directly would
        ' skip that.
        Me.SimulationType = simulationType

    End Sub

#End Region

#Region " GetUpdatedValue "

    ''' <summary>Get an updated simulated value (using current simulation parameters)</summary>
    ''' <param name="currentValue">The current scaled value, if the parameter is used by the simulation type.</param>
    Friend Function GetUpdatedValue(ByVal currentValue As Decimal) As Decimal

        Select Case SimulationType

            Case _
                    IOSChannelSimulationType.SineWave, _
                    IOSChannelSimulationType.Default_VMC_NOx, _
                    IOSChannelSimulationType.Default_VMC_SO2, _
                    IOSChannelSimulationType.Default_VMC_CO, _
                    IOSChannelSimulationType.Default_VMC_CO2, _
                    IOSChannelSimulationType.Default_VMC_O2, _
                    IOSChannelSimulationType.Default_VMC_Opacity, _
                    IOSChannelSimulationType.Default_VMC_MW
                '(2) Create values which oscillate between given min and max values.
                ' This uses the internal clock (DateTime.Now), so does not depend
                ' upon calling the method with any frequency.

                If Period <= 0 Then Period = DefaultPeriod

                ' Ticks / 1e7 is seconds since 0001-01-01, and Mod 1e6 keeps the sine argument
                ' small. With Min 25, Max 35 and Period 120, the value swings 30 ± 5 once
                ' every 120 seconds.
                GetUpdatedValue = _
                    CDec(((Max - Min) / 2) * Math.Sin(2 * Math.PI * (1 / Period) * ((DateTime.Now.Ticks / 1.0E+7) Mod 1.0E+6)) _
                    + (Min + ((Max - Min) / 2)))

            Case IOSChannelSimulationType.CurrentYYYY
                GetUpdatedValue = CDec(DateTime.Now.Year)

            Case IOSChannelSimulationType.CurrentMonth
                GetUpdatedValue = CDec(DateTime.Now.Month)

            Case IOSChannelSimulationType.CurrentDay
                GetUpdatedValue = CDec(DateTime.Now.Day)

            Case IOSChannelSimulationType.CurrentHour
                GetUpdatedValue = CDec(DateTime.Now.Hour)

            Case IOSChannelSimulationType.CurrentMinute
                GetUpdatedValue = CDec(DateTime.Now.Minute)

            Case IOSChannelSimulationType.CurrentSecond
                GetUpdatedValue = CDec(DateTime.Now.Second)

            Case IOSChannelSimulationType.CurrentMMSS
                ' At 14:07:35 this gives 7 * 100 + 35 = 735.
                GetUpdatedValue = CDec((DateTime.Now.Minute * 100) + DateTime.Now.Second)

            Case IOSChannelSimulationType.Default_Watchdog
                ' Oscillate the watchdog between 0 and 9999
                If currentValue < 9999 Then
                    ' The value steps by one per call, so its rate follows the caller's
                    ' polling. Any value of 9999 or more resets to 0.
                    GetUpdatedValue = currentValue + 1
                Else
                    GetUpdatedValue = 0
                End If

            Case IOSChannelSimulationType.Default_VMC_PC
                ' Oscillate between calibration and monitoring.
                If (currentValue < 1 OrElse currentValue > 9) AndAlso currentValue <> 13 Then
                    GetUpdatedValue = 8 'monitoring
                Else
                    GetUpdatedValue = currentValue 'hold last value
                End If

            Case IOSChannelSimulationType.Default_VMC_MC
                ' Monitoring range is "hard coded" to always be 1.
                GetUpdatedValue = currentValue

            ' Default and any unlisted type return the input unchanged.
            Case Else
                ' Cannot simulate; leave value unchanged.
                GetUpdatedValue = currentValue
        End Select
    End Function

#End Region

#Region " SimulationType "

    Private mSimulationType As IOSChannelSimulationType

    ''' <summary>Gets or sets the type of channel simulation</summary>
    Public Property SimulationType() As IOSChannelSimulationType
        Get
            Return mSimulationType
        End Get
        Set(ByVal value As IOSChannelSimulationType)
            ' The requested type is stored first, then overridden by channel attributes in
            ' this priority: watchdog, clock parts, then VMC. A channel with a watchdog or
            ' clock attribute ignores the requested type.
            mSimulationType = value
            If mChannel IsNot Nothing Then
                If mChannel.HasWatchdogAttribute Then
                    mSimulationType = IOSChannelSimulationType.Default_Watchdog
                ElseIf mChannel.HasAttribute("READYYYY") Then
                    mSimulationType = IOSChannelSimulationType.CurrentYYYY
                ElseIf mChannel.HasAttribute("READMONTH") Then
                    mSimulationType = IOSChannelSimulationType.CurrentMonth
                ElseIf mChannel.HasAttribute("READDAY") Then
                    mSimulationType = IOSChannelSimulationType.CurrentDay
                ElseIf mChannel.HasAttribute("READHOUR") Then
                    mSimulationType = IOSChannelSimulationType.CurrentHour
                ElseIf mChannel.HasAttribute("READMINUTE") Then
                    mSimulationType = IOSChannelSimulationType.CurrentMinute
                ElseIf mChannel.HasAttribute("READSECOND") Then
                    mSimulationType = IOSChannelSimulationType.CurrentSecond
                ElseIf mChannel.HasVMCAttribute Then
                    'Determine the type of VMC simulation based on the subscription address or channel name
                    If Not String.IsNullOrEmpty(mChannel.HWAddress) Then
                        ' Explicit containers have the HWAddress field 
                        If mChannel.HWAddress.StartsWith("CProcessCode", StringComparison.InvariantCultureIgnoreCase) _
                        AndAlso mChannel.HWAddress.EndsWith("CemsInfo.PC", StringComparison.InvariantCultureIgnoreCase) Then
                            ' A non-empty HWAddress takes precedence over the name. If it
                            ' matches neither pattern, the requested type stands and the name
                            ' is not examined.
                            mSimulationType = IOSChannelSimulationType.Default_VMC_PC
                        ElseIf mChannel.HWAddress.StartsWith("CEmData", StringComparison.InvariantCultureIgnoreCase) _
                        AndAlso (mChannel.HWAddress.EndsWith("CemsInfo.MC60", StringComparison.InvariantCultureIgnoreCase) _
                        OrElse mChannel.HWAddress.EndsWith("CemsInfo.MC75", StringComparison.InvariantCultureIgnoreCase)) Then
                            ' PC and MC get no Period, Min or Max, since their simulation does
                            ' not use them.
                            mSimulationType = IOSChannelSimulationType.Default_VMC_MC
                        End If
                    ElseIf Not String.IsNullOrEmpty(mChannel.ChannelName) Then
                        ' Matching is by whole, case-sensitive, space-separated token: "NOx
                        ' Stack" matches NOx, but "NOxStack" and "nox" do not.
                        Dim lNameParts As String() = mChannel.ChannelName.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                        If lNameParts.Contains("Opacity") Then
                            ' Name-based matches overwrite Period, Min and Max, so custom
                            ' values must be set after SimulationType.
                            mSimulationType = IOSChannelSimulationType.Default_VMC_Opacity
                            Me.Period = DefaultPeriod
                            Me.Min = 2
                            Me.Max = 4
                        ElseIf lNameParts.Contains("NOx") Then
                            mSimulationType = IOSChannelSimulationType.Default_VMC_NOx
                            Me.Period = DefaultPeriod
                            Me.Min = 25
                            Me.Max = 35
                        ElseIf lNameParts.Contains("SO2") Then
                            mSimulationType = IOSChannelSimulationType.Default_VMC_SO2
                            Me.Period = DefaultPeriod
                            Me.Min = 30
                            Me.Max = 40
                        ElseIf lNameParts.Contains("CO2") Then
                            ' CO2 is tested before CO and O2, so a name holding several of
                            ' these tokens takes the first match in this order.
                            mSimulationType = IOSChannelSimulationType.Default_VMC_CO2
                            Me.Period = DefaultPeriod
                            Me.Min = 5.2D
                            Me.Max = 5.5D
                        ElseIf lNameParts.Contains("CO") Then
                            mSimulationType = IOSChannelSimulationType.Default_VMC_CO
                            Me.Period = DefaultPeriod
                            Me.Min = 4
                            Me.Max = 7
                        ElseIf lNameParts.Contains("O2") Then
                            mSimulationType = IOSChannelSimulationType.Default_VMC_O2
                            Me.Period = DefaultPeriod
                            Me.Min = 14.5D
                            Me.Max = 14.8D
                        ElseIf lNameParts.Contains("Megawatts") _
                        OrElse lNameParts.Contains("Megawatt") _
                        OrElse lNameParts.Contains("MW") Then
                            mSimulationType = IOSChannelSimulationType.Default_VMC_MW
                            Me.Period = DefaultPeriod
                            Me.Min = 55
                            Me.Max = 57
                        End If
                    End If
                End If
            End If
        End Set
    End Property

#End Region

End Class
