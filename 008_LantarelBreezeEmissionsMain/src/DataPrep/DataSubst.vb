Imports Lantarel.Breeze.General.MODCFunctions

Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Lantarel.Common.General.StringRoutines

Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.DataSubst.CDSDefs
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

''' <summary>Provides functions to assist with missing data substitution.</summary>
Friend Class DataSubst

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A substituted value equal to this is treated as not substituted. CopySubstValueToDPA reports
    ''' BEM-1276 and returns False, but the value is still written to the DPA.
    ''' </summary>
    Friend Const CDSWronglySubstitutedValue As Decimal = 9999D

#Region " Public methods "

#Region " Methods that do PMA and data substitution "

    ''' <summary>Perform PMA, missing data substitution, and LOCF for the Standard 7.5 NOx/Flow algorithms.</summary>
    ''' <param name="dpaAddOnControlStatus">Pass null if there are no add-on controls.</param>
    ''' <param name="history">Historical MODC/MID data.</param>
    ''' <param name="historyParam">Main stack NOx ppm, NOx lb/hr, or stack flow</param>
    ''' <param name="mdpStart">Data substitution starts with the beginning of the previous calendar year.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function PreparePMAAndSubstituteData_NOxFlow_Standard75(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                    ByVal dpaUnitTime As IDPANumeric, ByVal dpaPMA As IDPANumeric, _
                                                                    ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal dpaAddOnControlStatus As IDPANumeric, _
                                                                    ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                    ByVal mdpStart As Date, ByVal isDataMissing As Boolean) As Boolean

        Dim success As Boolean = True

        ' assign to some intermediate variables to make the code easier to understand
        Dim firstUnitTime As Date = dpaUnitTime.BeginDate
        Dim lastUnitTime As Date = dpaUnitTime.EndDate
        Dim hoursInUnitTime As Integer = dpaUnitTime.Count

        ' decide which param to use
        Dim emissionDesc As String = Nothing
        Select Case historyParam
            Case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC : emissionDesc = "NOx ppm"
            Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC : emissionDesc = "NOx emission rate"
            Case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC : emissionDesc = "Stack flow"
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0417", _
                            "Illegal history parameter. Cannot substitute missing data.", _
                            "Param=" & historyParam.ToString)
                Return False
        End Select

        ' Constructs mds object and populates it from history.
        Dim mds As New SimpleWrappers.NOxAndStackFlowStandardSubst(mdpStart, 10)
        ' The window starts at the later of the unit time start and mdpStart. hoursWeCareAbout
        ' counts both ends. For example, 00:00 through 23:00 on the same day gives 23 + 1 = 24.
        Dim firstDateWeCareAbout As Date = firstUnitTime
        If (firstDateWeCareAbout < mdpStart) Then firstDateWeCareAbout = mdpStart
        Dim hoursWeCareAbout As Integer = CInt(DateDiff(DateInterval.Hour, firstDateWeCareAbout, lastUnitTime) + 1)
        ' The history loader gets firstUnitTime, not the clamped window start. It takes that date
        ' as the first date of the quarter.
        success = success And LoadHistoryDataIntoMDSObject_NOxFlow(emissionDesc, mp, usp, history, historyParam, mds, firstUnitTime)
        ' Too little history only raises a warning. PMA and substitution still go ahead with
        ' whatever the pool holds.
        If Not mds.HasEnoughData(firstDateWeCareAbout) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0614", String.Format("MDS object doesn't have enough data to perform {0} data substitution.", emissionDesc), _
                                "FirstDate=" & firstDateWeCareAbout, "Key=" & dpaValueAdj.Key)
        End If

        ' Determine PMA
        success = success And GetPMA(emissionDesc, firstDateWeCareAbout, hoursWeCareAbout, dpaUnitTime, mds, dpaPMA, "BEM-0420")

        ' now perform data substitution
        If Not isDataMissing Then
            ' When no data is missing, only PMA is computed. Substitution and the add-on control
            ' check are both skipped.
            Return success
        End If

        Dim substitutedDataValues As CDSSubstitutionDataArray = mds.GetSubstitutedValues(firstDateWeCareAbout, hoursWeCareAbout, True)
        success = success And LoadSubstitutedDataIntoDPA(emissionDesc, firstDateWeCareAbout, substitutedDataValues, dpaValueAdj, dpaMODC)
        If success Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BEM-0424", _
                                        String.Format("Substituted {0} missing {1} values.", substitutedDataValues.DataCount, emissionDesc))
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Normal, "BEM-0425", _
                                        String.Format("{0} missing data substitution failed.", emissionDesc))
        End If

        ' This call runs even when substitution failed, because And evaluates both sides. With a
        ' Nothing add-on control status it does nothing and returns True.
        success = success And UseMPCMERIfAddOnControlsNotOperatingProperly(usp, firstUnitTime, firstDateWeCareAbout, dpaValueAdj, dpaMODC, dpaAddOnControlStatus, historyParam, emissionDesc)

        Return success

    End Function

    ''' <summary>Perform PMA, missing data substitution, and LOCF for the Standard 7.5 NOx Rate with Part 75 Primary Bypass algorithms.</summary>
    ''' <param name="dpaNOxRateMID">DPA of the NOx Rate MID for the previous hour.</param>
    ''' <param name="dpaAddOnControlStatus">Pass null if there are no add-on controls.</param>
    ''' <param name="history">Historical MODC/MID data.</param>
    ''' <param name="mdpStart">Data substitution starts with the beginning of the previous calendar year.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function PreparePMAAndSubstituteData_NOxRateWithPBStack_Standard75(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                    ByVal dpaUnitTime As IDPANumeric, ByVal dpaPMA As IDPANumeric, ByVal dpaNOxRateMID As IDPA, ByVal dpaNOxRateStackType As IDPA, _
                                                                    ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal dpaAddOnControlStatus As IDPANumeric, _
                                                                    ByVal history As HistoryData, ByVal mdpStart As Date, ByVal isDataMissing As Boolean) As Boolean

        Dim success As Boolean = True
        Dim nDataSubstValues_OnMainStack As Integer = 0
        Dim nDataSubstValues_OnPrimaryBypassStack As Integer = 0

        ' assign to some intermediate variables to make the code easier to understand
        Dim firstUnitTime As Date = dpaUnitTime.BeginDate
        Dim lastUnitTime As Date = dpaUnitTime.EndDate
        Dim hoursInUnitTime As Integer = dpaUnitTime.Count

        ' get emissionDesc
        Dim emissionDesc As String = "NOx emission rate"

        'find firstDateWeCareAbout
        Dim firstDateWeCareAbout As Date = firstUnitTime
        If (firstDateWeCareAbout < mdpStart) Then firstDateWeCareAbout = mdpStart
        Dim hoursWeCareAbout As Integer = CInt(DateDiff(DateInterval.Hour, firstDateWeCareAbout, lastUnitTime) + 1)

        Dim swappedStackData As Boolean
        ' note the datetime loop --
        Dim firstDateWeCareAboutInCurrentLoop As Date = firstDateWeCareAbout
        Dim hoursWeCareAboutInCurrentLoop As Integer = hoursWeCareAbout

        ' Determine PMA and do data substitution

        Do

            ' BEM-1278 -- "Performing {0} PMA calculation and data substitution for {1} thru {2}"
            '   let {0} = description of this PMA/data substitution scenario, e.g. [standard 7.5]
            '   let {1} = first date we need to do data substitution for
            '   let {2} = last date we need to consider
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1278", String.Format("Performing {0} PMA calculation and data substitution for {1} thru {2}", emissionDesc, _
                                                                                        firstDateWeCareAboutInCurrentLoop.ToString("yyyy/MM/dd HH:00"), _
                                                                                        lastUnitTime.ToString("yyyy/MM/dd HH:00")))
            ' The flag is reset on every pass. The loop then exits unless the load step reports a
            ' stack swap. Each swap restarts the window one hour after the swap hour, so the start
            ' only moves forward and the loop ends.
            swappedStackData = False

            ' All three pools are rebuilt from history on every pass. No pool state from a
            ' previous pass carries into the next.
            Dim mds As New SimpleWrappers.NOxAndStackFlowStandardSubst(mdpStart, 10)
            Dim mds_nox_conc_mainstack As New SimpleWrappers.NOxAndStackFlowStandardSubst(mdpStart, 10)
            Dim mds_nox_conc_pribypstack As New SimpleWrappers.NOxAndStackFlowStandardSubst(mdpStart, 10)

            ' VB And does not short-circuit. Every load and GetPMA call runs even after an earlier
            ' one has failed, and success only records that something failed.
            success = success And LoadHistoryDataIntoMDSObject_NOxFlow(emissionDesc, mp, usp, history, HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, mds, firstUnitTime)
            If Not mds.HasEnoughData(firstDateWeCareAboutInCurrentLoop) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1280", String.Format("MDS object doesn't have enough data to perform {0} data substitution.", emissionDesc), _
                                            "FirstDate=" & firstDateWeCareAboutInCurrentLoop, "Key=" & dpaValueAdj.Key)
            End If

            success = success And LoadHistoryDataIntoMDSObject_NOxFlow(emissionDesc, mp, usp, history, HistoryLoadableHourlyParameter.NOxRate_MainStack_ValueAdjWithMC, mds_nox_conc_mainstack, firstUnitTime)
            If Not mds_nox_conc_mainstack.HasEnoughData(firstDateWeCareAboutInCurrentLoop) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1282", String.Format("MDS object doesn't have enough data to perform {0} data substitution.", emissionDesc), _
                                            "FirstDate=" & firstDateWeCareAboutInCurrentLoop, "Key=" & dpaValueAdj.Key)
            End If

            success = success And LoadHistoryDataIntoMDSObject_NOxFlow(emissionDesc, mp, usp, history, HistoryLoadableHourlyParameter.NOxRate_PrimaryBypass_ValueAdjWithMC, mds_nox_conc_pribypstack, firstUnitTime)
            If Not mds_nox_conc_pribypstack.HasEnoughData(firstDateWeCareAboutInCurrentLoop) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1284", String.Format("MDS object doesn't have enough data to perform {0} data substitution.", emissionDesc), _
                                            "FirstDate=" & firstDateWeCareAboutInCurrentLoop, "Key=" & dpaValueAdj.Key)
            End If

            ' Determine PMA
            success = success And GetPMA(emissionDesc, firstDateWeCareAboutInCurrentLoop, hoursWeCareAboutInCurrentLoop, dpaUnitTime, mds, dpaPMA, "BEM-1285")

            ' now perform data substitution
            If Not isDataMissing Then
                ' When nothing is missing, only the first pass runs and the add-on control step
                ' below is skipped.
                Return success
            End If

            ' create new temp pma dpas on which to perform data substitution
            mds_nox_conc_mainstack.ExplicitAvailabilities = mds.GetAvailabilities(firstDateWeCareAboutInCurrentLoop, hoursWeCareAboutInCurrentLoop)
            ' Both concentration pools take the availabilities computed from the NOx rate pool
            ' over the same window. This must be done before the GetPMA and GetSubstitutedValues
            ' calls on those pools below.
            mds_nox_conc_pribypstack.ExplicitAvailabilities = mds.GetAvailabilities(firstDateWeCareAboutInCurrentLoop, hoursWeCareAboutInCurrentLoop)
            ' The PMA for each concentration pool goes into a clone, so dpaPMA keeps the NOx rate
            ' PMA computed above.
            Dim pma_mainstack_tmp As IDPANumeric = CType(dpaPMA.Clone("BEM-1286"), IDPANumeric)
            success = success And GetPMA(emissionDesc, firstDateWeCareAboutInCurrentLoop, hoursWeCareAboutInCurrentLoop, dpaUnitTime, mds_nox_conc_mainstack, pma_mainstack_tmp, "BEM-1287")
            Dim pma_pribypstack_tmp As IDPANumeric = CType(dpaPMA.Clone("BEM-1288"), IDPANumeric)
            success = success And GetPMA(emissionDesc, firstDateWeCareAboutInCurrentLoop, hoursWeCareAboutInCurrentLoop, dpaUnitTime, mds_nox_conc_pribypstack, pma_pribypstack_tmp, "BEM-1289")

            ' get substituted values from each appropriate mds
            Dim substitutedDataValues_mainstack As CDSSubstitutionDataArray = mds_nox_conc_mainstack.GetSubstitutedValues(firstDateWeCareAboutInCurrentLoop, hoursWeCareAboutInCurrentLoop, False)
            Dim substitutedDataValues_pribypstack As CDSSubstitutionDataArray = mds_nox_conc_pribypstack.GetSubstitutedValues(firstDateWeCareAboutInCurrentLoop, hoursWeCareAboutInCurrentLoop, False)

            ' Load up the dpas with the substituted data, and detect if the mainstack and primary bypass stack values have got switched.
            Dim lastHourOfSubstitution As Date = Nothing
            ' The two counters are passed ByRef and are never reset in this method. They
            ' accumulate across all passes, and their totals are reported after the loop.
            success = success And LoadSubstitutedDataIntoDPA_NOxRateWithPBStack(emissionDesc, firstDateWeCareAboutInCurrentLoop, _
                                                                                substitutedDataValues_mainstack, substitutedDataValues_pribypstack, _
                                                                                dpaNOxRateStackType, _
                                                                                dpaValueAdj, dpaMODC, _
                                                                                dpaNOxRateMID, _
                                                                                swappedStackData, lastHourOfSubstitution, _
                                                                                nDataSubstValues_OnMainStack, nDataSubstValues_OnPrimaryBypassStack)

            ' Check to see if the mainstack and primary bypass stack values have got switched.
            If swappedStackData Then

                ' If so, redo data substitution from the last hour substituted to the end of the quarter basing the
                '   substitution on the primary bypass stack values
                firstDateWeCareAboutInCurrentLoop = lastHourOfSubstitution.AddHours(1)
                ' The window is inclusive at both ends. For example, a swap at 10:00 on the last
                ' day, with lastUnitTime at 23:00, gives a restart at 11:00 and 13 hours.
                hoursWeCareAboutInCurrentLoop = CInt(DateDiff(DateInterval.Hour, firstDateWeCareAboutInCurrentLoop, lastUnitTime) + 1)

                ' BEM-1290 -- "{0} data substitution for {1} affects PMA and MDS for remainder of quarter"
                '    let {0} = emission parameter
                '    let {1} = timestamp for location in mp where stacks were swapped
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1290", String.Format("{0} data substitution for {1} affects PMA and MDS for remainder of quarter", emissionDesc, _
                                                                                        lastHourOfSubstitution.ToString("yyyy/MM/dd HH:00")))
            End If
        Loop Until Not swappedStackData

        ' BEM-1291 -- "Substituted {0} missing {1} values using main stack data pool."
        '   let {0} = # of substituted data
        '   let {1} = emission desc, e.g. [NOx rate]
        ' BEM-1292 -- "Substituted {0} missing {1} values using primary bypass stack data pool."
        If success Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BEM-1291", _
                                        String.Format("Substituted {0} missing {1} values using main stack data pool.", nDataSubstValues_OnMainStack, emissionDesc))
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BEM-1292", _
                                        String.Format("Substituted {0} missing {1} values using primary bypass stack data pool.", nDataSubstValues_OnPrimaryBypassStack, emissionDesc))
        Else
            ' BEM-1293 -- "{0} missing data substitution failed."
            ' let {0} = emission desc, e.g. [NOx rate]
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Normal, "BEM-1293", _
                                        String.Format("{0} missing data substitution failed.", emissionDesc))
        End If

        ' This uses the original firstDateWeCareAbout, not the start of the last pass. The add-on
        ' control check therefore covers the whole window, including hours substituted in earlier
        ' passes.
        success = success And UseMPCMERIfAddOnControlsNotOperatingProperly(usp, firstUnitTime, firstDateWeCareAbout, dpaValueAdj, dpaMODC, dpaAddOnControlStatus, HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, emissionDesc)

        Return success

    End Function

    Private Shared Function GetPMA(ByVal emissionDesc As String, ByVal firstDateWeCareAbout As Date, ByVal hoursWeCareAbout As Integer, ByVal dpaUnitTime As IDPANumeric, _
                            ByVal mds As SimpleWrappers.IGetAvailabilities, ByVal dpaPMA As IDPANumeric, ByVal locationCode As String) As Boolean
        Try
            Dim availabilities As CDSMonitorDataArray = mds.GetAvailabilities(firstDateWeCareAbout, hoursWeCareAbout)
            Dim mds_data As CDSMonitorData
            Dim idx As Integer = 0
            ' The availability array starts at firstDateWeCareAbout. idx rises once per hour
            ' whether the unit operated or not, so availability idx lines up with DPA hour i. For
            ' example, if the window starts at DPA index 48, DPA hour 50 reads availability 2.
            Dim indexOfFirstDateWeCareAbout As Integer = dpaUnitTime.IndexForTimestamp(firstDateWeCareAbout)
            For i As Integer = indexOfFirstDateWeCareAbout To dpaUnitTime.Count - 1
                ' Only hours with unit operating time above zero get a PMA. Non-operating hours
                ' keep whatever dpaPMA already held.
                If dpaUnitTime.GetValue_Decimal(i).ValueOrZero > 0 Then
                    mds_data = availabilities.RetrieveByIndex(idx)
                    dpaPMA.SetValue(i, CType(CDec(mds_data.Value), TermiteDecimal))
                End If
                idx += 1
            Next

            Return True

        Catch ex As Exception
            ' Any exception, such as an availability index past the end, is reported with the
            ' caller's locationCode and turns into False. PMA values already written before the
            ' exception stay in dpaPMA.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1238", String.Format("Can't determine {0} PMA (% availability). {1} [{2}]", emissionDesc, ex.Message, locationCode), _
                    "Key=" & dpaPMA.Key)
            Return False

        End Try
    End Function

    Private Shared Function UseMPCMERIfAddOnControlsNotOperatingProperly(ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                               ByVal firstDateInQuarter As Date, ByVal firstDateWeCareAbout As Date, _
                                                                               ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal dpaAddOnControlStatus As IDPANumeric, _
                                                                               ByVal historyParam As HistoryLoadableHourlyParameter, ByVal emissionDesc As String) As Boolean

        Dim success As Boolean = True

        ' A Nothing status means there are no add-on controls. The method leaves the DPAs
        ' untouched and reports success.
        If dpaAddOnControlStatus Is Nothing Then Return success

        Dim dpaMPCMER As IDPANumeric = Nothing
        ' Only NOx ppm and NOx rate have an MPC/MER source here. Any other parameter, such as
        ' stack flow, with a non-Nothing status falls to BEM-1294 and returns False.
        Select Case historyParam

            Case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC

                dpaMPCMER = New DPANumeric(Of TermiteDecimal)("NOxMPC", firstDateInQuarter, "NOxMPC")

                ' get mpcs from monitoring span data
                Dim mpcDPA As DPA(Of MonitoringSpanData) = usp.GetMonitoringSpanDPAForQuarter_(firstDateInQuarter, XmlMonPlan.ComponentTypeCodeType.NOx, SpanScaleCodeType.HIGH)
                ' Index i of the span DPA is written to index i of the new DPA, so both must start
                ' at firstDateInQuarter. Hours with no span data get Null.
                ' ReplaceUncontrolledDataInDPA then reports those hours one at a time.
                For i As Integer = 0 To mpcDPA.Count - 1
                    Dim msd As MonitoringSpanData = mpcDPA.GetValue(i)
                    If msd IsNot Nothing Then
                        dpaMPCMER.SetValue(i, CType(msd.MPCValue_(), TermiteDecimal))
                    Else
                        dpaMPCMER.SetValue(i, TermiteDecimal.Null)
                    End If
                Next

            Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC

                dpaMPCMER = New DPANumeric(Of TermiteDecimal)("NOxMER", firstDateInQuarter, "NOxMER")

                ' get mers from monitoring default data
                Dim mdDPA As DPA(Of MonitoringDefaultData) = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, DefaultParameterCodeType.NOxRate, "NFS", Nothing, Nothing)
                ' This follows the same index alignment and Null rule as the MPC branch above,
                ' using the NOx rate default values.
                For i As Integer = 0 To mdDPA.Count - 1
                    Dim mdd As MonitoringDefaultData = mdDPA.GetValue(i)
                    If mdd IsNot Nothing Then
                        dpaMPCMER.SetValue(i, CType(mdd.DefaultValue, TermiteDecimal))
                    Else
                        dpaMPCMER.SetValue(i, TermiteDecimal.Null)
                    End If
                Next

        End Select

        ' dpaMPCMER is still Nothing only when the parameter matched neither NOx case.
        If dpaMPCMER IsNot Nothing Then
            success = success And ReplaceUncontrolledDataInDPA(emissionDesc, firstDateWeCareAbout, _
                                                                dpaValueAdj, dpaMODC, dpaAddOnControlStatus, _
                                                                dpaMPCMER)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1294", String.Format("Unable to determine MPC/MER for {0}", emissionDesc))
            success = False
        End If

        Return success

    End Function

    Private Shared Function LoadHistoryDataIntoMDSObject_NOxFlow(ByVal emissionDesc As String, _
                                                                ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                ByVal mds As SimpleWrappers.NOxAndStackFlowStandardSubst, _
                                                                ByVal firstDateInQuarter As Date) As Boolean

        Dim success As Boolean = True
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        ' historyParam_mpc is only a label for messages. The MDA that is actually looked up is
        ' keyed by historyParam_mer.
        Dim historyParam_mpc As String = Nothing
        Dim historyParam_mer As HistoryLoadableHourlyParameter
        ' An enum set to Nothing holds 0, and the check before loading the bias-corrected data
        ' treats 0 as unset. Only NOx rate and main stack NOx ppm set these two parameters, so the
        ' primary bypass and flow pools load without them.
        Dim historyParam_bc As HistoryLoadableHourlyParameter = Nothing
        Dim historyParam_aos As HistoryLoadableHourlyParameter = Nothing
        Select Case historyParam
            Case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC
                historyParam_mpc = "NOx MPC"
                historyParam_mer = HistoryLoadableHourlyParameter.NOxppm_MPC

            Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, _
                HistoryLoadableHourlyParameter.NOxRate_MainStack_ValueAdjWithMC
                historyParam_mpc = "NOx MER"
                historyParam_mer = HistoryLoadableHourlyParameter.NOxRate_MER
                historyParam_bc = HistoryLoadableHourlyParameter.NOxRate_MCR
                historyParam_aos = HistoryLoadableHourlyParameter.NOx_AddOnControlsOk

            Case HistoryLoadableHourlyParameter.NOxRate_PrimaryBypass_ValueAdjWithMC
                historyParam_mpc = "NOx MER"
                historyParam_mer = HistoryLoadableHourlyParameter.NOxRate_MER

            Case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC
                historyParam_mpc = "MPF"
                historyParam_mer = HistoryLoadableHourlyParameter.Flow_MPF

            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0426", _
                            String.Format("Illegal history parameter. Cannot substitute {0} missing data.", emissionDesc), _
                            "Param=" & historyParam.ToString)
                Return False
        End Select

        ' Get the history data.
        Dim mda_param_data_pmaunitop As CDSMonitorDataArray = Nothing
        Dim mda_param_data As CDSMonitorDataArray
        Dim mda_param_data_mer As CDSMonitorDataArray
        Dim mda_param_data_bc As CDSMonitorDataArray = Nothing
        Dim mda_param_data_aos As CDSMonitorDataArray = Nothing

        ' get mda for parameter
        Dim key As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, Nothing)
        ' The parameter, unit-op bin and MER/MPC/MPF MDAs are all required. If any one is missing,
        ' the method returns False before anything is added to the pool.
        mda_param_data = history.MDAHistoryHourlyData.ItemOrNothing(key)
        If mda_param_data Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0333", _
                String.Format("MDA missing for {0}. Cannot substitute missing {0} data.", emissionDesc), _
                "Key=" & key)
            Return False
        End If

        ' get mda for prim, sec, startup bins
        Dim pmaUnitOp_key As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.Unit_LoadBin, Nothing)
        mda_param_data_pmaunitop = history.MDAHistoryHourlyData.ItemOrNothing(pmaUnitOp_key)
        If mda_param_data_pmaunitop Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0334", _
                String.Format("MDA missing for unit op bins. Can't substitute missing {0} data.", emissionDesc), _
                "Key=" & pmaUnitOp_key)
            Return False
        End If

        ' get mda for mer/mpc/mpf
        Dim key_mer As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam_mer, Nothing)
        mda_param_data_mer = history.MDAHistoryHourlyData.ItemOrNothing(key_mer)
        If mda_param_data_mer Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0335", _
                String.Format("MDA missing for {1}. Can't substitute missing {0} data.", emissionDesc, historyParam_mpc), _
                "Key=" & key_mer)
            Return False
        End If

        ' get mda for nox bc, unit op
        If historyParam_bc <> CType(0, HistoryLoadableHourlyParameter) Then
            ' The bias-corrected and operating-state MDAs are optional, and their keys are built
            ' only when historyParam_bc is set.
            Dim key_bc As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam_bc, Nothing)
            mda_param_data_bc = history.MDAHistoryHourlyData.ItemOrNothing(key_bc)
            Dim key_aos As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam_aos, Nothing)
            mda_param_data_aos = history.MDAHistoryHourlyData.ItemOrNothing(key_aos)
            If mda_param_data_aos Is Nothing Then
                ' Bias-corrected data is dropped whenever the operating-state MDA is missing. If
                ' the bias-corrected MDA alone is missing, Nothing is passed for it and the
                ' operating-state data is still used.
                mda_param_data_bc = Nothing     ' this can't be done without MODC and unit op
            End If
        End If

        ' Add data to mds object.
        success = success And mds.AddDataWithAddonControlStatus(mda_param_data, _
                                                                mda_param_data_mer, mda_param_data_pmaunitop, _
                                                                mda_param_data_bc, mda_param_data_aos)
        ' Because of the And above, the pool has already received the data when this reports a
        ' failed load.
        If Not success Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0336", _
                            String.Format("Unable to load data. Can't substitute missing {0} data.", emissionDesc), _
                            "Key=" & key)
        End If

        Return success

    End Function

    ''' <summary>Perform PMA, missing data substitution, and LOCF for the CO2 Standard 7.5 algorithm.</summary>
    ''' <param name="history">Historical MODC/MID data.</param>
    ''' <param name="historyParam">Stack CO2 %</param>
    ''' <param name="mdpStart">Data substitution starts with the earlier of the beginning of the previous calendar year.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function PreparePMAAndSubstituteData_CO2_Standard75(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                    ByVal dpaUnitTime As IDPANumeric, ByVal dpaPMA As IDPANumeric, _
                                                                    ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, _
                                                                    ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                    ByVal mdpStart As Date, ByVal isDataMissing As Boolean) As Boolean

        ' decide which param to use
        If historyParam <> HistoryLoadableHourlyParameter.CO2_ValueWithMC Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-1195", _
                        "Illegal history parameter. Cannot substitute missing data.", _
                        "Param=" & historyParam.ToString)
            Return False
        End If

        ' Add-on controls are passed as Nothing, so the CO2 path never runs the MPC replacement
        ' step in the core.
        Return PreparePMAAndSubstituteData_SO2andCO2_Standard75_Core(mp, usp, dpaUnitTime, dpaPMA, dpaValueAdj, dpaMODC, Nothing, history, _
                                                                     historyParam, mdpStart, isDataMissing)

    End Function

    ''' <summary>Perform PMA, missing data substitution, and LOCF for the SO2 Standard 7.5 algorithm.</summary>
    ''' <param name="dpaSO2RateCEMTime">unused at this time</param>
    ''' <param name="dpasSO2RateF23Time">unused at this time</param>
    ''' <param name="history">Historical MODC/MID data.</param>
    ''' <param name="historyParam">Stack SO2 ppm</param>
    ''' <param name="mdpStart">Data substitution starts with the earlier of the beginning of the previous calendar year.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function PreparePMAAndSubstituteData_SO2_Standard75(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                    ByVal dpaUnitTime As IDPANumeric, ByVal dpaPMA As IDPANumeric, _
                                                                    ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, _
                                                                    ByVal dpaAddOnControlStatus As IDPANumeric, _
                                                                    ByVal dpaSO2RateCEMTime As IDPANumeric, ByVal dpasSO2RateF23Time As IDictionary(Of String, IDPANumeric), _
                                                                    ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                    ByVal mdpStart As Date, ByVal isDataMissing As Boolean) As Boolean

        Dim success As Boolean = True

        ' assign to some intermediate variables to make the code easier to understand
        Dim firstUnitTime As Date = dpaUnitTime.BeginDate
        Dim lastUnitTime As Date = dpaUnitTime.EndDate
        Dim hoursInUnitTime As Integer = dpaUnitTime.Count

        ' decide which param to use
        If historyParam <> HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-1196", _
                        "Illegal history parameter. Cannot substitute missing data.", _
                        "Param=" & historyParam.ToString)
            Return False
        End If

        ' The core checks historyParam again. The SO2 value is accepted by both checks, so this
        ' wrapper's own check only selects a different message code.
        success = success And PreparePMAAndSubstituteData_SO2andCO2_Standard75_Core(mp, usp, dpaUnitTime, dpaPMA, dpaValueAdj, dpaMODC, dpaAddOnControlStatus, history, _
                                                                     historyParam, mdpStart, isDataMissing)

        Return success

    End Function

    ''' <summary>Perform PMA, missing data substitution, and LOCF for the Standard 7.5 algorithms for SO2 and CO2.</summary>
    ''' <param name="dpaAddOnControlStatus">Only populate this parameter for SO2ConcStack</param>
    ''' <param name="history">Historical MODC/MID data.</param>
    ''' <param name="historyParam">One of the following: Stack SO2 ppm, stack CO2 %</param>
    ''' <param name="mdpStart">Data substitution starts with the earlier of the beginning of the previous calendar year.</param>
    ''' <returns>True if successful.</returns>
    Private Shared Function PreparePMAAndSubstituteData_SO2andCO2_Standard75_Core(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                    ByVal dpaUnitTime As IDPANumeric, ByVal dpaPMA As IDPANumeric, _
                                                                    ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, _
                                                                    ByVal dpaAddOnControlStatus As IDPANumeric, _
                                                                    ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                    ByVal mdpStart As Date, ByVal isDataMissing As Boolean) As Boolean

        Dim success As Boolean = True

        ' assign to some intermediate variables to make the code easier to understand
        Dim firstUnitTime As Date = dpaUnitTime.BeginDate
        Dim lastUnitTime As Date = dpaUnitTime.EndDate
        Dim hoursInUnitTime As Integer = dpaUnitTime.Count

        ' decide which param to use
        Dim emissionDesc As String = Nothing
        ' CO2 also uses the SO2 standard pool type. Only the history parameter and its MPF
        ' companion differ.
        Select Case historyParam

            Case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC : emissionDesc = "SO2 ppm"
            Case HistoryLoadableHourlyParameter.CO2_ValueWithMC : emissionDesc = "CO2 concentration"
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0524", _
                           "Illegal history parameter. Cannot substitute missing data.", _
                           "Param=" & historyParam.ToString)
                Return False
        End Select

        ' Constructs mds object and populates it from history.
        Dim mds As New SimpleWrappers.SO2StandardSubst(mdpStart)
        Dim firstDateWeCareAbout As Date = firstUnitTime
        If (firstDateWeCareAbout < mdpStart) Then firstDateWeCareAbout = mdpStart
        Dim hoursWeCareAbout As Integer = CInt(DateDiff(DateInterval.Hour, firstDateWeCareAbout, lastUnitTime) + 1)
        success = success And LoadHistoryDataIntoMDSObject_SO2(emissionDesc, mp, usp, _
                                                               history, historyParam, mds, _
                                                               firstUnitTime)
        ' As in the NOx path, too little history only warns, and processing continues.
        If Not mds.HasEnoughData(firstDateWeCareAbout) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0526", String.Format("MDS object doesn't have enough data to perform {0} data substitution.", emissionDesc), _
                                "FirstDate=" & firstDateWeCareAbout, "Key=" & dpaValueAdj.Key)
        End If

        ' Determine PMA
        success = success And GetPMA(emissionDesc, firstDateWeCareAbout, hoursWeCareAbout, dpaUnitTime, mds, dpaPMA, "BEM-0527")

        ' now perform data substitution
        If Not isDataMissing Then
            Return success
        End If
        Dim substitutedDataValues As CDSSubstitutionDataArray = mds.GetSubstitutedValues(firstDateWeCareAbout, hoursWeCareAbout)
        success = success And LoadSubstitutedDataIntoDPA(emissionDesc, firstDateWeCareAbout, substitutedDataValues, dpaValueAdj, dpaMODC)
        If success Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BEM-0528", _
                                        String.Format("Substituted {0} missing {1} values.", substitutedDataValues.DataCount, emissionDesc))
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Normal, "BEM-0529", _
                                        String.Format("{0} missing data substitution failed.", emissionDesc))
        End If

        ' Check add-on controls
        If Not dpaAddOnControlStatus Is Nothing Then
            ' Only the SO2 wrapper passes an add-on control status, so SO2 span data is right
            ' here. The MPC DPA starts at firstUnitTime, and span index i is written to index i.
            Dim dpaMPC As IDPANumeric = New DPANumeric(Of TermiteDecimal)("SO2MPC", firstUnitTime, "SO2MPC")

            ' get mpcs from monitoring span data
            Dim mpcDPA As DPA(Of MonitoringSpanData) = usp.GetMonitoringSpanDPAForQuarter_(firstUnitTime, XmlMonPlan.ComponentTypeCodeType.SO2, SpanScaleCodeType.HIGH)
            ' Hours without span data get Null. ReplaceUncontrolledDataInDPA later reports each of
            ' those hours and leaves it unchanged.
            For i As Integer = 0 To mpcDPA.Count - 1
                Dim msd As MonitoringSpanData = mpcDPA.GetValue(i)
                If msd IsNot Nothing Then
                    dpaMPC.SetValue(i, CType(msd.MPCValue_(), TermiteDecimal))
                Else
                    dpaMPC.SetValue(i, TermiteDecimal.Null)
                End If
            Next

            ' Check scrubber status
            success = success And ReplaceUncontrolledDataInDPA(emissionDesc, firstDateWeCareAbout, _
                                                                dpaValueAdj, dpaMODC, dpaAddOnControlStatus, _
                                                                dpaMPC)
        End If

        Return success

    End Function

    Private Shared Function LoadHistoryDataIntoMDSObject_SO2(ByVal emissionDesc As String, _
                                                                ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                ByVal mds As SimpleWrappers.SO2StandardSubst, _
                                                                ByVal firstDateInQuarter As Date) As Boolean

        Dim success As Boolean = True
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        Dim historyParam_mpc As String = Nothing
        Dim historyParam_mer As HistoryLoadableHourlyParameter
        Select Case historyParam

            ' The SO2 and CO2 MPC labels are only used in messages. The history key is built from
            ' historyParam_mer.
            Case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC
                historyParam_mpc = "SO2 MPC"
                historyParam_mer = HistoryLoadableHourlyParameter.SO2ppm_MPC

            Case HistoryLoadableHourlyParameter.CO2_ValueWithMC
                historyParam_mpc = "CO2 MPC"
                historyParam_mer = HistoryLoadableHourlyParameter.CO2_MPC

            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0530", _
                            "Illegal history parameter. Cannot substitute missing data.", _
                            "Param=" & historyParam.ToString)
                Return False
        End Select

        ' Get the history data.
        Dim mda_param_data_conc As CDSMonitorDataArray
        Dim mda_param_data_mer_mpf As CDSMonitorDataArray

        ' get mda for parameter
        Dim key_conc As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, Nothing)
        mda_param_data_conc = history.MDAHistoryHourlyData.ItemOrNothing(key_conc)
        If mda_param_data_conc Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0531", _
                String.Format("MDA missing for {0}. Cannot substitute missing {0} data.", emissionDesc), _
                "Key=" & key_conc)
            Return False
        End If

        ' get mda for mer/mpc
        Dim key_mer_mpf As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam_mer, Nothing)
        mda_param_data_mer_mpf = history.MDAHistoryHourlyData.ItemOrNothing(key_mer_mpf)
        If mda_param_data_mer_mpf Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0532", _
                String.Format("MDA missing for {1}. Can't substitute missing {0} data.", emissionDesc, historyParam_mpc), _
                "Key=" & key_mer_mpf)
            Return False
        End If

        ' Both the concentration MDA and the MPC/MPF MDA must exist before this point. Either one
        ' missing returns False without touching the pool.
        success = success And mds.AddData(mda_param_data_conc, mda_param_data_mer_mpf)

        If Not success Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0533", _
                            String.Format("Unable to load data. Can't substitute missing {0} data.", emissionDesc), _
                            "Key=" & key_conc)
        End If

        Return success

    End Function

    ''' <summary>Perform PMA, missing data substitution, and LOCF for the Rev7.5 SO2 algorithm.</summary>
    ''' <param name="history">Historical MODC/MID data.</param>
    ''' <param name="mdpStart">DS starts with earlier of the the beginning of the previous calendar year.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function PreparePMAAndSubstituteData_SO2_Rev75(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                    ByVal dpaUnitTime As IDPANumeric, ByVal dpaPMA As IDPANumeric, _
                                                                    ByVal dpaValue As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal history As HistoryData, _
                                                                    ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                    ByVal mdpStart As Date, ByVal isDataMissing As Boolean) As Boolean

        Dim success As Boolean = True

        ' assign to some intermediate variables to make the code easier to understand
        Dim firstUnitTime As Date = dpaUnitTime.BeginDate
        Dim lastUnitTime As Date = dpaUnitTime.EndDate
        Dim hoursInUnitTime As Integer = dpaUnitTime.Count

        ' decide which param to use
        Dim emissionDesc As String = Nothing
        Select Case historyParam
            ' O2 dry, O2 wet and H2O use the inverse pool. This path has no add-on control step.
            Case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC : emissionDesc = "O2 Dry Concentration"
            Case HistoryLoadableHourlyParameter.O2Wet_ValueWithMC : emissionDesc = "O2 Wet Concentration"
            Case HistoryLoadableHourlyParameter.Moisture_ValueWithMC : emissionDesc = "H2O concentration"
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0745", _
                            "Illegal history parameter. Cannot substitute missing data.", _
                            "Param=" & historyParam.ToString)
                Return False
        End Select

        ' Constructs mds object and populates it from history.
        Dim mds As New SimpleWrappers.InverseSubst(mdpStart)
        Dim firstDateWeCareAbout As Date = firstUnitTime
        If (firstDateWeCareAbout < mdpStart) Then firstDateWeCareAbout = mdpStart
        Dim hoursWeCareAbout As Integer = CInt(DateDiff(DateInterval.Hour, firstDateWeCareAbout, lastUnitTime) + 1)
        success = success And LoadHistoryDataIntoMDSObject_SO2Inverse(emissionDesc, mp, usp, _
                                                               history, historyParam, mds, _
                                                               firstUnitTime)
        If Not mds.HasEnoughData(firstDateWeCareAbout) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0747", String.Format("MDS object doesn't have enough data to perform {0} data substitution.", emissionDesc), _
                                "FirstDate=" & firstDateWeCareAbout, "Key=" & dpaValue.Key)
        End If

        ' Determine PMA
        success = success And GetPMA(emissionDesc, firstDateWeCareAbout, hoursWeCareAbout, dpaUnitTime, mds, dpaPMA, "BEM-0748")

        ' now perform data substitution
        If Not isDataMissing Then
            Return success
        End If
        Dim substitutedDataValues As CDSSubstitutionDataArray = mds.GetSubstitutedValues(firstDateWeCareAbout, hoursWeCareAbout)
        success = success And LoadSubstitutedDataIntoDPA(emissionDesc, firstDateWeCareAbout, substitutedDataValues, dpaValue, dpaMODC)
        If success Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BEM-0749", _
                                        String.Format("Substituted {0} missing {1} values.", substitutedDataValues.DataCount, emissionDesc))
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Normal, "BEM-0750", _
                                        String.Format("{0} missing data substitution failed.", emissionDesc))
        End If

        Return success

    End Function


    Private Shared Function LoadHistoryDataIntoMDSObject_SO2Inverse(ByVal emissionDesc As String, _
                                                                ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                ByVal mds As SimpleWrappers.InverseSubst, _
                                                                ByVal firstDateInQuarter As Date) As Boolean

        Dim success As Boolean = True
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        Dim mpc_desc As String = Nothing
        Dim mpc_param As HistoryLoadableHourlyParameter
        Select Case historyParam

            ' O2 dry and O2 wet share the same MPC history parameter.
            Case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC, HistoryLoadableHourlyParameter.O2Wet_ValueWithMC
                mpc_desc = "O2 MPC"
                mpc_param = HistoryLoadableHourlyParameter.O2_MPC

            Case HistoryLoadableHourlyParameter.Moisture_ValueWithMC
                mpc_desc = "H2O MPC"
                mpc_param = HistoryLoadableHourlyParameter.Moisture_MaxPC

            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0751", _
                            "Illegal history parameter. Cannot substitute missing data.", _
                            "Param=" & historyParam.ToString)
                Return False
        End Select

        ' Get the history data.
        Dim mda_param As CDSMonitorDataArray
        Dim mda_mpc As CDSMonitorDataArray

        ' get mda for parameter
        Dim key As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, Nothing)
        mda_param = history.MDAHistoryHourlyData.ItemOrNothing(key)
        If mda_param Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0752", _
                String.Format("MDA missing for {0}. Cannot substitute missing {0} data.", emissionDesc), _
                "Key=" & key)
            Return False
        End If

        ' get mda for mpc
        Dim key_mpc As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, mpc_param, Nothing)
        mda_mpc = history.MDAHistoryHourlyData.ItemOrNothing(key_mpc)
        If mda_mpc Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0753", _
                String.Format("MDA missing for {1}. Can't substitute missing {0} data.", emissionDesc, mpc_desc), _
                "Key=" & key_mpc)
            Return False
        End If

        success = success And mds.AddData(mda_param, mda_mpc)

        If Not success Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0754", _
                            String.Format("Unable to load data. Can't substitute missing {0} data.", emissionDesc), _
                            "Key=" & key)
        End If

        Return success

    End Function


    ''' <summary>Perform PMA, missing data substitution, and LOCF for the Fuel Specific NOx/Flow algorithms.</summary>
    ''' <param name="history">Historical MODC/MID data.</param>
    ''' <param name="historyParam">Main stack NOx ppm, NOx lb/hr, or stack flow.</param>
    ''' <param name="mdpStart">Data substitution starts with the earlier of the beginning of the previous calendar year.</param>
    ''' <param name="seperateCofire">True if co-fired data pools are required (not supported).</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function PreparePMAAndSubstituteData_NOxFlow_FuelSpecific(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                                      ByVal dpaUnitTime As IDPANumeric, ByVal dpaPMA As IDPANumeric, _
                                                                      ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal dpaAddOnControlStatus As IDPANumeric, _
                                                                      ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                      ByVal mdpStart As Date, ByVal seperateCofire As Boolean, ByVal isDataMissing As Boolean) As Boolean

        Dim success As Boolean = True

        ' assign to some intermediate variables to make the code easier to understand
        Dim firstUnitTime As Date = dpaUnitTime.BeginDate
        Dim lastUnitTime As Date = dpaUnitTime.EndDate
        Dim hoursInUnitTime As Integer = dpaUnitTime.Count

        ' decide which param to use
        Dim emissionDesc As String = Nothing
        Select Case historyParam
            Case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC : emissionDesc = "NOx ppm"
            Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC : emissionDesc = "NOx emission rate"
            Case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC : emissionDesc = "Stack flow"
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0826", _
                            "Illegal history parameter. Cannot substitute missing data.", _
                            "Param=" & historyParam.ToString)
                Return False
        End Select
        ' Co-fired data pools are refused outright, before any history is read.
        If seperateCofire Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0827", "Software is not prepared to use cofired missing data substution.")
            Return False
        End If

        ' Constructs mds object and populates it from history.
        Dim firstDateWeCareAbout As Date = firstUnitTime
        If (firstDateWeCareAbout < mdpStart) Then firstDateWeCareAbout = mdpStart
        Dim hoursWeCareAbout As Integer = CInt(DateDiff(DateInterval.Hour, firstDateWeCareAbout, lastUnitTime) + 1)
        ' construct list of fuels for non-cofired, fuel specific data pools
        Dim lstFuels_fueltype As List(Of String) = usp.GetFuelsInMonitorDefaultData_(DefaultParameterCodeType.NOxRate, DefaultPurposeCodeType.Maximum, Nothing)
        ' The fuel list always comes from NOx rate maximum defaults, whichever parameter is being
        ' substituted.
        Dim mds As New SimpleWrappers.NOxFuelSpecificNonCofireSubst(mdpStart, lstFuels_fueltype, 10)
        success = success And LoadHistoryDataIntoMDSObject_NOxFlow(emissionDesc, mp, usp, history, historyParam, mds, firstUnitTime)
        If Not mds.HasEnoughData(firstDateWeCareAbout) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0828", String.Format("MDS object doesn't have enough data to perform {0} data substitution.", emissionDesc), _
                                "FirstDate=" & firstDateWeCareAbout, "Key=" & dpaValueAdj.Key)
        End If

        ' Determine PMA
        success = success And GetPMA(emissionDesc, firstDateWeCareAbout, hoursWeCareAbout, dpaUnitTime, mds, dpaPMA, "BEM-0829")

        ' now perform data substitution
        If Not isDataMissing Then
            Return success
        End If
        Dim substitutedDataValues As CDSSubstitutionDataArray = mds.GetSubstitutedValues(firstDateWeCareAbout, hoursWeCareAbout)
        success = success And LoadSubstitutedDataIntoDPA(emissionDesc, firstDateWeCareAbout, substitutedDataValues, dpaValueAdj, dpaMODC)
        If success Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Normal, "BEM-0830", _
                                        String.Format("Substituted {0} missing {1} values.", substitutedDataValues.DataCount, emissionDesc))
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Normal, "BEM-0831", _
                                        String.Format("{0} missing data substitution failed.", emissionDesc))
        End If

        ' Check add-on controls
        If Not dpaAddOnControlStatus Is Nothing Then
            ' The same rule applies as in UseMPCMERIfAddOnControlsNotOperatingProperly: stack flow
            ' has no MPC/MER source, so a non-Nothing status with flow ends in BEM-0950 and False.
            Dim dpaMPCMER As IDPANumeric = Nothing
            Select Case historyParam

                Case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC

                    dpaMPCMER = New DPANumeric(Of TermiteDecimal)("NOxMPC", firstUnitTime, "NOxMPC")

                    ' get mpcs from monitoring span data
                    Dim mpcDPA As DPA(Of MonitoringSpanData) = usp.GetMonitoringSpanDPAForQuarter_(firstUnitTime, XmlMonPlan.ComponentTypeCodeType.NOx, SpanScaleCodeType.HIGH)
                    For i As Integer = 0 To mpcDPA.Count - 1
                        Dim msd As MonitoringSpanData = mpcDPA.GetValue(i)
                        If msd IsNot Nothing Then
                            dpaMPCMER.SetValue(i, CType(msd.MPCValue_(), TermiteDecimal))
                        Else
                            dpaMPCMER.SetValue(i, TermiteDecimal.Null)
                        End If
                    Next

                Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC

                    dpaMPCMER = New DPANumeric(Of TermiteDecimal)("NOxMER", firstUnitTime, "NOxMER")

                    ' get mers from monitoring default data
                    Dim mdDPA As DPA(Of MonitoringDefaultData) = usp.GetMonitoringDefaultDPAForQuarter_(firstUnitTime, DefaultParameterCodeType.NOxRate, "NFS", Nothing, Nothing)
                    For i As Integer = 0 To mdDPA.Count - 1
                        Dim mdd As MonitoringDefaultData = mdDPA.GetValue(i)
                        If mdd IsNot Nothing Then
                            dpaMPCMER.SetValue(i, CType(mdd.DefaultValue, TermiteDecimal))
                        Else
                            dpaMPCMER.SetValue(i, TermiteDecimal.Null)
                        End If
                    Next

            End Select

            If dpaMPCMER IsNot Nothing Then
                success = success And ReplaceUncontrolledDataInDPA(emissionDesc, firstDateWeCareAbout, _
                                                                    dpaValueAdj, dpaMODC, dpaAddOnControlStatus, _
                                                                    dpaMPCMER)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0950", String.Format("Unable to determine MPC/MER for {0}", emissionDesc))
                success = False
            End If
        End If

        Return success

    End Function

    Private Shared Function LoadHistoryDataIntoMDSObject_NOxFlow(ByVal emissionDesc As String, _
                           ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                           ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                           ByVal mds As SimpleWrappers.NOxFuelSpecificNonCofireSubst, _
                           ByVal firstDateInQuarter As Date) As Boolean

        Dim success As Boolean = True
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        ' defaultParamCode selects which default data lists the candidate fuels at each MIX hour.
        Dim defaultParamCode As DefaultParameterCodeType
        Select Case historyParam

            Case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC
                defaultParamCode = DefaultParameterCodeType.NOxConcentration

            Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC
                defaultParamCode = DefaultParameterCodeType.NOxRate

            Case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC
                defaultParamCode = DefaultParameterCodeType.StackFlow

            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0832", _
                    String.Format("Illegal history parameter. Cannot substitute {0} missing data.", emissionDesc), _
                    "Param=" & historyParam.ToString)
                Return False
        End Select

        ' Get the history data.
        Dim mda_param_data_conc_rate As CDSMonitorDataArray
        Dim mda_param_data_unitop As CDSMonitorDataArray = Nothing
        Dim mda_unit_fuel_usage As CDSMonitorDataArray

        ' get mda for parameter
        Dim key As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, Nothing)
        mda_param_data_conc_rate = history.MDAHistoryHourlyData.ItemOrNothing(key)
        If mda_param_data_conc_rate Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0833", _
                String.Format("MDA missing for {0}. Cannot substitute missing {0} data.", emissionDesc), _
                "Key=" & key)
            Return False
        End If

        ' get mda for unit op bins
        Dim key_unit_op As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.Unit_LoadBin, Nothing)
        mda_param_data_unitop = history.MDAHistoryHourlyData.ItemOrNothing(key_unit_op)
        If mda_param_data_unitop Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0834", _
                String.Format("MDA missing for unit op bins. Can't substitute missing {0} data.", emissionDesc), _
                "Key=" & key_unit_op)
            Return False
        End If

        ' get mda for unit fuel usage 
        Dim key_unit_op_primary As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.Unit_FuelCode, Nothing)
        mda_unit_fuel_usage = history.MDAHistoryHourlyData.ItemOrNothing(key_unit_op_primary)
        If mda_unit_fuel_usage Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0835", _
                String.Format("MDA missing for unit fuel usage.  Can't substitute missing {0} data.", emissionDesc))
            Return False
        End If

        ' The second-fuel array copies the start, interval and count of the fuel usage array.
        ' Index i therefore means the same hour in both arrays and in every fuel-specific MER MDA
        ' read below.
        Dim mda_unit_fuel_usage_sec As CDSMonitorDataArray = New CDSMonitorDataArray(mda_unit_fuel_usage.StartTime, mda_unit_fuel_usage.SecondsInterval, mda_unit_fuel_usage.DataCount, "")

        ' go thru MDA's fuel usage to determine MDA data for second dominant fuel usage
        Dim fuelUsageValue As CDSMonitorData
        Dim mda_param_data_mer_fueltype As CDSMonitorDataArray
        For i As Integer = 0 To mda_unit_fuel_usage_sec.DataCount - 1
            ' A MIX hour is replaced by the candidate fuel with the greatest MER at that hour.
            ' Every other hour, including one with no record, is copied as it is.
            fuelUsageValue = mda_unit_fuel_usage.RetrieveByIndex(i)

            ' if we see "MIX", 
            If fuelUsageValue IsNot Nothing AndAlso CStr(fuelUsageValue.Value) = "MIX" Then

                ' update MDA with actual most second dominant fuel used.
                Dim tstamp As Date = mda_unit_fuel_usage_sec.IndexToDate(i)

                ' get the fuels in the monitoring default data at tstamp
                Dim lstFuels As List(Of String) = usp.GetFuelsInMonitorDefaultData_(tstamp, defaultParamCode, DefaultPurposeCodeType.Maximum, Nothing)

                ' determine which MER is greatest and get fuel for that MER.
                Dim secondFuelType As String = ""
                ' The empty-name test makes the first usable fuel always win the first comparison,
                ' whatever its MER. On equal MERs the fuel listed earlier is kept.
                Dim secondFuelTypeMER As Decimal = -1
                For Each fuel_type As String In lstFuels

                    ' get mda for mer/mpc/mpf. Note:  QA can change fuels.
                    Dim key_mer_param As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.NOxRate_MERFuelSpecific, fuel_type)
                    ' A fuel with no MER MDA, or with no numeric MER at this hour, is reported and
                    ' sets success False. The remaining fuels are still compared.
                    mda_param_data_mer_fueltype = history.MDAHistoryHourlyData.Item(key_mer_param)
                    If mda_param_data_mer_fueltype Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0836", _
                            String.Format("Cannot find fuel specific MER/MPC/MFR for fuel {0}.", fuel_type), _
                            "Key=" & key_mer_param, "Time=" & tstamp.ToString)
                        success = False

                    Else

                        ' If there is no MER for the particular fuel type at the tstamp then we can not move forward.
                        Dim cdsMER As CDSMonitorData = mda_param_data_mer_fueltype.RetrieveByIndex(i)
                        ' IsNumeric guards the CDec calls below against a non-numeric MER.
                        If (cdsMER Is Nothing OrElse IsNumeric(cdsMER.Value) = False) Then
                            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0837", _
                                String.Format("Cannot find fuel specific MER/MPC/MFR for fuel {0}.", fuel_type), _
                                "Key=" & key_mer_param, "Time=" & tstamp.ToString)
                            success = False
                        Else
                            If secondFuelType = "" OrElse secondFuelTypeMER < CDec(cdsMER.Value) Then
                                secondFuelType = fuel_type
                                secondFuelTypeMER = CDec(cdsMER.Value)
                            End If
                        End If
                    End If

                Next

                ' Store the fuel type with the greatest MER in mda_unit_fuel_usage_sec
                mda_unit_fuel_usage_sec.StoreByIndex(i, New CDSMonitorData(secondFuelType, CDSValidityTags.None))
            Else
                ' If no candidate fuel was usable, an empty fuel name is stored. The pool loop
                ' below then leaves that hour unset.
                mda_unit_fuel_usage_sec.StoreByIndex(i, fuelUsageValue)
            End If
        Next

        ' create a temporary mer data array where the MER value will store the second most mer
        Dim mda_param_data_mer_second_fuel_pool As CDSMonitorDataArray = New CDSMonitorDataArray(mda_unit_fuel_usage_sec.StartTime, mda_unit_fuel_usage_sec.SecondsInterval, mda_unit_fuel_usage_sec.DataCount, "")

        ' hours before the quarter get zero; from the start of the quarter on, the substituted fuel type
        ' is used to find the associated mer, mpc, or mpf corresponding to that fuel
        Dim quarterstart_in_index As Integer = mda_param_data_mer_second_fuel_pool.DateToIndex(firstDateInQuarter)
        ' Hours before the quarter start get 0 in the MER pool rather than a fuel lookup.
        For index As Integer = 0 To quarterstart_in_index - 1
            mda_param_data_mer_second_fuel_pool.StoreByIndex(index, New CDSMonitorData(0, CDSValidityTags.None))
        Next

        ' From the quarter start on, each hour takes the MER of the fuel recorded for it in the
        ' second-fuel array. Hours with an empty fuel name keep whatever the new array holds.
        For index As Integer = quarterstart_in_index To mda_param_data_mer_second_fuel_pool.DataCount - 1
            Dim fuelTypeValue As String = ""
            fuelUsageValue = mda_unit_fuel_usage_sec.RetrieveByIndex(index)
            If (Not fuelUsageValue Is Nothing AndAlso Not fuelUsageValue.Value Is Nothing) Then
                fuelTypeValue = CStr(fuelUsageValue.Value)
            End If
            If fuelTypeValue <> "" Then
                ' get mda for mer/mpc/mpf. Note:  QA can change fuels.
                mda_param_data_mer_fueltype = history.MDAHistoryHourlyData.ItemOrNothing(HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.NOxRate_MERFuelSpecific, fuelTypeValue))
                ' A missing MER MDA for a fuel fails only that hour. The loop goes on to the
                ' remaining hours.
                If mda_param_data_mer_fueltype Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0838", _
                        String.Format("Unable to find fuel specific MER/MPC/MPF for fuel {0}", fuelTypeValue), _
                        "TStamp=" & mda_param_data_mer_second_fuel_pool.IndexToDate(index).ToString)
                    success = False
                Else
                    ' RetrieveByIndex uses the same index as the second-fuel array, so the fuel's
                    ' MER MDA must share its start and interval.
                    Dim merData As CDSMonitorData = mda_param_data_mer_fueltype.RetrieveByIndex(index)
                    If merData IsNot Nothing Then
                        mda_param_data_mer_second_fuel_pool.StoreByIndex(index, New CDSMonitorData(merData.Value, CDSValidityTags.None))
                    End If
                End If
            End If

        Next

        ' Add data to mds object.
        success = success And mds.AddData(mda_param_data_conc_rate, _
                                          mda_param_data_unitop, mda_unit_fuel_usage_sec, _
                                          mda_param_data_mer_second_fuel_pool)
        ' The pool has already received the data even when earlier MER lookups failed, because And
        ' evaluates AddData anyway.
        If Not success Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0839", _
                            String.Format("Unable to load data. Can't substitute missing {0} data.", emissionDesc), _
                            "Key=" & key)
        End If

        Return success

    End Function
#End Region

#Region " Methods that do PMA, but no DS or LOCF "

    ''' <summary>Perform PMA for all Part 75 algorithms.</summary>
    ''' <param name="history">Historical MODC/MID data.</param>
    ''' <param name="historyParam">Particulate matter concentration</param>
    ''' <param name="mdpStart">Data substitution starts with the beginning of the previous calendar year.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function PreparePMAData_Standard75(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                               ByVal dpaUnitTime As IDPANumeric, ByVal dpaPMA As IDPANumeric, ByVal dpareportMODC As IDPANumeric, ByVal dpareportValue As IDPANumeric, _
                                               ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                                               ByVal mdpStart As Date) As Boolean

        ' assign to some intermediate variables to make the code easier to understand
        Dim firstUnitTime As Date = dpaUnitTime.BeginDate
        Dim lastUnitTime As Date = dpaUnitTime.EndDate
        Dim hoursInUnitTime As Integer = dpaUnitTime.Count

        Dim emissionDesc As String = ""
        Select Case historyParam
            Case HistoryLoadableHourlyParameter.PMconc_ValueWithMC : emissionDesc = "PM mgscm"
            Case Else
                ' An unknown parameter is reported, but the method goes on with an empty
                ' description instead of returning.
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0988", _
                                    "Unexpected history parameter.", "Param=" & historyParam.ToString)
        End Select

        ' Constructs mds object and populates it. (The object type can be anything other than the data substitution type.)
        Dim av As New CDSAvailabilitySummary(CDSAvailabilityRules.Rule_98AOSC, mdpStart, True, "0.0")
        Dim firstDateWeCareAbout As Date = firstUnitTime
        If (firstDateWeCareAbout < mdpStart) Then firstDateWeCareAbout = mdpStart
        ' CInt rounds the hour count to the nearest hour. For whole-hour timestamps this gives the
        ' same count as DateDiff. For example, 00:00 to 23:00 gives 23 + 1 = 24.
        Dim hoursWeCareAbout As Integer = CInt(lastUnitTime.Subtract(firstDateWeCareAbout).TotalHours) + 1
        Dim success As Boolean = LoadHistoryDataIntoAvailabilityObject(emissionDesc, mp, usp, _
                                               history, historyParam, av, _
                                               firstUnitTime)
        ' Too little history only warns, and the PMA is still computed.
        If Not av.HasEnoughData(firstDateWeCareAbout) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0989", String.Format("Availibility object doesn't have enough data to calculate {0} availability.", emissionDesc), _
                                "FirstDate=" & firstDateWeCareAbout, "Key=" & dpareportValue.Key)
        End If

        ' Determine PMA
        Return success And GetPMA(emissionDesc, firstDateWeCareAbout, hoursWeCareAbout, dpaUnitTime, av, dpaPMA, "BEM-0990")

    End Function

    Private Shared Function LoadHistoryDataIntoAvailabilityObject(ByVal emissionDesc As String, _
                            ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, _
                            ByVal history As HistoryData, ByVal historyParam As HistoryLoadableHourlyParameter, _
                            ByVal av As CDSAvailabilitySummary, _
                            ByVal firstDateInQuarter As Date) As Boolean

        Dim success As Boolean = True

        ' Get the history data.
        Dim mda_param As CDSMonitorDataArray

        ' get mda for parameter
        Dim key As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, Nothing)
        mda_param = history.MDAHistoryHourlyData.ItemOrNothing(key)
        If mda_param Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0991", _
                String.Format("MDA missing for {0}.  Cannot determine {0} availabilities.", emissionDesc), _
                "Key=" & key)
            Return False
        End If

        ' AddData's result replaces success directly. The caller of this method combines its
        ' return value with the PMA result.
        success = av.AddData(mda_param)

        If Not success Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0992", _
                            String.Format("Unable to load data.  Cannot determine {0} availabilities.", emissionDesc), _
                            "Key=" & key)
        End If

        Return success

    End Function

#End Region

#End Region

#Region " Private methods "

    ''' <summary>Load the substituted data into the dpas, mainly for NOx.</summary>
    ''' <returns>True if successful.</returns>
    Private Shared Function LoadSubstitutedDataIntoDPA(ByVal emissionDesc As String, _
                           ByVal firstDateWeCareAbout As Date, _
                           ByVal substitutedDataValues As CDSSubstitutionDataArray, _
                           ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric) As Boolean

        Dim success As Boolean = True

        ' determine the number of missing data
        Dim nInvalidVals As Integer
        Dim dpa As IDPANumeric = dpaMODC
        ' Invalid hours are counted only from the window start onward, so hours before mdpStart
        ' are not compared against the substitutions. nInvalidVals starts at 0 as a VB default.
        For idx As Integer = dpa.IndexForTimestamp(firstDateWeCareAbout) To dpa.Count - 1
            If IsMODCInternalInvalidCode(dpa.GetValue_Decimal(idx).ValueOrZero) Then nInvalidVals += 1
        Next
        dpa = Nothing
        ' A count mismatch makes the method return False, but the values are still copied. For
        ' example, 5 invalid hours against 4 substitutions raises BEM-0421 and still writes those
        ' 4.
        If nInvalidVals <> substitutedDataValues.DataCount Then
            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-0421", String.Format("{0} missing data substitution failed. An incorrect number of values were substituted.", emissionDesc), _
                                        "Missing=" & nInvalidVals, "Substituted=" & substitutedDataValues.DataCount, "Key=" & dpaMODC.Key)
            success = False
        End If

        ' load the substituted values into the dpa
        Try
            ' An exception part way through stops the copy. Hours already written keep their new
            ' values, and the method returns False.
            For Each substData As CDSSubstitutionData In substitutedDataValues
                success = success And CopySubstValueToDPA(substData, dpaValueAdj, dpaMODC, emissionDesc, "BEM-1258")
            Next
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0423", String.Format("{0} missing data substitution failed. {1}", emissionDesc, ex.Message), ex.StackTrace)
            Return False
        End Try

        Return success

    End Function

    ''' <summary>Loads the substituted data into the dpas for NOx Rate with a Part 75 primary Bypass Stack.</summary>
    ''' <param name="substitutedDataValues_MainStack">Substituted data values for the main stack.</param>
    ''' <param name="substitutedDataValues_PBStack">Substituted data values for the primary bypass stack.</param>
    ''' <param name="dpaNOxRateStackType">DPA of NOx Rate program-used stack type.</param>
    ''' <param name="dpaValueAdj">DPA of NOx Rate program-generated value.</param>
    ''' <param name="dpaMODC">DPA of NOx Rate program-generated MODC codes.</param>
    ''' <param name="dpaMID">DPA of NOx Rate MIDs.</param>
    ''' <param name="swappedStackData">Returns True if the main stack and primary bypass stacks have switched.</param>
    ''' <param name="lastHourSubstituted">If the stacks are switched, returns the hour where the stacks were swapped.</param>
    ''' <param name="substHoursCounter_MainStack">Count of the data substitution hours on the mainstack.</param>
    ''' <param name="substHoursCounter_PBStack">Count of the data substitution hours on the primary bypass stack.</param>
    ''' <returns>True if successful.</returns>
    Private Shared Function LoadSubstitutedDataIntoDPA_NOxRateWithPBStack(ByVal emissionDesc As String, _
                            ByVal firstDateWeCareAbout As Date, _
                            ByVal substitutedDataValues_MainStack As CDSSubstitutionDataArray, _
                            ByVal substitutedDataValues_PBStack As CDSSubstitutionDataArray, _
                            ByVal dpaNOxRateStackType As IDPA, _
                            ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, _
                            ByVal dpaMID As IDPA, _
                            ByRef swappedStackData As Boolean, ByRef lastHourSubstituted As Date, _
                            ByRef substHoursCounter_MainStack As Integer, ByRef substHoursCounter_PBStack As Integer) As Boolean


        Dim success As Boolean = True
        ' Both ByRef outputs are reset on every call. swappedStackData ends True only when a
        ' Counter2 or Counter3 hour switches stacks. lastHourSubstituted ends as the last hour
        ' handled in this call, and it stays at firstDateWeCareAbout if no hour needed
        ' substitution.
        swappedStackData = False
        lastHourSubstituted = firstDateWeCareAbout


        ' load the substituted values into the dpas
        Try
            Dim i As Integer

            ' find addr of first tstamp to perform data substitution
            i = dpaMODC.IndexForTimestamp(firstDateWeCareAbout)

            ' loop thru dpas starting with the first date we care about, assign values to the DPA.
            For i = i To dpaValueAdj.Count - 1
                ' This is the MODC as it stands on entry to the hour. CopySubstValueToDPA may
                ' overwrite dpaMODC during the hour, so the MODC 10 check below reads the DPA
                ' again rather than this variable.
                Dim MODC As MODCEnum = CType(Convert.ToInt32(dpaMODC.GetValue_Decimal(i).ValueOrZero), MODCEnum)
                Dim stacktype As String = CStr(dpaNOxRateStackType.GetValue(i))

                ' Designate this hour be substituted only if the hour is really a missing data hour.
                If MODC <> MODCEnum.NotDefined AndAlso Not IsMODCAvailable(MODC) Then

                    Dim tstamp As Date = dpaValueAdj.TimestampForIndex(i)
                    Dim mainstackdata_subst As CDSSubstitutionData = Nothing
                    Dim pribypstackdata_subst As CDSSubstitutionData = Nothing
                    ' Each MID value is expected to hold two parts separated by '?'. Part 0 is
                    ' kept when the hour stays on its own stack, and part 1 when the stacks swap.
                    ' If a value has no '?', reading part 1 throws IndexOutOfRangeException. The
                    ' outer Catch then reports BEM-1274 and ends the loop with False.
                    Dim origstackValue As TermiteDecimal = dpaValueAdj.GetValue_Decimal(i)

                    Select Case MODC

                        Case MODCEnum.MS
                            'find the substituted value for the mainstack
                            If Not FindSubstValueInSDA("BEM-1260", "MAIN", substitutedDataValues_MainStack, tstamp, mainstackdata_subst) Then
                                success = False
                            Else
                                success = success And CopySubstValueToDPA(mainstackdata_subst, dpaValueAdj, dpaMODC, emissionDesc, "BEM-1261")
                                substHoursCounter_MainStack += 1
                                lastHourSubstituted = tstamp
                            End If

                        Case MODCEnum.PBS
                            'find the substituted value for the primary bypass stack
                            If Not FindSubstValueInSDA("BEM-1262", "PRIBYP", substitutedDataValues_PBStack, tstamp, pribypstackdata_subst) Then
                                success = False
                            Else
                                success = success And CopySubstValueToDPA(pribypstackdata_subst, dpaValueAdj, dpaMODC, emissionDesc, "BEM-1263")
                                substHoursCounter_PBStack += 1
                                lastHourSubstituted = tstamp
                            End If

                        Case MODCEnum.None

                            ' find the substituted value for both stacks
                            If Not FindSubstValueInSDA("BEM-1264", "MAIN", substitutedDataValues_MainStack, tstamp, mainstackdata_subst) Then
                                success = False
                            ElseIf Not FindSubstValueInSDA("BEM-1265", "PRIBYP", substitutedDataValues_PBStack, tstamp, pribypstackdata_subst) Then
                                success = False
                            Else

                                ' compare the NOx conc substituted values for the mainstack and primary bypass stack
                                ' (If MainStack NOxconc >= PBStack NOxconc, assign mainstack value to the DPA)
                                '  else override the stackType value found in the DPA with PRIBYP*SWAPNOXCONC* and use the swapped half of the MID string
                                If CDec(mainstackdata_subst.ReplacedData.Value) >= CDec(pribypstackdata_subst.ReplacedData.Value) Then
                                    ' A tie between the two concentration values goes to the main
                                    ' stack. The primary bypass value is used only when it is
                                    ' strictly higher.
                                    success = success And CopySubstValueToDPA(mainstackdata_subst, dpaValueAdj, dpaMODC, emissionDesc, "BEM-1266")

                                    ' correct the MID array to pass back original values.
                                    Dim MIDString_ As String = CStr(CStr(dpaMID.GetValue(i)).Split("?"c).GetValue(0))
                                    dpaMID.SetValue(i, MIDString_)
                                    ' Since there is no swapping, the stack type is the main stack
                                    dpaNOxRateStackType.SetValue(i, "MAIN")
                                    ' stacktype is reset here so that the MODC 10 check after the
                                    ' Select uses the pool that was actually copied.
                                    stacktype = "MAIN"    ' this is required to make the msg in the next if() correct
                                    substHoursCounter_MainStack += 1
                                    lastHourSubstituted = tstamp
                                Else
                                    ' use the primary bypass stack value
                                    success = success And CopySubstValueToDPA(pribypstackdata_subst, dpaValueAdj, dpaMODC, emissionDesc, "BEM-1267")

                                    ' correct the MID array to pass back swapped values.
                                    Dim MIDString_ As String = CStr(CStr(dpaMID.GetValue(i)).Split("?"c).GetValue(1))
                                    dpaMID.SetValue(i, MIDString_)
                                    ' Since unit used the prim bypass stack, we need to change the stack type
                                    dpaNOxRateStackType.SetValue(i, "PRIBYP*SWAPNOXCONC*")
                                    stacktype = "PRIBYP"      ' this is required to make the msg in the next if() correct
                                    substHoursCounter_PBStack += 1
                                    lastHourSubstituted = tstamp
                                End If
                            End If

                        Case MODCEnum.Counter2

                            'find the substituted value for the primary bypass stack
                            If Not FindSubstValueInSDA("BEM-1268", "PRIBYP", substitutedDataValues_PBStack, tstamp, pribypstackdata_subst) Then
                                success = False
                            Else

                                ' Upon finding the substituted value for the primary bypass stack, compare it with the
                                '            original value.  If it is greater, use the PBS value and
                                '            override the stackType value found in the DPA with PRIBYP
                                '           Otherwise, back out the MODC of convenience and override
                                '           the stackType value found in the DPA with MAIN.
                                If CDec(pribypstackdata_subst.ReplacedData.Value) > origstackValue.ValueOrZero Then
                                    success = success And CopySubstValueToDPA(pribypstackdata_subst, dpaValueAdj, dpaMODC, emissionDesc, "BEM-1269")

                                    ' fix MID to reflect how NOxRateM will pass it back.
                                    Dim MIDString_ As String = CStr(CStr(dpaMID.GetValue(i)).Split("?"c).GetValue(1))
                                    dpaMID.SetValue(i, MIDString_)
                                    ' Since unit used the prim bypass stack, we need to change the stack type
                                    dpaNOxRateStackType.SetValue(i, "PRIBYP*SWAPNOXCONC*")
                                    substHoursCounter_PBStack += 1
                                    ' After a swap, the method returns at once. The caller
                                    ' restarts the whole substitution from the next hour, so hours
                                    ' after this one are not touched in this pass. Any code added
                                    ' after the Select for this case is never reached on a swap.
                                    swappedStackData = True
                                    ' The swap path returns before the shared MODC 10 check at the
                                    ' end of the loop, so the message is raised here instead. It
                                    ' uses the same availability threshold of 90.
                                    If pribypstackdata_subst.ReplacedData.ReplaceMethod = CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_BACKFILL_CMS Then
                                        If pribypstackdata_subst.Availability >= 90 Then
                                            DisplayMODC10MessageToUser(pribypstackdata_subst.Load, tstamp, "PRIBYP")
                                        End If
                                    End If
                                    lastHourSubstituted = tstamp
                                    Return success
                                Else
                                    ' fix MID to reflect how NOxRateM will pass it back.
                                    Dim MIDString_ As String = CStr(CStr(dpaMID.GetValue(i)).Split("?"c).GetValue(0))
                                    dpaMID.SetValue(i, MIDString_)
                                    Dim GetMODCEnumStr As String = stacktype
                                    Dim GetMODCEnumPrefixSearchString As String = "(MODC "
                                    Dim GetMODCEnumSuffixSearchString As String = ")"
                                    Dim GetMODCEnumFirstCharToCheck As Integer = 0
                                    Dim GetMODCEnumLastCharFound As Integer = -1
                                    Dim MODC2stack As MODCEnum = CType(CInt(ExtractEnclosedString(GetMODCEnumStr, GetMODCEnumPrefixSearchString, _
                                                                    GetMODCEnumSuffixSearchString, GetMODCEnumFirstCharToCheck, GetMODCEnumLastCharFound, True)), MODCEnum)
                                    ' Since the unit used the main stack and did not swap stacks, the MODC of
                                    ' convenience on the primary bypass stack is backed out
                                    dpaNOxRateStackType.SetValue(i, "MAIN")
                                    stacktype = "MAIN"
                                    ' Because this branch backs out a MODC, nothing is counted in
                                    ' the main or bypass counters. The value in dpaValueAdj is
                                    ' also left as it was.
                                    dpaMODC.SetValue(i, CType(CDec(MODC2stack), TermiteDecimal))
                                    lastHourSubstituted = tstamp
                                End If
                            End If

                        Case MODCEnum.Counter3

                            ' find the substituted value for the main stack
                            If Not FindSubstValueInSDA("BEM-1270", "MAIN", substitutedDataValues_MainStack, tstamp, mainstackdata_subst) Then
                                success = False
                            Else

                                ' upon finding the substituted value for the main stack, compare it with the
                                '            original value.  If it is greater, use the mainstack value and
                                '            override the stackType value found in the DPA with MAIN
                                '           Otherwise back out the MODC of convenience and
                                '           override the stackType value found in the DPA with PRIBYP
                                If CDec(mainstackdata_subst.ReplacedData.Value) > origstackValue.ValueOrZero Then
                                    success = success And CopySubstValueToDPA(mainstackdata_subst, dpaValueAdj, dpaMODC, emissionDesc, "BEM-1271")
                                    substHoursCounter_MainStack += 1

                                    ' fix MID to reflect how NOxRateM will pass it back.
                                    Dim MIDString_ As String = CStr(CStr(dpaMID.GetValue(i)).Split("?"c).GetValue(1))
                                    dpaMID.SetValue(i, MIDString_)

                                    ' Since the unit used the main stack, we need to change the stack type
                                    dpaNOxRateStackType.SetValue(i, "MAIN*SWAPNOXCONC*")
                                    ' This mirrors the Counter2 swap: the method returns
                                    ' immediately, and the caller starts a fresh pass at the
                                    ' following hour.
                                    swappedStackData = True
                                    If mainstackdata_subst.ReplacedData.ReplaceMethod = CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_BACKFILL_CMS Then
                                        If mainstackdata_subst.Availability >= 90 Then
                                            DisplayMODC10MessageToUser(mainstackdata_subst.Load, tstamp, "MAIN")
                                        End If
                                    End If
                                    lastHourSubstituted = tstamp
                                    Return success
                                Else

                                    ' select primary bypass stack value
                                    Dim MIDString_ As String = CStr(CStr(dpaMID.GetValue(i)).Split("?"c).GetValue(0))
                                    dpaMID.SetValue(i, MIDString_)


                                    ' the unit did not swap stacks, so the replacement MODC of convenience
                                    ' for the primary bypass stack is backed out
                                    Dim GetMODCEnumStr As String = stacktype
                                    Dim GetMODCEnumPrefixSearchString As String = "(MODC "
                                    Dim GetMODCEnumSuffixSearchString As String = ")"
                                    Dim GetMODCEnumFirstCharToCheck As Integer = 0
                                    Dim GetMODCEnumLastCharFound As Integer = -1
                                    Dim MODC3stack As MODCEnum = CType(CInt(ExtractEnclosedString(GetMODCEnumStr, GetMODCEnumPrefixSearchString, _
                                                                    GetMODCEnumSuffixSearchString, GetMODCEnumFirstCharToCheck, GetMODCEnumLastCharFound, True)), MODCEnum)
                                    dpaNOxRateStackType.SetValue(i, "PRIBYP")
                                    stacktype = "PRIBYP"
                                    ' As in the Counter2 branch, the restored MODC comes from the
                                    ' "(MODC n)" text of the stack type read at the top of this
                                    ' hour. That text must still be present here, because the
                                    ' stack type is overwritten only after the read.
                                    dpaMODC.SetValue(i, CType(CDec(MODC3stack), TermiteDecimal))
                                    lastHourSubstituted = tstamp
                                End If
                            End If

                        Case Else
                            MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-1273", _
                                String.Format("Found unexpected {0} MODC {1}. Cannot substitute data.", emissionDesc, CInt(MODC).ToString), _
                                "TStamp=" & dpaValueAdj.TimestampForIndex(i), "Key=" & dpaValueAdj.Key)
                            success = False
                    End Select

                    ' If the hour now has MODC 10, alert the user
                    If CInt(dpaMODC.GetValue_Decimal(i).ValueOrZero) = MODCEnum.LookbackMax10 Then

                        ' Calling a simple private function to display the message to the user
                        If stacktype = "MAIN" AndAlso mainstackdata_subst.Availability >= 90 Then
                            ' The comparison is exact, so a stack type carrying a suffix or a
                            ' "(MODC n)" tag gets no message here. The message is also skipped
                            ' when the pool's availability is below 90.
                            DisplayMODC10MessageToUser(mainstackdata_subst.Load, tstamp, stacktype)
                        ElseIf stacktype = "PRIBYP" AndAlso pribypstackdata_subst.Availability >= 90 Then
                            DisplayMODC10MessageToUser(pribypstackdata_subst.Load, tstamp, stacktype)
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1274", String.Format("{0} missing data substitution failed. {1}", emissionDesc, ex.Message), ex.StackTrace)
            success = False
        End Try

        Return success

    End Function

    ''' <summary>Subroutine for LoadSubstitutedDataIntoDPA_NOxRateWithPBStack that takes care of log issue with MODC 10 messaging</summary>
    Private Shared Sub DisplayMODC10MessageToUser(ByVal Load As Integer, ByVal Tstamp As Date, ByVal StackType As String)

        ' The timestamp is formatted twice from the one argument, {0:yyyy/MM/dd} and {0:HH}, to
        ' give the date and the hour.
        Dim Line_1 As String = String.Format("NOx data substitution for {0:yyyy/MM/dd} hour {0:HH}:", Tstamp)
        Dim Line_2 As String = String.Format("Reporting MODC 10 (max in lookback period) because no valid values were found for load bin {0} for {1} stack in the lookback period. Reporting the value from the next higher load bin with valid data.", Load, StackType)

        MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Advanced, "BEM-1300", Line_1 & " " & Line_2, "DataSubst:LoadSubstitutedData_NOxRateWithPBStack")

    End Sub

    ''' <summary>Find the substituted data value for a particular stack in a CDS data substitution data array.</summary>
    ''' <param name="substitutedData">Returns the substituted data for the hour, or Nothing.</param>
    ''' <returns>True if successful.</returns>
    Private Shared Function FindSubstValueInSDA(ByVal locationCode As String, ByVal stackType As String, _
                                                ByVal substitutedDataValues As CDSSubstitutionDataArray, _
                                                ByVal invalidDataHour As Date, _
                                                ByRef substitutedData As CDSSubstitutionData) As Boolean


        ' This is a linear scan that returns the first entry whose timestamp matches the hour.
        ' Called once per hour, the cost grows with the square of the window length.
        For i As Integer = 0 To substitutedDataValues.DataCount - 1

            ' retrieve cds record
            Dim cdsr As CDSSubstitutionData = substitutedDataValues.RetrieveByIndex(i)

            ' test for the appropriate hour
            If cdsr.TimeStamp = invalidDataHour Then
                substitutedData = cdsr
                Return True
            End If

        Next

        ' No substituted value was found for this hour.
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1275", _
            String.Format("NOx emission rate missing data substitution failed. Cannot find substituted value for {0} stack. [{1}]", stackType, locationCode), _
            "TStamp=" & invalidDataHour.ToString("yyyy/MM/dd HH:00"))
        ' When the hour is not found, the ByRef output is cleared, so callers must not use it
        ' after a False return.
        substitutedData = Nothing
        Return False

    End Function

    ''' <summary>Copy the substituted data value to the dpa.</summary>
    ''' <returns>True if successful.</returns>
    Private Shared Function CopySubstValueToDPA(ByVal substData As CDSSubstitutionData, _
                                                ByVal dpaValueAdj As IDPANumeric, _
                                                ByVal dpaMODC As IDPANumeric, _
                                                ByVal emissionDesc As String, _
                                                ByVal locationCode As String) As Boolean

        Dim success As Boolean = True

        ' copy values into dpa
        With substData
            ' The DPA slot is found by the substitution's own timestamp, not by the caller's loop
            ' index.
            Dim idx As Integer = dpaValueAdj.IndexForTimestamp(.TimeStamp)
            Dim value As TermiteDecimal = New TermiteDecimal(CDec(.ReplacedData.Value))
            ' A replaced value equal to CDSWronglySubstitutedValue is reported and makes the
            ' result False. It is still rounded and written to the DPA below.
            If value = CDSWronglySubstitutedValue Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-1276", _
                    String.Format("{0} missing data substitution failed. Value was not substituted. [{1}]", emissionDesc, locationCode), _
                    "Value=" & value, "TStamp=" & .TimeStamp, "Key=" & dpaValueAdj.Key)
                success = False
            End If
            ' Rounding follows the target DPA's RoundingDigits. When that is not set, the value is
            ' stored unrounded.
            If dpaValueAdj.RoundingDigits.HasValue Then value = TermiteDecimal.Round(value, dpaValueAdj.RoundingDigits.Value)
            dpaValueAdj.SetValue(idx, value)

            ' translate substitution tags to MODC numbers
            Dim modc As MODCEnum
            ' Several replacement tags share a MODC: three map to MODC 12, two to MODC 13, and two
            ' to MODC 10.
            Select Case .ReplacedData.ReplaceMethod
                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_LOWEST_IN_1YR_BACKFILL_CMS
                    modc = MODCEnum.MODC6

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_LOWEST_IN_1YR
                    modc = MODCEnum.MODC7

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_MED_IN_1YR_BACKFILL_CMS
                    modc = MODCEnum.MODC8

                Case CDSReplaceTags.CO2_VALUE_USED_BACKFILL_CMS
                    modc = MODCEnum.MODC9

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_BACKFILL_CMS
                    modc = MODCEnum.MODC10

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_6MOS_REPLACEMENT_XLS_4l7
                    modc = MODCEnum.MODC11

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_REPLACEMENT_XLS_4l1
                    modc = MODCEnum.MODC12

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_REPLACEMENT_XLS_4l2
                    modc = MODCEnum.MODC12

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_COLUMN_L
                    modc = MODCEnum.MODC12

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_6MOS_BACKFILL_CMS
                    modc = MODCEnum.MODC13

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_COLUMN_T
                    modc = MODCEnum.MODC13

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_COLUMN_L2
                    modc = MODCEnum.MODC15

                Case CDSReplaceTags.NOX_CONC_AT_THIS_LOAD_HIGHEST_IN_1YR_BACKFILL_CMS_2
                    modc = MODCEnum.MODC10

                ' For an unknown tag, modc keeps MODCEnum's zero value, and that value is written
                ' to dpaMODC below.
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1277", _
                        String.Format("{0} missing data substitution failed. Unknown MODC. [{1}]", emissionDesc, locationCode), _
                        "TStamp=" & .TimeStamp, "ReplaceMethod=" & CInt(.ReplacedData.ReplaceMethod), "Key=" & dpaMODC.Key)
                    success = False

            End Select
            dpaMODC.SetValue(idx, CType(CDec(modc), TermiteDecimal))
        End With

        Return success

    End Function

    ''' <summary>Replace data with the appropriate MODC when the add-on controls in the parametric monitoring
    '''         system are not operating.</summary>
    ''' <param name="emissionDesc">Emission parameter description.</param>
    ''' <param name="firstDateWeCareAbout">First date we care about, considering the data substitution lookback period.</param>
    ''' <param name="dpaValueAdj">DPA containing the emission value.</param>
    ''' <param name="dpaMODC">DPA containing the emission MODC.</param>
    ''' <param name="dpaAddOnControlStatus">DPA containing the add-on control status code (1=system operating properly).</param>
    ''' <param name="dpaMaxValues">DPA containing the maximum values for the given parameter, based on historical value and the MPC/MER in the QA
    '''                             Certification Event.</param>
    ''' <returns>True if successful.</returns>
    Private Shared Function ReplaceUncontrolledDataInDPA(ByVal emissionDesc As String, _
                                                        ByVal firstDateWeCareAbout As Date, _
                                                        ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, _
                                                        ByVal dpaAddOnControlStatus As IDPANumeric, _
                                                        ByVal dpaMaxValues As IDPANumeric) As Boolean

        Dim success As Boolean = True

        Dim maxValue As TermiteDecimal
        Dim numReplacedVals As Integer = 0
        ' dpaMaxValues is read with the same index as dpaMODC and dpaAddOnControlStatus, so all
        ' three must start at the same hour.
        For i As Integer = dpaMODC.IndexForTimestamp(firstDateWeCareAbout) To dpaMODC.Count - 1
            If ShouldMODCBeReplacedWithMaxValueIfAddOnControlsNotOperating(CInt(dpaMODC.GetValue_Decimal(i).GetValueOrDefault())) Then

                ' Only a status of exactly 1 leaves the hour alone. Every other status value has
                ' the hour replaced with the maximum.
                Select Case dpaAddOnControlStatus.GetValue_Decimal(i).GetValueOrDefault()

                    Case 1
                        ' module is online and performing properly, no further analysis

                    Case Else
                        maxValue = dpaMaxValues.GetValue_Decimal(i)
                        ' A Null maximum leaves that hour unchanged and makes the result False.
                        ' The remaining hours are still processed.
                        If maxValue.IsNull Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0952", String.Format("Unable to determine MPC/MER for {0} {1}", emissionDesc, _
                                                                                                         dpaMODC.TimestampForIndex(i).ToString("yyyy/MM/dd HH:00")))
                            success = False
                        Else
                            numReplacedVals += 1
                            ' A replaced hour takes the maximum value and MODC 12. These hours are
                            ' the only ones counted in the BEM-0953 summary.
                            dpaValueAdj.SetValue(i, maxValue)
                            dpaMODC.SetValue(i, CType(MODCEnum.MPCMERMPF12, TermiteDecimal))
                        End If

                End Select
            End If
        Next

        If numReplacedVals > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0953", String.Format("Found {0} {1} hours where add-on emission controls not operating correctly. Reported MPC/MER for these hours.", _
                                                                                        numReplacedVals, emissionDesc))
        End If

        Return success

    End Function

#End Region

End Class

End Namespace
