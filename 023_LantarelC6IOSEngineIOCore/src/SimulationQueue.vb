' Answers simulated I/O requests without touching hardware. The constructor registers the queue
' for simulated read, multi-read, HDR read, simulated write and Marker requests.
' InitiateActiveRequest, an override of a QueueBase hook, then handles a whole request at once
' while holding mQueueLockObject. It fills HDR arrays with generated time stamps or counters,
' fills other reads from channel simulations or clock-based values, and stores writes in the
' channel's own value. It ends with Done_Success, or with Done_CancelledBadSetup when no branch
' matches the action type, which is the case for Marker.
Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.Messages

Public Class SimulationQueue
	Inherits QueueBase
	Friend Sub New(parent As IOSMainCore, queueName As String, deviceID As Integer)
		MyBase.New(parent, queueName, deviceID, _
			New RequestActionType() {RequestActionType.SimulateRead, RequestActionType.SimulateReadMulti, RequestActionType.SimulateReadHDR, RequestActionType.SimulateWrite, RequestActionType.Marker}, 0)
	End Sub


	''' <summary>
	''' Runs synchronously under the queue lock. The state goes through PreparingIO,
	''' WaitingForIOResponse and GettingIOResults straight away, because there is no real I/O to
	''' wait for.
	''' </summary>
	Protected Overrides Sub InitiateActiveRequest(activeRequest As IRequest)
		SyncLock mQueueLockObject
			DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.InProcess_PreparingIO)
			DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.InProcess_WaitingForIOResponse)
			DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.InProcess_GettingIOResults)

               '-----------------------------------------------------------------------------------------------------------
               ' handle read HDR channels here: HDR data will be used for spH/spKWH integration functions... write back
               ' simulated data directly, doing here avoids a lot of duplication in the normal household code.  if the HDR
               ' processing is done before this the simulated value gets overwritten by the caclulated integration values
               '-----------------------------------------------------------------------------------------------------------
               Dim processedHDR As Boolean = False
               ' processedHDR becomes True only when an item's channel is found with JulianHDR or
               ' VMCHDR usage. Otherwise an HDR read falls through to the generic read path below,
               ' which also lists SimulateReadHDR.
               If activeRequest.ActionType = RequestActionType.SimulateReadHDR Then
                   ' The clock is read once, so every HDR item in the request uses the same
                   ' reference minute.
                   Dim workingTime = ZZDateMethods.NowLocal

                   For Each item In activeRequest.Items
                       Dim channelID As Integer = item.ChannelID
                       Dim mychannel As IOSChannelCore = Nothing
                       If mParent.ChannelsManager.Channels().TryGetValue(channelID, mychannel) Then
                           If mychannel.HDRUsage = ChannelHDRUsageType.JulianHDR Then
                               Dim int_ary As IOSDataClass = item.Value
                               ' (minutes since 1/1/2000 − 1) masked to 31 bits, which is the last
                               ' completed minute. Example: at 1/1/2000 00:10 the difference is
                               ' 10, so HDRjtime is 9.
                               Dim HDRjtime As Integer = DateDiff(DateInterval.Minute, #1/1/2000#, workingTime) - 1 And &H7FFFFFFF     ' 31 bit time            
                               ' setting the current minute value and the next older minutes SO these can be referenced 
                               ' in the aggragate logic without causing an I/O command (the integrate functions will skip the top
                               ' arry item!

                               For cnt As Integer = 0 To int_ary.ArrayLength - 1
                                   ' Index 0 gets the newest minute and each later index is one
                                   ' minute older. With ArrayLength 3 and start 9 the array
                                   ' becomes 9, 8, 7.
                                   int_ary.Value(cnt, -1) = HDRjtime
                                   HDRjtime = HDRjtime - 1
                               Next

                               processedHDR = True

                           ElseIf mychannel.HDRUsage = ChannelHDRUsageType.VMCHDR Then
                               Dim uint_ary As IOSDataClass = item.Value
                               Dim r10time As Integer = DateDiff(DateInterval.Minute, #1/1/2000#, workingTime) - 1 And &H7FFFFFFF     ' 31 bit time            
                               ' Converts the same minute count back to a date so its
                               ' minute-of-hour can drive the quality code. Example: at 10:15 the
                               ' count points to 10:14, so minutevalue is 14.
                               Dim r10tempdate = #1/1/2000#.AddMinutes(r10time)
                               Dim minutevalue As Integer = r10tempdate.Minute
                               ' 0x3FFF fills the low 14 bits. The count goes in those bits and
                               ' the top two bits hold the quality code.
                               Dim countdown As Int16 = &H3FFF               ' leave 2 MSBs as 0

                               Dim dataQualityCode As Int16 = 0

                               For cnt = 0 To uint_ary.ArrayLength - 1
                                   ' Minutes 0–9 give code 1, 20–28 give 0, 29 gives 3, and 10–19
                                   ' and 30–59 give 2.
                                   Select Case minutevalue
                                       Case 0 To 9
                                           dataQualityCode = 1
                                       Case 20 To 28
                                           dataQualityCode = 0
                                       Case 29
                                           dataQualityCode = 3
                                       Case Else
                                           dataQualityCode = 2

                                   End Select

                                   ' Example: minute 14 gives code 2, and 0x3FFF Or (2 << 14) is
                                   ' the bit pattern 0xBFFF.
                                   uint_ary.Value(cnt, -1) = countdown Or (dataQualityCode << 14)
                                   ' The mask makes the count wrap inside 14 bits: after 0 comes
                                   ' 0x3FFF again, so the top two bits are never touched.
                                   countdown = (countdown - 1) And &H3FFF

                                   r10time = r10time - 1
                                   minutevalue = minutevalue - 1
                                   ' Stepping back past minute 0 continues at 59, so older entries
                                   ' take their quality code from the previous hour.
                                   If minutevalue < 0 Then minutevalue = 59
                               Next

                               processedHDR = True
                           End If
                       End If
                   Next
               End If

			' Generic path, also used when an HDR read found no HDR channel.
			If Not processedHDR Then
				Select Case activeRequest.ActionType
					Case RequestActionType.SimulateRead, RequestActionType.SimulateReadHDR, RequestActionType.SimulateReadMulti
						For Each itm In activeRequest.Items()
							Dim channelId As Integer = itm.ChannelID
							Dim myIOSValue As IOSDataClass = itm.Value()
							For valindex = 0 To myIOSValue.ArrayLength() - 1
								Try
									' For a UDT value, every member of each array element is
									' cleared to Nothing.
									If (myIOSValue.IsUDT()) Then
										'Since this is a new value, set all members to NULL
										Dim membercount As Integer = CType(itm.Value(), IUDT).MemberCount
										For memberindex = 0 To membercount - 1
											myIOSValue.Value(valindex, memberindex) = Nothing
										Next
									ElseIf (itm.Value().IsString()) Then
										' String values get the current short time text.
										myIOSValue.Value(valindex, -1) = Date.Now.ToShortTimeString()
									Else

										Dim ch As IOSChannelCore = Nothing
										' A channel that has a simulation gets a value only while
										' that simulation is active. Otherwise the element is left
										' as it was.
										If mParent.ChannelsManager.Channels().TryGetValue(channelId, ch) AndAlso ch.Simulation IsNot Nothing Then
											'Found the Channel in the Channels List and it has a simulation
											If ch.Simulation.SimulationIsActive Then
                                                   ' If the current channel value can't be converted to
                                                   ' Decimal, the exception is swallowed. The Nullable
                                                   ' stays empty, so GetValueOrDefault passes 0 to the
                                                   ' simulation.
                                                   Dim currentValue As Decimal? = New Decimal?
                                                   Try
                                                       currentValue = CDec(ch.Value.Value(0, -1))
                                                   Catch ex As Exception

                                                   End Try

                                                   myIOSValue.Value(valindex, -1) = ch.Simulation.GetUpdatedValue(currentValue.GetValueOrDefault())
											End If
										Else
											'No simulation for the channel..just do Per HWDataType	
											Select Case ch.HWDataType
												Case HardwareDataTypeID.Boolean, HardwareDataTypeID.DiscreteLevel
													' Alternates each minute; for example minute 15
													' gives 1 and minute 16 gives 0.
													myIOSValue.Value(valindex, -1) = DateTime.Now.Minute Mod 2
												Case HardwareDataTypeID.SINT, HardwareDataTypeID.USINT, HardwareDataTypeID.INT, HardwareDataTypeID.UINT
													' Example: at 12:34:56 this gives 34 * 100 + 56 =
													' 3456.
													myIOSValue.Value(valindex, -1) = DateTime.Now.Minute * 100 + DateTime.Now.Second
												Case HardwareDataTypeID.Float
													myIOSValue.Value(valindex, -1) = DateTime.Now.Second
												Case Else
													' Any other hardware type gets Nothing.
													myIOSValue.Value(valindex, -1) = Nothing
											End Select
										End If
									End If

								Catch ex As Exception
									' Failures are reported per array element, and the loop goes
									' on with the next element and item.
									MessageRaising.RaiseMessage(SeverityLevel.MajorFunctionality, "C6IOSCORE-0063", String.Format("Cannot update value for channel {0}. Channel could not be updated with simulated value (Requestor={1})", _
										channelId, "Requestor=" + activeRequest.Requestor), ex)
								End Try
							Next valindex
						Next

					Case RequestActionType.SimulateWrite
						For Each itm As IRequestItem In activeRequest.Items
							Dim channelID As Integer = itm.ChannelID
							' Items with channel ID 0 are skipped without a message.
							If (channelID = 0) Then
								Continue For
							End If

							Dim ch As IOSChannelCore = Nothing
							If Not mParent.ChannelsManager.Channels().TryGetValue(channelID, ch) Then
								MessageRaising.RaiseMessage(SeverityLevel.MajorFunctionality, "C6IOSCORE-0064", String.Format("Cannot find channel {0}. Cannot update channel value.", channelID), "Requestor=" + activeRequest.Requestor)
								Continue For
							End If

							Try
								If (ch.Simulation Is Nothing) Then
									' A write to a channel with no simulation attaches an active
									' StaticValue simulation. The read path above only uses
									' GetUpdatedValue when an active simulation exists.
									ch.SetSimulation(New IOSChannelSimulation(ch) With {.SimulationIsActive = True, .SimulationType = IOSChannelSimulationType.StaticValue})
								End If
								Select Case ch.HWDataType
									Case HardwareDataTypeID.SimpleMessage, HardwareDataTypeID.Locator, HardwareDataTypeID.FixedString
										' String-type channels are written only when the item
										' address ends in "DATA". Other addresses leave the
										' channel unchanged.
										If (itm.HWAddress.EndsWith("DATA")) Then
											Dim chars As Integer
											Select Case ch.HWDataType
												Case HardwareDataTypeID.SimpleMessage
													chars = 15
												Case HardwareDataTypeID.FixedString
													chars = 23
												Case Else
													chars = 47
											End Select
											Dim enc As System.Text.Encoding = System.Text.Encoding.ASCII
											' Dim myBytes(chars) gives chars + 1 bytes, so
											' SimpleMessage takes 16 elements, FixedString 24 and
											' Locator 48. Each element becomes one byte, and the
											' bytes are decoded as ASCII text.
											Dim myBytes(chars) As Byte
											For ndx = 0 To chars
												myBytes(ndx) = CType(itm.Value.Value(ndx, -1), Byte)
											Next
											ch.Value.Value(0, -1) = enc.GetString(myBytes)
										End If
									Case Else
										' Other types copy only the first element of the written
										' value into the channel.
										ch.Value.Value(0, -1) = itm.Value.Value(0, -1)
								End Select
							Catch ex As Exception
								MessageRaising.RaiseMessage(SeverityLevel.MajorFunctionality, "C6IOSCORE-0065", String.Format("Cannot set value for channel {0}. Simulated write did not succeed. (Requestor={1})", channelID, "Requestor=" + activeRequest.Requestor), ex)
							End Try
						Next
					Case Else
						' Marker and any other action type without a branch end here, and Return
						' skips Done_Success.
						DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledBadSetup)
						Return
				End Select

			End If
			' Reached by HDR, read and write requests. Errors on single items are reported but
			' don't change this final state.
			DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.Done_Success)
		End SyncLock
	End Sub

   End Class
