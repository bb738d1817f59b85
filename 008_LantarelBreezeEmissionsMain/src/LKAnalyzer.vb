#Region "Imports statements"
Option Strict On

Imports Lantarel.Breeze.XmlEmissions

Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.XmlMonPlan
#End Region

Namespace Lantarel.Breeze.EmissionsMain

#Region "Enums"
    ''' <summary>
    ''' usage steps of the KD process
    ''' </summary>
    Public Enum KDStep
        ''' <summary>
        ''' Values step by ten per main step; Step3_NOxRatePrep = 31 sits between Step3_AppendixDSO2
        ''' (30) and Step4_RecordPrep (40).
        ''' </summary>
        Step1_PreMDS = 10
        Step2_MDS = 20
        Step3_AppendixDSO2 = 30
        Step3_NOxRatePrep = 31
        Step4_RecordPrep = 40
        Step4_AppendixDCO2 = Step4_RecordPrep
        Step4_AppendixKCO2 = Step4_RecordPrep
        Step4_MOE = Step4_RecordPrep
    End Enum

    Public Enum KDStepTTTT
        Step1_HourlyDataPrep = 1
        Step2_MonthlyDataPrep = 2
        Step3_RecordPrep = 3
    End Enum

    Public Enum KDShortStep
        Step1_DataPrep = 1
        Step2_RecordPrep = 2
    End Enum
#End Region

Namespace RecordCheck

    ''' <summary>
    ''' Checks like-kind analyzer hours per unit, stack or pipe and per pollutant, for the calendar
    ''' year up to and including the given quarter. Only Shared members.
    ''' </summary>
    Public Class LKAnalyzer
        ''' <summary>
        ''' Runs the per-parameter check for every location in the monitoring plan, for each
        ''' component type active during the quarter. firstDateInQuarter is expected to be the first
        ''' day of a quarter. The result is the And of all per-parameter results, and True when the
        ''' plan has no locations.
        ''' </summary>
        Public Shared Function CheckFor720HoursOfLKUsage(ByVal mp As MonitoringPlan, _
                                                         ByVal firstDateInQuarter As Date, _
                                                         ByVal historyData As HistoryData, _
                                                         ByVal emissionsData As Emissions) As Boolean
            Dim ok As Boolean = True

            ' The activity window for IsComponentActive_ is the whole quarter, from
            ' firstDateInQuarter to this date.
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

                If usp.IsComponentActive_(ComponentTypeCodeType.CO2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.Unknown) Then
                    ' Plain And, not AndAlso, so every active parameter is still checked and
                    ' raises its messages after an earlier one returned False.
                    ok = ok And CheckFor720HoursOfLKUsage_OneParam(mp, usp, firstDateInQuarter, "CO2", historyData, HistoryLoadableHourlyParameter.CO2_MODC, emissionsData, XmlEmissions.MonitorHourlyParameterCodeType.CO2)
                End If

                If usp.IsComponentActive_(ComponentTypeCodeType.NOx, firstDateInQuarter, lastDateInQuarter, BasisCodeType.Unknown) Then
                    ok = ok And CheckFor720HoursOfLKUsage_OneParam(mp, usp, firstDateInQuarter, "NOx ppm", historyData, HistoryLoadableHourlyParameter.NOxppm_MODC, emissionsData, XmlEmissions.MonitorHourlyParameterCodeType.NOx)
                End If

                If usp.IsComponentActive_(ComponentTypeCodeType.SO2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.Unknown) Then
                    ok = ok And CheckFor720HoursOfLKUsage_OneParam(mp, usp, firstDateInQuarter, "SO2 ppm", historyData, HistoryLoadableHourlyParameter.SO2ppm_MODC, emissionsData, XmlEmissions.MonitorHourlyParameterCodeType.SO2)
                End If

                ' An O2 component with basis Both passes this test and the wet test below. It is
                ' checked twice, once per moisture basis, each with its own history parameter and
                ' hourly values.
                If usp.IsComponentActive_(ComponentTypeCodeType.O2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.Dry) _
                  OrElse usp.IsComponentActive_(ComponentTypeCodeType.O2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.Both) Then

                    ' Only O2 passes a moisture basis. CO2, NOx and SO2 use the default Unknown,
                    ' which matches hourly values of any basis.
                    ok = ok And CheckFor720HoursOfLKUsage_OneParam(mp, usp, firstDateInQuarter, _
                                                                 "Dry O2", historyData, HistoryLoadableHourlyParameter.O2Dry_MODC, emissionsData, _
                                                                  XmlEmissions.MonitorHourlyParameterCodeType.O2, XmlEmissions.MoistureBasisType.Dry)
                End If

                If usp.IsComponentActive_(ComponentTypeCodeType.O2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.Wet) _
                  OrElse usp.IsComponentActive_(ComponentTypeCodeType.O2, firstDateInQuarter, lastDateInQuarter, BasisCodeType.Both) Then

                    ok = ok And CheckFor720HoursOfLKUsage_OneParam(mp, usp, firstDateInQuarter, _
                                                                 "Wet O2", historyData, HistoryLoadableHourlyParameter.O2Wet_MODC, emissionsData, _
                                                                  XmlEmissions.MonitorHourlyParameterCodeType.O2, XmlEmissions.MoistureBasisType.Wet)
                End If
            Next

            Return ok
        End Function

        ''' <summary>
        ''' Adds history hours from 1 January to the like-kind hours reported in emissionsData for
        ''' one parameter at one location, then raises at most one message. ok is never changed, so
        ''' the result is always True and findings surface only as messages.
        ''' </summary>
        Private Shared Function CheckFor720HoursOfLKUsage_OneParam(ByVal mp As MonitoringPlan, _
                                                                   ByVal usp As IUnitStackPipe, _
                                                                   ByVal firstDateInQuarter As Date, _
                                                                   ByVal userFriendlyParamName As String, _
                                                                   ByVal historyData As HistoryData, _
                                                                   ByVal historyParam As HistoryLoadableHourlyParameter, _
                                                                   ByVal emissionsData As Emissions, _
                                                                   ByVal mhvParamCode As XmlEmissions.MonitorHourlyParameterCodeType, _
                                                                   Optional ByVal mhvMoistureBasisCode As XmlEmissions.MoistureBasisType = XmlEmissions.MoistureBasisType.Unknown _
                                                                   ) As Boolean
            ' A total of exactly 720 still gets only the advisory; 721 or more is an error.
            Const MaxTotalHoursOfUseOfLK720 As Integer = 720

            Dim ok As Boolean = True

            ' get lk hours used in prior quarters
            Dim hoursLKPriorQuarters As Integer = 0
            ' Counted only from the hourly records in emissionsData, never from history.
            Dim hoursLKThisQuarter As Integer = 0

            ' Q1 has no earlier quarter in the same year, so history is read only when the quarter
            ' starts in April or later. In Q1 the prior count stays 0.
            If firstDateInQuarter.Month >= 4 Then
                ' find the number of hrs in prior quarters, excluding this quarter
                Dim lcDateFirst As Date = New Date(firstDateInQuarter.Year, 1, 1)
                ' The window starts 1 January of the quarter's year and ends at the date
                ' GetLastDateTimeInQuarter returns for the previous quarter.
                Dim lcDateLast As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter.AddMonths(-3))
                ' get cumul cnt of lk hours in history;  don't put in db (nothing to put in!)
                Dim dpaLKPriorQuarters As IDPA = GetHistoryMODCs(mp, usp, lcDateFirst, lcDateLast, historyData, historyParam)
                For i As Integer = 0 To dpaLKPriorQuarters.Count - 1
                    ' Each entry is read as a nullable MODC. Entries with no value are skipped,
                    ' and each entry equal to LKAnalyzer adds one hour.
                    Dim modc As Nullable(Of MODCFunctions.MODCEnum) = CType(dpaLKPriorQuarters.GetValue(i), Nullable(Of MODCFunctions.MODCEnum))
                    If modc.HasValue AndAlso modc.Value = MODCFunctions.MODCEnum.LKAnalyzer Then
                        hoursLKPriorQuarters += 1
                    End If
                Next
            End If

            ' get lkEAHs used in this quarter
            ' emissionsData was loaded with no MODC so we have to cherry pick the lk modcs for the desired param.
            For Each hod As HourlyOperatingData In emissionsData.HourlyOperatingData
                ' Records for other units, stacks or pipes in the same file are ignored.
                If hod.UnitStackPipeID_ = usp.ID_ Then
                    ' Hours with zero or unset OperatingTime_ (GetValueOrDefault gives 0) are not
                    ' counted.
                    If hod.OperatingTime_.GetValueOrDefault() > 0 Then
                        For Each mhv As MonitorHourlyValueData In hod.MonitorHourlyValueData
                            ' The first value matching both parameter and moisture basis decides
                            ' the hour. Item17 counts it and any other code does not, and either
                            ' way the loop stops. An hour therefore counts at most once, even if
                            ' it holds more matching values.
                            If mhv.ParameterCode = mhvParamCode Then
                                ' Unknown accepts any moisture basis; otherwise the basis must
                                ' equal the one asked for.
                                If mhvMoistureBasisCode = XmlEmissions.MoistureBasisType.Unknown OrElse mhv.MoistureBasis = mhvMoistureBasisCode Then
                                    If mhv.MODCCode = XmlEmissions.MODCCodeType.Item17 Then
                                        hoursLKThisQuarter += 1
                                        Exit For
                                    Else
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Example: 650 history hours plus 80 this quarter gives 730, above 720, so the message
            ' below becomes an error shown to all users.
            Dim totalNumOfHoursLK As Integer = hoursLKPriorQuarters + hoursLKThisQuarter

            ' A total of zero raises no message. This branch covers hours found only in history:
            ' advisory, supervisors only.
            If totalNumOfHoursLK > 0 AndAlso hoursLKThisQuarter = 0 Then
                ' msg as lk was used in prior quarters but not used in this qtr
                MessageRaising.RaiseMessage(SeverityLevel.Advisory, UserDisplayLevel.Supervisor, _
                        "BEM-0924", _
                        String.Format("{0} has been measured with a like-kind analyzer for {1} hours in {2} (0 hours in Q{3}). Max 720 hours allowed per year.", _
                                      userFriendlyParamName, totalNumOfHoursLK, firstDateInQuarter.Year, CalendarRoutines.GetQuarterNumber(firstDateInQuarter)), _
                        New String() {"See 40CFR75.20(d)(2)(v)."})

            ElseIf totalNumOfHoursLK > 0 Then
                ' msg as lk was used in this qtr (and other quarters)
                Dim sev As SeverityLevel = SeverityLevel.Advisory
                Dim dispLev As UserDisplayLevel = UserDisplayLevel.Supervisor
                ' Above 720 the same message number is raised as an error, and its display widens
                ' from supervisors to all users.
                If totalNumOfHoursLK > MaxTotalHoursOfUseOfLK720 Then
                    sev = SeverityLevel.Error
                    dispLev = UserDisplayLevel.All
                End If
                ' Example: 30 hours in the second quarter with 700 earlier reads "30 hours in Q2".
                ' With no history hours it reads "all in Q2", which is always the case in Q1.
                Dim qtrByQtrMsg As String = String.Format("{0} hours in Q{1}", hoursLKThisQuarter, CalendarRoutines.GetQuarterNumber(firstDateInQuarter))
                If hoursLKPriorQuarters = 0 Then
                    qtrByQtrMsg = String.Format("all in Q{0}", CalendarRoutines.GetQuarterNumber(firstDateInQuarter))
                End If
                MessageRaising.RaiseMessage(sev, dispLev, _
                        "BEM-0925", _
                        String.Format("{0} has been measured with a like-kind analyzer for {1} hours in {2} ({3}). Max 720 hours allowed per year.", _
                                      userFriendlyParamName, totalNumOfHoursLK, firstDateInQuarter.Year, qtrByQtrMsg), _
                        New String() {"See 40CFR75.20(d)(2)(v)."})

            End If

            Return ok
        End Function

        ''' <summary>
        ''' calls the loader's loadhourly for the HistoryLoadableHourlyParameter hourly data
        ''' </summary>
        Private Shared Function GetHistoryMODCs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
                                                ByVal firstHistoryTStamp As Date, _
                                                ByVal lastHistoryTstamp As Date, _
                                                ByVal historyData As HistoryData, _
                                                ByVal historyParam As HistoryLoadableHourlyParameter) As IDPA
            ' do not pass fueltype, as only O2Type concerned about fuel type, and lk check does not apply to it
            Dim key As String = HistoryData.AssembleHourlyDataKey(mp.ORISCode_, usp.ID_, historyParam, Nothing)
            ' Both the key and the load get Nothing for fuel type, and both use the same ORIS code
            ' and location ID.
            Return historyData.Loader.LoadHourlyData(mp.ORISCode_, usp.ID_, _
                                                                firstHistoryTStamp, lastHistoryTstamp, _
                                                                key, False, historyParam, Nothing)
        End Function
    End Class

End Namespace


#Region "Oracle Database Tables Known To CAMD - Column Name Constants"
    ''' <summary>
    ''' OrisCode_UnitStackPipeID.Parameter(Fuel).ParameterValue
    ''' </summary>
    Public Enum ReportedHourlyDataParameterEnum
        ''' <summary>
        ''' Maps to group Unknown (0 \ 100 * 100 = 0). Its name has no underscore, so
        ''' ReportedHourlyData.AssembleKey cannot split it and throws from Substring.
        ''' </summary>
        [Unknown] = 0
        ' #### IF ADDING/REMOVING PARAM ALSO UPDATE: ColumnNameConstants.ParameterFriendlyDescription(), Is____Param(), CertEventsProcess.ProcessCertEvents_UpdateSystemOnEvent(), HasParamValue()

        'Example codes:
        '3326_1.CO2Conc.Value   -- use the CO2Mass one for MWh because the ReportedHourlyDataTableRow code requires it since it loops to get the collection
        '3326_1.CO2Mass.MWh     -- this is the mwh that comes from CO2Mass hourly data, not true MWh from HI data

        '905__
        'ORIS_UnitStackPipeID.SO2ppm_CID
        ' CertID of span scale of SO2 system.. used only by legacy code for existing historical nonprogammaic data
        SO2ppm_CID = 90100001
        'ORIS_UnitStackPipeID.SO2ppm_MID
        SO2ppm_MID
        'ORIS_UnitStackPipeID.SO2ppm_PMA
        SO2ppm_PMA
        'ORIS_UnitStackPipeID.SO2ppm_Bias
        SO2ppm_Bias
        'ORIS_UnitStackPipeID.SO2ppm_Value
        SO2ppm_Value
        'ORIS_UnitStackPipeID.SO2ppm_PRvAdj
        SO2ppm_ValueAdj
        'ORIS_UnitStackPipeID.SO2ppm_MODC
        SO2ppm_MODC

        '902.__
        'ORIS_UnitStackPipeID.NOxppm_CID
        ' CertID of span scale of NOx system.. used only by legacy code for existing historical nonprogammaic data
        NOxppm_CID = 90200001
        'ORIS_UnitStackPipeID.NOxppm_MID
        NOxppm_MID
        'ORIS_UnitStackPipeID.NOxppm_PMA
        NOxppm_PMA
        'ORIS_UnitStackPipeID.NOxppm_Bias
        NOxppm_Bias
        'ORIS_UnitStackPipeID.NOxppm_Value
        NOxppm_Value
        'ORIS_UnitStackPipeID.NOxppm_PRvAdj
        NOxppm_ValueAdj
        'ORIS_UnitStackPipeID.NOxppm_MODC
        NOxppm_MODC
        'ORIS_UnitStackPipeID.NOxppm_StackType
        NOxppm_StackType

        '902.Sys2.__
        'ORIS_UnitStackPipeID.NOxppm_CID
        ' CertID of span scale of NOx system.. used only by legacy code for existing historical nonprogammaic data
        NOxppm_Sys2_CID = 90250001
        'ORIS_UnitStackPipeID.NOxppm_MID
        NOxppm_Sys2_MID
        'ORIS_UnitStackPipeID.NOxppm_PMA
        NOxppm_Sys2_PMA
        'ORIS_UnitStackPipeID.NOxppm_Bias
        NOxppm_Sys2_Bias
        'ORIS_UnitStackPipeID.NOxppm_Value
        NOxppm_Sys2_Value
        'ORIS_UnitStackPipeID.NOxppm_PRvAdj
        NOxppm_Sys2_ValueAdj
        'ORIS_UnitStackPipeID.NOxppm_MODC
        NOxppm_Sys2_MODC
        'ORIS_UnitStackPipeID.NOxppm_StackType
        NOxppm_Sys2_StackType

        '904__
        'ORIS_UnitStackPipeID.CO2Conc_CID
        ' CertID of span scale of CO2 system.. used only by legacy code for existing historical nonprogammaic data
        CO2Conc_CID = 90400001
        'ORIS_UnitStackPipeID.CO2Conc_MID
        CO2Conc_MID
        'ORIS_UnitStackPipeID.CO2Conc_PMA
        CO2Conc_PMA
        'ORIS_UnitStackPipeID.CO2Conc_Value
        CO2Conc_Value
        'ORIS_UnitStackPipeID.CO2Conc_MODC
        CO2Conc_MODC
        'ORIS_UnitStackPipeID.CO2Conc_IsFromO2|True=CO2 from O2
        CO2Conc_IsFromO2
        'ORIS_UnitStackPipeID.CO2Conc_FormulaID|IsFromO2=True
        CO2Conc_FormulaID

        '904.Sys2.__
        'ORIS_UnitStackPipeID.CO2Conc_CID
        ' CertID of span scale of CO2 system.. used only by legacy code for existing historical nonprogammaic data
        CO2Conc_Sys2_CID = 90450001
        'ORIS_UnitStackPipeID.CO2Conc_MID
        CO2Conc_Sys2_MID
        'ORIS_UnitStackPipeID.CO2Conc_PMA
        CO2Conc_Sys2_PMA
        'ORIS_UnitStackPipeID.CO2Conc_Value
        CO2Conc_Sys2_Value
        'ORIS_UnitStackPipeID.CO2Conc_MODC
        CO2Conc_Sys2_MODC
        'ORIS_UnitStackPipeID.CO2Conc_IsFromO2|True=CO2 from O2
        CO2Conc_Sys2_IsFromO2
        'ORIS_UnitStackPipeID.CO2Conc_FormulaID|IsFromO2=True
        CO2Conc_Sys2_FormulaID

        '919__
        'ORIS_UnitStackPipeID.PMmgscm_CID
        PMmgscm_CID = 90300001
        'ORIS_UnitStackPipeID.PMmgscm_MID
        PMmgscm_MID
        'ORIS_UnitStackPipeID.PMmgscm_Value
        PMmgscm_Value
        'ORIS_UnitStackPipeID.PMmgscm_MODC
        PMmgscm_MODC

        '908__
        'ORIS_UnitStackPipeID.O2Dry_CID
        ' CertID of span scale of O2 system.. used only by legacy code for existing historical nonprogammaic data
        O2Dry_CID = 90600001
        'ORIS_UnitStackPipeID.O2Dry_MID
        O2Dry_MID
        'ORIS_UnitStackPipeID.O2Dry_PMA
        O2Dry_PMA
        'ORIS_UnitStackPipeID.O2Dry_Value
        O2Dry_Value
        'ORIS_UnitStackPipeID.O2Dry_MODC
        O2Dry_MODC

        '908.Sys2.__
        'ORIS_UnitStackPipeID.O2Dry_CID
        O2Dry_Sys2_CID = O2Dry_CID + 50000
        'ORIS_UnitStackPipeID.O2Dry_MID
        O2Dry_Sys2_MID
        'ORIS_UnitStackPipeID.O2Dry_PMA
        O2Dry_Sys2_PMA
        'ORIS_UnitStackPipeID.O2Dry_Value
        O2Dry_Sys2_Value
        'ORIS_UnitStackPipeID.O2Dry_MODC
        O2Dry_Sys2_MODC

        '909__
        'ORIS_UnitStackPipeID.O2Wet_CID
        ' CertID of span scale of O2 system.. used only by legacy code for existing historical nonprogammaic data
        O2Wet_CID = 90700001
        'ORIS_UnitStackPipeID.O2Wet_MID
        O2Wet_MID
        'ORIS_UnitStackPipeID.O2Wet_PMA
        O2Wet_PMA
        'ORIS_UnitStackPipeID.O2Wet_Value
        O2Wet_Value
        'ORIS_UnitStackPipeID.O2Wet_MODC
        O2Wet_MODC

        '909.Sys2.__
        'ORIS_UnitStackPipeID.O2Wet_CID
        ' CertID of span scale of O2 system.. used only by legacy code for existing historical nonprogammaic data
        O2Wet_Sys2_CID = O2Wet_CID + 50000
        'ORIS_UnitStackPipeID.O2Wet_MID
        O2Wet_Sys2_MID
        'ORIS_UnitStackPipeID.O2Wet_PMA
        O2Wet_Sys2_PMA
        'ORIS_UnitStackPipeID.O2Wet_Value
        O2Wet_Sys2_Value
        'ORIS_UnitStackPipeID.O2Wet_MODC
        O2Wet_Sys2_MODC

        '914__
        'ORIS_UnitStackPipeID.Mois_CID
        Moisture_CID = 90800001
        'ORIS_UnitStackPipeID.Mois_MID
        Moisture_MID
        'ORIS_UnitStackPipeID.Mois_FormulaID
        Moisture_FormulaID
        'ORIS_UnitStackPipeID.Mois_PMA
        'ORIS_UnitStackPipeID.Mois_Bias
        Moisture_PMA
        'ORIS_UnitStackPipeID.Mois_Value
        Moisture_Value
        'ORIS_UnitStackPipeID.Mois_MODC
        Moisture_MODC

        '1006__
        'ORIS_UnitStackPipeID.Flow_CID
        ' CertID of span scale of Flow system.. used only by legacy code for existing historical nonprogammaic data
        Flow_CID = 90900001
        'ORIS_UnitStackPipeID.Flow_MID
        Flow_MID
        'ORIS_UnitStackPipeID.Flow_PMA
        Flow_PMA
        'ORIS_UnitStackPipeID.Flow_Bias
        Flow_Bias
        'ORIS_UnitStackPipeID.Flow_Value
        Flow_Value
        'ORIS_UnitStackPipeID.Flow_PRvAdj
        Flow_ValueAdj
        'ORIS_UnitStackPipeID.Flow_MODC
        Flow_MODC

        '10101__
        'ORIS_UnitStackPipeID.Date_Beg_UTC.Unit
        Unit_Time = 91000001
        'ORIS_UnitStackPipeID.MW_Op.Unit
        Unit_Load
        'ORIS_UnitStackPipeID.LoadBin..Unit
        Unit_LoadBin
        'ORIS_UnitStackPipeID.HI_Rate.Unit
        Unit_HIRate
        'ORIS_UnitStackPipeID.HI_FormulaID.Unit
        Unit_HIFormulaID

        'ORIS_UnitStackPipeID.HI_Rate_MODC.Unit
        Unit_HIRateMODC
        'ORIS_UnitStackPipeID.HI_Tot.Unit
        Unit_HITotal
        'ORIS_UnitStackPipeID.HI_MID.Unit
        Unit_HIMID
        ' see customattributehanlder
        'ORIS_UnitStackPipeID.FuelCode..Unit
        Unit_FuelCode
        'ORIS_UnitStackPipeID.FdFactor..Unit
        Unit_FdFactor
        'ORIS_UnitStackPipeID.FcFactor..Unit
        Unit_FcFactor
        'ORIS_UnitStackPipeID.FwFactor..Unit
        Unit_FwFactor
        'ORIS_UnitStackPipeID.MATSSUSDFlag..Unit
        Unit_MATSSUSDFlag
        'ORIS_UnitStackPipeID.MATSLoad..Unit
        Unit_MATSLoad

        '11101__
        'ORIS_UnitStackPipeID.Oil_MID.Unit
        Oil_MID = 91100001
        'ORIS_UnitStackPipeID.Oil_MassFlowRate.Unit
        Oil_MassFlowRate
        'ORIS_UnitStackPipeID.Oil_MassFlowRateCode.Unit
        Oil_MassFlowRateCode
        'ORIS_UnitStackPipeID.Oil_GCV.Unit
        Oil_GCV
        'ORIS_UnitStackPipeID.Oil_GCVUOMCode.Unit
        Oil_GCVUOMCode
        'ORIS_UnitStackPipeID.Oil_GCVSampleCode.Unit
        Oil_GCVSampleCode
        'ORIS_UnitStackPipeID.Oil_HIRate.Unit
        Oil_HIRate
        'ORIS_UnitStackPipeID.Oil_HIRateFormulaID.Unit
        Oil_HIRateFormulaID
        'ORIS_UnitStackPipeID.Oil_Time.Unit
        Oil_Time
        'ORIS_UnitStackPipeID.Oil_VolFlowRate.Unit
        Oil_VolFlowRate
        'ORIS_UnitStackPipeID.Oil_VolFlowRateCode.Unit
        Oil_VolFlowRateCode
        'ORIS_UnitStackPipeID.Oil_VolFlowRateUOMCode.Unit
        Oil_VolFlowRateUOMCode
        'ORIS_UnitStackPipeID.Oil_Density.Unit
        Oil_Density
        'ORIS_UnitStackPipeID.Oil_DensitySampleCode.Unit
        Oil_DensitySampleCode
        'ORIS_UnitStackPipeID.Oil_DensityUOMCode.Unit
        Oil_DensityUOMCode
        'ORIS_UnitStackPipeID.Oil_FdFactor.Unit
        Oil_FdFactor
        'ORIS_UnitStackPipeID.Oil_FcFactor.Unit
        Oil_FcFactor

        '1112__
        'ORIS_UnitStackPipeID.Gas_MID.Unit
        Gas_MID = 91200001
        'ORIS_UnitStackPipeID.Gas_FlowRate.Unit
        Gas_FlowRate
        'ORIS_UnitStackPipeID.Gas_FlowRateCode.Unit
        Gas_FlowRateCode
        'ORIS_UnitStackPipeID.Gas_GCV.Unit
        Gas_GCV
        'ORIS_UnitStackPipeID.Gas_GCVSampleCode.Unit
        Gas_GCVSampleCode
        'ORIS_UnitStackPipeID.Gas_HIRate.Unit
        Gas_HIRate
        'ORIS_UnitStackPipeID.Gas_HIRateFormulaID.Unit
        Gas_HIRateFormulaID
        'ORIS_UnitStackPipeID.Gas_Time.Unit
        Gas_Time
        'ORIS_UnitStackPipeID.Gas_FdFactor.Unit
        Gas_FdFactor
        'ORIS_UnitStackPipeID.Gas_FcFactor.Unit
        Gas_FcFactor

        '1113__
        'ORIS_UnitStackPipeID.SO2_rate.Unit
        SO2Mass_MassRate = 91300001
        'ORIS_UnitStackPipeID.SO2_rate_adj.Unit
        SO2Mass_MassRateAdj
        'ORIS_UnitStackPipeID.SO2_FormulaID.Unit
        SO2Mass_FormulaID
        'ORIS_UnitStackPipeID.SO2_Mass.Unit
        SO2Mass_MassTotal
        ''' <summary>
        ''' No explicit values: these follow SO2Mass_MassTotal (91300004) as 91300005 to 91300007,
        ''' so they stay in group SO2Mass.
        ''' </summary>
        SO2Mass_F23Used
        SO2Mass_F23EmissionRate
        SO2Mass_F23EmissionRateMODC

        '1114__
        'ORIS_UnitStackPipeID.SO2FuelSO2RateContent_Oil.Unit
        OilSO2_SulfurContent = 91400002
        'ORIS_UnitStackPipeID.SO2FuelSO2RateContentSOD_Oil.Unit
        OilSO2_SulfurContentSOD
        'ORIS_UnitStackPipeID.SO2FuelSO2RateMass_Oil.Unit
        OilSO2_MassRate
        'ORIS_UnitStackPipeID.SO2FuelSO2RateFormulaID_Oil.Unit
        OilSO2_MassRateFormulaID

        '1115__
        'ORIS_UnitStackPipeID.SO2FuelSO2RateContent_Gas.Unit
        GasSO2_SulfurContent = 91500002
        'ORIS_UnitStackPipeID.SO2FuelSO2RateContentSOD_Gas.Unit
        GasSO2_SulfurContentSOD
        'ORIS_UnitStackPipeID.SO2FuelSO2RateDefault_Gas.Unit
        GasSO2_DefaultSO2Rate
        'ORIS_UnitStackPipeID.SO2FuelSO2RateDefaultFormulaID_Gas.Unit
        GasSO2_DefaultSO2RateFormulaID
        'ORIS_UnitStackPipeID.SO2FuelSO2RateMass_Gas.Unit
        GasSO2_MassRate
        'ORIS_UnitStackPipeID.SO2FuelSO2RateFormulaID_Gas.Unit
        GasSO2_MassRateFormulaID

        '1115__
        'ORIS_UnitStackPipeID.CO2FuelCO2RateMass_Oil.Unit
        OilCO2_MassRate
        'ORIS_UnitStackPipeID.CO2FuelCO2RateFormulaID_Oil.Unit
        OilCO2_MassRateFormulaID

        '1115__
        'ORIS_UnitStackPipeID.CO2FuelCO2RateMass_Gas.Unit
        GasCO2_MassRate
        'ORIS_UnitStackPipeID.CO2FuelCO2RateFormulaID_Gas.Unit
        GasCO2_MassRateFormulaID

        '1116__
        'ORIS_UnitStackPipeID.NOx_Rate_MID.Unit
        NOxRate_MID = 91600001
        'ORIS_UnitStackPipeID.NOx_Rate_Bias.Unit
        NOxRate_PMA
        'ORIS_UnitStackPipeID.NOx_Rate_ADj.Unit
        NOxRate_FFactor
        'ORIS_UnitStackPipeID.NOx_Rate_PMA.Unit
        NOxRate_Bias
        'ORIS_UnitStackPipeID.NOx_Rate_Value.Unit
        NOxRate_Value
        'ORIS_UnitStackPipeID.NOx_Rate_Value_adj.Unit
        NOxRate_ValueAdj
        'ORIS_UnitStackPipeID.NOx_Rate_FormulaID.Unit
        NOxRate_FormulaID
        ''' <summary>
        ''' Takes 91600008 in group NOxRate. Its key ends in MODC, the text after the first
        ''' underscore.
        ''' </summary>
        NOxRate_MODC
        'ORIS_UnitStackPipeID.NOx_Rate_StackType.Unit
        NOxRate_StackType

        '1118 1.__ (AE)
        'ORIS_UnitStackPipeID.NOx_Rate_MID.Unit
        NOxRateAEPerFuel_MID = 91800001
        ' slightly different order 11-04-14 so that the key suffixes reads same order as Flow.SummaryValue.value flowaeinfo fields 
        'ORIS_UnitStackPipeID.NOx_Rate_ParamStatus.Unit
        NOxRateAEPerFuel_ParamStatus
        'ORIS_UnitStackPipeID.NOx_Rate_Value.Unit
        NOxRateAEPerFuel_Value
        'ORIS_UnitStackPipeID.NOx.Rate_MassRate.Unit
        NOxRateAEPerFuel_MassRate
        'ORIS_UnitStackPipeID.NOx.Rate_MassRate.Unit
        NOxRateAEPerFuel_SegmentID

        '1119 1.__ (AE)
        'ORIS_UnitStackPipeID.NOx_Rate_MID.Unit
        NOxRateAESummary_Value = 91900001
        ' ##### ANY NEW FIELDS MUST BE ADDED TO SET FOR PARAM_MID EXCEPTION IN MDSProcessor.PopulateNOxRateAESummary_SumVal()
        ' likewise, but with ParamStatus always null in hourlydata
        'ORIS_UnitStackPipeID.NOx_Rate_ParamStatus.Unit
        NOxRateAESummary_ParamStatus
        'ORIS_UnitStackPipeID.NOx.Rate_MassRate.Unit
        NOxRateAESummary_SegmentID

        '92000
        'ORIS_UnitStackPipeID.NOx_Rate_MID.Unit
        NOxMass_MassRate = 92000001
        'ORIS_UnitStackPipeID.NOx_Rate_MID.Unit
        NOxMass_MassTotal
        'ORIS_UnitStackPipeID.NOx_Mass_FormulaID.Unit
        NOxMass_FormulaID
        'ORIS_UnitStackPipeID.NOx_Mass_MassMethod.Unit
        NOxMass_MassMethod

        '92100
        'ORIS_UnitStackPipeID.CO2_Rate_MID.Unit
        CO2Mass_MassRate = 92100001
        'ORIS_UnitStackPipeID.CO2_Rate_MID.Unit
        CO2Mass_FormulaID
        'ORIS_UnitStackPipeID.CO2_MAss.Unit
        CO2Mass_MassTotal
        ''' <summary>
        ''' Takes 92100004, still in group CO2Mass.
        ''' </summary>
        CO2Mass_DilCapUsed

        '224
        MATS_SO2Rate_Value = 92200001
        ''' <summary>
        ''' Implicit values 92200002 and 92200003 keep these in group MATS_SO2.
        ''' </summary>
        MATS_SO2Rate_MODC
        MATS_SO2Rate_FormulaID
        ''' <summary>
        ''' Explicit restart. Without it this member would be 92200004 and fall in group MATS_SO2
        ''' instead of MATS_PM.
        ''' </summary>
        MATS_PMRate_Value = 92300001
        MATS_PMRate_MODC
        MATS_PMRate_FormulaID

        ' 226 TTTT
        TTTT_CO2MassRateTonPerHr
        ''' <summary>
        ''' TTTT_CO2MassRateTonPerHr follows MATS_PMRate_FormulaID as 92300004, so these run
        ''' 92300005 to 92300007. Division by 100 puts them in group MATS_PM, while their key
        ''' prefix, taken from the name, is TTTT.
        ''' </summary>
        TTTT_CO2MassKg
        TTTT_MWh
        TTTT_InvalidFuelDataCount
    End Enum
    ''' <summary>
    ''' Each group is a multiple of 100 equal to its members' values with the last two digits
    ''' dropped, e.g. SO2ppm_Value 90100005 gives SO2ppm 90100000. A block has room for 99 members
    ''' (xx01 to xx99); a 100th would map to a group value not defined here.
    ''' </summary>
    Friend Enum ReportedHourlyDataParameterGroupEnum
        [Unknown] = 0

        ' 905
        SO2ppm = 90100000

        ' 902
        NOxppm = 90200000
        ''' <summary>
        ''' Sys2 groups sit 50000 above their primary group, as O2Dry_Sys2_CID = O2Dry_CID + 50000
        ''' does for members.
        ''' </summary>
        NOxppm_Sys2 = 90250000

        ' 904
        CO2Conc = 90400000
        CO2Conc_Sys2 = 90450000

        ' 919
        PMmgscm = 90300000

        ' 908
        O2Dry = 90600000
        O2Dry_Sys2 = 90650000

        ' 909
        O2Wet = 90700000
        O2Wet_Sys2 = 90750000

        ' 914
        Moisture = 90800000

        ' 1006
        Flow = 90900000

        ' 10101
        Unit = 91000000 ' this is correct though. in reality there is one record in this class for what used to be ~8 params

        ' 1101
        Oil = 91100000

        ' 1102
        Gas = 91200000

        ' 1103
        SO2Mass = 91300000

        ' 1104
        OilSO2 = 91400000

        ' 1105
        GasSO2 = 91500000

        ' 1106 A-H
        NOxRate = 91600000
        ' 1106 I,J
        NOxRateAEFuelMix = 91700000
        ' 1106 K.1
        NOxRateAEPerFuel = 91800000
        ' 1106 K.2
        NOxRateAESummary = 91900000

        ' 1107
        NOxMass = 92000000

        ' 1109
        CO2Mass = 92100000

        ' 224
        MATS_SO2 = 92200000
        MATS_PM = 92300000
    End Enum
#End Region

End Namespace
