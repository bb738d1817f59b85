' Builds hourly moisture percentage data for each unit, stack or pipe of a monitoring plan over
' one calendar quarter, in two passes. PrepareData1 reads raw moisture or O2 arrays, copies the
' MID (and, for the O2-rate method, the CID), computes hourly moisture values and an MODC for
' every operating hour, and saves the new arrays into the report dictionary. PrepareData2 reads
' the saved value and MODC arrays back, creates a PMA array and passes them to the moisture
' missing-data routine chosen from the monitoring plan. RawKeysAndDPAs and ReportKeysAndDPAs build
' the dictionary keys, fetch the arrays and check which ones must or must not already exist for
' the step. That check makes PrepareData1 a prerequisite of PrepareData2 for the same quarter and
' dictionary. Problems are reported through RaiseMessage and a False result.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MCFunctions
Imports Lantarel.Common.General.MessageRaising

Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.General.MODCFunctions

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
    ''' <summary>
    ''' Holds only shared members. Every per-hour array is indexed the same way as the report
    ''' unit-time array, and that array decides which hours are processed.
    ''' </summary>
    Public Class Moisture
        ''' <summary>
        ''' One-decimal format strings, matching the RoundingDigits of 1 given to the moisture value
        ''' and PMA arrays below.
        ''' </summary>
        Private Const cFormat_Moisture As String = "0.0"
        Private Const cFormat_PMA As String = "0.0"

        ''' <summary>
        ''' Private constructor, so the class cannot be instantiated and is used only through its
        ''' shared methods.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "Data Preparation"
        ''' <summary>
        ''' Entry point of the first pass. It runs PrepareData1_OneUSP for each unit, stack or pipe
        ''' in the plan and returns False if any of them reported a problem.
        ''' </summary>
        Public Shared Function PrepareData1(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
            Dim success As Boolean

            success = True

            Dim lastDateInQuarter As DateTime

            lastDateInQuarter = CalendarRoutines.GetLastDateInQuarter(firstDateInQuarter)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
                ' The non-short-circuit And keeps success False once any location fails, yet still
                ' calls PrepareData1_OneUSP for every remaining location.
                success = success And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)
            Next

            Return success
        End Function

        ''' <summary>
        ''' Handles one location. It does nothing unless an O2-rate or moisture-from-O2 method is
        ''' active somewhere in the quarter. It then sets up the raw and report arrays and copies
        ''' the IDs. Next it fills value and MODC arrays by one of the two methods, rounds them and
        ''' saves them. If the raw or report setup fails, nothing is saved for this location.
        ''' </summary>
        Private Shared Function PrepareData1_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, _
            ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean

            Dim success As Boolean

            success = True

            Dim lastDateTimeInQuarter As DateTime
            ' The quarter's last date-time, so a method active in any hour of the quarter counts,
            ' not only one active on its first day.
            lastDateTimeInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            Dim isO2Rate As Boolean
            Dim isO2Conc As Boolean
            Dim isFlow As Boolean

            isO2Rate = usp.IsMonMethodDefined_(MonMethodCategory.ARM_O2Rate, firstDateInQuarter, lastDateTimeInQuarter)
            isO2Conc = usp.IsMonMethodDefined_(MonMethodCategory.StackFlowMoistureO2, firstDateInQuarter, lastDateTimeInQuarter)
            isFlow = usp.IsMonMethodDefined_(MonMethodCategory.StackFlowAndH2OValue, firstDateInQuarter, lastDateTimeInQuarter)

            ' Locations with neither method are skipped and still return True, because this class
            ' does not prepare their moisture.
            If isO2Rate OrElse isO2Conc Then

                Dim rawKD As New RawKeysAndDPAs
                Dim reportKD As New ReportKeysAndDPAs

                success = success And rawKD.Setup(mp, usp, firstDateInQuarter, rawHourlyData)
                success = success And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS)

                If success Then
                    ' If the location has zero operating time in every hour, the method returns
                    ' before anything is created or saved. The report dictionary then holds no
                    ' moisture arrays for it.
                    If Not reportKD.dpaUnitTime.IsAnyValueNonZero() Then
                        Return success
                    End If

                    ' The MID array must be copied before the value step, because the value step
                    ' reads reportKD.dpaMID to find the monitoring system for each hour.
                    success = success And Prepare1Moisture_CIDAndMID(usp, rawKD, reportKD)

                    ' When both methods are defined in the quarter, the O2-rate branch wins and
                    ' the O2 formula branch is never run.
                    If isO2Rate Then
                        success = success And Prepare1Moisture_ValueAndMODC(mp, usp, rawKD, reportKD)
                    ElseIf isO2Conc Then
                        success = success And Prepare1Moisture_ValueMODCFromO2(mp, usp, rawKD, reportKD)
                    End If

                    ' Values from the O2 formula are not rounded when they are computed, so this
                    ' rounds them to the one digit set earlier. For example, dry 20.9 and wet 18.0
                    ' give 13.8756…, which is stored as 13.9.
                    reportKD.dpaValue.RoundAllValues()

                    ' Runs even when the value or MODC step returned False after a warning, so
                    ' arrays with substituted-hour markers are still saved for the second pass.
                    reportKD.SaveNewReportDPAs()
                End If
            End If

            Return success
        End Function

        ''' <summary>
        ''' Copies the raw CID and MID arrays into new arrays under the report keys. The result is
        ''' always True.
        ''' </summary>
        Private Shared Function Prepare1Moisture_CIDAndMID(ByVal usp As IUnitStackPipe, _
            ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean

            Dim success As Boolean = True

            ' The CID is copied only when the O2-rate method is active within the span of the
            ' unit-time array. For the moisture-from-O2 method, reportKD.dpaCID stays Nothing and
            ' SaveNewReportDPAs skips it.
            If usp.IsMonMethodDefined_(MonMethodCategory.ARM_O2Rate, reportKD.dpaUnitTime.BeginDate, reportKD.dpaUnitTime.EndDate) Then
                reportKD.dpaCID = rawKD.dpaCID.Clone(reportKD.keyCID)
            End If

            reportKD.dpaMID = rawKD.dpaMID.Clone(reportKD.keyMID)

            Return success
        End Function

        ''' <summary>
        ''' Takes the hourly moisture directly from the raw value-with-monitor-code array. The copy
        ''' is rounded before the MODC pass, so the null and negative checks see the rounded
        ''' numbers.
        ''' </summary>
        Private Shared Function Prepare1Moisture_ValueAndMODC(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
            ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean

            Dim success As Boolean

            success = True

            reportKD.dpaValue = CType(rawKD.dpaVMC.Clone(reportKD.keyValue), IDPANumeric)
            reportKD.dpaValue.RoundingDigits = 1
            reportKD.dpaValue.RoundAllValues()

            ' The new MODC array starts at the unit-time array's begin date under the report MODC
            ' key. Non-operating hours are never written to it, so they keep whatever value a new
            ' array holds.
            reportKD.dpaMODC = New DPANumeric(Of Integer)("BEM-0769", reportKD.dpaUnitTime.BeginDate, reportKD.keyMODC)

            ' reportKD.dpaMID is normally the copy made in Prepare1Moisture_CIDAndMID. The raw MID
            ' is only a fallback if that copy is missing.
            success = success And Prepare1Moisture_CommonMODCs(mp, usp, rawKD.dpaVMC, reportKD.dpaValue, reportKD.dpaMODC, If(reportKD.dpaMID, rawKD.dpaMID), reportKD)

            Return success
        End Function

        ''' <summary>
        ''' Builds new moisture, MODC and formula-ID arrays for the moisture-from-O2 method and
        ''' fills them in Prepare1Moisture_FromFormula, using the dry and wet O2 report arrays that
        ''' ReportKeysAndDPAs.Setup required.
        ''' </summary>
        Private Shared Function Prepare1Moisture_ValueMODCFromO2(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
            ByVal rawKD As RawKeysAndDPAs, ByVal reportKD As ReportKeysAndDPAs) As Boolean

            Dim success As Boolean

            success = True

            reportKD.dpaValue = New DPANumeric(Of TermiteDecimal)("BEM-0770", reportKD.dpaUnitTime.BeginDate, reportKD.keyValue)
            reportKD.dpaValue.RoundingDigits = 1

            reportKD.dpaMODC = New DPANumeric(Of Integer)("BEM-0771", reportKD.dpaUnitTime.BeginDate, reportKD.keyMODC)
            reportKD.dpaFormulaID = New DPA(Of String)("BEM-0772", reportKD.dpaUnitTime.BeginDate, reportKD.keyFormulaID)

            success = success And Prepare1Moisture_FromFormula(mp, usp, reportKD.dpaO2DryValue, reportKD.dpaO2WetValue, reportKD.dpaValue, reportKD.dpaMODC, reportKD.dpaFormulaID, _
                If(reportKD.dpaMID, rawKD.dpaMID), reportKD)

            Return success
        End Function

        ''' <summary>
        ''' Assigns an MODC to each operating hour of a moisture array taken directly from the
        ''' monitor, and zeroes negative values in dpaValue. Every hour starts as MODC 99 and keeps
        ''' it unless its monitor code is good, its monitoring system is known and its value is not
        ''' null.
        ''' </summary>
        Private Shared Function Prepare1Moisture_CommonMODCs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal dpaRawVMC As IDPANumeric, ByVal dpaValue As IDPANumeric, _
            ByVal dpaMODC As IDPANumeric, ByVal dpaMID As IDPA, ByVal reportKD As ReportKeysAndDPAs) As Boolean

            Dim success As Boolean

            success = True

            Dim dpaMonSystemType As DPA(Of MonitoringSystemData)
            ' Turns the hourly MID array into an hourly array of monitoring-system records. The
            ' cast requires dpaMID to be a DPA(Of String).
            dpaMonSystemType = usp.FindMonSystemsDPA_(CType(dpaMID, DPA(Of String)))

            Dim countInvalid As Integer
            Dim countMCDownForOpHours As Integer
            Dim firstMCDownForOpHour As DateTime
            Dim countValueInvalid As Integer
            Dim firstValueInvalid As DateTime
            Dim countNegativeValue As Integer
            Dim countMissingMID As Integer
            Dim countSystemTypeUnknown As Integer

            For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
                If reportKD.IsUnitStackOpHour(i) Then
                    Dim modc As MODCEnum = MODCEnum.MODC99

                    Dim mc As MCFunctions.MCEnum

                    ' The monitor code is read from the raw array, not from dpaValue. Only the raw
                    ' array is created with a monitor code here, while dpaValue is the rounded
                    ' copy.
                    mc = dpaRawVMC.GetMC(i)

                    ' A down code is checked before the general good-code test. Down hours get
                    ' their own counter and first timestamp for the warning, while other bad codes
                    ' only add to countInvalid.
                    If IsMonitorCodeDown(mc) Then
                        countMCDownForOpHours += 1
                        If countMCDownForOpHours = 1 Then
                            firstMCDownForOpHour = reportKD.dpaUnitTime.TimestampForIndex(i)
                        End If
                        ' countInvalid totals every hour sent to substitution for any reason:
                        ' down or bad code, missing MID, unknown system type, or null value.
                        ' Negative hours are not included.
                        countInvalid += 1
                    ElseIf Not IsMonitorCodeGood(mc) Then
                        countInvalid += 1
                    Else
                        Dim substituteBecauseInvalid As Boolean = False
                        Dim monSystem As MonitoringSystemData = dpaMonSystemType.GetValue(i)

                        ' A missing system record and a record with an undefined designation are
                        ' treated alike: both count as a missing MID.
                        If monSystem Is Nothing OrElse monSystem.SystemDesignationCode = SystemDesignationCodeType.undefined Then
                            countMissingMID += 1
                            countInvalid += 1
                            substituteBecauseInvalid = True
                        Else
                            ' Maps the system designation to the MODC reported for a valid hour:
                            ' primary gives 01, backup gives 02, DAHS gives 04. Any other
                            ' designation forces substitution.
                            Select Case monSystem.SystemDesignationCode
                                Case SystemDesignationCodeType.PRM
                                    modc = MODCEnum.MODC01
                                Case SystemDesignationCodeType.BAK
                                    modc = MODCEnum.MODC02
                                Case SystemDesignationCodeType.DAHS
                                    modc = MODCEnum.MODC04
                                Case Else
                                    countSystemTypeUnknown += 1
                                    countInvalid += 1
                                    substituteBecauseInvalid = True
                            End Select

                            'Moisture is a number 0 - 100.  It's invalid if it's null.
                            If Not substituteBecauseInvalid Then
                                Dim dataValue As TermiteDecimal = dpaValue.GetValue_Decimal(i)
                                If dataValue.IsNull Then
                                    countValueInvalid += 1
                                    If countValueInvalid = 1 Then
                                        firstValueInvalid = reportKD.dpaUnitTime.TimestampForIndex(i)
                                    End If
                                    ' Resets an MODC already set from the system designation.
                                    ' Without this, a null value from a primary system would be
                                    ' stored as MODC 01.
                                    modc = MODCEnum.MODC99
                                    countInvalid += 1
                                    substituteBecauseInvalid = True
                                End If
                            End If

                            If Not substituteBecauseInvalid Then
                                ' replace negatives with zero
                                If dpaValue.GetValue_Decimal(i) < 0D Then
                                    countNegativeValue += 1
                                    dpaValue.SetValue(i, CType(0D, TermiteDecimal))
                                    modc = MODCEnum.MODC21
                                End If
                                
                            End If

                        End If
                    End If

                    ' MODC values are stored as numbers: the enum is converted to Integer and then
                    ' to TermiteDecimal, so MODC 21 is stored as 21.
                    dpaMODC.SetValue(i, CType(CType(modc, Integer), TermiteDecimal))
                End If
            Next i

            ' Warning-level conditions set success to False. The Information messages for invalid
            ' and negative hours leave it unchanged.
            If countMCDownForOpHours > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0773", "Moisture % monitor code is down for " & countMCDownForOpHours & " hours, but the unit/stack operating time is > 0. Data will be substituted for these hours. First occurrence at " & firstMCDownForOpHour & ".", "Key=" & dpaRawVMC.Key)
                success = False
            End If

            If countInvalid > 0 Then
                RaiseMessage(SeverityLevel.Information, "BEM-0774", "Moisture % data is invalid for " & countInvalid & " hours. Data will be substituted for these hours.", "Key=" & dpaValue.Key)
            End If

            If countNegativeValue > 0 Then
                RaiseMessage(SeverityLevel.Information, "BEM-0775", "Moisture % data is less than 0 for " & countNegativeValue & " hours. Negative values have been replaced with zero (using MODC 21).", "Key=" & dpaValue.Key)
            End If

            If countMissingMID > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0776", "Moisture % MID is not defined in the monitoring plan for " & countMissingMID & " hours. Data will be substituted for these hours.", "Key=" & dpaMID.Key)
                success = False
            End If

            If countSystemTypeUnknown > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0777", "Moisture % monitoring system type is unknown for " & countSystemTypeUnknown & " hours. Data will be substituted for these hours.", "Key=" & dpaMID.Key)
                success = False
            End If

            If countValueInvalid > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0778", "Moisture % is Null for " & countValueInvalid & " hours, but the monitor code is valid. Data will be substituted for these hours. First occurrence at " & firstValueInvalid & ".", "Key=" & dpaRawVMC.Key)
                success = False
            End If

            
            Return success
        End Function

        ''' <summary>
        ''' Computes hourly moisture for the moisture-from-O2 method as (dry O2 − wet O2) × 100 /
        ''' dry O2, and writes a value, an MODC and a formula ID for each hour it handles. For
        ''' example, dry 20.0 and wet 17.0 give 15.0. Problems are counted per kind and reported
        ''' once each after the loop.
        ''' </summary>
        Private Shared Function Prepare1Moisture_FromFormula(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
            ByVal dpaDryO2 As IDPANumeric, ByVal dpaWetO2 As IDPANumeric, ByVal dpaMoisture As IDPANumeric, ByVal dpaMODC As IDPANumeric, ByVal dpaFormulaID As IDPA, _
            ByVal dpaMID As IDPA, ByVal reportKD As ReportKeysAndDPAs) As Boolean

            Dim success As Boolean

            success = True

            Dim dpaMonSystemType As DPA(Of MonitoringSystemData)
            dpaMonSystemType = usp.FindMonSystemsDPA_(CType(dpaMID, DPA(Of String)))

            Dim countMCDown As Integer
            Dim countMCDownForOpHours As Integer
            Dim firstMCDownForOpHour As DateTime
            Dim countInvalid As Integer
            Dim countNegative As Integer
            Dim countMissingMID As Integer
            Dim countSystemTypeUnknown As Integer
            Dim countDryO2IsZero As Integer
            Dim firstDryO2IsZero As DateTime
            Dim countMissingFormula As Integer
            Dim firstMissingFormula As DateTime

            For i As Integer = 0 To reportKD.dpaUnitTime.Count - 1
                ' An hour is handled only if the unit operated and the moisture-from-O2 method is
                ' active at that exact hour. Other hours of the quarter are not written at all.
                If reportKD.IsUnitStackOpHour(i) AndAlso usp.IsMonMethodDefined_(MonMethodCategory.StackFlowMoistureO2, reportKD.dpaUnitTime.TimestampForIndex(i)) Then
                    Dim modc As MODCEnum = MODCEnum.MODC99

                    Dim dataValue As TermiteDecimal = Nothing

                    Dim formula As MonitoringFormulaData = Nothing
                    Dim formulaID As String = ""
                    Dim substituteBecauseInvalid As Boolean = False

                    ' The moisture formula of the wet/dry O2 method (MoistureUsingWetDryO2): F-31 is
                    ' preferred; M-1K is only looked up when no F-31 formula is active for the hour.
                    formula = usp.FindFormula_(EquationCodeType.F31, FormulaParameterCodeType.H2O, reportKD.dpaUnitTime.TimestampForIndex(i))
                    ' A missing formula marks the hour for substitution but does not add to
                    ' countInvalid. Its formula ID stays an empty string.
                    If formula Is Nothing Then
                        formula = usp.FindFormula_(EquationCodeType.M1K, FormulaParameterCodeType.H2O, reportKD.dpaUnitTime.TimestampForIndex(i))
                    End If
                    If formula Is Nothing Then
                        countMissingFormula += 1
                        If countMissingFormula = 1 Then
                            firstMissingFormula = reportKD.dpaUnitTime.TimestampForIndex(i)
                        End If
                        substituteBecauseInvalid = True
                    Else
                        formulaID = formula.FormulaID
                    End If

                    ' now substitute if invalid
                    Dim dryO2 As TermiteDecimalMC
                    Dim wetO2 As TermiteDecimalMC

                    ' Both readings are taken together with their monitor codes. Down codes are
                    ' tested on either reading before nulls and other bad codes, so one down
                    ' reading is enough to count the hour as down.
                    dryO2 = dpaDryO2.GetVMC_DecimalMC(i)
                    wetO2 = dpaWetO2.GetVMC_DecimalMC(i)

                    If IsMonitorCodeDown(dryO2.MC) OrElse IsMonitorCodeDown(wetO2.MC) Then
                        countMCDown += 1
                        If countMCDown = 1 Then
                            firstMCDownForOpHour = reportKD.dpaUnitTime.TimestampForIndex(i)
                        End If
                        countInvalid += 1
                        substituteBecauseInvalid = True
                    ElseIf dryO2.IsNull OrElse wetO2.IsNull OrElse Not IsMonitorCodeGood(dryO2.MC) OrElse Not IsMonitorCodeGood(wetO2.MC) Then
                        countInvalid += 1
                        substituteBecauseInvalid = True
                    Else
                        Dim monSystem As MonitoringSystemData = dpaMonSystemType.GetValue(i)
                        If monSystem Is Nothing OrElse monSystem.SystemDesignationCode = SystemDesignationCodeType.undefined Then
                            countMissingMID += 1
                            countInvalid += 1
                            substituteBecauseInvalid = True
                        Else
                            Select Case monSystem.SystemDesignationCode
                                Case SystemDesignationCodeType.PRM
                                    modc = MODCEnum.MODC01
                                    Exit Select
                                Case SystemDesignationCodeType.BAK
                                    modc = MODCEnum.MODC02
                                    Exit Select
                                Case SystemDesignationCodeType.DAHS
                                    modc = MODCEnum.MODC04
                                    Exit Select
                                Case Else
                                    countSystemTypeUnknown += 1
                                    countInvalid += 1
                                    substituteBecauseInvalid = True
                            End Select
                        End If

                        ' A zero dry O2 would divide by zero in the formula below. Such hours are
                        ' reset to MODC 99 even if a system designation already set 01, 02 or 04.
                        If Not substituteBecauseInvalid AndAlso dryO2.Value = 0D Then
                            countDryO2IsZero += 1
                            If countDryO2IsZero = 1 Then
                                firstDryO2IsZero = reportKD.dpaUnitTime.TimestampForIndex(i)
                            End If
                            modc = MODCEnum.MODC99
                            substituteBecauseInvalid = True
                        End If

                        If Not substituteBecauseInvalid Then
                            ' When wet O2 exceeds dry O2 the result is negative. For example, dry
                            ' 10 and wet 11 give −10, which is replaced by 0 with MODC 21.
                            dataValue = CType(((dryO2.Value - wetO2.Value) * 100) / dryO2.Value, TermiteDecimal)
                            If dataValue < 0D Then
                                countNegative += 1
                                dataValue = CType(0D, TermiteDecimal)
                                modc = MODCEnum.MODC21
                            End If
                        End If
                    End If

                    ' Hours marked for substitution write dataValue as it was initialised, so the
                    ' value is left empty for the missing-data routine.
                    dpaMoisture.SetValue(i, dataValue)

                    dpaMODC.SetValue(i, CType(CType(modc, Integer), TermiteDecimal))

                    dpaFormulaID.SetValue(i, formulaID)
                End If
            Next i

            ' The down-hour warning uses countMCDown, which covers hours where either O2 reading
            ' is down.
            If countMCDown > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0779", "O2 monitor codes are down for " & countMCDown & " hours, but the unit/stack operating time is > 0. Data will be substituted for these hours. First occurrence at " & firstMCDownForOpHour & ".", "Key=" & dpaDryO2.Key, "Key=" & dpaWetO2.Key)
                success = False
            End If

            If countInvalid > 0 Then
                RaiseMessage(SeverityLevel.Information, "BEM-0780", "Moisture % data is invalid for " & countInvalid & " hours. Data will be substituted for these hours.", "Key=" & dpaMoisture.Key)
            End If

            If countNegative > 0 Then
                RaiseMessage(SeverityLevel.Information, "BEM-0781", "Moisture % data is less than 0 for " & countNegative & " hours. Negative values have been replaced with zero (using MODC 21).")
            End If

            If countMissingMID > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0782", "Moisture % MID is not defined in the monitoring plan for " & countMissingMID & " hours. Data will be substituted for these hours.", "Key=" & dpaMID.Key)
                success = False
            End If

            If countSystemTypeUnknown > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0783", "Moisture % monitoring system type is unknown for " & countSystemTypeUnknown & " hours. Data will be substituted for these hours.", "Key=" & dpaMID.Key)
                success = False
            End If

            If countDryO2IsZero > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0784", "Dry O2 is zero for " & countDryO2IsZero & " hours, unable to use moisture conversion formulas. Data will be substituted for these hours. First occurrence at " & firstDryO2IsZero & ".", "Key=" & dpaDryO2.Key)
                success = False
            End If

            If countMissingFormula > 0 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0785", "Moisture formula is not defined for " & countMissingFormula & " hours. Data will be substituted for these hours. First occurrence at " & firstMissingFormula & ".")
                success = False
            End If

            Return success
        End Function

#End Region

#Region "PMA and Substitution"
        ''' <summary>
        ''' Entry point of the second pass. For each location it reads the moisture value and MODC
        ''' arrays saved by PrepareData1, adds a PMA array and runs missing-data substitution, using
        ''' history from earlier periods. Like the first pass, it keeps processing after a location
        ''' fails.
        ''' </summary>
        Public Shared Function PrepareData2(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
            Dim success As Boolean

            success = True

            Dim lastDateInQuarter As DateTime

            lastDateInQuarter = CalendarRoutines.GetLastDateInQuarter(firstDateInQuarter)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
                success = success And PrepareData2_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, history)
            Next

            Return success
        End Function

        Private Shared Function PrepareData2_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, _
            ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean

            Dim success As Boolean

            success = True

            Dim lastDateTimeInQuarter As DateTime
            lastDateTimeInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            Dim isO2Rate As Boolean
            Dim isO2Conc As Boolean

            isO2Rate = usp.IsMonMethodDefined_(MonMethodCategory.ARM_O2Rate, firstDateInQuarter, lastDateTimeInQuarter)
            isO2Conc = usp.IsMonMethodDefined_(MonMethodCategory.StackFlowMoistureO2, firstDateInQuarter, lastDateTimeInQuarter)

            ' The same two-method test as the first pass, so exactly the locations that got
            ' moisture arrays in step one are processed here.
            If isO2Rate OrElse isO2Conc Then

                ' isO2Conc tests StackFlowMoistureO2, i.e. moisture calculated from O2, as the flag of
                ' the same name in PrepareData1_OneUSP does. The bypass NOX rate
                ' system is only looked for at the first and last hour of the quarter.
                If isO2Conc AndAlso (Not usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) Is Nothing OrElse Not usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateTimeInQuarter) Is Nothing) Then
                    ' Returns before any arrays are set up, so no PMA array is saved for this
                    ' location.
                    RaiseMessage(SeverityLevel.Error, "BEM-1177", "Primary Bypass NOX rate system is defined, and moisture is calculated from O2. The software is not prepared to handle this combination.")
                    success = False
                    Return success
                End If

                Dim reportKD As New ReportKeysAndDPAs

                ' The Step2 setup does not check that the moisture value and MODC arrays are
                ' absent, because the first pass was expected to create them.
                success = reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS)

                If success Then
                    ' Matches the early return of the first pass: a location with no operating
                    ' hours gets no PMA array.
                    If Not reportKD.dpaUnitTime.IsAnyValueNonZero() Then
                        Return success
                    End If

                    ' The new PMA array is the only array SaveNewReportDPAs adds in this step. The
                    ' value and MODC arrays are already in the dictionary and are changed in
                    ' place.
                    reportKD.dpaPMA = New DPANumeric(Of TermiteDecimal)("BEM-0786", reportKD.dpaUnitTime.BeginDate, reportKD.keyPMA)
                    reportKD.dpaPMA.RoundingDigits = 1

                    success = success And Prepare2PMAAndSubstituteData(mp, usp, reportKD, history)

                    reportKD.SaveNewReportDPAs()
                End If

            End If

            Return success
        End Function

        ''' <summary>
        ''' Finds the first operating hour still marked MODC 99, checks the moisture MDP start
        ''' dates, and picks the moisture monitoring method active between that hour and the end of
        ''' the quarter. It then calls the substitution routine named by the method's substitute
        ''' data code, or the standard 75 routine when no code is given.
        ''' </summary>
        Private Shared Function Prepare2PMAAndSubstituteData(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
            ByVal reportKD As ReportKeysAndDPAs, ByVal history As HistoryData) As Boolean

            Dim success As Boolean

            success = True

            Dim qBeginDate As DateTime
            Dim qEndDate As DateTime
            qBeginDate = reportKD.dpaUnitTime.BeginDate
            qEndDate = reportKD.dpaUnitTime.EndDate

            Dim dpaMODC As IDPANumeric

            dpaMODC = reportKD.dpaMODC

            Dim foundMissingModcIn99 As Boolean
            Dim firstMissingModcIn99 As DateTime

            For i As Integer = 0 To dpaMODC.Count - 1
                If reportKD.IsUnitStackOpHour(i) Then
                    Dim modcValue As TermiteDecimal
                    modcValue = dpaMODC.GetValue_Decimal(i)
                    ' ValueOrZero turns a null MODC into 0, so only hours actually stored as 99
                    ' count. The loop stops at the first one, which leaves its timestamp as the
                    ' earliest missing hour.
                    If modcValue.ValueOrZero = MODCEnum.MODC99 Then
                        foundMissingModcIn99 = True
                        firstMissingModcIn99 = reportKD.dpaUnitTime.TimestampForIndex(i)
                        Exit For
                    End If
                End If
            Next

            ' Clears only the local reference. reportKD.dpaMODC still holds the array and is
            ' passed to the substitution routine below.
            dpaMODC = Nothing

            Dim qFirstMDPStartDate As DateTime


            Dim moistureMDPStartDates As MDPStartDateList
            moistureMDPStartDates = usp.MDPStartDates_.Moisture
            ' When there are several MDP start dates, the earliest one is used. A count other than
            ' one only raises a warning and processing continues.
            qFirstMDPStartDate = moistureMDPStartDates.EarliestDate

            If moistureMDPStartDates.Count <> 1 Then
                RaiseMessage(SeverityLevel.Warning, "BEM-0787", "Software is not prepared to handle multiple MDP start dates.  May not calculate PMA correctly for moisture.  may not substitute missing moisture data correctly.", "Key=" & reportKD.dpaMODC.Key)
                success = False
            End If

            ' If no MODC 99 hour was found, firstMissingModcIn99 still holds the default DateTime
            ' value. The start date is then later than it, but the error is raised only when a
            ' missing hour really exists.
            If qFirstMDPStartDate > firstMissingModcIn99 Then
                If foundMissingModcIn99 Then
                    RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Advanced, "BEM-0788", _
                        "Cannot substitute missing moisture data prior to the MDP start date (" & qFirstMDPStartDate.ToString & ").  However, the first hour of missing data is " & firstMissingModcIn99.ToString & ".  No data prior to the MDP start date will be substituted.", "Key=" & reportKD.dpaValue.Key)
                    ' Moves the search start to the MDP start date, so the method search below
                    ' looks for a method active from that date rather than from the earlier
                    ' missing hour.
                    firstMissingModcIn99 = qFirstMDPStartDate
                End If
            End If

            Dim moistureMDP As MonitoringMethodData = Nothing

            For Each md As MonitoringMethodData In usp.MonitoringMethodData
                If md.ParameterCode = MethodParameterCodeType.MOIS Then
                    ' A method qualifies if its period overlaps the range from the first missing
                    ' hour to the quarter end. With no missing hour the start is the default
                    ' DateTime, so any moisture method beginning by the quarter end qualifies.
                    If md.BeginDateHour_ <= qEndDate AndAlso md.EndDateHour_ >= firstMissingModcIn99 Then
                        ' The first qualifying method in the plan's order is kept. Later ones are
                        ' ignored, and an error is raised only if a missing hour exists.
                        If moistureMDP Is Nothing Then
                            moistureMDP = md
                        Else
                            If foundMissingModcIn99 Then
                                RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Standard, "BEM-0789", "Multiple monitoring methods are defined for moisture in the monitoring plan.  Software is not prepared to handle multiple moisture monitoring methods in one quarter.  Software will use the methodology with start date " & moistureMDP.BeginDateHour_ & ", and ignore the methodology with start date " & md.BeginDateHour_ & ".  This may cause the moisture missing data substitution to be incorrect.")
                                success = False
                            End If
                        End If
                    End If
                End If
            Next

            Dim substituteProcedure As SubstituteDataCodeType

            substituteProcedure = 0

            ' A missing moisture method is an error even when no hour needs substitution, because
            ' the substitution routine is never reached.
            If moistureMDP Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "BEM-0790", "No moisture monitoring method is defined in the monitoring plan.  Can't substitute missing moisture data.")
                success = False
            Else
                ' An undefined code defaults to MDS_75_GroupA_Rev2. The warning does not change
                ' success.
                If moistureMDP.SubstituteDataCode = SubstituteDataCodeType.undefined Then
                    substituteProcedure = SubstituteDataCodeType.MDS_75_GroupA_Rev2
                    RaiseMessage(SeverityLevel.Warning, "BEM-0791", "No substitute data code is defined for the moisture monitoring methed in the monitoring plan.  Will assume that the standard 75 MDS routines should be used to substitute missing moisture data.")
                Else
                    substituteProcedure = moistureMDP.SubstituteDataCode
                End If

                If substituteProcedure = SubstituteDataCodeType.MDS_75_GroupA_Rev2 Then
                    ' The moisture arrays go to the shared routine together with the moisture
                    ' history parameter, the earliest MDP start date and whether any MODC 99 hour
                    ' was found. Its result is combined into success.
                    success = success And DataSubst.PreparePMAAndSubstituteData_SO2_Rev75(mp, usp, reportKD.dpaUnitTime, reportKD.dpaPMA, reportKD.dpaValue, reportKD.dpaMODC, history, HistoryLoadableHourlyParameter.Moisture_ValueWithMC, qFirstMDPStartDate, foundMissingModcIn99)
                Else
                    RaiseMessage( _
                        SeverityLevel.Warning, "BEM-0792", _
                        "Can't substitute missine moisture data because the specified missing data procedure is not implemented or recognized.", _
                        "SubstituteDataCode=" & FirstEnumName(substituteProcedure), _
                        "Key=" & reportKD.dpaValue.Key _
                    )
                    success = False
                    Return success
                End If
            End If

            Return success
        End Function
#End Region

#Region "Key and DPAs Definition Classes"
        ''' <summary>
        ''' Holds the raw input keys and arrays for one location: the moisture value with monitor
        ''' code, the CID and the MID, all looked up in the raw hourly dictionary.
        ''' </summary>
        Private Class RawKeysAndDPAs

            Public keyVMC As String
            Public keyCID As String
            Public keyMID As String
            Public dpaVMC As IDPANumeric
            Public dpaCID As IDPA
            Public dpaMID As IDPA

            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, _
                ByVal rawHourlyData As DPADictionary) As Boolean

                Dim success As Boolean
                success = True

                Dim lastDateTimeInQuarter As DateTime
                lastDateTimeInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

                Dim isO2Rate As Boolean
                Dim isO2Conc As Boolean

                isO2Rate = usp.IsMonMethodDefined_(MonMethodCategory.ARM_O2Rate, firstDateInQuarter, lastDateTimeInQuarter)
                isO2Conc = usp.IsMonMethodDefined_(MonMethodCategory.StackFlowMoistureO2, firstDateInQuarter, lastDateTimeInQuarter)

                ' Keys are assembled from the plan's ORIS code, the location ID and the parameter.
                ' The report class builds its keys the same way, but with
                ' ReportedHourlyData.AssembleKey.
                keyVMC = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Moisture_VMC)
                keyCID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Moisture_CID)
                keyMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Moisture_MID)

                ' TryCast gives Nothing when the item has the wrong type as well as when it is
                ' missing, so either case fails the check below.
                dpaVMC = TryCast(rawHourlyData.ItemOrNothing(keyVMC), IDPANumeric)
                dpaCID = rawHourlyData.ItemOrNothing(keyCID)
                dpaMID = rawHourlyData.ItemOrNothing(keyMID)


                ' VMC is required when either O2-related moisture method is defined, CID only for
                ' the moisture sensor (the only method whose CID is copied); MID is always required.
                If (isO2Rate OrElse isO2Conc) AndAlso dpaVMC Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-0755", "Moisture VMC data does not exist.", "Key=" & keyVMC)
                    success = False
                End If

                If isO2Rate AndAlso dpaCID Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-0756", "Moisture CID data does not exist.", "Key=" & keyCID)
                    success = False
                End If

                If dpaMID Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-0757", "Moisture MID data does not exist.", "Key=" & keyMID)
                    success = False
                End If

                Return success
            End Function
        End Class

        ''' <summary>
        ''' Holds the report keys and arrays for one location and one step. It remembers the report
        ''' dictionary and step from Setup so that SaveNewReportDPAs can add only the arrays created
        ''' in that step.
        ''' </summary>
        Friend Class ReportKeysAndDPAs

            Public keyUnitTime As String
            Public keyO2DryValue As String
            Public keyO2DryMODC As String
            Public keyO2WetValue As String
            Public keyO2WetMODC As String
            Public keyCID As String
            Public keyMID As String
            Public keyValue As String
            Public keyMODC As String
            Public keyPMA As String
            Public keyFormulaID As String

            Public dpaUnitTime As IDPANumeric
            Public dpaO2DryValue As IDPANumeric
            Public dpaO2DryMODC As IDPANumeric
            Public dpaO2WetValue As IDPANumeric
            Public dpaO2WetMODC As IDPANumeric
            Public dpaCID As IDPA
            Public dpaMID As IDPA
            Public dpaValue As IDPANumeric
            Public dpaMODC As IDPANumeric
            Public dpaPMA As IDPANumeric
            Public dpaFormulaID As IDPA

            Private mReportHourlyData As DPADictionary

            ''' <summary>
            ''' The default indexed property: an hour is an operating hour when its unit time is
            ''' greater than zero. All per-hour loops in this class use it.
            ''' </summary>
            Default Public ReadOnly Property IsUnitStackOpHour(ByVal index As Integer) As Boolean
                Get
                    Return dpaUnitTime.GetValue_Decimal(index).Value > 0D
                End Get
            End Property

            Public ReadOnly Property ReportHourlyData() As DPADictionary
                Get
                    Return mReportHourlyData
                End Get
            End Property

            Private mStepNumber As KDStep

            ''' <summary>
            ''' Builds every report key, fetches whatever exists, and fails if unit time is missing.
            ''' For the moisture-from-O2 method it also fails if any O2 value or O2 MODC array is
            ''' missing. In Step1 it fails if any moisture output already exists, so each output is
            ''' created only once.
            ''' </summary>
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As DateTime, _
                ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDStep) As Boolean

                Dim success As Boolean
                success = True

                Dim lastDateTimeInQuarter As DateTime
                lastDateTimeInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

                Dim isO2Conc As Boolean
                Dim isFlow As Boolean

                ' Stored before any check, so SaveNewReportDPAs uses this dictionary and step even
                ' after a failed setup. The callers skip saving in that case.
                mReportHourlyData = reportHourlyData
                mStepNumber = stepNumber

                isO2Conc = usp.IsMonMethodDefined_(MonMethodCategory.StackFlowMoistureO2, firstDateInQuarter, lastDateTimeInQuarter)
                isFlow = usp.IsMonMethodDefined_(MonMethodCategory.StackFlowAndH2OValue, firstDateInQuarter, lastDateTimeInQuarter)

                keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time)
                keyO2DryValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_Value)
                keyO2DryMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Dry_MODC)
                keyO2WetValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_Value)
                keyO2WetMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.O2Wet_MODC)
                keyCID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_CID)
                keyMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_MID)
                keyValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_Value)
                keyMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_MODC)
                keyPMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_PMA)
                keyFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_FormulaID)

                ' Without unit time, IsUnitStackOpHour and the loop bounds cannot work, so this is
                ' checked for every method.
                dpaUnitTime = TryCast(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
                If dpaUnitTime Is Nothing Then
                    RaiseMessage(SeverityLevel.Error, "BEM-0758", "Unit/stack op time data is missing. Can't prepare moisture data.", "Key=" & keyUnitTime)
                    success = False
                End If

                dpaO2DryValue = TryCast(reportHourlyData.ItemOrNothing(keyO2DryValue), IDPANumeric)
                dpaO2DryMODC = TryCast(reportHourlyData.ItemOrNothing(keyO2DryMODC), IDPANumeric)
                dpaO2WetValue = TryCast(reportHourlyData.ItemOrNothing(keyO2WetValue), IDPANumeric)
                dpaO2WetMODC = TryCast(reportHourlyData.ItemOrNothing(keyO2WetMODC), IDPANumeric)
                dpaCID = reportHourlyData.ItemOrNothing(keyCID)
                dpaMID = reportHourlyData.ItemOrNothing(keyMID)
                dpaValue = TryCast(reportHourlyData.ItemOrNothing(keyValue), IDPANumeric)
                dpaMODC = TryCast(reportHourlyData.ItemOrNothing(keyMODC), IDPANumeric)
                dpaPMA = TryCast(reportHourlyData.ItemOrNothing(keyPMA), IDPANumeric)
                dpaFormulaID = reportHourlyData.ItemOrNothing(keyFormulaID)

                If isO2Conc Then
                    If dpaO2DryValue Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0759", "Dry O2 data is missing. Can't prepare moisture data.", "Key=" & keyO2DryValue)
                        success = False
                    End If

                    If dpaO2DryMODC Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0760", "Dry O2 MODC data is missing. Can't prepare moisture data.", "Key=" & keyO2DryMODC)
                        success = False
                    End If

                    If dpaO2WetValue Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0761", "Wet O2 data is missing. Can't prepare moisture data.", "Key=" & keyO2WetValue)
                        success = False
                    End If

                    If dpaO2WetMODC Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0762", "Wet O2 MODC data is missing. Can't prepare moisture data.", "Key=" & keyO2WetMODC)
                        success = False
                    End If

                End If

                ' Every array checked here must be absent in Step1. Any non-null array at save
                ' time was therefore created by the Prepare1 routines, not fetched.
                If stepNumber = KDStep.Step1_PreMDS Then
                    If Not dpaCID Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0763", "Moisture CID data has already been prepared.", "Key=" & keyCID)
                        success = False
                    End If

                    If Not dpaMID Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0764", "Moisture MID data has already been prepared.", "Key=" & keyMID)
                        success = False
                    End If

                    If Not dpaValue Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0765", "Moisture data has already been prepared.", "Key=" & keyValue)
                        success = False
                    End If

                    If Not dpaMODC Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0766", "Moisture MODC data has already been prepared.", "Key=" & keyMODC)
                        success = False
                    End If

                    If Not dpaFormulaID Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0767", "Moisture formula ID data has already been prepared.", "Key=" & keyFormulaID)
                        success = False
                    End If

                End If

                ' Relies on the declared order of KDStep values: this PMA check applies to Step1
                ' and any earlier step.
                If stepNumber <= KDStep.Step1_PreMDS Then
                    If Not dpaPMA Is Nothing Then
                        RaiseMessage(SeverityLevel.Error, "BEM-0768", "Moisture PMA data has already been prepared.", "Key=" & keyPMA)
                        success = False
                    End If
                End If

                Return success
            End Function

            ''' <summary>
            ''' Adds the arrays belonging to the step given to Setup. Step1 adds CID, MID, value,
            ''' MODC and formula ID when they exist, and Step2 adds only the PMA. Arrays left as
            ''' Nothing, such as the CID under the moisture-from-O2 method, are skipped.
            ''' </summary>
            Public Sub SaveNewReportDPAs()
                If mStepNumber = KDStep.Step1_PreMDS Then
                    If Not dpaCID Is Nothing Then
                        mReportHourlyData.Add(dpaCID.Key, dpaCID)
                    End If
                    If Not dpaMID Is Nothing Then
                        mReportHourlyData.Add(dpaMID.Key, dpaMID)
                    End If
                    If Not dpaValue Is Nothing Then
                        mReportHourlyData.Add(dpaValue.Key, dpaValue)
                    End If
                    If Not dpaMODC Is Nothing Then
                        mReportHourlyData.Add(dpaMODC.Key, dpaMODC)
                    End If
                    If Not dpaFormulaID Is Nothing Then
                        mReportHourlyData.Add(dpaFormulaID.Key, dpaFormulaID)
                    End If

                End If

                If mStepNumber = KDStep.Step2_MDS Then
                    If Not dpaPMA Is Nothing Then
                        mReportHourlyData.Add(dpaPMA.Key, dpaPMA)
                    End If
                End If
            End Sub
        End Class

#End Region
    End Class
End Namespace
