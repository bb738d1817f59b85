' A test form reads and writes one item on a GE controller over SRTP, through a channel, device,
' group and item chain built when the form loads. Load creates the chain and copies its default
' settings into the controls. Each Validating or SelectedIndexChanged handler then pushes an
' edited value back onto the device or item. Sync buttons block the UI thread while the shared
' stopwatch times the call. Async buttons start the same stopwatch and let a completion callback
' stop it, posting results through the Invoke helpers. Results and library error events are
' prepended, timestamped, to the message list.
Imports AutomatedSolutions.Win.Comm.GE

Public Class MainForm

    ''' <summary>
    ''' Containment chain: the channel holds the device, the device holds the group, and the group
    ''' holds the item. All four are created once in Load and stay in use until FormClosing.
    ''' </summary>
    Private myChannel As AutomatedSolutions.Win.Comm.GE.SRTP.Channel
    Private myDevice As AutomatedSolutions.Win.Comm.GE.Device
    Private myGroup As AutomatedSolutions.Win.Comm.GE.Group
    Private myItem As AutomatedSolutions.Win.Comm.GE.Item
    ''' <summary>
    ''' Each read or write handler replaces this with a new instance before starting its
    ''' transaction, and the matching completion code stops it and reports the elapsed milliseconds.
    ''' </summary>
    Private sw As System.Diagnostics.Stopwatch

#Region " Work Methods "

#Region " Form Methods "

#Region " Event Handlers "

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Instantiate the objects and plug'em in!
        Try
            ' If the channel cannot be created, the form closes and Load exits early, leaving
            ' every field Nothing; FormClosing tests for that case.
            myChannel = New AutomatedSolutions.Win.Comm.GE.SRTP.Channel()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "System Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End Try

        ' Build the object model.
        myDevice = New Device("192.168.113.131,4", AutomatedSolutions.Win.Comm.GE.Model.PACSystem)
        myGroup = New Group(False, 500)
        myItem = New Item
        ' Nesting the objects here is what gives the item the device it reads from and writes to.
        myChannel.Devices.Add(myDevice)
        myDevice.Groups.Add(myGroup)
        myGroup.Items.Add(myItem)

        ' Attach to object events.
        AddHandler myChannel.Error, AddressOf channel_Error
        ' These four handlers are the same set that FormClosing detaches.
        AddHandler myDevice.Error, AddressOf device_Error
        AddHandler myItem.Error, AddressOf item_Error
        AddHandler myItem.DataChanged, AddressOf item_DataChanged

        ' Populate the form.
        textBoxDeviceRoutePath.Text = myDevice.RoutePath
        ' Lists every Model value. Setting SelectedItem just after raises SelectedIndexChanged,
        ' which writes the same model straight back into the device.
        For Each deviceModel As Global.AutomatedSolutions.Win.Comm.GE.Model In System.Enum.GetValues(GetType(Global.AutomatedSolutions.Win.Comm.GE.Model))
            comboBoxDeviceModel.Items.Add(deviceModel)
        Next
        comboBoxDeviceModel.SelectedItem = myDevice.Model
        textBoxDeviceTransactionTimeout.Text = myDevice.TimeoutTransaction.ToString
        textBoxDeviceConnectionTimeout.Text = myDevice.TimeoutConnect.ToString
        textBoxItemHWTagName.Text = myItem.HWTagName
        textBoxItemElements.Text = myItem.Elements.ToString
        For Each itemDataType As Global.AutomatedSolutions.Win.Comm.GE.DataType In System.Enum.GetValues(GetType(Global.AutomatedSolutions.Win.Comm.GE.DataType))
            comboBoxItemHWDataType.Items.Add(itemDataType)
        Next
        ' This assignment raises comboBoxItemHWDataType_SelectedIndexChanged, so the string length
        ' box starts enabled only when the item's default data type is String.
        comboBoxItemHWDataType.SelectedItem = myItem.HWDataType
        textBoxItemStringLength.Text = myItem.StringLength.ToString
        listBoxMessage.Items.Add("Automated Solutions ASComm v" & AutomatedSolutions.Win.Comm.ASComm.Version)

    End Sub

    Private Sub FormMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Nothing here means Load failed before any object or handler was set up.
        If Not myChannel Is Nothing Then
            RemoveHandler myChannel.Error, AddressOf channel_Error
            RemoveHandler myDevice.Error, AddressOf device_Error
            RemoveHandler myItem.Error, AddressOf item_Error
            RemoveHandler myItem.DataChanged, AddressOf item_DataChanged
            ' Handlers are detached first, so the form is no longer subscribed once the channel is
            ' disposed.
            myChannel.Dispose()
        End If

    End Sub

    Private Sub textBoxDeviceRoutePath_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles textBoxDeviceRoutePath.Validating

        ' The route path is passed through as typed, with no parsing.
        myDevice.RoutePath = textBoxDeviceRoutePath.Text

    End Sub
    Private Sub textBoxDeviceTransactionTimeout_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles textBoxDeviceTransactionTimeout.Validating
        Try
            ' Integer.Parse throws on text such as "abc" or "" and on values beyond the Integer
            ' range; the setter may also reject a number.
            myDevice.TimeoutTransaction = Integer.Parse(textBoxDeviceTransactionTimeout.Text)
        Catch ex As Exception
            ' Cancelling keeps focus in the text box until a valid value is entered.
            e.Cancel = True
            ' The stamp looks like "14:05:09:123", and inserting at index 0 keeps the newest
            ' message at the top.
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " " & ex.Message)
        End Try
    End Sub

    Private Sub textBoxDeviceConnectionTimeout_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles textBoxDeviceConnectionTimeout.Validating
        Try
            myDevice.TimeoutConnect = Integer.Parse(textBoxDeviceConnectionTimeout.Text)
        Catch ex As Exception
            e.Cancel = True
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " " & ex.Message)
        End Try
    End Sub

    Private Sub comboBoxDeviceModel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboBoxDeviceModel.SelectedIndexChanged
        ' DirectCast succeeds because Load filled the combo with boxed Model values.
        myDevice.Model = DirectCast(comboBoxDeviceModel.SelectedItem, AutomatedSolutions.Win.Comm.GE.Model)
    End Sub

    Private Sub textBoxItemHWTagName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles textBoxItemHWTagName.Validating
        Try
            myItem.HWTagName = textBoxItemHWTagName.Text
        Catch ex As Exception
            e.Cancel = True
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " " & ex.Message)
        End Try
    End Sub

    Private Sub textBoxItemElements_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles textBoxItemElements.Validating
        Try
            myItem.Elements = Integer.Parse(textBoxItemElements.Text)
        Catch ex As Exception
            e.Cancel = True
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " " & ex.Message)
        End Try
    End Sub

    Private Sub comboBoxItemHWDataType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboBoxItemHWDataType.SelectedIndexChanged
        myItem.HWDataType = DirectCast(comboBoxItemHWDataType.SelectedItem, AutomatedSolutions.Win.Comm.GE.DataType)
        ' String length only matters for the String data type, so the box is editable only then.
        textBoxItemStringLength.Enabled = (myItem.HWDataType = AutomatedSolutions.Win.Comm.GE.DataType.String)
    End Sub

    Private Sub textBoxItemStringLength_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles textBoxItemStringLength.Validating
        Try
            myItem.StringLength = Integer.Parse(textBoxItemStringLength.Text)
        Catch ex As Exception
            e.Cancel = True
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " " & ex.Message)
        End Try
    End Sub

    Private Sub buttonClearEventViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonClearEventViewer.Click
        listBoxMessage.Items.Clear()
    End Sub

#End Region

#End Region

#Region " Read/Write Methods "

    ''' <summary>
    ''' Matches SetTextBoxText's signature so the method can hand itself to Control.Invoke.
    ''' </summary>
    Private Delegate Sub SetTextBoxTextInvoker(ByVal ctl As Control, ByVal text As String)

    Private Sub SetTextBoxText(ByVal ctl As Control, ByVal text As String)
        If ctl.InvokeRequired Then
            ' Invoke blocks until the UI thread runs the same method again, where InvokeRequired
            ' is now False and the text is set directly.
            ctl.Invoke(New SetTextBoxTextInvoker(AddressOf SetTextBoxText), New Object() {ctl, text})
        Else
            ctl.Text = text
        End If
    End Sub

    Private Delegate Sub InsertListBoxItemInvoker(ByVal ctl As ListBox, ByVal text As String)

    Private Sub InsertListBoxItem(ByVal ctl As ListBox, ByVal text As String)
        If ctl.InvokeRequired Then
            ' This uses the same re-entry pattern as SetTextBoxText, inserting at the top of the
            ' list on the UI thread.
            ctl.Invoke(New InsertListBoxItemInvoker(AddressOf InsertListBoxItem), New Object() {ctl, text})
        Else
            ctl.Items.Insert(0, text)
        End If
    End Sub

    Private Sub buttonItemSyncRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonItemSyncRead.Click

        Try
            Cursor = Cursors.WaitCursor
            sw = New Stopwatch()
            sw.Start()
            ' This call blocks the UI thread for the whole transaction, so the wait cursor is
            ' shown and the Finally block restores it.
            myItem.Read()
            sw.Stop()
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Successful read transaction, Item.Quality is " & myItem.Quality.ToString & " (" & sw.ElapsedMilliseconds.ToString & " mSec)")
            Dim tempText As New System.Text.StringBuilder()
            ' Values is treated as an Object array with Elements entries; with Elements = 3
            ' holding 1, 2, 3 the box shows "1,2,3," with a trailing comma.
            For i As Integer = 0 To myItem.Elements - 1
                tempText.Append(CType(myItem.Values, Object())(i).ToString & ",")
            Next
            textBoxItemRead.Text = tempText.ToString()
        Catch ex As Exception
            ' The elapsed time reported is however long ran before the failure, since the
            ' stopwatch was never stopped.
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Read error, Item.Quality is " & myItem.Quality.ToString & " (" & sw.ElapsedMilliseconds.ToString & " mSec) " & ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub buttonItemAsyncRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonItemAsyncRead.Click
        Try
            sw = New Stopwatch()
            sw.Start()
            Dim ac As New AsyncCallback(AddressOf OnAsyncReadComplete)
            ' The item is passed as state so the callback can recover it from AsyncState.
            myItem.BeginRead(ac, myItem)
        Catch ex As Exception
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Read error: " & ex.Message)
        End Try
    End Sub

    Protected Sub OnAsyncReadComplete(ByVal ar As IAsyncResult)
        ' The cast uses the base Item type, which is all EndRead, Quality and Values need.
        Dim readItem As AutomatedSolutions.Win.Comm.Item = CType(ar.AsyncState, AutomatedSolutions.Win.Comm.Item)
        Try
            ' The outcome of the read is collected here, so a failed transaction surfaces in this
            ' Try rather than in the click handler.
            readItem.EndRead(ar)
            sw.Stop()
            ' The helpers are used because the callback may run off the UI thread, where touching
            ' controls directly is not allowed.
            InsertListBoxItem(listBoxMessage, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Successful read transaction, Item.Quality is " & readItem.Quality.ToString & " (" & sw.ElapsedMilliseconds.ToString & " mSec)")
            Dim tempText As New System.Text.StringBuilder()
            For i As Integer = 0 To readItem.Elements - 1
                tempText.Append(CType(readItem.Values, Object())(i).ToString & ",")
            Next
            SetTextBoxText(textBoxItemRead, tempText.ToString())
        Catch ex As Exception
            InsertListBoxItem(listBoxMessage, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Read error, Item.Quality is " & readItem.Quality.ToString & " (" & sw.ElapsedMilliseconds.ToString & " mSec) " & ex.Message)
        End Try
    End Sub

    Private Sub buttonItemSyncWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonItemSyncWrite.Click
        Try
            Cursor = Cursors.WaitCursor
            sw = New Stopwatch()
            ' "10,20,30" becomes three strings passed to Write unconverted; an empty box yields
            ' one empty string.
            Dim values() As String = textBoxItemWrite.Text.Split(","c)
            sw.Start()
            myItem.Write(values)
            sw.Stop()
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Successful write transaction (" & sw.ElapsedMilliseconds.ToString & " mSec)")
        Catch ex As Exception
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Write error: " & ex.Message)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub buttonItemAsyncWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonItemAsyncWrite.Click
        Try
            Dim values() As String = textBoxItemWrite.Text.Split(","c)
            sw = New Stopwatch()
            sw.Start()
            Dim ac As New AsyncCallback(AddressOf OnAsyncWriteComplete)
            ' Only starting the write is covered by this Try; the result is reported in
            ' OnAsyncWriteComplete.
            myItem.BeginWrite(values, ac, myItem)
        Catch ex As Exception
            listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Write error: " & ex.Message)
        End Try
    End Sub

    Protected Sub OnAsyncWriteComplete(ByVal ar As IAsyncResult)
        Dim writeItem As AutomatedSolutions.Win.Comm.Item = CType(ar.AsyncState, AutomatedSolutions.Win.Comm.Item)
        Try
            ' The write outcome is collected here, so errors land in the Catch below.
            writeItem.EndWrite(ar)
            sw.Stop()
            InsertListBoxItem(listBoxMessage, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Successful write transaction (" & sw.ElapsedMilliseconds.ToString & " mSec)")
        Catch ex As Exception
            InsertListBoxItem(listBoxMessage, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Write error: " & ex.Message)
        End Try
    End Sub

#Region " Object Event Handlers "

    ''' <summary>
    ''' These library error handlers write to the list directly, without the Invoke helpers.
    ''' </summary>
    Private Sub channel_Error(ByVal sender As Object, ByVal evArgs As AutomatedSolutions.Win.Comm.ChannelEventArgs)
        listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Channel.Error event fired: " & evArgs.Message)
    End Sub
    Private Sub device_Error(ByVal Sender As Object, ByVal evArgs As AutomatedSolutions.Win.Comm.DeviceEventArgs)
        listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Device.Error event fired: " & evArgs.Message)
    End Sub
    Private Sub item_Error(ByVal sender As Object, ByVal evArgs As AutomatedSolutions.Win.Comm.ItemEventArgs)
        listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Item.Error event fired: " & evArgs.Message)
    End Sub
    Private Sub item_DataChanged(ByVal sender As Object, ByVal evArgs As EventArgs)
        Dim changedItem As AutomatedSolutions.Win.Comm.GE.Item = CType(sender, AutomatedSolutions.Win.Comm.GE.Item)
        listBoxMessage.Items.Insert(0, System.DateTime.Now.ToString("HH:mm:ss:fff") & " Item.DataChange event fired, Item.Quality is " & changedItem.Quality.ToString())
        ' Values are shown only when quality is Good; any other quality is only logged.
        If changedItem.Quality = AutomatedSolutions.Win.Comm.Quality.Good Then
            Dim tempText As New System.Text.StringBuilder()
            ' myItem is the only item added to the group, so it is the one whose DataChanged event
            ' fired.
            For i As Integer = 0 To myItem.Elements - 1
                tempText.Append(CType(myItem.Values, Object())(i).ToString & ",")
            Next
            textBoxItemRead.Text = tempText.ToString()
        End If
    End Sub

#End Region

#End Region

#End Region

End Class
