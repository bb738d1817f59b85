' Checks each unit's hourly MATS startup/shutdown codes against the unit's operating time for the
' monitoring plan's facility, and records suspicious hours in the conflict collection. Run picks
' the configuration records for the MATS flag parameter. It finds the matching op-time and op-code
' data arrays by assembled item name and hands each complete pair to CheckHourlyOpCodes, which
' walks the hours in index order.
Option Strict On

Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General

Imports Lantarel.Common.CedarAxBridge

Module MATSOpCodeCheck

    ''' <summary>
    ''' In these message templates, {0} is the item's user-friendly name and {1} is the code as
    ''' read.
    ''' </summary>
    Private Const cOfflineCode As String = "{0} (SU/SD indicated for an offline hour)."
    Private Const cInvalidCode As String = "{0} ('{1}' is not a valid operating code.)"
    Private Const cOfflinePC As String = "{0} ('{1}' is unusual for an online hour)."

    Public Function Run(ByVal di As DIWrapper, ByVal mp As MonitoringPlan, ByVal breezeRecords As BreezeHourlyConfigDictionary, ByVal rawHourlyData As DPADictionary, ByVal conflicts As ConflictCollection) As Boolean
        Dim ok As Boolean = True

        Dim uopTimeKey As String = ""
        Dim uopCodeKey As String = ""
        Dim uopTimeData As IDPANumeric = Nothing
        Dim uopCodeData As IDPANumeric = Nothing

        ' Look at all parameter = 1020 keys (can't check MATS op code unless have corresponding timeopkey)
        For Each br As BreezeHourlyConfigRecord In breezeRecords.Values
            ' Only records of this plan's facility, for the MATS SU/SD flag, whose data can be
            ' loaded for the quarter are checked; all others are skipped without affecting the
            ' result.
            If br.ORIS = mp.ORISCode_ _
            AndAlso br.Parameter = BreezeHourlyParameterEnum.Unit_MATSSUSDFlag _
            AndAlso br.CanLoadDPAForQuarter = True Then

                Dim dpasFound As Boolean = True
                ' Both keys are built from the same facility and unit ID, so the op-time and
                ' op-code arrays found belong to the same unit.
                uopTimeKey = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time, Nothing)
                uopCodeKey = HourlyParameterFunctions.AssembleItemName(br.ORIS, br.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_MATSSUSDFlag, Nothing)
                uopTimeData = TryCast(rawHourlyData.ItemOrNothing(uopTimeKey), IDPANumeric)
                uopCodeData = TryCast(rawHourlyData.ItemOrNothing(uopCodeKey), IDPANumeric)

                ' Get op time data
                If uopTimeData Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0436", _
                    "Can't check MATS operating code because unit op-time DPA is missing.", _
                    "Key=" & br.ItemName, "OpTimeKey=" & uopTimeKey)
                    dpasFound = False
                End If

                ' Get op code data
                If uopCodeData Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0437", _
                    "Can't check MATS operating code because unit op-code DPA is missing.", _
                    "Key=" & br.ItemName, "OpCodeKey=" & uopCodeKey)
                    dpasFound = False
                End If

                If dpasFound Then
                    ' And does not short-circuit, so the check still runs and adds conflicts even
                    ' after an earlier unit has already set ok to False.
                    ok = ok And CheckHourlyOpCodes(di, br, uopTimeData, uopCodeData, conflicts)
                End If

                ' A missing array makes the whole run return False, though the remaining units are
                ' still checked.
                ok = ok And dpasFound
            End If
        Next

        Return ok
    End Function

    Private Function CheckHourlyOpCodes(ByVal di As DIWrapper, ByVal br As BreezeHourlyConfigRecord, ByVal opTimes As IDPANumeric, ByVal opCodes As IDPANumeric, ByVal errs As ConflictCollection) As Boolean
        Dim ok As Boolean = True

        ' One item-name array is built per record and shared by every conflict raised for it.
        Dim affectedItems() As OneConflict.OneConflictItemName = New OneConflict.OneConflictItemName() {New OneConflict.OneConflictItemName(br.ItemName)}
        Dim opTime As TermiteDecimal
        Dim opCode As TermiteDecimal

        ' We can assume that the lengths of the PDAs are identical (and correctly aligned).
        ' This is up to the INDC code... if the lengths differ or they're not aligned, this code look at wrong values.
        For i As Integer = 0 To opCodes.Count - 1
            opTime = opTimes.GetValue_Decimal(i)
            opCode = opCodes.GetValue_Decimal(i)

            ' Hours where either value is null raise nothing. The branches are exclusive and tried
            ' in order, so a zero op time with a startup or shutdown code gives only the offline
            ' warning even if that code is not in PCEnum, and a zero op time with any other
            ' defined code raises nothing.
            If opCode.IsNull = False AndAlso opTime.IsNull = False Then
                ' Is it offline with an SU/SD code?
                If opTime = 0 AndAlso (di.Utils_MATSStartupCodes.Contains(CInt(opCode)) OrElse _
                   di.Utils_MATSShutdownCodes.Contains(CInt(opCode))) Then

                    ' The hour's stamp comes from the op-code array, and ConflictCollection.Add
                    ' treats a Date.MinValue stamp as all hours.
                    errs.Add("BCC-0438", String.Format(cOfflineCode, br.UserFriendlyItemName), _
                        ConflictSeverity.OfflineWarning, opCodes.TimestampForIndex(i), affectedItems)

                ElseIf [Enum].IsDefined(GetType(PCFunctions.PCEnum), CInt(opCode)) = False Then
                    ' Not a valid operating code
                    errs.Add("BCC-0439", String.Format(cInvalidCode, br.UserFriendlyItemName, opCode), _
                     ConflictSeverity.OnlineWarning, opCodes.TimestampForIndex(i), affectedItems)

                ElseIf opTime <> 0 AndAlso CInt(opCode) = CInt(PCFunctions.PCEnum.None) Then
                    ' An offline PC code in an online hour
                    errs.Add("BCC-0440", String.Format(cOfflinePC, br.UserFriendlyItemName, opCode), _
                     ConflictSeverity.Info, opCodes.TimestampForIndex(i), affectedItems)
                End If
            End If
        Next

        ' ok is never cleared here, so Run's result reflects only missing arrays, not the
        ' conflicts found.
        Return ok
    End Function

End Module
