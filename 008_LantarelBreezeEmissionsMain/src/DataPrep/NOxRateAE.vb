Imports System.Collections.Specialized
Imports Lantarel.Common.General
Imports Lantarel.Common.General.CalendarRoutines
Imports Lantarel.Common.General.StringRoutines
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

    Public Class NOxRateAE

#Region "Class ReportKeysAndDPAsForUnit"
        ''' <summary>
        ''' This class holds the unit-level keys and series. Its Setup must return True before
        ''' InitNOxRateSummaryDVAs is called.
        ''' </summary>
        Private Class ReportKeysAndDPAsForUnit
            'The ReportKeysAndDPAsForUnit class contains useful unit information for Appendix E NOx Emission Rates.

            'Variable Declarations - Keys
            Public keyUnitTime As String
            Public keyUnitHITotal As String
            Public keyNOxRateAESummaryValue As String
            Public keyNOxRateFormulaID As String
            Public keyNOxRateMID As String
            Public keyNOxRateAESegmentID As String
            Public keyNOxRateAEParamStatus As String

            'Variable Declarations - DPAs
            Public dpaUnitTime As IDPANumeric
            Public dpaUnitHITotal As IDPANumeric
            Public dpaNOxRateAESummaryValue As IDPANumeric
            Public dpaNOxRateFormulaID As IDPA
            Public dpaNOxRateMID As IDPA
            Public dpaNOxRateAESegmentID As IDPANumeric
            Public dpaNOxRateAEParamStatus As IDPA
            Public dpaUnitMER As DPA(Of MonitoringDefaultData)
            Private mReportHourlyData As DPADictionary

            'Property ReportHourlyData
            Public ReadOnly Property ReportHourlyData() As DPADictionary
                Get
                    Return mReportHourlyData
                End Get
            End Property
            'Function Setup()
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal unit As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal hourlyReportData As DPADictionary) As Boolean
                'Description:
                'The Setup purpose is to initialize report keys and DPAs for the class.
                'Arguments:
                'mp: The monitoring plan
                'unit: Monitoring plan unit
                'hourlyReportData: The hourly data dictionary for report data.
                Dim isOK As Boolean = True
                Dim orisCode As Integer = mp.ORISCode_()

                mReportHourlyData = hourlyReportData

                keyUnitTime = ReportedHourlyData.AssembleKey(orisCode, unit.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                keyUnitHITotal = ReportedHourlyData.AssembleKey(orisCode, unit.ID_, ReportedHourlyDataParameterEnum.Unit_HITotal, Nothing)
                keyNOxRateAESummaryValue = ReportedHourlyData.AssembleKey(orisCode, unit.ID_, ReportedHourlyDataParameterEnum.NOxRateAESummary_Value, Nothing)
                keyNOxRateFormulaID = ReportedHourlyData.AssembleKey(orisCode, unit.ID_, ReportedHourlyDataParameterEnum.NOxRate_FormulaID, Nothing)
                keyNOxRateMID = ReportedHourlyData.AssembleKey(orisCode, unit.ID_, ReportedHourlyDataParameterEnum.NOxRate_MID, Nothing)
                keyNOxRateAESegmentID = ReportedHourlyData.AssembleKey(orisCode, unit.ID_, ReportedHourlyDataParameterEnum.NOxRateAESummary_SegmentID, Nothing)
                keyNOxRateAEParamStatus = ReportedHourlyData.AssembleKey(orisCode, unit.ID_, ReportedHourlyDataParameterEnum.NOxRateAESummary_ParamStatus, Nothing)

                'Get report hourly unit data.
                dpaUnitTime = TryCast(hourlyReportData.ItemOrNothing(keyUnitTime), IDPANumeric)
                If dpaUnitTime Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0711", "Unit op time data is missing. Can't prepare Appendix E NOx emission rate data.", "Key=" & keyUnitTime)
                    isOK = False
                End If
                dpaUnitHITotal = TryCast(hourlyReportData.ItemOrNothing(keyUnitHITotal), IDPANumeric)
                If dpaUnitHITotal Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0712", "Unit total heat input data is missing. Can't prepare Appendix E NOx emission rate data.", "Key=" & keyUnitHITotal)
                    isOK = False
                End If

                'Check if 'NOxRateAESummary_Value' data is already created.
                If hourlyReportData.ItemOrNothing(keyNOxRateAESummaryValue) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0713", "Appendix E NOx emission rate summary data has already been prepared.", "Key=" & keyNOxRateAESummaryValue)
                    isOK = False
                End If

                ' The formula ID and MID series may already exist. They are picked up here and
                ' reused rather than treated as errors.
                dpaNOxRateFormulaID = hourlyReportData.ItemOrNothing(keyNOxRateFormulaID)
                dpaNOxRateMID = hourlyReportData.ItemOrNothing(keyNOxRateMID)
                'Check if 'NOxRateAE_SegmentID' data is already created.
                If TypeOf hourlyReportData.ItemOrNothing(keyNOxRateAESegmentID) Is IDPANumeric Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1303", "Appendix E NOx emission rate segment ID data has already been prepared.", "Key=" & keyNOxRateAESegmentID)
                    isOK = False
                End If
                If hourlyReportData.ItemOrNothing(keyNOxRateAEParamStatus) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1304", "Appendix E NOx emission rate parameter status data has already been prepared.", "Key=" & keyNOxRateAEParamStatus)
                    isOK = False
                End If

                dpaUnitMER = unit.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, DefaultParameterCodeType.MercuryEmissionRate, "NFS", Nothing, Nothing)

                Return isOK
            End Function
            'Sub InitNOxRateSummaryDVAs()
            Public Sub InitNOxRateSummaryDVAs()
                ' All new unit series start at the unit op time's begin date, so they share hour
                ' indexes with dpaUnitTime.
                dpaNOxRateAESummaryValue = New DPANumeric(Of TermiteDecimal)(Nothing, dpaUnitTime.BeginDate, keyNOxRateAESummaryValue)
                ' An existing formula ID or MID series is reused and filled in place.
                ' SaveNewReportDVAs adds it only when its key is absent.
                If dpaNOxRateFormulaID Is Nothing Then dpaNOxRateFormulaID = New DPA(Of String)(Nothing, dpaUnitTime.BeginDate, keyNOxRateFormulaID)
                If dpaNOxRateMID Is Nothing Then dpaNOxRateMID = New DPA(Of String)(Nothing, dpaUnitTime.BeginDate, keyNOxRateMID)
                dpaNOxRateAESegmentID = New DPANumeric(Of TermiteDecimal)(Nothing, dpaUnitTime.BeginDate, keyNOxRateAESegmentID)
                dpaNOxRateAEParamStatus = New DPA(Of String)(Nothing, dpaUnitTime.BeginDate, keyNOxRateAEParamStatus)
            End Sub
            'Sub SaveNewReportDVAs()
            Public Sub SaveNewReportDVAs()
                ' Setup required these keys to be absent, so Add is expected not to meet a
                ' duplicate.
                If dpaNOxRateAESummaryValue IsNot Nothing Then mReportHourlyData.Add(keyNOxRateAESummaryValue, dpaNOxRateAESummaryValue)
                If Not mReportHourlyData.ContainsKey(keyNOxRateFormulaID) Then mReportHourlyData.Add(keyNOxRateFormulaID, dpaNOxRateFormulaID)
                If Not mReportHourlyData.ContainsKey(keyNOxRateMID) Then mReportHourlyData.Add(keyNOxRateMID, dpaNOxRateMID)
                If dpaNOxRateAESegmentID IsNot Nothing Then mReportHourlyData.Add(keyNOxRateAESegmentID, dpaNOxRateAESegmentID)
                If dpaNOxRateAEParamStatus IsNot Nothing Then mReportHourlyData.Add(keyNOxRateAEParamStatus, dpaNOxRateAEParamStatus)
            End Sub
            'Property IsOpHour()
            Default ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
                Get
                    ' A null op time counts as zero, so that hour is not an op hour.
                    Return (dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0)
                End Get
            End Property
        End Class
#End Region

#Region "Class KeysAndDPAsForOneFuel"
        ''' <summary>
        ''' This class holds one fuel's keys, series and hour counters. The counters accumulate
        ''' across the quarter and are read by the logging and retest checks.
        ''' </summary>
        Private Class KeysAndDPAsForOneFuel
            'The KeysAndDPAsForOneFuel class contains useful fuel information for Appendix E NOx Emission Rates.

            'Variable Declarations - System Properties
            Public FuelType As String
            Public IsGasFuel As Boolean
            Public IsOilFuel As Boolean

            'Variable Declarations - Keys
            Public keyRawFuelAEParamStatus As String
            Public keyFuelTime As String
            Public keyFuelHIRate As String
            Public keyFuelFlowMID As String
            Public keyNOxMID As String
            Public keyNOxRate As String
            Public keyNOxSegmentID As String
            Public keyNOxParamStatus As String
            Public keyFuelTime2 As String
            Public keyFuelHIRate2 As String
            Public keyFuelFlowMID2 As String

            'Variable Declarations - DPAs
            Public dpaRawFuelAEParamStatus As IDPA
            Public dpaFuelTime As IDPANumeric
            Public dpaFuelHIRate As IDPANumeric
            Public dpaFuelFlowMID As IDPA
            Public dpaNOxMID As IDPA
            Public dpaNOxRate As IDPANumeric
            Public dpaNOxSegmentID As IDPANumeric
            Public dpaNOxParamStatus As IDPA
            Public dpaFuelAETestCurve As DPA(Of TestSummaryData)
            Public dpaNOxRateMER As IDPANumeric

            Private mReportHourlyData As DPADictionary

            'Counters
            Public HourCount_NoCurveInEffect As Integer
            Public HourCount_MER As Integer
            Public HourCount_Y As Integer
            Public HourCount_N As Integer
            Public HourCount_X As Integer
            Public HourCount_W As Integer
            Public HourCount_Z As Integer
            Public HourCount_E As Integer
            Public HourCount_U As Integer
            Public HourCount_M As Integer

            'Function Setup()
            Public Function Setup(ByVal mp As MonitoringPlan, ByVal unit As IUnitStackPipe, ByVal fuel As String, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryQACertFileCollection) As Boolean
                'Description:
                'The Setup purpose is to initialize all raw and report keys and DPAs for the class.
                'Arguments:
                'mp: The monitoring plan
                'unit: Monitoring plan unit
                'fuel: Fuel Type
                'rawHourlyData: The hourly data dictionary for raw data.
                'reportHourlyData: The hourly data dictionary for report data.
                Dim isOK As Boolean = True
                Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
                Dim isCommonPipeScenarioForUnitLevelData As Boolean = False
                Dim stackPipeCommonPipeID As String = Nothing

                'System Properties
                FuelType = fuel
                Dim sysFuel As SystemFuelCodeType
                ' Enum.IsDefined is case-sensitive, so the fuel code must match a
                ' SystemFuelCodeType member name exactly.
                If System.Enum.IsDefined(GetType(SystemFuelCodeType), fuel) Then
                    sysFuel = CType(System.Enum.Parse(GetType(SystemFuelCodeType), fuel), SystemFuelCodeType)
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0714", String.Format("Fuel type '{0}' is an invalid system fuel code.  Can't prepare Appendix E NOx emission rate data for unit {1}.", FuelType, unit.ID_))
                    isOK = False
                End If
                ' NFS and MIX are neither gas nor oil. DSL, OIL and OOL are oil, and every other
                ' defined code is treated as gas. A fuel that is neither fails with BEM-0716
                ' further down.
                Select Case sysFuel
                    Case SystemFuelCodeType.NFS, SystemFuelCodeType.MIX
                        IsGasFuel = False
                        IsOilFuel = False
                    Case SystemFuelCodeType.DSL, SystemFuelCodeType.OIL, SystemFuelCodeType.OOL
                        IsGasFuel = False
                        IsOilFuel = True
                    Case Else
                        IsGasFuel = True
                        IsOilFuel = False
                End Select

                mReportHourlyData = reportHourlyData

                'Get raw fuel AE parameter status key and DPA.
                If Me.IsGasFuel Then
                    keyRawFuelAEParamStatus = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, unit.ID_, BreezeHourlyParameterEnum.Gas_AEParamStatus, FuelType)
                ElseIf Me.IsOilFuel Then
                    keyRawFuelAEParamStatus = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, unit.ID_, BreezeHourlyParameterEnum.Oil_AEParamStatus, FuelType)
                End If
                dpaRawFuelAEParamStatus = rawHourlyData.ItemOrNothing(keyRawFuelAEParamStatus)
                If dpaRawFuelAEParamStatus Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0715", String.Format("Appendix E operational parameters status data does not exist. Can't prepare Appendix E NOx emission rate data for unit {0}.", unit.ID_), "Key=" & keyRawFuelAEParamStatus)
                    isOK = False
                End If

                'Handle common-pipe scenarios when data reported at the unit level.
                If (unit.IsMonMethodDefined_(MonMethodCategory.HeatInput, firstDateInQuarter) OrElse unit.IsMonMethodDefined_(MonMethodCategory.HeatInput, lastDateInQuarter)) Then
                    Dim uspData As UnitData = mp.FindUnit_(unit.ID_)
                    If uspData IsNot Nothing Then 'This is true when unit method is current or historic.
                        'Look for multiple active HI fuels for this unit in this quarter.
                        Dim activeFuelCount As Integer = 0
                        For Each fuelData In uspData.UnitFuelData
                            ' Only fuels whose dates overlap the quarter are counted. The
                            ' common-pipe scenario requires exactly one.
                            If fuelData.EndDateHour_ >= firstDateInQuarter AndAlso fuelData.BeginDate <= lastDateInQuarter Then
                                activeFuelCount += 1
                            End If
                        Next
                        If activeFuelCount = 1 Then
                            isCommonPipeScenarioForUnitLevelData = True
                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1219", String.Format("Monitor plan specifies that unit-level heat input is calculated from common pipe fuel for unit '{0}'. Software is not prepared to handle multiple active fuels in one quarter for this methodology. Cannot prepare Appendix E NOx emission rate data.", unit.ID_()), "Key=" & keyRawFuelAEParamStatus)
                            isOK = False
                        End If

                        If isCommonPipeScenarioForUnitLevelData Then
                            If Not FindCommonPipeIDForUnit(mp, unit.ID_, FuelType, firstDateInQuarter, stackPipeCommonPipeID) Then
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1220", String.Format("Monitor plan specifies that unit-level heat input is calculated from common pipe fuel for unit '{0}'. Cannot find common pipe for fuel {1}. Cannot prepare Appendix E NOx emission rate data.", unit.ID_, FuelType), "Key=" & keyRawFuelAEParamStatus)
                                isOK = False
                            End If
                        End If 'common-pipe scenario
                    End If 'uspData
                End If

                'Get other keys and DPAs.
                If Me.IsGasFuel Then
                    keyFuelTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Gas_Time, FuelType)
                    keyFuelFlowMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Gas_MID, FuelType)
                    keyFuelHIRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Gas_HIRate, FuelType)

                    'Handle common-pipe scenario when data reported at the unit level.
                    If isCommonPipeScenarioForUnitLevelData Then
                        keyFuelTime2 = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                        keyFuelFlowMID2 = ReportedHourlyData.AssembleKey(mp.ORISCode_, stackPipeCommonPipeID, ReportedHourlyDataParameterEnum.Gas_MID, FuelType)
                        keyFuelHIRate2 = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Unit_HIRate, Nothing)
                        MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1221", String.Format("Unit-level heat input is calculated from common pipe. Appendix E NOx emission rate logic will use {0} instead of {1}", keyFuelTime2, keyFuelTime))
                        MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1222", String.Format("Unit-level heat input is calculated from common pipe. Appendix E NOx emission rate logic will use {0} instead of {1}", keyFuelFlowMID2, keyFuelFlowMID))
                        MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1223", String.Format("Unit-level heat input is calculated from common pipe. Appendix E NOx emission rate logic will use {0} instead of {1}", keyFuelHIRate2, keyFuelHIRate))
                        ' In the common-pipe scenario the fuel time and HI rate come from the
                        ' unit-level series, and the fuel flow MID comes from the common pipe's
                        ' series. Only the original keys are overwritten.
                        keyFuelTime = keyFuelTime2
                        keyFuelFlowMID = keyFuelFlowMID2
                        keyFuelHIRate = keyFuelHIRate2
                    End If 'common-pipe scenario

                ElseIf Me.IsOilFuel Then
                    keyFuelTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Oil_Time, FuelType)
                    keyFuelFlowMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Oil_MID, FuelType)
                    keyFuelHIRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Oil_HIRate, FuelType)

                    'Handle common-pipe scenario when data reported at the unit level.
                    If isCommonPipeScenarioForUnitLevelData Then
                        keyFuelTime2 = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                        keyFuelFlowMID2 = ReportedHourlyData.AssembleKey(mp.ORISCode_, stackPipeCommonPipeID, ReportedHourlyDataParameterEnum.Oil_MID, FuelType)
                        keyFuelHIRate2 = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.Unit_HIRate, Nothing)
                        MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1224", String.Format("Unit-level heat input is calculated from common pipe. Appendix E NOx emission rate logic will use {0} instead of {1}", keyFuelTime2, keyFuelTime))
                        MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1225", String.Format("Unit-level heat input is calculated from common pipe. Appendix E NOx emission rate logic will use {0} instead of {1}", keyFuelFlowMID2, keyFuelFlowMID))
                        MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1226", String.Format("Unit-level heat input is calculated from common pipe. Appendix E NOx emission rate logic will use {0} instead of {1}", keyFuelHIRate2, keyFuelHIRate))
                        keyFuelTime = keyFuelTime2
                        keyFuelFlowMID = keyFuelFlowMID2
                        keyFuelHIRate = keyFuelHIRate2
                    End If 'common-pipe scenario
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0716", String.Format("Unknown fuel type '{0}'. Appendix E can only use gas/oil fuels. Can't prepare Appendix E NOx emission rate data for unit {1}", FuelType, unit.ID_))
                    isOK = False
                End If

                'Curve Data
                keyNOxMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.NOxRateAEPerFuel_MID, FuelType)
                keyNOxRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.NOxRateAEPerFuel_Value, FuelType)
                keyNOxSegmentID = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.NOxRateAEPerFuel_SegmentID, FuelType)
                keyNOxParamStatus = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_(), ReportedHourlyDataParameterEnum.NOxRateAEPerFuel_ParamStatus, FuelType)

                'Get report fuel DPAs.
                dpaFuelTime = TryCast(reportHourlyData.ItemOrNothing(keyFuelTime), IDPANumeric)
                ' Without fuel op time the remaining checks are skipped and the function ends
                ' here.
                If dpaFuelTime Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0718", String.Format("Fuel op time data is missing. Can't prepare Appendix E NOx emission rate data for unit {0}.", unit.ID_), "Key=" & keyFuelTime)
                    Setup = False
                Else
                    ' HI rate and flow MID are required only when the fuel runs in some hour.
                    ' Otherwise they stay Nothing, which is never read because IsFuelUsageHour is
                    ' False for every hour.
                    If Not dpaFuelTime.AreAllValuesNullOrZero Then
                        dpaFuelHIRate = TryCast(reportHourlyData.ItemOrNothing(keyFuelHIRate), IDPANumeric)
                        If dpaFuelHIRate Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0719", String.Format("Fuel heat input rate data is missing. Can't prepare Appendix E NOx emission rate data for unit {0}.", unit.ID_), "Key=" & keyFuelHIRate)
                            isOK = False
                        End If
                        dpaFuelFlowMID = reportHourlyData.ItemOrNothing(keyFuelFlowMID)
                        If dpaFuelFlowMID Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0720", String.Format("Fuel flow MID data is missing. Can't prepare Appendix E NOx emission rate data for unit {0}.", unit.ID_), "Key=" & keyFuelFlowMID)
                            isOK = False
                        End If
                    End If 'If Not dpaFuelTime.AreAllValuesNullOrZero Then

                    'Check if curve data has already been prepared.
                    If reportHourlyData.ItemOrNothing(keyNOxMID) IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0721", "Appendix E fuel-specific NOx emission rate MID data has already been prepared.", "Key=" & keyNOxMID)
                        isOK = False
                    End If
                    If reportHourlyData.ItemOrNothing(keyNOxRate) IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0722", "Appendix E fuel-specific NOx emission rate data has already been prepared.", "Key=" & keyNOxRate)
                        isOK = False
                    End If
                    If reportHourlyData.ItemOrNothing(keyNOxSegmentID) IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0723", "Appendix E fuel-specific NOx emission rate segment ID data has already been prepared.", "Key=" & keyNOxSegmentID)
                        isOK = False
                    End If

                    Setup = isOK
                End If
            End Function
            'Function FindCommonPipeIDForUnit()
            Private Function FindCommonPipeIDForUnit(ByVal mp As MonitoringPlan, ByVal uspID As String, ByVal fuel As String, ByVal firstDateInQuarter As Date, ByRef commonPipeID As String) As Boolean
                'Description:
                'This routine locates the common pipe SPID in which specified unit participates.
                'It searches for fuel flow measurements on common pipes.  Each active fuel must have a unique common pipe.
                'Arguments:
                'mp: The monitoring plan
                'uspID: The input CS unit ID
                'fuel: The input fuel code
                'firstDateInQuarter: The first date in the quarter being processed.
                'commonPipeID: The common pipe SPID that contains active fuel flow measurement for the specified fuel.
                'commonPipeID is expected to be blank when this routine is called.  It is set to blank at the start of the routine.

                Dim isOK As Boolean = True
                Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

                'Initialize variables.
                commonPipeID = ""

                'No need to process simplex plans.
                If mp.IsSimplex_() Then
                    Return False
                End If

                'Look in stack configurations for active configurations for the specified unit.
                For Each usconfig In mp.UnitStackConfigurationData
                    If usconfig.IsConfigurationActive_(firstDateInQuarter) OrElse usconfig.IsConfigurationActive_(lastDateInQuarter) Then
                        ' Unit IDs are compared without regard to case.
                        If String.Compare(usconfig.UnitID, uspID, True) = 0 Then
                            'Look for a common pipe that is connected to this unit for any portion of this quarter.
                            Dim stackPipe As StackPipeData = mp.FindStackPipe_(usconfig.StackPipeID)
                            If stackPipe IsNot Nothing AndAlso UnitStackPipeIDFunctions.IsCommonPipeID(usconfig.StackPipeID) Then
                                'Look at monitoring systems located in this component
                                For Each sys In stackPipe.MonitoringSystemData
                                    If sys.BeginDateHour_ <= lastDateInQuarter AndAlso sys.EndDateHour_ >= firstDateInQuarter Then
                                        'Look at the fuel
                                        'Each common pipe must have only one active fuel flow for each fuel during this quarter.
                                        If sys.IsGasFlowSystem_ OrElse sys.IsOilFlowSystem_ Then
                                            If String.Compare(sys.FuelCode.ToString, fuel, True) = 0 Then
                                                'This is the active fuel flow system for this fuel for this component for this quarter
                                                If String.IsNullOrEmpty(commonPipeID) Then
                                                    commonPipeID = stackPipe.ID_
                                                Else
                                                    'This common pipe has the fuel flow, but already have found a previous common pipe with the fuel flow.
                                                    'We must have only one common pipe for each fuel.
                                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1228", String.Format("Monitor plan specifies that unit-level heat input is calculated from common pipe fuel flow for unit {0}. Software is not prepared to handle multiple active fuel flow monitoring systems for fuel '{1}' in one quarter for this scenario. Cannot prepare Appendix E NOx emission rate data.", uspID, fuel))
                                                    isOK = False
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next

                'Check for current success.
                If String.IsNullOrEmpty(commonPipeID) Then
                    'We didn't find the active fuel flow for this fuel.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1229", String.Format("Monitor plan specifies that unit-level heat input is calculated from common pipe fuel flow for unit {0}. Software did not find an active fuel flow monitoring systems for fuel '{1}' on a common pipe. Cannot prepare Appendix E NOx emission rate data.", uspID, fuel))
                    isOK = False
                End If

                FindCommonPipeIDForUnit = isOK
            End Function
            'Function InitNOxRateDPAs()
            Public Function InitNOxRateDPAs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal history As HistoryQACertFileCollection) As Boolean
                Dim isOK As Boolean = True

                ' These series start at the fuel time's begin date. The caller indexes them with
                ' hour indexes from the unit time, so both series must start at the same hour.
                dpaNOxMID = New DPA(Of String)(Nothing, dpaFuelTime.BeginDate, keyNOxMID)
                dpaNOxRate = New DPANumeric(Of TermiteDecimal)(Nothing, dpaFuelTime.BeginDate, keyNOxRate)
                dpaNOxSegmentID = New DPANumeric(Of TermiteDecimal)(Nothing, dpaFuelTime.BeginDate, keyNOxSegmentID)
                dpaNOxParamStatus = New DPA(Of String)(Nothing, dpaFuelTime.BeginDate, keyNOxParamStatus)

                dpaFuelAETestCurve = history.GetAppECorrelationDPAForQuarter(dpaFuelTime.BeginDate, mp, usp.ID_, FuelType)
                If dpaFuelAETestCurve Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0724", String.Format("Appendix E curve testing data is missing.  Can't prepare Appendix E NOx emission rate data for unit {0}.", usp.ID_()), "Fuel=" & FuelType)
                    isOK = False
                End If

                Dim dpaMER As DPA(Of MonitoringDefaultData) = usp.GetMonitoringDefaultDPAForQuarter_(dpaFuelTime.BeginDate, DefaultParameterCodeType.MercuryEmissionRate, FuelType, Nothing, Nothing)
                ' This per-hour MER copy has no key and is never saved to the report dictionary.
                dpaNOxRateMER = New DPANumeric(Of TermiteDecimal)(Nothing, dpaFuelTime.BeginDate, Nothing)
                If dpaMER Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0725", String.Format("Appendix E fuel specific MERs are missing for fuel {0}.  Can't prepare Appendix E NOx emission rate data for unit {1}.", FuelType, usp.ID_()))
                    isOK = False
                Else
                    For ix As Integer = 0 To dpaNOxRateMER.Count - 1
                        If dpaMER.GetValue(ix) IsNot Nothing Then
                            dpaNOxRateMER.SetValue(ix, dpaMER.GetValue(ix).DefaultValue)
                        Else
                            ' Each hour without a fuel MER logs its own error and leaves that
                            ' hour's MER Nothing.
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0726", String.Format("Appendix E fuel specific MERs are missing for fuel {0}.  Can't prepare Appendix E NOx emission rate data for unit {1} hour {2}.", FuelType, usp.ID_(), dpaNOxRateMER.TimestampForIndex(ix).ToShortDateString()))
                            isOK = False
                        End If
                    Next
                End If

                Return isOK
            End Function
            'Sub SaveNewReportDPAs()
            Public Sub SaveNewReportDPAs()
                Dim ix As Integer
                Dim isOpFuelHour As Boolean
                For ix = 0 To Me.dpaFuelTime.Count - 1
                    If Me.IsFuelUsageHour(ix) Then
                        isOpFuelHour = True
                        Exit For
                    End If
                Next
                ' Per-fuel report entries are added only when the fuel was used in at least one
                ' hour of the quarter.
                If isOpFuelHour Then
                    'Create new report data only if current quarter's fuel data is present.
                    If dpaNOxMID IsNot Nothing Then mReportHourlyData.Add(keyNOxMID, dpaNOxMID)
                    If dpaNOxRate IsNot Nothing Then mReportHourlyData.Add(keyNOxRate, dpaNOxRate)
                    If dpaNOxSegmentID IsNot Nothing Then mReportHourlyData.Add(keyNOxSegmentID, dpaNOxSegmentID)
                    If dpaNOxParamStatus IsNot Nothing Then mReportHourlyData.Add(keyNOxParamStatus, dpaNOxParamStatus)
                End If
            End Sub
            'Property IsFuelUsageHour()
            Default ReadOnly Property IsFuelUsageHour(ByVal index As Integer) As Boolean
                Get
                    ' A null fuel time counts as zero, so that hour is not a fuel usage hour.
                    Return (dpaFuelTime.GetValue_Decimal(index).ValueOrZero > 0)
                End Get
            End Property
        End Class
#End Region

        ''' <summary>
        ''' Per-fuel and unit NOx rates are stored to three decimals, and heat input volumes to one
        ''' decimal.
        ''' </summary>
        Private Const cPrecision_NOxRate As Integer = 3
        Private Const cPrecision_HIRate As Integer = 1
        ''' <summary>
        ''' These are the raw parameter status codes accepted from the raw data. Anything else
        ''' becomes cDefaultCodeWhenBad.
        ''' </summary>
        Private Const cValidParamStatusCodes As String = "YNXWZMEU"
        Private Const cDefaultCodeWhenBad As Char = "N"c

        ''' <summary>
        ''' The class is used only through its Shared methods.
        ''' </summary>
        Private Sub New()
            'Forbid class instantiation.  Use all shared methods.
        End Sub

        Public Shared Function PrepareData(ByVal mp As MonitoringPlan, ByVal breezeConfig As BreezeHourlyConfigDictionary, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryQACertFileCollection) As Boolean
            'Description:
            '(1) Calculates op hours, total heat input, MPF method,
            '(2) calculates NOx Emission Rate, segment, and param status
            'Arguments:
            'firstDateInQuarter: Any date in the quarter being processed.
            'rawHourlyData: The hourly data dictionary for raw data.
            'reportHourlyData: The hourly data dictionary for report data.

            Dim isOK As Boolean = True
            Dim tempLastDate As Date = CalendarRoutines.GetLastDateInQuarter(firstDateInQuarter)

            For Each usp In mp.UnitsStacksPipes_
                ' Units are selected when the Appendix E rate method is defined at any time
                ' between the first date and the last moment of the quarter.
                If usp.IsMonMethodDefined_(MonMethodCategory.RateAppendixE, firstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)) Then
                    ' And is used rather than AndAlso so every Appendix E unit is still processed
                    ' after an earlier unit fails.
                    isOK = isOK And PrepareData_OneUnit(mp, usp, breezeConfig, firstDateInQuarter, rawHourlyData, reportHourlyData, history)
                End If
            Next

            Return isOK
        End Function

        Private Shared Function PrepareData_OneUnit(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal breezeConfig As BreezeHourlyConfigDictionary, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryQACertFileCollection) As Boolean
            'Arguments:
            'firstDateInQuarter: Any date in the quarter being processed.
            'rawHourlyData: The hourly data dictionary for raw data.
            'reportHourlyData: The hourly data dictionary for report data.

            'Create report data for one unit:
            '(1) Calculates op hours, total heat input, MPF method,
            '(2) calculates NOx Emission Rate, segment, and param status

            Dim isOK As Boolean = True

            ' This repeats the selection test in PrepareData, so a direct call for a non-Appendix
            ' E unit fails with a message.
            If Not IsUnitDefinitionOK(usp, firstDateInQuarter) Then Return False

            'Dictionary kdFuels contains keys and DPAs.  The dictionary-key of dictionary 'kdFuels' is a fuel type.
            Dim kdUnit As New ReportKeysAndDPAsForUnit 'container has unit keys and DPAs.
            Dim kdFuels As New ListDictionary 'container dictionary has fuel key then fuel DPA.

            'Get unit and fuel keys and DPAs required to calculate NOx Emission Rates.
            'The reportHourlyData dictionary is reported.  The rawHourlyData dictionary is used to get raw hourly data.
            isOK = isOK And kdUnit.Setup(mp, usp, firstDateInQuarter, reportHourlyData)

            'PREPARATION - Get all KeysAndDPAsForOneFuel objects needed for this NOx Estimated Rate routine.
            If usp.IsUnit_() Then
                ' Only unit locations get fuel entries. For any other location, every op hour ends
                ' in BEM-0728 because no fuel is counted.
                Dim unit As UnitData = TryCast(usp, UnitData)
                If unit IsNot Nothing Then
                    Dim kdFuel As NOxRateAE.KeysAndDPAsForOneFuel
                    For Each currentFuel In unit.UnitFuelData
                        kdFuel = New NOxRateAE.KeysAndDPAsForOneFuel()
                        isOK = isOK And kdFuel.Setup(mp, unit, currentFuel.FuelCode_, firstDateInQuarter, rawHourlyData, reportHourlyData, history)
                        ' ListDictionary.Add throws on a duplicate key, so each fuel code may
                        ' appear only once in UnitFuelData. Every fuel is set up even after an
                        ' earlier failure so that all setup errors are logged.
                        kdFuels.Add(currentFuel.FuelCode_, kdFuel)
                    Next
                End If
            End If

            ' Calculation runs only when every setup succeeded. InitNOxRateSummaryDVAs and
            ' InitNOxRateDPAs dereference the op time series that setup verified.
            If isOK Then

                'Op hour and NOxRateAE methods continue if needed.  Skip over code if the unit was ALWAYS off line for this component.
                Dim hasOpHour As Boolean
                With kdUnit
                    For hourIndex As Integer = 0 To .dpaUnitTime.Count - 1
                        If .IsOpHour(hourIndex) Then
                            hasOpHour = True
                            Exit For
                        End If
                    Next
                    ' A unit with no op hour in the quarter returns without creating any report
                    ' entries.
                    If Not hasOpHour Then Return isOK
                End With

                'NOX RATE - Determine NOx Rate, segment, and param status.
                isOK = isOK And PrepareNOxRateForUnit(mp, usp, breezeConfig, firstDateInQuarter, kdUnit, kdFuels, history)

                'Save data into keyed report dictionary, reportHourlyData.
                kdUnit.SaveNewReportDVAs()
                For Each kdFuel As NOxRateAE.KeysAndDPAsForOneFuel In kdFuels.Values
                    kdFuel.SaveNewReportDPAs() 'Must be called after saving op hour info since tests for fuel usage.
                Next
            End If 'End If isOK.

            Return isOK
        End Function

        Private Shared Function IsUnitDefinitionOK(ByVal unit As IUnitStackPipe, ByVal anyDateInQuarter As Date) As Boolean
            'Returns true if unit configurations are ok.

            If Not unit.IsMonMethodDefined_(MonMethodCategory.RateAppendixE, CalendarRoutines.GetFirstDateInQuarter(anyDateInQuarter), CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQuarter)) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0727", String.Format("Unit does not use Appendix E, but the Appendix E NOx emission rate routine was called. Software cannot prepare Appendix E NOx emission rate data for unit {0}.", unit.ID_()))
                Return False
            End If

            Return True 'Unit configurations are ok.
        End Function

        Private Shared Function PrepareNOxRateForUnit(ByVal mp As MonitoringPlan, ByVal unit As IUnitStackPipe, ByVal breezeConfig As BreezeHourlyConfigDictionary, ByVal firstDateInQuarter As Date, ByVal reportKDUnit As ReportKeysAndDPAsForUnit, ByVal kdFuels As IDictionary, ByVal history As HistoryQACertFileCollection) As Boolean
            'Description:
            'This routine does the actual calculation and storage of NOx Emission Rate AE data into report dictionary.
            'Arguments:
            'mp: The monitoring plan
            'unit: Current monitoring plan unit.
            'reportKDUnit: The unit data object that contains pertinent keys (so we don't need to call into dictionary).
            'kdFuels: a dictionary that contains a list of fuels and their fuel keys data object.

            '************************************************************************
            'This main routine calls
            '(1) DetermineNOxRateForUnitOneHour(hourIndex, mp, unit, reportKDUnit, kdFuel)
            '(2) CreateLogMsgs(unit.ID_, kdFuels)
            '(3) LookFor16NHours(unit, kdFuels)
            '(4) CheckFor20QuarterRetest(mp, unit, firstDateInQuarter, kdFuels)
            '************************************************************************

            'Initialization
            Dim isOK As Boolean = True
            Dim lookForThisKey As BreezeHourlyConfigRecord = Nothing
            Dim tKey_TempLookAhead As String
            Dim doUseMonSysMonTime As Boolean = False
            'Determine whether the unit's monitor time is configured to be the same as its op time.
            tKey_TempLookAhead = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, unit.ID_, BreezeHourlyParameterEnum.Mon_Time, Nothing)
            ' Monitor time follows op time only when the configured data source constant for this
            ' unit's Mon_Time item equals UseMonSysSameAsOpTime. A missing config entry leaves it
            ' False.
            If breezeConfig.TryGetValue(tKey_TempLookAhead, lookForThisKey) AndAlso CInt(lookForThisKey.DataSourceConstant) = BreezeHourlyParameterEnum.UseMonSysSameAsOpTime Then
                doUseMonSysMonTime = True
            End If

            '* Initialize the unit-level values.
            reportKDUnit.InitNOxRateSummaryDVAs()

            ' NOx rate is an emission factor.  We normally want to round emission factor to three digits.
            ' A fuel burned this quarter without its correlation curve can't be evaluated hour by
            ' hour, so the unit stops here; missing MERs only fail the result.
            Dim isCurveMissing As Boolean = False
            For Each kdFuel As KeysAndDPAsForOneFuel In kdFuels.Values
                isOK = isOK And kdFuel.InitNOxRateDPAs(mp, unit, history)
                If kdFuel.dpaFuelAETestCurve Is Nothing AndAlso Not kdFuel.dpaFuelTime.AreAllValuesNullOrZero Then isCurveMissing = True
            Next
            If isCurveMissing Then Return False

            Dim formulaE2 As MonitoringFormulaData = Nothing
            Dim traceID As String = ""

            For hourIndex As Integer = 0 To reportKDUnit.dpaUnitTime.Count - 1
                If reportKDUnit.IsOpHour(hourIndex) Then
                    Dim currentFuelRate As Decimal? = Nothing
                    Dim countedFuelRate As Decimal? = Nothing
                    Dim currentFuelHIVol As Decimal = 0
                    Dim currentFuelHIRateProduct As Decimal = 0
                    Dim currentFuelHISum As Decimal = 0

                    'Loop through each fuel to get a sum of fuel flow rate and sum of the heat input rates that contribute to it.
                    Dim cntAllFuels As Integer = 0
                    Dim cntGasFuels As Integer = 0
                    Dim cntOilFuels As Integer = 0
                    For Each kdFuel As KeysAndDPAsForOneFuel In kdFuels.Values
                        If kdFuel.IsFuelUsageHour(hourIndex) Then
                            'Determine NOx emission rate for this fuel for this hour.
                            isOK = isOK And DetermineNOxRateForUnitOneHour(hourIndex, mp, unit, reportKDUnit, kdFuel)

                            ' The heat input volume is the HI rate times the fuel op time, rounded
                            ' to one decimal. For example, 100.25 × 0.5 = 50.125, which becomes
                            ' 50.1. A missing HI rate counts as zero, as it does in the per-hour
                            ' logic.
                            currentFuelHIVol = (kdFuel.dpaFuelHIRate.GetValue_Decimal(hourIndex).GetValueOrDefault * kdFuel.dpaFuelTime.GetValue_Decimal(hourIndex).Value)
                            currentFuelHIVol = Math.Round(currentFuelHIVol, cPrecision_HIRate)
                            currentFuelRate = kdFuel.dpaNOxRate.GetValue_Decimal(hourIndex)
                            If currentFuelRate.HasValue Then
                                currentFuelRate = Math.Round(currentFuelRate.Value, cPrecision_NOxRate)
                                countedFuelRate = currentFuelRate
                                ' currentFuelHISum accumulates rate × HIVol and
                                ' currentFuelHIRateProduct accumulates HIVol. A fuel whose rate
                                ' came back Nothing adds to neither sum nor to the counts.
                                currentFuelHISum += (currentFuelRate.Value * currentFuelHIVol)
                                currentFuelHIRateProduct += currentFuelHIVol
                                cntAllFuels += 1
                                If kdFuel.IsGasFuel Then cntGasFuels += 1
                                If kdFuel.IsOilFuel Then cntOilFuels += 1
                            End If
                        End If
                    Next

                    'Begin Process if at least one fuel is reporting NOx Rate and HIRate.
                    Dim summaryNOxRate As Decimal? = Nothing

                    ' With exactly one counted fuel, its rounded rate is reported without
                    ' weighting, and no E-2 formula ID is attached.
                    If cntAllFuels = 1 Then
                        'For single fuel, NOxRate.
                        summaryNOxRate = countedFuelRate
                        traceID = ""
                    ElseIf cntAllFuels > 1 Then
                        'For multiple fuel, sum(NOXRate * HIVol) / sum(HIVol), Eq. E-2 in 75.0
                        'Run a sanity check on (HIVollc + HIVolOil) > 0.
                        If currentFuelHIRateProduct > 0 Then
                            ' This is the weighted unit rate. For example, gas at 0.100 with HIVol
                            ' 60 and oil at 0.200 with HIVol 40 gives (6.0 + 8.0) / 100 = 0.140.
                            ' If the HIVol total is 0, the unit rate stays Nothing for the hour.
                            summaryNOxRate = (currentFuelHISum / currentFuelHIRateProduct)
                        End If

                        Dim tHour As Date = reportKDUnit.dpaUnitTime.TimestampForIndex(hourIndex)
                        ' The E-2 formula found is kept across hours of this unit. It is looked up
                        ' again only when the hour falls outside the cached formula's dates.
                        If formulaE2 Is Nothing OrElse (tHour < formulaE2.BeginDateHour_ AndAlso tHour < formulaE2.EndDateHour_) OrElse tHour > formulaE2.EndDateHour_ Then
                            formulaE2 = unit.FindFormula_(EquationCodeType.E2, tHour)
                        End If
                        If formulaE2 IsNot Nothing Then
                            traceID = formulaE2.FormulaID
                        Else
                            traceID = ""
                            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-1107", "Unable to find formulaID for equation E-2.", "Hour=" & tHour.ToString)
                            isOK = False
                        End If
                    Else
                        'Unable to determine NOxRate.
                        traceID = ""
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0728", "Can't calculate average NOx emission rate for the unit.", "Hour=" & CStr(reportKDUnit.dpaUnitTime.TimestampForIndex(hourIndex)))
                        isOK = False
                    End If

                    'Assign unit level NOxRateAE for this op hour. Trace ID is the formula ID.
                    reportKDUnit.dpaNOxRateAESummaryValue.SetValue(hourIndex, summaryNOxRate)
                    ' A blank trace ID is never written. Values already held in a pre-existing
                    ' NOxRate_FormulaID series are therefore kept rather than cleared.
                    If (Not String.IsNullOrEmpty(traceID)) Then reportKDUnit.dpaNOxRateFormulaID.SetValue(hourIndex, traceID)

                    'Every fuel must be either oil or gas and count sum must be same.
                    If cntGasFuels + cntOilFuels <> cntAllFuels Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0729", "Error while calculating Appendix E NOx emission rates. Fuel counts are inconsistent.", "Hour=" & CStr(reportKDUnit.dpaUnitTime.TimestampForIndex(hourIndex)), "Count=" & cntAllFuels, "GasCount=" & cntGasFuels, "OilCount=" & cntOilFuels)
                        isOK = False
                    End If

                End If
            Next

            Dim pngFuel As KeysAndDPAsForOneFuel = Nothing
            For Each kdFuel As KeysAndDPAsForOneFuel In kdFuels.Values
                'Set internal data for PNG fuel.
                If kdFuel.FuelType = "PNG" Then
                    If doUseMonSysMonTime Then
                        ' With the monitor time configured as op time, exactly one fuel, PNG, is
                        ' expected. More fuels raise an error, but the PNG fuel's data is still
                        ' copied to the unit.
                        If kdFuels.Count <> 1 Then
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1305", "Error while calculating Appendix E NOx emission rates. Should be one fuel (PNG) but found multiple fuels.")
                            isOK = False
                        End If
                        pngFuel = kdFuel
                    End If
                End If
                'Round fuel RateAE values.
                kdFuel.dpaNOxRate.RoundAllValues(cPrecision_NOxRate)
            Next

            'Copy the PNG fuel's MID, segment ID and parameter status to the unit.
            If doUseMonSysMonTime AndAlso pngFuel IsNot Nothing Then
                ' Only non-empty fuel MIDs are copied. Hours where the PNG fuel has no MID keep
                ' whatever the unit MID series already holds.
                For hourIndex As Integer = 0 To reportKDUnit.dpaNOxRateMID.Count - 1
                    Dim mid As String = CStr(pngFuel.dpaNOxMID.GetValue(hourIndex))
                    If Not String.IsNullOrEmpty(mid) Then
                        reportKDUnit.dpaNOxRateMID.SetValue(hourIndex, mid)
                    End If
                Next
                ' Clone replaces the unit segment and status series made in
                ' InitNOxRateSummaryDVAs. Under the PNG single-fuel configuration, the unit
                ' therefore saves the fuel's values under the unit keys. This must happen before
                ' SaveNewReportDVAs runs.
                reportKDUnit.dpaNOxRateAESegmentID = TryCast(pngFuel.dpaNOxSegmentID.Clone(reportKDUnit.keyNOxRateAESegmentID), IDPANumeric)
                reportKDUnit.dpaNOxRateAEParamStatus = pngFuel.dpaNOxParamStatus.Clone(reportKDUnit.keyNOxRateAEParamStatus)
            End If

            'Round all values.
            reportKDUnit.dpaNOxRateAESummaryValue.RoundAllValues(cPrecision_NOxRate)

            'Log some user helpful debug info.  All these methods must run (do not short circuit fails).
            isOK = isOK And CreateLogMsgs(unit.ID_, kdFuels)
            'Look for 16+ consecutive "N" sequences for each fuel (per fuel).
            isOK = isOK And LookFor16NHours(unit, kdFuels)
            'Look for 20+ consecutive quarters of hours with 20-quarter-old curves.
            isOK = isOK And CheckFor20QuarterRetest(mp, unit, firstDateInQuarter, kdFuels)

            PrepareNOxRateForUnit = isOK
        End Function

        ''' <summary>
        ''' Sets the rate, segment, status and MID for one fuel in one op hour, and adds to that
        ''' fuel's hour counters.
        ''' </summary>
        Private Shared Function DetermineNOxRateForUnitOneHour(ByVal hourIndex As Integer, ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal reportKDUnit As ReportKeysAndDPAsForUnit, ByVal kdFuel As KeysAndDPAsForOneFuel) As Boolean
            'This procedure for one operating hour and for one fuel.

            Dim isOK As Boolean = True
            Dim hourTimestamp As Date = reportKDUnit.dpaUnitTime.TimestampForIndex(hourIndex)
            Dim usp_Unit As UnitData = TryCast(usp, UnitData)
            Dim unitfuel As UnitFuelData = Nothing
            If usp_Unit IsNot Nothing Then
                unitfuel = usp_Unit.FindFuel_(kdFuel.FuelType, hourTimestamp)
            End If
            Dim hiRate As Decimal? = kdFuel.dpaFuelHIRate.GetValue_Decimal(hourIndex)
            Dim paramStatus As Char
            ' Get the raw data param status.
            isOK = isOK And GetRawParamStatusCode(hourIndex, kdFuel.dpaRawFuelAEParamStatus, paramStatus)

            Dim reportedParamStatus As Char = " "c
            Dim curveNOxRate As Decimal? = Nothing
            Dim curveSegment As Decimal? = Nothing
            Dim curveMID As String = ""

            ' These Static fields keep their values across every call, for all units and fuels,
            ' because the function is Shared. The curve functions are reloaded only when the
            ' hour's TestSummaryData is a different object by reference; consecutive hours under
            ' the same curve reuse the loaded functions.
            Static testSummary As Lantarel.Breeze.XmlQACert.TestSummaryData = Nothing
            Static curveFunctions As Lantarel.Breeze.XmlQACert.TestSummaryData.AECurveFunctions = Nothing
            If Not testSummary Is kdFuel.dpaFuelAETestCurve.GetValue(hourTimestamp) Then
                testSummary = kdFuel.dpaFuelAETestCurve.GetValue(hourTimestamp)
                If testSummary IsNot Nothing Then
                    curveFunctions = testSummary.LoadAECurveFunctions()
                Else
                    curveFunctions = Nothing
                End If
            End If

            Dim doUseMER As Boolean = False 'set when the MER is reported.
            ' The order of these branches sets priority. A missing curve wins over everything. An
            ' expired curve or a raw "M" wins over the raw status, so an hour with raw "Y" under
            ' an expired curve still reports "M" and the MER.
            If testSummary Is Nothing OrElse curveFunctions Is Nothing Then
                'We don't have an NOxCorrelationCurve for this hour.
                'Result - Report MER.
                doUseMER = True
                ' When the unit fuel's indicator is Units_13a2iMonitoringMethodNotPlanned, a
                ' missing curve is expected. The hour is reported as "E" with the MER, and it is
                ' neither logged as an error nor counted as having no curve in effect.
                If unitfuel.IndicatorCode <> IndicatorCodeType.Units_13a2iMonitoringMethodNotPlanned Then
                    'No NOxCorrelationCurve.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0688", String.Format("No Appendix E NOx correlation curve is in effect for unit {0} for fuel '{1}' at {2}. Will report NOx MER.", usp_Unit.ID_, kdFuel.FuelType, hourTimestamp.ToString("yyyy/MM/dd HH:mm")))
                    kdFuel.HourCount_NoCurveInEffect += 1
                    reportedParamStatus = "W"c
                Else
                    'Report status "E" for this hour.
                    reportedParamStatus = "E"c
                End If
            ElseIf hourTimestamp >= curveFunctions.ExprirationDateTime OrElse paramStatus = "M"c Then
                'Expired NOxCorrelationCurve.
                'Result - Report "M" and MER.
                doUseMER = True
                reportedParamStatus = "M"c

                'Get the correct MID.
                Static msd As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData = Nothing
                If msd IsNot Nothing AndAlso msd.FuelCode_ = kdFuel.FuelType AndAlso msd.IsSystemActive(hourTimestamp) Then
                    curveMID = msd.MID_
                Else
                    For Each sd In usp_Unit.MonitoringSystemData
                        If sd.SystemTypeCode = SystemTypeCodeType.NOXE AndAlso sd.FuelCode_ = kdFuel.FuelType AndAlso sd.IsSystemActive(hourTimestamp) Then
                            curveMID = sd.MID_
                            Exit For
                        End If
                    Next
                End If
                ' "M" hours are counted here and not in the Select below. HourCount_M drives the
                ' missing-retest message in CreateLogMsgs.
                kdFuel.HourCount_M += 1 'Count hour for "expired" diagnostics.

            Else
                'All remaining reported hours fall into reportable segment intervals.

                'Default MID: use the MID in this hour's NOx Correlation Curve.
                curveMID = testSummary.MonitoringSystemID

                If paramStatus = "U"c Then
                    'Result - Report "U" and MER.
                    doUseMER = True
                    reportedParamStatus = paramStatus
                ElseIf hiRate.GetValueOrDefault = 0 OrElse curveFunctions.IsHIRateBelowLowestTestPoint(hiRate.Value) Then
                    'Result - Report "Z", NOx Rate and segment from the curve.
                    reportedParamStatus = "Z"c
                    isOK = isOK And curveFunctions.GetNOxRate(hiRate.GetValueOrDefault, curveNOxRate, curveSegment)

                ElseIf curveFunctions.IsHIRateAboveHighestTestPoint(hiRate.GetValueOrDefault) Then
                    'Result - Report "W" and 125% of the highest NOx rate, or the MER if it is lower.
                    reportedParamStatus = "W"c
                    Dim noxRateMER As Decimal? = Nothing
                    noxRateMER = kdFuel.dpaNOxRateMER.GetValue_Decimal(hourIndex)
                    curveNOxRate = 1.25D * curveFunctions.HighestNOxRate
                    curveNOxRate = Decimal.Round(curveNOxRate.GetValueOrDefault, cPrecision_NOxRate, MidpointRounding.AwayFromZero)
                    If noxRateMER.HasValue AndAlso noxRateMER.Value < curveNOxRate.Value Then
                        doUseMER = True
                    End If
                Else
                    ' Only "Y" reads the curve at the actual heat input. "N" and "X" report the
                    ' highest tested rate and its segment. Any other code that reaches here is
                    ' reported as "N" with an error.
                    Select Case paramStatus
                        Case "N"c, "X"c
                            reportedParamStatus = paramStatus
                        Case "Y"c
                            'These hours are always in reportable interval.
                            isOK = isOK And curveFunctions.GetNOxRate(hiRate.GetValueOrDefault, curveNOxRate, curveSegment)
                            reportedParamStatus = paramStatus
                        Case Else
                            reportedParamStatus = "N"c
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0689", String.Format("Appendix E operational parameters status '{0}' does not match what this software calculated. Software will report 'N' instead.", paramStatus), "TStamp=" & hourTimestamp.ToString, "Key=" & kdFuel.dpaNOxParamStatus.Key)
                    End Select

                    If reportedParamStatus = "N"c OrElse reportedParamStatus = "X"c Then
                        ' Report the highest tested NOx rate and its segment.
                        curveNOxRate = curveFunctions.HighestNOxRate
                        curveSegment = curveFunctions.HighestNOxRateSegment
                    End If
                End If
            End If


            'Set (1) report MER values and (2) count of MER hours (to report for information for user).
            If doUseMER Then
                ' The MER replaces only the rate. The segment and MID chosen above are kept, so an
                ' "M" hour keeps the active AE system's MID.
                curveNOxRate = kdFuel.dpaNOxRateMER.GetValue_Decimal(hourIndex)
                kdFuel.HourCount_MER += 1
            End If

            'Increment counts for each param status report.
            Select Case reportedParamStatus
                Case "Y"c
                    kdFuel.HourCount_Y += 1
                Case "N"c
                    kdFuel.HourCount_N += 1
                Case "X"c
                    kdFuel.HourCount_X += 1
                Case "W"c
                    kdFuel.HourCount_W += 1
                Case "Z"c
                    kdFuel.HourCount_Z += 1
                Case "E"c
                    kdFuel.HourCount_E += 1
                Case "U"c
                    kdFuel.HourCount_U += 1
                Case "V"c
                    'We don't use code "V".
            End Select

            ' Midpoint values round away from zero here. For example, 0.1225 becomes 0.123, where
            ' the default Math.Round used in the unit loop would give 0.122.
            If curveNOxRate IsNot Nothing Then curveNOxRate = Math.Round(curveNOxRate.Value, cPrecision_NOxRate, MidpointRounding.AwayFromZero)
            kdFuel.dpaNOxRate.SetValue(hourIndex, curveNOxRate)
            kdFuel.dpaNOxSegmentID.SetValue(hourIndex, curveSegment)
            kdFuel.dpaNOxParamStatus.SetValue(hourIndex, reportedParamStatus)
            kdFuel.dpaNOxMID.SetValue(hourIndex, curveMID)

            Return isOK
        End Function

        Private Shared Function GetRawParamStatusCode(ByVal hourIndex As Integer, ByVal dpaRawAEParamStatus As IDPA, ByRef paramStatusCode As Char) As Boolean
            Dim isOK As Boolean = True
            ' Only the first character of the raw status is used and it is upper-cased. For
            ' example, "y" and "yes" both become 'Y'.
            Dim raw As String = TryCast(dpaRawAEParamStatus.GetValue(hourIndex), String)

            ' A value that IsStringNZS flags is replaced by "N" and the call is marked as failed.
            ' Processing still continues with the replacement code.
            If StringRoutines.IsStringNZS(raw) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0690", String.Format("Appendix E parameter status is blank. Will use '{0}' instead.", cDefaultCodeWhenBad), "TStamp=" & dpaRawAEParamStatus.TimestampForIndex(hourIndex).ToString, "Key=" & dpaRawAEParamStatus.Key)
                isOK = False
                raw = "N"
            End If

            paramStatusCode = Char.ToUpper(raw.Chars(0))
            ' A code outside cValidParamStatusCodes is replaced by cDefaultCodeWhenBad, and the
            ' original raw value is logged.
            If NOxRateAE.cValidParamStatusCodes.IndexOf(paramStatusCode) = -1 Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0691", String.Format("Appendix E parameter status is invalid. Will use '{0}' instead.", cDefaultCodeWhenBad), "TStamp=" & dpaRawAEParamStatus.TimestampForIndex(hourIndex).ToString, "Status=" & raw, "Key=" & dpaRawAEParamStatus.Key)
                isOK = False
                paramStatusCode = NOxRateAE.cDefaultCodeWhenBad
            End If

            Return isOK
        End Function

        ''' <summary>
        ''' Always returns True. The counts are logged for information only.
        ''' </summary>
        Private Shared Function CreateLogMsgs(ByVal unitID As String, ByVal kdFuels As IDictionary) As Boolean
            'Log the hour counts of each fuel for this quarter.

            Dim isOK As Boolean = True

            'Loop through fuels.  Collection of all fuel-keys of one NOx Emission Rate by fuel.
            For Each kdFuel As KeysAndDPAsForOneFuel In kdFuels.Values

                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0692", String.Format("Unit {0} Appendix E fuel {1}: Reported MER for {2} hours.", unitID, kdFuel.FuelType, kdFuel.HourCount_MER))
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0693", String.Format("Unit {0} Appendix E fuel {1}: Reported status Y for {2,4} hours. (Y=normal)", unitID, kdFuel.FuelType, kdFuel.HourCount_Y))
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0694", String.Format("Unit {0} Appendix E fuel {1}: Reported status N for {2,4} hours. (N=invalid)", unitID, kdFuel.FuelType, kdFuel.HourCount_N))
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0695", String.Format("Unit {0} Appendix E fuel {1}: Reported status X for {2,4} hours. (X=missing)", unitID, kdFuel.FuelType, kdFuel.HourCount_X))
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0696", String.Format("Unit {0} Appendix E fuel {1}: Reported status Z for {2,4} hours. (Z=startup/shutdown)", unitID, kdFuel.FuelType, kdFuel.HourCount_Z))
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0697", String.Format("Unit {0} Appendix E fuel {1}: Reported status W for {2,4} hours. (W=above highest tested heat input)", unitID, kdFuel.FuelType, kdFuel.HourCount_W))
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0698", String.Format("Unit {0} Appendix E fuel {1}: Reported status E for {2,4} hours. (E=emergency fuel)", unitID, kdFuel.FuelType, kdFuel.HourCount_E))
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0699", String.Format("Unit {0} Appendix E fuel {1}: Reported status U for {2,4} hours. (U=uncontrolled)", unitID, kdFuel.FuelType, kdFuel.HourCount_U))
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0984", String.Format("Unit {0} Appendix E fuel {1}: Reported status M for {2,4} hours. (M=MER, expired correlation curve)", unitID, kdFuel.FuelType, kdFuel.HourCount_M))
                If kdFuel.HourCount_M > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0700", String.Format("Unit {0} Appendix E fuel {1}: *** REQUIRED RETEST IS MISSING ***  Reported MER and status M for {2} hours because more than 20 calendar quarters have passed since the test was performed.", unitID, kdFuel.FuelType, kdFuel.HourCount_M))
                End If

                If kdFuel.HourCount_NoCurveInEffect > 0 Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.FieldEngineer, "BEM-0701", String.Format("Unit {0} Appendix E fuel {1}: No NOx correlation curve is in effect for {2} operating hours. QA data may be missing. Reported NOx MER for these hours.", unitID, kdFuel.FuelType, kdFuel.HourCount_NoCurveInEffect))
                End If
            Next

            Return isOK
        End Function

        ''' <summary>
        ''' Finds runs of "N" status over consecutive fuel usage hours for each fuel, and flags runs
        ''' that may join the previous or next quarter.
        ''' </summary>
        Private Shared Function LookFor16NHours(ByVal usp As IUnitStackPipe, ByVal kdFuels As IDictionary) As Boolean
            'Warn user if 16 or more hours in a row with "N" code.

            Dim ix As Integer
            Dim foundConsecutiveN As Boolean = False
            Dim NsInARow As Integer
            Dim firstN As Date
            Dim lastN As Date
            Dim foundFirstN As Boolean
            Dim isNInPreviousQuarter As Boolean
            Dim msg1 As String = "See 40CFR75 Appendix E section 2.3.2"

            'Loop through fuels.
            For Each kdFuel As KeysAndDPAsForOneFuel In kdFuels.Values
                If kdFuel.HourCount_N = 0 Then Continue For 'Next fuel.

                'Reset
                NsInARow = 0
                firstN = Date.MinValue
                lastN = Date.MinValue
                foundFirstN = False
                isNInPreviousQuarter = False

                For ix = 0 To kdFuel.dpaFuelTime.Count - 1
                    If Not kdFuel.IsFuelUsageHour(ix) Then Continue For

                    Dim currentParamStatusHwCode As String = TryCast(kdFuel.dpaNOxParamStatus.GetValue(ix), String)
                    ' Only hours whose stored status string is exactly "N" extend a run. Any other
                    ' status in a fuel usage hour ends the run. Hours without fuel usage are
                    ' skipped and neither extend nor break a run.
                    If Not StringRoutines.IsStringNZS(currentParamStatusHwCode) AndAlso currentParamStatusHwCode = "N" Then
                        NsInARow += 1
                        If NsInARow = 1 Then firstN = kdFuel.dpaFuelTime.TimestampForIndex(ix)
                        lastN = kdFuel.dpaFuelTime.TimestampForIndex(ix)
                        ' isNInPreviousQuarter becomes True only when the first fuel usage hour of
                        ' the quarter is "N". foundFirstN is set after that first hour, so a run
                        ' starting later never sets it.
                        If Not foundFirstN Then isNInPreviousQuarter = True
                    Else

                        'Broke sequence.  Check to see if NsInARow is >= 16.
                        If NsInARow <> 0 Then
                            ' A run of 16 or more is a retest and makes the function return False.
                            ' A shorter run that started at the first hour may join the previous
                            ' quarter. For example, a 10-hour run needs 6 more "N" hours at the
                            ' end of the previous quarter.
                            If NsInARow >= 16 Then
                                '16 or more hours in a row found. This is a reported error and constitutes a retest.
                                foundConsecutiveN = True
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.FieldEngineer, "BEM-0702", String.Format("*** APPENDIX E RETESTING IS REQUIRED ***  {0} consecutive operating hours in this quarter have Appendix E parameter status code ""N"". {1}", NsInARow, msg1), "FuelType=" & kdFuel.FuelType, "PeriodStart=" & firstN.ToString, "PeriodEnd=" & lastN.ToString)
                            ElseIf isNInPreviousQuarter Then
                                'Less than 16 consecutive N's and first N starts this quarter.  May need retest in either this quarter or the previous quarter.
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.FieldEngineer, "BEM-0703", String.Format("APPENDIX E RETESTING MAY BE REQUIRED. The first {0} operating hours in this quarter have Appendix E parameter status code ""N"". Retesting is required if the last {1} operating hours in the previous operating quarter are also ""N"". {2}", NsInARow, 16 - NsInARow, msg1), "FuelType=" & kdFuel.FuelType, "PeriodStart=" & firstN.ToString, "PeriodEnd=" & lastN.ToString)
                            Else
                                'Less than 16 consecutive N's.  All N's reside in this quarter.  No retest needed.
                                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0704", String.Format("Found {0} consecutive operating hours with Appendix E parameter status code ""N"".", NsInARow), "FuelType=" & kdFuel.FuelType, "PeriodStart=" & firstN.ToString, "PeriodEnd=" & lastN.ToString)
                            End If

                            'Reset
                            NsInARow = 0
                            firstN = Date.MinValue
                            lastN = Date.MinValue
                            isNInPreviousQuarter = False
                        End If
                    End If

                    'Make sure "first that N starts in this quarter" logic is executed after sequence is broken and that the condition is not executed again.
                    If Not foundFirstN Then foundFirstN = True
                Next

                ' A run still open after the loop reaches the last fuel usage hour. If it also
                ' started at the first hour, it covers every fuel usage hour of the quarter, and
                ' the 0706 message is used.
                If NsInARow <> 0 Then
                    'Check to see if NsInARow is >= 16 for the case that the sequence runs to the end of the quarter.
                    If NsInARow >= 16 Then
                        '16 or more hours in a row found. This is a reported error and constitutes a retest.
                        foundConsecutiveN = True
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.FieldEngineer, "BEM-0705", String.Format("*** APPENDIX E RETESTING IS REQUIRED ***  {0} consecutive operating hours in this quarter have Appendix E parameter status code ""N"". {1}", NsInARow, msg1), "FuelType=" & kdFuel.FuelType, "PeriodStart=" & firstN.ToString, "PeriodEnd=" & lastN.ToString)
                    ElseIf isNInPreviousQuarter Then
                        'Less than 16 consecutive N's covering all operating hours of this quarter.
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.FieldEngineer, "BEM-0706", String.Format("APPENDIX E RETESTING MAY BE REQUIRED. All {0} operating hours in this quarter have Appendix E parameter status code ""N"". Retesting is required if 16 consecutive operating hours are ""N"". {1}", NsInARow, msg1), "FuelType=" & kdFuel.FuelType, "PeriodStart=" & firstN.ToString, "PeriodEnd=" & lastN.ToString)
                    Else
                        'Less than 16 consecutive N's and last N's may continue in next quarter
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.FieldEngineer, "BEM-0707", String.Format("APPENDIX E RETESTING MAY BE REQUIRED. The last {0} operating hours in this quarter have Appendix E parameter status code ""N"". Retesting is required if the first {1} operating hours in the next operating quarter are also ""N"". {2}", NsInARow, 16 - NsInARow, msg1), "FuelType=" & kdFuel.FuelType, "PeriodStart=" & firstN.ToString, "PeriodEnd=" & lastN.ToString)

                    End If
                End If
            Next

            ' Any run of 16 or more, for any fuel, makes this False. That failure flows up through
            ' PrepareNOxRateForUnit to PrepareData.
            Return Not foundConsecutiveN
        End Function

        ''' <summary>
        ''' Reports how many calendar quarters have passed since the curve in effect at the quarter
        ''' end was tested.
        ''' </summary>
        Private Shared Function CheckFor20QuarterRetest(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal kdFuels As IDictionary) As Boolean
            'Look back 20 quarters for retest - for NOx rate, report if go back more than 20 calendar quarters.

            'Initialization.
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
            Dim usp_Unit As UnitData = Nothing
            If usp.IsUnit_ Then
                usp_Unit = TryCast(usp, UnitData)
            End If

            For Each kdFuel As KeysAndDPAsForOneFuel In kdFuels.Values
                Dim unitfuel As UnitFuelData = Nothing
                If usp_Unit IsNot Nothing Then
                    unitfuel = usp_Unit.FindFuel_(kdFuel.FuelType, lastDateInQuarter)
                End If
                If unitfuel IsNot Nothing Then
                    ' Only fuels whose indicator is HighMass or LowMass are checked. The curve
                    ' used is the one in effect at the last moment of the quarter.
                    If unitfuel.IndicatorCode = IndicatorCodeType.HighMass OrElse unitfuel.IndicatorCode = IndicatorCodeType.LowMass Then
                        Dim currentTestSummary As Lantarel.Breeze.XmlQACert.TestSummaryData = kdFuel.dpaFuelAETestCurve.GetValue(lastDateInQuarter)
                        Dim quartersAgo As Long = 0
                        If currentTestSummary IsNot Nothing Then
                            ' DateDiff by quarter counts the quarter boundaries crossed. A test in
                            ' quarter Q and a quarter end in Q+20 give 20. A curve with no end
                            ' date uses Date.MinValue, which gives a very large count and the
                            ' retest-needed warning.
                            quartersAgo = DateDiff(DateInterval.Quarter, currentTestSummary.EndDateTime_.GetValueOrDefault, lastDateInQuarter)
                            If quartersAgo > 20 Then
                                ' Adding 63 months (21 quarters) to the first day of the test's
                                ' quarter gives the first day of quarter Q+21.
                                MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.FieldEngineer, "BEM-0708", String.Format("*** APPENDIX E RETESTING NEEDED ***  {0} calendar quarters have passed since Appendix E testing was performed for fuel {1} on {2}. A new test must have been completed before {3} to avoid missing data. Appendix E section 2.2 requires a new test every 20 calendar quarters.", quartersAgo, kdFuel.FuelType, currentTestSummary.EndDateTime_.GetValueOrDefault.ToShortDateString, CalendarRoutines.GetFirstDateInQuarter(currentTestSummary.EndDateTime_.GetValueOrDefault).AddMonths(63).ToShortDateString))
                            ElseIf quartersAgo >= 17 AndAlso quartersAgo <= 20 Then
                                MessageRaising.RaiseMessage(SeverityLevel.InfoWarning, UserDisplayLevel.FieldEngineer, "BEM-0709", String.Format("*** APPENDIX E RETESTING NEEDED SOON ***  {0} calendar quarters have passed since Appendix E testing was performed for fuel {1} on {2}. A new test must be completed before {3} to avoid missing data. Appendix E section 2.2 requires a new test every 20 calendar quarters.", quartersAgo, kdFuel.FuelType, currentTestSummary.EndDateTime_.GetValueOrDefault.ToShortDateString, CalendarRoutines.GetFirstDateInQuarter(currentTestSummary.EndDateTime_.GetValueOrDefault).AddMonths(63).ToShortDateString))
                            Else
                                MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.User, "BEM-0710", String.Format("{0} calendar quarters have passed since Appendix E testing was performed for fuel {1} on {2}. A new test must be completed before {3} to avoid missing data. Appendix E section 2.2 requires a new test every 20 calendar quarters.", quartersAgo, kdFuel.FuelType, currentTestSummary.EndDateTime_.GetValueOrDefault.ToShortDateString, CalendarRoutines.GetFirstDateInQuarter(currentTestSummary.EndDateTime_.GetValueOrDefault).AddMonths(63).ToShortDateString))
                            End If
                        End If
                    End If
                End If
            Next

            'Return True = don't automatically mark oper.hour as missing data and don't short circuit multiple CheckFor20QuarterRetest() calls.
            Return True
        End Function

    End Class

End Namespace
