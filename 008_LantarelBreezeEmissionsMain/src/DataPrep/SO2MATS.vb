Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Common.General.CalendarRoutines
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.Common.General
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.General.MODCFunctions

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

    ''' <summary>
    ''' Only Shared members are exposed. Results are written into the report hourly dataset passed
    ''' in, as per-hour rate, MODC and formula ID DPAs.
    ''' </summary>
    Public Class SO2MATS
        'Depending on configuration some of these codes will no longer be needed and should be eliminated
        Private Const cFailDesc As String = "Can't calculate MATS SO2 rate emissions."
        Private Const cFormat_SO2LowPrecision As String = "0.00"
        Private Const cFormat_SO2HighPrecision As String = "0.000"

        ''' <summary>
        ''' The private constructor prevents instances.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' This class encapsulates the DPAs from the raw hourly dataset related to
        ''' MATS SO2 emission rate.
        ''' </summary>
        ''' <remarks></remarks>
        Private Class RawKeysAndDPAs
            Public keyP63SO2VMC As String
            Public dpaP63SO2VMC As IDPANumeric

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Reads nothing and returns False.
            ''' </summary>
            Public Function Setup(ByVal mp As MonitoringPlan, _
                                  ByVal usp As IUnitStackPipe, _
                                  ByVal firstDateInQuarter As Date, _
                                  ByVal rawHourlyData As DPADictionary) As Boolean
                'It is highly unlikely that we will need any raw hourly DPAs for MATS SO2
                'Just add code here if we find we do need something
                Return False
            End Function

        End Class 'RawKeysAndDPAs 

        ''' <summary>
        ''' This class encapsulates the DPAs from the report hourly dataset related to
        ''' MATS SO2 emission rate.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class ReportKeysAndDPAs
            Public keyValue As String
            Public keyMODC As String
            Public keyFormulaID As String
            Public keyUnitTime As String
            Public keyUnitOpCode As String
            Public keyUnitLoad As String
            Public keyMATSLoad As String
            Public keySO2ppm As String
            Public keySO2MODC As String
            Public keyFlow As String
            Public keyFlowMODC As String
            Public keyMoisture As String
            Public keyMoistureMODC As String
            Public keyCO2percent As String
            Public keyCO2MODC As String
            Public keyFcFactor As String

            ''' <summary>
            ''' These three are the outputs. Setup creates them in step 1, and they must already
            ''' exist in step 2.
            ''' </summary>
            Public dpaValue As IDPANumeric   'Type CEMValue
            Public dpaMODC As IDPANumeric    'Type MODCType
            Public dpaFormulaID As IDPA

            Public dpaUnitTime As IDPANumeric
            ''' <summary>
            ''' Per-hour startup/shutdown flag. A non-zero value allows the MATS minimum diluent
            ''' cap.
            ''' </summary>
            Public dpaUnitOpCode As DPA(Of MATSStartupShutdownFlagType)
            Public dpaUnitLoad As IDPANumeric   'Unit load
            Public dpaMATSLoad As IDPANumeric   'MATS load
            Public dpaSO2ppm As IDPANumeric
            Public dpaSO2MODC As IDPANumeric
            Public dpaFlow As IDPANumeric
            Public dpaFlowMODC As IDPANumeric
            Public dpaMoisture As IDPANumeric
            Public dpaMoistureMODC As IDPANumeric
            Public dpaCO2percent As IDPANumeric
            Public dpaCO2MODC As IDPANumeric
            Public dpaFcFactor As IDPANumeric

            ''' <summary>
            ''' Keyed by fuel code. Setup only ever adds "NFS".
            ''' </summary>
            Public dicMoistureDefaultRates As Dictionary(Of String, DPA(Of MonitoringDefaultData))
            ''' <summary>
            ''' Stays Nothing unless 19-6 or 19-7 is defined and the step is Step1_DataPrep. When it
            ''' is Nothing, the calculation skips capping.
            ''' </summary>
            Public dpaCO2DiliuentCap As DPA(Of MonitoringDefaultData)

            Private mReportHourlyData As DPADictionary

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Returns flag indicating if the hour is an operating hour
            ''' Operating hour is indicated by a non-zero operating time
            ''' </summary>
            ''' <param name="index">Report hourly index</param>
            ''' <value>Read Only</value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
                Get
                    ' Only a positive operating time counts. Zero-time hours are skipped entirely
                    ' and keep no value, MODC or formula ID.
                    Return dpaUnitTime.GetValue_Decimal(index).Value > 0
                End Get
            End Property

            ''' <summary>
            ''' Every missing input raises its own critical message and the checks continue, so all
            ''' gaps show up in one run. The result is False if any required DPA is missing. Which
            ''' DPAs are required depends on the formulas and methods defined for the quarter.
            ''' </summary>
            Public Function Setup(ByVal mp As MonitoringPlan, _
                                  ByVal usp As IUnitStackPipe, _
                                  ByVal firstDateInQuarter As Date, _
                                  ByVal reportHourlyData As DPADictionary, _
                                  ByVal stepNumber As KDShortStep) As Boolean
                Dim lastDateInQuarter As Date
                Dim readyToProcess As Boolean
                ' Flow is needed when S-2 or S-3 is defined in the quarter.
                Dim usesF4AndF5 As Boolean
                ' S-3 together with an F5_DilCEM method means moisture comes from a monitoring
                ' default.
                Dim usesF4AndF5GetsF5 As Boolean
                Dim usesF5 As Boolean
                ' S-3 together with an F5 special procedures or diluent proxy method requires
                ' hourly measured moisture and its MODC.
                Dim usesF5NeedsMoisture As Boolean
                ' CO2, CO2 MODC and Fc are required only when 19-6 or 19-7 is defined for
                ' parameter F26.
                Dim usesF9 As Boolean
                Dim loadForDates As IDPANumeric

                readyToProcess = True
                lastDateInQuarter = GetLastDateTimeInQuarter(firstDateInQuarter)
                mReportHourlyData = reportHourlyData

                'This time series requires SO2 ppm and SO2 MODC
                'Does the unit use formula S-2 or S-3?
                usesF4AndF5 = usp.IsFormulaDefined_(EquationCodeType.S2, firstDateInQuarter, lastDateInQuarter) OrElse _
                                usp.IsFormulaDefined_(EquationCodeType.S3, firstDateInQuarter, lastDateInQuarter)

                'Does the unit use formula S-3?
                usesF5 = usp.IsFormulaDefined_(EquationCodeType.S3, firstDateInQuarter, lastDateInQuarter)

                'Does the unit use formula S-3 and a default moisture value?
                usesF4AndF5GetsF5 = usesF5 AndAlso usp.IsMonMethodDefined_(MonMethodCategory.F5_DilCEM, firstDateInQuarter, lastDateInQuarter)

                'Does the unit use formula S-3 and need moisture data for the formula?
                usesF5NeedsMoisture = usesF5 AndAlso (usp.IsMonMethodDefined_(MonMethodCategory.F5_SpecialProceduresMode, firstDateInQuarter, lastDateInQuarter) OrElse _
                    usp.IsMonMethodDefined_(MonMethodCategory.F5_DiluentProxy, firstDateInQuarter, lastDateInQuarter))

                'Does the unit use formula 19-6 or 19-7?
                usesF9 = usp.IsFormulaDefined_(EquationCodeType.F19_6, FormulaParameterCodeType.F26, firstDateInQuarter, lastDateInQuarter) OrElse _
                        usp.IsFormulaDefined_(EquationCodeType.F19_7, FormulaParameterCodeType.F26, firstDateInQuarter, lastDateInQuarter)

                'Unit/stack monitoring system time
                keyUnitTime = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), _
                                ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                ' TryCast returns Nothing both when the key is absent and when the stored DPA has
                ' another type, so both cases raise the same message.
                dpaUnitTime = TryCast(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
                ' When the DPA exists but every hour is null or zero, there is nothing to
                ' calculate. Setup returns True without creating the output DPAs, and
                ' PrepareData_OneUSP checks the same condition before using them.
                If dpaUnitTime Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, "BEM-1046", _
                        "Unit/stack op time data is missing.  Can't prepare" & _
                        " MATS SO2 emission rate data.", _
                        "Key=" & keyUnitTime)
                    readyToProcess = False
                ElseIf dpaUnitTime.AreAllValuesNullOrZero() Then
                    'If DPA is defined, but no hours data, then nothing to do, so just return
                    Return readyToProcess
                End If

                'Unit/stack SU/SD code
                keyUnitOpCode = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), _
                                    ReportedHourlyDataParameterEnum.Unit_MATSSUSDFlag, Nothing)
                dpaUnitOpCode = TryCast(reportHourlyData.ItemOrNothing(keyUnitOpCode), DPA(Of MATSStartupShutdownFlagType))
                If dpaUnitOpCode Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, "BEM-1047", _
                        "Unit/stack SU/SD data is missing.  Can't prepare MATS SO2" & _
                        " emission rate data.", "Key=" & keyUnitOpCode)
                    readyToProcess = False
                End If

                'Both unit load for EPA report and MATS specific load may be needed
                'Get the EPA required unit load
                keyUnitLoad = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), _
                                ReportedHourlyDataParameterEnum.Unit_Load, Nothing)
                dpaUnitLoad = TryCast(reportHourlyData.ItemOrNothing(keyUnitLoad), IDPANumeric)
                'Get the MATS specific load.  Not all units will have this dpa
                keyMATSLoad = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), _
                                ReportedHourlyDataParameterEnum.Unit_MATSLoad, Nothing)
                dpaMATSLoad = TryCast(reportHourlyData.ItemOrNothing(keyMATSLoad), IDPANumeric)
                loadForDates = If(dpaUnitLoad IsNot Nothing, dpaUnitLoad, dpaMATSLoad)

                ' Setup fails only when both load DPAs are absent. Either one is enough, because
                ' the calculation prefers MATS load and falls back to unit load per hour.
                If dpaUnitLoad Is Nothing AndAlso dpaMATSLoad Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, "BEM-1048", _
                        "Unit/stack load data is missing.  Can't prepare MATS SO2" & _
                        " emission rate data.", "Key=" & keyUnitLoad & "/" & keyMATSLoad)
                    readyToProcess = False
                End If

                'Unit/stack SO2 ppm
                keySO2ppm = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.SO2ppm_Value, Nothing)
                dpaSO2ppm = TryCast(reportHourlyData.ItemOrNothing(keySO2ppm), IDPANumeric)
                If dpaSO2ppm Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, "BEM-1049", _
                        "Unit/stack SO2 ppm data is missing.  Can't prepare MATS SO2" & _
                        " emission rate data.", "Key=" & keySO2ppm)
                    readyToProcess = False
                End If

                'Unit/stack SO2 MODC
                keySO2MODC = ReportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.SO2ppm_MODC, Nothing)
                dpaSO2MODC = TryCast(reportHourlyData.ItemOrNothing(keySO2MODC), IDPANumeric)
                If dpaSO2MODC Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, "BEM-1050", _
                        "Unit/stack SO2 MODC data is missing.  Can't prepare MATS SO2" & _
                        " emission rate data.", "Key=" & keySO2MODC)
                    readyToProcess = False
                End If

                If usesF4AndF5 Then
                    'Unit/stack hourly flow
                    keyFlow = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), _
                                ReportedHourlyDataParameterEnum.Flow_Value, Nothing)
                    dpaFlow = TryCast(reportHourlyData.ItemOrNothing(keyFlow), IDPANumeric)
                    If dpaFlow Is Nothing Then
                        RaiseMessage(SeverityLevel.Critical, "BEM-1051", _
                            "Unit/stack flow data is missing.  Can't prepare MATS SO2" & _
                            " emission rate data.", "Key=" & keyFlow)
                        readyToProcess = False
                    End If
                    keyFlowMODC = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Flow_MODC, Nothing)
                    dpaFlowMODC = TryCast(reportHourlyData.ItemOrNothing(keyFlowMODC), IDPANumeric)
                    If dpaFlowMODC Is Nothing Then
                        RaiseMessage(SeverityLevel.Critical, "BEM-1052", _
                            "Unit/stack flow MODC data is missing.  Can't prepare MATS SO2" & _
                            " emission rate data.", "Key=" & keyFlowMODC)
                        readyToProcess = False
                    End If
                End If

                If usesF5 Then
                    'Unit/stack moisture in stack gas
                    keyMoisture = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), _
                                ReportedHourlyDataParameterEnum.Moisture_Value, Nothing)
                    ' The moisture DPAs are looked up whenever S-3 is defined. They are only
                    ' required when the method needs measured moisture, so with a default moisture
                    ' they may be Nothing.
                    dpaMoisture = TryCast(reportHourlyData.ItemOrNothing(keyMoisture), IDPANumeric)
                    keyMoistureMODC = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Moisture_MODC, Nothing)
                    dpaMoistureMODC = TryCast(reportHourlyData.ItemOrNothing(keyMoistureMODC), IDPANumeric)
                    If usesF5NeedsMoisture Then
                        If dpaMoisture Is Nothing Then
                            RaiseMessage(SeverityLevel.Critical, "BEM-1053", _
                                "Unit/stack moisture data is missing.  Can't prepare MATS SO2" & _
                                " emission rate data.", "Key=" & keyMoisture)
                            readyToProcess = False
                        End If
                        If dpaMoistureMODC Is Nothing Then
                            RaiseMessage(SeverityLevel.Critical, "BEM-1054", _
                                "Unit/stack moisture MODC data is missing.  Can't prepare MATS SO2" & _
                                " emission rate data.", "Key=" & keyMoistureMODC)
                            readyToProcess = False
                        End If
                    End If
                    If usesF4AndF5GetsF5 Then
                        'Collect the default moisture values defined for the quarter
                        dicMoistureDefaultRates = New Dictionary(Of String, DPA(Of MonitoringDefaultData))
                        ' Only the non-fuel-specific ("NFS") H2O default with purpose PM is
                        ' collected. Without one, the dictionary stays empty and setup fails.
                        If usp.IsMonitoringDefaultDefined_(DefaultParameterCodeType.H2O, "NFS", _
                                DefaultPurposeCodeType.PM, Nothing, firstDateInQuarter, lastDateInQuarter) Then
                            dicMoistureDefaultRates.Add("NFS", usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, _
                                DefaultParameterCodeType.H2O, "NFS", DefaultPurposeCodeType.PM, Nothing))
                        End If
                        If dicMoistureDefaultRates.Count = 0 Then
                            RaiseMessage(SeverityLevel.Critical, "BEM-1055", _
                                "Software is not prepared to handle fuel specific default moistures.")
                            readyToProcess = False
                        End If
                    End If
                End If

                If usesF9 Then
                    'Unit/stack CO2 percent
                    keyCO2percent = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.CO2Conc_Value, Nothing)
                    dpaCO2percent = TryCast(reportHourlyData.ItemOrNothing(keyCO2percent), IDPANumeric)
                    If dpaCO2percent Is Nothing Then
                        RaiseMessage(SeverityLevel.Critical, "BEM-1056", _
                            "Unit/stack CO2 data is missing.  Can't prepare MATS SO2" & _
                            " emission rate data.", "Key=" & keyCO2percent)
                        readyToProcess = False
                    End If
                    'Unit/stack CO2 MODC
                    keyCO2MODC = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.CO2Conc_MODC, Nothing)
                    dpaCO2MODC = TryCast(reportHourlyData.ItemOrNothing(keyCO2MODC), IDPANumeric)
                    If dpaCO2MODC Is Nothing Then
                        RaiseMessage(SeverityLevel.Critical, "BEM-1057", _
                            "Unit/stack CO2 MODC data is missing.  Can't prepare MATS SO2" & _
                            " emission rate data.", "Key=" & keyCO2MODC)
                        readyToProcess = False
                    End If
                    'Unit/stack Fc factor
                    keyFcFactor = reportedHourlyData.AssembleKey(mp.ORISCode_(), usp.ID_(), ReportedHourlyDataParameterEnum.Unit_FcFactor, Nothing)
                    dpaFcFactor = TryCast(reportHourlyData.ItemOrNothing(keyFcFactor), IDPANumeric)
                    If dpaFcFactor Is Nothing Then
                        RaiseMessage(SeverityLevel.Critical, "BEM-1058", _
                            "Unit/stack Fc data is missing.  Can't prepare MATS SO2" & _
                            " emission rate data.", "Key=" & keyFcFactor)
                        readyToProcess = False
                    End If

                    'MATS allows for a minimum diluent cap
                    If stepNumber = KDShortStep.Step1_DataPrep Then
                        ' The cap is loaded only in step 1. In other steps it stays Nothing, so no
                        ' capping happens.
                        dpaCO2DiliuentCap = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, _
                            DefaultParameterCodeType.DM, "NFS", DefaultPurposeCodeType.MATS, Nothing)
                    End If
                End If


                'MATS SO2 emission rate
                keyValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.MATS_SO2Rate_Value, Nothing)
                dpaValue = TryCast(reportHourlyData.ItemOrNothing(keyValue), IDPANumeric)
                ' Step 2 expects the output DPAs created by step 1. Any other step expects them to
                ' be absent, so running preparation twice is reported instead of overwriting
                ' earlier results.
                If stepNumber = KDShortStep.Step2_RecordPrep AndAlso dpaValue Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, _
                                 "BEM-1059", "Unit/stack MATS SO2 rate data is missing.  Can't" & _
                                 " prepare MATS SO2 emission rate data.", "Key=" & keyValue)
                    readyToProcess = False
                ElseIf stepNumber <> KDShortStep.Step2_RecordPrep AndAlso Not dpaValue Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, _
                                 "BEM-1060", "Unit/stack MATS SO2 rate data has already been" & _
                                 " prepared.", "Key=" & keyValue)
                    readyToProcess = False
                ElseIf dpaValue Is Nothing AndAlso loadForDates IsNot Nothing Then
                    ' The new DPA starts at the unit load DPA's begin date (or the MATS load DPA's
                    ' when there is no unit load) so its hour indexes line up with the other
                    ' report hourly DPAs.
                    dpaValue = New DPANumeric(Of TermiteDecimal)("BEM-1061", loadForDates.BeginDate, keyValue)
                    reportHourlyData.Add(keyValue, dpaValue)
                End If

                'MATS SO2 emission MODC
                keyMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.MATS_SO2Rate_MODC, Nothing)
                dpaMODC = TryCast(reportHourlyData.ItemOrNothing(keyMODC), IDPANumeric)
                If stepNumber = KDShortStep.Step2_RecordPrep AndAlso dpaMODC Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, _
                                 "BEM-1062", "Unit/stack MATS SO2 rate MODC data is missing." & _
                                 "  Can't prepare MATS SO2 emission rate data.", "Key=" & keyMODC)
                    readyToProcess = False
                ElseIf stepNumber <> KDShortStep.Step2_RecordPrep AndAlso Not dpaMODC Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, _
                                 "BEM-1063", "Unit/stack MATS SO2 rate MODC data has already" & _
                                 " been prepared.", "Key=" & keyMODC)
                    readyToProcess = False
                ElseIf dpaMODC Is Nothing AndAlso loadForDates IsNot Nothing Then
                    dpaMODC = New DPANumeric(Of TermiteDecimal)("BEM-1064", loadForDates.BeginDate, keyMODC)
                    reportHourlyData.Add(keyMODC, dpaMODC)
                End If

                'MATS SO2 emission rate formula ID
                keyFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, _
                                                            ReportedHourlyDataParameterEnum.MATS_SO2Rate_FormulaID, Nothing)
                dpaFormulaID = TryCast(reportHourlyData.ItemOrNothing(keyFormulaID), DPA(Of String))
                If stepNumber = KDShortStep.Step2_RecordPrep AndAlso dpaFormulaID Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, _
                                 "BEM-1065", "Unit/stack MATS SO2 rate formula data is missing." & _
                                 "  Can't prepare MATS SO2 emission rate data.", "Key=" & keyFormulaID)
                    readyToProcess = False
                ElseIf stepNumber <> KDShortStep.Step2_RecordPrep AndAlso Not dpaFormulaID Is Nothing Then
                    RaiseMessage(SeverityLevel.Critical, _
                                 "BEM-1066", "Unit/stack MATS SO2 rate formula data has already" & _
                                 " been prepared.", "Key=" & keyFormulaID)
                    readyToProcess = False
                ElseIf dpaFormulaID Is Nothing AndAlso loadForDates IsNot Nothing Then
                    dpaFormulaID = New DPA(Of String)("BEM-1067", loadForDates.BeginDate, keyFormulaID)
                    reportHourlyData.Add(keyFormulaID, dpaFormulaID)
                End If

                Return readyToProcess
            End Function

        End Class 'ReportKeysAndDPAs 

        'All of the static stuff
        Public Shared Function PrepareData(ByVal mp As MonitoringPlan, _
                                           ByVal firstDateInQuarter As Date, _
                                           ByVal rawHourlyData As DPADictionary, _
                                           ByVal reportHourlyData As DPADictionary) As Boolean
            ' retVal is combined with And, not AndAlso, so every unit or stack is processed even
            ' after one has failed.
            Dim retVal As Boolean
            Dim usp As IUnitStackPipe

            'Initialize to successful completion
            retVal = True

            'Loop through each unit or stack
            For Each usp In mp.UnitsStacksPipes_()
                'Process one unit or stack
                retVal = retVal And PrepareData_OneUSP(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)
            Next usp

            'Indicate how it went
            Return retVal

        End Function

        ''' <summary>
        ''' Fills the MATS SO2 rate, MODC and formula ID for one unit or stack. It collects the F61
        ''' methods for SO2RE (lb/MWh) or SO2RH (lb/mmBtu) that touch the quarter, then walks them in
        ''' begin-hour order. For each method it fills hours formula by formula until the formula
        ''' end, the method end or the quarter end.
        ''' </summary>
        Private Shared Function PrepareData_OneUSP(ByVal mp As MonitoringPlan, _
                                                   ByVal usp As IUnitStackPipe, _
                                                   ByVal firstDateInQuarter As Date, _
                                                   ByVal rawHourlyData As DPADictionary, _
                                                   ByVal reportHourlyData As DPADictionary) As Boolean
            Dim successful As Boolean
            Dim lastDateInQuarter As Date
            Dim reportKDAs As ReportKeysAndDPAs
            Dim firstSO2Formula As MonitoringFormulaData
            Dim cyclingBegin As Integer
            Dim cyclingEnd As Integer
            Dim cyclingDPATStamp As Date
            Dim mmData As MonitoringMethodData
            Dim sortedMatsMethodologies As SortedList(Of Date, MonitoringMethodData)

            'Initialize to successful completion
            successful = True
            ' The quarter runs from firstDateInQuarter to the last hour given by
            ' GetLastDateTimeInQuarter. Methods are kept if they begin or end on or after the
            ' first date and begin no later than the last.
            lastDateInQuarter = GetLastDateTimeInQuarter(firstDateInQuarter)

            'Does the unit have MATS method defined for the entire quarter
            sortedMatsMethodologies = New SortedList(Of Date, MonitoringMethodData)
            'Loop through method defined in the quarter specified by firstDateInQuarter & lastDateInQuarter
            For Each mmData In usp.MonitoringMethodData()
                'Looking for methods SO2RE and SO2RH
                If mmData.ParameterCode = MethodParameterCodeType.SO2RE OrElse _
                    mmData.ParameterCode = MethodParameterCodeType.SO2RH Then
                    'Looking for MATS calculation F61
                    If mmData.MonitoringMethodCode = MethodCodeType.F61 Then
                        'Make sure this method is defined within the job run quarter
                        If mmData.BeginDateHour_ >= firstDateInQuarter OrElse mmData.EndDateHour_ >= firstDateInQuarter Then
                            'Make sure this method begins no later than the end of the job run quarter
                            If mmData.BeginDateHour_ <= lastDateInQuarter Then
                                'Do not allow two SO2 F61 methods to begin in the same hour
                                If Not sortedMatsMethodologies.ContainsKey(mmData.BeginDateHour_) Then
                                    ' SortedList is keyed by begin hour, so methods are processed
                                    ' chronologically. When a second method has the same begin
                                    ' hour, the first one is kept, a critical message is raised
                                    ' and the run is marked failed.
                                    sortedMatsMethodologies.Add(mmData.BeginDateHour_, mmData)
                                Else
                                    RaiseMessage(SeverityLevel.Critical, "BEM-1068", _
                                                 "Multiple SO2 MATS methodoligies defined.", _
                                                 "Date=" & mmData.BeginDateHour_.ToString())
                                    successful = False
                                End If
                            End If
                        End If
                    End If
                End If
            Next mmData

            'If not MATS method defined, then just return
            If sortedMatsMethodologies.Count = 0 Then
                ' No F61 method means no output DPAs are created for this unit or stack, and
                ' nothing here counts that as a failure.
                Return successful
            End If

            'Does the unit report MATS SO2 rate emissions
            'They will report SO2LoadRate if method exists for entire QTR and they
            'they reported SO2RateAvailable=N  SO2LoadRateAvailable=Y
            reportKDAs = New ReportKeysAndDPAs
            ' Step1_DataPrep makes Setup create the value, MODC and formula ID DPAs. And keeps any
            ' failure from the duplicate-method check above.
            successful = successful And reportKDAs.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step1_DataPrep)

            'If setup failed, reportKDAs.dpaValue will be nothing-- no can do
            'If no hours to evaluate, then reportKDAs.dpaValue is nothing-- return don't need to continue
            'It they we have something to evaluate (SO2 load rate) then
            '1 - make sure they use F-81(F-19) formula
            '2 - evaluate each step based on appropriate formula
            If successful AndAlso Not reportKDAs.dpaUnitTime.AreAllValuesNullOrZero() Then
                'Default the starting hour to hour 0
                cyclingBegin = 0
                'Smarter time stamp is timestamp of starting hour
                cyclingDPATStamp = reportKDAs.dpaValue.TimestampForIndex(cyclingBegin)
                'Loop through to calculate values until we reach the end of the qtr
                For Each mmData In sortedMatsMethodologies.Values
                    firstSO2Formula = Nothing
                    'If required, cycling start is the later of method BeginDateHour or timestamp of cyclingBegin
                    'It forces us to start in the first hour any method is defined/the quarter begins
                    If cyclingDPATStamp < mmData.BeginDateHour_ Then
                        ' This jumps forward to the method's first hour. Hours before it keep no
                        ' value, MODC or formula ID. cyclingBegin only moves forward, so methods
                        ' are handled in begin-hour order.
                        cyclingBegin = reportKDAs.dpaValue.IndexForTimestamp(mmData.BeginDateHour_)
                        cyclingDPATStamp = mmData.BeginDateHour_
                    End If
                    Select Case mmData.ParameterCode
                        Case MethodParameterCodeType.SO2RE
                            'S-4 formula is needed for the SO2RE method which is used to determine lb/MWh emission rate
                            If usp.FindFormula_(EquationCodeType.S4, cyclingDPATStamp) Is Nothing Then
                                ' A missing S-4 is only an Error: successful is left unchanged and
                                ' S-4 is still applied in code.
                                RaiseMessage(SeverityLevel.Error, "BEM-1069", _
                                    "Software will use equation S-4 to determine MATS SO2 lb/MWh" & _
                                    " but the equation is not defined in the Monitoring Plan.", _
                                    "Formula Start=" & cyclingDPATStamp.ToString())
                            End If
                            'Get the formula that calculates/derives the SO2 lb/MWh emission rate
                            firstSO2Formula = SO2MATS.FindFirstReportableSO2Formula(usp, _
                                                FormulaParameterCodeType.F25, cyclingDPATStamp)
                            If firstSO2Formula Is Nothing Then
                                RaiseMessage(SeverityLevel.Critical, "BEM-1070", _
                                    "Unable to find formula definition to determine MATS SO2" & _
                                    " lb/MWh.", "Formula Start=" & cyclingDPATStamp.ToString())
                                successful = False
                            End If
                        Case MethodParameterCodeType.SO2RH
                            'Get the formula that calculates/derives the SO2 lb/mmBtu emission rate
                            firstSO2Formula = SO2MATS.FindFirstReportableSO2Formula(usp, _
                                                FormulaParameterCodeType.F26, cyclingDPATStamp)
                            If firstSO2Formula Is Nothing Then
                                RaiseMessage(SeverityLevel.Critical, "BEM-1071", "Unable to find" & _
                                    " formula definition to determine MATS SO2" & _
                                    " lb/mmBtu.", "Formula Start=" & cyclingDPATStamp.ToString())
                                successful = False
                            ElseIf firstSO2Formula.FormulaCode <> EquationCodeType.F19_6 AndAlso _
                                    firstSO2Formula.FormulaCode <> EquationCodeType.F19_7 Then
                                'We only support 19-6 and 19-7 to calculate lb/mmBtu
                                RaiseMessage(SeverityLevel.Critical, "BEM-1072", _
                                        "Software is not prepared to determine MATS SO2" & _
                                        " lb/mmBtu from formula identified in Monitoring Plan.", _
                                        "Formula Code=" & FirstEnumName(firstSO2Formula.FormulaCode))
                                RaiseMessage(SeverityLevel.Info, "BEM-1073", _
                                    "Supported formulas:  19-6 & 19-7")
                                ' Clearing the formula keeps the Do loop below from running for
                                ' this method.
                                firstSO2Formula = Nothing
                                successful = False
                            End If
                    End Select

                    'Cycle through the formulas defined for this method
                    Do While cyclingBegin < reportKDAs.dpaValue.Count AndAlso _
                        (firstSO2Formula IsNot Nothing AndAlso cyclingDPATStamp <= mmData.EndDateHour_)
                        'Get the timestamp that will be used to terminate the cycling through report hourly DPA
                        'The cycling end is the earlier of the formula/method EndDateHour or timestamp of the last DPA index
                        cyclingEnd = reportKDAs.dpaValue.Count - 1
                        ' The loop only runs while a formula exists and the current hour is within
                        ' the method. A formula that runs past the method end is cut off at the
                        ' method end below. Each pass starts cyclingEnd at the last
                        ' hour of the quarter and pulls it back below.
                        cyclingDPATStamp = reportKDAs.dpaValue.TimestampForIndex(cyclingEnd)
                        'If cyclingEnd is later than the formula EndDateHour, then use the formula
                        'So this cycling does not go into the next formula
                        If cyclingDPATStamp > firstSO2Formula.EndDateHour_ Then
                            cyclingDPATStamp = firstSO2Formula.EndDateHour_
                        End If
                        'Now make sure cyclingEnd does not go beyond the end of the method-- we might run
                        'out of whay we are monitoring/reporting
                        If cyclingDPATStamp > mmData.EndDateHour_ Then
                            cyclingDPATStamp = mmData.EndDateHour_
                        End If
                        ' cyclingEnd is the earliest of the quarter end, the formula end and the
                        ' method end. The hour at that timestamp is processed too. Example: with
                        ' 2208 hours in the quarter and a formula ending at the timestamp of index
                        ' 100, this pass covers cyclingBegin to 100, and the next formula is
                        ' looked up at index 101.
                        cyclingEnd = reportKDAs.dpaValue.IndexForTimestamp(cyclingDPATStamp)

                        'Now we should be ready to cycle thru the indexes and evaluate each hour
                        'between cyclingBegin and cyclingEnd
                        Select Case firstSO2Formula.FormulaCode
                            Case EquationCodeType.F19_6
                                successful = successful And _
                                            CalculateDPAValues_196(reportKDAs, cyclingBegin, cyclingEnd, firstSO2Formula.FormulaID)
                            Case EquationCodeType.F19_7
                                successful = successful And _
                                            CalculateDPAValues_197(reportKDAs, cyclingBegin, cyclingEnd, firstSO2Formula.FormulaID)
                            Case EquationCodeType.F19_8
                                successful = successful And _
                                            CalculateDPAValues_198(reportKDAs, cyclingBegin, cyclingEnd, firstSO2Formula.FormulaID)
                            Case EquationCodeType.S2
                                successful = successful And _
                                            CalculateDPAValues_S2(reportKDAs, cyclingBegin, cyclingEnd, firstSO2Formula.FormulaID)
                            Case EquationCodeType.S3
                                successful = successful And _
                                            CalculateDPAValues_S3(reportKDAs, cyclingBegin, cyclingEnd, firstSO2Formula.FormulaID)
                            Case Else
                                'We should never get here
                                RaiseMessage(SeverityLevel.Alert, "BEM-1074", _
                                     "Unsupported formula used to calculate MATS SO2 emission rate.", _
                                     "Formula Code=" & FirstEnumName(firstSO2Formula.FormulaCode))
                                cyclingBegin = reportKDAs.dpaValue.Count
                                successful = False
                        End Select

                        'Is the quarter finished?
                        cyclingBegin = cyclingEnd + 1
                        ' The next formula is looked up at the first unprocessed hour. If none is
                        ' found, firstSO2Formula is Nothing and the Do loop ends for this method.
                        If cyclingBegin < reportKDAs.dpaValue.Count Then
                            cyclingDPATStamp = reportKDAs.dpaValue.TimestampForIndex(cyclingBegin)
                            'Is the unit defined to report MATS SO2 lb/MWh
                            Select Case mmData.ParameterCode
                                Case MethodParameterCodeType.SO2RE
                                    'We need the smart formula requiring F-4
                                    If usp.FindFormula_(EquationCodeType.S4, cyclingDPATStamp) Is Nothing Then
                                        RaiseMessage(SeverityLevel.Error, "BEM-1075", _
                                            "Software will use equation S-4 to determine MATS SO2 lb/MWh" & _
                                            " but the equation is not defined in the Monitoring Plan.", _
                                            "Formula Start=" & cyclingDPATStamp.ToString())
                                    End If
                                    'Get the formula that calculates/derives the SO2 rate lb/MWh emission rate
                                    firstSO2Formula = SO2MATS.FindFirstReportableSO2Formula(usp, _
                                                        FormulaParameterCodeType.F25, cyclingDPATStamp)
                                    If firstSO2Formula Is Nothing Then
                                        RaiseMessage(SeverityLevel.Critical, "BEM-1076", _
                                            "Unable to find formula definition to determine MATS SO2" & _
                                            " lb/MWh.", "Formula Start=" & cyclingDPATStamp.ToString())
                                        successful = False
                                    End If
                                Case MethodParameterCodeType.SO2RH
                                    'Get the formula that calculates/derives the SO2 lb/mmBtu emission rate
                                    firstSO2Formula = SO2MATS.FindFirstReportableSO2Formula(usp, _
                                                        FormulaParameterCodeType.F26, cyclingDPATStamp)
                                    If firstSO2Formula Is Nothing Then
                                        RaiseMessage(SeverityLevel.Critical, "BEM-1078", "Unable to find" & _
                                            " formula definition to determine MATS SO2" & _
                                            " lb/mmBtu.", "Formula Start=" & cyclingDPATStamp.ToString())
                                        successful = False
                                    ElseIf firstSO2Formula.FormulaCode <> EquationCodeType.F19_6 AndAlso _
                                            firstSO2Formula.FormulaCode <> EquationCodeType.F19_7 Then
                                        'We only support 19-6 and 19-7 to calculate lb/mmBtu
                                        RaiseMessage(SeverityLevel.Critical, _
                                                     "BEM-1079", "Software is not prepared to determine" & _
                                                     " MATS SO2 lb/mmBtu from formula identified in" & _
                                                     " Monitoring Plan.", "Formula Code=" & _
                                                     FirstEnumName(firstSO2Formula.FormulaCode))
                                        RaiseMessage(SeverityLevel.Info, "BEM-1080", _
                                            "Supported formulas:  19-6 & 19-7")
                                        firstSO2Formula = Nothing
                                        successful = False
                                    End If
                            End Select
                        End If
                    Loop

                    ' After any failure, later methods are not processed and their hours stay
                    ' unset.
                    If Not successful Then
                        Exit For
                    End If
                    If cyclingBegin >= reportKDAs.dpaValue.Count Then
                        Exit For
                    End If
                Next mmData
            End If

            Return successful
        End Function

        ''' <summary>
        ''' Returns the first formula in monitoring plan order whose parameter matches and whose
        ''' period contains tstamp, with the begin hour included and the end hour excluded. S-4
        ''' formulas are skipped because S-4 is applied in code after S-2 or S-3. Only F25 and F26
        ''' are accepted; any other parameter code returns Nothing.
        ''' </summary>
        Private Shared Function FindFirstReportableSO2Formula(ByVal usp As IUnitStackPipe, _
                                                ByVal paramCode As FormulaParameterCodeType, _
                                                ByVal tstamp As Date) As MonitoringFormulaData
            Dim mfData As MonitoringFormulaData
            Dim firstFormula As MonitoringFormulaData

            firstFormula = Nothing
            If paramCode <> FormulaParameterCodeType.F25 AndAlso paramCode <> FormulaParameterCodeType.F26 Then
                Return firstFormula
            End If

            'Loop thru all formulas
            For Each mfData In usp.MonitoringFormulaData()
                'Is this formula reporting what we are intereseted in
                If paramCode = mfData.ParameterCode Then
                    'Is it defined at our timestamp?
                    If mfData.BeginDateHour_ <= tstamp AndAlso mfData.EndDateHour_ > tstamp Then
                        'We are not interested in S-4 formulas
                        If mfData.FormulaCode <> EquationCodeType.S4 Then
                            ' Exit For means that when two matching formulas overlap at tstamp,
                            ' the one listed first in the plan wins.
                            firstFormula = mfData
                            Exit For
                        End If
                    End If
                End If
            Next mfData
            Return firstFormula
        End Function

        ''' <summary>
        ''' S-2 mass rate from a wet concentration and stack flow. Example: Cw 100 and Qh 1,000,000
        ''' give 0.000000166 * 100 * 1,000,000 = 16.6.
        ''' </summary>
        Private Shared Function Formula_S2( _
                                            ByVal Cw As Decimal, _
                                            ByVal Qh As Decimal) As Decimal
            Dim Mh As Decimal

            Mh = 0.000000166D * Cw * Qh
            Return Mh
        End Function

        ''' <summary>
        ''' For each operating hour: MODC 39 with no value when load is zero, MODC 38 when any input
        ''' is null or not QA, otherwise MODC 36 with the S-2/S-4 rate. The formula ID is written on
        ''' every operating hour, including 38 and 39 hours.
        ''' </summary>
        Private Shared Function CalculateDPAValues_S2(ByVal reportDPAs As ReportKeysAndDPAs, _
                                                    ByVal startIndex As Integer, _
                                                    ByVal endIndex As Integer, _
                                                    ByVal formulaID As String) As Boolean
            Dim i As Integer
            Dim successful As Boolean
            Dim dataOK As Boolean
            Dim tempValue As TermiteDecimal
            Dim tempMODC As TermiteDecimal
            Dim Cw As Decimal
            Dim Qh As Decimal
            Dim Load As Decimal
            Dim E As Decimal

            'Initialize to successful completion
            successful = True

            For i = startIndex To endIndex
                'If hour is SKIP, then continue to next time period
                If Not reportDPAs.IsOpHour(i) Then
                    Continue For
                End If

                ''''''' PART 1 - Load == 0 logic
                'Determine the load
                If reportDPAs.dpaMATSLoad Is Nothing Then
                    ' Without a MATS load DPA, the unit load is used for every hour.
                    tempValue = reportDPAs.dpaUnitLoad.GetValue_Decimal(i)
                Else
                    tempValue = reportDPAs.dpaMATSLoad.GetValue_Decimal(i)
                    If tempValue.IsNull AndAlso reportDPAs.dpaUnitLoad IsNot Nothing Then
                        ' A null MATS load for the hour falls back to the EPA unit load.
                        tempValue = reportDPAs.dpaUnitLoad.GetValue_Decimal(i)
                    End If
                End If
                dataOK = Not (tempValue.IsNull)
                If dataOK Then
                    Load = tempValue.Value
                End If

                '''''''  PART 2 - Load > 0 logic
                'Skipping the Mh==0 logic (19.2b) pending EPA guidance
                If Not Load = 0 Then
                    'Get the SO2conc value
                    If dataOK Then
                        tempValue = reportDPAs.dpaSO2ppm.GetValue_Decimal(i)
                        tempMODC = reportDPAs.dpaSO2MODC.GetValue_Decimal(i)
                        dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                        ' Any MODC that IsMODCQA rejects makes the hour unusable and gives it MODC
                        ' 38.
                        dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                        If dataOK Then
                            'Get the SO2 Conc
                            Cw = tempValue.Value
                        End If
                    End If

                    'Get the Flow rate
                    If dataOK Then
                        tempValue = reportDPAs.dpaFlow.GetValue_Decimal(i)
                        tempMODC = reportDPAs.dpaFlowMODC.GetValue_Decimal(i)
                        dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                        dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                        If dataOK Then
                            'Get the Flow rate
                            Qh = tempValue.Value
                        End If
                    End If
                End If

                ' '' '' '' '' '' '' '' '' '' '' ''
                '''''' 'Process the value
                ' '' '' '' '' '' '' '' '' '' '' ''
                'Do we exit the routine?
                If dataOK AndAlso Load = 0 Then
                    ' Load zero is tested first, for an hour whose load was read. A zero-load operating hour gets MODC 39
                    ' and no value, even though no other inputs were read for it.
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ZeroLoadInvalid39, TermiteDecimal))
                ElseIf Not dataOK Then
                    'No, we don't.  Does data allow us to calc a value?
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_MissingInputInvalid38, TermiteDecimal))
                Else
                    E = Formula_S2(Cw, Qh)
                    ' The rate is S-2 mass divided by load, then rounded to three significant
                    ' figures by formatting as "0.00E+0" and parsing back with NumberStyles.Float.
                    ' Example: 16.6 / 200 = 0.083 is stored as 0.0830, and 0.0833333 becomes
                    ' 0.0833.
                    E = Formula_S4(E, Load)

                    'Force lower precision
                    E = Decimal.Parse(E.ToString("0.00E+0"), System.Globalization.NumberStyles.Float)

                    'Apply the value and MODC to the report DPAs
                    reportDPAs.dpaValue.SetValue(i, CType(E, TermiteDecimal))
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ValidCalculation36, TermiteDecimal))
                End If

                'Always remember to set the formula ID
                reportDPAs.dpaFormulaID.SetValue(i, formulaID)
            Next i

            'Indicate success or failure of the routine
            Return successful
        End Function

        ''' <summary>
        ''' S-3 is S-2 with the dry concentration corrected by (1 - Bws), where Bws is a fraction.
        ''' Example: Cd 100, Qh 1,000,000 and Bws 0.10 give 16.6 * 0.9 = 14.94.
        ''' </summary>
        Private Shared Function Formula_S3( _
                                           ByVal Cd As Decimal, _
                                           ByVal Qh As Decimal, _
                                           ByVal Bws As Decimal) As Decimal
            Dim Mh As Decimal

            Mh = 0.000000166D * Cd * Qh * (1 - Bws)
            Return Mh
        End Function

        ''' <summary>
        ''' Same flow as S-2, plus moisture to convert the dry concentration.
        ''' </summary>
        Private Shared Function CalculateDPAValues_S3(ByVal reportDPAs As ReportKeysAndDPAs, _
                                                    ByVal startIndex As Integer, _
                                                    ByVal endIndex As Integer, _
                                                    ByVal formulaID As String) As Boolean
            Dim i As Integer
            Dim successful As Boolean
            Dim dataOK As Boolean
            Dim tempValue As TermiteDecimal
            Dim tempMODC As TermiteDecimal
            Dim Cd As Decimal
            Dim Qh As Decimal
            Dim Bws As Decimal
            Dim Load As Decimal
            Dim E As Decimal

            'Initialize to successful completion
            successful = True

            For i = startIndex To endIndex
                'If hour is SKIP, then continue to next time period
                If Not reportDPAs.IsOpHour(i) Then
                    Continue For
                End If

                ''''''' PART 1 - Load == 0 logic
                'Determine the load
                If reportDPAs.dpaMATSLoad Is Nothing Then
                    tempValue = reportDPAs.dpaUnitLoad.GetValue_Decimal(i)
                Else
                    tempValue = reportDPAs.dpaMATSLoad.GetValue_Decimal(i)
                    If tempValue.IsNull AndAlso reportDPAs.dpaUnitLoad IsNot Nothing Then
                        ' Same MATS-load-first fallback as in S-2.
                        tempValue = reportDPAs.dpaUnitLoad.GetValue_Decimal(i)
                    End If
                End If
                dataOK = Not (tempValue.IsNull)
                If dataOK Then
                    Load = tempValue.Value
                End If

                '''''''  PART 2 - Load > 0 logic
                'Skipping the Mh==0 logic (19.2b) pending EPA guidance
                If Not Load = 0 Then
                    'Get the SO2conc value
                    If dataOK Then
                        tempValue = reportDPAs.dpaSO2ppm.GetValue_Decimal(i)
                        tempMODC = reportDPAs.dpaSO2MODC.GetValue_Decimal(i)
                        dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                        dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                        If dataOK Then
                            'Get the SO2 Conc
                            Cd = tempValue.Value
                        End If
                    End If

                    'Get the Flow rate
                    If dataOK Then
                        tempValue = reportDPAs.dpaFlow.GetValue_Decimal(i)
                        tempMODC = reportDPAs.dpaFlowMODC.GetValue_Decimal(i)
                        dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                        dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                        If dataOK Then
                            'Get the Flow rate
                            Qh = tempValue.Value
                        End If
                    End If

                    'Get the moisture
                    If dataOK Then
                        ' Resetting to Null makes sure a value from the flow step cannot be
                        ' mistaken for moisture.
                        tempValue = TermiteDecimal.Null
                        'Check to see if there is a unit-level moisture default entry for NFS
                        If reportDPAs.dicMoistureDefaultRates IsNot Nothing AndAlso _
                            reportDPAs.dicMoistureDefaultRates.ContainsKey("NFS") AndAlso _
                            reportDPAs.dicMoistureDefaultRates.Item("NFS").GetValue(i) IsNot Nothing Then
                            'Yes, use the value from the table instead of the default
                            tempValue.Value = reportDPAs.dicMoistureDefaultRates.Item("NFS").GetValue(i).DefaultValue
                            ' A default moisture for the hour takes precedence over measured
                            ' moisture and is given MODC 1 in place of a measured MODC.
                            tempMODC.Value = 1D
                        ElseIf Not reportDPAs.dpaMoisture Is Nothing Then
                            tempValue = reportDPAs.dpaMoisture.GetValue_Decimal(i)
                            tempMODC = reportDPAs.dpaMoistureMODC.GetValue_Decimal(i)
                        Else
                            'Should never reach here
                            successful = False
                            dataOK = False
                        End If

                        dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                        dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                        If dataOK Then
                            ' Moisture is held as a percent and the formula needs a fraction.
                            ' Example: 8.5 becomes 0.085.
                            Bws = tempValue.Value / 100.0D
                        End If
                    End If
                End If

                ' '' '' '' '' '' '' '' '' '' '' ''
                '''''' 'Process the value
                ' '' '' '' '' '' '' '' '' '' '' ''
                'Do we exit the routine?
                If dataOK AndAlso Load = 0 Then
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ZeroLoadInvalid39, TermiteDecimal))
                ElseIf Not dataOK Then
                    'No, we don't.  Does data allow us to calc a value?
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_MissingInputInvalid38, TermiteDecimal))
                Else
                    E = Formula_S3(Cd, Qh, Bws)
                    ' Same as S-2: divide by load, then round to three significant figures.
                    ' Example: 14.94 / 200 = 0.0747.
                    E = Formula_S4(E, Load)

                    'Force lower precision
                    E = Decimal.Parse(E.ToString("0.00E+0"), System.Globalization.NumberStyles.Float)

                    'Apply the value and MODC to the report DPAs
                    reportDPAs.dpaValue.SetValue(i, CType(E, TermiteDecimal))
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ValidCalculation36, TermiteDecimal))
                End If

                'Always remember to set the formula ID
                reportDPAs.dpaFormulaID.SetValue(i, formulaID)
            Next i

            'Indicate success or failure of the routine
            Return successful
        End Function

        ''' <summary>
        ''' Dividing by zero throws DivideByZeroException for Decimal. Callers only reach this when
        ''' Load is non-zero.
        ''' </summary>
        Private Shared Function Formula_S4(ByVal Mh As Decimal, ByVal MWh As Decimal) As Decimal
            'Calculate hourly SO2 emission rate in lb/MWh
            Return Mh / MWh
        End Function

        ''' <summary>
        ''' Example: Cd 100, Fc 1800 and CO2d 12 give 0.000000166 * 100 * 1800 * (100 / 12) = 0.249.
        ''' CO2d of zero would divide by zero, so callers reject it first.
        ''' </summary>
        Private Shared Function Formula_19_6( _
                                             ByVal Cd As Decimal, _
                                             ByVal Fc As Decimal, _
                                             ByVal CO2d As Decimal) As Decimal
            Dim er As Decimal

            'Calculate hourly hourly SO2 emissions in lb/mmBtu
            er = 0.000000166D * Cd * Fc * (100.0D / CO2d)
            Return er
        End Function

        ''' <summary>
        ''' There is no load test because 19-6 gives lb/mmBtu. The MODC is 36 when computed, 37 when
        ''' the diluent cap was used, and 38 when an input is unusable or CO2 is zero.
        ''' </summary>
        Private Shared Function CalculateDPAValues_196(ByVal reportDPAs As ReportKeysAndDPAs, _
                                                    ByVal startIndex As Integer, _
                                                    ByVal endIndex As Integer, _
                                                    ByVal formulaID As String) As Boolean
            Dim i As Integer
            Dim successful As Boolean
            Dim dataOK As Boolean
            Dim capApplied As Boolean
            Dim suSdStatus As MATSStartupShutdownFlagType
            Dim tempValue As TermiteDecimal
            Dim tempMODC As TermiteDecimal
            Dim Mh As Decimal
            Dim Cd As Decimal
            Dim Fc As Decimal
            Dim CO2d As Decimal
            Dim defData As MonitoringDefaultData

            'Initialize to success
            successful = True

            For i = startIndex To endIndex
                'If hour is SKIP, then continue to next time period
                If Not reportDPAs.IsOpHour(i) Then
                    Continue For
                End If

                dataOK = True
                'Apply 19-6
                '   Mh = 0.000000166 * Cd * Fc * (100 / CO2d)
                'Get the SO2 ppm or ug/dscm
                tempValue = reportDPAs.dpaSO2ppm.GetValue_Decimal(i)
                tempMODC = reportDPAs.dpaSO2MODC.GetValue_Decimal(i)
                dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                If dataOK Then
                    Cd = tempValue.Value
                End If

                'Get the Fc factor
                If dataOK Then
                    ' Fc has no MODC, so only a null value rejects the hour.
                    tempValue = reportDPAs.dpaFcFactor.GetValue_Decimal(i)
                    dataOK = Not (tempValue.IsNull)
                    If dataOK Then
                        Fc = tempValue.Value
                    End If
                End If

                'Get the diluent value
                If dataOK Then
                    tempValue = reportDPAs.dpaCO2percent.GetValue_Decimal(i)
                    tempMODC = reportDPAs.dpaCO2MODC.GetValue_Decimal(i)
                    dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                    dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                    If dataOK Then
                        CO2d = tempValue.Value
                    End If
                End If

                'MATS allows for a minimum diluent cap
                If dataOK Then
                    'Apply MATS minimum diluent cap if unit SU/SD
                    capApplied = False
                    ' Flag values the enum does not define are treated as 0, which means not
                    ' startup or shutdown. Only hours with a non-zero flag and a cap default
                    ' defined for the hour are capped, and the cap can only raise CO2. Example:
                    ' CO2 of 3.0 with a cap of 5.0 uses 5.0 and gives MODC 37. CO2 of 6.0 stays
                    ' 6.0.
                    If System.Enum.IsDefined(GetType(MATSStartupShutdownFlagType), reportDPAs.dpaUnitOpCode.GetValue(i)) Then
                        suSdStatus = reportDPAs.dpaUnitOpCode.GetValue(i)
                    Else
                        suSdStatus = MATSStartupShutdownFlagType.novalue
                    End If
                    If suSdStatus <> MATSStartupShutdownFlagType.novalue AndAlso _
                            reportDPAs.dpaCO2DiliuentCap IsNot Nothing AndAlso _
                                reportDPAs.dpaCO2DiliuentCap.GetValue(i) IsNot Nothing Then
                        'Get the minimum diluent cap
                        defData = reportDPAs.dpaCO2DiliuentCap.GetValue(i)
                        'Is the value less than the cap?
                        If CO2d < defData.DefaultValue Then
                            'Yes, use the diluent cap
                            CO2d = defData.DefaultValue
                            'Indicate that capping has occured. We will set MODC = 37 at the end of this
                            capApplied = True
                        End If
                    End If

                End If

                'Do we exit the routine?
                If dataOK AndAlso CO2d = 0 Then
                    'For reasons unkonw, we sometimes get zero CO2d values-- do not know why
                    RaiseMessage(SeverityLevel.Alert, "BEM-1081", _
                        "CO2 is zero, unable to calculate MATS SO2 emission rate" & _
                        " using formula 19-6.", "TStamp=" & _
                        reportDPAs.dpaValue.TimestampForIndex(i).ToString())
                    ' A zero CO2 sets MODC 38 and fails the run, but the loop continues through
                    ' the remaining hours, so this message can be raised once per hour.
                    dataOK = False
                    successful = False
                End If

                If Not dataOK Then
                    'No, we don't.  Does data allow us to calc a value?
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_MissingInputInvalid38, TermiteDecimal))
                Else
                    Mh = Formula_19_6(Cd, Fc, CO2d)

                    'Force lower precision
                    Mh = Decimal.Parse(Mh.ToString("0.00E+0"), System.Globalization.NumberStyles.Float)

                    'Apply the value and MODC to the report DPAs
                    reportDPAs.dpaValue.SetValue(i, CType(Mh, TermiteDecimal))
                    If Not capApplied Then
                        reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ValidCalculation36, TermiteDecimal))
                    Else
                        ' MODC 37 marks a value calculated with the capped diluent.
                        reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ValidSUSDCapCalculation37, TermiteDecimal))
                    End If
                End If

                'Always remember to set the formula
                reportDPAs.dpaFormulaID.SetValue(i, formulaID)

            Next i

            'Indicate success or failure
            Return successful

        End Function

        ''' <summary>
        ''' Same arithmetic as 19-6 but with wet-basis inputs. Example: Cw 100, Fc 1800 and CO2w 12
        ''' give 0.249.
        ''' </summary>
        Private Shared Function Formula_19_7( _
                                             ByVal Cw As Decimal, _
                                             ByVal Fc As Decimal, _
                                             ByVal CO2w As Decimal) As Decimal
            Dim er As Decimal

            'Calculate hourly hourly SO2 emissions in lb/mmBtu
            er = 0.000000166D * Cw * Fc * (100.0D / CO2w)
            Return er
        End Function

        ''' <summary>
        ''' Mirrors 19-6 with wet-basis concentration and CO2, including the same cap and MODC
        ''' rules.
        ''' </summary>
        Private Shared Function CalculateDPAValues_197(ByVal reportDPAs As ReportKeysAndDPAs, _
                                                    ByVal startIndex As Integer, _
                                                    ByVal endIndex As Integer, _
                                                    ByVal formulaID As String) As Boolean
            Dim i As Integer
            Dim successful As Boolean
            Dim dataOK As Boolean
            Dim capApplied As Boolean
            Dim suSdStatus As MATSStartupShutdownFlagType
            Dim tempValue As TermiteDecimal
            Dim tempMODC As TermiteDecimal
            Dim Mh As Decimal
            Dim Cw As Decimal
            Dim Fc As Decimal
            Dim CO2w As Decimal
            Dim defData As MonitoringDefaultData

            'Initialize to successful completion
            successful = True

            For i = startIndex To endIndex
                'If hour is SKIP, then continue to next time period
                If Not reportDPAs.IsOpHour(i) Then
                    Continue For
                End If

                'Apply 19-7
                '   Mh = 0.000000166 * Cw * Fc * (100 / CO2w)
                dataOK = True

                'Get the SO2 ppm or ug/wscm
                tempValue = reportDPAs.dpaSO2ppm.GetValue_Decimal(i)
                tempMODC = reportDPAs.dpaSO2MODC.GetValue_Decimal(i)
                dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                If dataOK Then
                    'Get the SO2 conc
                    Cw = tempValue.Value
                End If

                'Get the Fc factor
                If dataOK Then
                    tempValue = reportDPAs.dpaFcFactor.GetValue_Decimal(i)
                    dataOK = Not (tempValue.IsNull)
                    If dataOK Then
                        Fc = tempValue.Value
                    End If
                End If

                'Get the diluent value
                If dataOK Then
                    tempValue = reportDPAs.dpaCO2percent.GetValue_Decimal(i)
                    tempMODC = reportDPAs.dpaCO2MODC.GetValue_Decimal(i)
                    dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                    dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                    If dataOK Then
                        CO2w = tempValue.Value
                    End If
                End If

                'MATS allows for a minimum diluent cap
                If dataOK Then
                    'Apply MATS minimum diluent cap if unit SU/SD
                    capApplied = False
                    If System.Enum.IsDefined(GetType(MATSStartupShutdownFlagType), reportDPAs.dpaUnitOpCode.GetValue(i)) Then
                        suSdStatus = reportDPAs.dpaUnitOpCode.GetValue(i)
                    Else
                        suSdStatus = MATSStartupShutdownFlagType.novalue
                    End If
                    If suSdStatus <> MATSStartupShutdownFlagType.novalue AndAlso _
                            reportDPAs.dpaCO2DiliuentCap IsNot Nothing AndAlso _
                                reportDPAs.dpaCO2DiliuentCap.GetValue(i) IsNot Nothing Then
                        'Get the minimum diluent cap
                        defData = reportDPAs.dpaCO2DiliuentCap.GetValue(i)
                        'Is the value less than the cap?
                        If CO2w < defData.DefaultValue Then
                            'Yes, use the diluent cap
                            CO2w = defData.DefaultValue
                            'Indicate that capping has occured.  We will set MODC = 37 at the end of this
                            capApplied = True
                        End If
                    End If
                End If

                'Do we exit the routine?
                If dataOK AndAlso CO2w = 0 Then
                    'For reasons unkonw, we sometimes get zero CO2w values-- do not know why
                    RaiseMessage(SeverityLevel.Alert, "BEM-1082", _
                        "CO2 is zero, unable to calculate MATS SO2 emission rate" & _
                        " using formula 19-7.", "TStamp=" & _
                        reportDPAs.dpaValue.TimestampForIndex(i).ToString())
                    dataOK = False
                    successful = False
                End If

                'Process the value
                If Not dataOK Then
                    'No, but does data allow us to calc a value?
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_MissingInputInvalid38, TermiteDecimal))
                Else
                    Mh = Formula_19_7(Cw, Fc, CO2w)

                    'Force lower precision
                    'Decimal.Parse converts the value back to decimal type
                    Mh = Decimal.Parse(Mh.ToString("0.00E+0"), System.Globalization.NumberStyles.Float)

                    'Apply the value and MODC to the report DPAs
                    reportDPAs.dpaValue.SetValue(i, CType(Mh, TermiteDecimal))
                    If Not capApplied Then
                        reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ValidCalculation36, TermiteDecimal))
                    Else
                        reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ValidSUSDCapCalculation37, TermiteDecimal))
                    End If
                End If

                'Always remember to set the formula ID
                reportDPAs.dpaFormulaID.SetValue(i, formulaID)
            Next i


            'Indicate success or failure
            Return successful

        End Function

        ''' <summary>
        ''' Wet concentration with dry CO2, corrected by (1 - Bws). Example: Cw 100, Fc 1800, CO2d
        ''' 12 and Bws 0.10 give 2.988 / 10.8 = 0.277.
        ''' </summary>
        Private Shared Function Formula_19_8( _
                                             ByVal Cw As Decimal, _
                                             ByVal Fc As Decimal, _
                                             ByVal CO2d As Decimal, _
                                             ByVal Bws As Decimal) As Decimal
            Dim er As Decimal

            'Calculate hourly SO2 emissions in lb/mmBtu
            er = (0.000000166D * Cw * Fc * 100.0D) / ((1 - Bws) * CO2d)
            Return er
        End Function

        ''' <summary>
        ''' Same flow as 19-6 and 19-7, with moisture added. The diluent cap is applied before
        ''' moisture is read.
        ''' </summary>
        Private Shared Function CalculateDPAValues_198(ByVal reportDPAs As ReportKeysAndDPAs, _
                                                    ByVal startIndex As Integer, _
                                                    ByVal endIndex As Integer, _
                                                    ByVal formulaID As String) As Boolean
            Dim i As Integer
            Dim successful As Boolean
            Dim dataOK As Boolean
            Dim capApplied As Boolean
            Dim suSdStatus As MATSStartupShutdownFlagType
            Dim tempValue As TermiteDecimal
            Dim tempMODC As TermiteDecimal
            Dim Mh As Decimal
            Dim Cw As Decimal
            Dim Fc As Decimal
            Dim CO2d As Decimal
            Dim Bws As Decimal
            Dim defData As MonitoringDefaultData

            'Initialize to successful completion
            successful = True

            For i = startIndex To endIndex
                'If hour is SKIP, then continue to next time period
                If Not reportDPAs.IsOpHour(i) Then
                    Continue For
                End If

                dataOK = True

                'Apply 19-8
                '   Mh = 0.000000166 * Cw * Fc *100 / ((1 - Bws) * CO2d)
                'Get the SO2 ppm or ug/wscm
                tempValue = reportDPAs.dpaSO2ppm.GetValue_Decimal(i)
                tempMODC = reportDPAs.dpaSO2MODC.GetValue_Decimal(i)
                dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                If dataOK Then
                    Cw = tempValue.Value
                End If

                'Get the Fc factor
                If dataOK Then
                    tempValue = reportDPAs.dpaFcFactor.GetValue_Decimal(i)
                    dataOK = Not (tempValue.IsNull)
                    If dataOK Then
                        Fc = tempValue.Value
                    End If
                End If

                'Get the diluent value
                If dataOK Then
                    tempValue = reportDPAs.dpaCO2percent.GetValue_Decimal(i)
                    tempMODC = reportDPAs.dpaCO2MODC.GetValue_Decimal(i)
                    dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                    dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                    If dataOK Then
                        CO2d = tempValue.Value
                    End If
                End If

                'MATS allows for a minimum diluent cap
                If dataOK Then
                    'Apply MATS minimum diluent cap if unit SU/SD
                    capApplied = False
                    If System.Enum.IsDefined(GetType(MATSStartupShutdownFlagType), reportDPAs.dpaUnitOpCode.GetValue(i)) Then
                        suSdStatus = reportDPAs.dpaUnitOpCode.GetValue(i)
                    Else
                        suSdStatus = MATSStartupShutdownFlagType.novalue
                    End If
                    If suSdStatus <> MATSStartupShutdownFlagType.novalue AndAlso _
                            reportDPAs.dpaCO2DiliuentCap IsNot Nothing AndAlso _
                                reportDPAs.dpaCO2DiliuentCap.GetValue(i) IsNot Nothing Then
                        'Get the minimum diluent cap
                        defData = reportDPAs.dpaCO2DiliuentCap.GetValue(i)
                        'Is the value less than the cap?
                        If CO2d < defData.DefaultValue Then
                            'Yes, use the diluent cap
                            CO2d = defData.DefaultValue
                            'Indicate that capping has occured.  We will set MODC = 37 at the end of this
                            capApplied = True
                        End If
                    End If
                End If

                'Get the moisture value
                If dataOK Then
                    tempValue = TermiteDecimal.Null
                    'Check to see if there is a unit-level moisture default entry for NFS
                    If reportDPAs.dicMoistureDefaultRates IsNot Nothing AndAlso _
                        reportDPAs.dicMoistureDefaultRates.ContainsKey("NFS") AndAlso _
                        reportDPAs.dicMoistureDefaultRates.Item("NFS").GetValue(i) IsNot Nothing Then
                        'Yes, use the value from the table instead of the default
                        tempValue.Value = reportDPAs.dicMoistureDefaultRates.Item("NFS").GetValue(i).DefaultValue
                        tempMODC.Value = 1D
                    ElseIf Not reportDPAs.dpaMoisture Is Nothing Then
                        tempValue = reportDPAs.dpaMoisture.GetValue_Decimal(i)
                        tempMODC = reportDPAs.dpaMoistureMODC.GetValue_Decimal(i)
                    Else
                        'Should never reach here
                        successful = False
                        dataOK = False
                    End If
                    dataOK = Not (tempValue.IsNull OrElse tempMODC.IsNull)
                    dataOK = dataOK AndAlso IsMODCQA(tempMODC.Value)
                    If dataOK Then
                        ' Percent to fraction. Example: 10 becomes 0.10.
                        Bws = tempValue.Value / 100.0D
                    End If
                End If

                'Do we exit the routine?
                If dataOK AndAlso CO2d = 0 Then
                    'For reasons unkonw, we sometimes get zero CO2d values-- do not know why
                    RaiseMessage(SeverityLevel.Alert, "BEM-1083", _
                        "CO2 is zero, unable to calulate MATS SO2 emission rate" & _
                        " using formula 19-8.", "TStamp=" & _
                        reportDPAs.dpaValue.TimestampForIndex(i).ToString())
                    dataOK = False
                    successful = False
                End If

                If Not dataOK Then
                    'No, but does data allow us to calc a value?
                    reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_MissingInputInvalid38, TermiteDecimal))
                Else
                    Mh = Formula_19_8(Cw, Fc, CO2d, Bws)

                    'Force lower precision
                    Mh = Decimal.Parse(Mh.ToString("0.00E+0"), System.Globalization.NumberStyles.Float)

                    'Apply the value and MODC to the report DPAs
                    reportDPAs.dpaValue.SetValue(i, CType(Mh, TermiteDecimal))
                    If Not capApplied Then
                        reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ValidCalculation36, TermiteDecimal))
                    Else
                        reportDPAs.dpaMODC.SetValue(i, CType(MODCEnum.MATS_ValidSUSDCapCalculation37, TermiteDecimal))
                    End If
                End If

                'Always remember to set the formula
                reportDPAs.dpaFormulaID.SetValue(i, formulaID)

            Next i

            'Indicate success or failure
            Return successful

        End Function


    End Class 'SO2MATS 

End Namespace 'Lantarel.Breeze.EmissionsMain.DataPrep 
