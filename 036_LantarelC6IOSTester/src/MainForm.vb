' Runs a Windows Forms test harness for the IO engine. On load it subscribes to engine messages,
' runs the unit test suites, creates the IOSMain instance and collects the ChannelRow controls
' nested on the form. A timer then refreshes each collected row from the engine. Checkbox and
' button handlers push simulation settings and channel writes to the engine, mostly on new threads
' so the UI thread does not wait on devices. Messages raised on any thread are marshaled back
' through Invoke before they reach the message window, and every handler that uses the engine
' first checks that it was created.
Imports Lantarel.C6.IOS.Engine
Imports Lantarel.C6.IOS.DataObjects
Imports System.Threading
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Diagnostics
Imports Lantarel.C6.IOS.Engine.IOCore
Imports Lantarel.C6.Messages


Public Class MainForm
   #Region "Private vars"
   ''' <summary>
   ''' Created in Form1_Load and left Nothing if its constructor throws, which is why each handler
   ''' tests it before use.
   ''' </summary>
   Private mIOS As Engine.IOSMain

   Private Class ThreadArg
      Public Property MyString As String
   End Class

   ''' <summary>
   ''' Filled once on load by FindChannelRowControls, then walked by the timer on every tick.
   ''' </summary>
   Private mChannelRows As IList(Of ChannelRow)

   ''' <summary>
   ''' Created with the form; both RaiseMsg overloads, ClearMsgWindow and ShowMsgWindow all act on
   ''' this one window.
   ''' </summary>
   Private mMsgWindow As New MessageWindow

   #End Region

   ''' <summary>
   ''' The engine is disposed on a new thread that is started and not joined, so disposing the form
   ''' does not wait for it.
   ''' </summary>
   Private Sub MainForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
      If Not mIOS Is Nothing Then
         Dim workerThread As New Thread(Sub()
                                           mIOS.Dispose()
                                        End Sub)
         workerThread.Start()
      End If

      ' MessageRaising.LantarelMessage is subscribed through the class name, so this handler
      ' must be removed, or messages would keep reaching a disposed form.
      RemoveHandler MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler
   End Sub

   ''' <summary>
   ''' The message subscription comes first so that failures in the unit tests or in engine creation
   ''' already reach the message window; channel rows are collected last, after the engine exists or
   ''' has failed.
   ''' </summary>
   Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      AddHandler MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler

      Dim MinimumAvailableThreads As Integer = 0
      Dim MinimumAsynchronousThreads As Integer = 0

      Try
         ' Reads the pool's minimum worker and I/O thread counts and sets them as its maximum; any
         ' exception from either call is swallowed.
         ThreadPool.GetMinThreads(MinimumAvailableThreads, MinimumAsynchronousThreads)
         ThreadPool.SetMaxThreads(MinimumAvailableThreads, MinimumAsynchronousThreads)
      Catch err As Exception

      End Try

      Try
         ' A failing unit test is reported, and startup then goes on to create the engine.
         UnitTests.RunUnitTests()
         DataObjects.UnitTests.RunUnitTests()
         Engine.UnitTests.RunUnitTests()
      Catch ex As Exception
         MessageRaising.RaiseMessage(SeverityLevel.Error, "MainForm", "Unit tests failed.", ex)
         MsgBox("Unit tests failed: " & ex.Message, MsgBoxStyle.Critical)
      End Try

      Try
         ' If the constructor throws, mIOS stays Nothing and the engine-dependent handlers return
         ' early.
         mIOS = New IOSMain("")
      Catch err As Exception
         MessageRaising.RaiseMessage(SeverityLevel.Error, "MainForm", "Error setting up IOS Engine.", err)
         MsgBox("Error setting up IOS Engine.")
      End Try

      mChannelRows = New List(Of ChannelRow)()
      FindChannelRowControls(mChannelRows, Me.Controls)
   End Sub

   ''' <summary>
   ''' Walks the control tree depth first: a ChannelRow is recorded and its WriteToChannel event
   ''' wired to ChannelRow_WriteToChannel_Handler, and its own children are not searched; any other
   ''' control with children is searched recursively.
   ''' </summary>
   Private Sub FindChannelRowControls(channelRows As IList(Of ChannelRow), controls As IEnumerable)
      For Each ctrl As Control In controls
         If TypeOf ctrl Is ChannelRow Then
            Dim foundRow As ChannelRow = CType(ctrl, ChannelRow)
            mChannelRows.Add(foundRow)
            AddHandler foundRow.WriteToChannel, AddressOf ChannelRow_WriteToChannel_Handler
         ElseIf ctrl.Controls IsNot Nothing AndAlso ctrl.Controls.Count <> 0 Then
            FindChannelRowControls(channelRows, ctrl.Controls)
         End If
      Next
   End Sub

   ''' <summary>
   ''' Delegate types that match the two RaiseMsg overloads, so each overload can call itself again
   ''' on the UI thread.
   ''' </summary>
   Private Delegate Sub RaiseMsgCallback1(ByVal msg As String)
   Private Delegate Sub RaiseMsgCallback2(ByVal msg As String, ByVal textColor As Color)

   ''' <summary>
   ''' When called off the UI thread it calls itself through Invoke, which blocks the caller until
   ''' the UI thread has added the entry.
   ''' </summary>
   Public Sub RaiseMsg(ByVal msg As String)
      If InvokeRequired Then
         Dim d As New RaiseMsgCallback1(AddressOf RaiseMsg)
         Me.Invoke(d, New Object() {msg})
      Else
         If Not mMsgWindow Is Nothing Then mMsgWindow.AddEntry(msg)
      End If
   End Sub

   ''' <summary>
   ''' Same marshaling as the one-argument overload, with the colour passed along in the argument
   ''' array.
   ''' </summary>
   Public Sub RaiseMsg(ByVal msg As String, ByVal textColor As Color)
      If InvokeRequired Then
         Dim d As New RaiseMsgCallback2(AddressOf RaiseMsg)
         Me.Invoke(d, New Object() {msg, textColor})
      Else
         If Not mMsgWindow Is Nothing Then mMsgWindow.AddEntry(msg, textColor)
      End If
   End Sub

   Public Sub ClearMsgWindow()
      If Not mMsgWindow Is Nothing Then mMsgWindow.ClearEntries()
   End Sub

   Public Sub ShowMsgWindow()
      If Not mMsgWindow Is Nothing Then
         mMsgWindow.Show()
         mMsgWindow.BringToFront()
      End If
   End Sub

   ''' <summary>
   ''' Each message is echoed to the debug output; severity values at or below SeverityLevel.Error
   ''' are shown in red and the rest in the default colour, so the result depends on the enum's
   ''' numeric order.
   ''' </summary>
   Private Sub LantarelMessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)
      With e
         Debug.WriteLine(.TextAndSeverity)
         If .Severity <= SeverityLevel.Error Then
            RaiseMsg(.TextAndSeverity, Color.Red)
         Else
            RaiseMsg(.TextAndSeverity)
         End If
      End With
   End Sub

   Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
      ' Ctrl+M alone opens the window, but not when Alt or Shift is also held; marking the event
      ' handled stops further processing of the key.
      If e.KeyCode = Keys.M AndAlso e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
         e.Handled = True
         ShowMsgWindow()
      End If
   End Sub

   ''' <summary>
   ''' Runs on the UI thread and pulls current engine data into every collected row; until the
   ''' engine exists the rows are left untouched.
   ''' </summary>
   Private Sub UpdateChannelRowsTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateChannelRowsTimer.Tick
      If mIOS Is Nothing Then Return

      For Each row As ChannelRow In mChannelRows
         row.UpdateChannelData(mIOS)
      Next
   End Sub

   Private Sub SimulationActiveCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IOSSimulationActiveCheckbox.CheckedChanged
      If mIOS Is Nothing Then Return

      ' The three bulk-write controls are enabled only while simulation is active, so real devices
      ' cannot be written in bulk from here.
      WriteZeroToAllChannelsButton.Enabled = IOSSimulationActiveCheckbox.Checked
      WriteToAllMCChannelsMC.Enabled = IOSSimulationActiveCheckbox.Checked
      WriteToAllMCChannelsButton.Enabled = IOSSimulationActiveCheckbox.Checked

      'Set the simulation mode on all devices. Running this in separate thread in case devices
      'write anything

      Dim workerThread As New Thread(Sub(param As Object)
                                        Debug.Assert(TypeOf param Is Boolean)
                                        For Each device In mIOS.DevicesManager.Devices.Values
                                           device.SetSimulate(CBool(param))
                                        Next
                                     End Sub)
      ' The checked state is read on the UI thread and passed as the start argument, so the worker
      ' never touches the checkbox.
      workerThread.Start(IOSSimulationActiveCheckbox.Checked)
   End Sub

   Private Sub ChannelRow_WriteToChannel_Handler(sender As Object, e As ChannelRow.WriteToChannelEventArgs)
      If mIOS Is Nothing Then Return

      ' Each write request gets its own thread; the event args object is its argument and the
      ' application title is passed as the first argument of WriteToChannel.
      Dim workerThread As New Thread(Sub(param As Object)
                                        Debug.Assert(TypeOf param Is ChannelRow.WriteToChannelEventArgs)
                                        Dim event_ As ChannelRow.WriteToChannelEventArgs = DirectCast(param, ChannelRow.WriteToChannelEventArgs)
                                        mIOS.WriteToChannel(My.Application.Info.Title, event_.ChannelID, event_.Value, False)
                                     End Sub)
      workerThread.Start(e)
   End Sub

   Private Sub ASCommSimulationActiveCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles ASCommSimulationActiveCheckbox.CheckedChanged
      If mIOS Is Nothing Then Return

      ' ASCommManager may be Nothing; in debug builds the assertion checks that the manager now
      ' reports the same mode the checkbox shows.
      If mIOS.ASCommManager IsNot Nothing Then
         mIOS.ASCommManager.SetSimulationModeForAllASCommDevices(ASCommSimulationActiveCheckbox.Checked)
         Debug.Assert(mIOS.ASCommManager.IsAnyASCommDeviceInSimulationMode = ASCommSimulationActiveCheckbox.Checked)
      End If
   End Sub

   Private Sub UseQueueRequestDebugTimeoutCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles UseQueueRequestDebugTimeoutCheckbox.CheckedChanged
      If mIOS Is Nothing Then Return

      ' Set directly on the UI thread, unlike the device simulation switch, which runs on a
      ' worker.
      mIOS.UseDebugTimeoutForQueueRequests = UseQueueRequestDebugTimeoutCheckbox.Checked
   End Sub

   Private Sub WriteToAllMCChannelsButton_Click(sender As Object, e As EventArgs) Handles WriteToAllMCChannelsButton.Click
      If mIOS Is Nothing Then Return

      Dim val As Integer = 0
      ' Text that does not parse as an integer cancels the write with no message; the parsed value
      ' is turned back into text, so " 7 " is sent as "7".
      If Not Integer.TryParse(WriteToAllMCChannelsMC.Text, val) Then Return

      Dim workerThread As New Thread(Sub(param As Object)
                                        Debug.Assert(TypeOf param Is String)
                                        Dim val1 As String = CStr(param)

                                        For Each channel In mIOS.ChannelsManager.Channels.Values
                                           Dim HWAddress As String = channel.HWAddress
                                           ' Only channels whose hardware address ends in MC60 or
                                           ' MC75 are written; an address ending in MC61, or an
                                           ' empty one, is skipped.
                                           If Not String.IsNullOrEmpty(HWAddress) AndAlso (HWAddress.EndsWith("MC60") OrElse HWAddress.EndsWith("MC75")) Then
                                              mIOS.WriteToChannel(My.Application.Info.Title, channel.ChannelID, val1, False)
                                           End If
                                        Next
                                     End Sub)
      workerThread.Start(val.ToString())
   End Sub

   Private Sub WriteZeroToAllChannelsButton_Click(sender As Object, e As EventArgs) Handles WriteZeroToAllChannelsButton.Click
      If mIOS Is Nothing Then Return

      Dim workerThread As New Thread(Sub(param As Object)
                                        Debug.Assert(TypeOf param Is String)
                                        Dim val As String = CStr(param)

                                        ' Writes zero to every channel that has a hardware
                                        ' address, one call per channel, in the dictionary's
                                        ' enumeration order.
                                        For Each channel In mIOS.ChannelsManager.Channels.Values
                                           Dim HWAddress As String = channel.HWAddress
                                           If Not String.IsNullOrEmpty(HWAddress) Then
                                              mIOS.WriteToChannel(My.Application.Info.Title, channel.ChannelID, val, False)
                                           End If
                                        Next
                                     End Sub)
      workerThread.Start("0")
   End Sub


   '16 April 2012: Changed approach to convert IOCommand to an SQL script. This will allow us to react
   'better to changes in the logic of the IOS in the future, it was too hard to remember how to format old
   'commands. The alternative was to implement importing of IOCommand Excel spreadsheets in the IOS, but
   'that is completely bug ridden and absolutely never used.
   Private Sub ReadAllDataButton_Click(sender As Object, e As EventArgs) Handles ReadAllDataButton.Click
      ' Static keeps its value across clicks, so the clipboard notice appears only on the first
      ' successful copy for this form.
      Static readAllDataReminded As Boolean
      Dim SQLScript As String = ""
      Try
         SQLScript &= "USE [Cedar5Realtime]" & Environment.NewLine
         SQLScript &= "GO" & Environment.NewLine
         SQLScript &= Environment.NewLine
         SQLScript &= "EXEC" & vbTab & "[dbo].[csp_InsertMessage]" & Environment.NewLine
         SQLScript &= vbTab & vbTab & "@siteID = N'{0}'," & Environment.NewLine
         SQLScript &= vbTab & vbTab & "@msgClass = N'C6IOCOMMAND'," & Environment.NewLine
         SQLScript &= vbTab & vbTab & "@msgXValue = N'<Command action=""RefreshAllData"" />'," & Environment.NewLine
         SQLScript &= vbTab & vbTab & "@source = NULL," & Environment.NewLine
         SQLScript &= vbTab & vbTab & "@destination = NULL," & Environment.NewLine
         SQLScript &= vbTab & vbTab & "@state = NULL," & Environment.NewLine
         SQLScript &= vbTab & vbTab & "@recordSource = N'ManualTest'" & Environment.NewLine
         SQLScript &= "GO"
         ' The site ID fills the single {0} placeholder in @siteID; the doubled quotes in the XML
         ' come out as single quotes. If the engine was never created, reading SiteID throws and
         ' the Catch shows the error.
         SQLScript = String.Format(SQLScript, mIOS.SiteID)

         ' Clearing first leaves only the script text on the clipboard.
         Clipboard.Clear()
         'Use Clipboard.SetText because Clipboard.SetData crashes on Windows 7
         Clipboard.SetText(SQLScript, TextDataFormat.UnicodeText)
         If Not readAllDataReminded Then
            MsgBox("SQL script has been copied to the Windows clipboard.", MsgBoxStyle.Information)
            readAllDataReminded = True
         End If
      Catch ex As Exception
         MsgBox(ex.Message, MsgBoxStyle.Critical)
      End Try
   End Sub

End Class
