' Computes an hourly NOx mass rate for each unit, stack or pipe in a monitoring plan for one
' quarter, and adds it to the report's hourly data dictionary together with the formula ID used
' for each hour. PrepareData runs PrepareData_OneUSP for every location. That routine skips a
' location with no NOx concentration or NOx rate method in the quarter. Otherwise the nested
' ReportKeysAndDPAs class builds the dictionary keys, fetches the input arrays and checks that
' each needed one exists. Setup must succeed before InitNOxMassDPAs creates the empty output
' arrays, and each operating hour is then sent to the F-26A, F-26B or F-24A routine, which writes
' into those arrays by hour index. After the loop the rates are rounded and SaveNewReportDPAs adds
' the arrays to the dictionary, even when some hours failed; every problem is raised through
' MessageRaising and makes the Boolean result False.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

    ''' <summary>
    ''' Only shared members are exposed, and all per-location state lives in a ReportKeysAndDPAs
    ''' instance, so calls share no state through this class.
    ''' </summary>
    Public Class NOxMass

        Private Sub New()
            ' Prevent instantiation with default constructor or inherited default constructor.
        End Sub

        ''' <summary>
        ''' Returns True only if every location succeeded; a plan with no locations returns True.
        ''' </summary>
        Public Shared Function PrepareData(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, _
                                           ByVal reportHourlyData As DPADictionary) As Boolean

            Dim retval As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                ' VB's And evaluates both operands, so every remaining location is still processed
                ' after one fails; AndAlso would skip them.
                retval = retval And PrepareData_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData)
            Next

            Return retval

        End Function

        Public Shared Function PrepareData_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
                                               ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary) As Boolean

            Dim retval As Boolean = True
            ' The quarter's span, from the first date to the last date-time returned here, is used
            ' for the quarter-wide method and formula checks.
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            'Only calculate NOx mass emissions if monitoring plan has a NOx concentration or NOx rate method defined for the quarter.
            Dim noxConcMethodExists As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, firstDateInQuarter, lastDateInQuarter)
            Dim noxRateMethodExists As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_any, firstDateInQuarter, lastDateInQuarter)
            ' A location with neither method anywhere in the quarter is left untouched and counts
            ' as a success.
            If Not noxConcMethodExists AndAlso Not noxRateMethodExists Then Return retval 'Not enough info to calc NOx mass emissions

            'Instantiate an object to hold all the report-level keys and DPAs in this report.
            Dim rkd As New ReportKeysAndDPAs()
            ' Passing Step1_DataPrep makes Setup fail when NOx mass arrays already exist in the
            ' report, so a second run for the same quarter stops here without adding them again.
            retval = retval And rkd.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step1_DataPrep)
            ' dpaUnitTime is Nothing only when Setup also returns False, so returning here keeps
            ' the op-hour test below from using a missing array.
            If Not retval Then Return retval

            'Only calculate NOx mass emissions if there are operating hours in the quarter
            If Not rkd.dpaUnitTime.IsAnyValueNonZero() Then Return retval

            'Initialize NOx mass DPAs
            rkd.InitNOxMassDPAs()

            'Loop thru hours in the quarter
            For hourIndex As Integer = 0 To rkd.dpaUnitTime.Count - 1
                ' Hours with zero or null op time are skipped and get no mass rate or formula ID.
                ' Methods and formulas are tested again at each hour's timestamp because the
                ' quarter-wide checks above only show that a method appears somewhere in the
                ' quarter.
                If rkd.IsOpHour(hourIndex) Then
                    Dim timestamp As Date = rkd.dpaUnitTime.TimestampForIndex(hourIndex)

                    'Figure out what F equation to use for calculating NOx mass rates for this hour.  Call specific routine to code actual calcs.
                    noxConcMethodExists = usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, timestamp)
                    noxRateMethodExists = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_any, timestamp)
                    ' When a concentration method and a rate method both apply in the same hour,
                    ' the concentration path wins; an operating hour with neither gets no value
                    ' and raises no message.
                    If noxConcMethodExists Then
                        ' F-26A is tried before F-26B, so an hour with both formulas defined uses
                        ' F-26A.
                        If usp.IsFormulaDefined_(EquationCodeType.F_26A, timestamp) Then
                            ' And still runs this hour's calculation after earlier hours have
                            ' failed.
                            retval = retval And PrepareNOxMassRateUsingF26A_OneHour(usp, rkd, hourIndex)
                        ElseIf usp.IsFormulaDefined_(EquationCodeType.F_26B, timestamp) Then
                            retval = retval And PrepareNOxMassRateUsingF26B_OneHour(usp, rkd, hourIndex)
                        Else
                            ' A missing formula is reported once for each affected hour, and the
                            ' loop continues with the next hour.
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0485", _
                                "Software doesn't know how to calculate NOx mass emissions; NOx mass rate formula is not defined in the monitoring plan.", _
                                "Key=" & rkd.keyNOxMassRate)
                            ' The hour is marked as failed and its mass rate is left unset.
                            retval = False
                        End If
                    ElseIf noxRateMethodExists Then
                        ' F-24A is the only formula handled for rate methods; any other formula
                        ' leads to the error below.
                        If usp.IsFormulaDefined_(EquationCodeType.F_24A, timestamp) Then
                            retval = retval And PrepareNOxMassRateUsingF24A_OneHour(usp, rkd, hourIndex)
                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0486", _
                                "Software doesn't know how to calculate NOx mass emissions; NOx mass rate formula is not defined in the monitoring plan.", _
                                "Key=" & rkd.keyNOxMassRate)
                            retval = False
                        End If
                    End If
                End If
            Next

            'Round the values to the correct number of significant digits
            rkd.dpaNOxMassRate.RoundAllValues()

            'Add new reported hourly data (DPAs) to the in-memory report
            rkd.SaveNewReportDPAs()

            'Done!
            Return retval

        End Function

        ''' <summary>
        ''' F-24A: the NOx mass rate is the hour's NOx emission rate times the unit heat input rate;
        ''' for example, a rate of 0.15 and a heat input rate of 1000 give 150. The value is stored
        ''' before the formula lookup, so an hour whose formula record is missing keeps its mass
        ''' rate and lacks only the formula ID.
        ''' </summary>
        Private Shared Function PrepareNOxMassRateUsingF24A_OneHour(ByVal usp As IUnitStackPipe, ByVal reportKD As ReportKeysAndDPAs, ByVal hourIndex As Integer) As Boolean

            Dim retval As Boolean = True
            Dim timestamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

            'Value associated with NOx rate
            Dim noxRateValue As TermiteDecimal
            ' The per-hour choice of AE summary or adjusted rate relies on Setup having loaded the
            ' matching array; Setup loads each one whose method appears in the quarter.
            If usp.IsMonMethodDefined_(MonMethodCategory.NOxRateAE, timestamp) Then
                noxRateValue = reportKD.dpaNOxRateAESummaryValue.GetValue_Decimal(hourIndex)
            Else
                noxRateValue = reportKD.dpaNOxRateValueAdj.GetValue_Decimal(hourIndex)
            End If

            ' Setup requires dpaUnitHIRate whenever a rate method appears in the quarter, so it is
            ' present for every hour that reaches this routine.
            Dim unitHIRateValue As TermiteDecimal = reportKD.dpaUnitHIRate.GetValue_Decimal(hourIndex)

            'Calculate NOx mass rate value
            Dim noxMassRateValue As TermiteDecimal = TermiteDecimal.Null
            ' ValueOrZero turns a null input into zero, so a missing rate or heat input makes the
            ' product zero.
            noxMassRateValue.Value = noxRateValue.ValueOrZero * unitHIRateValue.ValueOrZero
            reportKD.dpaNOxMassRate.SetValue(hourIndex, noxMassRateValue)

            'Calculated NOx mass rate formula (F-24A)
            Dim noxMassRateFormula As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F_24A, timestamp)
            If noxMassRateFormula IsNot Nothing Then
                ' The formula ID array is indexed like the mass rate array because both were
                ' created from the op-time array's begin date.
                reportKD.dpaNOxMassRateFormulaID.SetValue(hourIndex, noxMassRateFormula.FormulaID)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0487",
                    "Can't find formula F-24A for this hour.", _
                    "Key=" & reportKD.keyNOxMassRate, _
                    "TStamp=" & timestamp)
                ' A missing formula raises only a warning, but the hour still counts as failed in
                ' the caller's result.
                retval = False
            End If

            Return retval

        End Function

        ''' <summary>
        ''' F-26A: the mass rate is the fixed factor times adjusted NOx ppm times adjusted stack
        ''' flow; for example, 50 ppm and a flow of 1,000,000 give 0.0000001194 × 50 × 1,000,000 =
        ''' 5.97.
        ''' </summary>
        Private Shared Function PrepareNOxMassRateUsingF26A_OneHour(ByVal usp As IUnitStackPipe, ByVal reportKD As ReportKeysAndDPAs, ByVal hourIndex As Integer) As Boolean

            Dim retval As Boolean = True
            Dim timestamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

            ' Setup requires both arrays whenever a NOx concentration method appears in the
            ' quarter, and that is the only path that reaches this routine.
            Dim noxppmValue As TermiteDecimal = reportKD.dpaNOxppmValueAdj.GetValue_Decimal(hourIndex)
            Dim flowValue As TermiteDecimal = reportKD.dpaFlowValueAdj.GetValue_Decimal(hourIndex)

            Dim noxMassValue As TermiteDecimal = TermiteDecimal.Null
            ' A null ppm or flow value is read as zero, giving a mass rate of zero for the hour.
            noxMassValue.Value = 0.0000001194D * noxppmValue.ValueOrZero * flowValue.ValueOrZero
            reportKD.dpaNOxMassRate.SetValue(hourIndex, noxMassValue)

            ' As in the F-24A routine, the formula lookup comes after the value is stored, so a
            ' missing record loses only the formula ID.
            Dim formula As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F_26A, timestamp)
            If formula IsNot Nothing Then
                reportKD.dpaNOxMassRateFormulaID.SetValue(hourIndex, formula.FormulaID)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0488",
                                            "Can't find formula F-26A for this hour.",
                                            "Key=" & reportKD.keyNOxMassRate,
                                            "TStamp=" & timestamp)
                retval = False
            End If

            Return retval

        End Function

        ''' <summary>
        ''' F-26B: the F-26A product is scaled by the dry fraction (100 − moisture) / 100, so
        ''' moisture is a percentage. Continuing the F-26A example with 10 percent moisture gives
        ''' 5.97 × 90 / 100 = 5.373.
        ''' </summary>
        Private Shared Function PrepareNOxMassRateUsingF26B_OneHour(ByVal usp As IUnitStackPipe, ByVal reportKD As ReportKeysAndDPAs, ByVal hourIndex As Integer) As Boolean

            Dim retval As Boolean = True
            Dim timestamp As Date = reportKD.dpaUnitTime.TimestampForIndex(hourIndex)

            Dim noxppmValue As TermiteDecimal = reportKD.dpaNOxppmValueAdj.GetValue_Decimal(hourIndex)
            Dim flowValue As TermiteDecimal = reportKD.dpaFlowValueAdj.GetValue_Decimal(hourIndex)

            Dim moistureValue As TermiteDecimal
            ' A moisture default method takes precedence over hourly moisture data. If no matching
            ' default is found, moistureValue is never assigned here and the hour fails.
            If usp.IsMonMethodDefined_(MonMethodCategory.MoistureDefault, timestamp) Then
                ' The default is looked up at the hour's timestamp with the MOIS parameter, the
                ' "NFS" code and the MS purpose, passing Nothing as the last argument.
                Dim defMoisture As MonitoringDefaultData = usp.GetMonitoringDefault_(timestamp, DefaultParameterCodeType.MOIS, "NFS",
                                                                                     DefaultPurposeCodeType.MS, Nothing)
                If defMoisture IsNot Nothing Then
                    ' DefaultValue is converted with CType, so its runtime type must convert to
                    ' TermiteDecimal.
                    moistureValue = CType(defMoisture.DefaultValue, TermiteDecimal)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1453",
                                                "Can't find the default moisture in the monitoring plan for this hour.",
                                                "Key=" & reportKD.keyNOxMassRate,
                                                "TStamp=" & timestamp)
                    retval = False
                End If
            Else
                ' Hourly moisture comes from dpaMoistureValue, which Setup requires only when
                ' F-26B and a moisture CEM method both appear in the quarter.
                moistureValue = reportKD.dpaMoistureValue.GetValue_Decimal(hourIndex)
            End If

            Dim noxMassValue As TermiteDecimal = TermiteDecimal.Null
            ' A null moisture value is read as zero, which leaves the F-26A result unscaled; 100
            ' percent moisture would give zero.
            noxMassValue.Value = 0.0000001194D * noxppmValue.ValueOrZero * flowValue.ValueOrZero * (100 - moistureValue.ValueOrZero) / 100
            reportKD.dpaNOxMassRate.SetValue(hourIndex, noxMassValue)

            Dim formula As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.F_26B, timestamp)
            If formula IsNot Nothing Then
                reportKD.dpaNOxMassRateFormulaID.SetValue(hourIndex, formula.FormulaID)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0851",
                                            "Can't find formula F-26B for this hour.",
                                            "Key=" & reportKD.keyNOxMassRate,
                                            "TStamp=" & timestamp)
                retval = False
            End If

            Return retval

        End Function

        ''' <summary>
        ''' Holds the dictionary keys and data arrays for one location and quarter. Setup must run
        ''' first. InitNOxMassDPAs then replaces the two output arrays, the per-hour routines fill
        ''' them by index, and SaveNewReportDPAs hands them to the dictionary that was passed to
        ''' Setup.
        ''' </summary>
        Friend Class ReportKeysAndDPAs
            'Locations of each DPA in the report hourly data
            Public keyUnitTime As String
            ''' <summary>
            ''' Keys for data not needed in the quarter are never assembled and stay Nothing; Setup
            ''' still fetches with them but checks the result only for needed data.
            ''' </summary>
            Public keyUnitHIRate As String
            Public keyUnitHIRateFormulaID As String
            Public keyNOxppmValueAdj As String
            Public keyNOxppmMODC As String
            Public keyFlowValueAdj As String
            Public keyMoistureValue As String
            Public keyNOxRateValueAdj As String
            Public keyNOxRateMODC As String
            Public keyNOxRateAESummaryValue As String
            Public keyNOxMassRate As String
            Public keyNOxMassRateFormulaID As String

            'DPAs associated with each key
            Public dpaUnitTime As IDPANumeric
            ''' <summary>
            ''' Setup fetches each of these arrays from the report, and InitNOxMassDPAs later
            ''' replaces the two NOx mass arrays with new ones.
            ''' </summary>
            Public dpaUnitHIRate As IDPANumeric
            Public dpaUnitHIRateFormulaID As IDPA
            Public dpaNOxRateValueAdj As IDPANumeric
            Public dpaNOxRateMODC As IDPANumeric
            Public dpaNOxRateAESummaryValue As IDPANumeric
            Public dpaNOxppmValueAdj As IDPANumeric
            Public dpaNOxppmMODC As IDPANumeric
            Public dpaFlowValueAdj As IDPANumeric
            Public dpaMoistureValue As IDPANumeric
            Public dpaNOxMassRate As IDPANumeric
            Public dpaNOxMassRateFormulaID As IDPA

            'Other private data
            Private mReportHourlyData As DPADictionary
            Private mStepNumber As KDShortStep

            ''' <summary>
            ''' An hour counts as operating when its op-time value is above zero, and a null value
            ''' counts as zero. Because this is the default property, rkd(i) means the same as
            ''' rkd.IsOpHour(i).
            ''' </summary>
            Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
                Get
                    Return dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0
                End Get
            End Property

            ''' <summary>
            ''' Raises a warning for each needed array that is missing and keeps checking, so all
            ''' gaps are reported in one pass instead of stopping at the first. Returns False if any
            ''' check fails, and the caller then creates and saves nothing.
            ''' </summary>
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
                                  ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, _
                                  ByVal stepNumber As KDShortStep) As Boolean

                Dim retval As Boolean = True

                Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
                ' Kept so that SaveNewReportDPAs adds the new arrays to this same dictionary.
                mReportHourlyData = reportHourlyData
                mStepNumber = stepNumber

                'Determine whether we need data for NOx concentration method, emission rate method, or heat input formula.
                Dim needNOxppmData As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxConcentration, firstDateInQuarter, lastDateInQuarter)
                Dim needNOxRateData As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_any, firstDateInQuarter, lastDateInQuarter)
                ' aeFormulaExists tests for a NOxRateAE method in the quarter; it decides whether
                ' the AE summary key is built and checked.
                Dim aeFormulaExists As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRateAE, firstDateInQuarter, lastDateInQuarter)
                ' The adjusted rate, which NOxRate prepares for a CEM method, is needed in that method's hours.
                Dim needNOxRateAdj As Boolean = needNOxRateData AndAlso (Not aeFormulaExists OrElse usp.IsMonMethodDefined_(MonMethodCategory.NOxEmissionRate, firstDateInQuarter, lastDateInQuarter))
                Dim hiFormulaExists As Boolean = usp.IsFormulaDefined_(EquationCodeType.F_26B, firstDateInQuarter, lastDateInQuarter)
                ' Moisture data is needed only when F-26B appears in the quarter together with an
                ' hourly moisture method (measured, or from wet and dry O2). Only then is the
                ' moisture key built and its array checked below.
                If hiFormulaExists Then hiFormulaExists = usp.IsMonMethodDefined_(MonMethodCategory.MoistureCEM, firstDateInQuarter, lastDateInQuarter)

                ' needsHIRate governs only the formula ID check below; the heat input rate array
                ' itself is checked whenever a rate method appears.
                Dim needsHIRate As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.UnitStackPipeHIRate, firstDateInQuarter, lastDateInQuarter)

                'Create keys
                keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                ' The op-time, heat input and NOx mass keys are assembled for every location,
                ' whatever methods the quarter has.
                keyUnitHIRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIRate, Nothing)
                keyUnitHIRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_HIFormulaID, Nothing)
                ' The concentration keys, including flow, are built only when a concentration
                ' method appears; the moisture key also needs the narrowed F-26B flag.
                If needNOxppmData Then
                    keyNOxppmValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_ValueAdj, Nothing)
                    keyNOxppmMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxppm_MODC, Nothing)
                    keyFlowValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Flow_ValueAdj, Nothing)
                    If hiFormulaExists Then keyMoistureValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Moisture_Value, Nothing)
                End If
                ' The adjusted NOx rate and its MODC are loaded for the hours of a CEM method, or
                ' when no AE method appears in the quarter. With an AE method, the AE summary
                ' value is loaded as well.
                If needNOxRateAdj Then
                    keyNOxRateValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_ValueAdj, Nothing)
                    keyNOxRateMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_MODC, Nothing)
                End If
                If needNOxRateData Then
                    If aeFormulaExists Then
                        keyNOxRateAESummaryValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRateAESummary_Value, Nothing)
                    End If
                End If
                ' The NOx mass keys serve both to test below whether output already exists and,
                ' through InitNOxMassDPAs, as the keys of the new arrays.
                keyNOxMassRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxMass_MassRate, Nothing)
                keyNOxMassRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxMass_FormulaID, Nothing)

                'Get existing DPAs
                dpaUnitTime = reportHourlyData.ItemOrNothing(keyUnitTime)
                ' A missing op-time array is recorded but does not stop Setup, so the remaining
                ' checks still report their warnings.
                If dpaUnitTime Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0473", _
                        "Unit/stack/pipe op time data is missing. Can't prepare NOx mass emissions data.",
                        "Key=" & keyUnitTime)
                    retval = False
                Else
                    ' With no operating hours, Setup returns True early and fetches and checks
                    ' nothing more; the caller then returns on its own op-hour test before using
                    ' any other array.
                    If Not dpaUnitTime.IsAnyValueNonZero() Then Setup = retval : Exit Function 'Nothing to do
                End If
                ' Every array is fetched before any checking, including arrays the quarter does
                ' not need.
                dpaNOxppmValueAdj = reportHourlyData.ItemOrNothing(keyNOxppmValueAdj)
                dpaNOxppmMODC = reportHourlyData.ItemOrNothing(keyNOxppmMODC)
                dpaFlowValueAdj = reportHourlyData.ItemOrNothing(keyFlowValueAdj)
                dpaUnitHIRate = reportHourlyData.ItemOrNothing(keyUnitHIRate)
                dpaUnitHIRateFormulaID = reportHourlyData.ItemOrNothing(keyUnitHIRateFormulaID)
                dpaNOxRateValueAdj = reportHourlyData.ItemOrNothing(keyNOxRateValueAdj)
                dpaNOxRateMODC = reportHourlyData.ItemOrNothing(keyNOxRateMODC)
                dpaNOxRateAESummaryValue = reportHourlyData.ItemOrNothing(keyNOxRateAESummaryValue)
                dpaMoistureValue = reportHourlyData.ItemOrNothing(keyMoistureValue)
                dpaNOxMassRate = reportHourlyData.ItemOrNothing(keyNOxMassRate)
                dpaNOxMassRateFormulaID = reportHourlyData.ItemOrNothing(keyNOxMassRateFormulaID)

                'Error check, depending on which step we're working on
                If needNOxppmData Then
                    If dpaNOxppmValueAdj Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0474", _
                            "NOx ppm data is missing. Can't prepare NOx mass emissions data.",
                            "Key=" & keyNOxppmValueAdj)
                        retval = False
                    End If
                    If dpaNOxppmMODC Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0475", _
                            "NOx ppm MODC data is missing. Can't prepare NOx mass emissions data.",
                            "Key=" & keyNOxppmMODC)
                        retval = False
                    End If
                    If dpaFlowValueAdj Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0476", _
                            "Stack flow data is missing. Can't prepare NOx mass emissions data.",
                            "Key=" & keyFlowValueAdj)
                        retval = False
                    End If
                    If hiFormulaExists AndAlso dpaMoistureValue Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0850",
                                                    "Moisture data is missing.  Can't prepare NOx mass emissions data.",
                                                    "Key=" & keyMoistureValue)
                        retval = False
                    End If
                End If

                ' The heat input rate array is required only for rate methods, since the F-24A
                ' routine is the only one that reads it.
                If needNOxRateData AndAlso dpaUnitHIRate Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0477", _
                        "Unit/stack/pipe heat input rate data is missing. Can't prepare NOx mass emissions data.",
                        "Key=" & keyUnitHIRate)
                    retval = False
                End If

                If needsHIRate AndAlso dpaUnitHIRateFormulaID Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0478",
                        "Unit/stack/pipe HI rate formula ID data is missing. Can't prepare NOx mass emissions data.",
                        "Key=" & keyUnitHIRateFormulaID)
                    retval = False
                End If

                ' With an AE method but no CEM method, the adjusted rate and its MODC are not
                ' required; only the AE summary value is.
                If needNOxRateData Then
                    If needNOxRateAdj Then
                        If dpaNOxRateValueAdj Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0479", _
                                "NOx emission rate data is missing. Can't prepare NOx mass emissions data.",
                                "Key=" & keyNOxRateValueAdj)
                            retval = False
                        End If
                        If dpaNOxRateMODC Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0480", _
                                "NOx emission rate MODC data is missing. Can't prepare NOx mass emissions data.",
                                "Key=" & keyNOxRateMODC)
                            retval = False
                        End If
                    End If
                    If aeFormulaExists Then
                        If dpaNOxRateAESummaryValue Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0739", _
                                "NOx emission rate data is missing. Can't prepare NOx mass emissions data.",
                                "Key=" & keyNOxRateAESummaryValue)
                            retval = False
                        End If
                    End If
                End If

                ' Returning False for existing output makes the caller stop before
                ' InitNOxMassDPAs, so arrays already in the report are neither replaced nor added
                ' a second time.
                If stepNumber = KDShortStep.Step1_DataPrep Then
                    'May have a problem when processing HI units - The software won't calculate them if NOx mass values already exist, 
                    'for example, if HI values are generated before NOx concentration or rate data becomes available and then are 
                    'reprocessed in mid-stream.  The solution is to calculate the HI and NOx mass values in the same pass, OR 
                    '(preferably) prepare all the data for a quarter before doing any QA evaluation.

                    If dpaNOxMassRate IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0481", _
                            "NOx mass emission rate data has already been prepared.",
                            "Key=" & keyNOxMassRate)
                        retval = False
                    End If
                    If dpaNOxMassRateFormulaID IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0482", _
                            "NOx mass emission formula ID data has already been prepared.",
                            "Key=" & keyNOxMassRateFormulaID)
                        retval = False
                    End If
                End If

                Return retval

            End Function

            Public Sub InitNOxMassDPAs()
                ' Starting at the op-time array's begin date keeps hour indexes aligned with
                ' dpaUnitTime, which the calculation loop walks. This needs dpaUnitTime to be set,
                ' which a successful Setup with operating hours ensures.
                dpaNOxMassRate = New DPANumeric(Of TermiteDecimal)("BEM-0483", dpaUnitTime.BeginDate, keyNOxMassRate)
                ' RoundAllValues in PrepareData_OneUSP applies this setting after all hours are
                ' filled.
                dpaNOxMassRate.RoundingDigits = 1
                dpaNOxMassRateFormulaID = New DPA(Of String)("BEM-0484", dpaUnitTime.BeginDate, keyNOxMassRateFormulaID)
            End Sub

            Public Sub SaveNewReportDPAs()
                ' Called once per location after rounding; each array is added under its own Key
                ' property.
                If dpaNOxMassRate IsNot Nothing Then mReportHourlyData.Add(dpaNOxMassRate.Key, dpaNOxMassRate)
                If dpaNOxMassRateFormulaID IsNot Nothing Then mReportHourlyData.Add(dpaNOxMassRateFormulaID.Key, dpaNOxMassRateFormulaID)
            End Sub

        End Class

    End Class

End Namespace
