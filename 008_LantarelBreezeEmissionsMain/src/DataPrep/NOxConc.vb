' Prepares hourly NOx concentration report data for each unit, stack or pipe in the monitoring
' plan, in two passes that must run in order. PrepareData1 clones the raw VMC, CID, MID and bias
' arrays into new report arrays, computes bias-adjusted values, assigns an MODC to each operating
' hour, applies MPC values to unmonitored bypass hours, and saves the new arrays. PrepareData2
' later reads the MODC and adjusted-value arrays saved by step 1, then either runs the standard
' missing-data substitution with a new PMA array or marks MODC 46 hours. Each public entry point
' calls its per-USP routine twice: first for the main stack, then with usePBData set, which swaps
' in the other-stack and Sys2 keys for primary bypass data. RawKeysAndDPAs and ReportKeysAndDPAs
' build the item keys, look up the arrays and check which ones must or must not already exist; the
' step stored by ReportKeysAndDPAs decides which new arrays SaveNewReportDPAs adds to the report
' dictionary.
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports cems = Lantarel.Breeze.General
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

  ''' <summary>
  ''' Routines to prepare NOx concentration data.
  ''' </summary>
  Public Class NOxConc
    ''' <summary>
    ''' The constructor is private because every member is Shared, so the class is never
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Routine to check for primary bypass stack data and calculate NOxppm data.
    ''' </summary>
    Public Shared Function PrepareData1(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
      ' The result starts True and is combined with And rather than AndAlso, so every USP and both
      ' passes still run after an earlier failure, and the caller gets False if any of them
      ' failed.
      Dim success As Boolean = True

      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
        ' The main-stack pass runs first with usePBData False.
        success = success And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, False)
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1178", String.Format("Checking for '{0}' Primary Bypass NOx concentration...", usp.ID_()))
        ' The primary bypass pass then runs for the same USP; PrepareData1_OneUSP returns True at
        ' once when the USP has no NOx primary bypass system.
        success = success And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, True)
      Next

      Return success
    End Function

    ''' <summary>
    ''' Runs one pass of step 1 for one USP. The order is: build and validate the raw and report
    ''' arrays, create the stack-type array, copy CID and MID, then compute the value, bias,
    ''' adjusted value and MODC, then override unmonitored bypass hours, and finally save. Any exit
    ''' before the save leaves the report dictionary unchanged for this USP and pass.
    ''' </summary>
    Private Shared Function PrepareData1_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal usePBData As Boolean) As Boolean
      Dim success As Boolean = True
      ' Method, system and range lookups below cover the whole calendar quarter that begins at
      ' firstDateInQuarter.
      Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim isConcDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, firstDateInQuarter, lastDateInQuarter)
      Dim isRateDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate, firstDateInQuarter, lastDateInQuarter)
      Dim raw_isPrimaryBypassDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOx_PBA, firstDateInQuarter, lastDateInQuarter)
      Dim raw_isUnmonitoredBypassDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOx_UMB, firstDateInQuarter, lastDateInQuarter)
      ' A primary bypass system only counts when one exists at the first or the last time of the
      ' quarter. A system whose dates fall entirely inside the quarter is not found by these two
      ' probes.
      Dim isNOxPBDefined As Boolean = (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) IsNot Nothing) OrElse (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInQuarter) IsNot Nothing)

      ' There is nothing to do for a bypass pass when no bypass system exists. The method returns
      ' True, so skipping the pass is not treated as a failure.
      If usePBData AndAlso Not isNOxPBDefined Then
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1179", "Primary Bypass NOX rate system not defined.")
        Return success
      End If

      ' Work is done only when a NOx concentration or NOx rate method is defined in the quarter;
      ' otherwise the method returns True and saves nothing.
      If isConcDefined OrElse isRateDefined Then
        ' Get all the raw and report HourlyData needed for prep, and do basic validation
        Dim rawKDMain As New RawKeysAndDPAs
        Dim rawKDIgnore As New RawKeysAndDPAs
        Dim repKD As New ReportKeysAndDPAs

        ' Both Setup calls always run because And does not short-circuit, so every missing-data
        ' message from both is raised in the same run.
        success = success And rawKDMain.Setup(mp, usp, firstDateInQuarter, rawHourlyData, usePBData)
        ' Step 1 Setup also fails if any NOx ppm report array already exists. That guard stops the
        ' saves below from adding a key a second time.
        success = success And repKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS, isNOxPBDefined, usePBData)

        ' When any setup check failed, no calculation runs and nothing is saved.
        If success Then
          ' A quarter with no hour of positive operating time produces no report arrays at all.
          If Not repKD.dpaUnitTime.IsAnyValueNonZero() Then
            Return success
          End If

          ' Must run before Prepare1NOxppm_CIDAndMID, which fills the stack-type array that this
          ' call creates.
          repKD.InitDPAs(isNOxPBDefined)
          ' Run the calculations
          success = success And Prepare1NOxppm_CIDAndMID(usp, rawKDMain, repKD, isNOxPBDefined, usePBData)
          ' Creates the value, bias, adjusted-value and MODC arrays that the unmonitored bypass
          ' step and the save below rely on.
          success = success And Prepare1NOxppm_ValueAndMODC(mp, usp, rawKDMain, repKD)

          ' Handle missing data procedures for unmonitored bypass
          If isConcDefined Then
            If raw_isUnmonitoredBypassDefined Then
              ' Runs after the MODC assignment because it overwrites the adjusted value and MODC
              ' for bypass hours. It runs only when a concentration method exists, which is also
              ' the only case in which the adjusted-value array was created.
              success = success And Prepare1NOxppm_UnmonitoredBypassHours(rawKDMain, repKD)
            ElseIf raw_isPrimaryBypassDefined Then
              'Now add a warning that this combination is not yet handled.
              MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0302", "Software is not prepared to handle fuel-specific NOx MPC for unmonitored bypass hours.")
              ' The failure is recorded, but the arrays already computed are still saved below.
              success = False
            End If
          End If

          ' Save only if we are actually returning the report DPAs. If the routine exits early,
          ' then do not save.
          repKD.SaveNewReportDPAs()
        End If
      End If


      Return success
    End Function

    ''' <summary>
    ''' Copies the raw CID array, and the MID array when applicable, into report arrays under the
    ''' report keys, and sets the stack type for the whole quarter. It always returns True.
    ''' </summary>
    Private Shared Function Prepare1NOxppm_CIDAndMID(ByVal usp As IUnitStackPipe, ByVal rawKDMain As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs, ByVal isNOxPBDefined As Boolean, ByVal usePBData As Boolean) As Boolean
      Dim success As Boolean = True

      ' Copy over for CID and MID.
      reportKD.dpaNOxppmCID = rawKDMain.dpaCID.Clone(reportKD.keyNOxppmCID)

      ' Check the current monitoring plan to see if MID should be defined
      If usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, reportKD.dpaUnitTime.BeginDate, reportKD.dpaUnitTime.EndDate) Then
        ' MID is copied only when a concentration method covers the operating-time range.
        ' Otherwise dpaNOxppmMID stays Nothing, which later makes the MODC step use the NOx rate
        ' MID instead.
        reportKD.dpaNOxppmMID = rawKDMain.dpaMID.Clone(reportKD.keyNOxppmMID)
      End If

      ' The stack type is the same for all hours.
      If isNOxPBDefined Then
        ' In the main pass the stack is labelled MAIN; in the bypass pass it is PRIBYP. The same
        ' value goes into the whole array, because the array only exists when a bypass system is
        ' defined for the quarter.
        Dim stackType As String = "MAIN"
        If usePBData Then
          stackType = "PRIBYP"
        End If
        ' This array was created by InitDPAs under either the main or the Sys2 stack-type key.
        reportKD.dpaNOxppmStackType.SetAllValues(stackType, False)
      End If

      ' Every step above is unconditional, so this always reports success.
      Return success
    End Function

    ''' <summary>
    ''' Builds the reported value array from the raw VMC. When a concentration method exists, it
    ''' also builds the bias and bias-adjusted arrays for operating hours. It then creates the MODC
    ''' array and passes all of these to the shared MODC routine, which may zero or cap the values
    ''' in place.
    ''' </summary>
    Private Shared Function Prepare1NOxppm_ValueAndMODC(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal rawKDMain As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
      Dim success As Boolean = True
      ' The method check uses the operating-time array's date range rather than the quarter dates
      ' that the caller used.
      Dim isConcDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, reportKD.dpaUnitTime.BeginDate, reportKD.dpaUnitTime.EndDate)

      ' Copy over for Value. Checking to see if MODC is required occurs in subfunction
      reportKD.dpaNOxppmValue = rawKDMain.dpaVMC.Clone(reportKD.keyNOxppmValue)
      ' The reported value is kept to one decimal, for example 45.24 becomes 45.2. Range checks in
      ' the MODC step then compare the rounded value.
      reportKD.dpaNOxppmValue.RoundingDigits = 1
      ' Rounding happens before the MODC assignment, so all later comparisons and replacements
      ' work on rounded values.
      reportKD.dpaNOxppmValue.RoundAllValues()
      'Also provide bias correction factor information for NOx ppm.
      'Specifically, the bias correction factor needs to be provided if Value Adj is populated.
      If isConcDefined Then
        'Add a bias correction factor dpa, fill it in, and round the bias and adjusted values
        reportKD.dpaNOxppmBias = New DPANumeric(Of TermiteDecimal)("BEM-0303", reportKD.dpaUnitTime.BeginDate, reportKD.keyNOxppmBias)
        ' Bias factors are stored to three decimals and adjusted values to one.
        reportKD.dpaNOxppmBias.RoundingDigits = 3
        reportKD.dpaNOxppmValueAdj = New DPANumeric(Of TermiteDecimal)("BEM-0304", reportKD.dpaUnitTime.BeginDate, reportKD.keyNOxppmValueAdj)
        reportKD.dpaNOxppmValueAdj.RoundingDigits = 1
        'Fill in bias and adjusted values, making sure to use 1.000 instead of null or zero/less than one
        Dim badBias As Integer
        ' Only operating hours get bias and adjusted values; other hours are left unset in both
        ' arrays.
        For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
          If reportKD.IsOpHour(i) Then
            ' The adjusted value is computed from the unrounded raw VMC, not from the rounded
            ' report value.
            Dim rawConc As TermiteDecimal = rawKDMain.dpaVMC.GetValue_Decimal(i)
            Dim bias As TermiteDecimal = rawKDMain.dpaBias.GetValue_Decimal(i)
            ' A null, zero or sub-1 bias is replaced with 1. For example, 0.98 becomes 1.000,
            ' while 1.025 is kept.
            If bias.IsNullOrZero OrElse (bias.Value < 1) Then
              bias.Value = 1
              badBias += 1
            End If
            reportKD.dpaNOxppmBias.SetValue(i, bias)
            Dim adjConc As TermiteDecimal = TermiteDecimal.Null
            ' A null raw value leaves the adjusted value null. The same hour is null in the
            ' reported value, so the MODC step marks it invalid.
            If Not rawConc.IsNull Then
              ' Worked example: a raw value of 50.04 times a bias of 1.025 gives 51.291, which is
              ' rounded to 51.3.
              adjConc.Value = rawConc.Value * bias.Value
              adjConc = TermiteDecimal.Round(adjConc, 1)
            End If
            reportKD.dpaNOxppmValueAdj.SetValue(i, adjConc)
          End If
        Next
        ' One message covers all replaced hours, and it is debug only, so a replaced bias never
        ' changes the success result.
        If badBias > 0 Then
          MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0305", String.Format("NOx ppm bias factor is missing or invalid for {0} hours. Used 1.000 instead.", badBias), New String() {"Key=" & rawKDMain.dpaBias.Key})
        End If
      End If

      ' Create blank MODC DPA and call routine that handles the MODC assignment
      reportKD.dpaNOxppmMODC = New DPANumeric(Of Integer)("BEM-0306", reportKD.dpaUnitTime.BeginDate, reportKD.keyNOxppmMODC)
      ' Use NOx ppm MID if defined, o/w raw data NOxRateMID
      Dim mid As IDPA = reportKD.dpaNOxppmMID
      ' MID is Nothing when no concentration method covers the range. The raw NOx rate MID then
      ' identifies the monitoring system for each hour.
      If mid Is Nothing Then
        mid = rawKDMain.dpaNOxRateMID
      End If
      ' dpaNOxppmValueAdj is Nothing when no concentration method exists; the MODC routine checks
      ' for that before each write to it.
      success = success And Prepare1NOxppm_CommonMODCs(mp, usp, rawKDMain.dpaVMC, rawKDMain.dpaVMC_OtherStack, reportKD.dpaNOxppmValue, reportKD.dpaNOxppmValueAdj, reportKD.dpaNOxppmMODC, reportKD.dpaNOxppmCID, mid, reportKD)

      Return success
    End Function

    ''' <summary>
    ''' Called for the main and the primary bypass data to assign MODCs.
    ''' Negative values and values above the instrument ranges are also handled here.
    ''' </summary>
    Private Shared Function Prepare1NOxppm_CommonMODCs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal dpaRawVMC As IDPANumeric, ByVal dpaRawVMCOtherStack As IDPANumeric, ByVal dpaValue As IDPANumeric, ByVal dpaValueAdj As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal dpaCID As IDPA, ByVal dpaMID As IDPA, ByVal reportKD As ReportKeysAndDPAs) As Boolean

      ' Counters for the summary messages after the loop. nInvalidVMCs includes the down,
      ' other-code, bad-MID, bad-system-type and null hours, so it overlaps with several other
      ' counters.
      Dim nInvalidVMCs As Integer
      Dim nDownMICs As Integer
      ' Only the first down hour and the first null hour are timestamped, and these times appear
      ' in their messages.
      Dim dtFirstDownMIC As Date
      Dim nNullVMCs As Integer
      Dim dtFirstNullVMC As Date
      Dim nNegativeVMCs As Integer
      Dim nZeroCIDs As Integer
      Dim nBadMID As Integer
      Dim nBadSystemType As Integer
      Dim nLowExceed As Integer
      Dim nFSExceed As Integer
      Dim success As Boolean = True

      ' Maps each hour's MID to its monitoring system record, index-aligned with the
      ' operating-time array.
      Dim dpaMonSys As DPA(Of MonitoringSystemData) = usp.FindMonSystemsDPA_(dpaMID)

      ' Only operating hours receive an MODC; other hours stay unset in the MODC array.
      For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
        If reportKD.IsOpHour(i) Then
          Dim tstamp As Date = reportKD.dpaUnitTime.TimestampForIndex(i)
          ' Invalid99 is both the default result and the marker that no bypass MODC was chosen.
          ' That is why the check after the bypass block compares against it.
          Dim assignMODC As MODCFunctions.MODCEnum = MODCFunctions.MODCEnum.Invalid99
          ' The monitor code comes from the raw VMC of this pass. In the bypass pass that array is
          ' the bypass stack's data, because the keys are swapped in Setup.
          Dim rawVMCMC As MCFunctions.MCEnum = dpaRawVMC.GetMC(i)

          ' Check for primary bypass during the hour - if so then we need to do the primary bypass VMC checks
          If usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, tstamp) IsNot Nothing Then
            ' Without other-stack data the hour falls through to the normal checks, and the run is
            ' marked failed.
            If dpaRawVMCOtherStack Is Nothing Then
              MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-1180", "NOx Primary Bypass monitoring system is defined, but raw data for 'other stack' is not available.", New String() {"Key=" & dpaRawVMC.Key})
              success = False
            ElseIf MCFunctions.IsMonitorCodeDown(rawVMCMC) Then
              If MCFunctions.IsMonitorCodeDown(dpaRawVMCOtherStack.GetMC(i)) Then
                MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-1181", String.Format("NOx Primary Bypass monitoring system is defined, but data for both stacks is offline for {0:yyyy/MM/dd HH:mm}.", tstamp), New String() {"Key1=" & dpaRawVMC.Key, "Key2=" & dpaRawVMCOtherStack.Key})
                success = False
              Else
                ' The other stack has data for this hour, so assign the bypass MODC.
                assignMODC = MODCFunctions.MODCEnum.DoNotReport_StackNotInUse992
              End If
            End If
          End If

          ' The bypass MODC takes precedence. Otherwise apply the checks in order.
          If assignMODC = MODCFunctions.MODCEnum.Invalid99 Then
            ' A down monitor code leaves the MODC at 99 and is counted separately, because only
            ' down hours, not other bad codes, fail the run.
            If MCFunctions.IsMonitorCodeDown(rawVMCMC) Then
              ' Monitor code is down
              nDownMICs += 1
              If (nDownMICs = 1) Then dtFirstDownMIC = reportKD.dpaUnitTime.TimestampForIndex(i)
              nInvalidVMCs += 1
            ElseIf Not MCFunctions.IsMonitorCodeGood(rawVMCMC) Then
              'Other monitor code
              nInvalidVMCs += 1
            Else
              ' If we get here then the monitor code is good.

              Dim bAlreadyHandled As Boolean = False

              ' The monitoring system is read only for good monitor codes.
              Dim monSys As MonitoringSystemData = dpaMonSys.GetValue(i)

              ' A missing system record or an unknown designation keeps the MODC at 99 and skips
              ' the null, like-kind and range checks.
              If monSys Is Nothing OrElse monSys.SystemDesignationCode = SystemDesignationCodeType.Unknown Then
                'Bad MID
                nBadMID += 1
                nInvalidVMCs += 1
                bAlreadyHandled = True
              Else
                ' The designation sets a provisional MODC. Later checks for a like-kind CID, a
                ' negative value or a range exceedance can replace it.
                Select Case monSys.SystemDesignationCode

                  Case SystemDesignationCodeType.P, SystemDesignationCodeType.PB
                    assignMODC = MODCFunctions.MODCEnum.DilutionHigh

                  Case SystemDesignationCodeType.RB, SystemDesignationCodeType.B
                    assignMODC = MODCFunctions.MODCEnum.DilutionLow

                  Case SystemDesignationCodeType.RM
                    assignMODC = MODCFunctions.MODCEnum.IFGQA

                  Case SystemDesignationCodeType.DB
                    assignMODC = MODCFunctions.MODCEnum.NonRedundantBackup

                  ' Any designation not listed above is treated like a bad MID, except that it is
                  ' counted as a bad system type.
                  Case Else
                    nBadSystemType += 1
                    nInvalidVMCs += 1
                    bAlreadyHandled = True
                End Select
              End If

              If Not bAlreadyHandled Then
                ' A null value with a good monitor code is forced back to 99, overriding the
                ' designation MODC, and the later checks are skipped.
                If dpaValue.GetValue_Decimal(i).IsNull Then
                  nNullVMCs += 1
                  If (nNullVMCs = 1) Then dtFirstNullVMC = reportKD.dpaUnitTime.TimestampForIndex(i)

                  assignMODC = MODCFunctions.MODCEnum.Invalid99
                  nInvalidVMCs += 1
                  bAlreadyHandled = True
                End If
              End If

              If Not bAlreadyHandled Then
                ' A CID beginning with LK marks a like-kind analyzer hour. nZeroCIDs counts these
                ' hours, and their MODC replaces the designation one.
                Dim sCIDValue As String = dpaCID.GetValue(i)
                If Not (String.IsNullOrEmpty(sCIDValue)) AndAlso (sCIDValue.StartsWith("LK")) Then
                  nZeroCIDs += 1
                  assignMODC = MODCFunctions.MODCEnum.LikeKindAnalyzers
                End If
              End If

              If Not bAlreadyHandled Then
                ' This is the value before any negative replacement. The range tests below still
                ' use it, but a negative value can never exceed a positive range.
                Dim betterValue As TermiteDecimal = dpaValue.GetValue_Decimal(i)

                ' Negative values become 0 in both the value and adjusted-value arrays, so -0.4 is
                ' reported as 0.0 with MODC 21.
                If betterValue.Value < 0 Then
                  nNegativeVMCs += 1
                  dpaValue.SetValue(i, 0D)
                  If (dpaValueAdj IsNot Nothing) Then
                    dpaValueAdj.SetValue(i, 0D)
                  End If
                  assignMODC = MODCFunctions.MODCEnum.NegativeReplacedWithZero21
                End If

                ' If value is higher than the full scale range, report 200% of the full scale range.
                ' If value is higher than the low range, report the default high range.

                Dim nExpectNullDefaultHighRange As TermiteDecimal = TermiteDecimal.Null
                Dim nExpectNullFullScaleRange As TermiteDecimal = TermiteDecimal.Null
                Dim nExpectNullLowScaleRange As TermiteDecimal = TermiteDecimal.Null

                ' The high-scale span supplies the default high range and the full-scale range;
                ' the low-scale span supplies only its own full-scale range.
                Dim MonitoringSpanHighData As MonitoringSpanData = reportKD.dpaMonSpanNOxH.GetValue(i)
                Dim MonitoringSpanLowData As MonitoringSpanData = reportKD.dpaMonSpanNOxL.GetValue(i)
                If MonitoringSpanHighData IsNot Nothing Then
                  nExpectNullDefaultHighRange = MonitoringSpanHighData.DefaultHighRange_
                  nExpectNullFullScaleRange = MonitoringSpanHighData.FullScaleRange_
                End If

                If MonitoringSpanLowData IsNot Nothing Then
                  nExpectNullLowScaleRange = MonitoringSpanLowData.FullScaleRange_
                End If

                ' For like-kind monitor codes the MODC depends on whether a high full-scale range
                ' exists, not on the hour's value. Only the adjusted value is capped; the reported
                ' value is unchanged. This replaces any MODC 21 set above.
                If (rawVMCMC = MCFunctions.MCEnum.LikeKindAnalyzers) OrElse (rawVMCMC = MCFunctions.MCEnum.LikeKindAnalyzersNV) Then
                  ' for LKAs, simulate high range.
                  If Not nExpectNullFullScaleRange.IsNullOrZero Then
                    ' Example: with a full-scale range of 500, the cap is 1000, so an adjusted
                    ' value of 1100 becomes 1000, and the MODC is 20 in either case.
                    assignMODC = MODCFunctions.MODCEnum.FullScaleRange200Pct20
                    If (dpaValueAdj IsNot Nothing) Then
                      If dpaValueAdj.GetValue_Decimal(i).Value > (nExpectNullFullScaleRange.Value * 2) Then
                        dpaValueAdj.SetValue(i, nExpectNullFullScaleRange.Value * 2)
                      End If
                    End If
                  Else
                    ' Without a full-scale range the MODC is 19, and the adjusted value is capped
                    ' at the default high range.
                    assignMODC = MODCFunctions.MODCEnum.MPC200Pct19
                    If (dpaValueAdj IsNot Nothing) Then
                      If (dpaValueAdj.GetValue_Decimal(i).Value > nExpectNullDefaultHighRange.Value) Then
                        dpaValueAdj.SetValue(i, nExpectNullDefaultHighRange.Value)
                      End If
                    End If
                  End If
                Else
                  ' Full scale is tested before the low range, so a value above both gets MODC 20.
                  ' Example: with a full-scale range of 500, a value of 520 is reported as 1000 in
                  ' both arrays.
                  If Not nExpectNullFullScaleRange.IsNullOrZero AndAlso betterValue.Value > nExpectNullFullScaleRange.Value Then
                    ' Report 200% of the full scale range and MODC 20.
                    dpaValue.SetValue(i, nExpectNullFullScaleRange.Value * 2)
                    If (dpaValueAdj IsNot Nothing) Then
                      dpaValueAdj.SetValue(i, nExpectNullFullScaleRange.Value * 2)
                    End If
                    ' Example: with a low full-scale range of 100 and a default high range of 200,
                    ' a value of 130 is reported as 200 with MODC 19. Both ranges must be present
                    ' and nonzero for this to apply.
                    assignMODC = MODCFunctions.MODCEnum.FullScaleRange200Pct20
                  ElseIf (Not nExpectNullDefaultHighRange.IsNullOrZero AndAlso Not nExpectNullLowScaleRange.IsNullOrZero AndAlso betterValue.Value > nExpectNullLowScaleRange.Value) Then
                    ' Report the default high range and MODC 19.
                    dpaValue.SetValue(i, nExpectNullDefaultHighRange)
                    If (dpaValueAdj IsNot Nothing) Then
                      dpaValueAdj.SetValue(i, nExpectNullDefaultHighRange)
                    End If
                    assignMODC = MODCFunctions.MODCEnum.MPC200Pct19
                  End If
                End If
              End If

            End If
          End If

          ' This assignment is now in all cases
          dpaMODC.SetValue(i, New TermiteDecimal(assignMODC))

          ' Count range exceedances
          If assignMODC = MODCFunctions.MODCEnum.MPC200Pct19 Then
            ' Exceeded low range
            nLowExceed += 1
          ElseIf assignMODC = MODCFunctions.MODCEnum.FullScaleRange200Pct20 Then
            ' Exceeded full scale range
            nFSExceed += 1
          End If


        End If
      Next

      ' Only down monitor codes, bad MIDs, unknown system types and null values with good codes
      ' set the result to False. The general invalid, negative, like-kind and range counts are
      ' reported at debug level only.
      If nDownMICs > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Important, "BEM-0307", String.Format("NOx ppm monitor code is down for {0} hours, but the unit/stack operating time is > 0. Data will be substituted for these hours. First occurrence at {1}.", nDownMICs, dtFirstDownMIC), New String() {"Key=" & dpaRawVMC.Key})
        success = False
      End If
      ' All 99 hours are left for the missing-data substitution in PrepareData2.
      If nInvalidVMCs > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0308", String.Format("NOx ppm data is invalid for {0} hours. Data will be substituted for these hours.", nInvalidVMCs), New String() {"Key=" & dpaValue.Key})
      End If
      If nNegativeVMCs > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0309", String.Format("NOx ppm data is less than 0 for {0} hours. Negative values have been replaced with zero (using MODC 21).", nNegativeVMCs), New String() {"Key=" & dpaValue.Key})
      End If
      If nZeroCIDs > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0310", String.Format("NOx ppm data for {0} hours is from a like-kind analyzer.", nZeroCIDs), New String() {"Key=" & dpaCID.Key})
      End If
      If nLowExceed > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0311", String.Format("NOx ppm exceeded the low range for {0} hours. Reported 200% of MPC (using MODC 19) for these hours.", nLowExceed), New String() {"Key=" & dpaValue.Key})
      End If
      If nFSExceed > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0312", String.Format("NOx ppm exceeded the full scale range for {0} hours. Reported 200% of full-scale range (using MODC 20) for these hours.", nFSExceed), New String() {"Key=" & dpaValue.Key})
      End If

      ' The message uses dpaMID.Key, which may be the NOx rate MID key when no concentration
      ' method exists.
      If nBadMID > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Important, "BEM-0313", String.Format("NOx ppm MID is not defined in the monitoring plan for {0} hours. Data will be substituted for these hours.", nBadMID), New String() {"Key=" & dpaMID.Key})
        success = False
      End If
      If nBadSystemType > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Important, "BEM-0314", String.Format("NOx ppm monitoring system type is unknown for {0} hours. Data will be substituted for these hours.", nBadSystemType), New String() {"Key=" & dpaMID.Key})
        success = False
      End If
      ' The first-occurrence time helps locate the earliest null hour in the raw data.
      If nNullVMCs > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.Important, "BEM-0315", String.Format("NOx ppm is Null for {0} hours, but the monitor code is valid. Data will be substituted for these hours. First occurrence at {1}.", nNullVMCs, dtFirstNullVMC), New String() {"Key=" & dpaRawVMC.Key})
        success = False
      End If

      ' The value, adjusted-value and MODC arrays have been changed in place, and the caller saves
      ' them.
      Return success
    End Function

    ''' <summary>
    ''' For operating hours whose raw bypass flag is set, replaces the adjusted value with the
    ''' hour's MPC from the high-range span and sets MODC 12. This runs after
    ''' Prepare1NOxppm_CommonMODCs, so it overrides whatever that routine assigned.
    ''' </summary>
    Private Shared Function Prepare1NOxppm_UnmonitoredBypassHours(ByVal rawKDMain As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
      ' For unmonitored bypass hours the NOx MPC is reported with MODC 12.
      Const iMassEmissExtrap As Integer = 12
      ' iBadMPC counts flagged hours that have no usable MPC; iNumExtrap counts all flagged
      ' operating hours.
      Dim iBadMPC As Integer
      Dim iNumExtrap As Integer
      Dim success As Boolean = True
      ' Without the bypass flag array nothing is changed and the result is True. In step 1, Setup
      ' has already failed the run when a bypass method is defined but the flag array is missing.
      If rawKDMain.dpaNOxUnmonitoredBypassInUse Is Nothing Then Return success

      For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
        If reportKD.IsOpHour(i) Then
          ' A nonzero flag value means the unmonitored bypass was in use for the hour.
          If Convert.ToBoolean(rawKDMain.dpaNOxUnmonitoredBypassInUse.GetValue_Decimal(i).Value) Then

            iNumExtrap += 1

            Dim mpc As TermiteDecimal = TermiteDecimal.Null
            ' The MPC is taken from the high-scale span record active at this hour.
            Dim spanTemp As MonitoringSpanData = reportKD.dpaMonSpanNOxH.GetValue(i)

            If (spanTemp IsNot Nothing) Then
              mpc = spanTemp.MPCValue_
            End If

            ' Example: with an MPC of 800, the adjusted value becomes 800 and the MODC becomes 12.
            ' The unadjusted reported value is left as it was.
            If Not mpc.IsNullOrZero Then
              'RETURN MPC
              reportKD.dpaNOxppmValueAdj.SetValue(i, mpc)
              reportKD.dpaNOxppmMODC.SetValue(i, New TermiteDecimal(iMassEmissExtrap))
            Else
              ' An hour with no MPC keeps its earlier value and MODC, and the run is marked
              ' failed.
              iBadMPC += 1
              success = False
            End If
          End If
        End If
      Next

      ' Messages occur here to preserve preexisting ordering
      MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-0316", String.Format("Unmonitored bypass stack was used and NOx MPC reported for {0} hours.", iNumExtrap), New String() {"Key=" & reportKD.dpaNOxppmValueAdj.Key})
      ' The count message above is raised even when no hour was flagged.
      If iBadMPC > 0 Then
        MessageRaising.RaiseMessage(SeverityLevel.SystemException, "BEM-0317", String.Format("NOx MPC is missing or invalid for {0} hours. Could not correctly report MPC for these hours (unmonitored bypass stack was used).", iBadMPC), New String() {"Key=" & reportKD.dpaNOxppmValueAdj.Key})
        success = False
      End If
      Return success
    End Function

    ''' <summary>
    ''' Routine to do the PMA and missing data substitution.
    ''' </summary>
    Public Shared Function PrepareData2(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
      ' Runs step 2 for every USP, with the same result accumulation as PrepareData1.
      Dim success As Boolean = True

      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
        ' The main-stack pass runs first.
        success = success And PrepareData2_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, history, False)
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1182", String.Format("Checking for '{0}' Primary Bypass NOx ppm...", usp.ID_()))
        ' The bypass pass then runs; it stops early when step 1 saved no Sys2 MODC array for this
        ' USP.
        success = success And PrepareData2_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, history, True)
      Next

      Return success
    End Function

    ''' <summary>
    ''' Runs one pass of step 2 for one USP. It sets up the arrays saved by step 1, creates an empty
    ''' PMA array, runs either the substitution path or the MODC 46 path, and then saves the PMA
    ''' array.
    ''' </summary>
    Private Shared Function PrepareData2_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData, ByVal usePBData As Boolean) As Boolean
      Dim success As Boolean = True
      Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim isRateDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate, firstDateInQuarter, lastDateInQuarter)
      Dim isConcDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, firstDateInQuarter, lastDateInQuarter)

      ' With neither a rate nor a concentration method there is nothing to substitute, and the
      ' result is True.
      If Not isRateDefined AndAlso Not isConcDefined Then
        Return success
      End If

      ' The primary bypass test is the same one used in step 1, so both steps choose the same
      ' keys.
      Dim isNOxPBDefined As Boolean = (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) IsNot Nothing) OrElse (usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInQuarter) IsNot Nothing)
      ' Get all the raw and report HourlyData needed for prep, and do basic validation
      Dim rawKDMain As New RawKeysAndDPAs
      Dim repKD As New ReportKeysAndDPAs
      ' Raw data is still needed for the add-on control status used in substitution.
      success = success And rawKDMain.Setup(mp, usp, firstDateInQuarter, rawHourlyData, usePBData)
      ' In step 2, Setup looks up the arrays saved by step 1 and fails only if a PMA array already
      ' exists.
      success = success And repKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS, isNOxPBDefined, usePBData)

      ' A bypass pass whose step 1 saved nothing, because no bypass system or no operating time
      ' existed, has no MODC array and is skipped.
      If usePBData AndAlso repKD.dpaNOxppmMODC Is Nothing Then
        Return success
      End If

      If success Then
        ' No operating hours means no PMA and no substitution.
        If Not repKD.dpaUnitTime.IsAnyValueNonZero() Then
          Return success
        End If
        ' The PMA array is created fresh and rounded to one decimal. It is saved below even when
        ' only the MODC 46 path runs.
        repKD.dpaNOxppmPMA = New DPANumeric(Of TermiteDecimal)("BEM-0318", repKD.dpaUnitTime.BeginDate, repKD.keyNOxppmPMA)
        repKD.dpaNOxppmPMA.RoundingDigits = 1
        ' When a concentration method exists, full substitution runs. Otherwise the rate-only case
        ' can only mark hours with MODC 46, and the check at the top guarantees a rate method in
        ' that case.
        If isConcDefined Then
          ' Actually run the calculations and substitute data
          success = success And Prepare2PMAAndSubstituteData(mp, usp, rawKDMain, repKD, history, usePBData)
        Else
          ' Routine only checks for MODC 46 on the NOx concentration MODC, so no need to call if we don't have NOxppm data yet the NOx rate is defined.
          If repKD.dpaNOxppmMODC IsNot Nothing Then
            ' Run function to assign MODC 46 if missing data hours
            success = success And Prepare2AssignMODC46ForMissingDataHours(mp, usp, reportHourlyData, repKD, repKD.dpaNOxppmMODC, usePBData)
          End If
        End If

        ' Save the results in the report DPADictionary.
        repKD.SaveNewReportDPAs()
      End If

      ' Saving happens only inside the success branch, so a failed setup adds no PMA array.
      Return success
    End Function

    ''' <summary>
    ''' Finds the first missing hour, clamps it to the MDP start date, selects the NOx CEM
    ''' monitoring method, and when its substitute data code is CEM, delegates PMA calculation and
    ''' substitution to the standard routine.
    ''' </summary>
    Private Shared Function Prepare2PMAAndSubstituteData(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal rawKDMain As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs, ByVal history As HistoryData, ByVal usePBData As Boolean) As Boolean
      Dim success As Boolean = True

      ' If no hour is missing, firstMissingHour stays False and firstMissingTime keeps the default
      ' Date value, the earliest possible date.
      Dim firstMissingHour As Boolean
      Dim firstMissingTime As Date
      Dim quarterBeginDT As Date = reportKD.dpaUnitTime.BeginDate
      Dim quarterEndDT As Date = reportKD.dpaUnitTime.EndDate
      Dim mdp_BeginDT As Date
      Dim extrapMethod As MonitoringMethodData
      Dim extrapMethod_SubstDataCode As SubstituteDataCodeType

      ' Find the first hour with missing NOx ppm data
      For i As Integer = 0 To reportKD.dpaNOxppmMODC.Count - 1
        If reportKD.IsOpHour(i) Then
          Dim noxppmMODC As TermiteDecimal = reportKD.dpaNOxppmMODC.GetValue_Decimal(i)
          ' A null MODC reads as 0 here, so it never counts as missing.
          If noxppmMODC.ValueOrZero = MODCFunctions.MODCEnum.Invalid99 Then
            firstMissingHour = True
            firstMissingTime = reportKD.dpaNOxppmMODC.TimestampForIndex(i)
            Exit For
          End If
        End If
      Next

      ' Check MDP begin datehour
      ' case 5734 - Alert user if multiple MDPs are present.
      With usp.MDPStartDates_().NOxConc
        mdp_BeginDT = .EarliestDate
        If .Count <> 1 Then
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0319", "Software is not prepared to handle multiple MDP start dates. May not calculate PMA correctly for NOx concentration. May not substitute missing NOx concentration data correctly.", New String() {"Key=" & reportKD.dpaNOxppmMODC.Key})
          success = False
        End If
      End With

      ' Example: with an MDP start on day 10 and the first missing hour on day 3, substitution
      ' starts from day 10. When nothing is missing, the inner test skips the change.
      If mdp_BeginDT > firstMissingTime Then
        If firstMissingHour Then
          MessageRaising.RaiseMessage(SeverityLevel.Important, UserDisplayLevel.UserError, "BEM-0320", String.Format("Cannot substitute missing NOx concentration data prior to the MDP start date ({0}). However, the first hour of missing data is {1}. No data prior to the MDP start date will be substituted.", mdp_BeginDT.ToString, firstMissingTime.ToString), New String() {"Key=" & reportKD.dpaNOxppmValueAdj.Key})
          ' Move the first missing time up to the MDP start date.
          firstMissingTime = mdp_BeginDT
        End If
      End If

      ' Look up the monitoring method for NOx mass, and if there are two,
      ' warn that only the first is used.
      extrapMethod = Nothing
      ' A method matches when it is a NOx CEM method overlapping the span from the first missing
      ' hour to the quarter's end. The first match in plan order is the one used.
      For Each mm As MonitoringMethodData In usp.MonitoringMethodData()
        If (mm.ParameterCode = MethodParameterCodeType.NOX) AndAlso (mm.MonitoringMethodCode = MethodCodeType.CEM) AndAlso (mm.BeginDateHour_ <= quarterEndDT) AndAlso (mm.EndDateHour_ >= firstMissingTime) Then
          If (extrapMethod Is Nothing) Then
            ' Save it as if all is correct.
            extrapMethod = mm
          ElseIf (firstMissingHour) Then
            ' Don't fail if no missing data to handle.
            MessageRaising.RaiseMessage(SeverityLevel.Important, "BEM-0321", String.Format("Multiple monitoring methods are defined for NOx concentration in the monitoring plan. Software is not prepared to handle multiple NOx mass emission monitoring methods in one quarter. Software will use the methodology with start date {0}, and will ignore the methodology with start date {1}. This may cause NOx concentration missing data substitution to be incorrect.", extrapMethod.BeginDateHour_, mm.BeginDateHour_))
            success = False
          End If
        End If
      Next

      extrapMethod_SubstDataCode = SubstituteDataCodeType.Unknown
      ' Without a method no substitution happens, the PMA array stays empty, and the run is marked
      ' failed.
      If extrapMethod Is Nothing Then
        MessageRaising.RaiseMessage(SeverityLevel.Important, "BEM-0322", "No NOx mass emission monitoring method is defined in the monitoring plan. Can't substitute missing NOx concentration data.")
        success = False
      Else
        ' An unset substitute data code falls back to CEM, the standard procedure, with a warning
        ' but no failure.
        If extrapMethod.SubstituteDataCode = SubstituteDataCodeType.Unknown Then
          ' No missing data procedure code is defined. Assume the standard procedure.
          extrapMethod_SubstDataCode = SubstituteDataCodeType.CEM
          MessageRaising.RaiseMessage(SeverityLevel.Important, "BEM-0323", "No substitute data code is defined for the NOx mass monitoring method in the monitoring plan. Will assume that the standard 75 MDS routines should be used to substitute missing NOx concentration data.")
        Else
          extrapMethod_SubstDataCode = extrapMethod.SubstituteDataCode
        End If
        ' CEM is the only substitute data code handled.
        If extrapMethod_SubstDataCode = SubstituteDataCodeType.CEM Then

          ' The main pass uses the raw add-on control status. The bypass pass uses an array of
          ' zeros with the same start date instead.
          Dim dpaAddOnControlStatus As IDPANumeric = rawKDMain.dpaNOxAddonControlStatus
          If usePBData Then
            dpaAddOnControlStatus = New DPANumeric(Of TermiteDecimal)("BEM-1183", quarterBeginDT, "NOxAddonControlStatus: All Zeros")
            dpaAddOnControlStatus.SetAllValues(New TermiteDecimal(0D), True)
          End If

          ' The standard routine fills the PMA array and substitutes into the adjusted-value and
          ' MODC arrays. It receives the MDP start date itself, not the clamped first missing
          ' time, plus the flag saying whether any hour is missing.
          success = success And DataSubst.PreparePMAAndSubstituteData_NOxFlow_Standard75(mp, usp, reportKD.dpaUnitTime, reportKD.dpaNOxppmPMA, reportKD.dpaNOxppmValueAdj, reportKD.dpaNOxppmMODC, dpaAddOnControlStatus, history, HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC, mdp_BeginDT, firstMissingHour)
        Else
          ' An unhandled code stops here without substitution, and the missing hours keep MODC 99.
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0324", "Can't substitute missing NOx concentration data because the specified missing data procedure is not implemented or recognized.", New String() {"SubstituteDataCode=" & FirstEnumName(extrapMethod_SubstDataCode), "Key=" & reportKD.dpaNOxppmValueAdj.Key})
          success = False
          Return success
        End If
      End If
      Return success
    End Function

    ''' <summary>
    ''' Used when only a NOx rate method exists. It changes MODC 99 hours to 46, and also changes
    ''' hours to 46 when the diluent used only for NOx rate has an MODC outside the QA, 200-percent,
    ''' 47, 48 and 992 group.
    ''' </summary>
    Private Shared Function Prepare2AssignMODC46ForMissingDataHours(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal reportHourlyData As DPADictionary, ByVal reportKD As ReportKeysAndDPAs, ByVal dpaMODC As IDPANumeric, ByVal usePBData As Boolean) As Boolean
      ' Magic numbers for 46, 47, 48, 99 and 992
      Dim success As Boolean = True
      ' Method checks use the operating-time range.
      Dim dBegin As Date = reportKD.dpaUnitTime.BeginDate
      Dim dEnd As Date = reportKD.dpaUnitTime.EndDate

      Dim nAssigned_46 As Integer = 0
      Dim nAssigned_46_Moisture As Integer = 0

      ' Reaching this routine without a rate method is an internal error, so it returns False
      ' before changing any MODC.
      If Not usp.IsMonMethodDefined_(MonMethodCategory.NOxRate, dBegin, dEnd) Then
        ' Should not be running this case
        MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-1158", "Cannot process MODC 46 without a NOx rate monitoring method.", New String() {"Key=" & dpaMODC.Key})
        Return False
      End If

      ' Assign MODC in loop.
      For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
        ' Only operating hours are examined.
        If reportKD.IsOpHour(i) Then
          ' If NOx missing data, no need to check for diluent MODC
          If Convert.ToInt32(dpaMODC.GetValue_Decimal(i).GetValueOrDefault()) = MODCFunctions.MODCEnum.Invalid99 Then
            dpaMODC.SetValue(i, 46)
            nAssigned_46 += 1
          Else

            ' Get the diluent MODC for the hour
            Dim moistMODC As MODCFunctions.MODCEnum = MODCFunctions.MODCEnum.Invalid99
            ' If the diluent array cannot be found, the hour keeps its MODC and the run fails.
            If Not GetDiluentMODCForHour(mp, usp, reportHourlyData, usePBData, dpaMODC.TimestampForIndex(i), moistMODC) Then
              success = False
            ElseIf Not (MODCFunctions.IsMODCQAor200Percent(moistMODC) OrElse moistMODC = MODCFunctions.MODCEnum.AvailableButNotUsed47 OrElse moistMODC = MODCFunctions.MODCEnum.MissingButNotUsed48 OrElse moistMODC = MODCFunctions.MODCEnum.DoNotReport_StackNotInUse992) Then
              dpaMODC.SetValue(i, 46)
              nAssigned_46_Moisture += 1
            End If
          End If
        End If
      Next

      ' Both count messages are raised even when their counts are zero.
      MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1159", String.Format("Reported NOx ppm MODC 46 for {0} hours due to invalid NOx ppm.", nAssigned_46), New String() {"Key=" & dpaMODC.Key})
      MessageRaising.RaiseMessage(SeverityLevel.Debug, "BEM-1212", String.Format("Reported NOx ppm MODC 46 for {0} hours due to invalid diluent.", nAssigned_46_Moisture), New String() {"Key=" & dpaMODC.Key})
      Return success
    End Function

    ''' <summary>
    ''' Finds the MODC for the hour from the diluent that is used only for NOx rate, checking O2 dry
    ''' first, then O2 wet, then CO2. It returns False only when such a diluent applies but its MODC
    ''' array is missing from the report data.
    ''' </summary>
    Private Shared Function GetDiluentMODCForHour(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal reportHourlyData As DPADictionary, ByVal usePBData As Boolean, ByVal tstamp As Date, ByRef diluentMODC As MODCFunctions.MODCEnum) As Boolean
      Dim success As Boolean = True
      Dim diluentMODCKey As String = Nothing
      Dim dpaDiluentMODC As IDPANumeric = Nothing
      ' 1 is the result when no single-purpose diluent applies, or when its array is missing.
      diluentMODC = 1
      Dim o2 As O2ConcUsage = usp.GetO2Usage_(tstamp)
      ' O2 dry qualifies only if it is used for NOx rate and for none of CO2 concentration, heat
      ' input or SO2 rate. The O2 wet and CO2 branches apply the same rule to their own uses.
      If o2.IsO2DryUsedForNOxRate AndAlso Not (o2.IsO2DryUsedForCO2Conc OrElse o2.IsO2DryUsedForHeatInput OrElse o2.IsO2DryUsedForSO2Rate) Then
        diluentMODCKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_MODC, Nothing)
        ' The bypass pass reads the Sys2 O2 MODC arrays. The CO2 branch has no Sys2 variant, so
        ' both passes use the same CO2 key.
        If usePBData Then
          diluentMODCKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Sys2_MODC, Nothing)
        End If
      ElseIf o2.IsO2WetUsedForNOxRate AndAlso Not (o2.IsO2WetUsedForCO2Conc OrElse o2.IsO2WetUsedForHeatInput OrElse o2.IsO2WetUsedForSO2Rate) Then
        diluentMODCKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_MODC, Nothing)
        If usePBData Then
          diluentMODCKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Sys2_MODC, Nothing)
        End If
      Else
        Dim co2 As CO2ConcUsage = usp.GetCO2Usage_(tstamp)
        If co2.IsUsedForNOxRate AndAlso Not (co2.IsUsedForCO2Mass OrElse co2.IsUsedForHeatInput OrElse co2.IsUsedForSO2Rate) Then
          diluentMODCKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.CO2Conc_MODC, Nothing)
        End If
      End If

      ' When no key was chosen, the default of 1 is kept and the result is True.
      If diluentMODCKey IsNot Nothing Then
        dpaDiluentMODC = reportHourlyData.ItemOrNothing(diluentMODCKey)
        If dpaDiluentMODC Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-1213", "Cannot find diluent MODC data; cannot determine whether MODC 46 should be reported for NOx concentration MODC.", New String() {"Key=" & diluentMODCKey})
          success = False
        Else
          ' The MODC is read by timestamp rather than by index, so the diluent array does not need
          ' to share the operating-time array's start.
          diluentMODC = Convert.ToInt32(dpaDiluentMODC.GetValue_Decimal(tstamp).GetValueOrDefault())
        End If
      End If

      Return success
    End Function

    ' Class to store keys and DPA objects for the raw data
    Private Class RawKeysAndDPAs
      ''' <summary>
      ''' Keys are built from the ORIS code, the USP ID and a parameter. The matching dpa fields
      ''' hold the results of looking those keys up in the raw dictionary and may be Nothing.
      ''' </summary>
      Public keyNOxUnmonitoredBypassInUse As String
      Public keyVMC As String
      Public keyVMC_OtherStack As String
      Public keyCID As String
      Public keyMID As String
      Public keyBias As String
      Public keyNOxAddonControlStatus As String

      ''' <summary>
      ''' Setup fills these fields and never creates new arrays; the report routines clone or read
      ''' them.
      ''' </summary>
      Public dpaNOxUnmonitoredBypassInUse As IDPANumeric
      Public dpaVMC As IDPANumeric
      Public dpaVMC_OtherStack As IDPANumeric
      Public dpaCID As IDPA
      Public dpaMID As IDPA
      Public dpaBias As IDPANumeric
      Public dpaNOxAddonControlStatus As IDPANumeric
      ''' <summary>
      ''' Used only as a fallback MID when no NOx concentration method exists.
      ''' </summary>
      Public keyNOxRateMID As String
      Public dpaNOxRateMID As IDPA

      ''' <summary>
      ''' Builds all raw keys, swapping some for the bypass pass, looks each one up, and reports
      ''' required arrays that are missing. All checks run, so every missing item is reported in one
      ''' call.
      ''' </summary>
      Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal usePBData As Boolean) As Boolean
        Dim success As Boolean = True
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
        Dim raw_isConcDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, firstDateInQuarter, lastDateInQuarter)
        Dim raw_isRateDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate, firstDateInQuarter, lastDateInQuarter)
        Dim raw_isPrimaryBypassDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOx_PBA, firstDateInQuarter, lastDateInQuarter)
        Dim raw_isUnmonitoredBypassDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOx_UMB, firstDateInQuarter, lastDateInQuarter)

        ' Create keys
        Me.keyNOxUnmonitoredBypassInUse = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_NOxBypass, Nothing)
        ' In the main pass, keyVMC points to this stack's NOx ppm values and keyVMC_OtherStack to
        ' the other stack's.
        Me.keyVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_VMC, Nothing)
        Me.keyVMC_OtherStack = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_VMC_OtherStack, Nothing)
        Me.keyCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_CID, Nothing)
        Me.keyMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_MID, Nothing)
        Me.keyBias = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_BiasFactor, Nothing)
        Me.keyNOxAddonControlStatus = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_NOxControlStatus, Nothing)
        Me.keyNOxRateMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_MID, Nothing)

        ' The bypass pass swaps the two VMC keys, so dpaVMC holds bypass-stack data and
        ' dpaVMC_OtherStack holds main-stack data. CID switches to the Sys2 CID, while MID, bias,
        ' control status and rate MID keep their main keys.
        If usePBData Then
          Me.keyVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_VMC_OtherStack, Nothing)
          Me.keyVMC_OtherStack = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_VMC, Nothing)
          Me.keyCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_Sys2_CID, Nothing)
        End If

        ' Find the DPAs
        Me.dpaNOxUnmonitoredBypassInUse = rawHourlyData.ItemOrNothing(Me.keyNOxUnmonitoredBypassInUse)
        Me.dpaVMC = rawHourlyData.ItemOrNothing(Me.keyVMC)
        Me.dpaVMC_OtherStack = rawHourlyData.ItemOrNothing(Me.keyVMC_OtherStack)
        Me.dpaCID = rawHourlyData.ItemOrNothing(Me.keyCID)
        Me.dpaMID = rawHourlyData.ItemOrNothing(Me.keyMID)
        Me.dpaBias = rawHourlyData.ItemOrNothing(Me.keyBias)
        Me.dpaNOxAddonControlStatus = rawHourlyData.ItemOrNothing(Me.keyNOxAddonControlStatus)
        Me.dpaNOxRateMID = rawHourlyData.ItemOrNothing(Me.keyNOxRateMID)

        ' Validate required data items exist
        If (raw_isPrimaryBypassDefined OrElse raw_isUnmonitoredBypassDefined) AndAlso (Me.dpaNOxUnmonitoredBypassInUse Is Nothing) Then
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0288", "NOx bypass flag data does not exist. Can't prepare NOx concentration data.", New String() {"Key=" & Me.keyNOxUnmonitoredBypassInUse})
          success = False
        End If
        ' VMC, CID, MID and bias are required only in the main pass; the bypass pass tolerates
        ' their absence.
        If (Me.dpaVMC Is Nothing) AndAlso Not usePBData Then
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0289", "NOx ppm VMC data does not exist.", New String() {"Key=" & Me.keyVMC})
          success = False
        End If
        If (Me.dpaCID Is Nothing) AndAlso Not usePBData Then
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0290", "NOx ppm CID data does not exist.", New String() {"Key=" & Me.keyCID})
          success = False
        End If
        ' MID and bias are required only when a concentration method exists in the quarter.
        If raw_isConcDefined AndAlso (Me.dpaMID Is Nothing) AndAlso Not usePBData Then
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0291", "NOx ppm MID data does not exist.", New String() {"Key=" & Me.keyMID})
          success = False
        End If
        If raw_isConcDefined AndAlso (Me.dpaBias Is Nothing) AndAlso Not usePBData Then
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0292", "NOx ppm bias data does not exist.", New String() {"Key=" & Me.keyBias})
          success = False
        End If

        ' Validate other keys exist if needed
        If Not raw_isConcDefined Then
          If (raw_isRateDefined) AndAlso (Me.dpaNOxRateMID Is Nothing) AndAlso Not usePBData Then
            MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0293", "NOx rate MID data does not exist.", New String() {"Key=" & Me.keyNOxRateMID})
            success = False
          End If
        End If

        ' False means at least one required raw array is missing, and the caller does no
        ' calculation.
        Return success
      End Function
    End Class

    ' Class to store keys and DPA objects for the report data
    Friend Class ReportKeysAndDPAs
      ''' <summary>
      ''' Each key names a report item for this USP. In the bypass pass the NOx ppm keys become Sys2
      ''' keys.
      ''' </summary>
      Public keyUnitTime As String
      Public keyNOxppmCID As String
      Public keyNOxppmMID As String
      Public keyNOxppmPMA As String
      Public keyNOxppmBias As String
      Public keyNOxppmValue As String
      Public keyNOxppmValueAdj As String
      Public keyNOxppmMODC As String
      Public keyNOxppmStackType As String

      ''' <summary>
      ''' Operating time per hour. It drives IsOpHour, the loop bounds and the start date of every
      ''' new array.
      ''' </summary>
      Public dpaUnitTime As IDPANumeric
      Public dpaNOxppmCID As IDPA
      Public dpaNOxppmMID As IDPA
      Public dpaNOxppmPMA As IDPANumeric
      Public dpaNOxppmBias As IDPANumeric
      Public dpaNOxppmValue As IDPANumeric
      Public dpaNOxppmValueAdj As IDPANumeric
      Public dpaNOxppmMODC As IDPANumeric
      Public dpaNOxppmStackType As IDPA

      Public keyNOxRateMODC As String
      Public dpaNOxRateMODC As IDPANumeric
      ''' <summary>
      ''' Per-hour high-scale and low-scale NOx span records. They are loaded only before step 4 and
      ''' supply the ranges and MPC.
      ''' </summary>
      Public dpaMonSpanNOxH As DPA(Of Breeze.XmlMonPlan.MonitoringSpanData)
      Public dpaMonSpanNOxL As DPA(Of Breeze.XmlMonPlan.MonitoringSpanData)

      ''' <summary>
      ''' The dictionary that SaveNewReportDPAs adds to, and the step that decides which checks and
      ''' saves apply.
      ''' </summary>
      Private mReportHourlyData As DPADictionary
      Private mStepNumber As KDStep

      ''' <summary>
      ''' An hour operates when its operating time is above 0; a null value counts as 0 and so as
      ''' not operating. As the default property, reportKD(i) gives the same result.
      ''' </summary>
      Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
        Get
          Return Me.dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0
        End Get
      End Property

      ''' <summary>
      ''' Get key names and DPAs based on the input reportHourlyData Dictionary
      ''' for the specified processing step.
      ''' </summary>
      ''' <remarks></remarks>
      Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDStep, ByVal isNOxPBDefined As Boolean, ByVal usePBData As Boolean) As Boolean
        ' Builds the report keys for this pass, looks up existing arrays, checks which arrays must
        ' not already exist for the given step, and loads the span arrays or the NOx rate MODC as
        ' the step requires.
        Dim success As Boolean = True
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
        ' Kept for SaveNewReportDPAs, which adds to the same dictionary later.
        Me.mReportHourlyData = reportHourlyData
        Me.mStepNumber = stepNumber
        Dim report_isRateDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate, firstDateInQuarter, lastDateInQuarter)
        Dim report_isConcDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, firstDateInQuarter, lastDateInQuarter)

        ' Create the keys
        Me.keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)

        ' Main-pass keys; the bypass pass overwrites all of them below with Sys2 keys.
        Me.keyNOxppmCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_CID, Nothing)
        Me.keyNOxppmMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_MID, Nothing)
        Me.keyNOxppmPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_PMA, Nothing)
        Me.keyNOxppmBias = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Bias, Nothing)
        Me.keyNOxppmValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Value, Nothing)
        Me.keyNOxppmValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_ValueAdj, Nothing)
        Me.keyNOxppmMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_MODC, Nothing)
        ' Without a bypass system the stack-type key stays Nothing in the main pass, and no
        ' stack-type array is looked up or created.
        If isNOxPBDefined Then
          Me.keyNOxppmStackType = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_StackType, Nothing)
        End If
        ' The bypass pass always gets a Sys2 stack-type key, because callers reach it only when a
        ' bypass system exists.
        If usePBData Then
          Me.keyNOxppmCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_CID, Nothing)
          Me.keyNOxppmMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_MID, Nothing)
          Me.keyNOxppmPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_PMA, Nothing)
          Me.keyNOxppmBias = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_Bias, Nothing)
          Me.keyNOxppmValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_Value, Nothing)
          Me.keyNOxppmValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_ValueAdj, Nothing)
          Me.keyNOxppmMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_MODC, Nothing)
          Me.keyNOxppmStackType = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_Sys2_StackType, Nothing)
        End If
        ' Get the existing report DPAs
        Me.dpaUnitTime = reportHourlyData.ItemOrNothing(Me.keyUnitTime)
        ' Missing operating time fails setup. Callers check the result before using dpaUnitTime.
        If (Me.dpaUnitTime Is Nothing) Then
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0294", "Unit/stack op time data is missing. Can't prepare NOx concentration data.", New String() {"Key=" & Me.keyUnitTime})
          success = False
        End If
        Me.dpaNOxppmCID = reportHourlyData.ItemOrNothing(Me.keyNOxppmCID)
        Me.dpaNOxppmMID = reportHourlyData.ItemOrNothing(Me.keyNOxppmMID)
        Me.dpaNOxppmPMA = reportHourlyData.ItemOrNothing(Me.keyNOxppmPMA)
        Me.dpaNOxppmBias = reportHourlyData.ItemOrNothing(Me.keyNOxppmBias)
        Me.dpaNOxppmValue = reportHourlyData.ItemOrNothing(Me.keyNOxppmValue)
        Me.dpaNOxppmValueAdj = reportHourlyData.ItemOrNothing(Me.keyNOxppmValueAdj)
        Me.dpaNOxppmMODC = reportHourlyData.ItemOrNothing(Me.keyNOxppmMODC)
        If isNOxPBDefined Then
          Me.dpaNOxppmStackType = reportHourlyData.ItemOrNothing(Me.keyNOxppmStackType)
        End If

        ' Check existing data:
        If stepNumber = KDStep.Step1_PreMDS Then
          ' In step 1 none of these arrays may exist yet; finding one means step 1 already ran for
          ' this USP and pass.
          If dpaNOxppmCID IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0295", "NOx concentration CID data has already been prepared.", New String() {"Key=" & Me.keyNOxppmCID})
            success = False
          End If
          If dpaNOxppmMID IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0296", "NOx concentration MID data has already been prepared.", New String() {"Key=" & Me.keyNOxppmMID})
            success = False
          End If
          If dpaNOxppmBias IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0298", "NOx concentration bias data has already been prepared.", New String() {"Key=" & Me.keyNOxppmBias})
            success = False
          End If
          If dpaNOxppmValue IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0299", "NOx concentration ppm data has already been prepared.", New String() {"Key=" & Me.keyNOxppmValue})
            success = False
          End If
          If dpaNOxppmValueAdj IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0300", "NOx concentration bias-adjusted ppm data has already been prepared.", New String() {"Key=" & Me.keyNOxppmValueAdj})
            success = False
          End If
          If dpaNOxppmMODC IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0301", "NOx concentration MODC data has already been prepared.", New String() {"Key=" & Me.keyNOxppmMODC})
            success = False
          End If
          If isNOxPBDefined AndAlso (dpaNOxppmStackType IsNot Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-1234", "NOx concentration stack type data has already been prepared.", New String() {"Key=" & Me.keyNOxppmStackType})
            success = False
          End If
        End If

        ' HACK: Yes this is the easiest way to say when to create these DPAs.
        If CInt(stepNumber) <= CInt(KDStep.Step2_MDS) AndAlso Not Me.dpaNOxppmPMA Is Nothing Then
          ' A PMA array may not exist during step 1 or step 2, because step 2 creates it.
          MessageRaising.RaiseMessage(SeverityLevel.SoftwareException, "BEM-0297", "NOx concentration PMA data has already been prepared.", New String() {"Key=" & Me.keyNOxppmPMA})
          success = False
        End If

        ' Get the high and low range span DPAs
        If CInt(stepNumber) < CInt(KDStep.Step4_RecordPrep) Then
          ' Span arrays cover the quarter. They are loaded for every step numbered below
          ' Step4_RecordPrep.
          Me.dpaMonSpanNOxH = usp.GetMonitoringSpanDPAForQuarter_(firstDateInQuarter, SpanComponentTypeCodeType.NOx, SpanScaleCodeType.High)
          Me.dpaMonSpanNOxL = usp.GetMonitoringSpanDPAForQuarter_(firstDateInQuarter, SpanComponentTypeCodeType.NOx, SpanScaleCodeType.Low)
        End If
        If stepNumber = KDStep.Step4_RecordPrep Then
          ' Need NOx rate MODC to check for completeness, not to place on data values
          Me.keyNOxRateMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_MODC, Nothing)
          ' This array may be Nothing; no check is made here.
          Me.dpaNOxRateMODC = reportHourlyData.ItemOrNothing(Me.keyNOxRateMODC)
        End If
        Return success
      End Function

      ''' <summary>
      ''' Create the stack type DPA in step 1 if a NOx primary bypass system is defined.
      ''' </summary>
      ''' <param name="isNOxPBDefined"></param>
      Public Sub InitDPAs(ByVal isNOxPBDefined As Boolean)
        ' Only step 1 creates arrays here. The stack-type array is created only when a bypass
        ' system exists, using the main or Sys2 key chosen in Setup.
        If mStepNumber = KDStep.Step1_PreMDS Then
          If isNOxPBDefined Then
            dpaNOxppmStackType = New DPA(Of String)("BEM-1297", dpaUnitTime.BeginDate, keyNOxppmStackType)
          End If
        End If
      End Sub

      ''' <summary>
      ''' Save new DPAs to data dictionary.
      ''' </summary>
      ''' <remarks></remarks>
      Public Sub SaveNewReportDPAs()
        ' In step 1 every created array is added. Callers save only after a successful Setup,
        ' whose step-1 checks showed that none of these keys existed yet.
        If mStepNumber = KDStep.Step1_PreMDS Then
          If (Me.dpaNOxppmCID IsNot Nothing) Then mReportHourlyData.Add(Me.dpaNOxppmCID.Key, Me.dpaNOxppmCID)
          If (Me.dpaNOxppmMID IsNot Nothing) Then mReportHourlyData.Add(Me.dpaNOxppmMID.Key, Me.dpaNOxppmMID)
          If (Me.dpaNOxppmBias IsNot Nothing) Then mReportHourlyData.Add(Me.dpaNOxppmBias.Key, Me.dpaNOxppmBias)
          If (Me.dpaNOxppmValue IsNot Nothing) Then mReportHourlyData.Add(Me.dpaNOxppmValue.Key, Me.dpaNOxppmValue)
          If (Me.dpaNOxppmValueAdj IsNot Nothing) Then mReportHourlyData.Add(Me.dpaNOxppmValueAdj.Key, Me.dpaNOxppmValueAdj)
          If (Me.dpaNOxppmMODC IsNot Nothing) Then mReportHourlyData.Add(Me.dpaNOxppmMODC.Key, Me.dpaNOxppmMODC)
          If (Me.dpaNOxppmStackType IsNot Nothing) Then mReportHourlyData.Add(Me.dpaNOxppmStackType.Key, Me.dpaNOxppmStackType)
        End If
        ' In step 2 only the PMA array is new. The other step-2 arrays were looked up from this
        ' dictionary rather than created.
        If mStepNumber = KDStep.Step2_MDS Then
          If (Me.dpaNOxppmPMA IsNot Nothing) Then mReportHourlyData.Add(Me.dpaNOxppmPMA.Key, Me.dpaNOxppmPMA)
        End If
      End Sub
    End Class
  End Class
End Namespace
