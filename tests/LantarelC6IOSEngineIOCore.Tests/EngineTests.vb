Imports System.Threading
Imports Lantarel.C6.Clock
Imports Lantarel.C6.Messages
Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.IOS.Engine.IOCore

''' <summary>
''' Engine behaviour is tested in-process. TestEngine is fed device and channel definitions from
''' memory instead of from the config database.
''' </summary>
Public Class EngineTests

    ''' <summary>
    ''' An engine with one GE PLC (device 1, driver ASGESRTP, at this machine) and the given
    ''' channels ("id;address;data type[;attributes]"), loaded the way the service loads its configuration.
    ''' </summary>
    Private Class TestEngine
        Inherits IOSMainCore
        Public Sub New(ParamArray channelDefs As String())
            ' Both ClockIntervals arguments are Nothing, so no clock settings come from
            ' configuration.
            MyBase.New(New ClockIntervals(Nothing, Nothing))
            ' The two managers override LoadDefinitions, which is where the definitions come from.
            ' Channels refer to device 1, so TestDevices must supply that ID.
            InitializeQueuesDevicesChannels(New TestDevices(Me), New TestChannels(Me, channelDefs))
        End Sub
        Public ReadOnly Property Device As TestDevice
            Get
                ' The cast holds because TestDevices adds nothing but one TestDevice under key 1.
                Return DirectCast(DevicesManager.Devices(1), TestDevice)
            End Get
        End Property
        Public Function Channel(id As Integer) As IOSChannelCore
            Return ChannelsManager.Channels(id)
        End Function
        Public Function QueueDone(name As String, Optional count As Integer = 1) As Boolean
            ' True once any queue with this name, such as "Device01:Write", has at least count
            ' successful IO completions. The default of 1 waits for the first one.
            Return QueuesManager.Queues.Any(Function(q) q.QueueName = name AndAlso q.CompleteCountIOSuccessCount >= count)
        End Function
    End Class

    Private Class TestDevice
        Inherits IOSDeviceCore
        Public ReadOnly Alarms As New List(Of String)
        Public Sub New(parent As IOSMainCore)
            MyBase.New(parent, 1, "PLC1", "ASGESRTP", "GEPAC", "IP=127.0.0.1;", 30)
            ' Collects the text of each comm-fault alarm so tests can wait on Alarms.Count and
            ' check the wording.
            AddHandler NewCommFaultAlarm, Sub(s, e) Alarms.Add(e.Message)
        End Sub
    End Class

    Private Class TestDevices
        Inherits IOSDevicesManagerBase
        Public Sub New(parent As IOSMainCore)
            MyBase.New(parent)
        End Sub
        Protected Overrides Sub LoadDefinitions()
            Devices.Add(1, New TestDevice(Parent))
        End Sub
    End Class

    Private Class TestChannels
        Inherits IOSChannelsManagerBase
        Private ReadOnly mDefs As String()
        Public Sub New(parent As IOSMainCore, defs As String())
            MyBase.New(parent)
            mDefs = defs
        End Sub
        Protected Overrides Sub LoadDefinitions()
            For Each d As String In mDefs
                Dim f As String() = d.Split(";"c)
                ' Each definition is split on ';'. For example, "10201;%R00201;INT;READHOUR" gives
                ' ID 10201, address %R00201, type INT and attributes READHOUR. Without a fourth
                ' part, ElementAtOrDefault passes Nothing, and a non-numeric ID makes CInt throw.
                Channels.Add(CInt(f(0)), New TestChannel(mParent, CInt(f(0)), f(1), f(2), f.ElementAtOrDefault(3)))
            Next
        End Sub
    End Class

    Private Class TestChannel
        Inherits IOSChannelCore
        Public Sub New(parent As IOSMainCore, id As Integer, address As String, dataType As String, Optional attributes As String = Nothing, Optional bit As Integer? = Nothing)
            ' The name is "Channel " plus the ID, and the data type is passed twice. Every other
            ' argument apart from address, bit and attributes is fixed, so test channels differ
            ' only in those.
            MyBase.New(parent, id, "Channel " & id, 1, address, 1, bit, dataType, dataType, 10000, True, True,
                       attributes, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Sub
    End Class

    Private Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 5) As Boolean
        ' WaitFor checks the condition before the deadline, so a condition that is already true
        ' returns True at once. Otherwise it polls every 20 ms until the given number of seconds
        ' has passed.
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > until Then Return False
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    <Fact>
    Public Sub SimulatedDeviceReadsBackTheValueWrittenToItsChannel()
        Using e As New TestEngine("10101;%R00001;INT")
            e.Device.SetSimulate(True)
            ' Writing to channel 10101 succeeds, while the unknown channel 99999 makes
            ' WriteToChannel return False instead of throwing.
            Assert.True(e.WriteToChannel("test", 10101, "42"))
            Assert.False(e.WriteToChannel("test", 99999, "1"))
            ' ReadAll only starts the reads. The result arrives later, which is why the next line
            ' waits.
            e.ReadAll("test", IOSMainCore.ReadAllOption.AllData)

            ' MostRecentReadSucceeded stays Nothing until the first read finishes. HasValue
            ' therefore marks completion whether the read succeeded or failed.
            Assert.True(WaitFor(Function() e.Channel(10101).MostRecentReadSucceeded.HasValue))
            Assert.True(e.Channel(10101).MostRecentReadSucceeded.Value)
            Assert.Equal(42D, e.Channel(10101).GetNumericValue())
            Assert.Equal(WatchdogState.OKSimulationMode, e.Device.WatchdogState)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceThatDoesNotAnswerReportsACommFault()
        Using e As New TestEngine("10101;%R00001;INT")
            e.ReadAll("test", IOSMainCore.ReadAllOption.AllData)

            Assert.True(WaitFor(Function() e.Device.WatchdogStatusIsCommFault))
            Assert.Equal(WatchdogState.ReadAttemptsFailed, e.Device.WatchdogState)
            Assert.False(e.Channel(10101).MostRecentReadSucceeded.Value)
            ' The lost-communication alarm follows at the latest with the next 5-second watchdog check.
            Assert.True(WaitFor(Function() e.Device.Alarms.Count > 0, 8))
            Assert.Contains("Lost communication to device 'PLC1'", e.Device.Alarms(0))
        End Using
    End Sub

    <Fact>
    Public Sub DriverSimulationModeCarriesAWriteAndAReadThroughTheDriverQueues()
        Using e As New TestEngine("10101;%R00001;INT")
            ' Simulation is set in the ASComm layer rather than on the device, so the write and
            ' the read still pass through the "Device01:Write" and "Device01:Read" queues.
            e.ASCommManager.SetSimulationModeForAllASCommDevices(True)
            Assert.True(e.WriteToChannel("test", 10101, "17"))
            ' The write must complete before ReadAll. Otherwise the read could return the
            ' register's value from before the write instead of 17.
            Assert.True(WaitFor(Function() e.QueueDone("Device01:Write")))
            e.ReadAll("test", IOSMainCore.ReadAllOption.AllData)

            Assert.True(WaitFor(Function() e.QueueDone("Device01:Read")))
            Assert.Equal(17D, e.Channel(10101).GetNumericValue())
            Assert.False(e.Device.WatchdogStatusIsCommFault)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceClockIsEstimatedFromItsClockChannels()
        Using e As New TestEngine("10201;%R00201;INT;READHOUR", "10202;%R00202;INT;READMINUTE", "10203;%R00203;INT;READSECOND")
            e.ASCommManager.SetSimulationModeForAllASCommDevices(True)
            ' The 2-hour offset never crosses midnight, because only hour, minute and second are
            ' written. At 14:xx it gives 12:xx, and at 01:xx it gives 03:xx.
            Dim offset As Integer = If(Date.Now.Hour >= 2, -2, 2)
            Dim deviceTime As Date = Date.Now.AddHours(offset)
            e.WriteToChannel("test", 10201, deviceTime.Hour.ToString())
            e.WriteToChannel("test", 10202, deviceTime.Minute.ToString())
            e.WriteToChannel("test", 10203, deviceTime.Second.ToString())
            ' Waits for all three clock writes (count 3) to complete before reading them back.
            Assert.True(WaitFor(Function() e.QueueDone("Device01:Write", 3)))
            e.ReadAll("test", IOSMainCore.ReadAllOption.AllData)

            ' The clock channels are checked every 5 seconds; from then on the estimate runs with the device.
            Assert.True(WaitFor(Function() Math.Abs((e.Device.EstimatedClock - Date.Now.AddHours(offset)).TotalSeconds) < 15, 12))
        End Using
    End Sub

    <Fact>
    Public Sub ChannelDataTypesAreKnownByEverySpellingAndUnknownOnesAreRefused()
        ' Name lookup accepts "SinglePrecision" for Float and lower-case "dint" for DINT. A
        ' numeric string such as "4" gives None rather than being treated as an ID.
        Assert.Equal(HardwareDataTypeID.Float, HardwareDataTypeFunctions.GetHardwareDataTypeIDForName("SinglePrecision"))
        Assert.Equal(HardwareDataTypeID.DINT, HardwareDataTypeFunctions.GetHardwareDataTypeIDForName("dint"))
        Assert.Equal(HardwareDataTypeID.None, HardwareDataTypeFunctions.GetHardwareDataTypeIDForName("4"))
        Using e As New TestEngine()
            ' "REAL64" is not a known name, so the channel constructor throws
            ' SimpleMessageException instead of building a channel.
            Assert.Throws(Of SimpleMessageException)(Function() New TestChannel(e, 10102, "%R00002", "REAL64"))
        End Using
    End Sub

    <Fact>
    Public Sub ChannelOnABitOfAWordIsNotWrittenAsTheWholeWord()
        Using e As New TestEngine("10101;%R00001;INT")
            ' Bit 3 of the register is given. Writing "1" to this channel must return False rather
            ' than overwrite the whole word.
            Assert.False(New TestChannel(e, 10102, "%R00002", "INT", Nothing, 3).Write("test", "1", False))
        End Using
    End Sub

    <Fact>
    Public Sub ElementOfASymbolicBlockIsFoundAtItsPlace()
        Dim arrayIndex, memberIndex As Integer
        ' With "Tags[2]" as the first name, "Tags" as the second and a count of 5, the call
        ' succeeds and returns arrayIndex 2.
        Assert.True(AddressMethodsAIMN.GetAIMN("GEPAC", "Tags[2]", "Tags", 5, HardwareDataTypeID.INT, arrayIndex, memberIndex))
        Assert.Equal(2, arrayIndex)
        ' With the bracketed name on the other side and a count of 2, the element is not found and
        ' the call returns False.
        Assert.False(AddressMethodsAIMN.GetAIMN("GEPAC", "Tags", "Tags[3]", 2, HardwareDataTypeID.INT, arrayIndex, memberIndex))
    End Sub

    <Fact>
    Public Sub WatchdogChannelTogglingBetweenZeroAndOneKeepsTheDeviceFromFreezing()
        Using e As New TestEngine("10101;%R00001;INT;WATCHDOG")
            e.ASCommManager.SetSimulationModeForAllASCommDevices(True)
            e.WriteToChannel("test", 10101, "1")
            Assert.True(WaitFor(Function() e.QueueDone("Device01:Write")))
            ' The device is judged on its watchdog channel every 5 s; it freezes after 30 s without a change.
            Dim value As Integer = 1
            ' 50 s is longer than the 30 s freeze limit. Each pass reads, waits 3 s, then writes
            ' the opposite value (1 - value turns 1 into 0 and back), so every 5-second check sees
            ' a change.
            Dim until As Date = Date.Now.AddSeconds(50)
            Do While Date.Now < until
                e.ReadAll("test", IOSMainCore.ReadAllOption.AllData)
                Thread.Sleep(3000)
                value = 1 - value
                e.WriteToChannel("test", 10101, value.ToString())
            Loop
            ' Only Frozen is excluded, because the test checks that toggling prevents freezing and
            ' asserts no other watchdog state.
            Assert.NotEqual(WatchdogState.Frozen, e.Device.WatchdogState)
        End Using
    End Sub

End Class
