Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.Messages

''' <summary>
''' This is a typical IChannelWriter@ . Puts the IOS variable
''' in the queue according to the attributes
''' </summary>
Public Class ChannelWriterTypical
    Implements IChannelWriter

    Protected mChannel As IOSChannelCore

    Protected Friend Sub New(ByVal channel As IOSChannelCore)

        mChannel = channel

    End Sub


    ''' <summary>
    '''  Write a specific value to the hardware channel
    ''' </summary>
    Public Function Write(ByVal requestor As String, _
                          ByVal value As String) As Boolean _
                          Implements IChannelWriter.Write

        ' Every refusal returns False, and all except the simulated-device case log why. True
        ' means only that the request was queued, not that the hardware accepted it.
        Try

            'If the item is marked Audit, Function or NotUsed, don't write
            If Not (mChannel.HWWriteAllowed) Then
                'Trap for debug messages.
                If mChannel.Device Is Nothing OrElse Not mChannel.Device.SimulateValues Then
                    ' Simulated devices refuse silently; a missing device or a real one logs the
                    ' error.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0038", _
                                                String.Format("Cannot write '{1}' to channel '{0}'. Channel does not allow writes.", mChannel.ChannelID, value))
                    Return False
                Else
                    ' We're simulating values and writes -- don't log a message.
                    Return False
                End If
            End If

            'If the item has more than one value, don't try to write to it.
            If (mChannel.HWQty <> 1) Then
                'This could happen if someone misconfigures the IOS and causes a multi-element entry
                'to show up as a 0:1 channel. This is one of those things that would be nice to catch.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0215", _
                                            String.Format("Cannot write '{1}' to channel '{0}'. Channel address '{2}' specifies multiple data elements.", _
                                                          mChannel.ChannelID, value, mChannel.HWAddress))
                Return False
            End If

            ' Any bit number, including 0, refuses the write, since HasValue is tested rather than
            ' the number.
            If mChannel.HWBitNumber.HasValue Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0039", _
                                            String.Format("Channel '{0}' uses bit {1} of address '{2}'. Cedar is not prepared to write to this bit. " & _
                                                          "The IOS may need to be modified.", mChannel.ChannelID, mChannel.HWBitNumber.GetValueOrDefault, mChannel.HWAddress))
                Return False
            End If

            'no scaling needed
            Dim writeValue As String = value

            ' The zero is substituted before scaling, so with an offset the hardware receives the
            ' scaled zero, not 0; a scale mapping x to 2x+4 sends 4.
            If HardwareDataTypeFunctions.IsHardwareDataTypeAnIntegerRealOrBool(mChannel.HWDataType) AndAlso Not IsNumeric(writeValue) Then
                'For boolean and integer and real types, ensure a numeric value is written. If it's not numeric, write zero.
                'This is a bug in the IOS. Channels cannot write non-number values.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0273", _
                                            String.Format("Cannot write nonnumeric value '{1}' to channel '{0}'. Will write zero instead.", mChannel.ChannelID, value))
                writeValue = "0"
            End If

            ' Only numeric values are scaled; text for string channels passes through unchanged.
            ' CDec and ToString follow the current culture.
            If (Not mChannel.Scaling Is Nothing) AndAlso mChannel.Scaling.CanScale AndAlso IsNumeric(writeValue) Then
                'scale it
                Try
                    writeValue = mChannel.Scaling.GetScaledHWValue(CDec(writeValue)).ToString
                Catch ex As Exception
                    ' Messages quote the caller's original value, not the substituted or scaled
                    ' one that would have been sent.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0208", _
                                                String.Format("Cannot write '{1}' to channel '{0}'. Exception occurred while attempting to scale value.", _
                                                              mChannel.ChannelID, value), ex)
                    ' A scaling failure refuses the write rather than sending the unscaled value.
                    Return False
                End Try
            End If

            'Load information to IOSRequestItem
            Dim requestItems As IRequestItem()
            Try

                Dim writeRequestItem As IOSRequestItem = New IOSRequestItem
                writeRequestItem.ChannelID = mChannel.ChannelID
                writeRequestItem.HWAddress = mChannel.HWAddress
                ' One element only, which the HWQty check above guarantees; the value array below
                ' is also sized 1 to match.
                writeRequestItem.HWQty = 1
                writeRequestItem.HWDataType = mChannel.HWDataType
                writeRequestItem.DASDataType = mChannel.DASDataType

                writeRequestItem.Value = New IOSDataClass(String.Format("(Write to channel {0}) {1}", _
                                                                        mChannel.ChannelID, writeRequestItem.HWAddress), _
                                                          mChannel.HWDataType, _
                                                          1)
                writeRequestItem.Value.Value(0) = writeValue

                'dim array
                requestItems = New IRequestItem() {writeRequestItem}

            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0040", _
                                            String.Format("Cannot write '{1}' to channel '{0}'. Exception occurred while initializing IOSRequestItem instance.", _
                                                          mChannel.ChannelID, value), ex)
                Return False
            End Try

            'Create the Write Request object.
            Dim writeReq As IRequest = mChannel.Parent.CreateWriteRequest(String.Format("{0}; Channel {1} '{2}'", requestor, mChannel.ChannelID, mChannel.ChannelName), _
                                                                          mChannel.DeviceID, _
                                                                          requestItems)
            ' A Nothing request is refused here; nothing has been queued yet.
            If writeReq Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0041", _
                                            String.Format("Cannot write '{1}' to channel '{0}'. Could not create IOSRequest instance.", _
                                                          mChannel.ChannelID, value))
                Return False
            End If

            ' Queuing is the last step; the method does not wait for the write to complete.
            mChannel.Parent.QueuesManager.AddRequest(writeReq)

        Catch ex As Exception
            ' Any other exception, including one from CreateWriteRequest or AddRequest, returns
            ' False.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0202", _
                                        String.Format("Cannot write '{1}' to channel '{0}'. Exception occurred while initializing IOSRequestItem instance.", _
                                                      mChannel.ChannelID, value), ex)
            Return False
        End Try

        Return True
    End Function


End Class
