' Writes a text value to a single-element Logix string channel. The value is sent as one write
' request with two items: a length item at the channel address plus ".LEN", and a fixed-size,
' zero-padded byte array at the address plus ".DATA[0]". The method first checks writability,
' quantity and data type, then truncates the value to the type's capacity and hands the request to
' the parent's queues manager. Every failure raises a message and returns False. True means only
' that the request was queued.
Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.Messages


Public Class ChannelWriterLogixString
    Implements IChannelWriter

    ''' <summary>
    ''' Source of the address, data types, quantity, write permission and device ID, and of the
    ''' parent that builds and queues the request.
    ''' </summary>
    Protected mChannel As IOSChannelCore

    Protected Friend Sub New(ByVal channel As IOSChannelCore)
        mChannel = channel
    End Sub

#Region "Methods to write to the device"

    Public Function Write(ByVal requestor As String, ByVal value As String) As Boolean Implements IChannelWriter.Write

        ' ----------------------------------------------------------
        ' Logix string format: 
        '    <Key>ChannelLengthBytes, 0, 0, 0, String bytes, padded..</Key>
        '
        ' We pad the string with zeros to match the length of the value specified by the 
        ' channel.HWQty entity.
        '
        ' ----------------------------------------------------------


        Try

            ' --------------------------------------------------------
            ' Is this channel writable?
            ' --------------------------------------------------------
            If Not mChannel.HWWriteAllowed Then
                ' A channel that forbids writes is still written when its device simulates values.
                ' It is refused when it has no device or its device does not simulate.
                If (mChannel.Device Is Nothing OrElse mChannel.Device.SimulateValues = False) Then
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0209", String.Format("Cannot write '{1}' to channel '{0}'. Channel does not allow writes.", mChannel.ChannelID, value))
                    Return False
                End If
            End If

            ' --------------------------------------------------------
            ' Does the channel include multiple values? Not allowed.
            ' --------------------------------------------------------
            If Not mChannel.HWQty = 1 Then
                ' Only HWQty of exactly 1 is accepted, so a channel addressing several string
                ' elements is rejected before any request is built.
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0210", String.Format("Cannot write '{1}' to channel '{0}'. Channel address '{2}' specifies multiple data elements.", mChannel.ChannelID, value, mChannel.HWAddress))
                Return False
            End If


            ' ------------------------------------------------------
            ' Confirm the data type is ok
            ' ------------------------------------------------------
            Dim intStringDataLength As Integer

            ' Selects the fixed data byte count for the type: String 16, String32 32, String96 96.
            ' Any other type is refused.
            Select Case mChannel.HWDataType
                Case HardwareDataTypeID.String
                    ' Number of DATA bytes always written for this type. For example, a
                    ' String32 channel always gets 32 bytes regardless of the value's length.
                    intStringDataLength = 16
                Case HardwareDataTypeID.String32
                    intStringDataLength = 32
                Case HardwareDataTypeID.String96
                    intStringDataLength = 96

                Case Else
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0211", String.Format("Cannot write '{1}' to channel '{0}'. Data type '{2}' is not supported by this writer.", mChannel.ChannelID, value, mChannel.HWDataType.ToString))
                    Return False
            End Select


            ' Nothing is written as an empty string, which yields a length of 0 and all-zero data
            ' bytes.
            If value Is Nothing Then value = String.Empty

            ' ------------------------------------------------------
            ' Make sure the string is no longer than its maximum value
            ' ------------------------------------------------------
            If value.Length > intStringDataLength Then value = value.Substring(0, intStringDataLength)


            ' ----------------------------------------------------------------------------
            ' Convert string into an array of bytes
            ' ----------------------------------------------------------------------------
            Dim asciiEncoding As New System.Text.ASCIIEncoding
            ' ASCII yields one byte per character, so the byte count matches value.Length after
            ' truncation. Non-ASCII characters are replaced by the encoder's fallback byte.
            Dim values As Byte() = asciiEncoding.GetBytes(value)

            ' ----------------------------------------------------------------------------
            ' Create a request, then an item to hold the length value and the data
            ' Item 1: Data length byte(s)
            ' Item 2: Actual data
            ' ----------------------------------------------------------------------------
            Dim requestItems() As IRequestItem

            Dim writeReq As IRequest
            Try

                Dim itmStringLength As New IOSRequestItem
                With itmStringLength
                    .ChannelID = mChannel.ChannelID
                    .HWAddress = String.Concat(mChannel.HWAddress, ".LEN")
                    .HWQty = 1
                    .HWDataType = HardwareDataTypeID.Int8
                    .DASDataType = HardwareDataTypeID.None
                    .Value = New IOSDataClass(String.Format("(Write to channel {0}) {1}", .ChannelID, .HWAddress), .HWDataType, 1)
                    ' The length reflects the truncated text. For example, a 40-character value
                    ' sent to a String32 channel is cut to 32, so LEN is 32.
                    .Value(0) = value.Length
                End With

                Dim itmData As New IOSRequestItem
                With itmData
                    .ChannelID = mChannel.ChannelID
                    .HWAddress = String.Concat(mChannel.HWAddress, ".DATA[0]")
                    ' The full data capacity is always sent, not just the used bytes, so that
                    ' leftover characters from a longer earlier value are overwritten with zeros.
                    .HWQty = intStringDataLength
                    .HWDataType = HardwareDataTypeID.UInt8
                    .DASDataType = mChannel.DASDataType
                    .Value = New IOSDataClass(String.Format("(Write to channel {0}) {1}", .ChannelID, .HWAddress), .HWDataType, intStringDataLength)
                    ' Worked example: "PUMP" to a String32 channel fills elements 0 to 3 with its
                    ' ASCII bytes and elements 4 to 31 with 0.
                    For i As Integer = 0 To intStringDataLength - 1
                        If i <= (values.Length - 1) Then
                            .Value(i) = values(i)
                        Else
                            .Value(i) = CByte(0)
                        End If
                    Next
                End With
                ' The length item is placed before the data item in the request.
                requestItems = New IRequestItem() {itmStringLength, itmData}

            Catch e As Exception
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0212", String.Format("Cannot write '{1}' to channel '{0}'. Exception occurred while initializing IOSRequestItem instance.", mChannel.ChannelID, value), e)
                Return False
            End Try


            ' The description combines the requestor and channel ID. The request is targeted by
            ' the channel's DeviceID, and a Nothing result is treated as failure below.
            writeReq = mChannel.Parent.CreateWriteRequest(String.Format("{0}; Channel {1}", requestor, mChannel.ChannelID), mChannel.DeviceID, requestItems)

            If writeReq Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0213", String.Format("Cannot write '{1}' to channel '{0}'. Could not create IOSRequest instance.", mChannel.ChannelID, value))
                Return False
            End If

            ' The method does not wait for the device to perform the write.
            mChannel.Parent.QueuesManager.AddRequest(writeReq)

        Catch e As Exception
            ' Catches failures outside item construction, such as request creation or queuing, and
            ' reports them under the same text as the inner catch.
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0214", String.Format("Cannot write '{1}' to channel '{0}'. Exception occurred while initializing IOSRequestItem instance.", mChannel.ChannelID, value), e)
            Return False
        End Try

        Return True

    End Function
#End Region

End Class
