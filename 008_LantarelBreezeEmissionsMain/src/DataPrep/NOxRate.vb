' Prepares NOx emission rate report data for each unit, stack or pipe of a monitoring plan for one
' quarter. PrepareData1 computes each operating hour's rate from NOx concentration, a diluent and
' an F-factor, or an MER during unmonitored bypass. Where a primary bypass NOx system exists, it
' chooses between the main and bypass stack results and swaps concentration data to match.
' PrepareData2 then fills PMA and substitutes missing hours through DataSubst. It afterwards
' applies concentration swaps marked in the stack type and re-codes the unreported stack's MODCs.
' Each step runs Setup, InitDPAs, the calculation, then SaveNewReportDPAs, which publishes the new
' arrays.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.General


Namespace Lantarel.Breeze.EmissionsMain.DataPrep
    Public Class NOxRate

        ''' <summary>
        ''' Private so the class, which exposes only shared members, cannot be instantiated; callers
        ''' use PrepareData1 and PrepareData2 directly.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Gathers the keys and arrays this preparation reads from the raw hourly dictionary for
        ''' one unit/stack/pipe. One instance is built for the main stack and, when a primary bypass
        ''' NOx system exists, a second one that uses the PB variants of the MID and bias keys. The
        ''' arrays stay Nothing until Setup runs, and any of them may still be Nothing afterwards
        ''' when the dictionary has no entry for its key.
        ''' </summary>
        Private Class RawKeysAndDPAs

            ''' <summary>
            ''' Keys combine the plan's ORIS code, the unit/stack/pipe ID and a parameter enum
            ''' through AssembleItemName; they are kept so error messages can quote the exact key
            ''' that was looked up.
            ''' </summary>
            Public keyMID As String
            Public keyBias As String
            Public keyNOxUnmonitoredBypassInUse As String
            Public keyNOxAddonControlStatus As String

            ''' <summary>
            ''' The MID array is read as plain IDPA because it holds text; bias, bypass flag and
            ''' add-on control status are numeric and are read through GetValue_Decimal.
            ''' </summary>
            Public dpaMID As IDPA
            Public dpaBias As IDPANumeric
            Public dpaNOxUnmonitoredBypassInUse As IDPANumeric
            Public dpaNOxAddonControlStatus As IDPANumeric

            ''' <summary>
            ''' Fills the keys and arrays and reports whether the required arrays exist, raising one
            ''' error per missing array rather than stopping at the first, so a single run lists
            ''' every gap. MID and bias are always required. The bypass flag is required only when
            ''' the quarter has a NOx rate with unmonitored bypass method or a NOx
            ''' concentration/flow method. The add-on control status array is never checked here and
            ''' may be Nothing. With usePBData True, only the MID and bias keys change; the bypass
            ''' flag and control status keys are the same for both stacks.
            ''' </summary>
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date _
                                  , ByVal rawHourlyData As DPADictionary, ByVal usePBData As Boolean) As Boolean

                Dim retVal As Boolean = True

                ' Method checks are made over the span from the quarter's first date to its last
                ' date-time, not for a single hour.
                Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
                Dim hasNOxEmissionRateMonitoringMethodThisQuarter As Boolean = _
                    usp.IsMonMethodDefined_(MonMethodCategory.NOxRateWithUnmonitoredBypass, firstDateInQuarter, lastDateInQuarter)
                Dim hasNOxConcOrFlowMonitoringMethodThisQuarter As Boolean = _
                    usp.IsMonMethodDefined_(MonMethodCategory.NOxConcAndEquationsOr_NOxFlowAndFuelFlow, firstDateInQuarter, lastDateInQuarter)

                keyMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_MID)
                keyBias = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_Bias)
                keyNOxUnmonitoredBypassInUse = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_NOxBypass)
                keyNOxAddonControlStatus = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_NOxControlStatus)

                ' Overwrites the two main-stack keys built just above, so the PB instance looks up
                ' only the PB MID and bias arrays.
                If usePBData Then
                    keyMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_MID_PB)
                    keyBias = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_Bias_PB)
                End If

                ' ItemOrNothing leaves a field Nothing when its key is absent; the checks below
                ' turn that into an error message and a False result.
                dpaMID = rawHourlyData.ItemOrNothing(keyMID)
                dpaBias = rawHourlyData.ItemOrNothing(keyBias)
                dpaNOxUnmonitoredBypassInUse = rawHourlyData.ItemOrNothing(keyNOxUnmonitoredBypassInUse)
                dpaNOxAddonControlStatus = rawHourlyData.ItemOrNothing(keyNOxAddonControlStatus)

                If dpaMID Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0375", "NOx emission rate MID data does not exist." _
                                                , New String() {"Key=" & keyMID})
                    retVal = False
                End If

                If dpaBias Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0376", "NOx emission rate bias factor data does not exist. Can't prepare NOx emission rate data." _
                                                , New String() {"Key=" & keyBias})
                    retVal = False
                End If

                ' Without either method category the bypass flag is optional and may stay Nothing
                ' without any message.
                If hasNOxEmissionRateMonitoringMethodThisQuarter OrElse hasNOxConcOrFlowMonitoringMethodThisQuarter Then
                    If dpaNOxUnmonitoredBypassInUse Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0377", "NOx bypass flag data does not exist. Can't prepare NOx emission rate data." _
                                                , New String() {"Key=" & keyNOxUnmonitoredBypassInUse})
                        retVal = False
                    End If
                End If

                Return retVal

            End Function

        End Class


        ''' <summary>
        ''' Gathers the report-dictionary keys and arrays for NOx emission rate at one processing
        ''' step. mStepNumber decides which arrays Setup requires to be absent, which InitDPAs
        ''' creates and which SaveNewReportDPAs adds. Step1_PreMDS owns MID, bias, value,
        ''' bias-adjusted value, MODC, formula ID and stack type. Step2_MDS owns PMA.
        ''' Step3_NOxRatePrep creates nothing and works through the arrays Setup loaded. The three
        ''' MonitoringDefaultData arrays hold plan defaults per hour rather than reported values.
        ''' </summary>
        Friend Class ReportKeysAndDPAs

            ''' <summary>
            ''' Report keys are built through ReportedHourlyData.AssembleKey; they are quoted in
            ''' messages and become the keys of the arrays InitDPAs creates.
            ''' </summary>
            Public keyUnitTime As String
            Public keyUnitFdFactor As String
            Public keyUnitFcFactor As String
            Public keyUnitFuelCode As String
            Public keyNOxRateMID As String
            Public keyNOxRatePMA As String
            Public keyNOxRateBias As String
            Public keyNOxRateValue As String
            Public keyNOxRateValueAdj As String
            Public keyNOxRateFormulaID As String
            Public keyNOxRateMODC As String
            Public keyNOxRateStackType As String

            ''' <summary>
            ''' Unit operating time per hour; its Count, timestamps and BeginDate set the hour index
            ''' range and start date for every array this class creates.
            ''' </summary>
            Public dpaUnitTime As IDPANumeric
            Public dpaUnitFdFactor As IDPANumeric
            Public dpaUnitFcFactor As IDPANumeric
            Public dpaUnitFuelCode As IDPA
            Public dpaNOxRateMID As IDPA
            Public dpaNOxRatePMA As IDPANumeric
            Public dpaNOxRateBias As IDPANumeric
            Public dpaNOxRateValue As IDPANumeric
            Public dpaNOxRateValueAdj As IDPANumeric
            Public dpaNOxRateFormulaID As IDPA
            Public dpaNOxRateMODC As IDPANumeric
            Public dpaNOxRateStackType As IDPA

            ''' <summary>
            ''' Default-value arrays taken from the monitoring plan for the quarter. The diluent
            ''' caps are loaded only at Step1_PreMDS, so GetO2DiluentCap and GetCO2DiluentCap return
            ''' null at later steps.
            ''' </summary>
            Public dpaO2DiluentCap As DPA(Of MonitoringDefaultData)
            Public dpaCO2DiluentCap As DPA(Of MonitoringDefaultData)
            Public dpaNOxMER As DPA(Of MonitoringDefaultData)

            ''' <summary>
            ''' The dictionary passed to Setup; SaveNewReportDPAs adds the new arrays to this same
            ''' instance, so the caller sees them without any return value.
            ''' </summary>
            Private mReportHourlyData As DPADictionary
            Private mStepNumber As KDStep


            ''' <summary>
            ''' Default property, so callers can write reportKD(index) or .IsOpHour(index). An hour
            ''' counts as operating when its unit time is above zero, and a null time counts as
            ''' zero. Example: 0.25 gives True; 0 or null gives False.
            ''' </summary>
            Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
                Get
                    Return dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0
                End Get
            End Property


            ''' <summary>
            ''' Returns the plan's MER default for the hour. It returns null when the MER array was
            ''' not found or holds no default for that hour. Callers test IsNullOrZero, so a zero
            ''' MER is treated the same as no MER.
            ''' </summary>
            Public Function GetMER(ByVal index As Integer) As TermiteDecimal
                If dpaNOxMER IsNot Nothing Then
                    Dim md As MonitoringDefaultData = dpaNOxMER.GetValue(index)
                    If md IsNot Nothing Then
                        Return md.DefaultValue
                    End If
                End If
                Return TermiteDecimal.Null
            End Function


            ''' <summary>
            ''' Follows the same null rules as GetMER; it returns null at every step other than
            ''' Step1_PreMDS, because only that step loads the cap arrays.
            ''' </summary>
            Public Function GetO2DiluentCap(ByVal index As Integer) As TermiteDecimal
                If dpaO2DiluentCap IsNot Nothing Then
                    Dim md As MonitoringDefaultData = dpaO2DiluentCap.GetValue(index)
                    If md IsNot Nothing Then
                        Return md.DefaultValue
                    End If
                End If
                Return TermiteDecimal.Null
            End Function


            ''' <summary>
            ''' CO2 counterpart of GetO2DiluentCap, with the same null rules.
            ''' </summary>
            Public Function GetCO2DiluentCap(ByVal index As Integer) As TermiteDecimal
                If dpaCO2DiluentCap IsNot Nothing Then
                    Dim md As MonitoringDefaultData = dpaCO2DiluentCap.GetValue(index)
                    If md IsNot Nothing Then
                        Return md.DefaultValue
                    End If
                End If
                Return TermiteDecimal.Null
            End Function

            ''' <summary>
            ''' Builds every key, loads the arrays and checks the preconditions for stepNumber,
            ''' raising one message per failed check. Unit time is required at every step. When unit
            ''' time exists but has no non-zero hour, the method returns at once and skips every
            ''' later check, since nothing will be calculated. Step1_PreMDS also needs the F-factors
            ''' that the quarter's O2 or CO2 usage calls for, and needs all its output arrays to be
            ''' absent. Both Step1 and Step2 need the PMA array to be absent.
            ''' </summary>
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date _
                                  , ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDStep, ByVal usePBData As Boolean) As Boolean

                Dim retVal As Boolean = True

                Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

                ' Usage objects cover the whole quarter. Only their IsUsedForNOxRate answers are
                ' read, to decide whether a missing Fd- or Fc-factor array is an error.
                Dim o2Usage As O2ConcUsage = New O2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)
                Dim co2Usage As CO2ConcUsage = New CO2ConcUsage(usp, firstDateInQuarter, lastDateInQuarter)

                Dim hasFuelSpecificNOxMERMonMethodThisQuarter As Boolean = _
                    usp.IsMonMethodDefined_(MonMethodCategory.FuelSpecificNOxMERForUnmonitoredStack, firstDateInQuarter, lastDateInQuarter)

                ' Stored for InitDPAs and SaveNewReportDPAs, which must run after this Setup and
                ' then act on the same dictionary and step.
                mReportHourlyData = reportHourlyData
                mStepNumber = stepNumber

                keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Unit_Time)
                keyUnitFdFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Unit_FdFactor)
                keyUnitFcFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Unit_FcFactor)
                keyUnitFuelCode = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Unit_FuelCode)
                keyNOxRateMID = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.NOxRate_MID)
                keyNOxRatePMA = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.NOxRate_PMA)
                keyNOxRateBias = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.NOxRate_Bias)
                keyNOxRateValue = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.NOxRate_Value)
                keyNOxRateValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.NOxRate_ValueAdj)
                keyNOxRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.NOxRate_FormulaID)
                keyNOxRateMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.NOxRate_MODC)
                keyNOxRateStackType = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.NOxRate_StackType)

                ' The MER default is looked up with the "NFS" code and DATASUB purpose at every
                ' step. Diluent caps use the BACKUP purpose and are loaded only for the Step1 rate
                ' calculation.
                dpaNOxMER = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, DefaultParameterCodeType.MER, "NFS", DefaultPurposeCodeType.DATASUB, Nothing)
                If stepNumber = KDStep.Step1_PreMDS Then
                    dpaO2DiluentCap = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, DefaultParameterCodeType.O2CAP, "NFS", DefaultPurposeCodeType.BACKUP, Nothing)
                    dpaCO2DiluentCap = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, DefaultParameterCodeType.CO2CAP, "NFS", DefaultPurposeCodeType.BACKUP, Nothing)
                End If

                dpaUnitTime = reportHourlyData.ItemOrNothing(keyUnitTime)
                dpaUnitFuelCode = reportHourlyData.ItemOrNothing(keyUnitFuelCode)
                ' F-factor arrays are loaded only at Step1_PreMDS and stay Nothing at later steps.
                If stepNumber = KDStep.Step1_PreMDS Then
                    dpaUnitFdFactor = reportHourlyData.ItemOrNothing(keyUnitFdFactor)
                    dpaUnitFcFactor = reportHourlyData.ItemOrNothing(keyUnitFcFactor)
                End If

                ' Every output array is loaded whatever the step. Step2 and Step3 read the Step1
                ' results through these fields, while Step1 treats any non-Nothing result below as
                ' an error.
                dpaNOxRateMID = reportHourlyData.ItemOrNothing(keyNOxRateMID)
                dpaNOxRatePMA = reportHourlyData.ItemOrNothing(keyNOxRatePMA)
                dpaNOxRateBias = reportHourlyData.ItemOrNothing(keyNOxRateBias)
                dpaNOxRateValue = reportHourlyData.ItemOrNothing(keyNOxRateValue)
                dpaNOxRateValueAdj = reportHourlyData.ItemOrNothing(keyNOxRateValueAdj)
                dpaNOxRateFormulaID = reportHourlyData.ItemOrNothing(keyNOxRateFormulaID)
                dpaNOxRateMODC = reportHourlyData.ItemOrNothing(keyNOxRateMODC)
                dpaNOxRateStackType = reportHourlyData.ItemOrNothing(keyNOxRateStackType)

                If dpaUnitTime Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0378", "Unit/stack op time data is missing. Can't prepare NOx emission rate data." _
                                                , New String() {"Key=" & keyUnitTime})
                    retVal = False
                ElseIf Not dpaUnitTime.IsAnyValueNonZero Then
                    Return retVal 'There are no op hours, so no processing is needed.
                End If
                If stepNumber = KDStep.Step1_PreMDS Then
                    If o2Usage.IsUsedForNOxRate AndAlso dpaUnitFdFactor Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0379", "Unit/stack Fd-Factor data is missing. Can't prepare NOx emission rate data." _
                                                    , New String() {"Key=" & keyUnitFdFactor})
                        retVal = False
                    End If
                    If co2Usage.IsUsedForNOxRate AndAlso dpaUnitFcFactor Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0380", "Unit/stack Fc-Factor data is missing. Can't prepare NOx emission rate data." _
                                                    , New String() {"Key=" & keyUnitFcFactor})
                        retVal = False
                    End If
                End If
                If hasFuelSpecificNOxMERMonMethodThisQuarter AndAlso dpaUnitFuelCode Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0381", "Unit/stack fuel type data is missing. Can't prepare NOx emission rate data." _
                                                , New String() {"Key=" & keyUnitFuelCode})
                    retVal = False
                End If

                ' At Step1 the outputs must not exist yet. InitDPAs creates fresh arrays and
                ' SaveNewReportDPAs adds them, so finding any of them already in the dictionary
                ' means this data was prepared before, and the step refuses to run.
                If stepNumber = KDStep.Step1_PreMDS Then
                    If dpaNOxRateMID IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0388", "NOx emission rate MID data has already been prepared." _
                            , New String() {"Key=" & keyNOxRateMID})
                        retVal = False
                    End If
                    If dpaNOxRateBias IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0389", "NOx emission rate bias factor data has already been prepared." _
                            , New String() {"Key=" & keyNOxRateBias})
                        retVal = False
                    End If
                    If dpaNOxRateValue IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0390", "NOx emission rate lb/mmbtu data has already been prepared." _
                            , New String() {"Key=" & keyNOxRateValue})
                        retVal = False
                    End If
                    If dpaNOxRateValueAdj IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0391", "NOx emission rate bias-adjusted lb/mmbtu data has already been prepared." _
                            , New String() {"Key=" & keyNOxRateValueAdj})
                        retVal = False
                    End If
                    If dpaNOxRateMODC IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0392", "NOx emission rate MODC data has already been prepared." _
                            , New String() {"Key=" & keyNOxRateMODC})
                        retVal = False
                    End If
                    If dpaNOxRateFormulaID IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0393", "NOx emission rate formula ID data has already been prepared." _
                            , New String() {"Key=" & keyNOxRateFormulaID})
                        retVal = False
                    End If
                    If dpaNOxRateStackType IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1295", "NOx emission rate stack type data has already been prepared." _
                            , New String() {"Key=" & keyNOxRateStackType})
                        retVal = False
                    End If

                End If

                ' Relies on the KDStep order: Step1_PreMDS and Step2_MDS both compare at or below
                ' Step2_MDS, so PMA must be absent at both steps, while Step3 skips this check.
                If stepNumber <= KDStep.Step2_MDS Then
                    If dpaNOxRatePMA IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0394", "NOx emission rate PMA data has already been prepared." _
                            , New String() {"Key=" & keyNOxRatePMA})
                        retVal = False
                    End If
                End If

                Return retVal

            End Function


            ''' <summary>
            ''' Creates empty output arrays for the current step, each starting at unit time's
            ''' BeginDate and keyed by the keys from Setup. It must follow a successful Setup,
            ''' because it reads dpaUnitTime. Rate values and bias keep 3 decimal places and PMA
            ''' keeps 1. MODC is stored as integers, and MID, formula ID and stack type are stored
            ''' as text. At Step3 nothing is created, so the fields keep the arrays Setup loaded.
            ''' </summary>
            Public Sub InitDPAs()

                If mStepNumber = KDStep.Step1_PreMDS Then
                    dpaNOxRateMID = New DPA(Of String)("BEM-0395", dpaUnitTime.BeginDate, keyNOxRateMID)
                    dpaNOxRateBias = New DPANumeric(Of TermiteDecimal)("BEM-0396", dpaUnitTime.BeginDate, keyNOxRateBias)
                    dpaNOxRateBias.RoundingDigits = 3
                    dpaNOxRateValue = New DPANumeric(Of TermiteDecimal)("BEM-0397", dpaUnitTime.BeginDate, keyNOxRateValue)
                    dpaNOxRateValue.RoundingDigits = 3
                    dpaNOxRateValueAdj = New DPANumeric(Of TermiteDecimal)("BEM-0400", dpaUnitTime.BeginDate, keyNOxRateValueAdj)
                    dpaNOxRateValueAdj.RoundingDigits = 3
                    dpaNOxRateMODC = New DPANumeric(Of Integer)("BEM-0398", dpaUnitTime.BeginDate, keyNOxRateMODC)
                    dpaNOxRateFormulaID = New DPA(Of String)("BEM-0399", dpaUnitTime.BeginDate, keyNOxRateFormulaID)
                    dpaNOxRateStackType = New DPA(Of String)("BEM-1296", dpaUnitTime.BeginDate, keyNOxRateStackType)
                ElseIf mStepNumber = KDStep.Step2_MDS Then
                    dpaNOxRatePMA = New DPANumeric(Of TermiteDecimal)("BEM-0401", dpaUnitTime.BeginDate, keyNOxRatePMA)
                    dpaNOxRatePMA.RoundingDigits = 1
                End If

            End Sub

            ''' <summary>
            ''' Publishes the arrays InitDPAs created for the current step into the report
            ''' dictionary; Step3 adds nothing. The Nothing checks skip any array that was never
            ''' created.
            ''' </summary>
            Public Sub SaveNewReportDPAs()

                If mStepNumber = KDStep.Step1_PreMDS Then
                    If dpaNOxRateMID IsNot Nothing Then mReportHourlyData.Add(dpaNOxRateMID.Key, dpaNOxRateMID)
                    If dpaNOxRateBias IsNot Nothing Then mReportHourlyData.Add(dpaNOxRateBias.Key, dpaNOxRateBias)
                    If dpaNOxRateValue IsNot Nothing Then mReportHourlyData.Add(dpaNOxRateValue.Key, dpaNOxRateValue)
                    If dpaNOxRateValueAdj IsNot Nothing Then mReportHourlyData.Add(dpaNOxRateValueAdj.Key, dpaNOxRateValueAdj)
                    If dpaNOxRateMODC IsNot Nothing Then mReportHourlyData.Add(dpaNOxRateMODC.Key, dpaNOxRateMODC)
                    If dpaNOxRateFormulaID IsNot Nothing Then mReportHourlyData.Add(dpaNOxRateFormulaID.Key, dpaNOxRateFormulaID)
                    If dpaNOxRateStackType IsNot Nothing Then mReportHourlyData.Add(dpaNOxRateStackType.Key, dpaNOxRateStackType)
                ElseIf mStepNumber = KDStep.Step2_MDS Then
                    If dpaNOxRatePMA IsNot Nothing Then mReportHourlyData.Add(dpaNOxRatePMA.Key, dpaNOxRatePMA)
                End If

            End Sub


        End Class


#Region "Preparation"

        ''' <summary>
        ''' Runs the first step for every unit, stack and pipe in the plan. Results are combined
        ''' with And rather than AndAlso, so a failure for one unit still lets the rest be prepared.
        ''' The result is False if any unit failed.
        ''' </summary>
        Public Shared Function PrepareData1(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan _
                                            , ByVal firstDateInQuarter As Date _
                                            , ByVal rawHourlyData As DPADictionary _
                                            , ByVal reportHourlyData As DPADictionary _
                                            ) As Boolean

            Dim retVal As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                retVal = retVal And PrepareData1_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)
            Next

            Return retVal

        End Function

        ''' <summary>
        ''' Prepares Step1 NOx emission rates for one unit/stack/pipe, and returns True without work
        ''' when the quarter has no NOx emission rate method. A primary bypass NOx system found at
        ''' the quarter's first or last date adds a PB set of helpers beside the main set. Every
        ''' Setup call runs, so every missing input gets reported, and calculation starts only if
        ''' all of them passed. The concentration and diluent helpers use Step3_NOxRatePrep because
        ''' this step reads, and may swap, their existing arrays instead of creating them.
        ''' </summary>
        Private Shared Function PrepareData1_OneUSP(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan _
                                                    , ByVal usp As IUnitStackPipe _
                                                    , ByVal firstDateInQuarter As Date _
                                                    , ByVal rawHourlyData As DPADictionary _
                                                    , ByVal reportHourlyData As DPADictionary _
                                                    ) As Boolean

            Dim retVal As Boolean = True

            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            If Not usp.IsMonMethodDefined_(MonMethodCategory.NOxEmissionRate, firstDateInQuarter, lastDateInQuarter) Then
                Return retVal
            End If

            ' Checked only at the quarter's two ends; Prepare1NOxRate checks the bypass system
            ' again at each hour before using the PB helpers.
            Dim isMultiStackPipe As Boolean = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) IsNot Nothing OrElse _
                                              usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInQuarter) IsNot Nothing
            If Not isMultiStackPipe Then
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1167", "Primary Bypass NOX rate system not defined.")
            End If

            ' PB helpers stay Nothing for single-stack units; Prepare1NOxRate touches them only
            ' inside its per-hour bypass-system check.
            Dim rawKDMain As New RawKeysAndDPAs
            Dim rawKDPB As RawKeysAndDPAs = Nothing

            Dim reportKDNOxRateMain As New ReportKeysAndDPAs
            Dim reportKDNOxRatePB As ReportKeysAndDPAs = Nothing

            Dim reportKDNOxConcMain As New NOxConc.ReportKeysAndDPAs
            Dim reportKDNOxConcPB As NOxConc.ReportKeysAndDPAs = Nothing

            Dim reportKDO2Main As New O2.ReportKeysAndDPAs
            Dim reportKDO2PB As O2.ReportKeysAndDPAs = Nothing

            Dim reportKDCO2Main As New CO2Conc.ReportKeysAndDPAs
            Dim reportKDCO2PB As CO2Conc.ReportKeysAndDPAs = Nothing

            retVal = retVal And rawKDMain.Setup(mp, usp, firstDateInQuarter, rawHourlyData, False)
            retVal = retVal And reportKDNOxRateMain.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS, False)
            retVal = retVal And reportKDNOxConcMain.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, isMultiStackPipe, False)
            retVal = retVal And reportKDO2Main.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, False)
            retVal = retVal And reportKDCO2Main.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, False)

            If isMultiStackPipe Then
                rawKDPB = New RawKeysAndDPAs
                reportKDNOxRatePB = New ReportKeysAndDPAs
                reportKDNOxConcPB = New NOxConc.ReportKeysAndDPAs
                reportKDO2PB = New O2.ReportKeysAndDPAs
                reportKDCO2PB = New CO2Conc.ReportKeysAndDPAs

                retVal = retVal And rawKDPB.Setup(mp, usp, firstDateInQuarter, rawHourlyData, True)
                retVal = retVal And reportKDNOxRatePB.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS, True)
                retVal = retVal And reportKDNOxConcPB.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, isMultiStackPipe, True)
                retVal = retVal And reportKDO2PB.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, True)
                retVal = retVal And reportKDCO2PB.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, True)
            End If

            ' Reaching here with retVal True means main unit time exists, since its Setup fails
            ' without it. An all-zero quarter returns before InitDPAs, so no empty output arrays
            ' are added. The save runs even when Prepare1NOxRate returns False, so partly computed
            ' hours are still published.
            If retVal Then
                If Not reportKDNOxRateMain.dpaUnitTime.IsAnyValueNonZero() Then Return retVal
                reportKDNOxRateMain.InitDPAs()
                retVal = retVal And Prepare1NOxRate(mp, usp, firstDateInQuarter, rawKDMain, rawKDPB, reportKDNOxRateMain, reportKDNOxRatePB, reportKDNOxConcMain, reportKDNOxConcPB, reportKDO2Main, reportKDO2PB, reportKDCO2Main, reportKDCO2PB)
                reportKDNOxRateMain.SaveNewReportDPAs()
            End If

            Return retVal

        End Function

        ''' <summary>
        ''' Computes the Step1 rate for every operating hour and writes value, bias-adjusted value,
        ''' bias, MODC, MID, formula ID and stack type into the main arrays. Each hour takes one of
        ''' three routes. An MER is used when the unmonitored bypass flag is set and an MER method
        ''' applies. Otherwise the formula calculation runs for the main stack. When a primary
        ''' bypass NOx system exists at that hour, both stacks are calculated and one is chosen. The
        ''' counters collect per-hour conditions, so one summary message per condition follows the
        ''' loop.
        ''' </summary>
        Private Shared Function Prepare1NOxRate(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan _
                                                , ByVal usp As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe _
                                                , ByVal firstDateInQuarter As Date _
                                                , ByVal rawKDMain As RawKeysAndDPAs _
                                                , ByVal rawKDPB As RawKeysAndDPAs _
                                                , ByVal reportKDNOxRateMain As ReportKeysAndDPAs _
                                                , ByVal reportKDNOxRatePB As ReportKeysAndDPAs _
                                                , ByVal reportKDNOxConcMain As NOxConc.ReportKeysAndDPAs _
                                                , ByVal reportKDNOxConcPB As NOxConc.ReportKeysAndDPAs _
                                                , ByVal reportKDO2Main As O2.ReportKeysAndDPAs _
                                                , ByVal reportKDO2PB As O2.ReportKeysAndDPAs _
                                                 , ByVal reportKDCO2Main As CO2Conc.ReportKeysAndDPAs _
                                                 , ByVal reportKDCO2PB As CO2Conc.ReportKeysAndDPAs _
                                                ) As Boolean

            Dim countUnmonitoredBypassHours As Integer = 0
            Dim countUnmonitoredBypassNoMERHours As Integer = 0
            Dim countDiluentCapHours As Integer = 0
            Dim countO2DiluentCapMDSHours As Integer = 0
            Dim countCO2DiluentCapMDSHours As Integer = 0
            Dim countMissingHours As Integer = 0
            Dim countInvalidBiasHours As Integer = 0
            Dim countMODC25ProblemHours As Integer = 0

            Dim retVal As Boolean = True

            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            ' These method checks cover the whole quarter, while Prepare1NOxRate_OneHour_GetMER
            ' checks them again at each hour's timestamp.
            Dim usesNOxMERMethod As Boolean = _
                usp.IsMonMethodDefined_(MonMethodCategory.NOxMERForUnmonitoredStack, firstDateInQuarter, lastDateInQuarter)
            Dim usesFuelSpecificNOxMERMethod As Boolean = _
                usp.IsMonMethodDefined_(MonMethodCategory.FuelSpecificNOxMERForUnmonitoredStack, firstDateInQuarter, lastDateInQuarter)
            Dim usesUnmonitorBypassStackMethod As Boolean = usesNOxMERMethod OrElse usesFuelSpecificNOxMERMethod

            ' Having both MER methods in one quarter is an error, but the hourly processing still
            ' runs; only the returned result becomes False.
            If usesNOxMERMethod Then
                If usesFuelSpecificNOxMERMethod Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0402" _
                        , "The monitoring plan defines the use of NOx MER *and* fuel-specific MER for hours when an unmonitored bypass stack is used. Software is not prepared to handle NOx MER and fuel-specific MER in the same quarter.")
                    retVal = False
                End If
            End If

            With reportKDNOxRateMain
                ' The loop runs over unit time's index range, and every array indexed here is read
                ' at the same index; InitDPAs gives the arrays it creates the same start date.
                For index As Integer = 0 To .dpaUnitTime.Count - 1
                    If Not .IsOpHour(index) Then Continue For

                    Dim ts As Date = .dpaUnitTime.TimestampForIndex(index)
                    ' Per-hour results start as null values, MODC X99 and empty text, so any route
                    ' that stops early stores these defaults.
                    Dim rateOK As Boolean = True
                    Dim typicalOK As Boolean = False
                    Dim normalRate As TermiteDecimal = TermiteDecimal.Null
                    Dim normalRateAdj As TermiteDecimal = TermiteDecimal.Null
                    Dim normalBias As TermiteDecimal = TermiteDecimal.Null
                    Dim normalModc As MODCFunctions.MODCEnum = MODCFunctions.MODCEnum.X99
                    Dim midPrimaryBypass As String = ""
                    Dim formulaID As String = ""
                    Dim stackType As String = ""

                    Dim formulaData As MonitoringFormulaData = Nothing
                    Dim isFormulaOK As Boolean = False
                    Dim isDiluentO2Dry As Boolean = False
                    Dim isDiluentCO2 As Boolean = False
                    ' The lookup also reports which diluent the formula uses. A False result
                    ' lowers retVal and later fails the hour, but the bypass MER route below is
                    ' still tried first.
                    isFormulaOK = Prepare1NOxRate_OneHour_FindFormula(usp, reportKDNOxRateMain, index, formulaData, isDiluentO2Dry, isDiluentCO2)
                    retVal = retVal And isFormulaOK

                    'Get the MER value, if MER is used.
                    If usesUnmonitorBypassStackMethod Then
                        ' Read only when an MER method applies. A null flag counts as zero, so the
                        ' hour then follows the formula route; any non-zero flag means the bypass
                        ' was in use.
                        Dim noxUnmonitoredBypassInUse As TermiteDecimal = rawKDMain.dpaNOxUnmonitoredBypassInUse.GetValue_Decimal(index)
                        If Convert.ToBoolean(noxUnmonitoredBypassInUse.ValueOrZero) Then
                            countUnmonitoredBypassHours += 1

                            ' Bypass hours report an MER with MODC X23 and stack type UNMONBYP.
                            ' Only the bias-adjusted value and MODC arrays receive the rate; the
                            ' value, bias and MID arrays stay unset for the hour. On failure
                            ' nothing is stored here, and the jump lands at the failure handling,
                            ' which counts the hour as missing.
                            rateOK = Prepare1NOxRate_OneHour_GetMER(usp, reportKDNOxRateMain, index, MODCFunctions.MODCEnum.X23 _
                                                                    , normalRate, normalModc)
                            If rateOK Then
                                .dpaNOxRateValueAdj.SetValue(index, normalRate)
                                .dpaNOxRateMODC.SetValue(index, normalModc)
                                If isFormulaOK AndAlso formulaData IsNot Nothing Then
                                    .dpaNOxRateFormulaID.SetValue(index, formulaData.FormulaID)
                                End If
                                .dpaNOxRateStackType.SetValue(index, "UNMONBYP")
                            Else
                                countUnmonitoredBypassNoMERHours += 1
                            End If
                            ' The jump skips the main and bypass calculations and the flag
                            ' counters, so a bypass hour never adds to the cap, bias or MODC 25
                            ' counts.
                            GoTo CheckHourFailed
                        End If
                    End If

                    Dim flagDiluentExceedsCap As Boolean = False
                    Dim flagO2DiluentCapMDS As Boolean = False
                    Dim flagCO2DiluentCapMDS As Boolean = False
                    Dim flagInvalidBias As Boolean = False
                    Dim flagMODC25Problem As Boolean = False

                    ' A rejected formula sets rateOK False in the final else branch. The hour is
                    ' then stored with MODC X99 and an empty stack type.
                    If isFormulaOK Then
                        stackType = "MAIN"

                        'Do the main stack NOx rate first, then check to see if there is a bypass stack too.
                        If isDiluentO2Dry Then
                            'Calculate the main stack NOx rate
                            typicalOK = Prepare1NOxRate_OneHour_Typical(usp, formulaData, index, reportKDNOxRateMain _
                                                                        , reportKDNOxConcMain.dpaNOxppmValue _
                                                                        , reportKDNOxConcMain.dpaNOxppmMODC, True _
                                                                        , reportKDO2Main.dpaDryValue _
                                                                        , reportKDO2Main.dpaDryMODC _
                                                                        , reportKDNOxRateMain.dpaUnitFdFactor _
                                                                        , rawKDMain.dpaBias _
                                                                        , rawKDMain.dpaMID _
                                                                        , rateOK _
                                                                        , normalRate _
                                                                        , normalRateAdj _
                                                                        , normalBias _
                                                                        , normalModc _
                                                                        , midPrimaryBypass _
                                                                        , formulaID _
                                                                        , flagDiluentExceedsCap _
                                                                        , flagO2DiluentCapMDS _
                                                                        , flagCO2DiluentCapMDS _
                                                                        , flagInvalidBias _
                                                                        , flagMODC25Problem _
                                                                        )
                            ' rateOK was passed as the ByRef noxRateOK, so the call already set it
                            ' to whether a rate was produced. The And also clears it when the call
                            ' returned False because the NOx concentration MODC was not allowed.
                            rateOK = rateOK And typicalOK
                            retVal = retVal And typicalOK

                        ElseIf isDiluentCO2 Then
                            'Calculate the main stack NOx rate
                            typicalOK = Prepare1NOxRate_OneHour_Typical(usp, formulaData, index, reportKDNOxRateMain _
                                                                        , reportKDNOxConcMain.dpaNOxppmValue _
                                                                        , reportKDNOxConcMain.dpaNOxppmMODC, False _
                                                                        , reportKDCO2Main.dpaValue _
                                                                        , reportKDCO2Main.dpaMODC _
                                                                        , reportKDNOxRateMain.dpaUnitFcFactor _
                                                                        , rawKDMain.dpaBias _
                                                                        , rawKDMain.dpaMID _
                                                                        , rateOK _
                                                                        , normalRate _
                                                                        , normalRateAdj _
                                                                        , normalBias _
                                                                        , normalModc _
                                                                        , midPrimaryBypass _
                                                                        , formulaID _
                                                                        , flagDiluentExceedsCap _
                                                                        , flagO2DiluentCapMDS _
                                                                        , flagCO2DiluentCapMDS _
                                                                        , flagInvalidBias _
                                                                        , flagMODC25Problem _
                                                                        )
                            rateOK = rateOK And typicalOK
                            retVal = retVal And typicalOK

                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1168" _
                                , "Unknown diluent for NOx emission rate; NOx emission rate will be substituted for this hour" _
                                , New String() {"Hour=" & ts})
                            retVal = False

                        End If

                        ' The bypass system is checked at this hour's timestamp. Both stacks are
                        ' calculated only for a known diluent, because the bypass calculation
                        ' needs the matching diluent arrays.
                        If usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, ts) IsNot Nothing Then

                            If isDiluentO2Dry OrElse isDiluentCO2 Then

                                ' The bypass results get their own variables, so both stacks'
                                ' outputs survive until one is chosen; the Swap calls below then
                                ' exchange them as a whole set.
                                Dim rateOKPB As Boolean = False
                                Dim normalRatePB As TermiteDecimal = TermiteDecimal.Null
                                Dim normalRateAdjPB As TermiteDecimal = TermiteDecimal.Null
                                Dim normalBiasPB As TermiteDecimal = TermiteDecimal.Null
                                Dim normalModcPB As MODCFunctions.MODCEnum = MODCFunctions.MODCEnum.X99
                                Dim midPrimaryBypassPB As String = ""
                                Dim formulaIDPB As String = ""
                                Dim flagDiluentExceedsCapPB As Boolean = False
                                Dim flagO2DiluentCapMDSPB As Boolean = False
                                Dim flagCO2DiluentCapMDSPB As Boolean = False
                                Dim flagInvalidBiasPB As Boolean = False
                                Dim flagMODC25ProblemPB As Boolean = False

                                'Calculate the bypass stack NOx rate, to see if it is being used this hour
                                If isDiluentO2Dry Then
                                    ' The bypass call still passes reportKDNOxRateMain, so
                                    ' timestamps, diluent caps and MER lookups come from the main
                                    ' helper. Only the concentration, diluent, F-factor, bias and
                                    ' MID arrays are the bypass ones.
                                    typicalOK = Prepare1NOxRate_OneHour_Typical(usp, formulaData, index, reportKDNOxRateMain _
                                                                                , reportKDNOxConcPB.dpaNOxppmValue _
                                                                                , reportKDNOxConcPB.dpaNOxppmMODC, True _
                                                                                , reportKDO2PB.dpaDryValue _
                                                                                , reportKDO2PB.dpaDryMODC _
                                                                                , reportKDNOxRatePB.dpaUnitFdFactor _
                                                                                , rawKDPB.dpaBias _
                                                                                , rawKDPB.dpaMID _
                                                                                , rateOKPB _
                                                                                , normalRatePB _
                                                                                , normalRateAdjPB _
                                                                                , normalBiasPB _
                                                                                , normalModcPB _
                                                                                , midPrimaryBypassPB _
                                                                                , formulaIDPB _
                                                                                , flagDiluentExceedsCapPB _
                                                                                , flagO2DiluentCapMDSPB _
                                                                                , flagCO2DiluentCapMDSPB _
                                                                                , flagInvalidBiasPB _
                                                                                , flagMODC25ProblemPB _
                                                                                )
                                    ' rateOKPB was set by the call through its noxRateOK
                                    ' parameter; the And clears it if the call returned False.
                                    rateOKPB = rateOKPB And typicalOK
                                ElseIf isDiluentCO2 Then
                                    typicalOK = Prepare1NOxRate_OneHour_Typical(usp, formulaData, index, reportKDNOxRateMain _
                                                                                , reportKDNOxConcPB.dpaNOxppmValue _
                                                                                , reportKDNOxConcPB.dpaNOxppmMODC, False _
                                                                                , reportKDCO2PB.dpaValue _
                                                                                , reportKDCO2PB.dpaMODC _
                                                                                , reportKDNOxRatePB.dpaUnitFcFactor _
                                                                                , rawKDPB.dpaBias _
                                                                                , rawKDPB.dpaMID _
                                                                                , rateOKPB _
                                                                                , normalRatePB _
                                                                                , normalRateAdjPB _
                                                                                , normalBiasPB _
                                                                                , normalModcPB _
                                                                                , midPrimaryBypassPB _
                                                                                , formulaIDPB _
                                                                                , flagDiluentExceedsCapPB _
                                                                                , flagO2DiluentCapMDSPB _
                                                                                , flagCO2DiluentCapMDSPB _
                                                                                , flagInvalidBiasPB _
                                                                                , flagMODC25ProblemPB _
                                                                                )
                                    rateOKPB = rateOKPB And typicalOK
                                End If
                                ' A False result from the bypass calculation lowers retVal, but
                                ' unlike the main stack case it does not clear the main rateOK.
                                retVal = retVal And typicalOK

                                'Figure out which stack NOx rate to report--the main stack or the bypass stack
                                Dim stacksSwapped As Boolean = False
                                ' Picks which stack to report from the two MODCs, tested in this
                                ' order. Both X992 fails the hour. Bypass X12 reports the bypass.
                                ' Bypass X992 keeps the main, turning a main X99 into X9901. Main
                                ' X992 reports the bypass, turning a bypass X99 into X9902. Both
                                ' X99 gives X9903 to both. Only the bypass X99 gives X9904. Only
                                ' the main X99 gives X9905 and reports the bypass. Otherwise both
                                ' have rates, and the larger bias-adjusted rate wins, with ties
                                ' going to the main stack.
                                If normalModc = MODCFunctions.MODCEnum.X992 AndAlso normalModcPB = MODCFunctions.MODCEnum.X992 Then
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1171" _
                                        , "Internal MODC codes indicate neither stack is used for this hour; NOx emission rate will be substituted for this hour" _
                                        , New String() {"Hour=" & ts})
                                    retVal = False
                                    rateOK = False
                                ElseIf normalModcPB = MODCFunctions.MODCEnum.X12 Then
                                    stacksSwapped = True
                                    stackType = "PRIBYP"
                                ElseIf normalModcPB = MODCFunctions.MODCEnum.X992 Then
                                    If normalModc = MODCFunctions.MODCEnum.X99 Then
                                        normalModc = MODCFunctions.MODCEnum.X9901
                                    End If
                                ElseIf normalModc = MODCFunctions.MODCEnum.X992 Then
                                    'The main stack wasn't used this hour, so we'll report the bypass stack (i.e., swap stacks)
                                    stacksSwapped = True
                                    stackType = "PRIBYP"
                                    If normalModcPB = MODCFunctions.MODCEnum.X99 Then
                                        normalModcPB = MODCFunctions.MODCEnum.X9902
                                    End If
                                ElseIf normalModc = MODCFunctions.MODCEnum.X99 AndAlso normalModcPB = MODCFunctions.MODCEnum.X99 Then
                                    normalModc = MODCFunctions.MODCEnum.X9903
                                    normalModcPB = MODCFunctions.MODCEnum.X9903
                                    ' The joined MID puts the main MID first. Example: main "M1"
                                    ' and bypass "P1" give "M1?P1", and the stack type records
                                    ' that neither stack could be chosen.
                                    midPrimaryBypass = midPrimaryBypass & "?" & midPrimaryBypassPB
                                    stackType = "MAIN?/PRIBYP?"
                                ElseIf normalModcPB = MODCFunctions.MODCEnum.X99 Then
                                    ' Records the main stack's MODC before it is replaced,
                                    ' formatted as two digits. An enum value of 2 gives "(MODC
                                    ' 02)" and the stack type "MAIN(MODC 02)/PRIBYP?".
                                    Dim modcTextMain As String = String.Format("(MODC {0})", CInt(normalModc).ToString("00"))
                                    normalModc = MODCFunctions.MODCEnum.X9904
                                    normalModcPB = MODCFunctions.MODCEnum.X9904
                                    midPrimaryBypass = midPrimaryBypass & "?" & midPrimaryBypassPB
                                    stackType = String.Format("MAIN{0}/PRIBYP?", modcTextMain)
                                ElseIf normalModc = MODCFunctions.MODCEnum.X99 Then
                                    Dim modcTextPB As String = String.Format("(MODC {0})", CInt(normalModcPB).ToString("00"))
                                    normalModc = MODCFunctions.MODCEnum.X9905
                                    normalModcPB = MODCFunctions.MODCEnum.X9905
                                    ' The bypass is reported here, so its MID comes first and the
                                    ' main MID follows the question mark.
                                    midPrimaryBypassPB = midPrimaryBypassPB & "?" & midPrimaryBypass
                                    stackType = String.Format("PRIBYP{0}/MAIN?", modcTextPB)
                                    stacksSwapped = True
                                ElseIf normalRateAdj.ValueOrZero < normalRateAdjPB.ValueOrZero Then
                                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1173" _
                                        , "Main stack and monitored bypass stack both in use. Will report **BYPASS STACK** NOx emission rate." _
                                        , New String() {"Hour=" & ts, "Main stack NOx rate=" & normalRateAdj.ToString, "Bypass stack NOx rate=" & normalRateAdjPB.ToString})
                                    stacksSwapped = True
                                    stackType = "PRIBYP"
                                Else
                                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1174" _
                                        , "Main stack and monitored bypass stack both in use. Will report ***MAIN STACK*** NOx emission rate." _
                                        , New String() {"Hour=" & ts, "Main stack NOx rate=" & normalRateAdj.ToString, "Bypass stack NOx rate=" & normalRateAdjPB.ToString})
                                End If

                                ' Swapping every per-hour result as a set lets the storing code
                                ' below, which reads only the plain variables, write the bypass
                                ' stack's values. This hour's concentration and diluent arrays are
                                ' swapped too, so they match the reported stack.
                                If stacksSwapped Then
                                    Swap(rateOK, rateOKPB)
                                    Swap(normalRate, normalRatePB)
                                    Swap(normalRateAdj, normalRateAdjPB)
                                    Swap(normalBias, normalBiasPB)
                                    Swap(normalModc, normalModcPB)
                                    Swap(midPrimaryBypass, midPrimaryBypassPB)
                                    Swap(formulaID, formulaIDPB)
                                    Swap(flagDiluentExceedsCap, flagDiluentExceedsCapPB)
                                    Swap(flagO2DiluentCapMDS, flagO2DiluentCapMDSPB)
                                    Swap(flagCO2DiluentCapMDS, flagCO2DiluentCapMDSPB)
                                    Swap(flagInvalidBias, flagInvalidBiasPB)
                                    Swap(flagMODC25Problem, flagMODC25ProblemPB)

                                    SwapStacksNOxConcAndDiluentData(index, reportKDNOxConcMain, reportKDNOxConcPB, isDiluentO2Dry, reportKDO2Main, reportKDO2PB, isDiluentCO2, reportKDCO2Main, reportKDCO2PB)
                                End If

                            End If
                        End If

                    Else
                        rateOK = False
                    End If

                    ' Values are stored only for a successful hour and only when non-null. On the
                    ' MER route of the typical calculation only the bias-adjusted rate is set, so
                    ' value and bias stay empty for that hour.
                    If rateOK Then
                        If normalRate.HasValue Then .dpaNOxRateValue.SetValue(index, normalRate)
                        If normalRateAdj.HasValue Then .dpaNOxRateValueAdj.SetValue(index, normalRateAdj)
                        If normalBias.HasValue Then .dpaNOxRateBias.SetValue(index, normalBias)
                    End If
                    ' MODC, MID, formula ID and stack type are stored whatever rateOK is; the
                    ' failure handling below may still replace the MODC.
                    .dpaNOxRateMODC.SetValue(index, normalModc)
                    If Not String.IsNullOrEmpty(midPrimaryBypass) Then .dpaNOxRateMID.SetValue(index, midPrimaryBypass)
                    ' The formula ID comes from this hour's formula lookup, which both stacks
                    ' share, so it is the same whichever stack is reported.
                    If isFormulaOK AndAlso formulaData IsNot Nothing Then .dpaNOxRateFormulaID.SetValue(index, formulaData.FormulaID)
                    ' The stack type is "MAIN", "PRIBYP", one of the combined texts built above,
                    ' or empty when the formula was rejected.
                    .dpaNOxRateStackType.SetValue(index, stackType)

                    'Update the flags.
                    If flagDiluentExceedsCap Then countDiluentCapHours += 1
                    If flagO2DiluentCapMDS Then countO2DiluentCapMDSHours += 1
                    If flagCO2DiluentCapMDS Then countCO2DiluentCapMDSHours += 1
                    If flagInvalidBias Then countInvalidBiasHours += 1
                    If flagMODC25Problem Then countMODC25ProblemHours += 1

' Reached both by falling through and by the jump from the unmonitored bypass route.
CheckHourFailed:
                    ' A failed hour is counted as missing. An MODC that is already an internal
                    ' invalid code is kept; any other MODC is replaced by X99 in both the variable
                    ' and the array.
                    If Not rateOK Then
                        ' Processing for this HOUR has FAILED
                        countMissingHours += 1
                        If Not MODCFunctions.IsMODCInternalInvalidCode(normalModc) Then
                            ' Not already an internal invalid MODC code, set default MODC Code
                            normalModc = MODCFunctions.MODCEnum.X99
                            .dpaNOxRateMODC.SetValue(index, normalModc)
                        End If
                    End If

                Next

                ' Each condition raises at most one message per quarter. Only the
                ' bypass-without-MER and MODC 25 conditions make the result False; the others are
                ' informational or a caution.
                If countUnmonitoredBypassHours > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0409" _
                        , String.Format("Unmonitored bypass stack was used for {0} hours. Software reported NOx MER for these hours.", countUnmonitoredBypassHours) _
                        , New String() {"Key=" & .dpaNOxRateValue.Key})
                End If

                If countUnmonitoredBypassNoMERHours > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0410" _
                        , String.Format("Flue gas was routed through an unmonitored bypass stack for {0} hours, but a problem prevented the software from determining NOx MER.", countUnmonitoredBypassNoMERHours) _
                        , New String() {"Key=" & .dpaNOxRateValue.Key})
                    retVal = False
                End If

                If countDiluentCapHours > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0411" _
                        , String.Format("Diluent cap used in NOx emission rate calculation for {0} hours.", countDiluentCapHours) _
                        , New String() {"Key=" & .dpaNOxRateValue.Key})
                End If

                If countO2DiluentCapMDSHours > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0412" _
                        , String.Format("O2 value was greater than 20.8 for {0} hours. NOx emission rate will be substituted for these hours because no O2 diluent cap is defined in the monitoring plan.", countO2DiluentCapMDSHours) _
                        , New String() {"Key=" & .dpaNOxRateValue.Key})
                End If

                If countCO2DiluentCapMDSHours > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0413" _
                        , String.Format("CO2 value was less than 0.1 for {0} hours. NOx emission rate will be substituted for these hours because no CO2 diluent cap is defined in the monitoring plan.", countCO2DiluentCapMDSHours) _
                        , New String() {"Key=" & .dpaNOxRateValue.Key})
                End If

                ' Counts hours whose bias was null, zero or below 1 and was replaced by 1 during
                ' the typical calculation.
                If countInvalidBiasHours > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Caution, "BEM-0414" _
                        , String.Format("NOx emission rate bias factor is missing or invalid for {0} hours. Used 1.000 instead.", countInvalidBiasHours) _
                        , New String() {"Key=" & .dpaNOxRateBias.Key})
                End If

                If countMODC25ProblemHours > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0415" _
                        , String.Format("MODC 25 should be reported for {0} hours, but a problem prevented the software from determining NOx MER.", countMODC25ProblemHours) _
                        , New String() {"Key=" & .dpaNOxRateValue.Key})
                    retVal = False
                End If

                If countMissingHours > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0416" _
                        , String.Format("NOx emission rate data is missing for {0} hours. Data will be substituted for these hours.", countMissingHours) _
                        , New String() {"Key=" & .dpaNOxRateValue.Key})
                End If

            End With

            Return retVal

        End Function


        ''' <summary>
        ''' Looks up an MER for an hour where a bypass is in use. A fuel-specific MER for the hour's
        ''' fuel code is tried whenever unit fuel data exists. The unit MER is read when the unit
        ''' MER method applies or the fuel-specific path failed. A usable unit MER replaces any
        ''' fuel-specific value in noxRate. A null or zero MER never counts as success. On success the MODC
        ''' is the expected code passed in, X23 or X25.
        ''' </summary>
        Private Shared Function Prepare1NOxRate_OneHour_GetMER(ByVal usp As IUnitStackPipe _
                                                               , ByVal reportKDNOxRateMain As ReportKeysAndDPAs _
                                                               , ByVal index As Integer _
                                                               , ByVal expectedNOxRateMODC As MODCFunctions.MODCEnum _
                                                               , ByRef noxRate As TermiteDecimal _
                                                               , ByRef noxRateMODC As MODCFunctions.MODCEnum _
                                                               ) As Boolean

            Dim retVal As Boolean = False

            ' Set before any lookup, so every failure path leaves the MODC at X99. noxRate keeps
            ' whatever value the caller passed in until a lookup succeeds.
            noxRateMODC = MODCFunctions.MODCEnum.X99

            With reportKDNOxRateMain

                Dim ts As Date = .dpaUnitTime.TimestampForIndex(index)
                Dim failed As Boolean = False

                ' Both method checks use this hour's timestamp rather than the whole quarter.
                Dim usesNOxMERMethod As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxMERForUnmonitoredStack, ts)
                ' Holds the fuel-specific MER method check, which decides whether a missing fuel
                ' code array raises a warning.
                Dim usesUnmonitorBypassStackMethod As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.FuelSpecificNOxMERForUnmonitoredStack, ts)
                Dim msBypass As MonitoringSystemData = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, ts)
                Dim mixedProcessingCanContinue As Boolean = False

                ' With the fuel-specific method, a missing fuel code array raises a warning.
                ' Without that method, the missing array falls through silently to the unit MER.
                ' Whenever the fuel code array exists, the fuel-specific lookup is tried.
                If usesUnmonitorBypassStackMethod Then
                    If .dpaUnitFuelCode Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1175" _
                            , "Unmonitored bypass stack in use; monitor plan indicates fuel-specific MER should be used, but unit fuel type is not available; will report NOx MER." _
                            , "Key=" & .keyNOxRateValue _
                            , "Hour=" & ts _
                            )
                        failed = True
                    Else
                        mixedProcessingCanContinue = True
                    End If
                Else
                    If .dpaUnitFuelCode Is Nothing Then
                        failed = True
                    Else
                        mixedProcessingCanContinue = True
                    End If
                End If

                If mixedProcessingCanContinue Then
                    ' An empty fuel code or MIX marks failure, which sends the lookup to the unit
                    ' MER below.
                    Dim unitFuelCode As String = .dpaUnitFuelCode.GetValue(index)
                    If String.IsNullOrEmpty(unitFuelCode) Then
                        failed = True
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0403" _
                            , "Bypass stack in use; unit fuel type not available; will report NOx MER." _
                            , "Key=" & .dpaNOxRateValue.Key _
                            , "Hour=" & ts _
                            )
                    ElseIf unitFuelCode = "MIX" Then
                        failed = True
                        MessageRaising.RaiseMessage(SeverityLevel.Caution, "BEM-0404" _
                            , "Bypass stack in use; unit fuel type = MIX. Cannot determine what fuel(s) were used this hour (MIX does not specify a fuel), so software will report NOx MER." _
                            , "Key=" & .dpaNOxRateValue.Key _
                            , "Hour=" & ts _
                            )
                    Else
                        'Look up the fuel-specific MER value
                        Dim mdData As MonitoringDefaultData = usp.GetMonitoringDefault_(ts, DefaultParameterCodeType.MER, unitFuelCode, Nothing, Nothing)
                        ' A missing default row and a zero default value both count as not
                        ' available.
                        Dim fsMER As TermiteDecimal = TermiteDecimal.Null
                        If mdData IsNot Nothing Then
                            fsMER = mdData.DefaultValue
                        End If
                        If fsMER.IsNullOrZero Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0405" _
                                , String.Format("Bypass stack in use; {0} fuel-specific NOx MER not available; will report unit MER.", unitFuelCode) _
                                , "Key=" & .dpaNOxRateValue.Key _
                                , "Hour=" & ts _
                                )
                            failed = True
                        Else
                            'Success
                            'We're now pretending that this is the unit MER we'll report
                            noxRate = fsMER
                            noxRateMODC = expectedNOxRateMODC 'either MODC 23 or MODC 25 at this point
                            retVal = True
                        End If
                    End If
                End If

                ' Example: a fuel-specific 0.300 is found and the unit method applies with unit
                ' MER 0.450, so the result is 0.450. If the unit MER is null, 0.300 and True are
                ' kept. If both are missing, the result is False with MODC X99.
                If usesNOxMERMethod OrElse failed Then
                    'Use the unit MER value, most likely for hours when no fuel-specific MER value is available.
                    Dim unitMER As TermiteDecimal = .GetMER(index)
                    If Not unitMER.IsNullOrZero Then
                        noxRate = unitMER
                        noxRateMODC = expectedNOxRateMODC 'either MODC 23 or MODC 25 at this point
                        retVal = True
                    End If
                End If

            End With

            Return retVal

        End Function

        ''' <summary>
        ''' Finds the NOx rate formula for one hour and reports, through its ByRef outputs, which
        ''' diluent it uses. It returns True only for 19-1, F-5, 19-6, 19-7 and F-6. Any other
        ''' outcome raises a message and returns False with both diluent flags False, although
        ''' formula may still hold the rejected formula. The Step1 calculation and the Step3 cleanup
        ''' both call it, so both steps settle the diluent for an hour the same way.
        ''' </summary>
        Private Shared Function Prepare1NOxRate_OneHour_FindFormula(ByVal usp As IUnitStackPipe _
                                                                    , ByVal reportKDNOxRateMain As ReportKeysAndDPAs _
                                                                    , ByVal index As Integer _
                                                                    , ByRef formula As MonitoringFormulaData _
                                                                    , ByRef isDiluentO2Dry As Boolean _
                                                                    , ByRef isDiluentCO2 As Boolean) As Boolean


            Dim retVal As Boolean = True

            With reportKDNOxRateMain

                Dim ts As Date = .dpaUnitTime.TimestampForIndex(index)

                formula = Nothing
                isDiluentO2Dry = False
                isDiluentCO2 = False
                ' The first formula found wins, in this order: 19-1, F-5, 19-2, 19-3, 19-4, 19-5,
                ' 19-6, 19-7, F-6, F-7A, F-8. If an unsupported code higher in the list is
                ' defined for the hour, the hour is rejected even if a supported one also exists.
                formula = usp.FindFormula_(EquationCodeType.Item191, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.F5, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.Item192, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.Item193, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.Item194, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.Item195, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.Item196, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.Item197, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.F6, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.F7A, ts)
                If formula Is Nothing Then formula = usp.FindFormula_(EquationCodeType.F8, ts)

                ' A formula whose code is Blank is treated the same as no formula.
                If formula Is Nothing OrElse formula.FormulaCode = EquationCodeType.Blank Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0406" _
                        , String.Format("Can't calculate NOx emission rate for {0}. No NOx emission rate formula is defined in the monitoring plan for this hour. NOx emission rate will be substituted for this hour.", ts) _
                        , "Key=" & .dpaNOxRateValue.Key)
                    retVal = False

                ElseIf formula.FormulaCode <> EquationCodeType.Item191 AndAlso formula.FormulaCode <> EquationCodeType.F5 AndAlso _
                       formula.FormulaCode <> EquationCodeType.Item196 AndAlso formula.FormulaCode <> EquationCodeType.Item197 AndAlso _
                       formula.FormulaCode <> EquationCodeType.F6 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0407" _
                        , String.Format("Can't calculate NOx emission rate for {0}. The software is only prepared to handle formulas 19-1/F-5, 19-6, and 19-7/F-6. The monitoring plan defines a different formula for NOx emission rate. NOx emission rate will be substituted for this hour.", ts) _
                        , "Key=" & .dpaNOxRateValue.Key)
                    retVal = False

                Else

                    ' Only 19-1 and F-5 mean O2 dry. Only 19-6, 19-7 and F-6 mean CO2.
                    ' Callers use these two flags to pick which diluent arrays to read and to
                    ' swap.
                    Select Case formula.FormulaCode
                        Case EquationCodeType.Item191, EquationCodeType.F5
                            isDiluentO2Dry = True

                        Case EquationCodeType.Item196, EquationCodeType.Item197, EquationCodeType.F6
                            isDiluentCO2 = True

                    End Select

                End If
            End With

            Return retVal

        End Function


        ''' <summary>
        ''' Calculates one stack's NOx rate for one hour from NOx ppm, a diluent value and an
        ''' F-factor, choosing the MODC from the two input MODCs. Most ByRef outputs are reset
        ''' first. It returns False only when the NOx concentration MODC cannot be mapped; noxRateOK
        ''' separately says whether a rate was produced. When the NOx MODC is 19 or 20 and the
        ''' diluent is unavailable, it falls back to an MER with MODC X25. A NOx MODC of X992
        ''' succeeds with no rate.
        ''' </summary>
        Private Shared Function Prepare1NOxRate_OneHour_Typical(ByVal usp As IUnitStackPipe _
                                                                , ByVal formula As MonitoringFormulaData _
                                                                , ByVal index As Integer _
                                                                , ByVal reportKDNOxRateMain As ReportKeysAndDPAs _
                                                                , ByVal dpaNOxppmValue As IDPANumeric _
                                                                , ByVal dpaNOxppmMODC As IDPANumeric _
                                                                , ByVal isDiluentO2 As Boolean _
                                                                , ByVal dpaDiluentValue As IDPANumeric _
                                                                , ByVal dpaDiluentMODC As IDPANumeric _
                                                                , ByVal dpaUnitFFactor As IDPANumeric _
                                                                , ByVal dpaNOxRateBias As IDPANumeric _
                                                                , ByVal dpaNOxRateMID As IDPA _
                                                                , ByRef noxRateOK As Boolean _
                                                                , ByRef noxRate As TermiteDecimal _
                                                                , ByRef noxRateAdj As TermiteDecimal _
                                                                , ByRef noxRateBiasFactor As TermiteDecimal _
                                                                , ByRef noxRateMODC As MODCFunctions.MODCEnum _
                                                                , ByRef noxRateMID As String _
                                                                , ByRef noxRateFormulaID As String _
                                                                , ByRef flagDiluentExceedsCap As Boolean _
                                                                , ByRef flagO2DiluentCapMDS As Boolean _
                                                                , ByRef flagCO2DiluentCapMDS As Boolean _
                                                                , ByRef flagInvalidBias As Boolean _
                                                                , ByRef flagMODC25Problem As Boolean _
                                                                ) As Boolean

            Dim retVal As Boolean = True

            noxRateOK = False
            noxRate = TermiteDecimal.Null
            noxRateAdj = TermiteDecimal.Null
            noxRateBiasFactor = TermiteDecimal.Null
            noxRateMODC = MODCFunctions.MODCEnum.X99
            noxRateMID = ""
            noxRateFormulaID = ""
            flagDiluentExceedsCap = False
            flagO2DiluentCapMDS = False
            flagCO2DiluentCapMDS = False
            flagMODC25Problem = False

            Dim ts As Date = reportKDNOxRateMain.dpaUnitTime.TimestampForIndex(index)

            ' MODCs arrive as decimals from the numeric arrays and are cast to the MODC enum.
            Dim noxConcModcValue As MODCFunctions.MODCEnum = dpaNOxppmMODC.GetValue_Decimal(index).Value
            Dim diluentModcValue As MODCFunctions.MODCEnum = dpaDiluentMODC.GetValue_Decimal(index).Value


            ' Without a formula, the NOx MODC is forced to X99 before the availability checks.
            If formula Is Nothing Then
                noxConcModcValue = MODCFunctions.MODCEnum.X99
            End If
            ' A diluent MODC of X17 is treated as X01 from here on, so a rate that takes the
            ' diluent's MODC reports X01 instead of X17.
            If diluentModcValue = MODCFunctions.MODCEnum.X17 Then
                diluentModcValue = MODCFunctions.MODCEnum.X01
            End If

            If MODCFunctions.IsMODCAvailable(noxConcModcValue) AndAlso _
               MODCFunctions.IsMODCAvailable(diluentModcValue) Then
                ' Example: NOx X01 with diluent X17 reports X01, the diluent's code after
                ' remapping. NOx X03 reports X03 whatever the diluent, and NOx X21 reports X21.
                ' Any NOx MODC outside the listed cases gives X99, an error and a False result,
                ' even though both inputs were available.
                Select Case noxConcModcValue
                    Case MODCFunctions.MODCEnum.X01
                        'Method to be used for pollutants: PPM x Fd x 1.194E-07. Pollutants have NOx concentration MODC 1
                        noxRateMODC = diluentModcValue
                    Case MODCFunctions.MODCEnum.X02, MODCFunctions.MODCEnum.X03, MODCFunctions.MODCEnum.X04
                        'Method to be used for pollutants: PPM x Fd x 1.194E-07. Pollutants have NOx concentration MODC 2 through 4
                        noxRateMODC = noxConcModcValue
                    Case MODCFunctions.MODCEnum.X17, MODCFunctions.MODCEnum.X19, MODCFunctions.MODCEnum.X20
                        'Use the diluent's MODC
                        noxRateMODC = diluentModcValue
                    Case MODCFunctions.MODCEnum.X21, MODCFunctions.MODCEnum.X22
                        'Use the NOx concentration MODC
                        noxRateMODC = noxConcModcValue
                    Case Else
                        'The NOx concentration MODC is not allowed here
                        noxRateMODC = MODCFunctions.MODCEnum.X99
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0408" _
                            , "Software can't determine MODC for NOx emission rate; NOx concentration MODC is not allowed. NOx emission rate will be substituted for this hour" _
                            , "Key=" & dpaNOxppmMODC.Key _
                            , "NOxConcMODC=" & noxConcModcValue _
                            , "Hour=" & ts)
                        retVal = False
                End Select

            End If

            ' When the inputs were not both available, noxRateMODC still holds X99 from the reset,
            ' so this single test covers that case as well.
            If MODCFunctions.IsMODCAvailable(noxRateMODC) Then
                'Success (as far as MODC is concerned) !
                Dim noxConcValue As TermiteDecimal = dpaNOxppmValue.GetValue_Decimal(index)
                Dim unitFFactor As TermiteDecimal = dpaUnitFFactor.GetValue_Decimal(index)
                Dim diluentValue As TermiteDecimal = dpaDiluentValue.GetValue_Decimal(index)

                ' The cap for the formula's diluent is read for this hour. Outside Step1, or
                ' without a plan default, it is null, and a null or zero cap is ignored below.
                Dim diluentCap As TermiteDecimal
                If isDiluentO2 Then diluentCap = reportKDNOxRateMain.GetO2DiluentCap(index) Else diluentCap = reportKDNOxRateMain.GetCO2DiluentCap(index)


                'Apply the diluent value caps. If the reported diluent value is more extreme than the default diluent cap
                'from the plan, use the diluent cap. Otherwise, if the O2 value is above 20.8 or the CO2 value is below 0.1,
                'the hour can't be calculated and will be substituted.
                If isDiluentO2 Then
                    ' O2 example: with a cap of 14.0, a reported 19.5 is replaced by 14.0 with
                    ' MODC X14. With no cap, a reported 21.0 clears the diluent and sets X99, so
                    ' no rate follows, while 19.5 is used unchanged. The cap test compares
                    ' Decimals and the 20.8 test compares Doubles.
                    If diluentCap.IsNullOrZero = False AndAlso diluentValue.Value > diluentCap.Value Then
                        'The O2 value is higher than the O2 diluent cap. Use the cap.
                        flagDiluentExceedsCap = True
                        noxRateMODC = MODCFunctions.MODCEnum.X14
                        diluentValue.Value = diluentCap.Value
                    ElseIf CDbl(diluentValue.Value) > 20.8 Then
                        'The O2 value is higher than 20.8 and no cap is defined.
                        diluentValue = TermiteDecimal.Null
                        flagO2DiluentCapMDS = True
                        noxRateMODC = MODCFunctions.MODCEnum.X99
                    End If
                Else
                    ' Mirrors the O2 case with the comparisons reversed. With a cap of 5.0, a
                    ' reported 3.2 becomes 5.0 with X14; with no cap, 0.05 clears the diluent and
                    ' sets X99.
                    If diluentCap.IsNullOrZero = False AndAlso diluentValue.Value < diluentCap.Value Then
                        'The CO2 value is lower than the CO2 diluent cap. Use the cap.
                        flagDiluentExceedsCap = True
                        noxRateMODC = MODCFunctions.MODCEnum.X14
                        diluentValue.Value = diluentCap.Value
                    ElseIf CDbl(diluentValue.Value) < 0.1 Then
                        'The CO2 value is lower than 0.1 and no cap is defined.
                        diluentValue = TermiteDecimal.Null
                        flagCO2DiluentCapMDS = True
                        noxRateMODC = MODCFunctions.MODCEnum.X99
                    End If
                End If

                ' A null NOx value, diluent or F-factor leaves noxRateOK False with the MODC
                ' already chosen, so the caller counts the hour as failed.
                If Not noxConcValue.IsNull AndAlso Not diluentValue.IsNull AndAlso Not unitFFactor.IsNull Then
                    'Ok, we have all the data
                    noxRateBiasFactor = dpaNOxRateBias.GetValue_Decimal(index)
                    ' The bias read here is also returned to the caller. A null, zero or below-1
                    ' bias becomes 1 (for example 0.98 becomes 1.000), and the hour is flagged for
                    ' the caution message.
                    If noxRateBiasFactor.IsNullOrZero OrElse noxRateBiasFactor.Value < 1 Then
                        noxRateBiasFactor.Value = 1
                        flagInvalidBias = True
                    End If

                    Select Case formula.FormulaCode
                        Case EquationCodeType.Item191, EquationCodeType.F5
                            ' O2-based formula. Example: 100 ppm, Fd 9780 and O2 5.0 give 1.194E-7
                            ' × 100 × 9780 × 20.9/15.9 ≈ 0.1535, which rounds to 0.153; a bias of
                            ' 1.02 then gives 0.156.
                            noxRate = 0.0000001194D * noxConcValue.Value * unitFFactor.Value * (20.9D / (20.9D - diluentValue.Value))
                            noxRateOK = True
                        Case EquationCodeType.Item196, EquationCodeType.Item197, EquationCodeType.F6
                            ' CO2-based formula. Example: 100 ppm, Fc 1800 and CO2 10.0 give
                            ' 1.194E-7 × 100 × 1800 × 100/10 = 0.21492, which rounds to 0.215.
                            noxRate = 0.0000001194D * noxConcValue.Value * unitFFactor.Value * (100 / diluentValue.Value)
                            noxRateOK = True
                    End Select

                    ' The rate is rounded to 3 places before the bias is applied, and the adjusted
                    ' rate is rounded again, so the adjusted value is the bias times the rounded
                    ' rate.
                    noxRate = TermiteDecimal.Round(noxRate, 3)
                    noxRateAdj = New TermiteDecimal(noxRate.Value * noxRateBiasFactor.Value)
                    noxRateAdj = TermiteDecimal.Round(noxRateAdj, 3)

                End If


            Else

                ' NOx MODC 19 or 20 with an unavailable diluent falls back to the MER with MODC
                ' X25. The MER goes into noxRateAdj only, and a failed lookup raises the MODC 25
                ' problem flag. Other combinations reaching this branch leave noxRateOK False.
                If (noxConcModcValue = MODCFunctions.MODCEnum.X19 OrElse noxConcModcValue = MODCFunctions.MODCEnum.X20) AndAlso _
                        Not MODCFunctions.IsMODCAvailable(diluentModcValue) Then
                    noxRateOK = Prepare1NOxRate_OneHour_GetMER(usp, reportKDNOxRateMain, index, MODCFunctions.MODCEnum.X25, noxRateAdj _
                                                               , noxRateMODC)
                    If noxRateOK Then
                        'Excellent
                    Else
                        flagMODC25Problem = True
                    End If

                ElseIf noxConcModcValue = MODCFunctions.MODCEnum.X992 Then
                    ' X992 passes through as a successful result with no rate; the caller's stack
                    ' choice reads X992 as a stack not in use that hour.
                    noxRateMODC = MODCFunctions.MODCEnum.X992
                    noxRateOK = True

                End If

            End If


            ' MID and formula ID are returned on every path, including failures, and the caller
            ' stores the MID whenever it is non-empty.
            noxRateMID = dpaNOxRateMID.GetValue(index)
            If formula IsNot Nothing Then noxRateFormulaID = formula.FormulaID

            Return retVal

        End Function


        ''' <summary>
        ''' Exchanges two variables of any type; used to swap each main/bypass result pair in one
        ''' call.
        ''' </summary>
        Private Shared Sub Swap(Of T)(ByRef a As T, ByRef b As T)
            Dim tmp As T = a
            a = b
            b = tmp
        End Sub

        ''' <summary>
        ''' Exchanges one hour's value between two arrays through Object, so it works for any
        ''' element type. If either array is Nothing, the hour is left unchanged in both.
        ''' </summary>
        Private Shared Sub Prepare1NOxRate_SwapDpaData(ByVal i As Integer, ByVal dpaValue As IDPA, ByVal dpaValue2 As IDPA)
            If dpaValue IsNot Nothing AndAlso dpaValue2 IsNot Nothing Then
                Dim x As Object = dpaValue.GetValue(i)
                dpaValue.SetValue(i, dpaValue2.GetValue(i))
                dpaValue2.SetValue(i, x)
            End If
        End Sub

        ''' <summary>
        ''' Exchanges one hour's main and bypass NOx concentration data, plus the data of the
        ''' diluent the formula uses, so the main arrays hold the stack whose rate is reported. With
        ''' neither diluent flag set, only the NOx concentration arrays are swapped. Both the Step1
        ''' stack choice and the Step3 cleanup call it, the latter for hours marked in the stack
        ''' type.
        ''' </summary>
        Friend Shared Sub SwapStacksNOxConcAndDiluentData(ByVal hourIndex As Integer, ByVal reportKDNOxConcMain As NOxConc.ReportKeysAndDPAs _
                                                          , ByVal reportKDNOxConcPB As NOxConc.ReportKeysAndDPAs, ByVal isDiluentO2Dry As Boolean _
                                                          , ByVal reportKDO2Main As O2.ReportKeysAndDPAs _
                                                          , ByVal reportKDO2PB As O2.ReportKeysAndDPAs, ByVal isDiluentCO2 As Boolean _
                                                          , ByVal reportKDCO2Main As CO2Conc.ReportKeysAndDPAs, ByVal reportKDCO2PB As CO2Conc.ReportKeysAndDPAs)

            Prepare1NOxRate_SwapDpaData(hourIndex, reportKDNOxConcMain.dpaNOxppmBias, reportKDNOxConcPB.dpaNOxppmBias)
            Prepare1NOxRate_SwapDpaData(hourIndex, reportKDNOxConcMain.dpaNOxppmCID, reportKDNOxConcPB.dpaNOxppmCID)
            Prepare1NOxRate_SwapDpaData(hourIndex, reportKDNOxConcMain.dpaNOxppmMID, reportKDNOxConcPB.dpaNOxppmMID)
            Prepare1NOxRate_SwapDpaData(hourIndex, reportKDNOxConcMain.dpaNOxppmMODC, reportKDNOxConcPB.dpaNOxppmMODC)
            Prepare1NOxRate_SwapDpaData(hourIndex, reportKDNOxConcMain.dpaNOxppmPMA, reportKDNOxConcPB.dpaNOxppmPMA)
            Prepare1NOxRate_SwapDpaData(hourIndex, reportKDNOxConcMain.dpaNOxppmValue, reportKDNOxConcPB.dpaNOxppmValue)
            Prepare1NOxRate_SwapDpaData(hourIndex, reportKDNOxConcMain.dpaNOxppmValueAdj, reportKDNOxConcPB.dpaNOxppmValueAdj)
            Prepare1NOxRate_SwapDpaData(hourIndex, reportKDNOxConcMain.dpaNOxppmStackType, reportKDNOxConcPB.dpaNOxppmStackType)

            If isDiluentO2Dry Then
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDO2Main.dpaDryCID, reportKDO2PB.dpaDryCID)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDO2Main.dpaDryMID, reportKDO2PB.dpaDryMID)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDO2Main.dpaDryMODC, reportKDO2PB.dpaDryMODC)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDO2Main.dpaDryPMA, reportKDO2PB.dpaDryPMA)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDO2Main.dpaDryValue, reportKDO2PB.dpaDryValue)
            ElseIf isDiluentCO2 Then
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDCO2Main.dpaCID, reportKDCO2PB.dpaCID)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDCO2Main.dpaFormulaID, reportKDCO2PB.dpaFormulaID)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDCO2Main.dpaIsFromO2, reportKDCO2PB.dpaIsFromO2)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDCO2Main.dpaMID, reportKDCO2PB.dpaMID)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDCO2Main.dpaMODC, reportKDCO2PB.dpaMODC)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDCO2Main.dpaPMA, reportKDCO2PB.dpaPMA)
                Prepare1NOxRate_SwapDpaData(hourIndex, reportKDCO2Main.dpaValue, reportKDCO2PB.dpaValue)
            End If

        End Sub


        ''' <summary>
        ''' Runs the second step for every unit/stack/pipe: substitution and PMA first, then the
        ''' bypass cleanup. Results are combined with And, so every unit and both parts still run
        ''' after a failure.
        ''' </summary>
        Public Shared Function PrepareData2(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan _
                                            , ByVal firstDateInQuarter As Date _
                                            , ByVal rawHourlyData As DPADictionary _
                                            , ByVal reportHourlyData As DPADictionary _
                                            , ByVal history As HistoryData _
                                            ) As Boolean

            Dim retVal As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                retVal = retVal And PrepareData2A_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, history)
                retVal = retVal And PrepareData2B_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData)
            Next

            Return retVal

        End Function

        ''' <summary>
        ''' Step2 for one unit. It skips units with no NOx emission rate method this quarter, checks
        ''' that PMA is not yet prepared, creates the PMA array and runs substitution. An all-zero
        ''' quarter returns before InitDPAs, and the PMA array is saved even when substitution
        ''' reports a failure.
        ''' </summary>
        Private Shared Function PrepareData2A_OneUSP(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan _
                                                     , ByVal usp As IUnitStackPipe _
                                                     , ByVal firstDateInQuarter As Date _
                                                     , ByVal rawHourlyData As DPADictionary _
                                                     , ByVal reportHourlyData As DPADictionary _
                                                     , ByVal history As HistoryData _
                                                     ) As Boolean

            Dim retVal As Boolean = True

            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            If Not usp.IsMonMethodDefined_(MonMethodCategory.NOxEmissionRate, firstDateInQuarter, lastDateInQuarter) Then
                Return retVal
            End If

            Dim rawKD As New RawKeysAndDPAs
            Dim reportKD As New ReportKeysAndDPAs
            retVal = retVal And rawKD.Setup(mp, usp, firstDateInQuarter, rawHourlyData, False)
            retVal = retVal And reportKD.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS, False)

            If retVal Then
                If Not reportKD.dpaUnitTime.IsAnyValueNonZero() Then Return retVal
                reportKD.InitDPAs()
                retVal = retVal And Prepare2PMAAndSubstituteData(mp, usp, rawKD, reportKD, history)
                reportKD.SaveNewReportDPAs()
            End If

            Return retVal

        End Function

        ''' <summary>
        ''' Picks the missing data procedure and hands the unit time, PMA, bias-adjusted value and
        ''' MODC arrays to a DataSubst routine. It first finds the first operating hour whose MODC
        ''' is an internal invalid code. It then looks for a single MDP start date and a single CEM
        ''' NOx rate method covering that hour to the quarter's end. Multiple start dates or methods
        ''' are reported and make the result False, but substitution still runs with the earliest
        ''' date or the first method found.
        ''' </summary>
        Private Shared Function Prepare2PMAAndSubstituteData(ByVal mp As MonitoringPlan _
                                                             , ByVal usp As IUnitStackPipe _
                                                             , ByVal rawKD As RawKeysAndDPAs _
                                                             , ByVal reportKD As ReportKeysAndDPAs _
                                                             , ByVal history As HistoryData _
                                                             ) As Boolean

            Dim retVal As Boolean = True

            ' Prepare part of PMA(hour)
            Dim qtrFirstHourTS As Date = reportKD.dpaUnitTime.BeginDate
            ' The quarter's first and last hours come from the unit time array. The last hour
            ' bounds the method search, and both ends decide multi-stack below.
            Dim qtrLastHourTS As Date = reportKD.dpaUnitTime.EndDate

            Dim hasMissingHour As Boolean = False
            ' Keeps the Date default, the minimum date, when no hour is missing, so the method
            ' end-date filter below then excludes no method.
            Dim missingHourTS As Date
            With reportKD.dpaNOxRateMODC
                ' Stops at the first operating hour with an internal invalid MODC; a null MODC is
                ' read as zero before the test.
                For index As Integer = 0 To .Count - 1
                    If reportKD.IsOpHour(index) = False Then Continue For

                    Dim modcData As TermiteDecimal = .GetValue_Decimal(index)

                    'Any internal invalid code means missing or unusable data.
                    If MODCFunctions.IsMODCInternalInvalidCode(modcData.ValueOrZero) Then
                        hasMissingHour = True
                        missingHourTS = .TimestampForIndex(index)
                        Exit For 'We are looking for the first missing hour
                    End If
                Next
            End With

            ' With several start dates the earliest is used and an error is raised; a count of
            ' zero raises the same error.
            Dim mdpStartDatesNOxRate As MDPStartDateList = usp.MDPStartDates_().NOxRate
            Dim mdpStartDate As DateTime = mdpStartDatesNOxRate.EarliestDate
            If mdpStartDatesNOxRate.Count <> 1 Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0369" _
                                            , "Software is not prepared to handle multiple MDP start dates. May not calculate PMA correctly for NOx concentration. May not substitute missing NOx emission rate data correctly." _
                                            , New String() {"Key=" & reportKD.dpaNOxRateMODC.Key})
                retVal = False
            End If
            ' When the MDP start date comes after the first missing hour, earlier hours are not
            ' substituted. missingHourTS moves to the start date, so only methods still active
            ' from then on are considered.
            If mdpStartDate > missingHourTS Then
                If hasMissingHour Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Lab, "BEM-0370" _
                        , String.Format("Cannot substitute missing NOx emission rate data prior to the MDP start date ({0}). However, the first hour of missing data is {1}. No data prior to the MDP start date will be substituted.", mdpStartDate.ToString, missingHourTS.ToString) _
                        , New String() {"Key=" & reportKD.dpaNOxRateValueAdj.Key})
                    missingHourTS = mdpStartDate
                End If
            End If

            Dim mmd As MonitoringMethodData = Nothing
            ' A method qualifies when it is a CEM method for parameter NOXR that begins by the
            ' quarter's last hour and has not ended before missingHourTS. The first qualifying
            ' method in plan order is used.
            For Each md As MonitoringMethodData In usp.MonitoringMethodData()
                If md.ParameterCode <> MethodParameterCodeType.NOXR Then Continue For
                If md.MonitoringMethodCode <> MethodCodeType.CEM Then Continue For
                If md.BeginDateHour_ > qtrLastHourTS Then Continue For
                If md.EndDateHour_ < missingHourTS Then Continue For

                If mmd Is Nothing Then
                    mmd = md
                Else
                    ' A second qualifying method raises a warning and makes the result False only
                    ' when some hour is missing.
                    If hasMissingHour Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0371" _
                            , String.Format("Multiple monitoring methods are defined for NOx emission rate in the monitoring plan. Software is not prepared to handle multiple NOx emission rate monitoring methods in one quarter. Software will use the methodology with start date {0}, and will ignore the methodology with start date {1}. This may cause NOx emission rate missing data substitution to be incorrect." _
                                            , mmd.BeginDateHour_, md.BeginDateHour_))

                        retVal = False
                    End If
                End If
            Next

            Dim substCode As SubstituteDataCodeType = SubstituteDataCodeType.Blank
            If mmd Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0372" _
                    , "No NOx emission rate emission monitoring method is defined in the monitoring plan. Can't substitute missing NOx emission rate data.")
                retVal = False

            Else
                ' A blank substitute data code is treated as MS with a warning, so the standard
                ' routine still runs.
                If mmd.SubstituteDataCode = SubstituteDataCodeType.Blank Then
                    substCode = SubstituteDataCodeType.MS
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0373" _
                        , "No substitute data code is defined for the NOx emission rate monitoring method in the monitoring plan. Will assume that the standard 75 MDS routines should be used to substitute missing NOx emission rate data.")
                Else
                    substCode = mmd.SubstituteDataCode
                End If

                ' Multi-stack is judged here at the unit time's first and last hour. It selects
                ' the MS routine that also receives the MID and stack type arrays.
                Dim pbNOxSysFirstHour As MonitoringSystemData = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, qtrFirstHourTS)
                Dim pbNOxSysLastHour As MonitoringSystemData = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, qtrLastHourTS)
                Dim isMultiStackPipe As Boolean = pbNOxSysFirstHour IsNot Nothing OrElse pbNOxSysLastHour IsNot Nothing

                Select Case substCode
                    ' AV selects the fuel-specific DataSubst routine. Like the others, it works on
                    ' reportKD's arrays and reads history for the NOxRate_ValueAdjWithMC hourly
                    ' parameter.
                    Case SubstituteDataCodeType.AV
                        'Do something similar to standard 75 substitution, except use the fuel-specific MER
                        retVal = retVal And DataSubst.PreparePMAAndSubstituteData_NOxFlow_FuelSpecific(mp, usp _
                                                                                             , reportKD.dpaUnitTime _
                                                                                             , reportKD.dpaNOxRatePMA _
                                                                                             , reportKD.dpaNOxRateValueAdj _
                                                                                             , reportKD.dpaNOxRateMODC _
                                                                                             , rawKD.dpaNOxAddonControlStatus _
                                                                                             , history _
                                                                                             , HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC _
                                                                                             , mdpStartDate _
                                                                                             , False _
                                                                                             , hasMissingHour)
                    Case SubstituteDataCodeType.MS
                        If isMultiStackPipe Then
                            retVal = retVal And DataSubst.PreparePMAAndSubstituteData_NOxRateWithPBStack_Standard75(mp, usp _
                                                                                                      , reportKD.dpaUnitTime _
                                                                                                      , reportKD.dpaNOxRatePMA _
                                                                                                      , reportKD.dpaNOxRateMID _
                                                                                                      , reportKD.dpaNOxRateStackType _
                                                                                                      , reportKD.dpaNOxRateValueAdj _
                                                                                                      , reportKD.dpaNOxRateMODC _
                                                                                                      , rawKD.dpaNOxAddonControlStatus _
                                                                                                      , history _
                                                                                                      , mdpStartDate _
                                                                                                      , hasMissingHour)
                        Else
                            retVal = retVal And DataSubst.PreparePMAAndSubstituteData_NOxFlow_Standard75(mp, usp _
                                                                                               , reportKD.dpaUnitTime _
                                                                                               , reportKD.dpaNOxRatePMA _
                                                                                               , reportKD.dpaNOxRateValueAdj _
                                                                                               , reportKD.dpaNOxRateMODC _
                                                                                               , rawKD.dpaNOxAddonControlStatus _
                                                                                               , history _
                                                                                               , HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC _
                                                                                               , mdpStartDate _
                                                                                               , hasMissingHour)
                        End If
                    ' Any other substitute data code is rejected with an error naming the code.
                    ' The early return leaves PMA unfilled, and the caller still saves the PMA
                    ' array.
                    Case Else
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0374" _
                            , "Can't substitute missing NOx emission rate data because the specified missing data procedure is not implemented or recognized." _
                            , New String() {"SubstituteDataCode=" & FirstEnumName(mmd.SubstituteDataCode), "Key=" & reportKD.dpaNOxRateValueAdj.Key})
                        retVal = False
                        Return retVal
                End Select

            End If


            Return retVal

        End Function

        ''' <summary>
        ''' Overwrites substituted hours for one unit by load bin. An hour changes only when it
        ''' operates, its PMA is below 80 and its MODC is MPCMERMPF12. The bias-adjusted rate then
        ''' takes a fixed value for load bins 1 to 10. MODC 15 is written for every selected hour,
        ''' including one whose load bin lies outside 1 to 10 and so keeps its rate. A null load bin
        ''' reads as zero.
        ''' </summary>
        Private Shared Function Prepare2SubstituteDataForControlledUnit_CovertUnit001_2010Q4(ByVal mp As MonitoringPlan _
                                                                      , ByVal usp As IUnitStackPipe _
                                                                      , ByVal reportHourlyData As DPADictionary _
                                                                      , ByVal reportKD As ReportKeysAndDPAs _
                                                                      ) As Boolean
            Dim retVal As Boolean = True

            Dim qtrFirstHourTS As Date = reportKD.dpaUnitTime.BeginDate
            Dim qtrLastHourTS As Date = reportKD.dpaUnitTime.EndDate

            'Get the load bin data
            Dim unitLoadBinKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_LoadBin)
            Dim dpaUnitLoadBin As IDPANumeric = reportHourlyData.ItemOrNothing(unitLoadBinKey)
            ' Iterates over the PMA array's index range and reads the unit time, MODC and load bin
            ' arrays at the same index.
            For i As Integer = 0 To reportKD.dpaNOxRatePMA.Count - 1
                If reportKD.IsOpHour(i) = False Then Continue For

                ' Find Missing MDS Hour criteria
                If reportKD.dpaNOxRatePMA.GetValue_Decimal(i).ValueOrZero >= 80 Then Continue For

                If reportKD.dpaNOxRateMODC.GetValue_Decimal(i).ValueOrZero <> MODCFunctions.MODCEnum.MPCMERMPF12 Then Continue For

                Dim loadBin As Decimal = dpaUnitLoadBin.GetValue_Decimal(i).ValueOrZero
                If loadBin = 1 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.192D))
                ElseIf loadBin = 2 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.125D))
                ElseIf loadBin = 3 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.066D))
                ElseIf loadBin = 4 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.036D))
                ElseIf loadBin = 5 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.035D))
                ElseIf loadBin = 6 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.024D))
                ElseIf loadBin = 7 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.01D))
                ElseIf loadBin = 8 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.009D))
                ElseIf loadBin = 9 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.01D))
                ElseIf loadBin = 10 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.015D))
                End If
                reportKD.dpaNOxRateMODC.SetValue(i, 15)

            Next

            Return retVal
        End Function

        ''' <summary>
        ''' Uses the same hour selection as the load bin override above (operating, PMA below 80,
        ''' MODC MPCMERMPF12), but the rate and MODC for each load bin can also depend on the
        ''' quarter number of the unit time's first hour. Example: load bin 2 in quarter 3 gets
        ''' 0.079 with MODC 15, and in any other quarter gets 0.184 with MODC 12. Load bin 6 gets
        ''' 0.118 in quarter 1 and 0.105 otherwise. Hours with a load bin outside 1 to 10 are left
        ''' unchanged, MODC included.
        ''' </summary>
        Private Shared Function Prepare2SubstituteDataForControlledUnit_MineLorUnit5_2021Q3_To_2022Q1(ByVal mp As MonitoringPlan _
                                                                      , ByVal usp As IUnitStackPipe _
                                                                      , ByVal reportHourlyData As DPADictionary _
                                                                      , ByVal reportKD As ReportKeysAndDPAs _
                                                                      ) As Boolean
            Dim retVal As Boolean = True

            Dim qtrFirstHour As Date = reportKD.dpaUnitTime.BeginDate
            Dim qtrLastHourTS As Date = reportKD.dpaUnitTime.EndDate
            Dim quarterNumber = CalendarRoutines.GetQuarterNumber(qtrFirstHour)

            'Get the load bin data
            Dim unitLoadBinKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_LoadBin)
            Dim dpaUnitLoadBin As IDPANumeric = reportHourlyData.ItemOrNothing(unitLoadBinKey)
            For i As Integer = 0 To reportKD.dpaNOxRatePMA.Count - 1
                If reportKD.IsOpHour(i) = False Then Continue For

                ' Find Missing MDS Hour criteria
                If reportKD.dpaNOxRatePMA.GetValue_Decimal(i).ValueOrZero >= 80 Then Continue For

                If reportKD.dpaNOxRateMODC.GetValue_Decimal(i).ValueOrZero <> MODCFunctions.MODCEnum.MPCMERMPF12 Then Continue For

                Dim loadBin As Decimal = dpaUnitLoadBin.GetValue_Decimal(i).ValueOrZero
                If loadBin = 1 Then
                    If quarterNumber = 3 Then
                        reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.184D))
                        reportKD.dpaNOxRateMODC.SetValue(i, 12)
                    Else
                        reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.184D))
                        reportKD.dpaNOxRateMODC.SetValue(i, 12)
                    End If
                ElseIf loadBin = 2 Then
                    If quarterNumber = 3 Then
                        reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.079D))
                        reportKD.dpaNOxRateMODC.SetValue(i, 15)
                    Else
                        reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.184D))
                        reportKD.dpaNOxRateMODC.SetValue(i, 12)
                    End If
                ElseIf loadBin = 3 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.184D))
                    reportKD.dpaNOxRateMODC.SetValue(i, 12)
                ElseIf loadBin = 4 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.128D))
                    reportKD.dpaNOxRateMODC.SetValue(i, 15)
                ElseIf loadBin = 5 Then
                    If quarterNumber = 3 Then
                        reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.114D))
                        reportKD.dpaNOxRateMODC.SetValue(i, 15)
                    Else
                        reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.115D))
                        reportKD.dpaNOxRateMODC.SetValue(i, 15)
                    End If
                ElseIf loadBin = 6 Then
                    If quarterNumber = 1 Then
                        reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.118D))
                        reportKD.dpaNOxRateMODC.SetValue(i, 15)
                    Else
                        reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.105D))
                        reportKD.dpaNOxRateMODC.SetValue(i, 15)
                    End If
                ElseIf loadBin = 7 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.121D))
                    reportKD.dpaNOxRateMODC.SetValue(i, 15)
                ElseIf loadBin = 8 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.109D))
                    reportKD.dpaNOxRateMODC.SetValue(i, 15)
                ElseIf loadBin = 9 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.116D))
                    reportKD.dpaNOxRateMODC.SetValue(i, 15)
                ElseIf loadBin = 10 Then
                    reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.093D))
                    reportKD.dpaNOxRateMODC.SetValue(i, 15)
                End If

            Next

            Return retVal
        End Function

        ''' <summary>
        ''' Overrides operating hours whose PMA is zero, whose add-on control status is non-zero and
        ''' whose MODC is InitialAvg07 or MPCMERMPF12. Load bins 1 to 10 get a bias-adjusted rate of
        ''' 0.104. Every such hour gets MODC 13, even with a load bin outside that range.
        ''' </summary>
        Private Shared Function Prepare2SubstituteDataForControlledUnit_LorvaNex_2023Q2(ByVal mp As MonitoringPlan _
                                                                      , ByVal usp As IUnitStackPipe _
                                                                      , ByVal dpaNOxAddonControlStatus As IDPANumeric _
                                                                      , ByVal reportHourlyData As DPADictionary _
                                                                      , ByVal reportKD As ReportKeysAndDPAs _
                                                                      ) As Boolean
            Dim retVal As Boolean = True

            Dim qtrFirstHourTS As Date = reportKD.dpaUnitTime.BeginDate
            Dim qtrLastHourTS As Date = reportKD.dpaUnitTime.EndDate

            'Get the load bin data
            Dim unitLoadBinKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_LoadBin)
            Dim dpaUnitLoadBin As IDPANumeric = reportHourlyData.ItemOrNothing(unitLoadBinKey)
            For i As Integer = 0 To reportKD.dpaNOxRatePMA.Count - 1
                If reportKD.IsOpHour(i) = False Then Continue For

                ' CInt rounds PMA to a whole number before the zero test, so a PMA of 0.4 counts
                ' as zero and 0.6 does not.
                Dim pma As Decimal = CInt(reportKD.dpaNOxRatePMA.GetValue_Decimal(i).ValueOrZero)
                Dim modc As Integer = reportKD.dpaNOxRateMODC.GetValue_Decimal(i).ValueOrZero
                Dim avgRate As Decimal = reportKD.dpaNOxRateValueAdj.GetValue_Decimal(i).GetValueOrDefault()

                ' The decimal control status converts to Boolean in the inner test, so any
                ' non-zero value such as 1 passes and zero does not.
                If pma = 0 Then
                    'Activate only if MLE was used (first hour of plan)
                    If dpaNOxAddonControlStatus.GetValue_Decimal(i).GetValueOrDefault() Then
                        If modc = MODCFunctions.MODCEnum.InitialAvg07 OrElse modc = MODCFunctions.MODCEnum.MPCMERMPF12 Then
                            Dim loadBin As Decimal = dpaUnitLoadBin.GetValue_Decimal(i).ValueOrZero
                            If loadBin = 1 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 2 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 3 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 4 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 5 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 6 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 7 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 8 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 9 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            ElseIf loadBin = 10 Then
                                reportKD.dpaNOxRateValueAdj.SetValue(i, New TermiteDecimal(0.104D))
                            End If
                            reportKD.dpaNOxRateMODC.SetValue(i, 13)
                        End If
                    End If
                End If

            Next

            Return retVal
        End Function

        ''' <summary>
        ''' Step3 for one unit. Only units with a NOx emission rate method and a primary bypass NOx
        ''' system at the quarter's first or last date are processed; others return True after an
        ''' info message. Every helper is set up at Step3_NOxRatePrep, so InitDPAs and
        ''' SaveNewReportDPAs create and add nothing. All changes are made through the arrays Setup
        ''' loaded.
        ''' </summary>
        Private Shared Function PrepareData2B_OneUSP(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan _
                                                     , ByVal usp As IUnitStackPipe _
                                                     , ByVal firstDateInQuarter As Date _
                                                     , ByVal reportHourlyData As DPADictionary _
                                                     ) As Boolean

            Dim retVal As Boolean = True

            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            If Not usp.IsMonMethodDefined_(MonMethodCategory.NOxEmissionRate, firstDateInQuarter, lastDateInQuarter) Then
                Return retVal
            End If

            Dim isMultiStackPipe As Boolean = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstDateInQuarter) IsNot Nothing OrElse _
                                              usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastDateInQuarter) IsNot Nothing
            If Not isMultiStackPipe Then
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1298", "Primary Bypass NOX rate system not defined.")
                'We won't process at all if there is no primary bypass NOx rate system (thus, no data items) in the mon plan
                Return retVal
            End If

            Dim reportKDNOxRateMain As New ReportKeysAndDPAs
            Dim reportKDNOxRatePB As ReportKeysAndDPAs = Nothing

            Dim reportKDNOxConcMain As New NOxConc.ReportKeysAndDPAs
            Dim reportKDNOxConcPB As NOxConc.ReportKeysAndDPAs = Nothing

            Dim reportKDO2Main As New O2.ReportKeysAndDPAs
            Dim reportKDO2PB As O2.ReportKeysAndDPAs = Nothing

            Dim reportKDCO2Main As New CO2Conc.ReportKeysAndDPAs
            Dim reportKDCO2PB As CO2Conc.ReportKeysAndDPAs = Nothing


            retVal = retVal And reportKDNOxRateMain.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, False)
            retVal = retVal And reportKDNOxConcMain.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, isMultiStackPipe, False)
            retVal = retVal And reportKDO2Main.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, False)
            retVal = retVal And reportKDCO2Main.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, False)

            ' Always true here, because single-stack units returned above; the PB helpers are
            ' therefore set up before the cleanup reads them.
            If isMultiStackPipe Then
                reportKDNOxRatePB = New ReportKeysAndDPAs
                reportKDNOxConcPB = New NOxConc.ReportKeysAndDPAs
                reportKDO2PB = New O2.ReportKeysAndDPAs
                reportKDCO2PB = New CO2Conc.ReportKeysAndDPAs

                retVal = retVal And reportKDNOxRatePB.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, True)
                retVal = retVal And reportKDNOxConcPB.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, isMultiStackPipe, True)
                retVal = retVal And reportKDO2PB.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, True)
                retVal = retVal And reportKDCO2PB.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step3_NOxRatePrep, True)
            End If

            If retVal Then
                If Not reportKDNOxRateMain.dpaUnitTime.IsAnyValueNonZero() Then Return retVal
                reportKDNOxRateMain.InitDPAs()
                retVal = retVal And Prepare2CleanupConcentrationData(mp, usp, firstDateInQuarter, reportKDNOxRateMain, reportKDNOxRatePB, reportKDNOxConcMain, reportKDNOxConcPB, reportKDO2Main, reportKDO2PB, reportKDCO2Main, reportKDCO2PB)
                reportKDNOxRateMain.SaveNewReportDPAs()
            End If

            Return retVal

        End Function

        ''' <summary>
        ''' Runs on each operating hour with an accepted formula. It performs any concentration swap
        ''' marked in the stack type, removes the marker, then re-codes the bypass helper's
        ''' concentration and diluent MODCs for that hour. Hours whose formula is rejected are left
        ''' untouched. Swaps are counted for one summary message.
        ''' </summary>
        Private Shared Function Prepare2CleanupConcentrationData(ByVal mp As Lantarel.Breeze.XmlMonPlan.MonitoringPlan _
                                                            , ByVal usp As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe _
                                                            , ByVal firstDateInQuarter As Date _
                                                            , ByVal reportKDNOxRateMain As ReportKeysAndDPAs _
                                                            , ByVal reportKDNOxRatePB As ReportKeysAndDPAs _
                                                            , ByVal reportKDNOxConcMain As NOxConc.ReportKeysAndDPAs _
                                                            , ByVal reportKDNOxConcPB As NOxConc.ReportKeysAndDPAs _
                                                            , ByVal reportKDO2Main As O2.ReportKeysAndDPAs _
                                                            , ByVal reportKDO2PB As O2.ReportKeysAndDPAs _
                                                             , ByVal reportKDCO2Main As CO2Conc.ReportKeysAndDPAs _
                                                             , ByVal reportKDCO2PB As CO2Conc.ReportKeysAndDPAs _
                                                            ) As Boolean

            Dim retVal As Boolean = True

            Dim stackSwapCount As Integer = 0

            With reportKDNOxRateMain
                For index As Integer = 0 To .dpaUnitTime.Count - 1
                    If Not .IsOpHour(index) Then Continue For

                    Dim ts As Date = .dpaUnitTime.TimestampForIndex(index)


                    Dim stackType As String = ""
                    ' A stack type containing "*SWAPNOXCONC*", such as "PRIBYP*SWAPNOXCONC*",
                    ' marks an hour whose concentration data must be swapped now; it is stored
                    ' back as "PRIBYP".
                    stackType = reportKDNOxRateMain.dpaNOxRateStackType.GetValue(index)

                    Dim formula As MonitoringFormulaData = Nothing
                    Dim isFormulaOK As Boolean = False
                    Dim isDiluentO2Dry As Boolean = False
                    Dim isDiluentCO2 As Boolean = False
                    isFormulaOK = Prepare1NOxRate_OneHour_FindFormula(usp, reportKDNOxRateMain, index, formula, isDiluentO2Dry, isDiluentCO2)
                    retVal = retVal And isFormulaOK
                    If isFormulaOK Then
                        If stackType.Contains("*SWAPNOXCONC*") Then
                            SwapStacksNOxConcAndDiluentData(index, reportKDNOxConcMain, reportKDNOxConcPB, isDiluentO2Dry, reportKDO2Main, reportKDO2PB, isDiluentCO2, reportKDCO2Main, reportKDCO2PB)
                            Dim stackTypeCleaned As String = stackType.Replace("*SWAPNOXCONC*", "")
                            reportKDNOxRateMain.dpaNOxRateStackType.SetValue(index, stackTypeCleaned)
                            stackSwapCount += 1
                        End If

                        ' Read after any swap, so this is the MODC of the stack not reported this
                        ' hour; a null value reads as zero before the enum conversion.
                        Dim modc_Sys2 As MODCFunctions.MODCEnum = reportKDNOxConcPB.dpaNOxppmMODC.GetValue_Decimal(index).ValueOrZero
                        SetNOxConcAndDiluentModc47Or48ForActiveButUnusedStack(index, modc_Sys2, reportKDNOxConcPB, isDiluentO2Dry, reportKDO2PB, isDiluentCO2, reportKDCO2PB)
                    End If

                Next

                If stackSwapCount > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1299" _
                        , String.Format("NOx and diluent concentration data was swapped for main vs bypass stack for {0} hours. Post-NOx emission rate data substitution.", stackSwapCount) _
                        , New String() {"Key=" & .dpaNOxRateValue.Key})
                End If

            End With

            Return retVal

        End Function

        ''' <summary>
        ''' Marks the stack not reported this hour. X992, a stack not in use, is left alone.
        ''' Otherwise an available MODC becomes X47 with its value kept, and an unavailable one
        ''' becomes X48 with its value cleared. The same code goes to the MODC of the formula's
        ''' diluent, whose value follows the same clearing rule.
        ''' </summary>
        Private Shared Sub SetNOxConcAndDiluentModc47Or48ForActiveButUnusedStack(ByVal hourIndex As Integer, ByVal modc_Sys2 As MODCFunctions.MODCEnum _
                                                                          , ByVal reportKDNOxConcPB As NOxConc.ReportKeysAndDPAs _
                                                                          , ByVal isDiluentO2Dry As Boolean _
                                                                          , ByVal reportKDO2PB As O2.ReportKeysAndDPAs _
                                                                          , ByVal isDiluentCO2 As Boolean _
                                                                          , ByVal reportKDCO2PB As CO2Conc.ReportKeysAndDPAs)

            If modc_Sys2 <> MODCFunctions.MODCEnum.X992 Then

                'NOx concentration
                Dim modc47Or48 As MODCFunctions.MODCEnum
                If MODCFunctions.IsMODCAvailable(modc_Sys2) Then
                    modc47Or48 = MODCFunctions.MODCEnum.X47
                Else
                    modc47Or48 = MODCFunctions.MODCEnum.X48
                End If
                reportKDNOxConcPB.dpaNOxppmMODC.SetValue(hourIndex, modc47Or48)
                If modc47Or48 = MODCFunctions.MODCEnum.X48 Then
                    ' Clears the value but keeps the hour's MC, by writing a null TermiteDecimalMC
                    ' whose MC is copied from the existing entry.
                    Dim dvmc As TermiteDecimalMC = TermiteDecimalMC.Null
                    dvmc.MC = reportKDNOxConcPB.dpaNOxppmValue.GetMC(hourIndex)
                    reportKDNOxConcPB.dpaNOxppmValue.SetValue(hourIndex, dvmc)
                End If

                'Diluent
                If isDiluentO2Dry Then
                    reportKDO2PB.dpaDryMODC.SetValue(hourIndex, modc47Or48)
                    If modc47Or48 = MODCFunctions.MODCEnum.X48 Then
                        Dim dvmc As TermiteDecimalMC = TermiteDecimalMC.Null
                        dvmc.MC = reportKDO2PB.dpaDryValue.GetMC(hourIndex)
                        reportKDO2PB.dpaDryValue.SetValue(hourIndex, dvmc)
                    End If
                ElseIf isDiluentCO2 Then
                    reportKDCO2PB.dpaMODC.SetValue(hourIndex, modc47Or48)
                    If modc47Or48 = MODCFunctions.MODCEnum.X48 Then
                        Dim dvmc As TermiteDecimalMC = TermiteDecimalMC.Null
                        dvmc.MC = reportKDCO2PB.dpaValue.GetMC(hourIndex)
                        reportKDCO2PB.dpaValue.SetValue(hourIndex, dvmc)
                    End If
                End If

            End If

        End Sub


#End Region


    End Class

End Namespace
