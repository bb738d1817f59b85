Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.DataSubst.CDSDefs
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlQACert


Namespace Lantarel.Breeze.EmissionsMain.DataPrep

  ''' <summary>
  ''' Has only shared members and a private constructor, so it is used without instances; every
  ''' method reads or writes arrays through the HistoryData passed in.
  ''' </summary>
  Friend Class DataSubstLoader
    ''' <summary>
    ''' Sample interval given to each new CDSMonitorDataArray, so an array has one slot per hour and
    ''' DateToIndex and IndexToDate convert between hours and slots.
    ''' </summary>
    Private Const SECONDS_PER_HOUR As Integer = 3600
    ''' <summary>
    ''' Private, so no instance can be created from outside the class.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " Loading data into history MDAs and ProcessDataSet (current quarter) DPAs "

#Region " Main loading logic "

    ''' <summary>
    ''' Scans the methods that overlap the reporting quarter to set one flag per parameter group,
    ''' then creates and fills the arrays for each flagged group. loadCEMDataGroup1 gates SO2, raw
    ''' NOx rate, NOx concentration, PM, O2 and moisture. loadCEMDataGroup2 gates NOx rate, AppE NOx
    ''' rate history, flow and CO2. loadAppendixDData gates fuel flow. Load bin and fuel code arrays
    ''' depend only on doLoadCEMD, not on these switches.
    ''' </summary>
    Public Shared Function Load3YearsDataAndCurrentQuarterData(ByVal mp As MonitoringPlan, _
                                                               ByVal firstDateInReportingQuarter As Date, _
                                                               ByVal rawHourlyData As DPADictionary, _
                                                               ByVal reportHourlyData As DPADictionary, _
                                                               ByVal history As HistoryData, _
                                                               ByVal loadAppendixDData As Boolean, _
                                                               ByVal loadCEMDataGroup1 As Boolean, _
                                                               ByVal loadCEMDataGroup2 As Boolean) As Boolean

      ' Combined with each loader's result through the non-short-circuit And, so every remaining
      ' load still runs after a failure, and the function returns False if any of them failed.
      Dim result As Boolean = True 'assume everything goes fine

      ' Start of the array window, exactly three years before the quarter's first hour, so the
      ' three-year history part ends right where the reporting quarter begins.
      Dim firstdateIn3YearPeriod As Date = firstDateInReportingQuarter.AddYears(-3)

      Dim lastDateInReportingQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInReportingQuarter)

      ' Inclusive hour count of the whole window. A three-year span with one leap day has 1096
      ' days, or 26304 hours. A 91-day quarter whose last hour is 23:00 adds 2184 hours, so
      ' DateDiff gives 26304 + 2184 - 1 = 28487. The + 1 makes 28488 slots: the first 26304 for
      ' history, the rest for the quarter.
      Dim numberOfHoursToLoad As Integer = CInt(DateDiff(DateInterval.Hour, firstdateIn3YearPeriod, lastDateInReportingQuarter) + 1)

      ' Each unit, stack or pipe gets its own flags and its own arrays, because every array key
      ' includes usp.ID_.
      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

        ' Most flags only ever turn on within the method loop, through OrElse or a plain True, so
        ' several methods for the same parameter add up rather than overwrite each other.
        Dim doLoadCEMD As Boolean = False
        ' A load-based unit always needs load bins. Otherwise load bins are switched on below by
        ' NOx or heat input methods whose substitute data code is neither NULL nor F21.
        Dim doLoadLoadBin As Boolean = usp.IsLoadBased_
        Dim doLoadFuelSpecific As Boolean = False
        Dim doLoadAppD As Boolean = False
        Dim doLoadSO2 As Boolean = False
        Dim doLoadNOxConc As Boolean = False
        Dim doLoadNOxRate As Boolean = False
        Dim doLoadNOxRateStackType As Boolean = False
        Dim doLoadNOxRateAppE As Boolean = False
        Dim doLoadNOxRateRaw As Boolean = False
        Dim doLoadFlow As Boolean = False
        Dim doLoadHeatInput As Boolean = False
        Dim doLoadCO2 As Boolean = False
        Dim doLoadO2Dry As Boolean = False
        Dim doLoadO2Wet As Boolean = False
        Dim doLoadMoisture As Boolean = False
        Dim doLoadPM As Boolean = False

        ' Only methods active at some hour of the reporting quarter count; a method that ended
        ' before the quarter or starts after it changes no flag.
        For Each mmd As MonitoringMethodData In usp.MonitoringMethodData
          ' Overlap test: the method begins no later than the quarter's last hour and ends no
          ' earlier than its first hour, so a method touching the quarter by a single hour still
          ' counts.
          If (mmd.BeginDateHour_ <= lastDateInReportingQuarter AndAlso _
              mmd.EndDateHour_ >= firstDateInReportingQuarter) Then

            'method is used in this period

            Select Case mmd.ParameterCode

              ' These parameter codes need no arrays here, so the loop moves straight on to the
              ' next method.
              Case MethodParameterCodeType.HIT, _
                   MethodParameterCodeType.NOXM, _
                   MethodParameterCodeType.OP, _
                   MethodParameterCodeType.PM, _
                   MethodParameterCodeType.PMC, _
                   MethodParameterCodeType.PMR, _
                   MethodParameterCodeType.SO2C
                'not much to do here
                Continue For

              ' An SO2 method adds AppD fuel flow for method AD, SO2 concentration for CEM or
              ' CEMF23, and flow for those CEM methods or for F23.
              Case MethodParameterCodeType.SO2
                doLoadCEMD = True
                doLoadAppD = doLoadAppD OrElse (mmd.MonitoringMethodCode = MethodCodeType.AD)
                doLoadSO2 = doLoadSO2 OrElse (mmd.MonitoringMethodCode = MethodCodeType.CEM OrElse _
                                              mmd.MonitoringMethodCode = MethodCodeType.CEMF23)
                ' Flow is needed whenever SO2 concentration is loaded, because doLoadSO2 is part
                ' of this test; it is also set directly by the F23 method code.
                doLoadFlow = doLoadFlow OrElse doLoadSO2 OrElse (mmd.MonitoringMethodCode = MethodCodeType.F23)
                ' A NULL substitute data code skips the remaining checks, so such a method never
                ' turns on fuel-specific loading.
                If (mmd.SubstituteDataCode = SubstituteDataCodeType.NULL) Then Continue For
                ' Fuel-specific data is needed when the substitute data code is F23 or F3. The
                ' same test is repeated for NOXC, NOXR, HI and H2O.
                doLoadFuelSpecific = (doLoadFuelSpecific OrElse _
                                      mmd.SubstituteDataCode = SubstituteDataCodeType.F23 OrElse _
                                      mmd.SubstituteDataCode = SubstituteDataCodeType.F3)

              ' A NOx concentration CEM method needs its own history and flow; its substitute data
              ' code decides load bins and fuel-specific data.
              Case MethodParameterCodeType.NOXC
                doLoadCEMD = True
                doLoadNOxConc = doLoadNOxConc OrElse _
                                (mmd.MonitoringMethodCode = MethodCodeType.CEM)
                doLoadFlow = doLoadFlow OrElse doLoadNOxConc
                If (mmd.SubstituteDataCode = SubstituteDataCodeType.NULL) Then Continue For
                ' Any substitute data code other than NULL and F21 requires load-bin history.
                doLoadLoadBin = (doLoadLoadBin OrElse (mmd.SubstituteDataCode <> SubstituteDataCodeType.F21))
                doLoadFuelSpecific = (doLoadFuelSpecific OrElse _
                                      mmd.SubstituteDataCode = SubstituteDataCodeType.F23 OrElse _
                                      mmd.SubstituteDataCode = SubstituteDataCodeType.F3)

              ' NOx rate: CEM turns on NOx rate history and AE turns on the AppE branch; when the
              ' substitute code is not NULL, it decides load bins and fuel-specific data as for
              ' NOXC.
              Case MethodParameterCodeType.NOXR
                doLoadCEMD = True
                doLoadNOxRate = doLoadNOxRate OrElse (mmd.MonitoringMethodCode = MethodCodeType.CEM)
                doLoadNOxRateAppE = doLoadNOxRateAppE OrElse (mmd.MonitoringMethodCode = MethodCodeType.AE)
                ' Written as an If block rather than Continue For, so the raw NOx rate flag below
                ' is still set when the substitute code is NULL.
                If (mmd.SubstituteDataCode <> SubstituteDataCodeType.NULL) Then
                  doLoadLoadBin = (doLoadLoadBin OrElse (mmd.SubstituteDataCode <> SubstituteDataCodeType.F21))
                  doLoadFuelSpecific = (doLoadFuelSpecific OrElse _
                                        mmd.SubstituteDataCode = SubstituteDataCodeType.F23 OrElse _
                                        mmd.SubstituteDataCode = SubstituteDataCodeType.F3)
                End If
                ' Every NOXR method, whatever its method code, asks for the raw NOx rate array.
                ' The array is only built later if a raw NOx rate DPA exists for this unit, stack
                ' or pipe.
                doLoadNOxRateRaw = True
                ' Stack-type handling applies only when a CEM NOx rate method has been seen.
                If (Not doLoadNOxRate) Then Continue For
                ' Stack types are derived only when a primary bypass NOX monitoring system is
                ' found; the lookup is made at the quarter's first hour and at its last hour.
                doLoadNOxRateStackType = (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInReportingQuarter) IsNot Nothing OrElse _
                                          usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInReportingQuarter) IsNot Nothing)

              ' Heat input: AD adds AppD fuel flow, CEM adds heat input and therefore flow, and
              ' the substitute code decides load bins and fuel-specific data.
              Case MethodParameterCodeType.HI
                doLoadCEMD = True
                doLoadAppD = doLoadAppD OrElse (mmd.MonitoringMethodCode = MethodCodeType.AD)
                doLoadHeatInput = doLoadHeatInput OrElse (mmd.MonitoringMethodCode = MethodCodeType.CEM)
                doLoadFlow = doLoadFlow OrElse doLoadHeatInput
                If (mmd.SubstituteDataCode = SubstituteDataCodeType.NULL) Then Continue For
                doLoadLoadBin = (doLoadLoadBin OrElse (mmd.SubstituteDataCode <> SubstituteDataCodeType.F21))
                doLoadFuelSpecific = (doLoadFuelSpecific OrElse _
                                      mmd.SubstituteDataCode = SubstituteDataCodeType.F23 OrElse _
                                      mmd.SubstituteDataCode = SubstituteDataCodeType.F3)

              ' CO2: AD adds AppD fuel flow and CEM adds CO2 concentration plus flow; a CO2 method
              ' never sets load bins or fuel-specific data.
              Case MethodParameterCodeType.CO2
                doLoadCEMD = True
                doLoadAppD = doLoadAppD OrElse (mmd.MonitoringMethodCode = MethodCodeType.AD)
                doLoadCO2 = doLoadCO2 OrElse (mmd.MonitoringMethodCode = MethodCodeType.CEM)
                doLoadFlow = doLoadFlow OrElse doLoadCO2

              ' Moisture is loaded for the MWD and MMS method codes. An F23 or F3 substitute code
              ' here later leads to the fuel-specific moisture error.
              Case MethodParameterCodeType.H2O
                doLoadCEMD = True
                doLoadMoisture = doLoadMoisture OrElse _
                                 (mmd.MonitoringMethodCode = MethodCodeType.MWD OrElse _
                                  mmd.MonitoringMethodCode = MethodCodeType.MMS)
                If (mmd.SubstituteDataCode = SubstituteDataCodeType.NULL) Then Continue For
                doLoadFuelSpecific = (doLoadFuelSpecific OrElse _
                                      mmd.SubstituteDataCode = SubstituteDataCodeType.F23 OrElse _
                                      mmd.SubstituteDataCode = SubstituteDataCodeType.F3)

              ' SO2M and SO2R load SO2 concentration whatever their method code, but do not set
              ' the flow flag themselves. An SO2 method processed after them will set it, because
              ' its flow test includes doLoadSO2.
              Case MethodParameterCodeType.SO2M, MethodParameterCodeType.SO2R
                doLoadCEMD = True
                doLoadSO2 = True

            End Select
          End If 'mmd dates overlap with reporting period
        Next 'methods mmd

        ' Runs after all methods have been seen, so it uses the final heat input flag. Each
        ' diluent whose heat input formula category is defined within the quarter is added to the
        ' loads.
        If (doLoadHeatInput) Then
          'heat input needs the diluent used by the formulas

          doLoadCO2 = (doLoadCO2 OrElse _
                       usp.IsFormulaDefined_(FormulaCategory.HeatInputCO2, firstDateInReportingQuarter, lastDateInReportingQuarter))

          doLoadO2Dry = (doLoadO2Dry OrElse _
                         usp.IsFormulaDefined_(FormulaCategory.HeatInputO2Dry, firstDateInReportingQuarter, lastDateInReportingQuarter))

          doLoadO2Wet = (doLoadO2Wet OrElse _
                         usp.IsFormulaDefined_(FormulaCategory.HeatInputO2Wet, firstDateInReportingQuarter, lastDateInReportingQuarter))
        End If

        ' Nothing at all is loaded for a unit, stack or pipe unless some method set doLoadCEMD;
        ' being load based alone does not trigger any load.
        If (doLoadCEMD) Then
          'load history data
          'reporting data should already be loaded...look for DPA's. If found then check for MDA

          If (doLoadLoadBin) Then
            ' InitMDA returns True only when it has just created the array, so history and quarter
            ' data are loaded once per key. An array already in history, from an earlier group or
            ' an earlier call, is left as it is.
            If (InitMDA(HistoryLoadableHourlyParameter.Unit_LoadBin, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
              ' History must come first: Load3YearsHistoryData starts by tagging every hour Down
              ' and writes from slot 0. The current-quarter call that follows then writes the
              ' slots from the quarter's first hour onward.
              result = result And _
                       Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.Unit_LoadBin, _
                                             history)
              ' Unit operating time is the op-time DPA. Hours with zero operating time are stored
              ' as Down with a placeholder value.
              result = result And _
                       LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                    HistoryLoadableHourlyParameter.Unit_LoadBin, _
                                                    history, _
                                                    reportHourlyData, _
                                                    ReportedHourlyDataParameterEnum.Unit_Time, _
                                                    ReportedHourlyDataParameterEnum.Unit_LoadBin)
            End If
          End If

          ' Fuel codes are stored as text, so the current-quarter loader fills non-operating hours
          ' with an empty string instead of 0.
          If (doLoadFuelSpecific) Then
            If (InitMDA(HistoryLoadableHourlyParameter.Unit_FuelCode, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
              result = result And _
                       Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.Unit_FuelCode, _
                                             history)
              result = result And _
                       LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                    HistoryLoadableHourlyParameter.Unit_FuelCode, _
                                                    history, _
                                                    reportHourlyData, _
                                                    ReportedHourlyDataParameterEnum.Unit_Time, _
                                                    ReportedHourlyDataParameterEnum.Unit_FuelCode)
            End If
          End If

          ' SO2 concentration history has its F-23 startup and shutdown hours recoded inside
          ' Load3YearsHistoryData before the values are copied into the array.
          If (doLoadSO2) Then
            If (loadCEMDataGroup1) Then
              If (InitMDA(HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.SO2ppm_ValueAdj, _
                                                      ReportedHourlyDataParameterEnum.SO2ppm_MODC)
              End If

              ' The SO2 MPC array gets no stored history. Only the quarter's slots are written,
              ' from the low-scale SO2 span, and the history hours keep the Down tags set by
              ' InitMDA.
              Dim mdaSO2MPC As CDSMonitorDataArray = Nothing
              If (InitMDA(HistoryLoadableHourlyParameter.SO2ppm_MPC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaSO2MPC)) Then
                result = result And _
                         LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.SO2ppm_MPC, firstDateInReportingQuarter, mdaSO2MPC)
              End If
            End If
          End If

          ' The raw NOx rate array only ever receives current-quarter values; its history part
          ' keeps the Down tags from InitMDA.
          If (doLoadNOxRateRaw) Then
            If (loadCEMDataGroup1) Then
              ' Key into the raw dictionary, built the same way LoadCurrentQuarterRawData builds
              ' its data key, so this presence test matches the lookup made there.
              Dim rawNOxRateKey As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate, Nothing)
              ' Without a raw NOx rate DPA, neither the raw array nor the AppE MER array is
              ' created in this block.
              If (rawHourlyData.ItemOrNothing(rawNOxRateKey) IsNot Nothing) Then
                Dim mdaNOxRateRaw As CDSMonitorDataArray = Nothing
                If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_ValueRawWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaNOxRateRaw)) Then
                  result = result And _
                           LoadCurrentQuarterRawData(mp, usp, Nothing, firstDateInReportingQuarter, _
                                                     HistoryLoadableHourlyParameter.NOxRate_ValueRawWithMC, _
                                                     history, _
                                                     rawHourlyData, _
                                                     reportHourlyData, _
                                                     ReportedHourlyDataParameterEnum.Unit_Time, _
                                                     BreezeHourlyParameterEnum.NOxRate)
                End If

                ' Created here under loadCEMDataGroup1. If the NOx rate block later reaches the
                ' same key under loadCEMDataGroup2, InitMDA returns False and the defaults are not
                ' written a second time.
                Dim mdaAppEMPCMERMPF As CDSMonitorDataArray = Nothing
                If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_AppEMER, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaAppEMPCMERMPF)) Then
                  result = result And _
                           LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.NOxRate_AppEMER, firstDateInReportingQuarter, mdaAppEMPCMERMPF)
                End If
              End If
            End If
          End If

          ' NOx concentration history and quarter data, followed by the quarter's MPC.
          If (doLoadNOxConc) Then
            If (loadCEMDataGroup1) Then
              If (InitMDA(HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.NOxppm_ValueAdj, _
                                                      ReportedHourlyDataParameterEnum.NOxppm_MODC)
              End If

              Dim mdaNOxMPC As CDSMonitorDataArray = Nothing
              ' The NOx concentration MPC comes from the low-scale NOX span of the quarter.
              If (InitMDA(HistoryLoadableHourlyParameter.NOxppm_MPC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaNOxMPC)) Then
                result = result And _
                         LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.NOxppm_MPC, firstDateInReportingQuarter, mdaNOxMPC)
              End If
            End If
          End If

          ' NOx rate order: adjusted-value history first. For primary bypass setups, the MID and
          ' stack-type arrays and the per-stack split come next. The MER defaults come last.
          If (doLoadNOxRate) Then
            If (loadCEMDataGroup2) Then
              If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.NOxRate_ValueAdj, _
                                                      ReportedHourlyDataParameterEnum.NOxRate_MODC)
              End If

              ' These steps must keep their order. The MID array must hold history before stack
              ' types are derived from it, and the stack-type and NOx rate arrays must both be
              ' filled before the per-stack split.
              If (doLoadNOxRateStackType) Then
                ' MID history feeds DetermineNOxRateStackTypeForHistoryData, which finds the MID
                ' array by its key.
                If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_MID, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                  result = result And _
                           Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.NOxRate_MID, _
                                                 history)
                  result = result And _
                           LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                        HistoryLoadableHourlyParameter.NOxRate_MID, _
                                                        history, _
                                                        reportHourlyData, _
                                                        ReportedHourlyDataParameterEnum.Unit_Time, _
                                                        ReportedHourlyDataParameterEnum.NOxRate_MID)
                End If

                If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_StackType, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                  ' Derives stack types for the history hours from the MIDs; the report-data call
                  ' that follows supplies the stack types for the reporting quarter itself.
                  result = result And _
                           DetermineNOxRateStackTypeForHistoryData(mp, usp, firstDateInReportingQuarter, _
                                                                   HistoryLoadableHourlyParameter.NOxRate_StackType, _
                                                                   history)
                  result = result And _
                           LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                        HistoryLoadableHourlyParameter.NOxRate_StackType, _
                                                        history, _
                                                        reportHourlyData, _
                                                        ReportedHourlyDataParameterEnum.Unit_Time, _
                                                        ReportedHourlyDataParameterEnum.NOxRate_StackType)
                End If

                ' Uses And rather than AndAlso, so both per-stack arrays get created even if the
                ' first already existed; the split runs only when both were newly created.
                If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_MainStack_ValueAdjWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history) And _
                    InitMDA(HistoryLoadableHourlyParameter.NOxRate_PrimaryBypass_ValueAdjWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                  ' Copies each hour's NOx rate into the main or bypass array according to its
                  ' stack type, for history and quarter hours alike.
                  result = result And _
                           DetermineNOxRateForStack(mp, usp, history)
                End If
              End If

              ' NOx rate MER for the quarter, from monitoring defaults that are not fuel specific.
              Dim mdaNOxRateMER As CDSMonitorDataArray = Nothing
              If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_MER, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaNOxRateMER)) Then
                result = result And _
                         LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.NOxRate_MER, firstDateInReportingQuarter, mdaNOxRateMER)
              End If

              ' Same key as in the raw NOx rate block; if that block already created it, InitMDA
              ' returns False here and nothing is reloaded.
              Dim mdaAppEMPCMERMPF As CDSMonitorDataArray = Nothing
              If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_AppEMER, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaAppEMPCMERMPF)) Then
                result = result And _
                         LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.NOxRate_AppEMER, firstDateInReportingQuarter, mdaAppEMPCMERMPF)
              End If

              ' Fuel-specific NOx rate MERs get one array per fuel, each holding the defaults of
              ' every quarter in the window, not just the reporting quarter.
              If (doLoadFuelSpecific) Then
                ' Fuels are gathered over the whole window, from the first hour three years back
                ' to the last hour of the quarter, for NORX defaults with purpose MD.
                Dim fuels As List(Of String) = usp.GetFuelsInMonitorDefaultData_(firstdateIn3YearPeriod, _
                                                                                 lastDateInReportingQuarter, _
                                                                                 DefaultParameterCodeType.NORX, _
                                                                                 DefaultPurposeCodeType.MD, _
                                                                                 Nothing)
                For Each fuelCode As String In fuels
                  Dim mdaFuelSpecific As CDSMonitorDataArray = Nothing
                  ' fuelCode is part of the key, so each fuel gets a separate array that is
                  ' created only once.
                  If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_MERFuelSpecific, mp, usp, fuelCode, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaFuelSpecific)) Then
                    result = result And _
                             Load3YearsAndCurrentQuarterMPCMERMPF(usp, firstDateInReportingQuarter, _
                                                                  HistoryLoadableHourlyParameter.NOxRate_MERFuelSpecific, _
                                                                  fuelCode, _
                                                                  mdaFuelSpecific)
                  End If
                Next
              End If
            End If
          End If

          ' For AppE NOx rate only the stored adjusted-value history is loaded. If the NOx rate
          ' block already created this key, InitMDA returns False and this block does nothing.
          If (doLoadNOxRateAppE) Then
            If (loadCEMDataGroup2) Then
              If (InitMDA(HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, _
                                               history)
              End If
            End If
          End If

          ' Flow history and quarter data, then the quarter's MPF from the low-scale FLOW span.
          If (doLoadFlow) Then
            If (loadCEMDataGroup2) Then
              If (InitMDA(HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.Flow_ValueAdj, _
                                                      ReportedHourlyDataParameterEnum.Flow_MODC)
              End If

              Dim mdaFlowMPF As CDSMonitorDataArray = Nothing
              ' Flow MPF gets no stored history; only the quarter's slots are written.
              If (InitMDA(HistoryLoadableHourlyParameter.Flow_MPF, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaFlowMPF)) Then
                result = result And _
                         LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.Flow_MPF, firstDateInReportingQuarter, mdaFlowMPF)
              End If
            End If
          End If

          ' CO2 concentration history and the quarter's MPC. This is reached either from a CO2 CEM
          ' method or from a heat input CO2 formula.
          If (doLoadCO2) Then
            If (loadCEMDataGroup2) Then
              If (InitMDA(HistoryLoadableHourlyParameter.CO2_ValueWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.CO2_ValueWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.CO2_ValueWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.CO2Conc_Value, _
                                                      ReportedHourlyDataParameterEnum.CO2Conc_MODC)
              End If

              Dim mdaCO2MPC As CDSMonitorDataArray = Nothing
              If (InitMDA(HistoryLoadableHourlyParameter.CO2_MPC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaCO2MPC)) Then
                result = result And _
                         LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.CO2_MPC, firstDateInReportingQuarter, mdaCO2MPC)
              End If
            End If
          End If

          If (doLoadPM) Then
            If (loadCEMDataGroup1) Then
              If (InitMDA(HistoryLoadableHourlyParameter.PMconc_ValueWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.PMconc_ValueWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.PMconc_ValueWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.PMmgscm_Value, _
                                                      ReportedHourlyDataParameterEnum.PMmgscm_MODC)
              End If
            End If
          End If

          ' Dry O2 history, plus the O2X maximum, which LoadCurrentQuarterMPCMERMPFMCR takes from
          ' monitoring defaults rather than spans.
          If (doLoadO2Dry) Then
            If (loadCEMDataGroup1) Then
              If (InitMDA(HistoryLoadableHourlyParameter.O2Dry_ValueWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.O2Dry_ValueWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.O2Dry_ValueWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.O2Dry_Value, _
                                                      ReportedHourlyDataParameterEnum.O2Dry_MODC)
              End If

              Dim mdaO2Max As CDSMonitorDataArray = Nothing
              If (InitMDA(HistoryLoadableHourlyParameter.O2_MPC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaO2Max)) Then
                result = result And _
                         LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.O2_MPC, firstDateInReportingQuarter, mdaO2Max)
              End If
            End If
          End If

          If (doLoadO2Wet) Then
            If (loadCEMDataGroup1) Then
              If (InitMDA(HistoryLoadableHourlyParameter.O2Wet_ValueWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.O2Wet_ValueWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.O2Wet_ValueWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.O2Wet_Value, _
                                                      ReportedHourlyDataParameterEnum.O2Wet_MODC)
              End If

              ' Same O2_MPC key as in the dry O2 block. When both dry and wet O2 are loaded, the
              ' second InitMDA returns False and the maximum is written only once.
              Dim mdaO2Max As CDSMonitorDataArray = Nothing
              If (InitMDA(HistoryLoadableHourlyParameter.O2_MPC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaO2Max)) Then
                result = result And _
                         LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.O2_MPC, firstDateInReportingQuarter, mdaO2Max)
              End If
            End If
          End If

          ' Moisture history and quarter data. The minimum and maximum arrays are created only
          ' when matching non-fuel-specific defaults exist in the quarter.
          If (doLoadMoisture) Then
            If (loadCEMDataGroup1) Then
              If (InitMDA(HistoryLoadableHourlyParameter.Moisture_ValueWithMC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                result = result And _
                         Load3YearsHistoryData(mp, usp, Nothing, HistoryLoadableHourlyParameter.Moisture_ValueWithMC, _
                                               history)
                result = result And _
                         LoadCurrentQuarterReportData(mp, usp, firstDateInReportingQuarter, _
                                                      HistoryLoadableHourlyParameter.Moisture_ValueWithMC, _
                                                      history, _
                                                      reportHourlyData, _
                                                      ReportedHourlyDataParameterEnum.Unit_Time, _
                                                      ReportedHourlyDataParameterEnum.Moisture_Value, _
                                                      ReportedHourlyDataParameterEnum.Moisture_MODC)
              End If

              ' An MNH2O default with fuel code NFS and purpose MD must be defined somewhere
              ' within the quarter for the minimum array to be created.
              If (usp.IsMonitoringDefaultDefined_(DefaultParameterCodeType.MNH2O, "NFS", DefaultPurposeCodeType.MD, Nothing, firstDateInReportingQuarter, lastDateInReportingQuarter)) Then
                Dim mdaMoistureMin As CDSMonitorDataArray = Nothing
                If (InitMDA(HistoryLoadableHourlyParameter.Moisture_MinPC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaMoistureMin)) Then
                  result = result And _
                           LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.Moisture_MinPC, firstDateInReportingQuarter, mdaMoistureMin)
                End If
              End If

              ' Same test for the maximum moisture default MXH2O.
              If (usp.IsMonitoringDefaultDefined_(DefaultParameterCodeType.MXH2O, "NFS", DefaultPurposeCodeType.MD, Nothing, firstDateInReportingQuarter, lastDateInReportingQuarter)) Then
                Dim mdaMoistureMax As CDSMonitorDataArray = Nothing
                If (InitMDA(HistoryLoadableHourlyParameter.Moisture_MaxPC, mp, usp, Nothing, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaMoistureMax)) Then
                  result = result And _
                           LoadCurrentQuarterMPCMERMPFMCR(usp, HistoryLoadableHourlyParameter.Moisture_MaxPC, firstDateInReportingQuarter, mdaMoistureMax)
                End If
              End If

              ' Fuel-specific moisture defaults are not loaded. An error is raised and the overall
              ' result becomes False, but loading continues with the remaining parameters.
              If (doLoadFuelSpecific) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0754", _
                    "Software is not prepared to load Moisture fuel-specific defaults. Can't perform missing data substitution.")
                result = False
              End If
            End If
          End If

          ' AppD fuel flow arrays are built per fuel and system type, from the gas and oil flow
          ' systems active in the quarter.
          If (doLoadAppD) Then
            If (loadAppendixDData) Then
              ' Set of fuel/system-type pairs already handled for this unit, stack or pipe, so two
              ' systems with the same fuel and type produce only one set of loads.
              Dim fuelSystemsLoaded As String = ""
              For Each ms As MonitoringSystemData In usp.MonitoringSystemData
                ' Only gas and oil flow systems whose dates overlap the reporting quarter are
                ' used, with the same overlap test as for methods.
                If (ms.IsGasFlowSystem_ OrElse ms.IsOilFlowSystem_) Then
                  If (ms.BeginDateHour_ <= lastDateInReportingQuarter AndAlso _
                      ms.EndDateHour_ >= firstDateInReportingQuarter) Then

                    ' Dashes wrap each pair so the IndexOf test matches whole tokens; fuel code F
                    ' with type GAS gives -F.GAS-.
                    Dim fuelSystemKey As String = String.Format("-{0}.{1}-", ms.FuelCode_, ms.SystemTypeCode.ToString)
                    If (fuelSystemsLoaded.IndexOf(fuelSystemKey) = -1) Then
                      fuelSystemsLoaded &= fuelSystemKey

                      ' Each system type has its own flow-rate, maximum-flow-rate and reported
                      ' time parameters; other system types load nothing.
                      Select Case ms.SystemTypeCode
                        Case SystemTypeCodeType.GAS
                          ' Gas flow rate is keyed by fuel. No MODC parameter is passed, so
                          ' quarter validity comes from the flow-rate code DPA, where a value of 1
                          ' marks the hour Invalid.
                          If (InitMDA(HistoryLoadableHourlyParameter.Gas_FlowRate, mp, usp, ms.FuelCode_, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                            result = result And _
                                     Load3YearsHistoryData(mp, usp, ms.FuelCode_, HistoryLoadableHourlyParameter.Gas_FlowRate, history)
                            result = result And _
                                     LoadCurrentQuarterReportData(mp, usp, ms.FuelCode_, firstDateInReportingQuarter, _
                                                                  HistoryLoadableHourlyParameter.Gas_FlowRate, _
                                                                  history, _
                                                                  reportHourlyData, _
                                                                  ReportedHourlyDataParameterEnum.Gas_Time, _
                                                                  ReportedHourlyDataParameterEnum.Gas_FlowRate, _
                                                                  ReportedHourlyDataParameterEnum.Unknown, _
                                                                  ReportedHourlyDataParameterEnum.Gas_FlowRateCode)
                          End If

                          ' Maximum gas flow rate for the quarter, from the system fuel flow data
                          ' of this fuel.
                          Dim mdaGasMaxFlowRate As CDSMonitorDataArray = Nothing
                          If (InitMDA(HistoryLoadableHourlyParameter.Gas_FlowRateMax, mp, usp, ms.FuelCode_, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaGasMaxFlowRate)) Then
                            result = result And _
                                     LoadCurrentQuarterMaxFuelFlowData(usp, ms.FuelCode_, firstDateInReportingQuarter, mdaGasMaxFlowRate)
                          End If

                        ' Oil mass flow follows the same pattern as gas: history, quarter data
                        ' checked against its flow-rate code, and the maximum rate.
                        Case SystemTypeCodeType.OILM
                          If (InitMDA(HistoryLoadableHourlyParameter.Oil_MassFlowRate, mp, usp, ms.FuelCode_, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                            result = result And _
                                     Load3YearsHistoryData(mp, usp, ms.FuelCode_, HistoryLoadableHourlyParameter.Oil_MassFlowRate, history)
                            result = result And _
                                     LoadCurrentQuarterReportData(mp, usp, ms.FuelCode_, firstDateInReportingQuarter, _
                                                                  HistoryLoadableHourlyParameter.Oil_MassFlowRate, _
                                                                  history, _
                                                                  reportHourlyData, _
                                                                  ReportedHourlyDataParameterEnum.Oil_Time, _
                                                                  ReportedHourlyDataParameterEnum.Oil_MassFlowRate, _
                                                                  ReportedHourlyDataParameterEnum.Unknown, _
                                                                  ReportedHourlyDataParameterEnum.Oil_MassFlowRateCode)
                          End If

                          Dim mdaOilMassMaxFlowRate As CDSMonitorDataArray = Nothing
                          If (InitMDA(HistoryLoadableHourlyParameter.Oil_MassFlowRateMax, mp, usp, ms.FuelCode_, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaOilMassMaxFlowRate)) Then
                            result = result And _
                                     LoadCurrentQuarterMaxFuelFlowData(usp, ms.FuelCode_, firstDateInReportingQuarter, mdaOilMassMaxFlowRate)
                          End If

                        ' Volumetric oil flow has the same three loads, plus a units-of-measure
                        ' array.
                        Case SystemTypeCodeType.OILV
                          If (InitMDA(HistoryLoadableHourlyParameter.Oil_VolFlowRate, mp, usp, ms.FuelCode_, firstdateIn3YearPeriod, numberOfHoursToLoad, history)) Then
                            result = result And _
                                     Load3YearsHistoryData(mp, usp, ms.FuelCode_, HistoryLoadableHourlyParameter.Oil_VolFlowRate, history)
                            result = result And _
                                     LoadCurrentQuarterReportData(mp, usp, ms.FuelCode_, firstDateInReportingQuarter, _
                                                                  HistoryLoadableHourlyParameter.Oil_VolFlowRate, _
                                                                  history, _
                                                                  reportHourlyData, _
                                                                  ReportedHourlyDataParameterEnum.Oil_Time, _
                                                                  ReportedHourlyDataParameterEnum.Oil_VolFlowRate, _
                                                                  ReportedHourlyDataParameterEnum.Unknown, _
                                                                  ReportedHourlyDataParameterEnum.Oil_VolFlowRateCode)
                          End If

                          Dim mdaOilVolMaxFlowRate As CDSMonitorDataArray = Nothing
                          If (InitMDA(HistoryLoadableHourlyParameter.Oil_VolFlowRateMax, mp, usp, ms.FuelCode_, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaOilVolMaxFlowRate)) Then
                            result = result And _
                                     LoadCurrentQuarterMaxFuelFlowData(usp, ms.FuelCode_, firstDateInReportingQuarter, mdaOilVolMaxFlowRate)
                          End If

                          ' Creating the units-of-measure array only raises an information
                          ' message; no values are written into it.
                          Dim mdaOilVolUOM As CDSMonitorDataArray = Nothing
                          If (InitMDA(HistoryLoadableHourlyParameter.Oil_VolFlowRateUOM, mp, usp, ms.FuelCode_, firstdateIn3YearPeriod, numberOfHoursToLoad, history, mdaOilVolUOM)) Then
                            MessageRaising.RaiseMessage(SeverityLevel.Information, "BEM-0615", _
                                "Software will not check whether the oil volumetric flow units of measure (UOM) have changed in the last 3 years.")
                          End If

                      End Select
                    End If
                  End If
                End If
              Next 'monitoring systems
            End If
          End If 'doLoadAppD

        End If 'doLoadCEMD

      Next 'usp units/stacks/pipes

      ' True only if every load and derivation attempted for every unit, stack or pipe succeeded.
      Return result

    End Function

#End Region

#Region " MDA Initialization "

    ''' <summary>
    ''' Create data array if does not exist
    ''' </summary>
    ''' <param name="param"></param>
    ''' <param name="beginDateOf3YearPeriod"></param>
    ''' <param name="numberOfHoursToLoad"></param>
    ''' <param name="theMDA"></param>
    ''' <returns>true = created
    ''' false = already exists</returns>
    ''' <remarks></remarks>
    Private Shared Function InitMDA(ByVal param As HistoryLoadableHourlyParameter,
                                    ByVal mp As MonitoringPlan,
                                    ByVal usp As IUnitStackPipe,
                                    ByVal fuelCode As String,
                                    ByVal beginDateOf3YearPeriod As Date,
                                    ByVal numberOfHoursToLoad As Integer,
                                    ByVal history As HistoryData,
                                    Optional ByRef theMDA As CDSMonitorDataArray = Nothing) As Boolean
      ' Key combines ORIS code, unit/stack/pipe ID, parameter and fuel code. fuelCode is Nothing
      ' for parameters that are not fuel specific.
      Dim mdaKey As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, param, fuelCode)

      ' theMDA is set in both branches, but the main routine uses it only when True comes back.
      theMDA = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey)
      If (theMDA IsNot Nothing) Then
        Return False
      Else
        ' The window starts three years before the quarter, with one slot per hour;
        ' numberOfHoursToLoad covers history plus the quarter.
        theMDA = New CDSMonitorDataArray(beginDateOf3YearPeriod, SECONDS_PER_HOUR, numberOfHoursToLoad, mdaKey)

        ' Every hour starts Down, so any slot that no loader writes reads as down rather than
        ' good.
        theMDA.ChangeAllTagsToDown()

        ' Registering the array under its key lets later InitMDA calls, the loaders and the
        ' derivation functions all find the same array.
        history.MDAHistoryHourlyData.Add(theMDA)

        Return True
      End If
    End Function

#Region " Load current quarter data "
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="mp"></param>
    ''' <param name="usp">Current unit/stack/pipe</param>
    ''' <param name="firstDateInReportingQuarter"></param>
    ''' <param name="historyParam">Parameter stored by history MDA</param>
    ''' <param name="history">History MDA</param>
    ''' <param name="reportHourlyData">data from CDSEVENT DataSet</param>
    ''' <param name="reportOpTimeParam"></param>
    ''' <param name="reportDataParam"></param>
    ''' <param name="reportDataMODCParam"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function LoadCurrentQuarterReportData(ByVal mp As MonitoringPlan, _
                                                         ByVal usp As IUnitStackPipe, _
                                                         ByVal firstDateInReportingQuarter As Date, _
                                                         ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                         ByVal history As HistoryData, _
                                                         ByVal reportHourlyData As DPADictionary, _
                                                         ByVal reportOpTimeParam As ReportedHourlyDataParameterEnum, _
                                                         ByVal reportDataParam As ReportedHourlyDataParameterEnum, _
                                                         Optional ByVal reportDataMODCParam As ReportedHourlyDataParameterEnum = ReportedHourlyDataParameterEnum.Unknown) As Boolean

      ' Forwards with no fuel code and no fuel SOD parameter, so validity is decided by the MODC
      ' parameter alone when one is given.
      Return LoadCurrentQuarterReportData(mp, usp, Nothing, firstDateInReportingQuarter, historyParam, history, reportHourlyData, reportOpTimeParam, reportDataParam, reportDataMODCParam, ReportedHourlyDataParameterEnum.Unknown)

    End Function

    ''' <summary>
    ''' Make a note in history MDA when value of a substitution data item is missing.
    ''' Such notes are needed in substitution process before MDA gets populated 
    ''' with current quarter data.
    ''' </summary>
    ''' <param name="mp"></param>
    ''' <param name="usp">Current unit/stack/pipe</param>
    ''' <param name="fuelCode"></param>
    ''' <param name="firstDateInReportingQuarter"></param>
    ''' <param name="historyParam">Parameter stored by history MDA</param>
    ''' <param name="history">History MDA</param>
    ''' <param name="reportHourlyData">data from CDSEVENT DataSet</param>
    ''' <param name="reportOpTimeParam"></param>
    ''' <param name="reportDataParam"></param>
    ''' <param name="reportDataMODCParam"></param>
    ''' <param name="reportDataFuelSODParam"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function LoadCurrentQuarterReportData(ByVal mp As MonitoringPlan, _
                                                         ByVal usp As IUnitStackPipe, _
                                                         ByVal fuelCode As String, _
                                                         ByVal firstDateInReportingQuarter As Date, _
                                                         ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                         ByVal history As HistoryData, _
                                                         ByVal reportHourlyData As DPADictionary, _
                                                         ByVal reportOpTimeParam As ReportedHourlyDataParameterEnum, _
                                                         ByVal reportDataParam As ReportedHourlyDataParameterEnum, _
                                                         ByVal reportDataMODCParam As ReportedHourlyDataParameterEnum, _
                                                         ByVal reportDataFuelSODParam As ReportedHourlyDataParameterEnum) As Boolean


      'code based on advanced 5.2

      Dim result As Boolean = True 'assume all ok
      Dim reportDataItemKey As String

      'find op time of current unit/stack/pipe

      Dim reportDataOpTimeItemKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, reportOpTimeParam, fuelCode)
      'this could also reuse a previously fetched DPA
      Dim reportDataOpTime As IDPANumeric = CType(reportHourlyData.ItemOrNothing(reportDataOpTimeItemKey), IDPANumeric)

      ' Op time is required even when the unit did not operate, because its length sets how many
      ' quarter hours are written.
      If (reportDataOpTime Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0229", _
            "Can't find DPA with current quarter op time data. Can't perform missing data substitution.", _
            New String() {"Key=" & reportDataOpTimeItemKey})
        Return False

      End If
      'determine if we should look for data
      Dim isOperating As Boolean = reportDataOpTime.IsAnyValueNonZero

      'fuel code, stack designation and stack type are stored as text, all others as numbers
      Dim isPercentOpacity As Boolean = (historyParam <> HistoryLoadableHourlyParameter.Unit_FuelCode AndAlso _
                                         historyParam <> HistoryLoadableHourlyParameter.NOxRate_StackType AndAlso _
                                         historyParam <> HistoryLoadableHourlyParameter.NOxRate_MID)
      ' isPercentOpacity is True for every numeric parameter. It picks the placeholder for
      ' non-operating hours: 0 for numbers, an empty string for fuel code, MID and stack type.
      Dim mdaKey As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, fuelCode)

      ' The array must already exist, created by InitMDA; this function never creates one.
      Dim mda As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey)
      If (mda Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0230", _
            "Can't find MDA with history data. Can't perform missing data substitution.", _
            New String() {"MDAKey=" & mdaKey})
        Return False
      Else

        ' The data key uses the same ORIS code, ID and fuel code as the op time key and differs
        ' only in the parameter.
        reportDataItemKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, reportDataParam, fuelCode)

        Dim reportData As IDPA = reportHourlyData.ItemOrNothing(reportDataItemKey)

        ' TryCast gives Nothing for DPAs that are not numeric, such as text parameters, which are
        ' then read through GetValue.
        Dim reportDataN As IDPANumeric = TryCast(reportData, IDPANumeric)

        ' Three outcomes. Operating with no data is an error. No operation and no data loads
        ' nothing and returns True, leaving the quarter Down from InitMDA. In every other case the
        ' quarter is written.
        If (isOperating AndAlso reportData Is Nothing) Then
          'no current data found although there's operating time, maybe CEMS turned off in mid-quarter.
          MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0231", _
            "Can't find DPA with current quarter data. Can't perform missing data substitution.", _
            New String() {"Key=" & reportDataItemKey})
          Return False
        ElseIf (isOperating OrElse (reportData IsNot Nothing)) Then

          'load data

          Dim reportDataMODC As IDPANumeric = Nothing
          ' An MODC DPA is required only if the unit operated; when it did not, no hour has
          ' positive op time, so the MODC is never read.
          If (reportDataMODCParam <> ReportedHourlyDataParameterEnum.Unknown) Then
            Dim reportDataMODCItemKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, reportDataMODCParam, fuelCode)

            reportDataMODC = CType(reportHourlyData.ItemOrNothing(reportDataMODCItemKey), IDPANumeric)

            If (isOperating AndAlso reportDataMODC Is Nothing) Then
              MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0233", _
                "Can't find MODC DPA with current quarter data. Can't perform missing data substitution.", _
                New String() {"Key=" & reportDataMODCItemKey})
              Return False
            End If
          End If


          ' The fuel SOD DPA (the flow-rate code in the gas and oil calls) follows the same rule,
          ' and is consulted only when no MODC parameter was given.
          Dim reportDataFuelSODI As IDPANumeric = Nothing
          If (reportDataFuelSODParam <> ReportedHourlyDataParameterEnum.Unknown) Then
            Dim reportDataFuelSODIItemKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, reportDataFuelSODParam, fuelCode)

            reportDataFuelSODI = CType(reportHourlyData.ItemOrNothing(reportDataFuelSODIItemKey), IDPANumeric)

            If (isOperating AndAlso reportDataFuelSODI Is Nothing) Then
              MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0235", _
                        "Can't find fuel SOD DPA with current quarter data. Can't perform missing data substitution.", _
                        New String() {"Key=" & reportDataFuelSODIItemKey})
              Return False
            End If
          End If


          ' Slot of the quarter's first hour. Op-time index i maps to slot stIdx + i, for example
          ' slot 26304 + i for a window with 26304 history hours.
          Dim stIdx As Integer = mda.DateToIndex(firstDateInReportingQuarter)

          ' One object is reused for every hour; each hour sets both Value and Validity before it
          ' is stored.
          Dim tmpCDSMD As New CDSMonitorData
          Dim hasValue As Boolean

          ' The op-time DPA sets the loop length. The data, MODC and fuel SOD DPAs are read at the
          ' same index, so they must cover the same hours.
          For i As Integer = 0 To reportDataOpTime.Count - 1

            'get the data
            hasValue = False
            ' Only hours with positive operating time take a value; zero or missing op time means
            ' the hour is stored as Down.
            If reportDataOpTime.GetValue_Decimal(i).ValueOrZero > 0 Then
              hasValue = True
              If reportDataN IsNot Nothing Then
                tmpCDSMD.Value = reportDataN.GetValue_Decimal(i).ValueOrZero
              Else
                tmpCDSMD.Value = reportData.GetValue(i)
              End If
              tmpCDSMD.Validity = CDSValidityTags.Good

              ' MODC mapping: internal invalid codes become Invalid, 0 becomes Down, 23 to 25
              ' become ManualSub, and any other code keeps Good. For example, an MODC of 24 is
              ' stored as ManualSub with its reported value.
              If (reportDataMODCParam <> ReportedHourlyDataParameterEnum.Unknown) Then
                Dim modc As Integer
                modc = CInt(reportDataMODC.GetValue_Decimal(i).ValueOrZero)
                If (MODCFunctions.IsMODCInternalInvalidCode(modc)) Then
                  tmpCDSMD.Validity = CDSValidityTags.Invalid 'missing
                ElseIf (modc = 0) Then
                  tmpCDSMD.Validity = CDSValidityTags.Down
                ElseIf (modc >= 23 AndAlso modc <= 25) Then
                  tmpCDSMD.Validity = CDSValidityTags.ManualSub
                End If
              ElseIf (reportDataFuelSODParam <> ReportedHourlyDataParameterEnum.Unknown) Then
                ' Without an MODC, a fuel SOD value of 1 marks the hour Invalid; any other value
                ' keeps Good.
                If (reportDataFuelSODI.GetValue_Decimal(i).Value = 1) Then
                  tmpCDSMD.Validity = CDSValidityTags.Invalid
                End If
              End If 'modc param, else flow rate code 
            End If

            ' Non-operating hours are stored Down with 0 or an empty string, matching how the
            ' parameter is stored.
            If (Not hasValue) Then
              'no data for this hour...probably missing
              If isPercentOpacity Then
                tmpCDSMD.Value = 0
              Else
                tmpCDSMD.Value = ""
              End If
              tmpCDSMD.Validity = CDSValidityTags.Down
            End If

            'insert data. BOC may be called twice if both units(stacks) share the same pipe.
            '             Advanced program called BOC only once.
            mda.StoreByIndex(stIdx + i, tmpCDSMD)

          Next i

        End If

        ' Reached with True both after writing the quarter and when nothing needed loading.
        Return result

      End If 'reportdatamda

    End Function

    ''' <summary>
    ''' Works like LoadCurrentQuarterReportData with three differences. Values come from the raw
    ''' hourly dictionary, while operating time still comes from the reported dictionary. No MODC or
    ''' fuel SOD code is read, so every operating hour is stored Good.
    ''' </summary>
    Private Shared Function LoadCurrentQuarterRawData(ByVal mp As MonitoringPlan, _
                                                      ByVal usp As IUnitStackPipe, _
                                                      ByVal fuelCode As String, _
                                                      ByVal firstDateInReportingQuarter As Date, _
                                                      ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                      ByVal history As HistoryData, _
                                                      ByVal rawHourlyData As DPADictionary, _
                                                      ByVal reportHourlyData As DPADictionary, _
                                                      ByVal reportOpTimeParam As ReportedHourlyDataParameterEnum, _
                                                      ByVal rawDataParam As BreezeHourlyParameterEnum) As Boolean

      'code based on advanced 5.2

      Dim result As Boolean = True 'assume all ok
      Dim reportDataItemKey As String

      'find op time of current unit/stack/pipe

      Dim reportDataOpTimeItemKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, reportOpTimeParam, fuelCode)
      'this could also reuse a previously fetched DPA
      Dim reportDataOpTime As IDPANumeric = CType(reportHourlyData.ItemOrNothing(reportDataOpTimeItemKey), IDPANumeric)

      ' Without op time the number of quarter hours is unknown, so the function stops with False.
      If (reportDataOpTime Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1310", _
            "Can't find DPA with current quarter op time data. Can't perform missing data substitution.", _
            New String() {"Key=" & reportDataOpTimeItemKey})
        Return False

      End If

      'determine if we should look for data
      Dim isOperating As Boolean = reportDataOpTime.IsAnyValueNonZero

      ' Non-operating hours always get 0 here, whatever type the raw data has.
      Dim isPercentOpacity As Boolean = True
      Dim mdaKey As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, fuelCode)

      Dim mda As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey)
      If (mda Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1311", _
            "Can't find MDA with history data. Can't perform missing data substitution.", _
            New String() {"MDAKey=" & mdaKey})
        Return False
      Else

        ' Raw keys are built with HourlyParameterFunctions.AssembleItemName rather than
        ' ReportedHourlyData.AssembleKey.
        reportDataItemKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, rawDataParam, fuelCode)

        Dim reportData As IDPA = rawHourlyData.ItemOrNothing(reportDataItemKey)

        Dim reportDataN As IDPANumeric = TryCast(reportData, IDPANumeric)

        ' Same three outcomes as in the reported-data loader: error, nothing to load, or write the
        ' quarter.
        If (isOperating AndAlso reportData Is Nothing) Then
          'no current data found although there's operating time, maybe CEMS turned off in mid-quarter.
          MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1312", _
            "Can't find DPA with current quarter data. Can't perform missing data substitution.", _
            New String() {"Key=" & reportDataItemKey})
          Return False
        ElseIf (isOperating OrElse (reportData IsNot Nothing)) Then

          'MODCs not needed to load anything here

          Dim stIdx As Integer = mda.DateToIndex(firstDateInReportingQuarter)

          Dim tmpCDSMD As New CDSMonitorData
          Dim hasValue As Boolean

          ' Loop length comes from op time, and the raw DPA is read at the same index.
          For i As Integer = 0 To reportDataOpTime.Count - 1

            'get the data
            hasValue = False
            If reportDataOpTime.GetValue_Decimal(i).ValueOrZero > 0 Then
              hasValue = True
              If reportDataN IsNot Nothing Then
                tmpCDSMD.Value = reportDataN.GetValue_Decimal(i).ValueOrZero
              Else
                tmpCDSMD.Value = reportData.GetValue(i)
              End If

              ' No code is consulted, so an operating hour is Good even when the raw value itself
              ' is zero.
              tmpCDSMD.Validity = CDSValidityTags.Good

            End If

            If (Not hasValue) Then
              'no data for this hour...probably missing
              If isPercentOpacity Then
                tmpCDSMD.Value = 0
              Else
                tmpCDSMD.Value = ""
              End If
              tmpCDSMD.Validity = CDSValidityTags.Down
            End If

            'insert data. BOC may be called twice if both units(stacks) share the same pipe.
            '             Advanced program called BOC only once.
            mda.StoreByIndex(stIdx + i, tmpCDSMD)
          Next i

        End If

        ' True both when the quarter was written and when the unit did not operate and had no raw
        ' data.
        Return result

      End If 'rawdatamda

    End Function


#End Region 'load current quarter data

#Region " Calculate data "

    ''' <summary>
    ''' Fills the stack-type array for every hour before the reporting quarter from the MID array.
    ''' Each hour's monitoring system is looked up and recorded as PRIBYP if it is designated
    ''' primary bypass, otherwise as MAIN.
    ''' </summary>
    Private Shared Function DetermineNOxRateStackTypeForHistoryData( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal firstDateInReportingQuarter As Date, _
            ByVal historyParam As HistoryLoadableHourlyParameter, _
            ByVal history As HistoryData) As Boolean

      ' Neither the stack-type array nor the MID array is fuel specific, so both keys use no fuel
      ' code.
      Dim fuelCode As String = Nothing

      Dim mdaKey As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, _
                                                               usp.ID_, _
                                                               HistoryLoadableHourlyParameter.NOxRate_MID, _
                                                               fuelCode)
      Dim mdaNOxRateMID As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey)

      If (mdaNOxRateMID Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1243", _
            "Can't find MDA with history data. Can't perform missing data substitution.", _
            New String() {"MDAKey=" & mdaKey})

        Return False
      End If

      'find MDA to store the result
      Dim mdaKey2 As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, _
                                                                usp.ID_, _
                                                                HistoryLoadableHourlyParameter.NOxRate_StackType, _
                                                                fuelCode)
      Dim mdaNOxRateStackType As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey2)

      If (mdaNOxRateStackType Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1244", _
            "Can't find MDA with history data. Can't perform missing data substitution.", _
            New String() {"MDAKey=" & mdaKey2})

        Return False
      End If

      'validates if both MDAs have comparable setups
      If (mdaNOxRateMID.StartTime <> mdaNOxRateStackType.StartTime OrElse _
          mdaNOxRateMID.DataCount <> mdaNOxRateStackType.DataCount) Then
        ' The two arrays are read slot by slot with the same index, so they must start at the same
        ' hour and have the same length.
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1245", _
            "History MDAs have different setups. Can't perform missing data substitution.", _
            New String() {"MDAKey1=" & mdaKey, "MDAKey2=" & mdaKey2})

        Return False
      End If

      ' Last history slot, just before the quarter's first hour. With 26304 history hours the loop
      ' covers indexes 0 to 26303 and leaves the quarter to the report-data loader.
      Dim lastIdx As Integer = mdaNOxRateMID.DateToIndex(firstDateInReportingQuarter) - 1

      'iterate through history MDAs and calculate NOx rate stack type  for prior to reporting quarter
      Dim mon As MonitoringSystemData = Nothing
      For i As Integer = 0 To lastIdx

        Dim stackType As String = CStr(mdaNOxRateStackType.RetrieveByIndex(i).Value)

        ' MID stored for this hour by the MID history load, read as text.
        Dim mid As String = CStr(mdaNOxRateMID.RetrieveByIndex(i).Value)

        ' A 7-character value is cut to its first 3 characters before the lookup; values of other
        ' lengths are used as they are.
        If (Not String.IsNullOrEmpty(mid) AndAlso mid.Length = 7) Then
          mid = mid.Substring(0, 3)
        End If

        ' Hours without a MID are left untouched and keep the Down tag set by InitMDA.
        If (String.IsNullOrEmpty(mid)) Then Continue For

        ' The found system is kept across hours and looked up again only when the MID changes or
        ' the previous lookup found nothing.
        If (mon Is Nothing OrElse String.CompareOrdinal(mid, mon.MID_) <> 0) Then
          'remember found monitoring system
          mon = usp.FindMonSystem_(mid)
        End If

        ' Unknown MIDs and systems that are not NOX raise one warning per hour and leave that
        ' hour's stack type untouched.
        If (mon Is Nothing) Then
          MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                                      "BEM-1246", _
                                      String.Format("Cannot find NOx rate MID '{0}' in monitoring plan. Cannot determine stack type.", mid), _
                                      New String() {"Hour=" & mdaNOxRateMID.IndexToDate(i).ToString("yyyy/MM/dd HH:00")})

        ElseIf (mon.SystemTypeCode <> SystemTypeCodeType.NOX) Then
          MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                                      "BEM-1247", _
                                      String.Format("Monitoring system '{0}' is not for NOx emission rate. Cannot determine stack type.", mid), _
                                      New String() {"Hour=" & mdaNOxRateMID.IndexToDate(i).ToString("yyyy/MM/dd HH:00")})

        ElseIf (mon.SystemDesignationCode = SystemDesignationCodeType.PRIMARYBYPASS) Then

          ' Stored as text with Good validity. DetermineNOxRateForStack compares against these
          ' exact strings.
          Dim mdat As New CDSMonitorData("PRIBYP", CDSValidityTags.Good)

          mdaNOxRateStackType.StoreByIndex(i, mdat)

        Else

          ' Any NOX system not designated primary bypass counts as the main stack.
          Dim mdat As New CDSMonitorData("MAIN", CDSValidityTags.Good)

          mdaNOxRateStackType.StoreByIndex(i, mdat)
        End If

      Next

      ' Per-hour warnings do not change the result.
      Return True

    End Function

    ''' <summary>
    ''' calculate stack NOx emission rate for the past 3 years and current quarter
    ''' </summary>
    ''' <param name="mp"></param>
    ''' <param name="usp"></param>
    ''' <param name="history"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' - splits the NOx emission rate into main stack and primary bypass stack values by stack type
    ''' - covers the entire 3 year period including the current quarter
    ''' </remarks>
    Private Shared Function DetermineNOxRateForStack( _
                    ByVal mp As MonitoringPlan, _
                    ByVal usp As IUnitStackPipe, _
                    ByVal history As HistoryData) As Boolean

      ' All four arrays are not fuel specific, so every key uses no fuel code.
      Dim fuelCode As String = Nothing

      'find MDA with the stack type
      Dim mdaKey As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, _
                                                               usp.ID_, _
                                                               HistoryLoadableHourlyParameter.NOxRate_StackType, _
                                                               fuelCode)
      Dim mdaNOxRateStackType As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey)

      If (mdaNOxRateStackType Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1248", _
            "Can't find MDA with history data. Can't perform missing data substitution.", _
            New String() {"MDAKey=" & mdaKey})

        Return False
      End If

      'find MDA to supply NOx rate
      Dim mdaKey1 As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, _
                                                                usp.ID_, _
                                                                HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, _
                                                                fuelCode)
      Dim mdaNOxRate As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey1)

      If (mdaNOxRate Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1249", _
            "Can't find MDA with history data. Can't perform missing data substitution.", _
            New String() {"MDAKey=" & mdaKey1})

        Return False
      End If

      'find MDA to store main stack NOx rate
      Dim mdaKey2 As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, _
                                                                usp.ID_, _
                                                                HistoryLoadableHourlyParameter.NOxRate_MainStack_ValueAdjWithMC, _
                                                                fuelCode)
      Dim mdaNOxRateMainStack As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey2)

      If (mdaNOxRateMainStack Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1250", _
            "Can't find MDA with history data. Can't perform missing data substitution.", _
            New String() {"MDAKey=" & mdaKey2})

        Return False
      End If

      'find MDA to store primary bypass stack NOx rate
      Dim mdaKey3 As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, _
                                                                usp.ID_, _
                                                                HistoryLoadableHourlyParameter.NOxRate_PrimaryBypass_ValueAdjWithMC, _
                                                                fuelCode)
      Dim mdaNOxRatePrimaryBypass As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey3)

      If (mdaNOxRatePrimaryBypass Is Nothing) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1251", _
            "Can't find MDA with history data. Can't perform missing data substitution.", _
            New String() {"MDAKey=" & mdaKey3})

        Return False
      End If

      'determine stack NOx rate

      'validates if all MDAs have comparable setups
      If (mdaNOxRate.StartTime <> mdaNOxRateStackType.StartTime OrElse _
          mdaNOxRate.DataCount <> mdaNOxRateStackType.DataCount) Then
        ' All four arrays are indexed together, so each must share the stack-type array's start
        ' hour and length.
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1252", _
            "History MDAs have different setups. Can't perform missing data substitution.", _
            New String() {"MDAKey1=" & mdaKey1, "MDAKey2=" & mdaKey})

        Return False
      End If

      If (mdaNOxRateMainStack.StartTime <> mdaNOxRateStackType.StartTime OrElse _
          mdaNOxRateMainStack.DataCount <> mdaNOxRateStackType.DataCount) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1253", _
            "History MDAs have different setups. Can't perform missing data substitution.", _
            New String() {"MDAKey1=" & mdaKey2, "MDAKey2=" & mdaKey})

        Return False
      End If

      If (mdaNOxRatePrimaryBypass.StartTime <> mdaNOxRateStackType.StartTime OrElse _
          mdaNOxRatePrimaryBypass.DataCount <> mdaNOxRateStackType.DataCount) Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1254", _
            "History MDAs have different setups. Can't perform missing data substitution.", _
            New String() {"MDAKey1=" & mdaKey3, "MDAKey2=" & mdaKey})

        Return False
      End If

      'iterate through history MDAs and split NOx rate by stack type
      For i As Integer = 0 To mdaNOxRateStackType.DataCount - 1

        ' Stack designation for this hour. It comes from the derived history values or from the
        ' reported quarter data, and may carry text in parentheses.
        Dim stackDesignation As String = CStr(mdaNOxRateStackType.RetrieveByIndex(i).Value)

        ' tmpCDSMD, tagged Down, goes to the other stack for a plain MAIN or PRIBYP. tmpCDSMD1,
        ' tagged Invalid, goes to each stack written with a question mark in the designation.
        Dim tmpCDSMD As New CDSMonitorData
        Dim tmpCDSMD1 As New CDSMonitorData
        tmpCDSMD.Validity = CDSValidityTags.Down
        tmpCDSMD1.Validity = CDSValidityTags.Invalid

        ' Hours with an empty designation, or one matching none of the five patterns, leave both
        ' stack arrays as they were, Down from InitMDA for new arrays.
        If (Not String.IsNullOrEmpty(stackDesignation)) Then
          ' The NOx rate for this hour is stored unchanged in whichever stack array the
          ' designation selects.
          Dim d As CDSMonitorData = mdaNOxRate.RetrieveByIndex(i)

          ' Extracts the text enclosed in parentheses, such as a fuel code appended to the
          ' designation.
          Dim fc As String = StringRoutines.ExtractEnclosedString(stackDesignation, _
                                                                  "("c, _
                                                                  ")"c, _
                                                                  0, _
                                                                  True)

          ' Removing the enclosed text together with its parentheses lets a designation such as
          ' PRIBYP(X) match the plain PRIBYP pattern below.
          If (Not String.IsNullOrEmpty(fc)) Then

            'if there's fuel code remove it from the stack designation
            'for easy interpretation.
            stackDesignation = stackDesignation.Replace("(" & fc & ")", "")
          End If

          ' Exact ordinal comparisons. For example, MAIN?/PRIBYP? marks the hour Invalid on both
          ' stacks, so neither receives a rate.
          If (String.CompareOrdinal(stackDesignation, "MAIN?/PRIBYP?") = 0) Then

            mdaNOxRateMainStack.StoreByIndex(i, tmpCDSMD1)

            mdaNOxRatePrimaryBypass.StoreByIndex(i, tmpCDSMD1)

          ElseIf (String.CompareOrdinal(stackDesignation, "MAIN/PRIBYP?") = 0) Then

            ' "MAIN/PRIBYP?" gives the rate to the main stack and marks the bypass Invalid;
            ' "PRIBYP/MAIN?" does the reverse.
            mdaNOxRateMainStack.StoreByIndex(i, d)

            mdaNOxRatePrimaryBypass.StoreByIndex(i, tmpCDSMD1)

          ElseIf (String.CompareOrdinal(stackDesignation, "PRIBYP/MAIN?") = 0) Then

            mdaNOxRateMainStack.StoreByIndex(i, tmpCDSMD1)

            mdaNOxRatePrimaryBypass.StoreByIndex(i, d)

          ElseIf (String.CompareOrdinal(stackDesignation, "MAIN") = 0) Then
            ' A plain designation gives the rate to that stack and marks the other stack Down for
            ' the hour.
            mdaNOxRateMainStack.StoreByIndex(i, d)

            mdaNOxRatePrimaryBypass.StoreByIndex(i, tmpCDSMD)

          ElseIf (String.CompareOrdinal(stackDesignation, "PRIBYP") = 0) Then

            mdaNOxRateMainStack.StoreByIndex(i, tmpCDSMD)

            mdaNOxRatePrimaryBypass.StoreByIndex(i, d)

          End If
        End If

      Next

      ' True once all arrays were found with matching setups, whatever the designations contained.
      Return True

    End Function

#End Region 'calculate data

#End Region 'init mda

#Region " Load external data and default values for the current quarter into MDAs "

#Region " Monitoring default data "
    ''' <summary>
    ''' Load MPC, MER, MPF monitoring default and span data into history MDAs
    ''' </summary>
    ''' <param name="usp">Current unit/stack/pipe</param>
    ''' <param name="firstDateInReportingQuarter"></param>
    ''' <param name="historyParam">Parameter stored by history MDA</param>
    ''' <param name="mdaMPCMERMPFMCR">default data MDAs</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function LoadCurrentQuarterMPCMERMPFMCR(ByVal usp As IUnitStackPipe, _
                                                           ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                           ByVal firstDateInReportingQuarter As Date, _
                                                           ByVal mdaMPCMERMPFMCR As CDSMonitorDataArray) As Boolean

      ' Default parameter code, chosen per history parameter below.
      Dim paramCode As DefaultParameterCodeType

      Dim result As Boolean = True

      ' Slot of the quarter's first hour; the per-hour DPA index j is added to it.
      Dim i As Integer = mdaMPCMERMPFMCR.DateToIndex(firstDateInReportingQuarter)

      ' Two sources. MER, AppE MER, moisture minimum and maximum, and O2 MPC come from monitoring
      ' defaults; SO2, NOx and CO2 MPC and flow MPF come from low-scale spans.
      Select Case historyParam

      'monitoring defaults
      Case HistoryLoadableHourlyParameter.NOxRate_MER, _
           HistoryLoadableHourlyParameter.NOxRate_AppEMER, _
           HistoryLoadableHourlyParameter.Moisture_MaxPC, _
           HistoryLoadableHourlyParameter.Moisture_MinPC, _
           HistoryLoadableHourlyParameter.O2_MPC

        ' Left Nothing except for AppE MER, which asks only for defaults whose operating condition
        ' is not null.
        Dim opCond As Nullable(Of OperatingConditionCodeType) = Nothing

        Dim mmcd As DPA(Of MonitoringDefaultData)

        Select Case historyParam
          Case HistoryLoadableHourlyParameter.NOxRate_MER
            paramCode = DefaultParameterCodeType.NORX
          Case HistoryLoadableHourlyParameter.NOxRate_AppEMER
            paramCode = DefaultParameterCodeType.NORX
            ' AppE MPC,MER,MPF - note that the appe mer/mpc applicability is rejected during the check
            ' so we don't need to differentiate here.
            opCond = OperatingConditionCodeType.NotNull
          Case HistoryLoadableHourlyParameter.Moisture_MaxPC
            paramCode = DefaultParameterCodeType.MXH2O
          Case HistoryLoadableHourlyParameter.Moisture_MinPC
            paramCode = DefaultParameterCodeType.MNH2O
          Case HistoryLoadableHourlyParameter.O2_MPC
            paramCode = DefaultParameterCodeType.O2X
          Case HistoryLoadableHourlyParameter.Moisture_ValueWithMC
        End Select

        'not FUEL dependent
        mmcd = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInReportingQuarter, _
                                                      paramCode, _
                                                      "NFS", _
                                                      Nothing, _
                                                      opCond)

        ' Defaults are requested with fuel code NFS. Hours with no default entry get a
        ' CDSMonitorData with no value.
        For j As Integer = 0 To mmcd.Count - 1

          Dim mdat As New CDSMonitorData

          Dim mmc As MonitoringDefaultData = mmcd.GetValue(j)

          If mmc IsNot Nothing Then
            mdat.Value = mmc.DefaultValue
          End If
          ' Written from the quarter's offset only, so the history part of the array is not
          ' touched.
          mdaMPCMERMPFMCR.StoreByIndex(i + j, mdat)

        Next

        Return result

      Case Else

        'monitoring spans

        Dim mscd As DPA(Of MonitoringSpanData)

        Dim spanCode As SpanComponentTypeCodeType
        Select Case historyParam
          Case HistoryLoadableHourlyParameter.NOxppm_MPC
            spanCode = SpanComponentTypeCodeType.NOX
          Case HistoryLoadableHourlyParameter.Flow_MPF
            spanCode = SpanComponentTypeCodeType.FLOW
          Case HistoryLoadableHourlyParameter.SO2ppm_MPC
            spanCode = SpanComponentTypeCodeType.SO2
          Case HistoryLoadableHourlyParameter.CO2_MPC
            spanCode = SpanComponentTypeCodeType.CO2
          ' Any other parameter is rejected with an error and False before any slot is written.
          Case Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0287", _
                 "Illegal history parameter. Can't perform missing data substitution.", _
                 New String() {"param=" & historyParam.ToString})

            Return False

        End Select

        ' Every span parameter uses the low span scale only.
        mscd = usp.GetMonitoringSpanDPAForQuarter_(firstDateInReportingQuarter, _
                                                   spanCode, _
                                                   SpanScaleCodeType.Low)
        For j As Integer = 0 To mscd.Count - 1

          ' Starts as Null, so hours with no span record are stored without a value.
          Dim value As TermiteDecimal = TermiteDecimal.Null

          Dim msc As MonitoringSpanData = mscd.GetValue(j)

          If msc IsNot Nothing Then
            Select Case historyParam
              Case HistoryLoadableHourlyParameter.SO2ppm_MPC, _
                   HistoryLoadableHourlyParameter.NOxppm_MPC, _
                   HistoryLoadableHourlyParameter.CO2_MPC, _
                   HistoryLoadableHourlyParameter.O2_MPC
                value = msc.MPCValue_
              Case HistoryLoadableHourlyParameter.Flow_MPF
                value = msc.MPFValue_
              Case Else
            End Select
          End If

          Dim mdat As New CDSMonitorData
          ' Only an MPC or MPF that is present is copied; a Null value leaves the stored object
          ' empty.
          If (value.HasValue) Then
            mdat.Value = value.ValueOrZero
          End If
          ' Slot offsets match the default branch: quarter start plus the hour index within the
          ' quarter.
          mdaMPCMERMPFMCR.StoreByIndex(i + j, mdat)

        Next

        Return result

      End Select

    End Function

    ''' <summary>
    ''' Load MER, MPC, MPF monitoring defaults that were applicable in any given quarter of the 
    ''' past 3 years into history MDA for a particular fuel type
    ''' </summary>
    ''' <param name="usp"></param>
    ''' <param name="firstDateInReportingQuarter"></param>
    ''' <param name="historyParam"></param>
    ''' <param name="fuelCode"></param>
    ''' <param name="mdaMPCMERMPF"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Load3YearsAndCurrentQuarterMPCMERMPF(ByVal usp As IUnitStackPipe, _
                                        ByVal firstDateInReportingQuarter As Date, _
                                        ByVal historyParam As HistoryLoadableHourlyParameter, _
                                        ByVal fuelCode As String, _
                                        ByVal mdaMPCMERMPF As CDSMonitorDataArray) As Boolean

      Dim result As Boolean = True

      'load 3 years & current quarter MER/MPC MER/MPF from MDE

      Dim beginDateOf3YearPeriod As Date = firstDateInReportingQuarter.AddYears(-3)
      Dim lastDateIn3YearPeriod As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInReportingQuarter)

      ' Only fuel-specific NOx rate MER is supported; any other parameter raises an error and
      ' returns False without writing.
      If Not historyParam = HistoryLoadableHourlyParameter.NOxRate_MERFuelSpecific Then
        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0840", _
          "Invalid procedural call.  MER/MPC is only historically loaded for fuel specific NOX rate.", _
          New String() {"historyParam=" & historyParam.ToString})

        Return False
      End If

      ' Every quarter uses the NORX default code, filtered by the given fuel code.
      Dim paramCode As DefaultParameterCodeType = DefaultParameterCodeType.NORX

      ' Starts at the first hour of the reporting quarter's own quarter and steps back one quarter
      ' at a time.
      Dim dt As Date = CalendarRoutines.GetFirstDateInQuarter(firstDateInReportingQuarter)
      ' The window begins exactly three years earlier, so the last pass lands on the window's
      ' first hour. The loop therefore fills 13 quarters: the reporting quarter and the 12 before
      ' it.
      Do While dt >= beginDateOf3YearPeriod

        ' Defaults for this fuel and quarter, with no operating-condition filter.
        Dim mmcd As DPA(Of MonitoringDefaultData) = usp.GetMonitoringDefaultDPAForQuarter_(dt, paramCode, fuelCode, Nothing, Nothing)

        ' Each quarter's defaults start at that quarter's own slot, so the backward loop order
        ' does not affect where values land.
        Dim i As Integer = mdaMPCMERMPF.DateToIndex(dt)

        For j As Integer = 0 To mmcd.Count - 1

          Dim mdat As New CDSMonitorData

          Dim mmc As MonitoringDefaultData = mmcd.GetValue(j)

          If mmc IsNot Nothing Then
            mdat.Value = mmc.DefaultValue
          End If
          ' Hours without a default entry are stored without a value.
          mdaMPCMERMPF.StoreByIndex(i + j, mdat)

        Next

        ' Three months back from a quarter's first day is the previous quarter's first day.
        dt = dt.AddMonths(-3)
      Loop

      Return result

    End Function
#End Region

    ''' <summary>
    ''' Load max fuel fuel flow value. This is *not* quarter dependent.
    ''' </summary>
    ''' <param name="usp"></param>
    ''' <param name="fuelCode"></param>
    ''' <param name="firstDateInReportingQuarter"></param>
    ''' <param name="maxFuelFlowMDA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function LoadCurrentQuarterMaxFuelFlowData(ByVal usp As IUnitStackPipe, _
                                                              ByVal fuelCode As String, _
                                                              ByVal firstDateInReportingQuarter As Date, _
                                                              ByVal maxFuelFlowMDA As CDSMonitorDataArray) As Boolean

      Dim result As Boolean = True
      ' A single object is tagged Good once and reused; only its value changes from hour to hour.
      Dim mdat As New CDSMonitorData
      mdat.Tag = CDSValidityTags.Good

      ' Per-hour fuel flow records for this fuel within the quarter.
      Dim mmcd As DPA(Of MonitoringSystemFuelFlowData) = usp.GetMonitoringSystemFuelFlowDataDPAForQuarter(fuelCode, firstDateInReportingQuarter)

      Dim dt As Date
      dt = firstDateInReportingQuarter

      ' Quarter offset in the array; record i goes to slot stIdx + i.
      Dim stIdx As Integer = maxFuelFlowMDA.DateToIndex(dt)


      For i As Integer = 0 To mmcd.Count - 1

        Dim mmc As MonitoringSystemFuelFlowData = mmcd.GetValue(i)
        ' Hours with no fuel flow record are skipped and keep whatever the array already held,
        ' which is Down for a newly created array.
        If mmc IsNot Nothing Then
          mdat.Value = mmc.MaximumFuelFlowRate
          maxFuelFlowMDA.StoreByIndex(stIdx + i, mdat)
        End If

      Next 'quarters/mmd

      ' Always True; missing records are not treated as failures.
      Return result

    End Function

#End Region 'load external data and default values for the current quarter into MDAs

#Region " Load other parameters into history MDAs "

    ''' <summary>
    ''' Loads three years of stored hourly history into an existing array and registers the loaded
    ''' DPA in DPAHistoryHourlyData under the same key. Each value becomes a CDSMonitorData whose
    ''' validity tag depends on its type and monitor code.
    ''' </summary>
    Private Shared Function Load3YearsHistoryData(ByVal mp As MonitoringPlan, _
                                                  ByVal usp As IUnitStackPipe, _
                                                  ByVal fuelCode As String, _
                                                  ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                  ByVal history As HistoryData) _
                                                  As Boolean


      Dim result As Boolean = True

      'load history data and put it into 3yearhistory and mdaHistory

      ' find the array in MDAHistoryHourlyData if the key "ORISCode_unitstackpipe_ID_parametercode = key
      Dim mdaKey As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, fuelCode)

      ' The array must already exist; the main routine calls this only after InitMDA has created
      ' it.
      Dim mda As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey)
      ' Resets every slot to Down before writing, so slots the loaded DPA does not reach stay
      ' Down. This also clears any quarter values, which is why history is loaded before the
      ' quarter.
      mda.ChangeAllTagsToDown()

      ' History runs from StartTime to one hour before three years later, which are exactly the
      ' hours before the reporting quarter.
      Dim newFirstHour As Date = mda.StartTime
      Dim newLastHour As Date = newFirstHour.AddYears(3).AddHours(-1)

      ' Loaded values are stored from slot 0, so the DPA's first value lines up with the array's
      ' first hour.
      Dim dpaHistoryHourly As IDPA = history.Loader.LoadHourlyData(mp.ORISCode_, _
                                                                   usp.ID_, _
                                                                   newFirstHour, _
                                                                   newLastHour, _
                                                                   mdaKey, _
                                                                   True, _
                                                                   historyParam, _
                                                                   fuelCode)

      '  put the dpa into Hour Data
      history.DPAHistoryHourlyData.Add(mdaKey, dpaHistoryHourly)

      'change MC from good to 23 for hours when F-23 was used
      If historyParam = HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC Then
        ' The SO2 recoding looks the DPA up in DPAHistoryHourlyData, so it must already be
        ' registered under this key. The recoded monitor codes then feed the tags set below.
        result = result And _
                   ReplaceSO2ConcMCforF23Hours_History(mp, usp, _
                                         newFirstHour, _
                                         newLastHour, history, HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC)
      End If

      ' Conversion depends on the DPA's point type. Plain decimals and strings are all Good, and
      ' decimals with a monitor code get a tag from that code. Any other type leaves the array all
      ' Down.
      If (dpaHistoryHourly.DataPointType Is GetType(TermiteDecimal)) Then
        For i = 0 To dpaHistoryHourly.Count - 1
          Dim td As TermiteDecimal = CType(dpaHistoryHourly.GetValue(i), TermiteDecimal)
          Dim d As New CDSMonitorData(td.ValueOrZero, CDSValidityTags.Good)
          mda.StoreByIndex(i, d)
        Next
      ElseIf (dpaHistoryHourly.DataPointType Is GetType(TermiteDecimalMC)) Then
        For i = 0 To dpaHistoryHourly.Count - 1
          Dim dmc As TermiteDecimalMC = CType(dpaHistoryHourly.GetValue(i), TermiteDecimalMC)
          ' Invalid is the default for codes that are neither down nor good-and-unsubstituted.
          Dim cdt As CDSValidityTags = CDSValidityTags.Invalid
          If (MCFunctions.IsMonitorCodeDown(dmc.MC)) Then
            cdt = CDSValidityTags.Down
          ElseIf (MCFunctions.IsMonitorCodeGood(dmc.MC) AndAlso _
                  Not MCFunctions.IsMonitorCodeSubstitutedData(dmc.MC)) Then
            ' Good only for a good code that is not substituted data.
            cdt = CDSValidityTags.Good
          End If
          Dim d As New CDSMonitorData(dmc.ValueOrZero, cdt)
          mda.StoreByIndex(i, d)
        Next
      ElseIf (dpaHistoryHourly.DataPointType Is GetType(String)) Then
        For i = 0 To dpaHistoryHourly.Count - 1
          Dim str As String = CStr(dpaHistoryHourly.GetValue(i))
          Dim d As New CDSMonitorData(str, CDSValidityTags.Good)
          mda.StoreByIndex(i, d)
        Next
      End If

      ' False only if the SO2 recoding failed.
      Return result

    End Function

    Private Shared Function CheckForExistenceOf3YearsHistoryData(ByVal mp As MonitoringPlan, _
                                                          ByVal usp As IUnitStackPipe, _
                                                          ByVal fuelCode As String, _
                                                          ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                          ByVal history As HistoryData) As Boolean


      Dim result As Boolean = True

      ' find the array in MDAHistoryHourlyData if the key "ORISCode_unitstackpipe_ID_parametercode = key
      Dim mdaKey As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, fuelCode)
      Dim mda As CDSMonitorDataArray = history.MDAHistoryHourlyData.ItemOrNothing(mdaKey)
      Dim newFirstHour As Date = mda.StartTime
      Dim newLastHour As Date = newFirstHour.AddYears(3).AddHours(-1)

      Return result

    End Function

#End Region


    ' Change MC for SO2ConcStack from G to 23 if F23 is used
    '           background: need to check for F-23 used in the history data to set the MC as 23 for
    '                       respective hours so that the entire 3 years of PMA can be set to down.
    '                       We must identify F-23 use because there are times when the GMC causes
    '                       a change in F-23 usage over the 3 years and since we can't scan for tags in the
    '                       source MDA we compute for possible F-23 usage based on the F-23 formula.
    '                       note: - this routine works on SO2ConcStack only because that will substitute for F23. 
    Private Shared Function ReplaceSO2ConcMCforF23Hours_History(ByVal mp As MonitoringPlan, _
                                                     ByVal usp As IUnitStackPipe, _
                                                     ByVal firstDateIn3YearPeriod As Date, _
                                                     ByVal lastHourIn3YearPeriod As Date, _
                                                     ByVal history As HistoryData, _
                                                     ByVal historyParam As HistoryLoadableHourlyParameter) _
                                                     As Boolean

      Dim result As Boolean = True
      ' Number of hours recoded, reported in the status message.
      Dim hourCount As Integer = 0

      ' Any exception is caught below and turned into a fatal message and False.
      Try

        Dim so2ConcStackDPA As IDPANumeric
        Dim so2F23RateIDDPA As IDPA
        Dim so2ConcStackKey As String = _
          HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, Nothing)
        Dim so2F23Key As String = _
          HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, HistoryLoadableHourlyParameter.SO2lbhr_FormulaID, Nothing)

        ' Must have been added by Load3YearsHistoryData before this call.
        so2ConcStackDPA = CType(history.DPAHistoryHourlyData.ItemOrNothing(so2ConcStackKey), IDPANumeric)
        'the so2ppm history data must be loaded prior to attempting to change the MCs
        If (so2ConcStackDPA Is Nothing) Then
          MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BEM-1203", _
          String.Format("3 years of SO2 concentration history data must be loaded prior to this point"), _
          New String() {"Key=" & so2ConcStackKey})
          result = False
        End If

        ' Formula ID history is loaded only once and then kept in DPAHistoryHourlyData for later
        ' calls.
        so2F23RateIDDPA = CType(history.DPAHistoryHourlyData.ItemOrNothing(so2F23Key), IDPANumeric)

        If (so2F23RateIDDPA Is Nothing) Then
          ' Loaded over the same first and last hour as the SO2 concentration history, so index i
          ' refers to the same hour in both DPAs.
          so2F23RateIDDPA = history.Loader.LoadHourlyData(mp.ORISCode_, _
                                                         usp.ID_, _
                                                         firstDateIn3YearPeriod, _
                                                         lastHourIn3YearPeriod, _
                                                         so2F23Key, _
                                                         True, _
                                                         HistoryLoadableHourlyParameter.SO2lbhr_FormulaID, _
                                                         Nothing)

          history.DPAHistoryHourlyData.Add(so2F23Key, so2F23RateIDDPA)
        End If

        If (so2F23RateIDDPA Is Nothing) Then
          MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BEM-1204", _
            String.Format("Cannot load 3 years of SO2 emission rate formula ID history data"), _
            New String() {"Key=" & so2F23Key})
          result = False
        End If

        ' Both checks run before this return, so both messages are raised when both DPAs are
        ' missing.
        If Not result Then
          Return result  ' we have messages raised so just return.
        End If

        ' Start substitution processing

        For i As Integer = 0 To so2ConcStackDPA.Count - 1
          ' Only hours whose monitor code is GoodStartupShutdown are candidates for recoding.
          If so2ConcStackDPA.GetVMC_DecimalMC(i).MC = MCFunctions.MCEnum.GoodStartupShutdown Then

            Dim f23IDAsString As String = Nothing
            ' Formula ID stored for this hour as text; an empty value means the hour has no
            ' formula and is skipped.
            f23IDAsString = CStr(so2F23RateIDDPA.GetValue(i))

            If (Not String.IsNullOrEmpty(f23IDAsString)) Then

              Dim f23ID As MonitoringFormulaData = Nothing
              ' Looked up among the formulas of this unit, stack or pipe by its ID.
              f23ID = usp.FindFormula_(f23IDAsString)

              ' Only an F23 formula counts, and only for an hour within its active dates, which
              ' are checked next.
              If f23ID IsNot Nothing AndAlso f23ID.FormulaCode = EquationCodeType.F23 Then
                'verify if F-23 formula is in effect at this hour
                Dim so2F23DateTime As Date = so2F23RateIDDPA.TimestampForIndex(i)
                ' Both date bounds are inclusive.
                If so2F23DateTime >= f23ID.BeginDateHour_ AndAlso _
                   so2F23DateTime <= f23ID.EndDateHour_ Then

                  ' Changes the code in the history DPA itself, before its values are copied into
                  ' the array.
                  so2ConcStackDPA.SetMC(i, MCFunctions.MCEnum.StartupShutdownGOOD23F)
                  hourCount = hourCount + 1

                End If
              End If
            End If
          End If
        Next

        ' end substitution processing

        MessageRaising.RaiseMessage(SeverityLevel.Status, "BEM-1209", _
              String.Format("SO2 ppm PMA determination will ignore {0} hours when F-23 is used in past 3 years ({1} thru {2})", _
              hourCount, firstDateIn3YearPeriod.ToShortDateString, lastHourIn3YearPeriod.ToShortDateString))

        ' Returns True after the scan, even when no hour was changed.
        Return result

      Catch ex As Exception
        ' The exception message is included in the fatal message.
        MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BEM-1206", _
     String.Format("Cannot determine SO2 F-23 usage in history data. {0}", ex.Message))
        Return False
      End Try

    End Function

#End Region 'load data into history MDAs and ProcessDataSet (current quarter) DPAs

  End Class

End Namespace
