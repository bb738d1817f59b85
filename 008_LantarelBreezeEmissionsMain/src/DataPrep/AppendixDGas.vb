' Builds the hourly report series for gaseous fuels in three ordered passes per quarter. Step 1
' turns raw hourly gas data into report series for op time, MID, Fd- and Fc-factors, GCV and flow
' rate, using the AppendixDCommon helpers. Step 2 substitutes missing flow and computes heat input
' rate, and Step 3 computes SO2 mass rate from a default SO2 rate or from sulfur content. Each
' public step finds the units, stacks and pipes that have the relevant monitoring method and calls
' a per-fuel routine once for each distinct gas fuel active in the quarter. RawKeysAndDPAs looks
' up raw series, and ReportKeysAndDPAs loads what earlier steps saved and adds the new series to
' the shared report dictionary. The order is required: Step 2 reads what Step 1 saved, Step 3
' reads the heat input rate from Step 2, and problems are reported through messages and a False
' result rather than exceptions.
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
''' <summary>
''' Every member is Shared and the constructor is Private, so the class is reached only through
''' PrepareDataStep1, PrepareDataStep2 and PrepareDataStep3.
''' </summary>
Public Class AppendixDGas

    Private Const cFdFactorGas As Integer = 8710        'dscf/mmBtu
    ''' <summary>
    ''' Fc-factor defaults are picked per fuel code by DetermineDefaultFcFactor and handed to
    ''' Prepare1FFactor in Step 1.
    ''' </summary>
    Private Const cFcFactorNaturalGas As Integer = 1040
    Private Const cFcFactorPropane As Integer = 1190
    Private Const cFcFactorButane As Integer = 1250
    Private Const cFcFactorOtherGas As Integer = 1250
    ''' <summary>
    ''' GCV defaults are picked per fuel code by DetermineDefaultGCV and handed to Prepare1GCV in
    ''' Step 1; the Integer constants widen to Decimal on return.
    ''' </summary>
    Private Const cGCV_NaturalGas As Integer = 110000       'Btu/scf per Table III
    Private Const cGCV_LandfillGas As Integer = 110000      'Btu/scf per Table III
    Private Const cGCV_Butane As Integer = 150000
    Private Const cGCV_RefineryGas As Integer = 150000      'Unofficial, not in Table III
    Private Const cGCV_Propane As Integer = 210000
    Private Const cGCV_Other As Integer = 210000            'Btu/scf - doing this as a place holder

    Private Sub New()
        'Prevent this class from instantiating
    End Sub

#Region " Prepare data for Step 1 (QTR) "
    ''' <summary>
    ''' Step 1 entry point. For each unit, stack or pipe with a mass flow rate method in the
    ''' quarter, it prepares each gas fuel once. A fuel is handled when at least one gas flow system
    ''' for it overlaps the quarter. The result is the AND of every per-fuel result.
    ''' </summary>
    Public Shared Function PrepareDataStep1(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal coverLetterAutoRemarks As ICollection(Of String)) As Boolean
        Dim thereIsNoProblem As Boolean = True      'Assume to start
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
        Dim arrUSPs() As IUnitStackPipe = mp.UnitsStacksPipes_

        For Each usp As IUnitStackPipe In arrUSPs
            If usp.IsMonMethodDefined_(MonMethodCategory.MassFlowRate, firstDateInQuarter, lastDateInQuarter) Then

                Dim ListOfFuelsProcessed As String = ""

                For Each msd As MonitoringSystemData In usp.MonitoringSystemData
                    ' Wrapping the code in dashes keeps one fuel code from matching inside
                    ' another. After PNG the list is "-PNG-", so a search for "-NG-" finds
                    ' nothing, while a second PNG system finds "-PNG-" and is skipped.
                    Dim FuelCodeFilter As String = "-" & msd.FuelCode_ & "-"

                    If msd.IsGasFlowSystem_ Then
                        ' The system is active in the quarter when it begins on or before the
                        ' quarter's last hour and ends on or after its first. A system outside the
                        ' quarter does not add its fuel to the list, so a later overlapping system
                        ' for the same fuel is still processed.
                        If msd.BeginDateHour_ <= lastDateInQuarter AndAlso msd.EndDateHour_ >= firstDateInQuarter AndAlso ListOfFuelsProcessed.IndexOf(FuelCodeFilter) < 0 Then
                            ' And, unlike AndAlso, evaluates both sides, so later fuels are still
                            ' prepared after an earlier fuel fails.
                            thereIsNoProblem = thereIsNoProblem And PrepareDataStep1_OneGas(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, msd.FuelCode_, coverLetterAutoRemarks)
                            ListOfFuelsProcessed = ListOfFuelsProcessed & FuelCodeFilter
                        End If 'msd.BeginDateHour_ <= lastDateInQuarter AndAlso msd.EndDateHour_ >= firstDateInQuarter
                    End If 'If msd.IsGasFlowSystem_
                Next msd
            End If 'If usp.IsMonMethodDefined_(MonMethodCategory.MassFlowRate
        Next usp

        Return thereIsNoProblem
    End Function

    ''' <summary>
    ''' Prepares the Step 1 report series for one fuel. Both setups run even if the first fails, so
    ''' all missing-data messages are raised. The series are built only when both setups succeed. Op
    ''' time is prepared first because every later helper takes reportKD.dpaTime to know which hours
    ''' to fill.
    ''' </summary>
    Private Shared Function PrepareDataStep1_OneGas(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal fuelCode As String, ByVal coverLetterAutoRemarks As ICollection(Of String)) As Boolean
        Dim thereIsNoProblem As Boolean = True          'Assume to start
        Dim rawKD As RawKeysAndDPAs = New RawKeysAndDPAs()

        Dim reportKD As ReportKeysAndDPAs = New ReportKeysAndDPAs()

        'Step 1 - Setup of raw key data is for <<1 Quarter>>
        thereIsNoProblem = thereIsNoProblem And rawKD.Setup(mp, usp, fuelCode, firstDateInQuarter, rawHourlyData, False, False)

        'Step 1.5 - Setup of report key data
        thereIsNoProblem = thereIsNoProblem And reportKD.Setup(mp, usp, fuelCode, firstDateInQuarter, reportHourlyData, KDStep.Step1_PreMDS)


        'See if there is any data in the raw data for Op Time
        Dim fuelIsUsedInThisQuarter As Boolean

        ' If either setup failed, nothing is prepared and nothing is saved for this fuel.
        If thereIsNoProblem Then
            'Step 2 - Prepare Op Time 
            thereIsNoProblem = thereIsNoProblem And
                               AppendixDCommon.Prepare1OpTime(usp,
                                                              fuelCode,
                                                              reportKD.dpaUnitTime,
                                                              rawKD.dpaTime,
                                                              reportKD.keyTime,
                                                              reportKD.dpaTime,
                                                              fuelIsUsedInThisQuarter)

            ' fuelIsUsedInThisQuarter starts False, and only the Prepare1OpTime call can change
            ' it. When it stays False, only the op-time series is produced.
            If fuelIsUsedInThisQuarter Then
                'Step 3 - Prepare MID
                thereIsNoProblem = thereIsNoProblem And AppendixDCommon.Prepare1MID(rawKD.dpaMID, reportKD.keyMID, reportKD.dpaMID)

                'Step 4 - Prepare Fd-factor
                thereIsNoProblem = thereIsNoProblem And AppendixDCommon.Prepare1FFactor(fuelCode, reportKD.dpaTime, rawKD.dpaFdFactor, reportKD.keyFdFactor, reportKD.dpaFdFactor, "d"c, cFdFactorGas)

                'Step 5 - Prepare Fc-factor
                thereIsNoProblem = thereIsNoProblem And AppendixDCommon.Prepare1FFactor(fuelCode, reportKD.dpaTime, rawKD.dpaFcFactor, reportKD.keyFcFactor, reportKD.dpaFcFactor, "c"c, DetermineDefaultFcFactor(fuelCode))

                'Step 6 - Prepare GCV
                thereIsNoProblem = thereIsNoProblem And AppendixDCommon.Prepare1GCV(fuelCode, reportKD.dpaTime, rawKD.dpaGCV, rawKD.dpaGCVCode, reportKD.keyGCV, reportKD.dpaGCV, reportKD.keyGCVCode, reportKD.dpaGCVCode, DetermineDefaultGCV(fuelCode))

                'Step 7 - Prepare fuel flow
                thereIsNoProblem = thereIsNoProblem And AppendixDCommon.Prepare1FlowRate(usp, fuelCode, False, reportKD.dpaTime, rawKD.dpaGasFlowRate, reportKD.keyGasFlowRate, reportKD.dpaGasFlowRate, reportKD.keyGasFlowCode, reportKD.dpaGasFlowCode, reportKD.dpaMID, reportKD.dpaDefaultMinGasFlow, coverLetterAutoRemarks)
            End If 'fuelIsUsedInThisQuarter
            ' Called even when later preparation steps failed, as long as both setups passed. It
            ' stores op time always and the other series only when the fuel was used.
            reportKD.SaveNewReportDPAs(fuelIsUsedInThisQuarter)
        End If 'thereIsNoProblem

        Return thereIsNoProblem
    End Function

    ''' <summary>
    ''' Maps PNG and NNG to 1040, PRP to 1190, and BUT and every other code to 1250.
    ''' </summary>
    Private Shared Function DetermineDefaultFcFactor(ByVal fuelCode As String) As Decimal
        Select Case fuelCode
            Case "PNG", "NNG"
                Return cFcFactorNaturalGas
            Case "PRP"
                Return cFcFactorPropane
            Case "BUT"
                Return cFcFactorButane
            Case Else
                Return cFcFactorOtherGas
        End Select
    End Function

    ''' <summary>
    ''' Maps PNG, NNG and LFG to 110000, BUT and RFG to 150000, and PRP and every other code to
    ''' 210000.
    ''' </summary>
    Private Shared Function DetermineDefaultGCV(ByVal fuelCode As String) As Decimal
        Select Case fuelCode
            Case "PNG", "NNG"
                Return cGCV_NaturalGas
            Case "LFG"
                Return cGCV_LandfillGas
            Case "BUT"
                Return cGCV_Butane
            Case "RFG"
                Return cGCV_RefineryGas
            Case "PRP"
                Return cGCV_Propane
            Case Else
                Return cGCV_Other
        End Select
    End Function
#End Region

#Region " Prepare data for Step 2 (MDS) "
    ''' <summary>
    ''' Step 2 entry point. It uses the same unit, fuel and quarter-overlap selection as Step 1, but
    ''' reads only report data plus history for substitution. An IndexOf of -1 here is the same test
    ''' as "&lt; 0" in the other steps.
    ''' </summary>
    Public Shared Function PrepareDataStep2(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal history As HistoryData) As Boolean
        Dim thereIsNoProblem As Boolean = True      'Assume to start
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
        Dim arrUSPs() As IUnitStackPipe = mp.UnitsStacksPipes_

        For Each usp As IUnitStackPipe In arrUSPs
            If usp.IsMonMethodDefined_(MonMethodCategory.MassFlowRate, firstDateInQuarter, lastDateInQuarter) Then
                Dim ListOfFuelsProcessed As String = ""

                For Each msd As MonitoringSystemData In usp.MonitoringSystemData
                    Dim FuelCodeFilter As String = "-" & msd.FuelCode_ & "-"

                    If msd.IsGasFlowSystem_ Then
                        If msd.BeginDateHour_ <= lastDateInQuarter AndAlso msd.EndDateHour_ >= firstDateInQuarter AndAlso ListOfFuelsProcessed.IndexOf(FuelCodeFilter) = -1 Then
                            thereIsNoProblem = thereIsNoProblem And PrepareDataStep2_OneGas(mp, usp, firstDateInQuarter, reportHourlyData, msd.FuelCode_, history)
                            ListOfFuelsProcessed = ListOfFuelsProcessed & FuelCodeFilter
                        End If 'msd.BeginDateHour_ <= lastDateInQuarter AndAlso msd.EndDateHour_ >= firstDateInQuarter
                    End If 'If msd.IsGasFlowSystem_
                Next msd
            End If 'If usp.IsMonMethodDefined_(MonMethodCategory.MassFlowRate
        Next usp
        Return thereIsNoProblem
    End Function

    ''' <summary>
    ''' Loads the series saved by Step 1, substitutes missing flow starting from the first measured
    ''' hour, computes heat input rate, and saves it. A failed setup returns False at once. A fuel
    ''' with no nonzero op-time hour returns True and saves nothing.
    ''' </summary>
    Private Shared Function PrepareDataStep2_OneGas(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal fuelCode As String, ByVal history As HistoryData) As Boolean
        Dim thereIsNoProblem As Boolean = True          'Assume to start
        Dim reportKD As ReportKeysAndDPAs = New ReportKeysAndDPAs()

        'Step 1 - Setup of report key data
        thereIsNoProblem = thereIsNoProblem And reportKD.Setup(mp, usp, fuelCode, firstDateInQuarter, reportHourlyData, KDStep.Step2_MDS)
        If Not thereIsNoProblem Then
            Return False
        End If 'Not thereIsNoProblem

        'See if there is any data in the raw data for Op Time
        Dim fuelIsUsedInThisQuarter As Boolean
        ' Stays at its default unless some hour has flow code 1.
        Dim firstHourOfFuelInQuarter As Date

        'If there is no fuel flow in this quarter then there cannot be any MDS data
        If Not reportKD.dpaTime.IsAnyValueNonZero Then
            'if no data exists, then skip to the next fuel
            Return thereIsNoProblem
        End If 'reportKD.dpaTime.IsAnyValueNonZero

        'Find the first hour of the quarter for data validation
        For i As Integer = 0 To reportKD.dpaGasFlowCode.Count - 1
            ' A null flow code reads as 0 through ValueOrZero, so only hours explicitly coded 1
            ' count. With codes 0, 0, 1 the first fuel hour is the timestamp of index 2.
            Dim gasFlowCode As Decimal = reportKD.dpaGasFlowCode.GetValue_Decimal(i).ValueOrZero

            If gasFlowCode = 1 Then
                fuelIsUsedInThisQuarter = True
                firstHourOfFuelInQuarter = reportKD.dpaGasFlowCode.TimestampForIndex(i)
                Exit For
            End If 'gasFlowCode = 1
        Next

        ' With no hour coded 1, substitution is skipped, but heat input rate is still computed
        ' from whatever flow values exist.
        If fuelIsUsedInThisQuarter Then
            'Needs to first find the MDP start date from quarter earlier value for fuel flow
            Dim MDPStartDateList As MDPStartDateList = usp.MDPStartDates_.Fuel(fuelCode, False)

            'Get the earliest quarter
            Dim EarliestMDPstartDate As Date = MDPStartDateList.EarliestDate

            'Data validation, need to verify only one quarter earlier
            If MDPStartDateList.Count <> 1 Then
                ' When there is not exactly one MDP start date, the error marks the fuel as
                ' failed, but substitution still runs using EarliestDate.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0181", "Software is not prepared to handle multiple MDP start dates. May not substitute missing gas flow data correctly.", "Fuel=" & fuelCode)
                thereIsNoProblem = False
            End If

            'Step 2 - Substitute flow rate
            thereIsNoProblem = thereIsNoProblem And AppendixDCommon.SubstituteData(reportKD.dpaTime, reportKD.dpaGasFlowRate, reportKD.dpaGasFlowCode, reportHourlyData, mp, usp, fuelCode, history, EarliestMDPstartDate, firstHourOfFuelInQuarter)
        End If 'fuelIsUsedInThisQuarter

        'Calculate Heat input rate
        thereIsNoProblem = thereIsNoProblem And Prepare2HIRate(mp, usp, fuelCode, reportKD)

        ' Runs whenever setup passed and op time had a nonzero hour, even if substitution or heat
        ' input failed. In Step 2 it stores only the heat input rate and its formula ID.
        reportKD.SaveNewReportDPAs(True)

        Return thereIsNoProblem
    End Function

    ''' <summary>
    ''' Computes hourly heat input rate as flow times GCV divided by 1,000,000, rounded to one
    ''' decimal. It fills only hours where op time is above zero. For the formula ID it looks up
    ''' HeatInputRateFromFuelFlow first and falls back to HeatInputFlow.
    ''' </summary>
    Private Shared Function Prepare2HIRate(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal fuelCode As String, ByVal reportKD As ReportKeysAndDPAs) As Boolean
        Dim thereIsNoProblem As Boolean = True          'Assume to start

        'Flag to indicate first time trying to find formula
        Dim alreadyGenerateErrorMessage As Boolean = False

        ' Indexes are shared across dpaHIRate, dpaTime, dpaGasFlowRate and dpaGCV, so these series
        ' must cover the same hours from the same begin date.
        With reportKD
            'Create entities as needed
            .dpaHIRate = New DPANumeric(Of TermiteDecimal)("BEM-0182", reportKD.dpaTime.BeginDate, reportKD.keyHIRate)
            .dpaHIRate.RoundingDigits = 1
            .dpaHIRateFormulaID = New DPA(Of String)("BEM-0183", reportKD.dpaTime.BeginDate, reportKD.keyHIRateFormulaID)

            'Loop through hours
            For index As Integer = 0 To .dpaHIRate.Count - 1
                ' Uses the default property IsFuelUsageHour, so hours with zero op time are left
                ' unset in both output series.
                If reportKD(index) Then
                    Dim d As Date = .dpaTime.TimestampForIndex(index)

                    'First test to see if there is a formula defined using D-6
                    Dim formulaD6 As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.HeatInputRateFromFuelFlow, d)
                    'If not then use F-20
                    If formulaD6 Is Nothing Then
                        ' Both lookups use the hour's timestamp, so the formula can change within
                        ' the quarter.
                        formulaD6 = usp.FindFormula_(EquationCodeType.HeatInputFlow, d)
                    End If 'formulaD6 Is Nothing
                    'If none then raise an error.
                    If formulaD6 Is Nothing AndAlso Not alreadyGenerateErrorMessage Then
                        ' Only the first hour with no formula raises the message. The heat input
                        ' is still computed for that hour, but no formula ID is recorded.
                        MessageRaising.RaiseMessage(SeverityLevel.ErrorSevere, "BEM-0184", String.Format("Software is using equation D-6 or F-20 to calculate {0} heat input rate, but the equation is not defined in the monitoring plan for {1}.", fuelCode, d), "Key=" & reportKD.keyHIRate, "There may be more hours with this same problem, but only one error message will be generated.")
                        'No horse with which to pull the carriage.
                        'Thereby no carriage to speed down the road.
                        thereIsNoProblem = False
                        alreadyGenerateErrorMessage = True
                    End If

                    'Calculate heat input
                    Dim usageRate As Decimal = .dpaGasFlowRate.GetValue_Decimal(index).ValueOrZero  'Mcf/hr
                    Dim gcv As Decimal = .dpaGCV.GetValue_Decimal(index).ValueOrZero                'Btu/scf
                    ' Null flow or GCV reads as zero and gives 0. For example, 1234 times 1030
                    ' divided by 1,000,000 is 1.27102, which RoundAllValues later turns into 1.3.
                    Dim hiRate As TermiteDecimal = usageRate * gcv / 1000000            'MMBtu/hr

                    'Save to entity
                    .dpaHIRate.SetValue(index, hiRate)
                    If formulaD6 IsNot Nothing Then
                        .dpaHIRateFormulaID.SetValue(index, formulaD6.FormulaID)
                    End If 'formulaD6 IsNot Nothing
                End If
            Next index

            'Round values to 1 decimal place
            .dpaHIRate.RoundAllValues()
        End With

        Return thereIsNoProblem
    End Function
#End Region

#Region " Prepare data for Step 3 (App. D SO2) "
    ''' <summary>
    ''' Step 3 entry point. It uses the same selection as Step 1, but keys on the sulfur dioxide
    ''' monitoring method instead of mass flow rate.
    ''' </summary>
    Public Shared Function PrepareDataStep3(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
        Dim thereIsNoProblem As Boolean = True      'Assume to start
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
        Dim arrUSPs() As IUnitStackPipe = mp.UnitsStacksPipes_

        For Each usp As IUnitStackPipe In arrUSPs
            If usp.IsMonMethodDefined_(MonMethodCategory.SulfurDioxide, firstDateInQuarter, lastDateInQuarter) Then
                Dim ListOfFuelsProcessed As String = ""

                For Each msd As MonitoringSystemData In usp.MonitoringSystemData
                    Dim FuelCodeFilter As String = "-" & msd.FuelCode_ & "-"

                    If msd.IsGasFlowSystem_ Then
                        If msd.BeginDateHour_ <= lastDateInQuarter AndAlso msd.EndDateHour_ >= firstDateInQuarter AndAlso ListOfFuelsProcessed.IndexOf(FuelCodeFilter) < 0 Then
                            thereIsNoProblem = thereIsNoProblem And PrepareDataStep3_OneGas(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, msd.FuelCode_)
                            ListOfFuelsProcessed = ListOfFuelsProcessed & FuelCodeFilter
                        End If 'msd.BeginDateHour_ <= lastDateInQuarter AndAlso msd.EndDateHour_ >= firstDateInQuarter
                    End If 'If msd.IsGasFlowSystem_
                Next msd
            End If 'If usp.IsMonMethodDefined_(MonMethodCategory.SulfurDioxide
        Next usp
        Return thereIsNoProblem
    End Function

    ''' <summary>
    ''' Chooses the SO2 method from the monitoring systems for this fuel, then loads raw and report
    ''' data. It copies the raw default rate and/or sulfur content into report series and computes
    ''' the hourly SO2 mass rate. When both methods are flagged, the default-rate routine runs first
    ''' and the sulfur-content routine then writes over the same mass-rate entries for hours where
    ''' D-4 is found.
    ''' </summary>
    Private Shared Function PrepareDataStep3_OneGas(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByVal fuelCode As String) As Boolean
        Dim thereIsNoProblem As Boolean = True          'Assume to start
        Dim rawKD As RawKeysAndDPAs = New RawKeysAndDPAs()

        Dim reportKD As ReportKeysAndDPAs = New ReportKeysAndDPAs()
        Dim usedSO2DefaultRate As Boolean
        Dim usedSulfurContent As Boolean

        ' Every system with this fuel code is checked, not only gas flow systems, and one system
        ' setting a flag is enough.
        For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            If msd.FuelCode_ = fuelCode Then
                usedSulfurContent = usedSulfurContent OrElse msd.UseFormulaD4_
                usedSO2DefaultRate = usedSO2DefaultRate OrElse msd.UseFormulaD5_
            End If
        Next msd

        ' Without either method there is nothing to compute, so the fuel fails before any setup or
        ' save.
        If Not usedSO2DefaultRate AndAlso Not usedSulfurContent Then
            MessageRaising.RaiseMessage(SeverityLevel.ErrorSevere, "BEM-0268", String.Format("Must use Formula D-4 or D-5 to determine Appendix D SO2 emissions from {0}, but neither formula is indicated.", fuelCode), "Unit=" & usp.ID_, "BreezeHourly configuration is missing sulfur records.")
            Return False
        End If

        'Step 1 - Setup of raw key data is for <<1 Quarter>>
        thereIsNoProblem = thereIsNoProblem And rawKD.Setup(mp, usp, fuelCode, firstDateInQuarter, rawHourlyData, usedSO2DefaultRate, usedSulfurContent)

        'Step 2 - Setup of report key data
        thereIsNoProblem = thereIsNoProblem And reportKD.Setup(mp, usp, fuelCode, firstDateInQuarter, reportHourlyData, KDStep.Step3_AppendixDSO2)

        ' If either setup failed, nothing is prepared or saved for SO2 for this fuel.
        If Not thereIsNoProblem Then
            Return False
        End If 'Not thereIsNoProblem


        'See if there is any data in the raw data for Op Time
        Dim fuelIsUsedInThisQuarter As Boolean = reportKD.dpaTime.IsAnyValueNonZero

        ' An unused fuel needs no SO2 data and returns success without saving anything.
        If Not fuelIsUsedInThisQuarter Then
            'No fuel, no SO2 needed
            Return thereIsNoProblem
        End If 'Not fuelIsUsedInThisQuarter

        If usedSO2DefaultRate Then
            ' The raw default rate is stored under the report key and rounded to five decimals.
            ' The mass-rate routine reads it per hour.
            reportKD.dpaSO2DefaultRate = rawKD.dpaSO2DefaultRate.Clone(reportKD.keySO2DefaultRate)
            reportKD.dpaSO2DefaultRate.RoundingDigits = 5
            reportKD.dpaSO2DefaultRate.RoundAllValues()

            thereIsNoProblem = thereIsNoProblem And PrepareSO2MassEmissionRateUsingSO2DefaultRate(reportKD, usp, fuelCode)
        End If

        If usedSulfurContent Then
            ' Sulfur content is rounded to one decimal before it is used. Its source-code series
            ' is taken under the report key without rounding.
            reportKD.dpaSulfurContent = rawKD.dpaSulfurContent.Clone(reportKD.keySulfurContent)
            reportKD.dpaSulfurContent.RoundingDigits = 1
            reportKD.dpaSulfurContent.RoundAllValues()

            reportKD.dpaSulfurContentSOD = rawKD.dpaSulfurContentSOD.Clone(reportKD.keySulfurContentSOD)

            thereIsNoProblem = thereIsNoProblem And PrepareSO2MassEmissionRateUsingSulfurContent(reportKD, usp, fuelCode)
        End If

        'Save data
        reportKD.SaveNewReportDPAs(fuelIsUsedInThisQuarter)

        Return thereIsNoProblem
    End Function

    ''' <summary>
    ''' Computes SO2 mass rate as default rate times the heat input rate saved by Step 2, for
    ''' example 0.0010 times 250.0 gives 0.25. It records the D-5 formula ID per hour and, when
    ''' required, the D-1h formula ID for the default rate. It returns False when a formula is
    ''' missing or when any fuel hour lacks a default rate.
    ''' </summary>
    Private Shared Function PrepareSO2MassEmissionRateUsingSO2DefaultRate(ByVal reportKD As ReportKeysAndDPAs, ByVal usp As IUnitStackPipe, ByVal fuelCode As String) As Boolean
        Dim thereIsNoProblem As Boolean = True          'Assume to start

        'Flag to indicate first time trying to find formula
        Dim alreadyGeneratedMissingFormulaD5ErrorMessage As Boolean = False
        Dim alreadyGeneratedMissingFormulaD1hErrorMessage As Boolean = False

        'With MassRate
        With reportKD
            ' Output series are created only when absent, so a series already made by the other
            ' SO2 routine in the same call is reused.
            If .dpaSO2DefaultRateFormulaID Is Nothing Then
                .dpaSO2DefaultRateFormulaID = New DPA(Of String)("BEM-0986", reportKD.dpaTime.BeginDate, reportKD.keySO2DefaultRateFormulaID)
            End If

            If .dpaSO2MassRate Is Nothing Then
                .dpaSO2MassRate = New DPANumeric(Of TermiteDecimal)("BEM-0269", reportKD.dpaTime.BeginDate, reportKD.keySO2MassRate)
                .dpaSO2MassRate.RoundingDigits = 5
            End If

            If .dpaSO2MassRateFormulaID Is Nothing Then
                .dpaSO2MassRateFormulaID = New DPA(Of String)("BEM-0270", reportKD.dpaTime.BeginDate, reportKD.keySO2MassRateFormulaID)
            End If

            ' Counts fuel hours where the default rate is null or zero, and d1 keeps the first
            ' such timestamp for the warning.
            Dim countOfMissingSO2DefaultRateHours As Integer
            Dim d1 As Date

            'Loop through hours
            For index As Integer = 0 To reportKD.dpaSO2MassRate.Count - 1
                If reportKD(index) Then

                    'First test to see if there is a formula defined using Formula D-5
                    Dim formulaD5 As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.EmissionRateDefault, reportKD.dpaTime.TimestampForIndex(index))
                    'If none then raise an error.
                    If formulaD5 Is Nothing AndAlso usp.FindFormula_(EquationCodeType.EmissionRateMolWtRICH, reportKD.dpaTime.TimestampForIndex(index)) Is Nothing AndAlso Not alreadyGeneratedMissingFormulaD5ErrorMessage Then
                        ' This message is raised only when neither D-5 nor D-4 is defined for the
                        ' hour, and only once per call. An hour with D-4 but no D-5 is skipped
                        ' here without a message.
                        MessageRaising.RaiseMessage(SeverityLevel.ErrorSevere, "BEM-0271",
                                                    String.Format("Software is using equation D-5 to calculate {0} SO2 mass emission rate, but D-5 is not defined in the monitoring plan for {1}.", fuelCode, reportKD.dpaTime.TimestampForIndex(index)),
                                                    "Key=" & reportKD.keySO2MassRate, "There may be more hours with this same problem, but only one error message will be generated.")
                        'No horse with which to pull the carriage.
                        'Thereby no carriage to speed down the road.
                        thereIsNoProblem = False
                        alreadyGeneratedMissingFormulaD5ErrorMessage = True
                    End If

                    If formulaD5 IsNot Nothing Then
                        'Fetch the default SO2 rate and heat input
                        Dim SO2DefaultRate As TermiteDecimal = reportKD.dpaSO2DefaultRate.GetValue_Decimal(index)
                        Dim hiRate As TermiteDecimal = reportKD.dpaHIRate.GetValue_Decimal(index)

                        'Calculate the value
                        Dim massRate As TermiteDecimal = SO2DefaultRate * hiRate

                        'Save data
                        reportKD.dpaSO2MassRate.SetValue(index, massRate)
                        reportKD.dpaSO2MassRateFormulaID.SetValue(index, formulaD5.FormulaID)

                        'Count the number of times the default SO2 rate was missing
                        If SO2DefaultRate.IsNullOrZero Then
                            countOfMissingSO2DefaultRateHours += 1

                            ' Only the first missing hour sets d1, so the warning names the
                            ' earliest occurrence.
                            If countOfMissingSO2DefaultRateHours = 1 Then
                                d1 = reportKD.dpaTime.TimestampForIndex(index)
                            End If 'countOfMissingSO2DefaultRateHours = 1
                        End If 'SO2DefaultRate.IsNullOrZero

                        'if SO2DefaultRate is 0.0006 then do NOT calculate formula ID
                        If fuelCode <> "PNG" OrElse (Not SO2DefaultRate.IsNullOrZero AndAlso SO2DefaultRate.GetValueOrDefault <> 0.0006) Then
                            'Retrieve formula D-1h
                            Dim formulaD1h As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.EmissionRateDefaultNaturalGasSO2, reportKD.dpaTime.TimestampForIndex(index))
                            'If none then raise an error.
                            If formulaD1h Is Nothing Then
                                ' The missing-D-1h message is raised once per call, but every
                                ' affected hour is still left without a default-rate formula ID.
                                If Not alreadyGeneratedMissingFormulaD1hErrorMessage Then
                                    MessageRaising.RaiseMessage(SeverityLevel.ErrorSevere, "BEM-0987",
                                                                String.Format("The monitoring plan indicates that the SO2 default rate for fuel '{0}' is calculated using equation D-1h, but D-1h is not defined in the monitoring plan for {1}.", fuelCode, reportKD.dpaTime.TimestampForIndex(index)),
                                                                "Key=" & reportKD.keySO2MassRate, "There may be more hours with this same problem, but only one error message will be generated.")
                                    'No horse with which to pull the carriage.
                                    'Thereby no carriage to speed down the road.
                                    thereIsNoProblem = False
                                    alreadyGeneratedMissingFormulaD1hErrorMessage = True
                                End If

                            Else
                                reportKD.dpaSO2DefaultRateFormulaID.SetValue(index, formulaD1h.FormulaID)
                            End If 'formulaD1h Is Nothing
                        End If 'fuelCode <> "PNG" OrElse (Not SO2DefaultRate.IsNullOrZero AndAlso SO2DefaultRate.GetValueOrDefault <> 0.0006)

                    End If 'formulaD5 IsNot Nothing
                End If
            Next index

            'Round values to 5 decimal places
            .dpaSO2MassRate.RoundAllValues()

            ' Missing default-rate hours make the fuel fail after the mass rates are stored, so
            ' the computed values are still saved.
            If countOfMissingSO2DefaultRateHours > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0272",
                                            String.Format("{0} SO2 default emission rate data is missing for {1} hours. First occurrence at {2}. {3}", fuelCode, countOfMissingSO2DefaultRateHours, d1, "See Table D-6 in 40CFR75 Appendix D for instructions on how to substitute missing gas sulfur content."),
                                            "Key=" & reportKD.keySO2DefaultRate)
                thereIsNoProblem = False
            End If

        End With
        Return thereIsNoProblem
    End Function

    ''' <summary>
    ''' Computes SO2 mass rate as 0.0002857142857142857142857143 times flow times sulfur content,
    ''' rounded to five decimals. For example, flow 1000 and sulfur 0.5 give 0.142857…, stored as
    ''' 0.14286. It records the D-4 formula ID and counts zero, missing and unsourced sulfur hours
    ''' for the closing messages.
    ''' </summary>
    Private Shared Function PrepareSO2MassEmissionRateUsingSulfurContent(ByVal reportKD As ReportKeysAndDPAs, ByVal usp As IUnitStackPipe, ByVal fuelCode As String) As Boolean
        Dim thereIsNoProblem As Boolean = True          'Assume to start

        'Flag to indicate first time trying to find formula
        Dim alreadyGeneratedMissingFormulaD4ErrorMessage As Boolean = False

        'With MassRate
        With reportKD
            ' Output series are created only when absent, so in a call where the default-rate
            ' routine ran first, its series are reused and overwritten hour by hour.
            If .dpaSO2MassRate Is Nothing Then
                .dpaSO2MassRate = New DPANumeric(Of TermiteDecimal)("BEM-0273", reportKD.dpaTime.BeginDate, reportKD.keySO2MassRate)
                .dpaSO2MassRate.RoundingDigits = 5
            End If

            If .dpaSO2MassRateFormulaID Is Nothing Then
                .dpaSO2MassRateFormulaID = New DPA(Of String)("BEM-0274", reportKD.dpaTime.BeginDate, reportKD.keySO2MassRateFormulaID)
            End If

            'Set up counters for missing sulfur data
            Dim countOfZeroSulfurHours As Integer
            ' d1 marks the first hour with null sulfur content, and d2 marks the first hour with a
            ' null sulfur source code.
            Dim countOfMissingSulfurHours As Integer
            Dim d1 As Date
            Dim countOfMissingSulfurContentSODHours As Integer
            Dim d2 As Date

            'Loop through hours
            For index As Integer = 0 To .dpaSO2MassRate.Count - 1
                ' Only hours with op time above zero are examined.
                If reportKD(index) Then
                    'First test to see if there is a formula defined using D-4
                    Dim formulaD4 As MonitoringFormulaData = usp.FindFormula_(EquationCodeType.EmissionRateMolWtRICH, reportKD.dpaTime.TimestampForIndex(index))
                    'If none then raise an error.
                    If formulaD4 Is Nothing AndAlso usp.FindFormula_(EquationCodeType.EmissionRateDefault, reportKD.dpaTime.TimestampForIndex(index)) Is Nothing AndAlso Not alreadyGeneratedMissingFormulaD4ErrorMessage Then
                        ' This message is raised only when neither D-4 nor D-5 is defined for the
                        ' hour, and only once. An hour with D-5 but no D-4 gets no sulfur-based
                        ' value.
                        MessageRaising.RaiseMessage(SeverityLevel.ErrorSevere, "BEM-0275",
                                                    String.Format("Software is using equation D-4 to calculate {0} SO2 mass emission rate, but D-4 is not defined in the monitoring plan for {1}.", fuelCode, reportKD.dpaTime.TimestampForIndex(index)),
                                                    "Key=" & reportKD.keySO2MassRate, "There may be more hours with this same problem, but only one error message will be generated.")
                        'No horse with which to pull the carriage.
                        'Thereby no carriage to speed down the road.
                        thereIsNoProblem = False
                        alreadyGeneratedMissingFormulaD4ErrorMessage = True
                    End If

                    If formulaD4 IsNot Nothing Then
                        'Fetch the flow rate and sulfur content values
                        Dim usageRate As TermiteDecimal = reportKD.dpaGasFlowRate.GetValue_Decimal(index)
                        Dim sulfurContent As TermiteDecimal = reportKD.dpaSulfurContent.GetValue_Decimal(index)

                        'EDR 11360 - if sulfur content is 0.0, then change it to 0.1
                        If Not sulfurContent.IsNull AndAlso sulfurContent.Value = 0D Then
                            sulfurContent = 0.1D
                            reportKD.dpaSulfurContent.SetValue(index, sulfurContent)
                            countOfZeroSulfurHours += 1
                        End If

                        'Calculate SO2 mass emission rate
                        Dim massRate As TermiteDecimal = 0.0002857142857142857142857143D * usageRate * sulfurContent

                        'Save data
                        reportKD.dpaSO2MassRate.SetValue(index, massRate)
                        reportKD.dpaSO2MassRateFormulaID.SetValue(index, formulaD4.FormulaID)

                        'Count the number of times Sulfur Content was missing
                        If sulfurContent.IsNull Then
                            ' A null sulfur content still goes into the product and is stored, so
                            ' this count is the only signal of the gap.
                            countOfMissingSulfurHours += 1

                            If countOfMissingSulfurHours = 1 Then
                                d1 = reportKD.dpaTime.TimestampForIndex(index)
                            End If 'countOfMissingSulfurHours = 1
                        End If 'sulfurContent.IsNull

                        'Sulfur Content SOD could be null when the record has not been edited.
                        If reportKD.dpaSulfurContentSOD.GetValue_Decimal(index).IsNull Then
                            countOfMissingSulfurContentSODHours += 1

                            If countOfMissingSulfurContentSODHours = 1 Then
                                d2 = reportKD.dpaTime.TimestampForIndex(index)
                            End If 'countOfMissingSulfurContentSODHours = 1
                        End If 'reportKD.dpaSulfurContentSOD(index)
                    End If 'formulaD4 IsNot Nothing
                End If
            Next index

            'Round values to 5 decimal places
            .dpaSO2MassRate.RoundAllValues()

            ' Zero-sulfur hours produce an informational message only and do not change the
            ' result.
            If countOfZeroSulfurHours > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Info,
                                            "BEM-0276",
                                            String.Format("Gas {0} sulfur content data is 0.0 gr/hscf for {1} hours; software will report 0.1 gr/hscf for these hours.", fuelCode, countOfZeroSulfurHours),
                                            "Key=" & reportKD.keySulfurContent)
            End If

            ' Missing sulfur content or missing source codes turn the result to False after all
            ' hours have been written.
            If countOfMissingSulfurHours > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0277",
                                            String.Format("{0} sulfur content data is missing for {1} hours. First occurrence at {2}. {3}", fuelCode, countOfMissingSulfurHours, d1, "See Table D-6 in 40CFR75 Appendix D for instructions on how to substitute missing gas sulfur content."),
                                            "Key=" & reportKD.keySulfurContent)
                thereIsNoProblem = False
            End If

            If countOfMissingSulfurContentSODHours > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0278",
                                            String.Format("{0} sulfur content SOD code is missing for {1} hours. First occurrence at {2}.", fuelCode, countOfMissingSulfurContentSODHours, d2),
                                            "Key=" & reportKD.keySulfurContentSOD)
                thereIsNoProblem = False
            End If
        End With
        Return thereIsNoProblem
    End Function
#End Region

#Region " House keeping structures "
    ''' <summary>
    ''' Holds the keys and series for one fuel's raw hourly data. Each key is assembled from the
    ''' ORIS code, unit ID, parameter and fuel code, and a series is Nothing when the raw dictionary
    ''' has no such key.
    ''' </summary>
    Private Class RawKeysAndDPAs
        Public keyTime As String
        Public keyMID As String
        Public keyGasFlowRate As String
        Public keyUncertifiedGasFlowRate As String
        Public keyGCV As String
        Public keyGCVCode As String
        Public keyFdFactor As String
        Public keyFcFactor As String
        Public dpaTime As IDPANumeric
        Public dpaMID As IDPA
        Public dpaGasFlowRate As IDPANumeric
        Public dpaUncertifiedGasFlowRate As IDPANumeric
        Public dpaGCV As IDPANumeric
        Public dpaGCVCode As IDPANumeric
        Public dpaFdFactor As IDPANumeric
        Public dpaFcFactor As IDPANumeric
        Public keySO2DefaultRate As String
        Public keySulfurContent As String
        Public keySulfurContentSOD As String
        Public dpaSO2DefaultRate As IDPANumeric
        Public dpaSulfurContent As IDPANumeric
        Public dpaSulfurContentSOD As IDPANumeric

        ''' <summary>
        ''' Looks up every raw series and raises one error for each required one that is absent. It
        ''' continues so that all absences are reported, then returns False if any was found. SO2
        ''' series are always looked up but are required only when the matching flag is passed.
        ''' </summary>
        Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal fuelCode As String, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal useDefaultSO2Rate As Boolean, ByVal useSulfurContent As Boolean) As Boolean
            Dim thereIsNoProblem As Boolean = True

            keyTime = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_Time, fuelCode)
            keyMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_MID, fuelCode)
            keyGasFlowRate = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_FlowVMC, fuelCode)
            keyUncertifiedGasFlowRate = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC, fuelCode)
            keyGCV = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_GCV, fuelCode)
            keyGCVCode = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_GCVSource, fuelCode)
            keyFdFactor = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_FdFactor, fuelCode)
            keyFcFactor = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_FcFactor, fuelCode)

            dpaTime = rawHourlyData.ItemOrNothing(keyTime)
            dpaMID = rawHourlyData.ItemOrNothing(keyMID)
            dpaGasFlowRate = rawHourlyData.ItemOrNothing(keyGasFlowRate)
            dpaUncertifiedGasFlowRate = rawHourlyData.ItemOrNothing(keyUncertifiedGasFlowRate)
            dpaGCV = rawHourlyData.ItemOrNothing(keyGCV)
            dpaGCVCode = rawHourlyData.ItemOrNothing(keyGCVCode)
            dpaFdFactor = rawHourlyData.ItemOrNothing(keyFdFactor)
            dpaFcFactor = rawHourlyData.ItemOrNothing(keyFcFactor)

            'Validate the data
            If dpaMID Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0162", "Gas MID data does not exist.", "Key=" & keyMID)
                thereIsNoProblem = False
            End If

            If dpaTime Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0163", "Gas op time data does not exist.", "Key=" & keyTime)
                thereIsNoProblem = False
            End If

            ' Either the certified or the uncertified flow series satisfies this check, but the
            ' message names only the certified key.
            If dpaGasFlowRate Is Nothing AndAlso dpaUncertifiedGasFlowRate Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0164", "Gas flow data does not exist.", "Key=" & keyGasFlowRate)
                thereIsNoProblem = False
            End If

            If dpaGCV Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0165", "Gas GCV data does not exist.", "Key=" & keyGCV)
                thereIsNoProblem = False
            End If

            If dpaGCVCode Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0166", "Gas GCV source code data does not exist.", "Key=" & keyGCVCode)
                thereIsNoProblem = False
            End If

            keySO2DefaultRate = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_SO2DefaultRate, fuelCode)
            keySulfurContent = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_Sulfur, fuelCode)
            keySulfurContentSOD = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_SulfurSource, fuelCode)

            dpaSO2DefaultRate = rawHourlyData.ItemOrNothing(keySO2DefaultRate)
            dpaSulfurContent = rawHourlyData.ItemOrNothing(keySulfurContent)
            dpaSulfurContentSOD = rawHourlyData.ItemOrNothing(keySulfurContentSOD)

            'Validate the data
            If useDefaultSO2Rate AndAlso dpaSO2DefaultRate Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0279", "Default SO2 emission rate data does not exist.", "Key=" & keySO2DefaultRate)
                thereIsNoProblem = False
            End If

            If useSulfurContent AndAlso dpaSulfurContent Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0280", "Sulfur content data does not exist.", "Key=" & keySulfurContent)
                thereIsNoProblem = False
            End If

            'Sulfur content analysis source
            If useSulfurContent AndAlso dpaSulfurContentSOD Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0281", "Sulfur source code data does not exist.", "Key=" & keySulfurContentSOD)
                thereIsNoProblem = False
            End If

            Return thereIsNoProblem
        End Function
    End Class

    ''' <summary>
    ''' Holds keys and series for one fuel in the report dictionary. Setup decides by step which
    ''' series must not yet exist and which are loaded from earlier steps. The preparing code
    ''' assigns new series to the public fields, and SaveNewReportDPAs adds them to the dictionary
    ''' that Setup remembered.
    ''' </summary>
    Friend Class ReportKeysAndDPAs
#Region "Fields and Properties"
        Public keyUnitTime As String
        Public keyTime As String
        Public keyMID As String
        Public keyGasFlowRate As String
        Public keyGasFlowCode As String
        Public keyGCV As String
        Public keyGCVCode As String
        Public keyFdFactor As String
        Public keyFcFactor As String
        Public keyHIRate As String
        Public keyHIRateFormulaID As String
        Public dpaUnitTime As IDPANumeric
        Public dpaTime As IDPANumeric
        Public dpaMID As IDPA
        Public dpaGasFlowRate As IDPANumeric
        Public dpaGasFlowCode As IDPANumeric
        Public dpaGCV As IDPANumeric
        Public dpaGCVCode As IDPANumeric
        Public dpaFdFactor As IDPANumeric
        Public dpaFcFactor As IDPANumeric
        Public dpaHIRate As IDPANumeric
        Public dpaHIRateFormulaID As IDPA

        'SO2 related keys and Dpa's
        Public keySO2DefaultRate As String
        Public keySO2DefaultRateFormulaID As String
        Public keySulfurContent As String
        Public keySulfurContentSOD As String
        Public keySO2MassRate As String
        Public keySO2MassRateFormulaID As String
        Public dpaSO2DefaultRate As IDPANumeric
        Public dpaSO2DefaultRateFormulaID As IDPA
        Public dpaSulfurContent As IDPANumeric
        Public dpaSulfurContentSOD As IDPANumeric
        Public dpaSO2MassRate As IDPANumeric
        Public dpaSO2MassRateFormulaID As IDPA

        'CO2 related keys and Dpa's
        Public keyCO2MassRate As String
        Public keyCO2MassRateFormulaID As String
        Public dpaCO2MassRate As IDPANumeric
        Public dpaCO2MassRateFormulaID As IDPA

        'Extra stuff
        Public dpaDefaultMinGasFlow As IDPANumeric

        ''' <summary>
        ''' mReportHourlyData and mStepNumber are set by Setup and read by SaveNewReportDPAs, so
        ''' Setup must run first.
        ''' </summary>
        Private mReportHourlyData As DPADictionary
        Private mStepNumber As KDStep

        ''' <summary>
        ''' True when the hour's op time is above zero; 0.25 gives True and 0 gives False. It is the
        ''' Default property, so callers write reportKD(index).
        ''' </summary>
        Public Default ReadOnly Property IsFuelUsageHour(ByVal index As Integer) As Boolean
            Get
                Return dpaTime.GetValue_Decimal(index).Value > 0D
            End Get
        End Property
#End Region

        ''' <summary>
        ''' The ordered comparisons below assume KDStep rises from Step1_PreMDS to Step2_MDS to
        ''' Step3_AppendixDSO2 to Step4_AppendixDCO2. Under that order, Step 2 loads the Step 1
        ''' series, later steps also load heat input rate, and Step 3 and beyond load the SO2
        ''' series.
        ''' </summary>
        Public Function Setup(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal fuelCode As String, ByVal firstDateInQuarter As Date, ByVal reportHourlyData As DPADictionary, ByVal stepNumber As KDStep) As Boolean
            Dim thereIsNoProblem As Boolean = True

            mReportHourlyData = reportHourlyData
            mStepNumber = stepNumber

            'Keys that may exist in the report data and may be used in all steps
            keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)

            keyTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_Time, fuelCode)
            keyMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_MID, fuelCode)
            keyGasFlowRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_FlowRate, fuelCode)
            keyGasFlowCode = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_FlowRateCode, fuelCode)
            keyGCV = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_GCV, fuelCode)
            keyGCVCode = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_GCVSampleCode, fuelCode)
            keyFdFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_FdFactor, fuelCode)
            keyFcFactor = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_FcFactor, fuelCode)
            keyHIRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_HIRate, fuelCode)
            keyHIRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Gas_HIRateFormulaID, fuelCode)

            'Prepare for missing minimum gas flow
            If stepNumber = KDStep.Step1_PreMDS Then
                ' Builds the per-hour minimum gas flow defaults for the quarter from the GFF
                ' monitoring defaults. Hours without a default stay unset, and Step 1 passes the
                ' result to Prepare1FlowRate.
                Dim defaultDPA As DPA(Of MonitoringDefaultData) = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter,
                                                                                                           DefaultParameterCodeType.GFF,
                                                                                                           fuelCode,
                                                                                                           Nothing,
                                                                                                           Nothing)
                dpaDefaultMinGasFlow = New DPANumeric(Of TermiteDecimal)("[BEM-0168]", firstDateInQuarter, Nothing)
                For i As Integer = 0 To defaultDPA.Count - 1
                    Dim mdd As MonitoringDefaultData = defaultDPA.GetValue(i)

                    If mdd IsNot Nothing Then
                        dpaDefaultMinGasFlow.SetValue(i, mdd.DefaultValue)
                    End If 'mdd IsNot Nothing
                Next i
            End If 'stepNumber = 10

            'Retrieve DPAs
            dpaUnitTime = reportHourlyData.ItemOrNothing(keyUnitTime)

            'Tests occur here
            If dpaUnitTime Is Nothing Then
                ' A missing unit op time marks failure, but the checks below still run.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0169", "Unit op time data is missing. Can't prepare gas data.", "Key=" & keyUnitTime)
                thereIsNoProblem = False
            End If

            'Retrieve DPAs for Step 1
            If stepNumber = KDStep.Step1_PreMDS Then
                ' In Step 1, any report series that already exists for this fuel is an error,
                ' which guards against preparing the same fuel twice.
                If reportHourlyData.ItemOrNothing(keyTime) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0170", "Gas usage time data has already been prepared.", "Key=" & keyTime)
                    thereIsNoProblem = False
                End If
                If reportHourlyData.ItemOrNothing(keyMID) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0171", "Gas MID data has already been prepared.", "Key=" & keyMID)
                    thereIsNoProblem = False
                End If
                If reportHourlyData.ItemOrNothing(keyGasFlowRate) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0172", "Gas flow data has already been prepared.", "Key=" & keyGasFlowRate)
                    thereIsNoProblem = False
                End If
                If reportHourlyData.ItemOrNothing(keyGasFlowCode) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0173", "Gas flow source code data has already been prepared.", "Key=" & keyGasFlowCode)
                    thereIsNoProblem = False
                End If
                If reportHourlyData.ItemOrNothing(keyGCV) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0174", "Gas GCV data has already been prepared.", "Key=" & keyGCV)
                    thereIsNoProblem = False
                End If
                If reportHourlyData.ItemOrNothing(keyGCVCode) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0175", "Gas GCV sample code data has already been prepared.", "Key=" & keyGCVCode)
                    thereIsNoProblem = False
                End If
                If reportHourlyData.ItemOrNothing(keyFdFactor) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0176", "Gas Fd-factor data has already been prepared.", "Key=" & keyFdFactor)
                    thereIsNoProblem = False
                End If
                If reportHourlyData.ItemOrNothing(keyFcFactor) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0178", "Gas Fc-factor data has already been prepared.", "Key=" & keyFcFactor)
                    thereIsNoProblem = False
                End If
            End If 'stepNumber = KDStep.Step1_PreMDS

            'Retrieve DPAs (if they exist) for Step 1 or Step 2
            If stepNumber <= KDStep.Step2_MDS Then
                If reportHourlyData.ItemOrNothing(keyHIRate) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0179", "Gas heat input rate data has already been prepared.", "Key=" & keyHIRate)
                    thereIsNoProblem = False
                End If
                If reportHourlyData.ItemOrNothing(keyHIRateFormulaID) IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0180", "Gas heat input rate formula ID data has already been prepared.", "Key=" & keyHIRateFormulaID)
                    thereIsNoProblem = False
                End If
            End If 'stepNumber = 10 OrElse stepNumber = 20

            'Retrieve DPAs for Step >= 20
            If stepNumber >= KDStep.Step2_MDS Then
                ' From Step 2 on, the Step 1 series are read back. An absent key leaves the field
                ' Nothing without a message.
                dpaTime = reportHourlyData.ItemOrNothing(keyTime)
                dpaMID = reportHourlyData.ItemOrNothing(keyMID)
                dpaGasFlowRate = reportHourlyData.ItemOrNothing(keyGasFlowRate)
                dpaGasFlowCode = reportHourlyData.ItemOrNothing(keyGasFlowCode)
                dpaGCV = reportHourlyData.ItemOrNothing(keyGCV)
                dpaGCVCode = reportHourlyData.ItemOrNothing(keyGCVCode)
                dpaFdFactor = reportHourlyData.ItemOrNothing(keyFdFactor)
                dpaFcFactor = reportHourlyData.ItemOrNothing(keyFcFactor)
            End If 'stepNumber >= KDStep.Step2_MDS

            'Retrieve DPAs for steps after Step 2
            If stepNumber > KDStep.Step2_MDS Then
                ' Steps after Step 2 rely on these heat input fields; the SO2 default-rate routine
                ' multiplies by dpaHIRate.
                dpaHIRate = reportHourlyData.ItemOrNothing(keyHIRate)
                dpaHIRateFormulaID = reportHourlyData.ItemOrNothing(keyHIRateFormulaID)

            End If 'stepNumber > KDStep.Step2_MDS

            'Retrieve DPAs (if they exist) for Step 3
            If stepNumber >= KDStep.Step3_AppendixDSO2 Then
                'Keys
                keySO2DefaultRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.GasSO2_DefaultSO2Rate, fuelCode)
                keySO2DefaultRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.GasSO2_DefaultSO2RateFormulaID, fuelCode)
                keySulfurContent = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.GasSO2_SulfurContent, fuelCode)
                keySulfurContentSOD = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.GasSO2_SulfurContentSOD, fuelCode)
                keySO2MassRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.GasSO2_MassRate, fuelCode)
                keySO2MassRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.GasSO2_MassRateFormulaID, fuelCode)

                'DPAs
                dpaSO2DefaultRate = reportHourlyData.ItemOrNothing(keySO2DefaultRate)
                dpaSO2DefaultRateFormulaID = reportHourlyData.ItemOrNothing(keySO2DefaultRateFormulaID)
                dpaSulfurContent = reportHourlyData.ItemOrNothing(keySulfurContent)
                dpaSulfurContentSOD = reportHourlyData.ItemOrNothing(keySulfurContentSOD)
                dpaSO2MassRate = reportHourlyData.ItemOrNothing(keySO2MassRate)
                dpaSO2MassRateFormulaID = reportHourlyData.ItemOrNothing(keySO2MassRateFormulaID)

                'Validation
                If stepNumber = KDStep.Step3_AppendixDSO2 Then
                    If dpaSO2DefaultRate IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0282", "Gas default SO2 emission rate data has already been prepared.", "Key=" & keySO2DefaultRate)
                        thereIsNoProblem = False
                    End If
                    If dpaSO2DefaultRateFormulaID IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0985", "Gas default SO2 emission rate formula ID data has already been prepared.", "Key=" & keySO2DefaultRateFormulaID)
                        thereIsNoProblem = False
                    End If
                    If dpaSulfurContent IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0283", "Gas sulfur content data has already been prepared.", "Key=" & keySulfurContent)
                        thereIsNoProblem = False
                    End If
                    If dpaSulfurContentSOD IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0284", "Gas sulfur sample code data has already been prepared.", "Key=" & keySulfurContentSOD)
                        thereIsNoProblem = False
                    End If
                    If dpaSO2MassRate IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0285", "Gas SO2 mass emission rate data has already been prepared.", "Key=" & keySO2MassRate)
                        thereIsNoProblem = False
                    End If
                    If dpaSO2MassRateFormulaID IsNot Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0286", "Gas SO2 mass emission rate formula ID data has already been prepared.", "Key=" & keySO2MassRateFormulaID)
                        thereIsNoProblem = False
                    End If
                End If 'stepNumber = KDStep.Step3_AppendixDSO2
            End If 'stepNumber = 30

            'Retrieve DPAs (if they exist) for Step 4
            If stepNumber >= KDStep.Step4_AppendixDCO2 Then
                'Keys
                keyCO2MassRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.GasCO2_MassRate, fuelCode)
                ' CO2 keys and series are only loaded here for later steps; nothing in this file
                ' creates or saves them.
                keyCO2MassRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.GasCO2_MassRateFormulaID, fuelCode)

                'DPAs
                dpaCO2MassRate = reportHourlyData.ItemOrNothing(keyCO2MassRate)
                dpaCO2MassRateFormulaID = reportHourlyData.ItemOrNothing(keyCO2MassRateFormulaID)
            End If 'stepNumber = KDStep.Step4_AppendixDCO2

            Return thereIsNoProblem
        End Function

        ''' <summary>
        ''' Adds to the report dictionary only the non-null series that belong to the step given to
        ''' Setup. In Step 1, op time is added always and the other series only for a used fuel. In
        ''' Steps 2 and 3, series are added only for a used fuel, and other steps add nothing.
        ''' </summary>
        Public Sub SaveNewReportDPAs(ByVal isFuelUsedInThisQuarter As Boolean)
            If mStepNumber = KDStep.Step1_PreMDS Then
                ' Op time is stored even for an unused fuel, because Step 2 reads it to decide
                ' whether there is anything to do.
                If dpaTime IsNot Nothing Then mReportHourlyData.Add(dpaTime.Key, dpaTime)
                If isFuelUsedInThisQuarter Then
                    If dpaMID IsNot Nothing Then mReportHourlyData.Add(dpaMID.Key, dpaMID)
                    If dpaGasFlowRate IsNot Nothing Then mReportHourlyData.Add(dpaGasFlowRate.Key, dpaGasFlowRate)
                    If dpaGasFlowCode IsNot Nothing Then mReportHourlyData.Add(dpaGasFlowCode.Key, dpaGasFlowCode)
                    If dpaGCV IsNot Nothing Then mReportHourlyData.Add(dpaGCV.Key, dpaGCV)
                    If dpaGCVCode IsNot Nothing Then mReportHourlyData.Add(dpaGCVCode.Key, dpaGCVCode)
                    If dpaFdFactor IsNot Nothing Then mReportHourlyData.Add(dpaFdFactor.Key, dpaFdFactor)
                    If dpaFcFactor IsNot Nothing Then mReportHourlyData.Add(dpaFcFactor.Key, dpaFcFactor)
                End If 'isFuelUsedInThisQuarter
            ElseIf mStepNumber = KDStep.Step2_MDS Then
                If isFuelUsedInThisQuarter Then
                    If dpaHIRate IsNot Nothing Then mReportHourlyData.Add(dpaHIRate.Key, dpaHIRate)
                    If dpaHIRateFormulaID IsNot Nothing Then mReportHourlyData.Add(dpaHIRateFormulaID.Key, dpaHIRateFormulaID)
                End If 'isFuelUsedInThisQuarter
            ElseIf mStepNumber = KDStep.Step3_AppendixDSO2 Then
                If isFuelUsedInThisQuarter Then
                    ' Series that were created but left partly empty, such as a default-rate
                    ' formula ID with no D-1h found, are still added here because only Nothing is
                    ' skipped.
                    If dpaSO2DefaultRate IsNot Nothing Then mReportHourlyData.Add(dpaSO2DefaultRate.Key, dpaSO2DefaultRate)
                    If dpaSO2DefaultRateFormulaID IsNot Nothing Then mReportHourlyData.Add(dpaSO2DefaultRateFormulaID.Key, dpaSO2DefaultRateFormulaID)
                    If dpaSulfurContent IsNot Nothing Then mReportHourlyData.Add(dpaSulfurContent.Key, dpaSulfurContent)
                    If dpaSulfurContentSOD IsNot Nothing Then mReportHourlyData.Add(dpaSulfurContentSOD.Key, dpaSulfurContentSOD)
                    If dpaSO2MassRate IsNot Nothing Then mReportHourlyData.Add(dpaSO2MassRate.Key, dpaSO2MassRate)
                    If dpaSO2MassRateFormulaID IsNot Nothing Then mReportHourlyData.Add(dpaSO2MassRateFormulaID.Key, dpaSO2MassRateFormulaID)
                End If 'isFuelUsedInThisQuarter
            End If 'stepNumber = KDStep.Step1_PreMDS
        End Sub
    End Class
#End Region

End Class
End Namespace
