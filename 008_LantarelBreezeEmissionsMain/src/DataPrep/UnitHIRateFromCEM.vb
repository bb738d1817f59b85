' Derives hourly unit heat input rates for a quarter from CEM data and adds them to the reported
' hourly data. PrepareData runs PrepareData_OneUSP for each unit/stack/pipe in the plan. Each run
' builds a ReportKeysAndDPAs, which looks up the input arrays (op time, flow, CO2 or O2 dry, Fc/Fd
' factor, moisture) by key, and then gets fresh output arrays from InitHIDPAs. For every operating
' hour the diluent MID is copied and the rate is computed with F-15, F-16 or F-18, whichever the
' plan defines for that hour. Rates are then rounded to one decimal, values under 1 are raised to
' 1 with MODC 26, and SaveNewReportDPAs adds the four output arrays to the report dictionary.
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.General
Imports Lantarel.Common.CedarAxBridge
Imports System.Math

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
Public Class UnitHIRateFromCEM

  ''' <summary>
  ''' All members are Shared, so the private constructor keeps the class from being instantiated.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Uses And rather than AndAlso, so a failing unit does not stop later units from being prepared.
  ''' The result is True only if every unit succeeded, and True for an empty UnitsStacksPipes_
  ''' collection.
  ''' </summary>
  Public Shared Function PrepareData(ByVal mp As MonitoringPlan, _
                    ByVal firstDateInQuarter As Date, _
                    ByVal rawHourlyData As DPADictionary, _
                    ByVal reportHourlyData As DPADictionary) _
                    As Boolean

    Dim success As Boolean = True

    For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
      success = success And PrepareData_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)
    Next

    Return success
  End Function

  Public Shared Function PrepareData_OneUSP(ByVal mp As MonitoringPlan, _
                        ByVal usp As IUnitStackPipe, _
                        ByVal firstDateInQuarter As Date, _
                        ByVal rawHourlyData As DPADictionary, _
                        ByVal reportHourlyData As DPADictionary) _
                        As Boolean
    Dim success As Boolean = True

    ' The quarter's end is derived from its first date so that method and formula checks can cover
    ' the whole quarter.
    Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

    ' Units with no Part75HIT method anywhere in the quarter are left untouched and count as
    ' success.
    If usp.IsMonMethodDefined_(MonMethodCategory.Part75HIT, firstDateInQuarter, lastDateInQuarter) Then
      Dim rawKD As New RawKeysAndDPAs

      Dim reportKD As New ReportKeysAndDPAs
      ' Setup resolves every key and input array for this unit. If it fails, nothing is computed
      ' or saved for the unit, so a missing input never produces partial output.
      success = success And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step1_DataPrep)

      If success Then
        ' A quarter with no positive op time gets no output arrays at all. In that case Setup may
        ' also have returned early without reading the other inputs, so they must not be used
        ' here.
        If Not reportKD.dpaUnitTime.IsAnyValueNonZero Then
          Return success
        End If

        ' Replaces any heat input arrays Setup found with new empty ones starting at the op time
        ' array's BeginDate, so hourIndex addresses the same hour in both.
        reportKD.InitHIDPAs()

        For hourIndex As Integer = 0 To reportKD.dpaUnitTime.Count() - 1
          ' Uses the default property IsOpHour. Only hours with op time above zero get a rate;
          ' other hours keep a null rate and the NoError MODC set in InitHIDPAs.
          If reportKD(hourIndex) Then

            Dim tstamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

            'calculate MIDRate from CO2 or O2 Dry, whichever is primary
            success = success And PrepareData_MID_OneHour(usp, reportKD, tstamp)

            ' Formula precedence per hour is F-15, then F-16, then F-18, then F-17. If F-15 and
            ' F-16 are both defined for an hour, F-15 is used. Each branch still runs for later
            ' hours after a failure, because And does not short-circuit.
            If usp.IsFormulaDefined_(EquationCodeType.F15, tstamp) Then
              success = success And PrepareHIRateUsingF15_OneHour(usp, reportKD, hourIndex)
            ElseIf usp.IsFormulaDefined_(EquationCodeType.F16, tstamp) Then
              success = success And PrepareHIRateUsingF16_OneHour(usp, reportKD, hourIndex)

            ElseIf usp.IsFormulaDefined_(EquationCodeType.F18, tstamp) Then
              success = success And PrepareHIRateUsingF18_OneHour(usp, reportKD, hourIndex)

            ElseIf usp.IsFormulaDefined_(EquationCodeType.F17, tstamp) Then
              ' F-17 is recognised but not computed, so the hour's rate stays null and the unit's
              ' result becomes False.
              MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0630", _
                                          "Can't calculate heat input rate for the unit. " _
                                          & "Formula F-17 is defined in the monitoring plan, but this software does not support the formula yet.", _
                                          New String() {"Key=" & reportKD.keyUnitHIRate})
              success = False
            Else
              MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BEM-0632", _
                                          "Software doesn't know how to calculate heat input rate; " _
                                          & "heat input formula is not defined in the monitoring plan.", _
                                          New String() {"Key=" & reportKD.keyUnitHIRate})
              success = False
            End If
          End If
        Next

        ' RoundingDigits was set to 1 in InitHIDPAs. Rounding before FixAnyHIValuesBelow1Mmbtu
        ' makes the below-1 test see the values as they will be reported: 0.96 becomes 1.0 and is
        ' kept, while 0.94 becomes 0.9 and is replaced.
        reportKD.dpaUnitHIRate.RoundAllValues() 'if not done, we might get unit value of 0.05 that is rounded to 0.1 in the report. why?

        ' Must follow rounding and precede saving, because it rewrites rate and MODC values in the
        ' new arrays.
        success = success And FixAnyHIValuesBelow1Mmbtu(usp, reportKD)

        ' Reached whenever Setup succeeded, so the arrays are saved even if some individual hours
        ' failed to compute.
        reportKD.SaveNewReportDPAs()
      End If
    End If

    Return success
  End Function

  ''' <summary>
  ''' Copies the diluent monitoring system ID for one hour into dpaUnitHIMID. Returns False when the
  ''' diluent arrays needed for that hour are not available.
  ''' </summary>
  Private Shared Function PrepareData_MID_OneHour(ByVal usp As IUnitStackPipe, _
                          ByVal reportKD As ReportKeysAndDPAs, _
                          ByVal tstamp As Date) _
                          As Boolean
    Dim diluentMODC As Integer

    ' Decide which diluent parameter to use to calculate heat input, CO2 or O2 Dry.
    Dim midKeyDil As String = ""
    Dim dpaMIDDil As IDPA = Nothing
    Dim modcKeyDil As String = ""
    Dim dpaMODCDil As IDPANumeric = Nothing

    ' CO2 is chosen when a UnitHIR formula category is defined at this hour, otherwise O2 dry when
    ' an O2DryHIR category is. With neither, the keys stay empty and the arrays stay Nothing.
    If usp.IsFormulaDefined_(FormulaCategory.UnitHIR, tstamp) Then
      midKeyDil = reportKD.keyCO2MID
      dpaMIDDil = reportKD.dpaCO2MID
      modcKeyDil = reportKD.keyCO2MODC
      dpaMODCDil = reportKD.dpaCO2MODC
    ElseIf usp.IsFormulaDefined_(FormulaCategory.O2DryHIR, tstamp) Then
      midKeyDil = reportKD.keyO2DryMID
      dpaMIDDil = reportKD.dpaO2DryMID
      modcKeyDil = reportKD.keyO2DryMODC
      dpaMODCDil = reportKD.dpaO2DryMODC
    End If

    ' Use CO2 or O2 Dry to get diluentMODC
    If dpaMIDDil Is Nothing OrElse dpaMODCDil Is Nothing Then
      ' An empty MID key means no diluent formula category matched. A set key with a missing array
      ' means Setup did not find that diluent's data for the quarter.
      If Not String.IsNullOrEmpty(midKeyDil) Then
        MessageRaising.RaiseMessage(SeverityLevel.Fatal, _
                                  "BEM-0870", _
                                  "Cannot find diluent system ID to calculate heat input.", _
                                  New String() {"tstamp=" & tstamp, _
                                              "MIDKey=" & midKeyDil, _
                                              "MODCKey=" & modcKeyDil})
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Fatal, _
                "BEM-0871", _
                "Software is not prepared to calculate heat input from sources other than CO2 of O2 Dry.")
      End If

      Return False
    Else
      diluentMODC = CInt(dpaMODCDil.GetValue_Decimal(tstamp).Value)
    End If

    ' The MID is read and written by timestamp, not by index, and is copied unchanged as a string.
    Dim pMID As String = dpaMIDDil.GetValue(tstamp)
    reportKD.dpaUnitHIMID.SetValue(tstamp, pMID)

    Return True
  End Function

  ''' <summary>
  ''' Equation F-15: rate = flow × (1 / Fc) × (CO2 / 100), using CO2 in percent. Example: flow
  ''' 1,000,000, Fc 1040 and CO2 10 give 1,000,000 / 1040 × 0.10 ≈ 96.15, which is later rounded to
  ''' 96.2.
  ''' </summary>
  Private Shared Function PrepareHIRateUsingF15_OneHour(ByVal usp As IUnitStackPipe, _
                              ByVal reportKD As ReportKeysAndDPAs, _
                              ByVal hourIndex As Integer) _
                              As Boolean
    Dim success As Boolean = True

    Dim tstamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

    Dim stackFlowRate As TermiteDecimal = reportKD.dpaStackFlow.GetValue_Decimal(hourIndex)
    Dim unitFcFactor As TermiteDecimal = reportKD.dpaUnitFcFactor.GetValue_Decimal(hourIndex)
    Dim CO2conc As TermiteDecimal = reportKD.dpaCO2Value.GetValue_Decimal(hourIndex)

    Dim value As TermiteDecimal = TermiteDecimal.Null
    ' A null input has no meaningful Value here, so the F-15 arrays must hold values for every
    ' operating hour.
    value.Value = stackFlowRate.Value * (1 / unitFcFactor.Value) * (CO2conc.Value / 100)

    reportKD.dpaUnitHIRate.SetValue(hourIndex, value)

    ' The rate is stored before the formula lookup, so an hour whose F-15 record cannot be found
    ' keeps its rate but has no formula ID and returns False.
    Dim fData As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F15, tstamp)
    If fData IsNot Nothing Then
      reportKD.dpaUnitHIFormulaID.SetValue(hourIndex, fData.FormulaID)
    Else
      MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0633", _
                                  "Can't find formula F-15 for this hour.", _
                                  New String() {"Key=" & reportKD.dpaUnitHIRate.Key, _
                                                "TStamp=" & tstamp})
      success = False
    End If

    Return success
  End Function

  ''' <summary>
  ''' Equation F-16 applies a wet-to-dry moisture correction: rate = flow × ((100 − moisture) / (100
  ''' × Fc)) × (CO2 / 100). Example: flow 1,000,000, moisture 8, Fc 1040 and CO2 10 give 1,000,000 ×
  ''' 92 / 104,000 × 0.10 ≈ 88.46.
  ''' </summary>
  Private Shared Function PrepareHIRateUsingF16_OneHour(ByVal usp As IUnitStackPipe, _
                      ByVal reportKD As ReportKeysAndDPAs, _
                      ByVal hourIndex As Integer) _
                      As Boolean
    Dim success As Boolean = True

    Dim tstamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

    Dim stackFlowRate As TermiteDecimal = reportKD.dpaStackFlow.GetValue_Decimal(hourIndex)
    Dim moist As TermiteDecimal

    ' When a MethodEmployed monitoring method is defined for the hour, moisture comes from the
    ' plan's MOIS default (scenario "NFS", purpose PM). Otherwise it comes from the hourly
    ' measured moisture array.
    If usp.IsMonMethodDefined_(MonMethodCategory.MethodEmployed, tstamp) Then
      'get default moisture in pct

      Dim mdef As MonitoringDefaultData = usp.GetMonitoringDefault_(tstamp, _
                                    DefaultParameterCodeType.MOIS, "NFS", DefaultPurposeCodeType.PM, Nothing) '26-oct-2005 "NFS" is accepted as mon loc scenario
      If mdef IsNot Nothing Then
        moist = New TermiteDecimal(mdef.DefaultValue)
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-1451", _
                                    "Can't find the default moisture in the monitoring plan for this hour.", _
                                    New String() {"Key=" & reportKD.dpaUnitHIRate.Key, _
                                                  "TStamp=" & tstamp})
        success = False
      End If
    Else
      ' Setup checks that this array exists only when a MoistureCEM method is defined in the
      ' quarter.
      moist = reportKD.dpaMoisture.GetValue_Decimal(hourIndex)
    End If

    Dim unitFcFactor As TermiteDecimal = reportKD.dpaUnitFcFactor.GetValue_Decimal(hourIndex)
    Dim CO2conc As TermiteDecimal = reportKD.dpaCO2Value.GetValue_Decimal(hourIndex)

    Dim value As TermiteDecimal = TermiteDecimal.Null
    value.Value = stackFlowRate.Value * ((100 - moist.Value) / (100 * unitFcFactor.Value)) * (CO2conc.Value / 100)

    reportKD.dpaUnitHIRate.SetValue(hourIndex, value)

    ' As with F-15, the computed rate stays stored even when the F-16 formula record is missing
    ' for this hour.
    Dim fData As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F16, tstamp)
    If fData IsNot Nothing Then
      reportKD.dpaUnitHIFormulaID.SetValue(hourIndex, fData.FormulaID)
    Else
      MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0634", _
                                  "Can't find formula F-16 for this hour.", _
                                  New String() {"Key=" & reportKD.dpaUnitHIRate.Key, _
                                                "TStamp=" & tstamp})
      success = False
    End If

    Return success
  End Function

  ''' <summary>
  ''' Equation F-18 uses O2 dry and the Fd factor: rate = flow × ((100 − moisture) / (100 × Fd)) ×
  ''' ((20.9 − O2) / 20.9). Moisture is chosen the same way as in F-16.
  ''' </summary>
  Private Shared Function PrepareHIRateUsingF18_OneHour(ByVal usp As IUnitStackPipe, _
                                 ByVal reportKD As ReportKeysAndDPAs, _
                                 ByVal hourIndex As Integer) _
                                 As Boolean
    Dim success As Boolean = True

    Dim tstamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

    Dim stackFlowRate As TermiteDecimal = reportKD.dpaStackFlow.GetValue_Decimal(hourIndex)
    Dim moist As TermiteDecimal

    If usp.IsMonMethodDefined_(MonMethodCategory.MethodEmployed, tstamp) Then
      'get default moisture in pct

      Dim mdef As MonitoringDefaultData = usp.GetMonitoringDefault_(tstamp, _
                              DefaultParameterCodeType.MOIS, "NFS", DefaultPurposeCodeType.PM, Nothing) '26-oct-2005 "NFS" is accepted as mon loc scenario
      If mdef IsNot Nothing Then
        moist = New TermiteDecimal(mdef.DefaultValue)
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-1452", _
                                    "Can't find the default moisture in the monitoring plan for this hour.", _
                                    New String() {"Key=" & reportKD.dpaUnitHIRate.Key, _
                                                  "TStamp=" & tstamp})
        success = False
      End If
    Else
      moist = reportKD.dpaMoisture.GetValue_Decimal(hourIndex)
    End If

    Dim unitFdFactor As TermiteDecimal = reportKD.dpaUnitFdFactor.GetValue_Decimal(hourIndex)
    Dim O2dry As TermiteDecimal = reportKD.dpaO2DryValue.GetValue_Decimal(hourIndex)

    Dim value As TermiteDecimal = TermiteDecimal.Null
    ' Example: flow 1,000,000, moisture 8, Fd 9570 and O2 5 give 1,000,000 × 92 / 957,000 ≈ 96.13.
    ' That result times 15.9 / 20.9 ≈ 0.761 gives about 73.1.
    value.Value = stackFlowRate.Value * ((100 - moist.Value) / (100 * unitFdFactor.Value)) * ((20.9D - O2dry.Value) / 20.9D)

    reportKD.dpaUnitHIRate.SetValue(hourIndex, value)

    Dim fData As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F18, tstamp)
    If fData IsNot Nothing Then
      reportKD.dpaUnitHIFormulaID.SetValue(hourIndex, fData.FormulaID)
    Else
      MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0872", _
                                  "Can't find formula F-18 for this hour.", _
                                  New String() {"Key=" & reportKD.dpaUnitHIRate.Key, _
                                                "TStamp=" & tstamp})
      success = False
    End If

    Return success
  End Function

  ''' <summary>
  ''' Replaces rounded operating-hour rates below 1 with exactly 1 and marks those hours with MODC
  ''' 26. The count of replaced hours drives a single warning message.
  ''' </summary>
  Private Shared Function FixAnyHIValuesBelow1Mmbtu(ByVal usp As IUnitStackPipe, _
                    ByVal reportKD As ReportKeysAndDPAs) _
                    As Boolean
    Dim success As Boolean = True

    Dim numberOfValuesBelow1Mmbtu As Integer = 0

    ' The range checked for MODC08/09/11 methods is the op time array's own span, not the quarter
    ' bounds.
    Dim beginDate As Date = reportKD.dpaUnitTime.BeginDate
    Dim endDate As Date = reportKD.dpaUnitTime.EndDate


    Dim pT01 As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.MODC08, beginDate, endDate)
    Dim pT02 As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.MODC09, beginDate, endDate)
    Dim pT04 As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.MODC11, beginDate, endDate)

    ' If any of the three methods exists in that span, replacement is limited per hour by the
    ' check below. Otherwise every low operating hour is replaced.
    Dim pDoNotFillZeros As Boolean = pT01 OrElse pT02 OrElse pT04

    For i As Integer = 0 To reportKD.dpaUnitTime.Count() - 1
      If reportKD(i) Then

        Dim hi As TermiteDecimal = reportKD.dpaUnitHIRate.GetValue_Decimal(i)

        ' Null rates, such as hours whose formula was unsupported, are skipped, so only computed
        ' values below 1 are changed.
        If hi.HasValue AndAlso hi.Value < 1 Then

          ' Example: with an MODC09 method in the span, an hour rated 0.4 is raised to 1 only if
          ' Part75HIT is defined at that hour's timestamp. Without any of the three methods, it is
          ' raised regardless.
          If Not pDoNotFillZeros _
          OrElse (pDoNotFillZeros _
          AndAlso usp.IsMonMethodDefined_(MonMethodCategory.Part75HIT, reportKD.dpaUnitTime.TimestampForIndex(i))) Then

            hi.Value = 1
            reportKD.dpaUnitHIRate.SetValue(i, hi)

            ' The MODC array was prefilled with NoError, so after this step MODC 26 appears only
            ' on replaced hours.
            reportKD.dpaUnitHIRateMODC.SetValue(i, CType(MODCFunctions.MODCEnum.LowHeatInputReplacedWith1Mmbtu26, TermiteDecimal))

            numberOfValuesBelow1Mmbtu += 1
          End If
        End If
      End If
    Next

    ' Raises one warning per unit carrying the total count, rather than one message per hour.
    If numberOfValuesBelow1Mmbtu > 0 Then
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0635", _
                            String.Format("Heat input rate was below 1.0 mmbtu/hr for {0} hours. " _
                               & "Software reported 1.0 mmbtu/hr and MODC 26 for these hours.", numberOfValuesBelow1Mmbtu), _
                            New String() {"Key=" & reportKD.dpaUnitHIRate.Key})
    End If

    Return success
  End Function

#Region " RawKeysAndDPAs "

  ''' <summary>
  ''' Looks up the unit heat input rate MID array in the raw hourly data. Setup raises a Severe
  ''' message and returns False when that array is absent.
  ''' </summary>
  Private Class RawKeysAndDPAs

    Public keyHIRateMID As String
    Public dpaHIRateMID As IDPA

    Public Function Setup(ByVal mp As MonitoringPlan, _
              ByVal usp As IUnitStackPipe, _
              ByVal firstDateInQuarter As Date, _
              ByVal rawHourlyData As DPADictionary) _
              As Boolean
      Dim success As Boolean = True

      Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      ' Raw data keys come from HourlyParameterFunctions.AssembleItemName, a separate key scheme
      ' from the ReportedHourlyData keys used by ReportKeysAndDPAs.
      keyHIRateMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
                                            usp.ID_, _
                                            BreezeHourlyParameterEnum.Unit_HeatInputRate_MID, _
                                            Nothing)

      dpaHIRateMID = rawHourlyData.ItemOrNothing(keyHIRateMID)

      If dpaHIRateMID Is Nothing Then
        MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0687", _
                              "Unit heat input rate MID data does not exist.", _
                              New String() {"Key=" & keyHIRateMID})
        success = False
      End If

      Return success
    End Function

  End Class

#End Region

#Region " ReportKeysAndDPAs "

  ''' <summary>
  ''' Holds the key and array pairs for one unit's report data. Setup reads the input arrays and
  ''' must run first. InitHIDPAs creates the four output arrays, and SaveNewReportDPAs adds them to
  ''' the dictionary Setup was given.
  ''' </summary>
  Friend Class ReportKeysAndDPAs

    ''' <summary>
    ''' Every key combines the plan's ORIS code, the unit's ID and one reported parameter, so keys
    ''' are unique per unit and parameter.
    ''' </summary>
    Public keyUnitTime As String
    Public keyStackFlow As String
    Public keyCO2Value As String
    Public keyCO2MODC As String
    Public keyCO2MID As String
    Public keyMoisture As String
    Public keyUnitFcFactor As String
    Public keyO2DryValue As String
    Public keyO2DryMODC As String
    Public keyO2DryMID As String
    Public keyUnitFdFactor As String
    Public keyUnitHIMID As String
    Public keyUnitHIRate As String
    Public keyUnitHIRateMODC As String
    Public keyUnitHIFormulaID As String

    ''' <summary>
    ''' Any array can be Nothing when its key is absent from the dictionary. Setup reports only
    ''' those the plan actually needs.
    ''' </summary>
    Public dpaUnitTime As IDPANumeric
    Public dpaStackFlow As IDPANumeric
    Public dpaCO2Value As IDPANumeric
    Public dpaCO2MODC As IDPANumeric
    Public dpaCO2MID As IDPA
    Public dpaMoisture As IDPANumeric
    Public dpaUnitFcFactor As IDPANumeric
    Public dpaO2DryValue As IDPANumeric
    Public dpaO2DryMODC As IDPANumeric
    Public dpaO2DryMID As IDPA
    Public dpaUnitFdFactor As IDPANumeric
    Public dpaUnitHIMID As IDPA    'string
    Public dpaUnitHIRate As IDPANumeric
    Public dpaUnitHIRateMODC As IDPANumeric
    Public dpaUnitHIFormulaID As IDPA

    ''' <summary>
    ''' Kept from Setup so that SaveNewReportDPAs writes into the same dictionary the inputs came
    ''' from.
    ''' </summary>
    Private mReportHourlyData As DPADictionary

    Private mStepNumber As KDShortStep

    ''' <summary>
    ''' A null op time counts as zero, so only hours with a positive op time count as operating.
    ''' </summary>
    Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
      Get
        Return CBool(dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0)
      End Get
    End Property

    ''' <summary>
    ''' Keeps checking after a missing array, so one call reports every missing input before
    ''' returning the combined result.
    ''' </summary>
    Public Function Setup(ByVal mp As MonitoringPlan, _
              ByVal usp As IUnitStackPipe, _
              ByVal firstDateInQuarter As Date, _
              ByVal reportHourlyData As DPADictionary, _
              ByVal stepNumber As KDShortStep) _
              As Boolean
      Dim success As Boolean = True

      Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      Me.mReportHourlyData = reportHourlyData
      Me.mStepNumber = stepNumber

      keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
      keyUnitHIMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIMID, Nothing)
      keyUnitHIRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIRate, Nothing)
      keyUnitHIRateMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIRateMODC, Nothing)
      keyUnitHIFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIFormulaID, Nothing)

      keyStackFlow = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing)
      keyCO2Value = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_Value, Nothing)
      keyCO2MODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_MODC, Nothing)
      keyCO2MID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_MID, Nothing)
      keyUnitFcFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FcFactor, Nothing)

      'O2Dry data
      keyO2DryValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Value, Nothing)
      keyO2DryMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_MODC, Nothing)
      keyO2DryMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_MID, Nothing)
      keyUnitFdFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FdFactor, Nothing)

      keyMoisture = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_Value, Nothing)

      ' The op time array is cast to IDPANumeric because IsOpHour and the callers read decimals
      ' and count from it.
      dpaUnitTime = CType(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
      If dpaUnitTime Is Nothing Then
        MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0617", _
                              "Unit/stack op time data is missing. Can't prepare heat input data.", _
                              New String() {"Key=" & keyUnitTime})
        success = False
      Else
        ' Returns early with True when no hour operated, leaving every other array Nothing.
        ' PrepareData_OneUSP then stops at its IsAnyValueNonZero check.
        If dpaUnitTime.AreAllValuesNullOrZero Then
          Return success
        End If
      End If

      dpaStackFlow = CType(reportHourlyData.ItemOrNothing(keyStackFlow), IDPANumeric)
      dpaCO2Value = CType(reportHourlyData.ItemOrNothing(keyCO2Value), IDPANumeric)
      dpaCO2MODC = CType(reportHourlyData.ItemOrNothing(keyCO2MODC), IDPANumeric)
      dpaCO2MID = reportHourlyData.ItemOrNothing(keyCO2MID)
      dpaUnitFcFactor = CType(reportHourlyData.ItemOrNothing(keyUnitFcFactor), IDPANumeric)
      dpaO2DryValue = CType(reportHourlyData.ItemOrNothing(keyO2DryValue), IDPANumeric)
      dpaO2DryMODC = CType(reportHourlyData.ItemOrNothing(keyO2DryMODC), IDPANumeric)
      dpaO2DryMID = reportHourlyData.ItemOrNothing(keyO2DryMID)
      dpaUnitFdFactor = CType(reportHourlyData.ItemOrNothing(keyUnitFdFactor), IDPANumeric)
      dpaMoisture = CType(reportHourlyData.ItemOrNothing(keyMoisture), IDPANumeric)

      dpaUnitHIMID = reportHourlyData.ItemOrNothing(keyUnitHIMID)
      dpaUnitHIRate = CType(reportHourlyData.ItemOrNothing(keyUnitHIRate), IDPANumeric)
      dpaUnitHIRateMODC = CType(reportHourlyData.ItemOrNothing(keyUnitHIRateMODC), IDPANumeric)
      dpaUnitHIFormulaID = reportHourlyData.ItemOrNothing(keyUnitHIFormulaID)

      ' When called from PrepareData_OneUSP this test is already known to hold, because that
      ' caller only runs Setup inside the same Part75HIT check.
      If usp.IsMonMethodDefined_(MonMethodCategory.Part75HIT, firstDateInQuarter, lastDateInQuarter) Then
        If dpaStackFlow Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0618", _
                                "Unit stack flow rate data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyStackFlow})
          success = False
        End If
      End If

      ' Step1 needs the following data to generate hourly unit heat input rate using Eq. F-16 or F-17.
      Dim pCO2Usage As New CO2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)
      If pCO2Usage.IsUsedForHeatInput Then
        If dpaCO2Value Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0619", _
                                "Unit CO2 concentration data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyCO2Value})
          success = False
        End If

        If dpaCO2MODC Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0686", _
                                "Unit CO2 concentration MODC data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyCO2MODC})
          success = False
        End If

        If dpaCO2MID Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0811", _
                                "Unit CO2 concentration MID data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyCO2MID})
          success = False
        End If

        If dpaUnitFcFactor Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0620", _
                                "Unit Fc-factor data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyUnitFcFactor})
          success = False
        End If
      End If

      ' O2ConcUsage makes the same decision for O2 dry, requiring the O2 value, MODC and MID
      ' arrays and the Fd factor.
      Dim pO2DryUsage As New O2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)
      If pO2DryUsage.IsO2DryUsedForHeatInput Then
        If dpaO2DryValue Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0866", _
                                      "Unit O2 concentration data is missing. Can't prepare unit heat input data.", _
                                      New String() {"Key=" & keyO2DryValue})
          success = False
        End If

        If dpaO2DryMODC Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0867", _
                                "Unit O2 concentration MODC data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyO2DryMODC})
          success = False
        End If

        If dpaO2DryMID Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0868", _
                                "Unit O2 concentration MID data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyO2DryMID})
          success = False
        End If

        If dpaUnitFdFactor Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0869", _
                                "Unit Fd-factor data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyUnitFdFactor})
          success = False
        End If
      End If

      ' Moisture is required only when a moisture-correcting formula (F-16, F-17 or F-18) and a
      ' measured moisture method both exist in the quarter; a default moisture comes from the plan.
      If (usp.IsFormulaDefined_(EquationCodeType.F16, firstDateInQuarter, lastDateInQuarter) _
      OrElse usp.IsFormulaDefined_(EquationCodeType.F17, firstDateInQuarter, lastDateInQuarter) _
      OrElse usp.IsFormulaDefined_(EquationCodeType.F18, firstDateInQuarter, lastDateInQuarter)) _
      AndAlso usp.IsMonMethodDefined_(MonMethodCategory.MoistureCEM, firstDateInQuarter, lastDateInQuarter) Then
        If dpaMoisture Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0621", _
                                "Unit moisture data is missing. Can't prepare unit heat input data.", _
                                New String() {"Key=" & keyMoisture})
          success = False
        End If
      End If

      Dim pHasT01 As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.MODC08, firstDateInQuarter, lastDateInQuarter)

      ' In data prep step 1, units without an MODC08 method must not already have heat input
      ' output arrays. Otherwise a second set would be added under the same keys. Units with
      ' MODC08 skip this check.
      If stepNumber = KDShortStep.Step1_DataPrep _
      AndAlso Not pHasT01 Then
        If Not dpaUnitHIRate Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0622", _
                                "Unit heat input rate data has already been prepared.", _
                                New String() {"Key=" & keyUnitHIRate})
          success = False
        End If

        If Not dpaUnitHIRateMODC Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0623", _
                                "Unit heat input rate MODC data has already been prepared.", _
                                New String() {"Key=" & keyUnitHIRateMODC})
          success = False
        End If

        If Not dpaUnitHIFormulaID Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Severe, "BEM-0624", _
                                "Unit heat input formula ID data has already been prepared.", _
                                New String() {"Key=" & keyUnitHIFormulaID})
          success = False
        End If
      End If

      Return success
    End Function

    Public Sub InitHIDPAs()
      ' Each output array starts at the op time array's BeginDate, so hour indices and timestamps
      ' match the input arrays.
      dpaUnitHIMID = New DPA(Of String)("BEM-0685", dpaUnitTime.BeginDate, keyUnitHIMID)

      dpaUnitHIRate = New DPANumeric(Of TermiteDecimal)("BEM-0626", dpaUnitTime.BeginDate, keyUnitHIRate)
      ' One decimal digit is what RoundAllValues applies before the below-1 check.
      dpaUnitHIRate.RoundingDigits = 1

      dpaUnitHIRateMODC = New DPANumeric(Of Integer)("BEM-0627", dpaUnitTime.BeginDate, keyUnitHIRateMODC)
      ' Prefills every hour with NoError, so non-operating and normally computed hours carry that
      ' code unless FixAnyHIValuesBelow1Mmbtu changes them.
      dpaUnitHIRateMODC.SetAllValues(MODCFunctions.MODCEnum.NoError, False)

      dpaUnitHIFormulaID = New DPA(Of String)("BEM-0628", dpaUnitTime.BeginDate, keyUnitHIFormulaID)
    End Sub

    ''' <summary>
    ''' Adds each non-Nothing output array under its own Key. It is called once, after all hours are
    ''' computed and the below-1 values are fixed.
    ''' </summary>
    Public Sub SaveNewReportDPAs()
      If Not Me.dpaUnitHIMID Is Nothing Then
        Me.mReportHourlyData.Add(Me.dpaUnitHIMID.Key, Me.dpaUnitHIMID)
      End If

      If Not Me.dpaUnitHIRate Is Nothing Then
        Me.mReportHourlyData.Add(Me.dpaUnitHIRate.Key, Me.dpaUnitHIRate)
      End If

      If Not Me.dpaUnitHIRateMODC Is Nothing Then
        Me.mReportHourlyData.Add(Me.dpaUnitHIRateMODC.Key, Me.dpaUnitHIRateMODC)
      End If

      If Not Me.dpaUnitHIFormulaID Is Nothing Then
        Me.mReportHourlyData.Add(Me.dpaUnitHIFormulaID.Key, Me.dpaUnitHIFormulaID)
      End If
    End Sub

  End Class

#End Region

End Class
End Namespace
