Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Threading
Imports Lantarel.C6.Clock
Imports Lantarel.C6.DBIL.F40
Imports Lantarel.C6.IOS.Engine
Imports Lantarel.C6.IOS.Engine.IOCore

''' <summary>
''' These tests run command XML through IOSMain against an engine built in memory from configuration
''' records.
''' </summary>
Public Class CommandTests

    ''' <summary>
    ''' These flags cover both public and non-public instance members, so the reflection calls reach
    ''' Friend and private constructors and methods.
    ''' </summary>
    Private Const Instance As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' IOSMain sets itself up from the INI file and SQL Server only (NewCore), neither of which is
    ''' here. This builds one without them: the base engine's constructor, then 034's own device and
    ''' channel classes made from configuration records, as IOSDevicesManager and IOSChannelsManager
    ''' make them from the configuration database.
    ''' </summary>
    Private Shared Function NewEngine(device As ConfigIO6Device, ParamArray channels As ConfigIO6Channel()) As IOSMain
        ' The engine is created without running any constructor. Only IOSMainCore's constructor is
        ' then run on it, so IOSMain's own INI and SQL Server setup never happens.
        Dim engine As IOSMain = DirectCast(FormatterServices.GetUninitializedObject(GetType(IOSMain)), IOSMain)
        GetType(IOSMainCore).GetConstructor({GetType(ClockIntervals)}).Invoke(engine, {New ClockIntervals(Nothing, Nothing)})
        ' Both managers need the engine as their parent before InitializeQueuesDevicesChannels can
        ' take them.
        Dim devices As New ConfigDevices(engine, device)
        Dim channelsManager As New ConfigChannels(engine, channels)
        GetType(IOSMainCore).GetMethod("InitializeQueuesDevicesChannels", Instance).Invoke(engine, {devices, channelsManager})
        Return engine
    End Function

    Private Shared Function Make(Of T)(ParamArray args As Object()) As T
        ' Creates T through a constructor that may be non-public.
        Return DirectCast(Activator.CreateInstance(GetType(T), Instance, Nothing, args, Nothing), T)
    End Function

    Private Class ConfigDevices
        Inherits IOSDevicesManagerBase
        Private ReadOnly mRecord As ConfigIO6Device
        Public Sub New(parent As IOSMain, record As ConfigIO6Device)
            MyBase.New(parent)
            mRecord = record
        End Sub
        Protected Overrides Sub LoadDefinitions()
            ' The device is keyed by DeviceID, which the tests use as Devices(1).
            Devices.Add(mRecord.DeviceID, Make(Of IOSDevice)(Parent, mRecord))
        End Sub
    End Class

    Private Class ConfigChannels
        Inherits IOSChannelsManagerBase
        Private ReadOnly mRecords As ConfigIO6Channel()
        Public Sub New(parent As IOSMain, records As ConfigIO6Channel())
            MyBase.New(parent)
            mRecords = records
        End Sub
        Protected Overrides Sub LoadDefinitions()
            For Each r As ConfigIO6Channel In mRecords
                ' Channels are keyed by ChannelID, so Channels(10101) finds the channel made from
                ' that record.
                mChannels.Add(r.ChannelID, Make(Of IOSChannel)(mParent, r))
            Next
        End Sub
    End Class

    ''' <summary>Calls the engine's Friend ProcessCommandXml; returns {responseState, replyXml}.</summary>
    Private Shared Function ProcessCommandXml(engine As IOSMain, xml As String) As String()
        ' Index 2 is the response state and index 3 the reply XML. Both are ByRef outputs that
        ' Invoke writes back into this array.
        Dim args As Object() = {"test", xml, Nothing, Nothing, Guid.NewGuid()}
        GetType(IOSMain).GetMethod("ProcessCommandXml", Instance).Invoke(engine, args)
        Return {CStr(args(2)), CStr(args(3))}
    End Function

    ''' <summary>
    ''' DeviceID 1 matches the DeviceID on every channel that Channel builds.
    ''' </summary>
    Private Shared ReadOnly Plc As New ConfigIO6Device("S1") With {.DeviceID = 1, .DeviceName = "PLC1", .DriverName = "ASGESRTP",
                                                                 .PLCType = "GEPAC", .Connection = "IP=127.0.0.1;", .WatchdogTimeout = 30}

    Private Shared Function Channel(id As Integer, address As String) As ConfigIO6Channel
        ' Each channel is one readable and writable INT at the given address, tied to device 1.
        Return New ConfigIO6Channel("S1") With {.ChannelID = id, .ChannelName = "Channel " & id, .DeviceID = 1, .HWAddress = address,
                                                .HWQty = 1, .HWDataType = "INT", .DASDataType = "INT", .RefreshRate = 10000,
                                                .HWRead = True, .HWWrite = True}
    End Function

    <Fact>
    Public Sub WriteToChannelCommandChangesTheChannelValueOnASimulatedDevice()
        Using engine As IOSMain = NewEngine(Plc, Channel(10101, "%R00001"), Channel(10102, "%R00002"))
            ' Simulation is turned on for every device (id "*"). Then the value 42 is written to
            ' the channel with ID 10101, and all data is refreshed.
            Dim result As String() = ProcessCommandXml(engine,
                "<Command action=""SetDeviceSimulationMode"" id=""*"" value=""1""/>" &
                "<Command action=""WriteToChannel"" id=""C10101"" value=""42""/>" &
                "<Command action=""RefreshAllData""/>")

            Assert.Equal("DONE", result(0))
            Assert.Contains("IOS6.AllDataRefreshed", result(1))
            Dim ch As IOSChannelCore = engine.ChannelsManager.Channels(10101)
            ' The test waits up to 5 s for a successful read of the channel before checking its
            ' value.
            Assert.True(SpinWait.SpinUntil(Function() ch.MostRecentReadSucceeded.GetValueOrDefault(), 5000))
            Assert.Equal(42D, ch.GetNumericValue())
            Assert.Equal(WatchdogState.OKSimulationMode, engine.DevicesManager.Devices(1).WatchdogState)
            ' The write went only to channel 10101, so its neighbour must not read 42.
            Assert.NotEqual(42D, engine.ChannelsManager.Channels(10102).GetNumericValue().GetValueOrDefault())
        End Using
    End Sub

    <Fact>
    Public Sub RefreshSelectedChannelsWithNoChannelsLeavesTheMessageDone()
        Using engine As IOSMain = NewEngine(Plc, Channel(10101, "%R00001"))
            ' An empty list of channels still completes with DONE.
            Assert.Equal("DONE", ProcessCommandXml(engine, "<Command action=""RefreshSelectedChannels"" value=""""/>")(0))
        End Using
    End Sub

    <Fact>
    Public Sub CommandXmlThatDoesNotParseLeavesTheStateUnset()
        Using engine As IOSMain = NewEngine(Plc, Channel(10101, "%R00001"))
            ' The element is never closed, so the XML does not parse and both outputs stay
            ' Nothing.
            Dim result As String() = ProcessCommandXml(engine, "<Command action=""WriteToChannel"" id=""C10101""")
            Assert.Null(result(0))
            Assert.Null(result(1))
        End Using
    End Sub

End Class
