' Prepares hourly SO2 concentration data for each unit, stack or pipe in a monitoring plan, in two
' passes that run at different processing steps. PrepareData1 reads raw hourly arrays through
' RawKeysAndDPAs and builds the reported value, bias, bias-adjusted value and MODC arrays in a
' ReportKeysAndDPAs, then adds them to the report dictionary. PrepareData2 reloads those arrays
' from the report dictionary, creates the PMA array and passes everything to the standard
' missing-data substitution routine. Both passes use the helpers in the same order: Setup resolves
' keys and arrays and raises messages for problems, the preparation routines fill or edit the
' arrays, and SaveNewReportDPAs stores only the arrays the current step created. Success flags are
' combined with And rather than AndAlso, so later units and routines still run and raise their
' messages after an earlier failure.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.ArrayRoutines
Imports Lantarel.Common.General.MCFunctions
Imports Lantarel.Common.General.CalendarRoutines
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.General.MODCFunctions
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
''' <summary>
''' Holds only shared members and nested helper classes. The private constructor keeps callers from
''' creating instances.
''' </summary>
Public Class SO2Conc

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gathers the keys and arrays this file reads from the raw hourly dictionary for one unit,
    ''' stack or pipe. Setup must run first. The default property lets callers write rawKD(i) to ask
    ''' whether formula F-23 applies to hour i.
    ''' </summary>
    Private Class RawKeysAndDPAs
        Public keySO2Bypass As String
        Public keyVMC As String
        Public keyCID As String
        Public keyMID As String
        Public keyBias As String
        Public keyVLSFuel As String
        ''' <summary>
        ''' Maps a fuel code string to the raw item name of that fuel's usage-time array. It holds
        ''' one entry per fuel code that has an SO2 MEC default overlapping the quarter.
        ''' </summary>
        Public keysSO2RateF23Time As New Dictionary(Of String, String)
        Public keySO2RateCEMTime As String
        Public keySO2AddonControlStatus As String

        Public dpaSO2Bypass As IDPANumeric
        Public dpaVMC As IDPANumeric
        Public dpaCID As IDPA
        Public dpaMID As IDPA
        Public dpaBias As IDPANumeric
        Public dpaVLSFuel As IDPANumeric
        ''' <summary>
        ''' Uses the same fuel-code keys as keysSO2RateF23Time. A value is Nothing when the raw
        ''' dictionary has no array for that fuel.
        ''' </summary>
        Public dpasSO2RateF23Time As New Dictionary(Of String, IDPANumeric)
        Public dpaSO2RateCEMTime As IDPANumeric
        Public dpaSO2AddonControlStatus As IDPANumeric

        ''' <summary>
        ''' Builds every raw item name from the ORIS code and the unit ID, looks each array up, and
        ''' returns False after raising one message per required array that is missing. Method
        ''' categories are tested over the whole quarter, from its first date to its last date-time.
        ''' </summary>
        Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary) As Boolean
            Dim isOK As Boolean = True
            Dim lastDateInQuarter As Date = GetLastDateTimeInQuarter(firstDateInQuarter)
            ' The bypass flag is required if any one of the manual, sorbent-trap or LME
            ' SO2-ppm-and-flow method categories is defined at any time in the quarter.
            Dim bypassFlagNeeded As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.SO2_MANUAL_Methods, firstDateInQuarter, lastDateInQuarter) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2_SORBTRAP_Methods, firstDateInQuarter, lastDateInQuarter) OrElse usp.IsMonMethodDefined_(MonMethodCategory.LMEImplicitReporting_SO2ppm_Flow, firstDateInQuarter, lastDateInQuarter)
            ' The F-23 usage-time arrays are collected only for the quarterly SO2 MEC mass-rate
            ' category. The annual category only causes the SO2 CEM usage-time key to be set.
            Dim f23NeededForCalcs As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC, firstDateInQuarter, lastDateInQuarter)
            Dim f23NeededForCalcs_annual As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC_Annual, firstDateInQuarter, lastDateInQuarter)

            keySO2Bypass = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_SO2Bypass, Nothing)
            keyVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_VMC, Nothing)
            keyCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_CID, Nothing)
            keyMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_MID, Nothing)
            keyBias = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_Bias, Nothing)
            keyVLSFuel = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_VLSFuelTime, Nothing)
            keySO2AddonControlStatus = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_SO2ControlStatus, Nothing)
            ' For each SO2 default with an MEC purpose whose date range overlaps the quarter,
            ' records a key for its fuel. Overlap means the default ends on or after the quarter
            ' start and begins on or before the quarter's last hour.
            If f23NeededForCalcs Then
                For Each mdata As MonitoringDefaultData In usp.MonitoringDefaultData
                    If mdata.ParameterCode = DefaultParameterCodeType.SO2 AndAlso mdata.DefaultPurposeCode = DefaultPurposeCodeType.MEC AndAlso mdata.EndDateHour_ >= firstDateInQuarter AndAlso mdata.BeginDateHour_ <= lastDateInQuarter Then
                        Dim key As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2RateF23_Time, mdata.FuelCode.ToString)
                        ' Two SO2 MEC defaults for the same fuel code that overlap the quarter
                        ' share one key.
                        If Not keysSO2RateF23Time.ContainsKey(mdata.FuelCode.ToString) Then
                            keysSO2RateF23Time.Add(mdata.FuelCode.ToString, key)
                        End If
                    End If
                Next
                ' Either F-23 category sets the CEM usage-time key. If neither is defined,
                ' keySO2RateCEMTime stays Nothing.
                keySO2RateCEMTime = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2RateCEM_Time, Nothing)
            End If
            If f23NeededForCalcs_annual Then
                keySO2RateCEMTime = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2RateCEM_Time, Nothing)
            End If

            ' Each lookup stores Nothing when the key is absent. The checks below turn the
            ' required missing arrays into messages, and optional arrays are left as Nothing.
            dpaSO2Bypass = rawHourlyData.ItemOrNothing(keySO2Bypass)
            dpaVMC = rawHourlyData.ItemOrNothing(keyVMC)
            dpaCID = rawHourlyData.ItemOrNothing(keyCID)
            dpaMID = rawHourlyData.ItemOrNothing(keyMID)
            dpaBias = rawHourlyData.ItemOrNothing(keyBias)
            dpaVLSFuel = rawHourlyData.ItemOrNothing(keyVLSFuel)
            ' Adds one array per recorded fuel, even when the lookup found nothing. The F-23 check
            ' below can then name each fuel whose usage time is missing.
            For Each fuelCode As String In keysSO2RateF23Time.Keys
                Dim key As String = keysSO2RateF23Time.Item(fuelCode)
                Dim dpa As IDPANumeric = rawHourlyData.ItemOrNothing(key)
                dpasSO2RateF23Time.Add(fuelCode, dpa)
            Next
            dpaSO2RateCEMTime = rawHourlyData.ItemOrNothing(keySO2RateCEMTime)
            dpaSO2AddonControlStatus = rawHourlyData.ItemOrNothing(keySO2AddonControlStatus)

            ' The bypass flag is required under these method categories. Otherwise a missing flag
            ' is allowed, and Prepare1SO2ppm_UnmonitoredBypassHours then does nothing.
            If bypassFlagNeeded Then
                If dpaSO2Bypass Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0535", "SO2 bypass flag data does not exist. Can't prepare SO2 concentration data.", "Key=" & keySO2Bypass)
                    isOK = False
                End If
            End If
            ' The VMC, CID, MID and bias arrays are required under every method, unlike the bypass
            ' and VLS fuel arrays.
            If dpaVMC Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0536", "SO2 ppm VMC data does not exist. Can't prepare SO2 concentration data.", "Key=" & keyVMC)
                isOK = False
            End If
            If dpaCID Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0537", "SO2 ppm CID data does not exist. Can't prepare SO2 concentration data.", "Key=" & keyCID)
                isOK = False
            End If
            If dpaMID Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0538", "SO2 ppm concentration MID data does not exist. Can't prepare SO2 concentration data.", "Key=" & keyMID)
                isOK = False
            End If
            If dpaBias Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0539", "SO2 ppm bias data does not exist. Can't prepare SO2 concentration data.", "Key=" & keyBias)
                isOK = False
            End If
            ' Missing F-23 fuel times and a missing CEM usage time are raised only as warnings,
            ' but each one still makes Setup return False. The caller then skips preparation for
            ' this unit.
            If f23NeededForCalcs Then
                For Each fuelCode As String In dpasSO2RateF23Time.Keys
                    If dpasSO2RateF23Time.Item(fuelCode) Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0897", "Fuel usage time does not exist for fuel '" & fuelCode & "' (F-23 is used to determine SO2 emissions from this fuel). Can't prepare SO2 concentration data.", "Key=" & keysSO2RateF23Time.Item(fuelCode))
                        isOK = False
                    End If
                Next
                If f23NeededForCalcs AndAlso dpaSO2RateCEMTime Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0898", "F-23 is used to determine SO2 emissions for some fuels, and SO2 CEM is used for other fuels. Usage time is missing for non-F-23 fuels. Can't prepare SO2 concentration data.", "Key=" & keySO2RateCEMTime)
                    isOK = False
                End If
            End If

            Return isOK
        End Function

        ''' <summary>
        ''' Returns True for hour index only when F-23 fuel arrays exist, the CEM usage time for the
        ''' hour is null or zero, and at least one fuel's F-23 usage time is nonzero. For example,
        ''' CEM time 0 and fuel time 0.5 gives True, while CEM time 0.25 and fuel time 0.5 gives
        ''' False. Callers reach it after a successful Setup, so no fuel entry is Nothing whenever
        ''' the quarterly F-23 category is defined.
        ''' </summary>
        Default Public ReadOnly Property UseF23ForHour(ByVal index As Integer) As Boolean
            Get

                If dpasSO2RateF23Time IsNot Nothing AndAlso dpasSO2RateF23Time.Count > 0 Then
                    ' Any CEM usage during the hour makes the hour a CEM hour, even if F-23 fuels
                    ' were also burned.
                    If dpaSO2RateCEMTime IsNot Nothing Then
                        Dim val As TermiteDecimal = dpaSO2RateCEMTime.GetValue_Decimal(index)
                        If val.ValueOrZero <> 0 Then
                            Return False
                        End If
                    End If
                    For Each dpa As IDPANumeric In dpasSO2RateF23Time.Values
                        Dim val As TermiteDecimal = dpa.GetValue_Decimal(index)
                        If val.ValueOrZero <> 0 Then
                            Return True
                        End If
                    Next
                End If
                Return False
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Gathers the keys and arrays this file reads from, or adds to, the report hourly dictionary
    ''' for one unit, stack or pipe. Setup records the dictionary and step so that SaveNewReportDPAs
    ''' can later add exactly the arrays this step created. The default property lets callers write
    ''' reportKD(i) to test whether hour i is an operating hour.
    ''' </summary>
    Friend Class ReportKeysAndDPAs
        Public keyUnitTime As String
        Public keyCID As String
        Public keyMID As String
        Public keyPMA As String
        Public keyBias As String
        Public keyValue As String
        Public keyValueAdj As String
        Public keyMODC As String
        Public keyF23Used As String

        Public dpaUnitTime As IDPANumeric
        Public dpaCID As IDPA
        Public dpaMID As IDPA
        Public dpaPMA As IDPANumeric
        Public dpaBias As IDPANumeric
        Public dpaValue As IDPANumeric
        Public dpaValueAdj As IDPANumeric
        Public dpaMODC As IDPANumeric
        Public dpaF23Used As IDPANumeric
        ''' <summary>
        ''' Per-hour high and low SO2 monitoring spans for the quarter. They are loaded only for
        ''' steps before record preparation, where the MODC range checks and bypass MPC need them.
        ''' </summary>
        Public dpaMonSpanSO2H As DPA(Of MonitoringSpanData)
        Public dpaMonSpanSO2L As DPA(Of MonitoringSpanData)

        ''' <summary>
        ''' Set by Setup and used only by SaveNewReportDPAs. They decide which arrays are added and
        ''' into which dictionary.
        ''' </summary>
        Private mReportHourlyData As DPADictionary
        Private mStepNumber As KDStep

        ''' <summary>
        ''' An hour counts as operating when its unit or stack operating time is greater than zero.
        ''' A null time reads as zero, so it counts as not operating. A time of 0.25 counts, and 0
        ''' does not.
        ''' </summary>
        Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
            Get
                Return dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0
            End Get
        End Property

        ''' <summary>
        ''' Reads the reported F-23-used flag. A missing flag array means F-23 is not used in any
        ''' hour.
        ''' </summary>
        Public ReadOnly Property UseF23ForHour(ByVal index As Integer) As Boolean
            Get
                If dpaF23Used IsNot Nothing Then
                    Return dpaF23Used.GetValue_Decimal(index).ValueOrZero <> 0
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Resolves every report key, looks up whatever arrays the report dictionary already holds,
        ''' and rejects a step whose outputs already exist. The comparisons between KDStep values
        ''' rely on the enum's declared order, with Step1_PreMDS before Step2_MDS before
        ''' Step4_RecordPrep.
        ''' </summary>
        Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDStep) As Boolean
            Dim isOK As Boolean = True
            Dim lastDateInQuarter As Date = GetLastDateTimeInQuarter(firstDateInQuarter)
            Dim mecAndCemMethodsDefined As Boolean

            mReportHourlyData = reportHourlyData
            mStepNumber = stepNumber

            keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
            keyCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_CID, Nothing)
            keyMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_MID, Nothing)
            keyPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_PMA, Nothing)
            keyBias = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_Bias, Nothing)
            keyValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_Value, Nothing)
            keyValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_ValueAdj, Nothing)
            keyMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2ppm_MODC, Nothing)
            keyF23Used = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.SO2Mass_F23Used, Nothing)

            dpaUnitTime = reportHourlyData.ItemOrNothing(keyUnitTime)
            ' The operating-time array is required at every step, because every preparation loop
            ' uses it for hour count, begin date and timestamps.
            If dpaUnitTime Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0542", "Unit/stack op time data is missing. Can't prepare SO2 concentration data.", "Key=" & keyUnitTime)
                isOK = False
            End If

            dpaCID = reportHourlyData.ItemOrNothing(keyCID)
            dpaMID = reportHourlyData.ItemOrNothing(keyMID)
            dpaPMA = reportHourlyData.ItemOrNothing(keyPMA)
            dpaBias = reportHourlyData.ItemOrNothing(keyBias)
            dpaValue = reportHourlyData.ItemOrNothing(keyValue)
            dpaValueAdj = reportHourlyData.ItemOrNothing(keyValueAdj)
            dpaMODC = reportHourlyData.ItemOrNothing(keyMODC)
            dpaF23Used = reportHourlyData.ItemOrNothing(keyF23Used)

            ' Step 1 creates CID, MID, bias, value, adjusted value and MODC. If any of them is
            ' already in the dictionary, this step has already run for the quarter, so Setup fails
            ' rather than overwrite it.
            If stepNumber = KDStep.Step1_PreMDS Then
                If dpaCID IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0543", "SO2 concentration CID data has already been prepared.", "Key=" & keyCID)
                    isOK = False
                End If
                If dpaMID IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0544", "SO2 concentration MID data has already been prepared.", "Key=" & keyMID)
                    isOK = False
                End If
                If dpaBias IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0545", "SO2 concentration bias data has already been prepared.", "Key=" & keyBias)
                    isOK = False
                End If
                If dpaValue IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0546", "SO2 concentration ppm data has already been prepared.", "Key=" & keyValue)
                    isOK = False
                End If
                If dpaValueAdj IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0547", "SO2 concentration bias-adjusted ppm data has already been prepared.", "Key=" & keyValueAdj)
                    isOK = False
                End If
                If dpaMODC IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0548", "SO2 concentration MODC data has already been prepared.", "Key=" & keyMODC)
                    isOK = False
                End If
            End If

            ' PMA is created in step 2. Its presence before or during step 2 means the MDS pass
            ' has already run.
            If stepNumber <= KDStep.Step2_MDS Then
                If dpaPMA IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0549", "SO2 concentration PMA data has already been prepared.", "Key=" & keyPMA)
                    isOK = False
                End If
            End If

            ' Span arrays are taken for the quarter starting at firstDateInQuarter. They stay
            ' Nothing at record preparation and later steps.
            If stepNumber < KDStep.Step4_RecordPrep Then
                dpaMonSpanSO2H = usp.GetMonitoringSpanDPAForQuarter_(firstDateInQuarter, SpanComponentTypeCodeType.SO2, SpanScaleCodeType.High)
                dpaMonSpanSO2L = usp.GetMonitoringSpanDPAForQuarter_(firstDateInQuarter, SpanComponentTypeCodeType.SO2, SpanScaleCodeType.Low)
            End If

            ' At record preparation, a unit that uses both the MEC and the CEM SO2 mass-rate
            ' methods in the quarter must carry the F-23-used flag. That flag is the only way to
            ' tell which method applies to each hour.
            If stepNumber = KDStep.Step4_RecordPrep Then
                mecAndCemMethodsDefined = usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC_AND_SO2PmassRateCEM, firstDateInQuarter, lastDateInQuarter)
            End If

            If stepNumber = KDStep.Step4_RecordPrep AndAlso mecAndCemMethodsDefined Then
                If dpaF23Used Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0855", "Can't determine when formula F-23 should be used, and when SO2 CEMS should be used. Usage flag is missing.", "Key=" & keyF23Used)
                    isOK = False
                End If
            End If

            Return isOK
        End Function

        ''' <summary>
        ''' Adds the arrays created by the current step to the report dictionary given to Setup.
        ''' Setup already refused step 1 if any of the six step-1 arrays existed, and refused step 2
        ''' if PMA existed. Arrays that were only edited in place are not added again.
        ''' </summary>
        Public Sub SaveNewReportDPAs()
            If mStepNumber = KDStep.Step1_PreMDS Then
                If dpaCID IsNot Nothing Then
                    mReportHourlyData.Add(dpaCID.Key, dpaCID)
                End If
                If dpaMID IsNot Nothing Then
                    mReportHourlyData.Add(dpaMID.Key, dpaMID)
                End If
                If dpaBias IsNot Nothing Then
                    mReportHourlyData.Add(dpaBias.Key, dpaBias)
                End If
                If dpaValue IsNot Nothing Then
                    mReportHourlyData.Add(dpaValue.Key, dpaValue)
                End If
                If dpaValueAdj IsNot Nothing Then
                    mReportHourlyData.Add(dpaValueAdj.Key, dpaValueAdj)
                End If
                If dpaMODC IsNot Nothing Then
                    mReportHourlyData.Add(dpaMODC.Key, dpaMODC)
                End If
                ' The F-23-used array is normally loaded from this same dictionary, so it is added
                ' only when its key is not there yet.
                If dpaF23Used IsNot Nothing AndAlso Not mReportHourlyData.ContainsKey(dpaF23Used.Key) Then
                    mReportHourlyData.Add(dpaF23Used.Key, dpaF23Used)
                End If
            End If

            If mStepNumber = KDStep.Step2_MDS Then
                If dpaPMA IsNot Nothing Then
                    mReportHourlyData.Add(dpaPMA.Key, dpaPMA)
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Runs the first pass for every unit, stack or pipe in the plan. The And keeps the loop going
    ''' after a failure, so every unit is prepared and reports its messages.
    ''' </summary>
    Public Shared Function PrepareData1(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
        Dim isOK As Boolean = True
        Dim lastDateInQuarter As Date = GetLastDateInQuarter(firstDateInQuarter)

        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            isOK = isOK And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)
        Next

        Return isOK
    End Function

    ''' <summary>
    ''' Step-1 driver for one unit. It runs only under the SO2 ppm with CO2 and flow methods (F-1 or
    ''' measured F-2) or the combined MEC-and-CEM method. The order of calls matters: values and
    ''' MODCs must exist before bypass hours overwrite them, and saving comes last.
    ''' </summary>
    Private Shared Function PrepareData1_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
        Dim isOK As Boolean = True
        Dim lastDateInQuarter As Date = GetLastDateTimeInQuarter(firstDateInQuarter)
        Dim method205, method211, method208 As Boolean
        Dim rawKD As RawKeysAndDPAs
        Dim reportKD As ReportKeysAndDPAs

        method205 = usp.IsMonMethodDefined_(MonMethodCategory.SO2ppm_AND_CO2percent_AND_Flow_MeasF2, firstDateInQuarter, lastDateInQuarter) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2ppm_AND_CO2percent_AND_Flow_F1, firstDateInQuarter, lastDateInQuarter) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC_AND_SO2PmassRateCEM, firstDateInQuarter, lastDateInQuarter)
        method208 = usp.IsMonMethodDefined_(MonMethodCategory.SO2_MANUAL_Methods, firstDateInQuarter, lastDateInQuarter)
        method211 = usp.IsMonMethodDefined_(MonMethodCategory.SO2_SORBTRAP_Methods, firstDateInQuarter, lastDateInQuarter)

        If method205 Then
            rawKD = New RawKeysAndDPAs
            reportKD = New ReportKeysAndDPAs

            ' Both Setups always run, so all missing or already-prepared arrays are reported
            ' together. Preparation starts only if both succeed.
            isOK = isOK And rawKD.Setup(mp, usp, firstDateInQuarter, rawHourlyData)
            isOK = isOK And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS)

            If isOK Then

                ' If the unit never operated in the quarter, it returns success without creating
                ' or saving any report arrays.
                If Not reportKD.dpaUnitTime.IsAnyValueNonZero Then
                    Return isOK
                End If

                isOK = isOK And Prepare1SO2ppm_CIDAndMID(usp, rawKD, reportKD)
                isOK = isOK And Prepare1SO2ppm_ValueAndMODC(mp, usp, rawKD, reportKD)
                ' Bypass substitution uses the single high-span MPC and is supported only under
                ' the manual method category. A sorbent-trap method without a manual method fails
                ' with a critical message.
                If method208 Then
                    isOK = isOK And Prepare1SO2ppm_UnmonitoredBypassHours(rawKD, reportKD)
                ElseIf method211 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0550", "Software is not prepared to handle fuel-specific SO2 MPC for unmonitored bypass hours.")
                    isOK = False
                End If
                ' Saving happens even when one of the preparation routines above returned False.
                ' The arrays built so far still reach the report dictionary.
                reportKD.SaveNewReportDPAs()
            End If
        End If

        Return isOK
    End Function

    ''' <summary>
    ''' Creates report-keyed CID and MID arrays from the raw ones under the report keys. Setup has
    ''' already confirmed that both raw arrays exist.
    ''' </summary>
    Private Shared Function Prepare1SO2ppm_CIDAndMID(ByVal usp As IUnitStackPipe, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        Dim isOK As Boolean = True

        reportKD.dpaCID = rawKD.dpaCID.Clone(reportKD.keyCID)
        reportKD.dpaMID = rawKD.dpaMID.Clone(reportKD.keyMID)

        Return isOK
    End Function

    ''' <summary>
    ''' Builds the rounded reported value, the bias factor and the bias-adjusted value for each
    ''' operating hour, then fills the MODC array. Non-operating hours and F-23 hours are left unset
    ''' in the bias and adjusted arrays.
    ''' </summary>
    Private Shared Function Prepare1SO2ppm_ValueAndMODC(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        Dim isOK As Boolean = True
        Dim countNoUnAdjValue As Integer
        Dim countNoBiasFactor As Integer


        ' The reported value is the raw VMC rounded to one decimal. Later range and negative
        ' checks read this rounded array, while the adjusted value below is computed from the raw
        ' VMC.
        reportKD.dpaValue = rawKD.dpaVMC.Clone(reportKD.keyValue)
        reportKD.dpaValue.RoundingDigits = 1
        reportKD.dpaValue.RoundAllValues()
        ' The new bias and adjusted arrays start at the operating-time array's begin date, so
        ' index i lines up with the same hour in every array.
        reportKD.dpaBias = New DPANumeric(Of TermiteDecimal)("BEM-0551", reportKD.dpaUnitTime.BeginDate, reportKD.keyBias)
        reportKD.dpaBias.RoundingDigits = 3
        reportKD.dpaValueAdj = New DPANumeric(Of TermiteDecimal)("BEM-0552", reportKD.dpaUnitTime.BeginDate, reportKD.keyValueAdj)
        reportKD.dpaValueAdj.RoundingDigits = 1

        ' Iterates over every hour of the operating-time array. Both the raw arrays and the report
        ' arrays are indexed by i and assumed to cover the same hours.
        For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1

            If Not reportKD(i) Then
                Continue For
            End If

            Dim curTimestamp As Date = reportKD.dpaUnitTime.TimestampForIndex(i)
            ' The hour is treated as an F-23 hour only when an MEC-based method is in effect at
            ' that timestamp and the raw usage times select F-23 for the hour. This test is
            ' repeated in Prepare1SO2ppmCommonMODCs so that both routines skip the same hours.
            If (usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC, curTimestamp) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC_AND_SO2PmassRateCEM, curTimestamp)) AndAlso rawKD(i) Then
                ' F-23 was used for the hour. Don't assign a value, so that F-23 will be used
                '   during emissions calculations.
                countNoUnAdjValue += 1
            Else
                Dim val As TermiteDecimal = rawKD.dpaVMC.GetValue_Decimal(i)
                Dim bias As TermiteDecimal = rawKD.dpaBias.GetValue_Decimal(i)
                ' A bias factor that is null, zero or below 1 is replaced by 1 and counted. For
                ' example, 0.98 becomes 1, while 1.025 is kept.
                If bias.IsNullOrZero OrElse bias.Value < 1 Then
                    bias.Value = 1
                    countNoBiasFactor += 1
                End If
                reportKD.dpaBias.SetValue(i, bias)
                Dim valAdj As TermiteDecimal = TermiteDecimal.Null
                ' The adjusted value is the raw VMC times the bias, rounded to one decimal. For
                ' example, 40.27 × 1.025 = 41.27675, stored as 41.3. A null VMC stores a null
                ' adjusted value.
                If Not val.IsNull Then
                    valAdj.Value = val.Value * bias.Value
                    valAdj = TermiteDecimal.Round(valAdj, 1)
                End If
                reportKD.dpaValueAdj.SetValue(i, valAdj)
            End If

        Next

        If countNoUnAdjValue > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0553", String.Format("SO2 emissions will be calculated using F-23 for {0} hours. Did not prepare SO2 concentration data for these hours.", countNoUnAdjValue), "Key=" & rawKD.dpaBias.Key)
        End If
        If countNoBiasFactor > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0554", String.Format("SO2 ppm bias factor is missing or invalid for {0} hours. Used 1.000 instead.", countNoBiasFactor), "Key=" & rawKD.dpaBias.Key)
        End If

        ' The MODC array is created here, before the common MODC routine, so that it exists even
        ' for hours that routine leaves unset.
        reportKD.dpaMODC = New DPANumeric(Of Integer)("BEM-0555", reportKD.dpaUnitTime.BeginDate, reportKD.keyMODC)
        isOK = isOK And Prepare1SO2ppmCommonMODCs(mp, usp, rawKD, reportKD)

        Return isOK
    End Function

    ''' <summary>
    ''' Assigns an MODC to each operating non-F-23 hour and corrects values in place, then raises
    ''' one summary message per condition found. A valid monitor code passes through several checks
    ''' in order: system designation, null value, like-kind CID, negative value, VLS fuel, and range
    ''' overrun. Each later check that applies overwrites the MODC set by an earlier one. Down or
    ''' invalid codes, unknown systems and null values keep Invalid99, which marks the hour for
    ''' substitution in PrepareData2.
    ''' </summary>
    Private Shared Function Prepare1SO2ppmCommonMODCs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        Dim isOK As Boolean = True
        Dim countExcept, countDown As Integer
        Dim firstDownDate As Date
        Dim countValueNull As Integer
        Dim firstValueNullDate As Date
        Dim countVMCLt0 As Integer
        Dim countVLSFuel, countVLSValInvalid As Integer
        Dim countLKFuels As Integer
        Dim dpaSysTypes As DPA(Of MonitoringSystemData)
        Dim countMIDNotDefined As Integer
        Dim countSysTypeNotSet As Integer
        Dim countAboveMax2, countAboveMax1 As Integer

        ' Resolves the monitoring system in effect for each hour from the MID array, which is the
        ' reported MID prepared just before this call.
        dpaSysTypes = usp.FindMonSystemsDPA_(reportKD.dpaMID)
        ' If Very Low Sulfur CEMS is already prepared, we need to check the VLS flag.
        Dim checkVLS As Boolean = rawKD.dpaVLSFuel IsNot Nothing
        ' Hours that are not operating get no MODC. F-23 hours are skipped without an MODC because
        ' emissions use F-23 for them.
        For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
            If reportKD(i) Then
                Dim curTimestamp As Date = reportKD.dpaUnitTime.TimestampForIndex(i)
                If (usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC, curTimestamp) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC_AND_SO2PmassRateCEM, curTimestamp)) AndAlso rawKD(i) Then
                    ' If F-23 is used for this hour, there's nothing to prepare here.
                    Continue For
                End If

                ' Invalid99 is the default for every path that does not set a specific MODC,
                ' including down and invalid monitor codes.
                Dim curModc As MODCEnum = MODCEnum.Invalid99   ' Unknown.
                Dim curMcValue As MCEnum = rawKD.dpaVMC.GetMC(i)
                Dim curVal As TermiteDecimal

                'look to see what the data represents
                If IsMonitorCodeDown(curMcValue) Then
                    ' Monitor is down.
                    countDown += 1
                    ' Keeps the timestamp of the first down hour for the summary message.
                    If countDown = 1 Then
                        firstDownDate = reportKD.dpaUnitTime.TimestampForIndex(i)
                    End If
                    countExcept += 1
                ElseIf Not IsMonitorCodeGood(curMcValue) Then
                    ' Invalid SO2 concentration data.
                    countExcept += 1
                Else
                    'curVMC must be valid, so check the MID value
                    Dim haveMODC As Boolean = False
                    ' A missing system or a NotSet designation leaves the MODC at Invalid99.
                    ' Setting haveMODC skips every later value check for the hour.
                    Dim curSystem As MonitoringSystemData = dpaSysTypes.GetValue(i)
                    If curSystem Is Nothing OrElse curSystem.SystemDesignationCode = SystemDesignationCodeType.NotSet Then
                        ' MODC = Unknown
                        countMIDNotDefined += 1
                        countExcept += 1
                        haveMODC = True
                    Else
                        ' Maps the system designation to an MODC. P and PB give the LME SO2 code,
                        ' RB and B give valid CEM, DB gives approved DAS, and RM gives reported by
                        ' servicer. Any other designation is counted as unknown and left at
                        ' Invalid99.
                        Select Case curSystem.SystemDesignationCode
                            Case SystemDesignationCodeType.P, SystemDesignationCodeType.PB
                                ' Note: Paragraph 5.2.2 says for this MODC, if at least one of the CO2 or flow
                                '   RATA is passing, MODC = 1.  However, this REALLY means, if the CO2 or flow value
                                '   used for calculations during the hour is valid.  So we'll save this detail for 
                                '   emissions calculation routines.
                                curModc = MODCEnum.LME_Data_SO2
                            Case SystemDesignationCodeType.RB, SystemDesignationCodeType.B
                                curModc = MODCEnum.CEM_Valid
                            Case SystemDesignationCodeType.DB
                                curModc = MODCEnum.ApprovedDAS_Alone
                            Case SystemDesignationCodeType.RM
                                curModc = MODCEnum.ReportedByServicer
                            Case Else
                                ' MODC = Unknown
                                countSysTypeNotSet += 1
                                countExcept += 1
                                haveMODC = True
                        End Select
                    End If

                    ' A valid monitor code with a null reported value cannot be checked further.
                    ' The hour keeps Invalid99, and the first such timestamp is kept for the
                    ' message.
                    If Not haveMODC Then
                        curVal = reportKD.dpaValue.GetValue_Decimal(i)
                        If curVal.IsNull Then
                            countValueNull += 1
                            If countValueNull = 1 Then
                                firstValueNullDate = reportKD.dpaUnitTime.TimestampForIndex(i)
                            End If
                            ' MODC = Unknown
                            countExcept += 1
                            haveMODC = True
                        End If
                    End If

                    If Not haveMODC Then
                        ' A CID beginning with LK marks like-kind analyzer data. The negative, VLS
                        ' and range checks below can still override this MODC.
                        If rawKD.dpaCID.GetValue(i) Like "LK*" Then
                            countLKFuels += 1
                            curModc = MODCEnum.LikeKindAnalyzerData
                        End If
                    End If

                    If Not haveMODC Then
                        ' Re-reads the rounded value before the negative, VLS and range checks.
                        ' The range checks compare against this value as it was read here.
                        curVal = reportKD.dpaValue.GetValue_Decimal(i)
                        ' dpaValue was rounded to one decimal, so a raw -0.04 that became 0.0 is
                        ' not treated as negative. On a negative hour the raw VMC, dpaValue and the
                        ' adjusted value are set to 0.
                        If curVal.Value < 0 Then
                            ' A negative hour is zeroed in the raw VMC as well as in the report
                            ' arrays, so anything that later reads the raw VMC sees 0.
                            countVMCLt0 += 1
                            rawKD.dpaVMC.SetValue(i, 0)
                            reportKD.dpaValue.SetValue(i, 0)
                            reportKD.dpaValueAdj.SetValue(i, 0)
                            curModc = MODCEnum.NegativeValue
                        End If


                        ' beginning of VLSC checking code
                        If checkVLS Then
                            ' VLS checks apply only when the VLS fuel-time array exists and the
                            ' hour's VLS fuel time is nonzero. They compare the bias-adjusted
                            ' value, which a negative hour has just set to 0.
                            If Not rawKD.dpaVLSFuel.GetValue_Decimal(i).IsNullOrZero Then
                                countVLSFuel += 1
                                Dim valAdj As TermiteDecimal = reportKD.dpaValueAdj.GetValue_Decimal(i)
                                ' An adjusted value below 2 is raised to 2.0 with the
                                ' very-low-sulfur MODC. For example, 1.4 becomes 2.0, and a
                                ' negative hour that was zeroed also ends at 2.0 if VLS fuel was
                                ' burned.
                                If Not valAdj.IsNull AndAlso CDbl(valAdj.Value) < 2 Then
                                    countVLSValInvalid += 1
                                    ' replace the bias adjusted value with 2.0
                                    reportKD.dpaValueAdj.SetValue(i, 2.0D)
                                    'override the MODC
                                    curModc = MODCEnum.VerLowSulfur
                                End If
                            End If
                        End If
                        ' end of VLSC checking code

                        Dim monRangeH_High As TermiteDecimal = TermiteDecimal.Null
                        ' Ranges stay null when no span applies to the hour, and IsNullOrZero then
                        ' disables the corresponding check.
                        Dim monRangeH_Full As TermiteDecimal = TermiteDecimal.Null
                        Dim monRangeL_Full As TermiteDecimal = TermiteDecimal.Null
                        ' Span arrays were loaded by ReportKeysAndDPAs.Setup, since this runs at
                        ' step 1.
                        Dim monSpanH As MonitoringSpanData = reportKD.dpaMonSpanSO2H.GetValue(i)
                        Dim monSpanL As MonitoringSpanData = reportKD.dpaMonSpanSO2L.GetValue(i)

                        If monSpanH IsNot Nothing Then
                            monRangeH_High = monSpanH.DefaultHighRange_
                            monRangeH_Full = monSpanH.FullScaleRange_
                        End If
                        If monSpanL IsNot Nothing Then
                            monRangeL_Full = monSpanL.FullScaleRange_
                        End If

                        ' Hours flagged as below the flow or load limit for SO2 are always given
                        ' an overrun MODC. Only the adjusted value is capped, while the reported
                        ' value is left as is.
                        If curMcValue = MCEnum.FlowBelowSO2Limit OrElse curMcValue = MCEnum.LoadBelowSO2Limit Then
                            If Not monRangeH_Full.IsNullOrZero Then
                                curModc = MODCEnum.FSRO2
                                ' Caps the adjusted value at twice the high full-scale range. With
                                ' a full scale of 500, an adjusted 1100 becomes 1000 and an
                                ' adjusted 300 is kept.
                                If reportKD.dpaValueAdj.GetValue_Decimal(i).Value > monRangeH_Full.Value * 2 Then
                                    reportKD.dpaValueAdj.SetValue(i, monRangeH_Full.Value * 2)
                                End If
                            Else
                                ' Without a high full-scale range, the cap is the high span's
                                ' default high range under the low-range overrun MODC.
                                curModc = MODCEnum.FSRO1
                                If reportKD.dpaValueAdj.GetValue_Decimal(i).Value > monRangeH_High.Value Then
                                    reportKD.dpaValueAdj.SetValue(i, monRangeH_High.Value)
                                End If
                            End If

                        Else
                            ' For other monitor codes, a value above the high full-scale range
                            ' replaces both the reported and the adjusted value with twice that
                            ' range. For example, full scale 500 and a value of 612.3 give 1000
                            ' with FSRO2.
                            If monRangeH_Full.IsNullOrZero = False AndAlso curVal.Value > monRangeH_Full.Value Then
                                reportKD.dpaValue.SetValue(i, monRangeH_Full.Value * 2)
                                reportKD.dpaValueAdj.SetValue(i, monRangeH_Full.Value * 2)
                                curModc = MODCEnum.FSRO2
                            ElseIf monRangeH_High.IsNullOrZero = False AndAlso monRangeL_Full.IsNullOrZero = False AndAlso curVal.Value > monRangeL_Full.Value Then
                                ' Otherwise a value above the low full-scale range is replaced by
                                ' the high default range, provided both ranges are set. For
                                ' example, low full scale 100, default high 200 and a value of 150
                                ' give 200 with FSRO1.
                                reportKD.dpaValue.SetValue(i, monRangeH_High)
                                reportKD.dpaValueAdj.SetValue(i, monRangeH_High)
                                curModc = MODCEnum.FSRO1
                            End If
                        End If
                    End If
                End If

                ' Whatever MODC survived the checks above is stored for the hour, and the overrun
                ' counts feed the summary messages.
                reportKD.dpaMODC.SetValue(i, CInt(curModc))
                Select Case curModc
                    Case MODCEnum.FSRO1
                        countAboveMax1 += 1
                    Case MODCEnum.FSRO2
                        countAboveMax2 += 1
                End Select
            End If
        Next

        ' Down hours, an undefined MID, an unknown system type or a null value make the routine
        ' return False. Other invalid-data counts raise only a moderate message.
        If countDown > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0556", String.Format("SO2 ppm monitor code is down for {0} hours, but the unit/stack operating time is > 0. Data will be substituted for these hours. First occurrence at {1}.", countDown, firstDownDate), "Key=" & rawKD.dpaVMC.Key)
            isOK = False
        End If
        If countExcept > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0557", String.Format("SO2 ppm data is invalid for {0} hours. Data will be substituted for these hours.", countExcept), "Key=" & rawKD.dpaVMC.Key)
        End If
        If countVMCLt0 > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0558", String.Format("SO2 ppm data is less than 0 for {0} hours. Negative values have been replaced with zero (using MODC 21).", countVMCLt0), "Key=" & rawKD.dpaVMC.Key)
        End If
        ' This message is raised whenever the VLS array exists, even when both counts are zero.
        If checkVLS Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0559", String.Format("Very low sulfur fuel was combusted for {0} hours. Reported 2.0 ppm SO2 for {1} of those hours (using MODC 16).", countVLSFuel, countVLSValInvalid), "Key=" & rawKD.dpaVMC.Key)
        End If
        If countLKFuels > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0560", String.Format("SO2 ppm data for {0} hours is from a like-kind analyzer.", countLKFuels), "Key=" & rawKD.dpaCID.Key)
        End If
        If countAboveMax1 > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0561", String.Format("SO2 ppm exceeded the low range for {0} hours. Reported 200% of MPC (using MODC 19) for these hours.", countAboveMax1), "Key=" & rawKD.dpaVMC.Key)
        End If
        If countAboveMax2 > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0562", String.Format("SO2 ppm exceeded the full scale range for {0} hours. Reported 200% of full-scale range (using MODC 20) for these hours.", countAboveMax2), "Key=" & rawKD.dpaVMC.Key)
        End If
        If countMIDNotDefined > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0563", String.Format("SO2 ppm MID is not defined in the monitoring plan for {0} hours. Data will be substituted for these hours.", countMIDNotDefined), "Key=" & rawKD.dpaMID.Key)
            isOK = False
        End If
        If countSysTypeNotSet > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0564", String.Format("SO2 ppm monitoring system type is unknown for {0} hours. Data will be substituted for these hours.", countSysTypeNotSet), "Key=" & rawKD.dpaMID.Key)
            isOK = False
        End If
        If countValueNull > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0565", String.Format("SO2 ppm is Null for {0} hours, but the monitor code is valid. Data will be substituted for these hours. First occurrence at {1}.", countValueNull, firstValueNullDate), "Key=" & rawKD.dpaVMC.Key)
            isOK = False
        End If

        Return isOK
    End Function

    ''' <summary>
    ''' Replaces the adjusted value with the high-span MPC for every operating hour flagged as
    ''' unmonitored bypass, and sets MODC 12. It runs after the MODC routine, so it overwrites
    ''' whatever value and MODC that routine assigned to those hours.
    ''' </summary>
    Private Shared Function Prepare1SO2ppm_UnmonitoredBypassHours(ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        Dim isOK As Boolean = True

        ' Setup allows this array to be missing when the bypass flag is not required.
        If rawKD.dpaSO2Bypass Is Nothing Then
            ' If a bypass stack isn't used by this unit, we're done.
            Return isOK
        End If

        Dim countBypass As Integer
        Dim countMPCInvalid As Integer

        For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
            If Not reportKD(i) Then
                Continue For
            End If

            ' Any nonzero bypass flag value counts as a bypass hour.
            If Convert.ToBoolean(rawKD.dpaSO2Bypass.GetValue_Decimal(i).Value) Then
                countBypass += 1
                Dim mpc As TermiteDecimal = TermiteDecimal.Null
                Dim monSpanH As MonitoringSpanData
                ' MPC comes from the high SO2 span in effect for the hour. A missing span leaves
                ' it null.
                monSpanH = reportKD.dpaMonSpanSO2H.GetValue(i)
                If monSpanH IsNot Nothing Then
                    mpc = monSpanH.MPCValue_
                End If
                ' With a null or zero MPC, the hour keeps its earlier value and MODC and is
                ' counted, which makes the routine fail.
                If Not mpc.IsNullOrZero Then
                    reportKD.dpaValueAdj.SetValue(i, mpc)
                    reportKD.dpaMODC.SetValue(i, 12)   ' Unmonitored bypass stack
                Else
                    countMPCInvalid += 1
                    isOK = False
                End If
            End If

        Next

        ' Raised whenever a bypass array exists, even when no bypass hour was found.
        MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0566", String.Format("Unmonitored bypass stack was used and SO2 MPC reported for {0} hours.", countBypass), "Key=" & reportKD.dpaValueAdj.Key)
        If countMPCInvalid > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-0567", String.Format("SO2 MPC is missing or invalid for {0} hours. Could not correctly report MPC for these hours (unmonitored bypass stack was used).", countMPCInvalid), "Key=" & reportKD.dpaValueAdj.Key)
            isOK = False
        End If

        Return isOK
    End Function

    ''' <summary>
    ''' Runs the second pass for every unit, stack or pipe. It must run after PrepareData1, because
    ''' it reads the MODC, adjusted value and operating-time arrays that the first pass saved. The
    ''' And keeps every unit running after a failure.
    ''' </summary>
    Public Shared Function PrepareData2(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
        Dim isOK As Boolean = True

        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            isOK = isOK And PrepareData2_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, history)
        Next

        Return isOK
    End Function

    ''' <summary>
    ''' Step-2 driver for one unit. It runs under the same three method categories as step 1,
    ''' creates the PMA array, and saves only that array when done.
    ''' </summary>
    Private Shared Function PrepareData2_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
        Dim isOK As Boolean = True
        Dim lastDateInQuarter As Date = GetLastDateTimeInQuarter(firstDateInQuarter)
        Dim rawKD As RawKeysAndDPAs
        Dim reportKD As ReportKeysAndDPAs

        If usp.IsMonMethodDefined_(MonMethodCategory.SO2ppm_AND_CO2percent_AND_Flow_MeasF2, firstDateInQuarter, lastDateInQuarter) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2PmassRateMEC_AND_SO2PmassRateCEM, firstDateInQuarter, lastDateInQuarter) OrElse usp.IsMonMethodDefined_(MonMethodCategory.SO2ppm_AND_CO2percent_AND_Flow_F1, firstDateInQuarter, lastDateInQuarter) Then
            rawKD = New RawKeysAndDPAs
            reportKD = New ReportKeysAndDPAs

            isOK = isOK And rawKD.Setup(mp, usp, firstDateInQuarter, rawHourlyData)
            ' Setup at Step2_MDS reloads the step-1 arrays from the report dictionary and fails if
            ' PMA already exists.
            isOK = isOK And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS)

            If isOK Then
                ' A quarter with no operating hours returns success without creating PMA, which
                ' matches step 1 skipping the same unit.
                If Not reportKD.dpaUnitTime.IsAnyValueNonZero Then
                    Return isOK
                End If

                ' PMA starts at the operating-time begin date so its indexes line up with the MODC
                ' and adjusted value arrays.
                reportKD.dpaPMA = New DPANumeric(Of TermiteDecimal)("BEM-0568", reportKD.dpaUnitTime.BeginDate, reportKD.keyPMA)
                reportKD.dpaPMA.RoundingDigits = 1

                isOK = isOK And Prepare2PMAAndSubstituteData(mp, usp, rawKD, reportKD, history)
                reportKD.SaveNewReportDPAs()
            End If
        End If

        Return isOK
    End Function

    ''' <summary>
    ''' Finds the first hour needing substitution, limits it by the MDP start date, picks the SO2
    ''' substitution routine from the monitoring methods or a custom configuration, and runs it.
    ''' Only the standard 75 routine is implemented. Any other code fails.
    ''' </summary>
    Private Shared Function Prepare2PMAAndSubstituteData(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs, ByVal history As HistoryData) As Boolean
        Dim isOK As Boolean = True
        Dim substMODCsExist As Boolean
        Dim firstSubstMODCTimestamp As Date
        ' The quarter bounds come from the operating-time array, not from a date passed in.
        Dim firstDateInQuarter As Date = reportKD.dpaUnitTime.BeginDate
        Dim lastDateInQuarter As Date = reportKD.dpaUnitTime.EndDate

        ' Only operating hours are checked. If no hour has MODC 99, substMODCsExist stays False
        ' and firstSubstMODCTimestamp keeps the default Date value. In that case the method search
        ' below matches any SO2 CEM or CEMF23 method that begins by the end of the quarter.
        For i As Integer = 0 To reportKD.dpaMODC.Count - 1
            If reportKD(i) Then
                Dim curVal As TermiteDecimal = reportKD.dpaMODC.GetValue_Decimal(i)
                If curVal.ValueOrZero = MODCEnum.Invalid99 Then
                    substMODCsExist = True
                    firstSubstMODCTimestamp = reportKD.dpaMODC.TimestampForIndex(i)
                    Exit For
                End If
            End If
        Next

        ' Only one MDP start date is supported. With more or fewer than one, the step fails but
        ' still continues with the earliest date.
        Dim mdpDates As MDPStartDateList = usp.MDPStartDates_.SO2Conc
        Dim earliestDate As Date = mdpDates.EarliestDate
        If mdpDates.Count <> 1 Then
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0569", "Software is not prepared to handle multiple MDP start dates. May not calculate PMA correctly for SO2 concentration. May not substitute missing SO2 concentration data correctly.", "Key=" & reportKD.dpaMODC.Key)
            isOK = False
        End If
        ' If the first hour needing substitution comes before the MDP start date, a warning is
        ' raised and the window start moves to that date. The start date is also passed to the
        ' substitution routine.
        If earliestDate > firstSubstMODCTimestamp Then
            If substMODCsExist Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Customer, "BEM-0570", String.Format("Cannot substitute missing SO2 concentration data prior to the MDP start date ({0}). However, the first hour of missing data is {1}. No data prior to the MDP start date will be substituted.", earliestDate.ToString, firstSubstMODCTimestamp.ToString), "Key=" & reportKD.dpaValueAdj.Key)
                firstSubstMODCTimestamp = earliestDate
            End If
        End If

        ' NotSet means no routine has been chosen yet.
        Dim substRoutine As SubstituteDataCodeType = SubstituteDataCodeType.NotSet
        Dim so2Method As MonitoringMethodData = Nothing
        ' The first SO2 CEM or CEMF23 method overlapping the substitution window is used. Later matches are
        ' only reported when substitution is actually needed, and then the step fails.
        For Each mmd As MonitoringMethodData In usp.MonitoringMethodData
            If mmd.ParameterCode = MethodParameterCodeType.SO2 Then
                If mmd.MonitoringMethodCode = MethodCodeType.CEM OrElse mmd.MonitoringMethodCode = MethodCodeType.CEMF23 Then
                    If mmd.BeginDateHour_ <= lastDateInQuarter AndAlso mmd.EndDateHour_ >= firstSubstMODCTimestamp Then
                        If so2Method Is Nothing Then
                            so2Method = mmd
                        ElseIf substMODCsExist Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1101", String.Format("Multiple CEM-based monitoring methods are defined for SO2 in the monitoring plan.  Software is not prepared to handle multiple SO2 monitoring methods in one quarter.  Software will use the methodology with start date {0}, and will ignore the methodology with start date {1}.  This may cause SO2 concentration missing data substitution to be incorrect.", so2Method.BeginDateHour_, mmd.BeginDateHour_))
                            isOK = False
                        End If
                    End If
                End If
            End If
        Next

        ' A method without a substitute data code falls back to the standard 75 routine with a
        ' minor message.
        If so2Method IsNot Nothing Then
            If so2Method.SubstituteDataCode = SubstituteDataCodeType.NotSet Then
                MessageRaising.RaiseMessage(SeverityLevel.Minor, "BEM-1102", "No substitute data code is defined for the SO2 monitoring method in the monitoring plan.  Software will assume that the stardard 75 MDS routines should be used to substitue missing SO2 concentration data.")
                substRoutine = SubstituteDataCodeType.Standard_75
            Else
                substRoutine = so2Method.SubstituteDataCode
            End If
        Else
            ' Without a matching CEM method, substitution proceeds only if the unit has the
            ' non-standard SO2 annual-concentration custom configuration. Otherwise the step fails
            ' here.
            If Not usp.CustomConfiguredItems_.ContainsKey(USPCustomConfiguration_Category.UseNonStandardSO2AnnualConcDataSubstitution) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1103", "No SO2 CEM-based monitoring method is defined in the monitoring plan.  Can't substitute missing SO2 concentration data.")
                Return False
            Else
                Dim subRtSpec As USPCustomConfiguration_Data = usp.CustomConfiguredItems_.Item(USPCustomConfiguration_Category.UseNonStandardSO2AnnualConcDataSubstitution)
                ' This configuration value selects the standard 75 routine directly, without
                ' looking for a method.
                If subRtSpec = USPCustomConfiguration_Data.UseAccuracyAssessmentPMAandHardCodedSO2DataSubstitution Then
                    substRoutine = SubstituteDataCodeType.Standard_75
                Else
                    ' Looks at SO2 CEM and CEMF23 methods that ended on or before the quarter
                    ' start. The first one found is kept, and it is replaced by a later-beginning
                    ' one only when that one has a substitute data code.
                    For Each mmd As MonitoringMethodData In usp.MonitoringMethodData
                        If mmd.ParameterCode = MethodParameterCodeType.SO2 Then
                            If mmd.MonitoringMethodCode = MethodCodeType.CEM OrElse mmd.MonitoringMethodCode = MethodCodeType.CEMF23 Then
                                If mmd.EndDateHour_ <= firstDateInQuarter Then
                                    If so2Method Is Nothing Then
                                        so2Method = mmd
                                    ElseIf mmd.BeginDateHour_ > so2Method.BeginDateHour_ AndAlso mmd.SubstituteDataCode <> SubstituteDataCodeType.NotSet Then
                                        so2Method = mmd
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' With no earlier method, a configuration that asks to exit fails the step.
                    ' Any other configuration value defaults to the standard 75 routine.
                    If so2Method Is Nothing Then
                        If subRtSpec = USPCustomConfiguration_Data.ExitWhenNoAnnualConcDataSubstitutionRoutineDefined Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1104", "Unable to determine missing data routines using the monitoring plan, no SO2 methodologies are defined.")
                            Return False
                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.Moderate, "BEM-1105", "Defaulting to standard data substitution method for SO2 concentration.")
                            substRoutine = SubstituteDataCodeType.Standard_75
                        End If
                    ElseIf so2Method.SubstituteDataCode = SubstituteDataCodeType.NotSet Then
                        MessageRaising.RaiseMessage(SeverityLevel.Minor, "BEM-1106", "No substitute data code is defined for the SO2 monitoring method in the monitoring plan.  Software will assume that the stardard 75 MDS routines should be used to substitue missing SO2 concentration data.")
                        substRoutine = SubstituteDataCodeType.Standard_75
                    Else
                        substRoutine = so2Method.SubstituteDataCode
                    End If
                End If
            End If
        End If

        If substRoutine = SubstituteDataCodeType.Standard_75 Then
            ' Passes the adjusted values, MODCs and PMA to the shared substitution routine,
            ' together with the raw add-on control status, CEM usage time and per-fuel F-23 usage
            ' times. It also passes the history source for the adjusted values, the MDP start date
            ' and whether any hour needs substitution.
            isOK = isOK And DataSubst.PreparePMAAndSubstituteData_SO2_Standard75(mp, usp, reportKD.dpaUnitTime, reportKD.dpaPMA, reportKD.dpaValueAdj, reportKD.dpaMODC, rawKD.dpaSO2AddonControlStatus, rawKD.dpaSO2RateCEMTime, rawKD.dpasSO2RateF23Time, history, HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, earliestDate, substMODCsExist)
        Else
            ' Any routine other than standard 75 is rejected, and the critical message names the
            ' code.
            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0574", "Can't substitute missing SO2 concentration data because the specified missing data procedure is not implemented or recognized.", "SubstituteDataCode=" & FirstEnumName(substRoutine), "Key=" & reportKD.dpaValueAdj.Key)
            isOK = False
        End If

        Return isOK
    End Function

End Class
End Namespace
