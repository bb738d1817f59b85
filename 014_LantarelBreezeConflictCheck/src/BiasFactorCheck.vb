' Checks hourly bias adjustment factors against fixed limits for each SO2, NOx and flow bias
' record that belongs to the monitoring plan's ORIS code. Run pairs each such record with its bias
' DPA and with the unit op-time DPA for the same unit. It then hands both to CheckForConflicts,
' which adds a conflict for a null factor, a factor below the minimum or one above the maximum. A
' missing DPA raises a message, skips that record and makes Run return False.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport

Module BiasFactorCheck

    ''' <summary>
    ''' Placeholders are the friendly item name, the value and the limit, each shown to three
    ''' decimals, so 1.2346 appears as 1.235.
    ''' </summary>
    Private Const cValueIsNull As String = "{0} is Null."
    Private Const cValueTooSmall As String = "{0} ({1:0.000}) is less than {2:0.000}."
    Private Const cValueTooLarge As String = "{0} ({1:0.000}) is greater than {2:0.000}."

    '''' <summary>
    '''' Runs the bias adjustment factor check for the SO2, NOx and flow bias records.
    '''' </summary>
    Public Function Run(ByVal mp As MonitoringPlan, ByVal breezeRecords As BreezeHourlyConfigDictionary, ByVal rawHourlyData As DPADictionary, ByVal conflicts As ConflictCollection) As Boolean
        ' Stays True unless a DPA lookup fails; the loop still goes on to check every remaining
        ' record.
        Run = True

        ' Kept across records and looked up again only when the unit's op-time key changes; a
        ' failed lookup leaves it Nothing, so the next record retries.
        Dim dpaOpTime As IDPANumeric = Nothing

        For Each biasBreezeRec As BreezeHourlyConfigRecord In breezeRecords.Values
            Dim canContinue As Boolean = True

            ' If diluent over-ridden, there is no bias variable in the data stream, so ignore over-ridden DPAs.
            If biasBreezeRec.ORIS = mp.ORISCode_ Then
                Select Case biasBreezeRec.Parameter
                    ' Only these five bias parameters are checked; other parameters fall through
                    ' untouched.
                    Case BreezeHourlyParameterEnum.SO2ppm_Bias, BreezeHourlyParameterEnum.NOxppm_Bias, BreezeHourlyParameterEnum.NOxRate_Bias, BreezeHourlyParameterEnum.NOxRate_PB_Bias, BreezeHourlyParameterEnum.Flow_Bias

                        ' Need corresponding op-time item.
                        Dim opTimeKey As String = HourlyParameterFunctions.AssembleItemName(biasBreezeRec.ORIS, biasBreezeRec.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time, Nothing)
                        If dpaOpTime Is Nothing OrElse dpaOpTime.Key <> opTimeKey Then
                            dpaOpTime = TryCast(rawHourlyData.ItemOrNothing(opTimeKey), IDPANumeric)
                            If dpaOpTime Is Nothing Then
                                MessageRaising.RaiseMessage(SeverityLevel.ErrorSkipItem, "BCC-0001", "Can't run bias factor check because unit op-time DPA is missing.", {"Key=" & biasBreezeRec.ItemName, "OpTimeKey=" & opTimeKey})
                                canContinue = False
                                Run = False
                            End If
                        End If

                        ' Find the bias DPA.
                        Dim dpaBias As IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(biasBreezeRec.ItemName), IDPANumeric)
                        If dpaBias Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.ErrorSkipItem, "BCC-0002", "Can't run bias factor check because DPA is missing.", {"Key=" & biasBreezeRec.ItemName})
                            canContinue = False
                            Run = False
                        End If

                        If canContinue Then
                            CheckForConflicts(biasBreezeRec, dpaBias, dpaOpTime, conflicts)
                        End If

                End Select
            End If

        Next biasBreezeRec

    End Function

    Private Sub CheckForConflicts(ByVal biasBreezeRec As BreezeHourlyConfigRecord, ByVal dpaBias As IDPANumeric, ByVal dpaOpTime As IDPANumeric, ByVal conflicts As ConflictCollection)

        ' Every conflict raised for this record flags this one item.
        Dim itemNames As OneConflict.OneConflictItemName() = {New OneConflict.OneConflictItemName(biasBreezeRec.ItemName, True, False)}

        ' For unusual case where all bias values are identical, just run conflict check once.
        Dim lastIndex As Integer = dpaBias.Count - 1
        ' A single check at index 0 then stands for every hour.
        If dpaBias.AreAllValuesTheSame Then lastIndex = 0

        For index As Integer = 0 To lastIndex
            ' For normal case, skip the conflict check if unit had no op-time.
            If dpaOpTime.GetValue_Decimal(index).ValueOrZero > 0 OrElse (lastIndex = 0 AndAlso Not dpaOpTime.AreAllValuesNullOrZero) Then
                Dim timestamp As DateTime = dpaBias.TimestampForIndex(index)
                ' A check that represents all hours, or the only value, carries no timestamp.
                If lastIndex = 0 Then timestamp = Nothing
                Dim biasValue As TermiteDecimal = dpaBias.GetValue_Decimal(index)

                ' Null and too-small values are Serious; too-large values are only an
                ' OnlineWarning, and values equal to a limit raise nothing.
                If biasValue.IsNull Then
                    conflicts.Add("BCC-0003", String.Format(cValueIsNull, biasBreezeRec.UserFriendlyItemName), ConflictSeverity.Serious, timestamp, itemNames)
                ElseIf biasValue.Value < MinValue_BiasFactor Then
                    conflicts.Add("BCC-0004", String.Format(cValueTooSmall, biasBreezeRec.UserFriendlyItemName, biasValue.Value, MinValue_BiasFactor), ConflictSeverity.Serious, timestamp, itemNames)
                ElseIf biasValue.Value > MaxValue_BiasFactor Then
                    conflicts.Add("BCC-0005", String.Format(cValueTooLarge, biasBreezeRec.UserFriendlyItemName, biasValue.Value, MaxValue_BiasFactor), ConflictSeverity.OnlineWarning, timestamp, itemNames)
                End If
            End If
        Next index

    End Sub

End Module
