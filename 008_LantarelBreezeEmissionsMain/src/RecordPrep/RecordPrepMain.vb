Option Strict On
Option Explicit On

Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.EmissionsMain.DataPrep
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep

    ''' <summary>
    ''' Create the monitoring system hourly records from their dictionary data.
    ''' </summary>
    Public Class MHVStackFlow

        Private Sub New()
        End Sub

        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean

            Dim success As Boolean = True

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords)
            Next

            Return success

        End Function

        ''' <summary>
        ''' Create the MHV records for one unit/stack/pipe.
        '''  Create one record per hour.
        ''' </summary>
        Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, _
                                                     ByVal reportHourlyData As DPADictionary, ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim success As Boolean = True

            'load the dpas for this unit/stack/pipe. 
            Dim reportKeysAndDPAs As New StackFlow.ReportKeysAndDPAs
            success = success And reportKeysAndDPAs.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep)

            'if unit timestamp is null for every hour, return
            If reportKeysAndDPAs.dpaUnitTime Is Nothing OrElse Not reportKeysAndDPAs.dpaUnitTime.IsAnyValueNonZero Then Return success

            'create an MHV items with a value for data parameters for each hour
            For n As Integer = 0 To reportKeysAndDPAs.dpaUnitTime.Count - 1

                Dim thisTimestamp As Date = reportKeysAndDPAs.dpaUnitTime.TimestampForIndex(n)
                If Not reportKeysAndDPAs(n) Then Continue For

                'find existing HOD record for this unit/st/pipe & date
                Dim thisHOD As XmlEmissions.HourlyOperatingData = FindHODRecord(usp.ID_, thisTimestamp, n, hodRecords)
                If thisHOD Is Nothing Then
                    success = False
                    Continue For
                End If

                Dim isMHVReqd As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.StackFlowHourly, thisTimestamp)

                'create the MHV record 
                If isMHVReqd Then


                    'get MODC for this parameter
                    Dim MODC As MODCFunctions.MODCEnum
                    Dim modcValue As TermiteDecimal = reportKeysAndDPAs.dpaMODC.GetValue_Decimal(n)
                    MODC = CType(CInt(modcValue.ValueOrZero), MODCFunctions.MODCEnum)

                    Dim mhv As MonitorHourlyValueData = New MonitorHourlyValueData
                    mhv.ParameterCode = MonitorHourlyParameterCodeType.FLOW
                    mhv.MODCCode = CType(MODC, MODCCodeType)
                    'Only enter  Unadj value for allowed codes
                    If MODCFunctions.IsMODCAvailable(MODC) Then
                        mhv.UnadjustedHourlyValue_ = reportKeysAndDPAs.dpaValue.GetValue_Decimal(n)
                    End If
                    mhv.ComponentID = CStr(reportKeysAndDPAs.dpaCID.GetValue(n))
                    mhv.MonitoringSystemID = CStr(reportKeysAndDPAs.dpaMID.GetValue(n))

                    mhv.AdjustedHourlyValue_ = reportKeysAndDPAs.dpaValueAdj.GetValue_Decimal(n)
                    mhv.PercentAvailable_ = reportKeysAndDPAs.dpaPMA.GetValue_Decimal(n)

                    thisHOD.MonitorHourlyValueData.Add(mhv)

                End If

            Next

            Return success

        End Function

    End Class

    ''' <summary>
    ''' Create the DHV records for SO2 mass. Triggered by the monitoring methods, not the hourly parameters.
    ''' </summary>
    Public Class DHVSO2Mass
        Private Sub New()
        End Sub

        Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean

            Dim success As Boolean = True

            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                If usp.IsMonMethodDefined_(MonMethodCategory.SO2Mass, firstDateInQuarter, lastDateInQuarter) Then
                    success = success And CreateRecords_OneUSP(mp, usp, firstDateInQuarter, reportHourlyData, hodRecords)
                End If
            Next

            Return success

        End Function

        ''' <summary>
        ''' Write DHV records for flue pipes using SO2 Mass data.
        ''' Create one record per hour.
        ''' </summary>
        Private Shared Function CreateRecords_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, _
                                             ByVal reportHourlyData As DPADictionary, ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
            Dim success As Boolean = True

            'load the dpas for this unit/stack/pipe. 
            Dim reportKeysAndDPAs As New SO2Mass.ReportKeysAndDPAs
            success = success And reportKeysAndDPAs.Setup(mp, usp, firstDateInQuarter, reportHourlyData, KDShortStep.Step2_RecordPrep)

            'if unit timestamp is null for every hour, return
            If reportKeysAndDPAs.dpaUnitTime Is Nothing OrElse Not reportKeysAndDPAs.dpaUnitTime.IsAnyValueNonZero Then Return success

            'create a DHV item for each hour
            For n As Integer = 0 To reportKeysAndDPAs.dpaUnitTime.Count - 1

                Dim thisTimestamp As Date = reportKeysAndDPAs.dpaUnitTime.TimestampForIndex(n)
                If Not reportKeysAndDPAs(n) Then Continue For

                'find existing HOD record for this unit/st/pipe & date
                Dim thisHOD As XmlEmissions.HourlyOperatingData = FindHODRecord(usp.ID_, thisTimestamp, n, hodRecords)
                If thisHOD Is Nothing Then
                    success = False
                    Continue For
                End If

                Dim isDHVReqd As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.SO2Mass, thisTimestamp)
                Dim isSO2MassUsed As Boolean = False

                'Create the SO2 record if the SO2 mass method applies in the hour.
                If isDHVReqd Then
                    isSO2MassUsed = True
                End If

                'create the DHV record for SO2
                If isSO2MassUsed Then
                    Dim dhv As New DerivedHourlyValueData
                    dhv.ParameterCode = DerivedHourlyParameterCodeType.SO2
                    dhv.FormulaID_ = CStr(reportKeysAndDPAs.dpaSO2MassFormulaID.GetValue(n))
                    dhv.AdjustedHourlyValue_ = reportKeysAndDPAs.dpaSO2MassRateAdj.GetValue_Decimal(n)
                    thisHOD.DerivedHourlyValueData.Add(dhv)
                End If

                'create the DHV record for SO2R (the F-23 emission rate) when F23 was used in the hour.
                If isSO2MassUsed AndAlso reportKeysAndDPAs.dpaSO2F23Used IsNot Nothing AndAlso CBool(reportKeysAndDPAs.dpaSO2F23Used.GetValue_Decimal(n).ValueOrZero) Then
                    Dim tdr As TermiteDecimal = Nothing : Dim tdrMODC As TermiteDecimal = Nothing
                    If reportKeysAndDPAs.dpaSO2F23EmissionRate IsNot Nothing Then
                        tdr = reportKeysAndDPAs.dpaSO2F23EmissionRate.GetValue_Decimal(n)
                    End If
                    If reportKeysAndDPAs.dpaSO2F23EmissionRateMODC IsNot Nothing Then
                        tdrMODC = reportKeysAndDPAs.dpaSO2F23EmissionRateMODC.GetValue_Decimal(n)
                    End If
                    If (tdr.HasValue) AndAlso (tdrMODC.HasValue) Then
                        Dim dhv As New DerivedHourlyValueData
                        dhv.ParameterCode = DerivedHourlyParameterCodeType.SO2RMXP
                        dhv.AdjustedHourlyValue_ = tdr
                        dhv.MODCCode = CType(CInt(tdrMODC.ValueOrZero), MODCCodeType)
                        thisHOD.DerivedHourlyValueData.Add(dhv)
                    End If
                End If

            Next

            Return success

        End Function

    End Class

End Namespace
