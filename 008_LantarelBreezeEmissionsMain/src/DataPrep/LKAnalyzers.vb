Option Strict On
Option Explicit On

Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General
Imports Lantarel.Common.General.CalendarRoutines

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
''' <summary>
''' Procedures for handling LK analyzer usage periods
''' </summary>
Public Class LKAnalyzers

    ''' <summary>
    ''' Only shared members, so no instance can be created.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' This procedure checks to see whether there are any Like-Kind CID Usage
    ''' periods defined for the state monitoring plan of a given quarter.  If so,
    ''' then the Hourly Parameter CIDs are modified accordingly.
    ''' </summary>
    ''' <param name="mp">The state monitoring plan for the given quarter</param>
    ''' <param name="firstDateInQuarter">The first day of the quarter</param>
    ''' <param name="rawHourlyData">Raw hourly calculation-component data from DatExtractor (prior to Substitute Data Routine)</param>
    ''' <param name="listOfLKUsagePeriods">List of Like-Kind Analyzer Usage period specified in the LKAnalyzer table of eBECAT.</param>
    ''' <returns>True if there's no problem.  False otherwise.</returns>
    Public Shared Function ModifyHourlyCIDs(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, _
                                     ByVal rawHourlyData As DPADictionary, _
                                     ByVal listOfLKUsagePeriods As IList(Of ILKAnalyzerUsagePeriod)) As Boolean

        Dim returnFlag = True
        Dim lastDateInQuarter = GetLastDateTimeInQuarter(firstDateInQuarter)

        ' If there are no usage periods, then return returnFlag right away.
        If (listOfLKUsagePeriods Is Nothing OrElse listOfLKUsagePeriods.Count = 0) Then
            ' Nothing is changed and the result is True.
            Return returnFlag
        End If

        ' Next check each LK usage period to see if any inside the given quarter
        ' For each of these defined periods, replace the hourly CIDs with the original CID.
        For Each lkPeriod In listOfLKUsagePeriods
            ' Inclusive overlap test: a period from Mar 15 to May 2 overlaps a quarter from Apr 1
            ' to Jun 30.
            If (lkPeriod.FirstDateHour <= lastDateInQuarter AndAlso lkPeriod.LastDateHour >= firstDateInQuarter) Then

                ' Ignore any inconsistent LK periods
                If (mp.IsLKUsagePeriodValid(lkPeriod) = False) Then
                    ' We'll raise an error later when we check the LK period thoroughly.
                    Continue For
                End If

                Dim primaryComponent = mp.FindUnitStackPipe_(lkPeriod.UnitStackID).FindComponent_(lkPeriod.OriginalCID)
                Dim secondKey As String = Nothing
                ' secondKey comes back set only for an O2 component with a WetDry basis, so both
                ' its wet and dry DPAs get changed.
                Dim rawDPAKey = GetRawDPAKey(lkPeriod, mp.ORISCode_(), lkPeriod.UnitStackID, primaryComponent, secondKey)
                ' And rather than AndAlso, so every overlapping period is still processed after an
                ' earlier failure; the flag stays False once any call fails.
                returnFlag = returnFlag And ChangeHourlyCIDsForOneLKPeriod(rawHourlyData, rawDPAKey, lkPeriod)
                If (Not String.IsNullOrEmpty(secondKey)) Then
                    returnFlag = returnFlag And ChangeHourlyCIDsForOneLKPeriod(rawHourlyData, secondKey, lkPeriod)
                End If
            End If
        Next

        Return returnFlag

    End Function

    ''' <summary>
    ''' Return raw hourly key for both the primary key and, if needed, the moisture key
    ''' </summary>
    Private Shared Function GetRawDPAKey(ByVal lkPeriod As ILKAnalyzerUsagePeriod, ByVal oris As Integer, ByVal uspID As String, _
                                  ByVal primaryComponent As ComponentData, _
                                  Optional ByRef secondKey As String = Nothing) As String

        Dim returnKey As String = Nothing
        ' Reset so a caller never keeps a key from an earlier call.
        secondKey = Nothing

        ' Verify that LK Period's CID is equal to the given primary component's CID
        If (primaryComponent.CID_() <> lkPeriod.OriginalCID) Then
            ' A mismatch returns Nothing as the key, after the warning.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0927", _
                  String.Format("LK analyzer usage: CID '{0}' doesn't match '{1}'.", primaryComponent.CID_(), lkPeriod.OriginalCID))

        ElseIf (primaryComponent.ComponentTypeCode = ComponentTypeCodeType.CO2) Then
            returnKey = HourlyParameterFunctions.AssembleItemName(oris, uspID, BreezeHourlyParameterEnum.CO2_CID, Nothing)

        ElseIf (primaryComponent.ComponentTypeCode = ComponentTypeCodeType.SO2) Then
            returnKey = HourlyParameterFunctions.AssembleItemName(oris, uspID, BreezeHourlyParameterEnum.SO2ppm_CID, Nothing)

        ElseIf (primaryComponent.ComponentTypeCode = ComponentTypeCodeType.FLOW) Then
            returnKey = HourlyParameterFunctions.AssembleItemName(oris, uspID, BreezeHourlyParameterEnum.Flow_CID, Nothing)

        ElseIf (primaryComponent.ComponentTypeCode = ComponentTypeCodeType.O2) Then
            If (primaryComponent.BasisCode = BasisCodeType.NotSet) Then
                ' Oops, no basis for this O2 component so we can't determine which DPA to use.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0928", _
                  String.Format("LK analyzer usage: no moisture basis is defined for O2 component '{0}'. Can't change LK analyzer CID.", _
                  primaryComponent.CID_(), lkPeriod.OriginalCID))
                returnKey = Nothing

            ElseIf (primaryComponent.BasisCode = BasisCodeType.Wet) Then
                returnKey = HourlyParameterFunctions.AssembleItemName(oris, uspID, BreezeHourlyParameterEnum.O2Wet_CID, Nothing)

            ElseIf (primaryComponent.BasisCode = BasisCodeType.Dry) Then
                returnKey = HourlyParameterFunctions.AssembleItemName(oris, uspID, BreezeHourlyParameterEnum.O2Dry_CID, Nothing)

            ElseIf (primaryComponent.BasisCode = BasisCodeType.WetDry) Then
                ' WetDry needs both the wet and the dry DPA; the wet key is returned and the dry
                ' key goes out through secondKey.
                returnKey = HourlyParameterFunctions.AssembleItemName(oris, uspID, BreezeHourlyParameterEnum.O2Wet_CID, Nothing)
                secondKey = HourlyParameterFunctions.AssembleItemName(oris, uspID, BreezeHourlyParameterEnum.O2Dry_CID, Nothing)
            End If

        Else
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0929", _
                  "Unknown component type; can't determine raw hourly DPA key. Can't change LK analyzer CID.", _
                  New String() {"UnitID=" & uspID, "CID=" & primaryComponent.CID_()})
        End If

        Return returnKey

    End Function

    ''' <summary>
    ''' Replace LKCID with orig CID for given timespan
    ''' </summary>
    Private Shared Function ChangeHourlyCIDsForOneLKPeriod(ByVal rawHourlyData As DPADictionary, _
                                                    ByVal dvaKey As String, _
                                                    ByVal lkp As ILKAnalyzerUsagePeriod) As Boolean
        Dim retFlag = True

        ' Get the appropriate DVA
        ' Note that BasisCode is already checked when reading the LkAnalyzerUsagePeriod table.
        Dim dva = DirectCast(rawHourlyData.ItemOrNothing(dvaKey), DPA(Of String))
        If (dva Is Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0930", _
                  "Raw hourly DPA does not exist. Can't change LK analyzer CID.", _
                  New String() {"Key=" & dvaKey, "PrimaryCID=" & lkp.OriginalCID, "LKCID=" & lkp.LikeKindCID})
            ' A missing DPA makes the overall result False, but the caller goes on with its other
            ' periods.
            retFlag = False
        Else

            ' To avoid an error, change the loop limits in case the LK Usage Period extends beyond the quarter.
            Dim sdtLoop = lkp.FirstDateHour
            Dim edtLoop = lkp.LastDateHour
            ' Clamp to the DPA's range so a period running past the quarter never reads outside
            ' it. Example: period Mar 20 05 to Apr 10 12 with a DPA of Apr 1 00 to Jun 30 23 loops
            ' Apr 1 00 to Apr 10 12.
            If (sdtLoop < dva.BeginDate) Then sdtLoop = dva.BeginDate
            If (edtLoop > dva.EndDate) Then edtLoop = dva.EndDate

            ' Look for hours in the primary component that is in the like-kind usage range and set it to the parent CID
            Dim countChanges = 0
            Dim checkDate = sdtLoop
            ' Both ends are inclusive, stepping one hour. If the period lies wholly outside the
            ' DPA, the start is past the end and no hour is touched.
            Do While checkDate <= edtLoop
                ' Only hours holding OriginalCID are changed to LikeKindCID; hours with any other
                ' CID are left as they are, and only changed hours are counted.
                If (dva.GetValue(checkDate) = lkp.OriginalCID) Then
                    dva.SetValue(checkDate, lkp.LikeKindCID)
                    countChanges += 1
                End If
                checkDate = checkDate.AddHours(1)
            Loop

            ' Raised even when zero hours changed, with the clamped range.
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.User, "BEM-0931", _
                String.Format("Replaced CID '{0}' with CID '{1}' for {2} hours from {3} thru {4}.", _
                              lkp.OriginalCID, lkp.LikeKindCID, countChanges, sdtLoop.ToString("yyyy/MM/dd HH"), edtLoop.ToString("yyyy/MM/dd HH")), _
                New String() {"Key=" & dvaKey})
        End If

        Return retFlag

    End Function

End Class
End Namespace
