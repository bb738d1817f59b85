' Runs report-level checks over an emissions data set and reports problems through raised messages
' instead of rejecting data. AreEnumValuesOK walks every record level and raises one error if any
' enumerated value fails its own check. CheckValuesAgainstMP compares each operating hour's load,
' heat input, NOx rate and monitor NOx concentration with the maximum in the monitoring plan for
' that hour. CheckForMODC19 and CheckForMODC20 count monitor hours carrying those MODCs. Each
' check fills a dictionary of private summary objects in one pass over the hours, then raises one
' message per summary, so totals rather than single hours are reported.
Imports Lantarel.Breeze.General.UnitStackPipeIDFunctions
Imports Lantarel.Breeze.XmlMonPlan.SpanComponentTypeCodeType
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.RecordCheck

  Public Class General

    ''' <summary>
    ''' Private constructor: the class only holds shared functions and is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Shared Function AreEnumValuesOK(ByVal emissionsData As XmlEmissions.Emissions) As Boolean
      Dim isOK As Boolean = True

      For Each svd As XmlEmissions.SummaryValueData In emissionsData.SummaryValueData
        ' And, unlike AndAlso, evaluates both operands, so every record's own check still runs
        ' after an earlier record has failed.
        isOK = isOK And svd.AreEnumValuesOK_(Nothing)
      Next

      For Each dtsd As XmlEmissions.DailyTestSummaryData In emissionsData.DailyTestSummaryData
        isOK = isOK And dtsd.AreEnumValuesOK_(Nothing)
        For Each dcd As XmlEmissions.DailyCalibrationData In dtsd.DailyCalibrationData
          isOK = isOK And dcd.AreEnumValuesOK_(Nothing)
        Next
      Next

      For Each hod As XmlEmissions.HourlyOperatingData In emissionsData.HourlyOperatingData
        ' Hourly records get a context text built from the hour, plus fuel, parameter or moisture
        ' basis further down, which identifies the record; summary and daily test records pass
        ' Nothing.
        isOK = isOK And hod.AreEnumValuesOK_("TStamp=" & hod.DateHour_)

        For Each ffd As XmlEmissions.HourlyFuelFlowData In hod.HourlyFuelFlowData
          isOK = isOK And ffd.AreEnumValuesOK_(String.Format("TStamp={0}, Fuel={1}", hod.DateHour_, ffd.FuelCode))

          For Each phv As XmlEmissions.HourlyParameterFuelFlowData In ffd.HourlyParameterFuelFlowData
            isOK = isOK And phv.AreEnumValuesOK_(String.Format("TStamp={0}, Fuel={1}, Param={2}", hod.DateHour_, ffd.FuelCode, phv.ParameterCode))
          Next
        Next

        For Each mhv As XmlEmissions.MonitorHourlyValueData In hod.MonitorHourlyValueData
          isOK = isOK And mhv.AreEnumValuesOK_(String.Format("TStamp={0}, Param={1} {2}", hod.DateHour_, mhv.ParameterCode, mhv.MoistureBasis))
        Next

        For Each dhv As XmlEmissions.DerivedHourlyValueData In hod.DerivedHourlyValueData
          isOK = isOK And dhv.AreEnumValuesOK_(String.Format("TStamp={0}, Param={1}", hod.DateHour_, dhv.ParameterCode))
        Next
      Next

      ' A failure is reported only through BEM-0462; the function returns True either way, so the
      ' result tells the caller nothing.
      If (Not isOK) Then
        RaiseMessage(SeverityLevel.Error, UserDisplayLevel.TechnicalCustomerSupport, "BEM-0462", "Error in emission records.", _
                     "There is an error with enumerated values in the emission records. This error will probably prevent the XML file from being created correctly.")
      End If
      Return True
    End Function

#Region "Check values against MP"

    ''' <summary>
    ''' Builds one OverageSummary per unit, parameter, unit of measure and plan maximum, feeding it
    ''' every checked hour, then reports the summaries that saw overages. Returns True in every
    ''' case.
    ''' </summary>
    Friend Shared Function CheckValuesAgainstMP(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal emissionsData As XmlEmissions.Emissions) As Boolean
      Dim anyOverage As Boolean
      Dim summDict As New Dictionary(Of String, OverageSummary)

      For Each hod As XmlEmissions.HourlyOperatingData In emissionsData.HourlyOperatingData
        ' Hours with no operating time are skipped by every sub-check.
        If hod.OperatingTime_ > 0 Then
          CheckValuesAgainstMP_UnitLoad(mp, hod, summDict)
          CheckValuesAgainstMP_UnitHI(mp, hod, summDict)

          For Each mhv As XmlEmissions.MonitorHourlyValueData In hod.MonitorHourlyValueData
            CheckValuesAgainstMP_MHV(mp, hod, mhv, summDict)
          Next

          For Each dhv As XmlEmissions.DerivedHourlyValueData In hod.DerivedHourlyValueData
            ' Only NOXR derived values are checked here; HI derived values are read by
            ' CheckValuesAgainstMP_UnitHI instead.
            Select Case dhv.ParameterCode
              Case XmlEmissions.DerivedHourlyParameterCodeType.NOXR
                CheckValuesAgainstMP_NOXR(mp, hod, dhv, summDict)
            End Select
          Next

        End If
      Next

      For Each summ As OverageSummary In summDict.Values
        Dim prefix As String = Nothing
        ' For a simplex plan prefix stays Nothing, which String.Format renders as empty text, so
        ' the unit name is left out.
        If (Not mp.IsSimplex_()) Then prefix = String.Format("Unit '{0}': ", summ.USPID)
        If (summ.CountOfOverageHours <> 0) Then
          ' anyOverage means at least one overage message was raised. It is what triggers the single
          ' BEM-0916 advice after the loop.
          anyOverage = True
          ' Example: Load over a max load of 250 MW in 3 hours, highest 270, gives "Load exceeds
          ' the max load (250 MW) for 3 hours. (Highest value: 270 MW at 07/14 hr 13.)" with the
          ' month, day and hour taken from TStampOfHourlyMax.
          RaiseMessage(SeverityLevel.Error, UserDisplayLevel.TechnicalCustomerSupport, "BEM-0915", _
                       String.Format("{0}{1} exceeds the {2} ({3} {4}) for {5} hours. (Highest value: {6} {4} at {7:MM/dd} hr {7:HH}.)", _
                                     prefix, summ.Parameter, summ.MPMaxDesc, summ.MPMax, summ.UOM, summ.CountOfOverageHours, _
                                     summ.HourlyMax, summ.TStampOfHourlyMax))
        End If
      Next

      If (anyOverage) Then RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Operator, "BEM-0916", _
          "Adjust maximum values in the monitor plan and CEMS as needed.")

      Return True
    End Function

    ''' <summary>
    ''' Checks the hour's load against the monitoring plan's maximum load in effect at that hour,
    ''' adding the hour to the matching summary.
    ''' </summary>
    Private Shared Sub CheckValuesAgainstMP_UnitLoad(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal hod As XmlEmissions.HourlyOperatingData, ByVal summDict As Dictionary(Of String, OverageSummary))
      Dim monMaxValue As Nullable(Of Decimal)
      Dim monMaxUOM As String = Nothing
      Try
        Dim monLoad As XmlMonPlan.MonitoringLoadData = mp.FindUnitStackPipe_(hod.USPID).FindMonitorLoad_(hod.DateHour_)
        monMaxValue = monLoad.MaximumLoadValue_
        monMaxUOM = monLoad.MaximumLoadUnitsOfMeasureCode.ToString
      Catch
        RaiseMessage(SeverityLevel.Warning, "BEM-0917", String.Format("Can't find max unit load in monitor plan for unit '{0}' for {1:yyyy/MM/dd HH}.", hod.USPID, hod.DateHour_))
      End Try
      ' A plan entry whose maximum is empty skips the check without any warning.
      If (monMaxValue.HasValue) Then
        Const PARAM_NAME As String = "Load"
        ' The maximum is part of the key, so a change in the plan's maximum within the period
        ' starts a separate summary and a separate message.
        Dim summKey As String = OverageSummary.AssembleKey(hod.UnitStackPipeID_, PARAM_NAME, monMaxValue, monMaxUOM)
        Dim summ As OverageSummary
        If (Not summDict.ContainsKey(summKey)) Then
          summ = New OverageSummary(hod.USPID, PARAM_NAME, monMaxUOM, monMaxValue, "max load")
          summDict.Add(summKey, summ)
        Else
          summ = summDict.Item(summKey)
        End If
        summ.CheckHour(hod.DateHour_, hod.HourLoad_)
      End If
    End Sub

    ''' <summary>
    ''' Checks each derived HI value of the hour against the unit's maximum hourly heat input
    ''' capacity in effect at that hour.
    ''' </summary>
    Private Shared Sub CheckValuesAgainstMP_UnitHI(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal hod As XmlEmissions.HourlyOperatingData, ByVal summDict As Dictionary(Of String, OverageSummary))
      Dim monMaxValue As Nullable(Of Decimal)
      Dim monMaxUOM As String = Nothing
      Try
        ' Return inside the Try exits before any lookup, so stack and pipe hours get no heat input
        ' check and no warning.
        If (IsStackOrPipeID(hod.UnitStackPipeID_)) Then Return    ' If checking Stack, we're done
        monMaxValue = mp.FindUnit_(hod.USPID).GetUnitCapacity_(hod.DateHour_).MaximumHourlyHeatInputCapacity_
        monMaxUOM = "mmbtu/hr"  ' units are from the monitoring plan DTD
      Catch
        RaiseMessage(SeverityLevel.Warning, "BEM-0918", String.Format("Can't find max unit heat input in monitor plan for unit '{0}' for {1:yyyy/MM/dd HH}.", hod.USPID, hod.DateHour_))
      End Try
      If (monMaxValue.HasValue) Then
        Const PARAM_NAME As String = "Heat input"
        Dim summKey As String = OverageSummary.AssembleKey(hod.UnitStackPipeID_, PARAM_NAME, monMaxValue, monMaxUOM)
        Dim summ As OverageSummary
        If (Not summDict.ContainsKey(summKey)) Then
          summ = New OverageSummary(hod.USPID, PARAM_NAME, monMaxUOM, monMaxValue, "max heat input")
          summDict.Add(summKey, summ)
        Else
          summ = summDict.Item(summKey)
        End If
        For Each dhv As XmlEmissions.DerivedHourlyValueData In hod.DerivedHourlyValueData
          ' The adjusted HI value is compared; an hour with several HI derived records is counted
          ' once per record that exceeds the maximum.
          If (dhv.ParameterCode = XmlEmissions.DerivedHourlyParameterCodeType.HI) Then summ.CheckHour(hod.DateHour_, dhv.AdjustedHourlyValue_)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Checks an hourly NOx rate against the plan's MXEM NOXR default for the hour's fuel, with the
    ''' fuel defaulting to NFS.
    ''' </summary>
    Private Shared Sub CheckValuesAgainstMP_NOXR(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal hod As XmlEmissions.HourlyOperatingData, ByVal dhv As XmlEmissions.DerivedHourlyValueData, ByVal summDict As Dictionary(Of String, OverageSummary))
      Dim fuelCd As String = hod.FuelCode_
      If (String.IsNullOrEmpty(fuelCd)) Then fuelCd = "NFS"  ' When in a stack, FuelCode is omitted

      Dim monNoxMerMax As Nullable(Of Decimal) = Nothing
      ' Try normal op cond first
      Dim monDefault As XmlMonPlan.MonitoringDefaultData
      ' The normal operating condition default (NOR) is tried first; only if that returns Nothing
      ' is the MAX operating condition default used. If neither exists, monNoxMerMax stays empty
      ' and the hour is skipped without a warning.
      Try
        monDefault = mp.FindUnitStackPipe_(hod.USPID).GetMonitoringDefault_( _
                           hod.DateHour_, _
                           XmlMonPlan.DefaultParameterCodeType.NOXR, _
                           fuelCd, _
                           XmlMonPlan.DefaultPurposeCodeType.MXEM, _
                           XmlMonPlan.OperatingConditionCodeType.NOR)
        If (monDefault IsNot Nothing) Then
          monNoxMerMax = monDefault.DefaultValue
        Else
          monDefault = mp.FindUnitStackPipe_(hod.USPID).GetMonitoringDefault_( _
                           hod.DateHour_, _
                           XmlMonPlan.DefaultParameterCodeType.NOXR, _
                           fuelCd, _
                           XmlMonPlan.DefaultPurposeCodeType.MXEM, _
                           XmlMonPlan.OperatingConditionCodeType.MAX)
          If (monDefault IsNot Nothing) Then monNoxMerMax = monDefault.DefaultValue
        End If
      Catch
        ' Only an exception raises BEM-0919; a missing default does not.
        RaiseMessage(SeverityLevel.Warning, "BEM-0919", String.Format("Can't find max NOx emission rate in monitor plan for unit '{0}' for {1:yyyy/MM/dd HH}.", hod.USPID, hod.DateHour_))
      End Try
      If (monNoxMerMax.HasValue) Then
        Const PARAM_NAME As String = "NOx"
        Const UOM As String = "lb/mmbtu"
        ' The MODC filter leaves out hours whose code is not in IsOkToCheckDHVAgainstMPMax's list.
        If (dhv.ParameterCode = XmlEmissions.DerivedHourlyParameterCodeType.NOXR) AndAlso (IsOkToCheckDHVAgainstMPMax(dhv.MODCCode)) Then
          ' The unadjusted value is compared, and an hour with an empty value is not counted.
          Dim dhvValue As Nullable(Of Decimal) = dhv.UnadjustedHourlyValue_
          If (dhvValue.HasValue) Then
            Dim summKey As String = OverageSummary.AssembleKey(hod.UnitStackPipeID_, PARAM_NAME, monNoxMerMax, UOM)
            Dim summ As OverageSummary
            If (Not summDict.ContainsKey(summKey)) Then
              summ = New OverageSummary(hod.USPID, PARAM_NAME, UOM, monNoxMerMax, "NOx MER")
              summDict.Add(summKey, summ)
            Else
              summ = summDict.Item(summKey)
            End If
            summ.CheckHour(hod.DateHour_, dhvValue)
          End If
        End If
      End If

    End Sub

    ''' <summary>
    ''' Returns True only for MODC 1, 2, 3, 4, 14, 21, 22, 53 and 54; every other code, including
    ''' 10, 11 and 12, returns False.
    ''' </summary>
    Private Shared Function IsOkToCheckDHVAgainstMPMax(ByVal modc As Integer) As Boolean
      ' The MODCs for the NOx-R (3-hr avg) with which we don't care because the hourly value < max
      ' 10, 11, 12 may be added if the redundant NOx limit proves important
      Select Case modc
        Case XmlEmissions.MODCCodeType.MOD1, XmlEmissions.MODCCodeType.MOD2, XmlEmissions.MODCCodeType.MOD3, XmlEmissions.MODCCodeType.MOD4, _
             XmlEmissions.MODCCodeType.MOD14, _
             XmlEmissions.MODCCodeType.MOD21, XmlEmissions.MODCCodeType.MOD22, _
             XmlEmissions.MODCCodeType.MOD53, XmlEmissions.MODCCodeType.MOD54
          Return True
      End Select
      Return False
    End Function

    ''' <summary>
    ''' Maps a monitor parameter to its span component type, label, unit and plan-maximum
    ''' description, then compares the hour's value with the low-scale span's MPC.
    ''' </summary>
    Private Shared Sub CheckValuesAgainstMP_MHV(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal hod As XmlEmissions.HourlyOperatingData, ByVal mhv As XmlEmissions.MonitorHourlyValueData, ByVal summDict As Dictionary(Of String, OverageSummary))
      Dim mhvSpanCal As XmlMonPlan.SpanComponentTypeCodeType   ' Rather than have the MHParamCd causing messy logic, map it to the Span CompTypeCd
      Dim uom As String = Nothing
      Dim summParam As String = Nothing
      Dim mpMaxDesc As String = Nothing
      Select Case mhv.ParameterCode
        Case XmlEmissions.MonitorHourlyParameterCodeType.NOX
          mhvSpanCal = NOX
          summParam = "NOx"
          uom = "ppm"
          mpMaxDesc = "NOx MPC"
        Case XmlEmissions.MonitorHourlyParameterCodeType.SO2
          mhvSpanCal = SO2
          summParam = "SO2"
          uom = "ppm"
          mpMaxDesc = "SO2 MPC"
        Case XmlEmissions.MonitorHourlyParameterCodeType.FLOW
          mhvSpanCal = FLOW
          summParam = "Stack flow"
          uom = "scfh"
          mpMaxDesc = "MPF"
        ' Parameters other than NOx, SO2 and flow are not checked at all.
        Case Else
          Return
      End Select

      Dim mhvMpcMax As Nullable(Of Decimal) = Nothing

      ' Get the max mpc for the low-scale for the given param
      Try
        ' The low-scale span in effect at the hour supplies the MPC; a span with no MPC leaves
        ' mhvMpcMax empty and skips the hour.
        Dim monSpan As XmlMonPlan.MonitoringSpanData = mp.FindUnitStackPipe_(hod.UnitStackPipeID_).FindSpan_(mhvSpanCal, XmlQACert.SpanScaleCodeType.LOW, hod.DateHour_)
        If (monSpan IsNot Nothing) Then mhvMpcMax = monSpan.MPCValue_
      Catch
        RaiseMessage(SeverityLevel.Warning, "BEM-0920", String.Format("Can't find {2} in monitor plan for unit '{0}' for {1:yyyy/MM/dd HH}.", hod.USPID, hod.DateHour_, mpMaxDesc))
      End Try
      If (mhvMpcMax.HasValue) Then
        ' Only NOx values go on to the summary. SO2 and flow still go through the span lookup and
        ' can raise BEM-0920, but their values are not compared.
        If (mhv.ParameterCode = XmlEmissions.MonitorHourlyParameterCodeType.NOX) AndAlso (IsOkToCheckMHVAgainstMPMax(mhv.MODCCode)) Then
          Dim mhvValue As Nullable(Of Decimal) = mhv.UnadjustedHourlyValue_
          If (mhvValue IsNot Nothing) Then
            Dim summKey As String = OverageSummary.AssembleKey(hod.UnitStackPipeID_, summParam, mhvMpcMax, uom)
            Dim summ As OverageSummary
            If (Not summDict.ContainsKey(summKey)) Then
              summ = New OverageSummary(hod.USPID, summParam, uom, mhvMpcMax, mpMaxDesc)
              summDict.Add(summKey, summ)
            Else
              summ = summDict.Item(summKey)
            End If
            summ.CheckHour(hod.DateHour_, mhvValue)
          End If
        End If

      End If

    End Sub

    ''' <summary>
    ''' Same kind of filter as IsOkToCheckDHVAgainstMPMax, but it accepts MODC 16, 17 and 18 in
    ''' place of 14; the code list is 1 to 4, 16 to 18, 21, 22, 53 and 54.
    ''' </summary>
    Private Shared Function IsOkToCheckMHVAgainstMPMax(ByVal modc As Integer) As Boolean
      ' The MODCs for the NOx-R (3-hr avg) with which we don't care because the hourly value < max
      ' 10, 11, 12 may be added if the redundant NOx limit proves important
      Select Case modc
        Case XmlEmissions.MODCCodeType.MOD1, XmlEmissions.MODCCodeType.MOD2, XmlEmissions.MODCCodeType.MOD3, XmlEmissions.MODCCodeType.MOD4, _
             XmlEmissions.MODCCodeType.MOD16, XmlEmissions.MODCCodeType.MOD17, XmlEmissions.MODCCodeType.MOD18, _
             XmlEmissions.MODCCodeType.MOD21, XmlEmissions.MODCCodeType.MOD22, _
             XmlEmissions.MODCCodeType.MOD53, XmlEmissions.MODCCodeType.MOD54
          Return True
      End Select
      Return False
    End Function

#End Region

#Region "Check for MODC 19"
    ''' <summary>
    ''' Counts operating hours of NOx and SO2 monitor values that carry MODC 19 and raises one
    ''' informational message per unit and parameter with any such hours.
    ''' </summary>
    Friend Shared Function CheckForMODC19(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal emissionsData As XmlEmissions.Emissions) As Boolean
      Const MODC As XmlEmissions.MODCCodeType = XmlEmissions.MODCCodeType.MOD19
      Dim modcDict As New Dictionary(Of String, MODCSummary)

      For Each hod As XmlEmissions.HourlyOperatingData In emissionsData.HourlyOperatingData
        If hod.OperatingTime_ > 0 Then
          For Each mhv As XmlEmissions.MonitorHourlyValueData In hod.MonitorHourlyValueData
            CheckForMODC_MHV(MODC, mp, hod, mhv, modcDict)
          Next
        End If
      Next

      For Each summ As MODCSummary In modcDict.Values
        Dim prefix As String = Nothing
        If (Not mp.IsSimplex_()) Then prefix = String.Format("Unit '{0}': ", summ.USPID)
        If (summ.CountOfHoursWithMODC <> 0) Then
          RaiseMessage(SeverityLevel.Info, UserDisplayLevel.TechnicalCustomerSupport, "BEM-0921", _
                       String.Format("{0}{1} has MODC 19 (200% of MPC; Default High Range) for {2} hours.", prefix, summ.Parameter, summ.CountOfHoursWithMODC))
        End If
      Next
      Return True
    End Function

    ''' <summary>
    ''' Like CheckForMODC19, but counts MODC 20, also covers flow, CO2 and O2, and adds two operator
    ''' advice messages after any hit.
    ''' </summary>
    Friend Shared Function CheckForMODC20(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal emissionsData As XmlEmissions.Emissions) As Boolean
      Const MODC As XmlEmissions.MODCCodeType = XmlEmissions.MODCCodeType.MOD20
      Dim anyMODC20Hours As Boolean = False
      Dim modcDict As New Dictionary(Of String, MODCSummary)

      For Each hod As XmlEmissions.HourlyOperatingData In emissionsData.HourlyOperatingData
        If hod.OperatingTime_ > 0 Then
          For Each mhv As XmlEmissions.MonitorHourlyValueData In hod.MonitorHourlyValueData
            CheckForMODC_MHV(MODC, mp, hod, mhv, modcDict)
          Next
        End If
      Next

      For Each summ As MODCSummary In modcDict.Values
        Dim prefix As String = Nothing
        If (Not mp.IsSimplex_()) Then prefix = String.Format("Unit '{0}': ", summ.USPID)
        If (summ.CountOfHoursWithMODC <> 0) Then
          ' anyMODC20Hours becomes True only after at least one BEM-0922, so the two follow-up messages
          ' appear once at most.
          anyMODC20Hours = True
          RaiseMessage(SeverityLevel.Info, UserDisplayLevel.TechnicalCustomerSupport, "BEM-0922", _
                       String.Format("{0}{1} has MODC 20 (200% of full scale range) for {2} hours.", prefix, summ.Parameter, summ.CountOfHoursWithMODC))
        End If
      Next

      If (anyMODC20Hours) Then
        RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Operator, "BEM-0923", _
                   "If ""too many"" hours have MODC 20, the monitor spans and/or ranges may need to be adjusted.")
        RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Operator, "BEM-0933", _
                   """Too many"" is generally 2% of op hours or 20 hours, whichever is less restrictive. See Policy Manual Question 9.30 (10.38 in old Manual).")
      End If

      Return True
    End Function

    ''' <summary>
    ''' Adds one monitor hourly value to the summary for its unit, parameter and own MODC; for MODC
    ''' 19 only NOx and SO2 are counted.
    ''' </summary>
    Private Shared Sub CheckForMODC_MHV(ByVal modcToCheckFor As XmlEmissions.MODCCodeType, _
                                 ByVal mp As XmlMonPlan.MonitoringPlan, _
                                 ByVal hod As XmlEmissions.HourlyOperatingData, _
                                 ByVal mhv As XmlEmissions.MonitorHourlyValueData, _
                                 ByVal modcDict As Dictionary(Of String, MODCSummary))
      Dim summParam As String = Nothing
      Select Case mhv.ParameterCode
        Case XmlEmissions.MonitorHourlyParameterCodeType.NOX : summParam = "NOx ppm"
        Case XmlEmissions.MonitorHourlyParameterCodeType.SO2 : summParam = "SO2 ppm"
        ' Flow, CO2 and O2 return early only when looking for MODC 19; for any other target they
        ' get a label and are counted.
        Case XmlEmissions.MonitorHourlyParameterCodeType.FLOW : If (modcToCheckFor = XmlEmissions.MODCCodeType.MOD19) Then Return Else summParam = "Stack flow"
        Case XmlEmissions.MonitorHourlyParameterCodeType.CO2 : If (modcToCheckFor = XmlEmissions.MODCCodeType.MOD19) Then Return Else summParam = "CO2 concentration"
        Case XmlEmissions.MonitorHourlyParameterCodeType.O2 : If (modcToCheckFor = XmlEmissions.MODCCodeType.MOD19) Then Return Else summParam = "O2 concentration"
        Case Else
          Return
      End Select

      Dim modcCode As Integer = mhv.MODCCode
      ' The key uses the hour's own MODC, so hours are split into one summary per MODC seen.
      ' Example: NOx hours with MODC 1, 1, 19 give keys ending "_01" and "_19", and only the "_19"
      ' summary gets a nonzero CountOfHoursWithMODC.
      Dim summKey As String = MODCSummary.AssembleKey(hod.UnitStackPipeID_, summParam, modcCode)
      Dim summ As MODCSummary
      If (Not modcDict.ContainsKey(summKey)) Then
        ' The summary's MODC is the target code, not the hour's, so CheckHour counts matches only
        ' in the summary keyed by that target.
        summ = New MODCSummary(hod.USPID, summParam, modcToCheckFor)
        modcDict.Add(summKey, summ)
      Else
        summ = modcDict.Item(summKey)
      End If
      summ.CheckHour(modcCode)

    End Sub

#End Region

#Region "Accum classes"

    ''' <summary>
    ''' Collects, for one unit, parameter, unit of measure and plan maximum, how many hours exceeded
    ''' the maximum and the highest such value with its hour.
    ''' </summary>
    Private Class OverageSummary
      Public ReadOnly USPID As String
      Public ReadOnly Parameter As String
      Public ReadOnly UOM As String
      Public ReadOnly MPMax As Nullable(Of Decimal)
      Public ReadOnly MPMaxDesc As String
      ''' <summary>
      ''' Starts empty and is set only by hours that exceed MPMax; TStampOfHourlyMax has meaning
      ''' only when CountOfOverageHours is nonzero.
      ''' </summary>
      Public HourlyMax As Nullable(Of Decimal)
      Public TStampOfHourlyMax As DateTime
      Public CountOfOverageHours As Integer

      Public Sub New(ByVal uspid As String, _
                     ByVal parameter As String, _
                     ByVal uom As String, _
                     ByVal mpmax As Nullable(Of Decimal), _
                     ByVal mpMaxDesc As String)
        Me.USPID = uspid
        Me.Parameter = parameter
        Me.UOM = uom
        Me.MPMax = mpmax
        Me.MPMaxDesc = mpMaxDesc
      End Sub

      Public ReadOnly Property Key() As String
        Get
          Return AssembleKey(USPID, Parameter, MPMax, UOM)
        End Get
      End Property

      Public Shared Function AssembleKey(ByVal uspid As String, _
                                         ByVal parameter As String, _
                                         ByVal mpmax As Nullable(Of Decimal), _
                                         ByVal uom As String) As String
        ' An empty maximum yields 0 in the key. Decimal formatting keeps the stored scale, so 250
        ' and 250.0 give different keys and separate summaries.
        Return String.Format("{0}_{1}_{2}_{3}", uspid, parameter, uom, mpmax.GetValueOrDefault)
      End Function

      Public Sub CheckHour(ByVal tstamp As DateTime, ByVal hourlyValue As Nullable(Of Decimal))
        ' Empty values count as 0, and an hour equal to the maximum is not an overage. Example:
        ' MPMax 250 and hours 240, 260, 255, 270 give 3 overage hours and HourlyMax 270; on ties
        ' the earlier hour is kept because the comparison is strict.
        If (hourlyValue.GetValueOrDefault > MPMax.GetValueOrDefault) Then
          If (MPMax.HasValue) Then
            CountOfOverageHours += 1
            If (hourlyValue.GetValueOrDefault > HourlyMax.GetValueOrDefault) Then
              HourlyMax = hourlyValue
              TStampOfHourlyMax = tstamp
            End If
          End If
        End If
      End Sub
    End Class

    ''' <summary>
    ''' Counts, per unit, parameter and hourly MODC key, the hours fed to it and how many of them
    ''' match the target MODC.
    ''' </summary>
    Private Class MODCSummary
      Public ReadOnly USPID As String
      Public ReadOnly Parameter As String
      Public ReadOnly MODC As Integer
      Public CountOfHoursWithMODC As Integer
      ''' <summary>
      ''' Counts every hour fed to this summary; because the key includes the hour's MODC, that is
      ''' the number of hours with the key's MODC.
      ''' </summary>
      Public CountOfAllHours As Integer

      Public Sub New(ByVal uspid As String, _
                     ByVal parameter As String, _
                     ByVal modc As Integer)
        Me.USPID = uspid
        Me.Parameter = parameter
        Me.MODC = modc
      End Sub

      Public ReadOnly Property Key() As String
        Get
          Return AssembleKey(USPID, Parameter, MODC)
        End Get
      End Property

      Public Shared Function AssembleKey(ByVal uspid As String, _
                                         ByVal parameter As String, _
                                         ByVal modc As Integer) As String
        ' The format 00 pads the code to two digits, so MODC 1 gives a key ending "_01" and MODC
        ' 19 one ending "_19".
        Return String.Format("{0}_{1}_{2:00}", uspid, parameter, modc)
      End Function

      Public Sub CheckHour(ByVal hourlyMODC As Integer)
        CountOfAllHours += 1
        If (hourlyMODC = MODC) Then CountOfHoursWithMODC += 1
      End Sub
    End Class

#End Region

  End Class

End Namespace
