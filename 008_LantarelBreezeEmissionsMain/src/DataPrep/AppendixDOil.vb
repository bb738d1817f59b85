' Prepares one quarter's hourly oil fuel-flow data for each unit, stack or pipe in staged passes,
' reading raw hourly parameters and writing derived report parameters into a shared report
' dictionary. Step 1 copies and translates op time, MID, F-factors, volumetric or mass flow,
' density, GCV and their units of measure. Step 2 substitutes missing flow, derives mass flow from
' volume times density and computes heat input rate. Step 3 fills in sulfur content and computes
' the SO2 mass emission rate. For each fuel, a ReportKeysAndDPAs object's Setup loads what earlier
' steps saved and rejects data that is already prepared, and its SaveNewReportDPAs adds the step's
' new arrays, so the steps must run in order. Results are combined with VB's non-short-circuit
' And, so every later check still runs and raises its own message after an earlier failure.
Option Explicit On
Option Strict On
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.DataSubst
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

''' <summary>
''' The three public PrepareDataStep entry points each walk the monitoring plan and call a per-fuel
''' routine. The nested key/DPA classes carry lookups and arrays between that routine and its
''' helpers for one location and fuel.
''' </summary>
Public Class AppendixDOil

    ''' <summary>
    ''' The private constructor means the class is used only through its shared members and
    ''' constants.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Looks up the raw hourly parameters for one location and fuel by name. A field stays Nothing
    ''' when the raw dictionary has no entry, and Setup reports only those missing arrays that the
    ''' flow configuration actually needs.
    ''' </summary>
    Private Class RawKeysAndDPAs
        ''' <summary>
        ''' Each key comes from HourlyParameterFunctions.AssembleItemName, built from the ORIS code,
        ''' location ID, parameter and fuel code, so two oils at the same location never share a
        ''' key.
        ''' </summary>
        Public keyTime As String
        Public keyMID As String
        Public keyOilMassFlowRate As String
        Public keyGCV As String
        Public keyGCVCode As String
        Public keyFdFactor As String
        Public keyFcFactor As String
        Public keyOilVolFlowRate As String
        Public keyOilVolFlowUOM As String
        Public keyOilDensity As String
        Public keyOilDensityCode As String

        ''' <summary>
        ''' Each dpa field is the raw array stored under the matching key. MID and the volumetric
        ''' units array are kept as plain IDPA because they hold text, and Prepare1VolFlowRateUOM
        ''' later casts the units array to DPA(Of String).
        ''' </summary>
        Public dpaTime As IDPANumeric
        Public dpaMID As IDPA
        Public dpaOilMassFlowRate As IDPANumeric
        Public dpaGCV As IDPANumeric
        Public dpaGCVCode As IDPANumeric
        Public dpaFdFactor As IDPANumeric
        Public dpaFcFactor As IDPANumeric
        Public dpaOilVolFlowRate As IDPANumeric
        Public dpaOilVolFlowUOM As IDPA
        Public dpaOilDensity As IDPANumeric
        Public dpaOilDensityCode As IDPANumeric

        ''' <summary>
        ''' The sulfur fields are looked up on every Setup call, but their absence is an error only
        ''' when useSulfur is True; step 1 passes False and step 3 passes True.
        ''' </summary>
        Public keySulfurContent As String
        Public keySulfurContentSOD As String
        Public dpaSulfurContent As IDPANumeric
        Public dpaSulfurContentSOD As IDPANumeric

        ''' <summary>
        ''' Returns False if any required raw array is missing, after raising one error for each one
        ''' rather than stopping at the first, so a caller sees every missing key in a single run.
        ''' Mass flow is required only when flow is not measured by volume, volumetric flow only
        ''' when it is, and density with its code only when volume is measured but mass is reported.
        ''' </summary>
        Public Function Setup _
         (ByVal mp As MonitoringPlan, _
          ByVal usp As IUnitStackPipe, _
          ByVal fuelCode As String, _
          ByVal isFlowMeasuredInVol As Boolean, _
          ByVal isFlowReportedInMass As Boolean, _
          ByVal firstDateInQuarter As Date, _
          ByVal rawHourlyData As DPADictionary, _
          ByVal useSulfur As Boolean) As Boolean
            Dim success As Boolean = True

            '--- Define keys ---
            keyTime = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_Time_30001, fuelCode)
            keyMID = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_MID, fuelCode)
            keyOilMassFlowRate = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_MassFlow_30002, fuelCode)
            keyGCV = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_GCV_30006, fuelCode)
            keyGCVCode = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_GCVCode_30007, fuelCode)
            keyFdFactor = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_FdFactor, fuelCode)
            keyFcFactor = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_FcFactor, fuelCode)
            keyOilVolFlowRate = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_VolFlowVMC, fuelCode)
            keyOilVolFlowUOM = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_VolFlowUOM, fuelCode)
            keyOilDensity = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_Density, fuelCode)
            keyOilDensityCode = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_DensitySource, fuelCode)

            '--- Setup DPAs ---
            dpaTime = CType(rawHourlyData.ItemOrNothing(keyTime), IDPANumeric)
            ' The CType casts expect these entries to implement IDPANumeric; a missing key simply
            ' leaves the field Nothing for the checks below.
            dpaMID = rawHourlyData.ItemOrNothing(keyMID)
            dpaOilMassFlowRate = CType(rawHourlyData.ItemOrNothing(keyOilMassFlowRate), IDPANumeric)
            dpaGCV = CType(rawHourlyData.ItemOrNothing(keyGCV), IDPANumeric)
            dpaGCVCode = CType(rawHourlyData.ItemOrNothing(keyGCVCode), IDPANumeric)
            dpaFdFactor = CType(rawHourlyData.ItemOrNothing(keyFdFactor), IDPANumeric)
            dpaFcFactor = CType(rawHourlyData.ItemOrNothing(keyFcFactor), IDPANumeric)
            dpaOilVolFlowRate = CType(rawHourlyData.ItemOrNothing(keyOilVolFlowRate), IDPANumeric)
            dpaOilVolFlowUOM = rawHourlyData.ItemOrNothing(keyOilVolFlowUOM)
            dpaOilDensity = CType(rawHourlyData.ItemOrNothing(keyOilDensity), IDPANumeric)
            dpaOilDensityCode = CType(rawHourlyData.ItemOrNothing(keyOilDensityCode), IDPANumeric)

            ' Op time, MID, GCV and GCV source code are required for every flow configuration; the
            ' remaining checks depend on the two flow flags.
            If dpaTime Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0185",
                 "Oil op time data does not exist.",
                 "Key=" & keyTime)
                success = False
            End If
            If dpaMID Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0186",
                 "Oil MID data does not exist.",
                 "Key=" & keyMID)
                success = False
            End If
            ' Only a fuel whose flow is measured by mass needs raw mass flow; a volume-measured
            ' fuel gets its mass flow computed in step 2 instead.
            If isFlowMeasuredInVol = False AndAlso _
             dpaOilMassFlowRate Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0187",
                 "Oil mass flow data does not exist.",
                 "Key=" & keyOilMassFlowRate)
                success = False
            End If
            If dpaGCV Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0188",
                 "Oil GCV data does not exist.",
                 "Key=" & keyGCV)
                success = False
            End If
            If dpaGCVCode Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0189",
                 "Oil GCV source code data does not exist.",
                 "Key=" & keyGCVCode)
                success = False
            End If
            If isFlowMeasuredInVol AndAlso dpaOilVolFlowRate Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0190",
                 "Oil volumetric flow data does not exist.",
                 "Key=" & keyOilVolFlowRate)
                success = False
            End If
            ' Density is needed only to turn a measured volume into a reported mass, so both flags
            ' must hold before a missing density array counts as an error.
            If isFlowReportedInMass Then
                If isFlowMeasuredInVol AndAlso dpaOilDensity Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0191",
                     "Oil density data does not exist.",
                     "Key=" & keyOilDensity)
                    success = False
                End If
                If isFlowMeasuredInVol AndAlso dpaOilDensityCode Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0192",
                     "Oil density source code data does not exist.",
                     "Key=" & keyOilDensityCode)
                    success = False
                End If
            End If

            '--- Define keys ---
            keySulfurContent = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_Sulfur, fuelCode)
            ' The sulfur keys use the same location and fuel parts as the keys above, so step 3
            ' reads sulfur content for exactly the oil whose flow was prepared.
            keySulfurContentSOD = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, _
             usp.ID_, BreezeHourlyParameterEnum.Oil_SulfurSource, fuelCode)
            '--- Set DPAs ---
            dpaSulfurContent = CType(rawHourlyData.ItemOrNothing( _
             keySulfurContent), IDPANumeric)
            dpaSulfurContentSOD = CType(rawHourlyData.ItemOrNothing( _
             keySulfurContentSOD), IDPANumeric)
            '--- Make sure data exists ---
            If useSulfur AndAlso dpaSulfurContent Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0254",
                 "Sulfur content data does not exist.",
                 "Key=" & keySulfurContent)
                success = False
            End If
            If useSulfur AndAlso dpaSulfurContentSOD Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0255",
                 "Sulfur source code data does not exist.",
                 "Key=" & keySulfurContentSOD)
                success = False
            End If

            Return success
        End Function

    End Class

    ''' <summary>
    ''' Holds report-side keys and arrays for one location and fuel during one step. Setup decides,
    ''' by step number, which arrays to load from the report dictionary and which must not exist
    ''' yet. Step routines then fill or replace fields directly, and SaveNewReportDPAs adds the
    ''' newly created ones back into the same dictionary.
    ''' </summary>
    Friend Class ReportKeysAndDPAs

        '--- Keys and DPAs used in more than one step ---
        Public keyUnitTime As String
        ''' <summary>
        ''' Keys come from ReportedHourlyData.AssembleKey. Unit op time passes Nothing as the fuel
        ''' because it belongs to the location, not to one oil.
        ''' </summary>
        Public keyTime As String
        Public keyMID As String
        Public keyOilMassFlowRate As String
        Public keyOilMassFlowCode As String
        Public keyGCV As String
        Public keyGCVUOMCode As String
        Public keyGCVCode As String
        Public keyFdFactor As String
        Public keyFcFactor As String
        Public keyHIRate As String
        Public keyHIRateFormulaID As String
        Public keyOilVolFlowRate As String
        Public keyOilVolFlowCode As String
        Public keyOilFlowUOMCode As String
        Public keyOilDensity As String
        Public keyOilDensityUOMCode As String
        Public keyOilDensityCode As String

        ''' <summary>
        ''' Each dpa field stays Nothing until Setup loads it in a later step or a preparation
        ''' routine creates it. Code and unit fields hold enum or code values stored as decimals.
        ''' </summary>
        Public dpaUnitTime As IDPANumeric
        Public dpaTime As IDPANumeric
        Public dpaMID As IDPA
        Public dpaOilMassFlowRate As IDPANumeric
        Public dpaOilMassFlowCode As IDPANumeric  '30002CD
        Public dpaGCV As IDPANumeric
        Public dpaGCVUOMCode As IDPANumeric
        Public dpaGCVCode As IDPANumeric
        Public dpaFdFactor As IDPANumeric
        Public dpaFcFactor As IDPANumeric
        Public dpaHIRate As IDPANumeric
        Public dpaHIRateFormulaID As IDPA
        Public dpaOilVolFlowRate As IDPANumeric
        Public dpaOilVolFlowCode As IDPANumeric
        Public dpaOilDensity As IDPANumeric
        Public dpaOilDensityCode As IDPANumeric
        Public dpaOilDensityUOMCode As IDPANumeric
        Public dpaOilFlowUOMCode As IDPANumeric

        '--- Additional keys and DPAs used in step 3 ---
        Public keySulfurContent As String
        ''' <summary>
        ''' These keys are assigned only when Setup runs for step 3 or later, so in earlier steps
        ''' they stay Nothing.
        ''' </summary>
        Public keySulfurContentSOD As String
        Public keySO2MassRate As String
        Public keySO2MassRateFormulaID As String

        Public dpaSulfurContent As IDPANumeric
        Public dpaSulfurContentSOD As IDPANumeric
        Public dpaSO2MassRate As IDPANumeric
        Public dpaSO2MassRateFormulaID As IDPA

        '--- Additional keys and DPAs used in step 4 ---
        Public keyCO2MassRate As String
        ''' <summary>
        ''' Assigned and loaded only when the step number is at or above Step4_AppendixKCO2;
        ''' SaveNewReportDPAs has no branch for that step, so these arrays are only read here.
        ''' </summary>
        Public keyCO2MassRateFormulaID As String

        Public dpaCO2MassRate As IDPANumeric '30010D
        Public dpaCO2MassRateFormulaID As IDPA

        '--- Default flow rates ---
        Public dpaDefaultMinOilFlow As IDPANumeric '30007DK

        ''' <summary>
        ''' Setup stores the dictionary here so that SaveNewReportDPAs adds into the same dictionary
        ''' Setup read. SaveNewReportDPAs therefore must not be called before Setup.
        ''' </summary>
        Private mReportHourlyData As DPADictionary
        ''' <summary>
        ''' Selects which group of arrays SaveNewReportDPAs adds. It mirrors the step number given
        ''' to Setup.
        ''' </summary>
        Private mStepNumber As KDStep

        ''' <summary>
        ''' True when the fuel's op time for that hour is positive. Steps 2 and 3 use it to skip
        ''' hours with no oil burned. It reads dpaTime, so it works only after Setup has loaded op
        ''' time or Prepare1OpTime has created it.
        ''' </summary>
        Public ReadOnly Property IsFuelUsageHour(ByVal index As Integer) As Boolean
            Get
                Return dpaTime.GetValue_Decimal(index).Value > 0
            End Get
        End Property

        ''' <summary>
        ''' Returns False after raising one error per problem. The problems are missing unit op
        ''' time, or arrays that this step creates already existing in the dictionary. The &lt;=,
        ''' &gt;= and &gt; tests on KDStep rely on the step values being ordered Step1_PreMDS,
        ''' Step2_MDS, Step3_AppendixDSO2, Step4_AppendixKCO2. For example, a step 3 call loads
        ''' time, flow, GCV, heat input and sulfur/SO2 arrays, but checks only that the sulfur/SO2
        ''' arrays are absent.
        ''' </summary>
        Public Function Setup _
         (ByVal mp As MonitoringPlan, _
          ByVal usp As IUnitStackPipe, _
          ByVal fuelCode As String, _
          ByVal isFlowMeasuredInVol As Boolean, _
          ByVal isMassFlowReported As Boolean, _
          ByVal firstDateInQuarter As Date, _
          ByVal reportHourlyData As DPADictionary, _
          ByVal stepNumber As KDStep) As Boolean

            Dim success As Boolean = True

            '--- Save references used to create new DPAs ---
            mReportHourlyData = reportHourlyData
            ' Kept with the dictionary so that SaveNewReportDPAs, called later without arguments
            ' about the step, adds the right group.
            mStepNumber = stepNumber

            '--- Define keys ---
            keyUnitTime = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
            keyTime = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_Time, fuelCode)
            keyMID = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_MID, fuelCode)
            keyOilMassFlowRate = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRate, fuelCode)
            keyOilMassFlowCode = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_MassFlowRateCode, fuelCode)
            keyGCV = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_GCV, fuelCode)
            keyGCVUOMCode = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_GCVUOMCode, fuelCode)
            keyGCVCode = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_GCVSampleCode, fuelCode)
            keyFdFactor = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_FdFactor, fuelCode)
            keyFcFactor = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_FcFactor, fuelCode)
            keyHIRate = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_HIRate, fuelCode)
            keyHIRateFormulaID = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_HIRateFormulaID, fuelCode)
            keyOilVolFlowRate = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_VolFlowRate, fuelCode)
            keyOilVolFlowCode = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_VolFlowRateCode, fuelCode)
            keyOilFlowUOMCode = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_VolFlowRateUOMCode, _
             fuelCode)
            keyOilDensity = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_Density, fuelCode)
            keyOilDensityCode = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_DensitySampleCode, fuelCode)
            keyOilDensityUOMCode = ReportedHourlyData.AssembleKey( _
             mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_DensityUOMCode, fuelCode)

            '--- Set minimum flow rate default ---
            If stepNumber = KDStep.Step1_PreMDS Then
                ' Only step 1 builds the minimum oil flow defaults: one value per hour taken from
                ' the OILM monitoring default for the quarter and fuel. Hours with no default stay
                ' empty. The result is handed to Prepare1FlowRate. Index i of the default array is
                ' written straight into the new array, which also starts at firstDateInQuarter, so
                ' both are read as the same hour.
                Dim defaultMinFlowDPA As DPA(Of MonitoringDefaultData)
                Dim monDefault As MonitoringDefaultData
                defaultMinFlowDPA = usp.GetMonitoringDefaultDPAForQuarter_( _
                 firstDateInQuarter, DefaultParameterCodeType.OILM, fuelCode, Nothing, Nothing)
                dpaDefaultMinOilFlow = New DPANumeric( _
                 Of TermiteDecimal)("[BEM-0193]", firstDateInQuarter, Nothing)
                For i As Integer = 0 To defaultMinFlowDPA.Count - 1
                    monDefault = defaultMinFlowDPA.GetValue(i)
                    If Not monDefault Is Nothing Then
                        dpaDefaultMinOilFlow.SetValue(i,
                         CType(monDefault.DefaultValue, TermiteDecimal))
                    End If
                Next
            End If

            '--- Setup DPAs ---
            dpaUnitTime = CType(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
            ' Unit op time is required in every step. A failure here only sets success to False;
            ' the remaining checks still run and report their own problems.
            If dpaUnitTime Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0194",
                 "Unit op time data is missing. Can't prepare oil data.",
                 "Key=" & keyUnitTime)
                success = False
                '...No seats scorched if the newly created DPAs didn't get saved, 
                '   but it shouldn't hurt to continue ...
            End If
            ' In step 1, every array that step 1 creates must be absent, because SaveNewReportDPAs
            ' adds them with Add. A second step 1 run on the same dictionary is reported here,
            ' before any Add meets an existing key. The mass flow pair is checked only when mass
            ' flow is reported, matching when step 1 creates it.
            If stepNumber = KDStep.Step1_PreMDS Then
                '--- Make sure data hasn't already been prepared ---
                If Not reportHourlyData.ItemOrNothing(keyTime) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0195",
                     "Oil usage time data has already been prepared.",
                     "Key=" & keyTime)
                    success = False
                End If
                If Not reportHourlyData.ItemOrNothing(keyMID) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0196",
                     "Oil MID data has already been prepared.",
                     "Key=" & keyMID)
                    success = False
                End If
                If isMassFlowReported Then
                    If Not reportHourlyData.ItemOrNothing(keyOilMassFlowRate) Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0197",
                         "Oil mass flow data has already been prepared.",
                         "Key=" & keyOilMassFlowRate)
                        success = False
                    End If
                    If Not reportHourlyData.ItemOrNothing(keyOilMassFlowCode) Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0198",
                         "Oil mass flow source code data has already been prepared.",
                         "Key=" & keyOilMassFlowCode)
                        success = False
                    End If
                End If
                If Not reportHourlyData.ItemOrNothing(keyGCV) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0199",
                     "Oil GCV data has already been prepared.",
                     "Key=" & keyGCV)
                    success = False
                End If
                If Not reportHourlyData.ItemOrNothing(keyGCVUOMCode) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0200",
                     "Oil GCV UOM data has already been prepared.",
                     "Key=" & keyGCVUOMCode)
                    success = False
                End If
                If Not reportHourlyData.ItemOrNothing(keyGCVCode) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0201",
                     "Oil GCV sample code data has already been prepared.",
                     "Key=" & keyGCVCode)
                    success = False
                End If
                If Not reportHourlyData.ItemOrNothing(keyFdFactor) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0202",
                     "Oil Fd-factor data has already been prepared.",
                     "Key=" & keyFdFactor)
                    success = False
                End If
                If Not reportHourlyData.ItemOrNothing(keyFcFactor) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0203",
                     "Oil Fc-factor data has already been prepared.",
                     "Key=" & keyFcFactor)
                    success = False
                End If
            End If
            ' Heat input rate is created in step 2, so it must be absent in steps 1 and 2. From
            ' step 3 on it is loaded instead, below.
            If stepNumber <= KDStep.Step2_MDS Then
                If Not reportHourlyData.ItemOrNothing(keyHIRate) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0204",
                     "Oil heat input rate data has already been prepared.",
                     "Key=" & keyHIRate)
                    success = False
                End If
                If Not reportHourlyData.ItemOrNothing(keyHIRateFormulaID) Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0205",
                     "Oil heat input rate formula ID data has already been prepared.",
                     "Key=" & keyHIRateFormulaID)
                    success = False
                End If
            End If
            ' The volumetric arrays are created only for volume-measured fuel, and the density
            ' arrays only when that volume is also reported as mass, so the checks follow the same
            ' flags.
            If stepNumber = KDStep.Step1_PreMDS Then
                If isFlowMeasuredInVol Then
                    If Not reportHourlyData.ItemOrNothing(keyOilVolFlowRate) Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0206",
                         "Oil volumetric flow data has already been prepared.",
                         "Key=" & keyOilVolFlowRate)
                        success = False
                    End If
                    If Not reportHourlyData.ItemOrNothing(keyOilVolFlowCode) Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0207",
                         "Oil volumetric flow source code data has already been prepared.",
                         "Key=" & keyOilVolFlowCode)
                        success = False
                    End If
                    If isMassFlowReported Then
                        If Not reportHourlyData.ItemOrNothing(keyOilDensity) Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0208",
                             "Oil density data has already been prepared.",
                             "Key=" & keyOilDensity)
                            success = False
                        End If
                        If Not reportHourlyData.ItemOrNothing(keyOilDensityCode) Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0209",
                             "Oil density source code data has already been prepared.",
                             "Key=" & keyOilDensityCode)
                            success = False
                        End If
                        If Not reportHourlyData.ItemOrNothing(keyOilDensityUOMCode) Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0210",
                             "Oil density units data has already been prepared.",
                             "Key=" & keyOilDensityUOMCode)
                            success = False
                        End If
                    End If
                End If
            End If

            ' From step 2 on, the arrays saved in step 1 are loaded. Any that step 1 did not save
            ' stay Nothing. For example, volumetric and density arrays stay Nothing for a
            ' mass-measured fuel, and the mass flow arrays stay Nothing for a volume-measured fuel
            ' until step 2 creates them.
            If stepNumber >= KDStep.Step2_MDS Then
                dpaTime = CType(reportHourlyData.ItemOrNothing(keyTime), IDPANumeric)
                dpaMID = reportHourlyData.ItemOrNothing(keyMID)
                dpaOilMassFlowRate = CType(reportHourlyData.ItemOrNothing(keyOilMassFlowRate), IDPANumeric)
                dpaOilMassFlowCode = CType(reportHourlyData.ItemOrNothing(keyOilMassFlowCode), IDPANumeric)
                dpaGCV = CType(reportHourlyData.ItemOrNothing(keyGCV), IDPANumeric)
                dpaGCVUOMCode = CType(reportHourlyData.ItemOrNothing(keyGCVUOMCode), IDPANumeric)
                dpaGCVCode = CType(reportHourlyData.ItemOrNothing(keyGCVCode), IDPANumeric)
                dpaFdFactor = CType(reportHourlyData.ItemOrNothing(keyFdFactor), IDPANumeric)
                dpaFcFactor = CType(reportHourlyData.ItemOrNothing(keyFcFactor), IDPANumeric)
                dpaOilVolFlowRate = CType(reportHourlyData.ItemOrNothing(keyOilVolFlowRate), IDPANumeric)
                dpaOilVolFlowCode = CType(reportHourlyData.ItemOrNothing(keyOilVolFlowCode), IDPANumeric)
                dpaOilFlowUOMCode = CType(reportHourlyData.ItemOrNothing(keyOilFlowUOMCode), IDPANumeric)
                dpaOilDensity = CType(reportHourlyData.ItemOrNothing(keyOilDensity), IDPANumeric)
                dpaOilDensityCode = CType(reportHourlyData.ItemOrNothing(keyOilDensityCode), IDPANumeric)
                dpaOilDensityUOMCode = CType(reportHourlyData.ItemOrNothing(keyOilDensityUOMCode), IDPANumeric)
            End If
            ' Heat input exists only after step 2 has saved it, so it is loaded only from step 3
            ' on.
            If stepNumber > KDStep.Step2_MDS Then
                dpaHIRate = CType(reportHourlyData.ItemOrNothing(keyHIRate), IDPANumeric)
                dpaHIRateFormulaID = reportHourlyData.ItemOrNothing(keyHIRateFormulaID)
            End If
            ' Sulfur and SO2 keys are needed only from step 3 on. The arrays are loaded here so
            ' step 3 can confirm they are new and later steps can read them.
            If stepNumber >= KDStep.Step3_AppendixDSO2 Then

                '--- Define keys ---
                keySulfurContent = ReportedHourlyData.AssembleKey( _
                 mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.OilSO2_SulfurContent, _
                 fuelCode)
                keySulfurContentSOD = ReportedHourlyData.AssembleKey( _
                 mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.OilSO2_SulfurContentSOD, _
                 fuelCode)
                keySO2MassRate = ReportedHourlyData.AssembleKey( _
                 mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.OilSO2_MassRate, fuelCode)
                keySO2MassRateFormulaID = ReportedHourlyData.AssembleKey( _
                 mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.OilSO2_MassRateFormulaID, _
                 fuelCode)

                '--- Setup DPAs ---

                dpaSulfurContent = CType(reportHourlyData.ItemOrNothing(keySulfurContent), IDPANumeric)
                dpaSulfurContentSOD = CType(reportHourlyData.ItemOrNothing(keySulfurContentSOD), IDPANumeric)
                dpaSO2MassRate = CType(reportHourlyData.ItemOrNothing(keySO2MassRate), IDPANumeric)
                dpaSO2MassRateFormulaID = reportHourlyData.ItemOrNothing(keySO2MassRateFormulaID)

                ' Step 3 creates these four arrays, so finding any of them already present means
                ' the step ran before on this dictionary.
                If stepNumber = KDStep.Step3_AppendixDSO2 Then
                    '--- Make sure data hasn't already been prepared ---
                    If Not dpaSulfurContent Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0256",
                         "Oil sulfur content data has already been prepared.",
                         "Key=" & keySulfurContent)
                        success = False
                    End If
                    If Not dpaSulfurContentSOD Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0257",
                         "Oil sulfur sample code data has already been prepared.",
                         "Key=" & keySulfurContentSOD)
                        success = False
                    End If
                    If Not dpaSO2MassRate Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0258",
                         "Oil SO2 mass emission rate data has already been prepared.",
                         "Key=" & keySO2MassRate)
                        success = False
                    End If
                    If Not dpaSO2MassRateFormulaID Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0259",
                         "Oil SO2 mass emission rate formula ID data has already been prepared.",
                         "Key=" & keySO2MassRateFormulaID)
                        success = False
                    End If
                End If

            End If
            If stepNumber >= KDStep.Step4_AppendixKCO2 Then

                '--- Define keys ---
                keyCO2MassRate = ReportedHourlyData.AssembleKey( _
                 mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.OilCO2_MassRate, fuelCode)
                keyCO2MassRateFormulaID = ReportedHourlyData.AssembleKey( _
                 mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.OilCO2_MassRateFormulaID, _
                 fuelCode)

                '--- Setup DPAs ---
                dpaCO2MassRate = CType(reportHourlyData.ItemOrNothing(keyCO2MassRate), IDPANumeric)
                dpaCO2MassRateFormulaID = reportHourlyData.ItemOrNothing(keyCO2MassRateFormulaID)
            End If

            Return success
        End Function

        ''' <summary>
        ''' Adds the arrays the current step created. Step 1 saves op time even when the fuel was
        ''' not burned, so later steps can still load dpaTime and see a quarter of zeros. Every
        ''' other array is saved only when isFuelUsedInThisQuarter is True. A Nothing field is
        ''' skipped, so a configuration that never built an array adds nothing for it.
        ''' </summary>
        Public Sub SaveNewReportDPAs(ByVal isFuelUsedInThisQuarter As Boolean)
            If mStepNumber = KDStep.Step1_PreMDS Then
                If Not dpaTime Is Nothing Then
                    mReportHourlyData.Add( _
                     dpaTime.Key, dpaTime)
                End If
                If isFuelUsedInThisQuarter Then
                    If Not dpaMID Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaMID.Key, dpaMID)
                    End If
                    If Not dpaOilMassFlowRate Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaOilMassFlowRate.Key, dpaOilMassFlowRate)
                    End If
                    If Not dpaOilMassFlowCode Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaOilMassFlowCode.Key, dpaOilMassFlowCode)
                    End If
                    If Not dpaGCV Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaGCV.Key, dpaGCV)
                    End If
                    If Not dpaGCVUOMCode Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaGCVUOMCode.Key, dpaGCVUOMCode)
                    End If
                    If Not dpaGCVCode Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaGCVCode.Key, dpaGCVCode)
                    End If
                    If Not dpaFdFactor Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaFdFactor.Key, dpaFdFactor)
                    End If
                    If Not dpaFcFactor Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaFcFactor.Key, dpaFcFactor)
                    End If
                    If Not dpaOilVolFlowRate Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaOilVolFlowRate.Key, dpaOilVolFlowRate)
                    End If
                    If Not dpaOilVolFlowCode Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaOilVolFlowCode.Key, dpaOilVolFlowCode)
                    End If
                    If Not dpaOilFlowUOMCode Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaOilFlowUOMCode.Key, dpaOilFlowUOMCode)
                    End If
                    If Not dpaOilDensity Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaOilDensity.Key, dpaOilDensity)
                    End If
                    If Not dpaOilDensityCode Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaOilDensityCode.Key, dpaOilDensityCode)
                    End If
                    If Not dpaOilDensityUOMCode Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaOilDensityUOMCode.Key, dpaOilDensityUOMCode)
                    End If
                End If
            ElseIf mStepNumber = KDStep.Step2_MDS Then
                If isFuelUsedInThisQuarter Then
                    ' In step 2 the mass flow pair is added only when its key is not in the
                    ' dictionary yet. For a mass-measured fuel, Setup loaded step 1's arrays,
                    ' which are already stored. For a volume-measured fuel,
                    ' Prepare2MassFlowRateFromVol created new arrays under keys that are still
                    ' absent.
                    If Not dpaOilMassFlowRate Is Nothing AndAlso _
                     mReportHourlyData.ItemOrNothing(keyOilMassFlowRate) Is Nothing Then
                        If Not dpaOilMassFlowRate Is Nothing Then
                            mReportHourlyData.Add( _
                             dpaOilMassFlowRate.Key, dpaOilMassFlowRate)
                        End If
                    End If
                    If Not dpaOilMassFlowCode Is Nothing AndAlso _
                     mReportHourlyData.ItemOrNothing(keyOilMassFlowCode) Is Nothing Then
                        If Not dpaOilMassFlowCode Is Nothing Then
                            mReportHourlyData.Add( _
                             dpaOilMassFlowCode.Key, dpaOilMassFlowCode)
                        End If
                    End If
                    ' Heat input rate and its formula IDs are always new in step 2, because Setup
                    ' already reported any existing copy as an error.
                    If Not dpaHIRate Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaHIRate.Key, dpaHIRate)
                    End If
                    If Not dpaHIRateFormulaID Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaHIRateFormulaID.Key, dpaHIRateFormulaID)
                    End If
                End If
            ElseIf mStepNumber = KDStep.Step3_AppendixDSO2 Then
                ' Step 3 adds the sulfur content, its source code and the SO2 rate arrays, all
                ' created or cloned in PrepareDataStep3_OneOil after Setup confirmed they were
                ' absent.
                If isFuelUsedInThisQuarter Then
                    If Not dpaSulfurContent Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaSulfurContent.Key, dpaSulfurContent)
                    End If
                    If Not dpaSulfurContentSOD Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaSulfurContentSOD.Key, dpaSulfurContentSOD)
                    End If
                    If Not dpaSO2MassRate Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaSO2MassRate.Key, dpaSO2MassRate)
                    End If
                    If Not dpaSO2MassRateFormulaID Is Nothing Then
                        mReportHourlyData.Add( _
                         dpaSO2MassRateFormulaID.Key, dpaSO2MassRateFormulaID)
                    End If
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Default Fd- and Fc-factors passed to Prepare1FFactor for oil, together with the "d" and "c"
    ''' letters that select which factor is being prepared.
    ''' </summary>
    Const cFdFactorOil As Integer = 9190
    Const cFcFactorOil As Integer = 1420
    ''' <summary>
    ''' Gallons per standard cubic foot, per barrel and per cubic metre. The per-unit density
    ''' constants below equal the per-gallon density times these factors.
    ''' </summary>
    Const cGalsPerSCF As Decimal = 7.4805195D
    Const cGalsPerBarrel As Decimal = 42
    Const cGalsPerM3 As Decimal = 264.1720512D
    Const cDensity_lbgal_ResidualOil As Decimal = 8.5D
    Const cDensity_lbgal_Diesel As Decimal = 7.4D
    ''' <summary>
    ''' Per-gallon density times gallons per scf: 8.5 × 7.4805195 = 63.58441575 and 7.4 × 7.4805195
    ''' = 55.3558443.
    ''' </summary>
    Const cDensity_lbscf_ResidualOil As Decimal = 63.58441575D
    Const cDensity_lbscf_Diesel As Decimal = 55.35584430D
    ''' <summary>
    ''' Per-gallon density times 42: 8.5 × 42 = 357.0 and 7.4 × 42 = 310.8.
    ''' </summary>
    Const cDensity_lbbbl_ResidualOil As Decimal = 357.0D
    Const cDensity_lbbbl_Diesel As Decimal = 310.8D
    ''' <summary>
    ''' Per-gallon density times gallons per cubic metre: 8.5 × 264.1720512 = 2245.4624352 and 7.4 ×
    ''' 264.1720512 = 1954.87317888.
    ''' </summary>
    Const cDensity_lbm3_ResidualOil As Decimal = 2245.46243520D
    Const cDensity_lbm3_Diesel As Decimal = 1954.87317888D
    ''' <summary>
    ''' GCV defaults that DetermineDefaultGCV returns for "OIL" and "DSL" when flow is reported as
    ''' mass.
    ''' </summary>
    Const cGCV_ResidualOil As Integer = 19500
    Const cGCV_Diesel As Integer = 20000
    ''' <summary>
    ''' Written as the source code for every hour whose density or sulfur content is replaced by a
    ''' default.
    ''' </summary>
    Const cGCVSampleCode_TableD6Default As Integer = 8
    ''' <summary>
    ''' Sulfur content defaults in percent; PrepareSO2MassEmissionRate divides sulfur content by 100
    ''' before using it.
    ''' </summary>
    Const cSulfurContent_ResidualOil As Decimal = 3.5D
    Const cSulfurContent_Diesel As Decimal = 1D

#Region "Data prep subroutines"

#Region "Step 1 - Initial preparation"

    '------------------------------------------------------------------------------------------------
    Public Shared Function PrepareDataStep1 _
     (ByVal mp As MonitoringPlan, _
      ByVal firstDateInQuarter As Date, _
      ByVal rawHourlyData As DPADictionary, _
      ByVal reportHourlyData As DPADictionary, _
      ByVal coverLetterAutoRemarks As ICollection(Of String)) As Boolean

        ' Visits each location that has an hourly oil flow method in the quarter. First it
        ' collects fuels from oil flow systems active in the quarter. Then, for units only, it
        ' also collects oil fuels from the unit fuel list, which reaches oil that has no flow
        ' system of its own. Each fuel is prepared once per location, and the overall result is
        ' False if any fuel failed.
        Dim success As Boolean = True

        '--- Calculate the end of the quarter ---
        Dim lastDateTimeInQuarter As Date = _
         CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        '=== Check whether data prep rule applies ===
        '=== Process every applicable unit or stack or pipe ===
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            If usp.IsMonMethodDefined_( _
             MonMethodCategory.HourlyOilFlow, firstDateInQuarter, lastDateTimeInQuarter) = True Then
                ' Fuels already prepared are recorded as dash-delimited codes, for example
                ' "-OIL-DSL-". The dashes keep one code from matching inside a longer code. When
                ' two active OIL systems exist, the second sees "-OIL-" and is skipped.
                Dim processedFuels As String = ""
                '--- Process every monitoring system ---
                For Each monSys As MonitoringSystemData In usp.MonitoringSystemData
                    Dim delimitedFuel As String = "-" & monSys.FuelCode_ & "-"
                    ' A system counts for the quarter when it starts on or before the quarter's
                    ' last hour and ends on or after its first date.
                    If monSys.IsOilFlowSystem_ AndAlso _
                     monSys.BeginDateHour_ <= lastDateTimeInQuarter AndAlso _
                     monSys.EndDateHour_ >= firstDateInQuarter AndAlso _
                     processedFuels.IndexOf(delimitedFuel) < 0 Then

                        '--- Prepare data ---
                        success = success And PrepareDataStep1_OneOil( _
                         mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, _
                         monSys.FuelCode_, coverLetterAutoRemarks)

                        ' The fuel is recorded even when its preparation failed, so the unit fuel
                        ' list below never prepares it a second time.
                        processedFuels &= delimitedFuel
                    End If
                Next

                '--- Check fuel lists for various fuels used for igntion only ---
                If usp.IsUnit_ Then
                    ' The cast is valid because IsUnit_ was just checked. Stacks and pipes have no
                    ' fuel list to scan.
                    Dim unit As UnitData = CType(usp, UnitData)
                    For Each uf As UnitFuelData In unit.UnitFuelData
                        Dim delimitedFuel As String = "-" & uf.FuelCode_ & "-"
                        ' The same overlap test and processed-fuel check are applied to unit fuel
                        ' records, so an oil already handled through a flow system is not prepared
                        ' again.
                        If XmlMonPlan.FuelCodes.IsOil(uf.FuelCode_) AndAlso _
                         uf.BeginDate <= lastDateTimeInQuarter AndAlso _
                         uf.EndDateHour_ >= firstDateInQuarter AndAlso _
                         processedFuels.IndexOf(delimitedFuel) < 0 Then

                            '--- Prepare data ---
                            success = success And PrepareDataStep1_OneOil( _
                             mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, _
                             uf.FuelCode_, coverLetterAutoRemarks)

                            processedFuels &= delimitedFuel
                        End If
                    Next
                End If
            End If
        Next

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function PrepareDataStep1_OneOil _
     (ByVal mp As MonitoringPlan, _
      ByVal usp As IUnitStackPipe, _
      ByVal firstDateInQuarter As Date, _
      ByVal rawHourlyData As DPADictionary, _
      ByVal reportHourlyData As DPADictionary, _
      ByVal fuelCode As String, _
      ByVal coverLetterAutoRemarks As ICollection(Of String)) As Boolean

        ' Prepares one oil at one location for step 1. It sets the flow flags, runs both Setup
        ' calls, builds op time, and then, only if the oil was burned, builds MID, F-factors,
        ' flow, density and GCV arrays in an order where each one feeds the next. Finally it saves
        ' whatever was created.
        Dim success As Boolean = True

        '--- Calculate the end of the quarter ---
        Dim lastDateTimeInQuarter As Date = _
         CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        '--- Create and set references to new raw and report data keys and DPAs ---
        Dim rawKD As New RawKeysAndDPAs
        Dim reportKD As New ReportKeysAndDPAs

        '--- Set some flags ---
        Dim isFlowMeasuredInVol As Boolean = _
         usp.IsMonitoringSystemDefined_( _
         SystemTypeCodeType.OILV, fuelCode, firstDateInQuarter, lastDateTimeInQuarter)
        ' Ignition-only status matters only when no OILV system exists. The check is made at both
        ' ends of the quarter, so a change partway through still counts. Such oil is treated as
        ' volume-measured when the raw data carries a volumetric flow entry for it.
        Dim isIgnitionOnly As Boolean = False
        If Not isFlowMeasuredInVol Then
            If usp.IsFuelForIgnitionOnly_(fuelCode, firstDateInQuarter) OrElse _
             usp.IsFuelForIgnitionOnly_(fuelCode, lastDateTimeInQuarter) Then
                isIgnitionOnly = True
                Dim key As String = _
                 HourlyParameterFunctions.AssembleItemName( _
                 mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_VolFlowVMC, _
                 fuelCode)
                If rawHourlyData.ContainsKey(key) Then
                    isFlowMeasuredInVol = True
                End If
            End If
        End If
        ' Mass-reported status is independent of how flow is measured. Together the two flags pick
        ' the path below: mass measured and reported, volume measured and reported, or volume
        ' measured but reported as mass.
        Dim isFlowReportedInMass As Boolean = _
         usp.IsOilMassFlowReported_(fuelCode, firstDateInQuarter, lastDateTimeInQuarter)


        '--- Setup keys and DPAs ---
        success = success And rawKD.Setup( _
         mp, usp, fuelCode, isFlowMeasuredInVol, isFlowReportedInMass, firstDateInQuarter, _
         rawHourlyData, False)
        ' Both Setup calls run even if the first fails, so all missing raw data and all
        ' already-prepared report data are reported together. The raw setup passes False so that
        ' missing sulfur data is not an error in step 1.
        success = success And reportKD.Setup( _
         mp, usp, fuelCode, isFlowMeasuredInVol, isFlowReportedInMass, firstDateInQuarter, _
         reportHourlyData, KDStep.Step1_PreMDS)

        ' When either Setup failed, nothing is prepared and SaveNewReportDPAs is not called, so
        ' the report dictionary is left unchanged for this fuel.
        If success Then

            '--- Prepare oil op time and set fuel usage flag ---
            Dim isFuelUsedInThisQuarter As Boolean
            ' Prepare1OpTime creates reportKD.dpaTime and sets isFuelUsedInThisQuarter. Every
            ' later call indexes its hours through that array, so this call must come first.
            success = success And AppendixDCommon.Prepare1OpTime(usp, fuelCode, reportKD.dpaUnitTime, _
             rawKD.dpaTime, reportKD.keyTime, reportKD.dpaTime, isFuelUsedInThisQuarter)

            If isFuelUsedInThisQuarter Then
                '(allow MID preparation even if oil is used for ignition only)
                '--- Prepare MID ---
                success = success And AppendixDCommon.Prepare1MID(rawKD.dpaMID, reportKD.keyMID, reportKD.dpaMID)

                '--- Prepare Fd-factor. ---
                '(This must be done before preparing oil mass flow code, because 
                ' source of gcv is first used to determine fd-factor source code.)
                success = success And AppendixDCommon.Prepare1FFactor(fuelCode, reportKD.dpaTime, _
                 rawKD.dpaFdFactor, reportKD.keyFdFactor, reportKD.dpaFdFactor, "d"c, cFdFactorOil)

                '--- Prepare Fc-factor ---
                success = success And AppendixDCommon.Prepare1FFactor(fuelCode, reportKD.dpaTime, _
                 rawKD.dpaFcFactor, reportKD.keyFcFactor, reportKD.dpaFcFactor, "c"c, cFcFactorOil)

                ' Units of measure are set before the flow rate and density, because
                ' Prepare1Density and Prepare1GCVUOM read dpaOilFlowUOMCode hour by hour.
                If isFlowMeasuredInVol Then
                    '--- Report volumeric flow units of measure ---
                    success = success And Prepare1VolFlowRateUOM( _
                     rawKD, reportKD, mp, usp, fuelCode)

                    '(must be before mass flow rate)
                    '--- Prepare volumetric flow rate and code ---
                    success = success And AppendixDCommon.Prepare1FlowRate(usp, fuelCode, _
                     isIgnitionOnly, reportKD.dpaTime, rawKD.dpaOilVolFlowRate, _
                     reportKD.keyOilVolFlowRate, reportKD.dpaOilVolFlowRate, _
                     reportKD.keyOilVolFlowCode, reportKD.dpaOilVolFlowCode, _
                     reportKD.dpaMID, reportKD.dpaDefaultMinOilFlow, coverLetterAutoRemarks)

                    If isFlowReportedInMass Then
                        '--- Report density code and units of measure ---
                        success = success And Prepare1Density(rawKD, reportKD, mp, _
                         usp, fuelCode)
                    End If
                End If

                ' Raw mass flow is prepared only for mass-measured fuel. When volume is measured
                ' but mass is reported, mass flow is computed in step 2 from the volumetric flow
                ' and density prepared here.
                If isFlowReportedInMass AndAlso (Not isFlowMeasuredInVol) Then
                    '--- Prepare mass flow rate and code ---
                    success = success And AppendixDCommon.Prepare1FlowRate(usp, fuelCode, _
                     isIgnitionOnly, reportKD.dpaTime, rawKD.dpaOilMassFlowRate, _
                     reportKD.keyOilMassFlowRate, reportKD.dpaOilMassFlowRate, _
                     reportKD.keyOilMassFlowCode, reportKD.dpaOilMassFlowCode, _
                     reportKD.dpaMID, reportKD.dpaDefaultMinOilFlow, coverLetterAutoRemarks)
                End If

                '--- Prepare GCV and oil GCV sample code ---
                '(must be after mass flow rate preparation, because GCV default 
                '                depends on mass flow rate) 
                success = success And AppendixDCommon.Prepare1GCV( _
                 fuelCode, reportKD.dpaTime, rawKD.dpaGCV, rawKD.dpaGCVCode, _
                 reportKD.keyGCV, reportKD.dpaGCV, reportKD.keyGCVCode, reportKD.dpaGCVCode, _
                 DetermineDefaultGCV(fuelCode, isFlowReportedInMass))

                '--- Report GCV units of measure ---
                success = success And Prepare1GCVUOM( _
                 rawKD, reportKD, mp, usp, fuelCode, isFlowReportedInMass)
            End If

            '-- Save any newly created DPAs in the output list ---
            reportKD.SaveNewReportDPAs(isFuelUsedInThisQuarter)
        End If

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function DetermineDefaultGCV _
     (ByVal fuelCode As String, _
      ByVal isMassFlowReported As Boolean) _
     As TermiteDecimal
        ' Returns a GCV default only when flow is reported as mass. For example, "DSL" with mass
        ' reporting gives 20000 and "OIL" gives 19500. Volume reporting, or any other fuel code,
        ' gives Null, so Prepare1GCV has no value to substitute.
        Dim defaultGCV As TermiteDecimal
        If Not isMassFlowReported Then
            defaultGCV = TermiteDecimal.Null
        Else
            Select Case fuelCode
                Case "DSL"
                    defaultGCV = cGCV_Diesel
                Case "OIL"
                    defaultGCV = cGCV_ResidualOil
                Case Else
                    defaultGCV = TermiteDecimal.Null
            End Select
        End If
        Return defaultGCV
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function Prepare1VolFlowRateUOM _
     (ByVal rawKD As RawKeysAndDPAs, _
      ByVal reportKD As ReportKeysAndDPAs, _
      ByVal mp As MonitoringPlan, _
      ByVal usp As IUnitStackPipe, _
      ByVal fuelCode As String) _
     As Boolean
        ' Builds the volumetric flow units array as enum values stored as decimals. Every hour
        ' starts as LBHR. Hours with op time are then overwritten with a translated unit, taken
        ' either from the raw ignition-oil units or from the monitoring plan's fuel flow records.
        ' A hour whose unit can't be determined ends up Undefined and makes the result False.
        Dim success As Boolean = True

        '--- Setup DPA ---
        reportKD.dpaOilFlowUOMCode = New DPANumeric( _
         Of TermiteDecimal)("BEM-0211", reportKD.dpaTime.BeginDate, _
          reportKD.keyOilFlowUOMCode)
        reportKD.dpaOilFlowUOMCode.SetAllValues(SystemFuelFlowUOMCodeType.LBHR, False)

        '... Data comes from ignition oil raw data ...
        If usp.IsFuelForIgnitionOnly_(fuelCode, reportKD.dpaTime.BeginDate) OrElse _
         usp.IsFuelForIgnitionOnly_(fuelCode, reportKD.dpaTime.EndDate) Then

            '--- Make sure raw data exists ---
            Dim uomDPA As DPA(Of String) = CType(rawKD.dpaOilVolFlowUOM, DPA(Of String))
            ' Without the raw units array no hour can be translated, so the hourly loop below is
            ' skipped entirely.
            If uomDPA Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0934",
                 String.Format("Can't determine oil flow units of measure for ignition oil '{0}'.", _
                 fuelCode))
                success = False
            End If

            If success Then

                '--- Translate units of measure ---
                For i As Integer = 0 To reportKD.dpaTime.Count - 1
                    ' Only hours with op time are translated; other hours keep LBHR. An empty or
                    ' unrecognised raw code leaves that hour Undefined, raises a critical message
                    ' and sets success to False. Upper-casing lets "galhr" match "GALHR".
                    If reportKD.dpaTime.GetValue_Decimal(i).ValueOrZero > 0 Then
                        '-(uomDPA is not nothing, because we checked for it)-
                        Dim translateUOM As VolumetricUnitsOfMeasureType = _
                         VolumetricUnitsOfMeasureType.Undefined
                        Dim rawCode As String = uomDPA.GetValue(i)
                        If String.IsNullOrEmpty(rawCode) Then
                            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0935",
                             String.Format("Can't determine oil flow units of measure for ignition oil '{0}'.", _
                             fuelCode))
                            success = False
                        Else
                            Select Case rawCode.ToUpper
                                Case "GALHR" : translateUOM = VolumetricUnitsOfMeasureType.GALHR
                                Case "SCFH" : translateUOM = VolumetricUnitsOfMeasureType.SCFH
                                Case "BBLHR" : translateUOM = VolumetricUnitsOfMeasureType.BBLHR
                                Case "M3HR" : translateUOM = VolumetricUnitsOfMeasureType.M3HR
                                Case Else
                                    translateUOM = VolumetricUnitsOfMeasureType.Undefined
                                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0936",
                                     String.Format("Oil flow units of measure '{0}' is not valid.", _
                                     rawCode),
                                     "Fuel=" & fuelCode,
                                     "Tstamp=" & reportKD.dpaTime.TimestampForIndex(i).ToString)
                                    success = False
                            End Select
                        End If
                        '(not easy to setup a rounding rule because value comes from raw)
                        reportKD.dpaOilFlowUOMCode.SetValue(i, _
                         CType(translateUOM, TermiteDecimal))
                    End If
                Next

            End If

        Else

            '... Data comes from monitoring system data ...

            '--- Define DPAs ---
            '(set reportKD.dpaOilFlowUOMCode on a separate loop, so that actual data gets saved 
            '  and preserves the start time of the oil system.)
            Dim dpa As DPA(Of XmlMonPlan.MonitoringSystemData) = _
             usp.FindMonSystemsDPA_(CType(reportKD.dpaMID, DPA(Of String)))

            '--- Translate units of measure ---
            For i As Integer = 0 To dpa.Count - 1
                ' FindMonSystemsDPA_ maps each hour's MID to its monitoring system. The loop runs
                ' over that array's count but reads op time at the same index, so both are taken
                ' as hourly arrays over the same quarter.
                If reportKD.dpaTime.GetValue_Decimal(i).ValueOrZero > 0 Then

                    Dim timestamp As Date = dpa.TimestampForIndex(i)
                    Dim monSys As XmlMonPlan.MonitoringSystemData = dpa.GetValue(i)
                    Dim isFuelFlowUOMDefined As Boolean = False
                    Dim rawCode As XmlMonPlan.SystemFuelFlowUOMCodeType = _
                     XmlMonPlan.SystemFuelFlowUOMCodeType.LBHR

                    '--- Deal with missing oil MID ---
                    If monSys Is Nothing Then
                        '...Missing MID ...
                        '--- Try to find an OIL flow system ---
                        Dim oilMassSys As MonitoringSystemData = _
                         usp.FindPrimaryMonSystem_(SystemTypeCodeType.OILM, timestamp, fuelCode)
                        '--- Try to find an OILV flow system ---
                        Dim oilVolSys As MonitoringSystemData = _
                         usp.FindPrimaryMonSystem_(SystemTypeCodeType.OILV, timestamp, fuelCode)
                        ' With the MID missing, the primary OILM or OILV system is used only when
                        ' exactly one of them is active. When both are active the hour is
                        ' ambiguous and is reported. When neither is active, monSys stays Nothing
                        ' and the missing-units error below fires.
                        If Not oilMassSys Is Nothing AndAlso Not oilVolSys Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0212",
                             String.Format("Can't determine {0} flow units of measure. " & _
                             "Oil MID is missing, and both OILV and OILM monitoring " & _
                             "systems are defined and active.", _
                             fuelCode),
                             "OILV MID=" & oilVolSys.MID_,
                             "OILM MID=" & oilMassSys.MID_,
                             "Tstamp=" & timestamp.ToString)
                            success = False
                        Else
                            If Not oilMassSys Is Nothing Then
                                monSys = oilMassSys
                            ElseIf Not oilVolSys Is Nothing Then
                                monSys = oilVolSys
                            End If
                        End If
                    End If

                    '--- Translate UOM code to HP ---
                    If Not monSys Is Nothing Then
                        ' The first fuel flow record whose date range covers the hour supplies the
                        ' units. Later overlapping records are ignored.
                        For Each oilFlowDatum As XmlMonPlan.MonitoringSystemFuelFlowData In _
                         monSys.MonitoringSystemFuelFlowData
                            If timestamp >= oilFlowDatum.BeginDateHour_ AndAlso _
                             timestamp <= oilFlowDatum.EndDateHour_ Then
                                isFuelFlowUOMDefined = True
                                rawCode = oilFlowDatum.SystemFuelFlowUOMCode
                                Exit For
                            End If
                        Next
                    End If

                    '--- Make sure data was found ---
                    If Not isFuelFlowUOMDefined Then
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0213",
                         String.Format("Can't determine {0} flow units of measure. " & _
                         "Oil MID is missing. Software will assume lb/hr.",
                         fuelCode),
                         "Tstamp=" & timestamp.ToString)
                        success = False
                    End If

                    '--- Translate raw UOM code into HP code ---
                    Dim translateUOM As VolumetricUnitsOfMeasureType = VolumetricUnitsOfMeasureType.Undefined
                    ' A monitoring plan unit of LBHR is a mass rate with no volumetric equivalent,
                    ' so that hour gets Undefined. HSCF is translated but is still reported as not
                    ' allowed for oil. Any Undefined hour later makes Prepare1Density warn and
                    ' Prepare1GCVUOM leave the GCV unit Undefined.
                    If isFuelFlowUOMDefined Then
                        Select Case rawCode
                            Case XmlMonPlan.SystemFuelFlowUOMCodeType.GALHR
                                translateUOM = VolumetricUnitsOfMeasureType.GALHR
                            Case XmlMonPlan.SystemFuelFlowUOMCodeType.BBLHR
                                translateUOM = VolumetricUnitsOfMeasureType.BBLHR
                            Case XmlMonPlan.SystemFuelFlowUOMCodeType.HSCF
                                translateUOM = VolumetricUnitsOfMeasureType.HSCF
                                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0937",
                                "Oil flow units of measure (HSCF) in monitor plan is not " & _
                                "allowed for oil.",
                                "Tstamp=" & timestamp.ToString)
                                success = False
                            Case XmlMonPlan.SystemFuelFlowUOMCodeType.LBHR
                                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0675",
                                "Can't translate monitor plan oil flow units of " & _
                                "measure (LBHR) to emissions oil flow units of measure.",
                                "Tstamp=" & timestamp.ToString)
                                success = False
                                translateUOM = VolumetricUnitsOfMeasureType.Undefined
                            Case XmlMonPlan.SystemFuelFlowUOMCodeType.M3HR
                                translateUOM = VolumetricUnitsOfMeasureType.M3HR
                            Case XmlMonPlan.SystemFuelFlowUOMCodeType.SCFH
                                translateUOM = VolumetricUnitsOfMeasureType.SCFH
                            Case Else
                                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0674",
                                 "Can't translate monitor plan oil flow units of " & _
                                 "measure to emissions oil flow units of measure.",
                                 "Tstamp=" & timestamp.ToString)
                                success = False
                                translateUOM = VolumetricUnitsOfMeasureType.Undefined
                        End Select
                    End If

                    '--- Translate monitor plan UOM code to HP code ---
                    reportKD.dpaOilFlowUOMCode.SetValue(i, _
                     CType(translateUOM, TermiteDecimal))
                End If
            Next

        End If

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function Prepare1Density _
     (ByVal rawKD As RawKeysAndDPAs, _
      ByVal reportKD As ReportKeysAndDPAs, _
      ByVal mp As MonitoringPlan, _
      ByVal usp As IUnitStackPipe, _
      ByVal fuelCode As String) _
     As Boolean
        ' Requires the raw density and density code arrays, which rawKD.Setup checked under the
        ' same flags. It also requires dpaOilFlowUOMCode, already set by Prepare1VolFlowRateUOM,
        ' because each hour's density default and density unit follow that hour's flow unit.
        Dim success As Boolean = True

        '=== Setup DPAs (density units DPA must be missingvaluesok, to allow substitution) ===
        '--- Setup data DPA ---
        reportKD.dpaOilDensity = CType(rawKD.dpaOilDensity.Clone(reportKD.keyOilDensity), IDPANumeric)
        ' Raw density is rounded to 5 digits before any substitution, and defaults set later are
        ' not rounded again.
        reportKD.dpaOilDensity.RoundingDigits = 5
        reportKD.dpaOilDensity.RoundAllValues()

        '--- Setup code DPA ---
        reportKD.dpaOilDensityCode = CType(rawKD.dpaOilDensityCode.Clone(reportKD.keyOilDensityCode), IDPANumeric)

        '--- Setup units of measure DPA ---
        reportKD.dpaOilDensityUOMCode = New DPANumeric( _
         Of TermiteDecimal)("BEM-0214", reportKD.dpaTime.BeginDate, reportKD.keyOilDensityUOMCode)
        ' Starts every hour at Undefined. Hours with op time are overwritten below, so hours
        ' without op time keep Undefined.
        reportKD.dpaOilDensityUOMCode.SetAllValues(HourlyParameterFuelFlowUnitsOfMeasureCodeType.Undefined, False)

        '=== Substitute defaults ===
        '--- Do each hour ---
        Dim numSubstitutions As Integer
        For i As Integer = 0 To reportKD.dpaTime.Count - 1
            If reportKD.dpaTime.GetValue_Decimal(i).ValueOrZero > 0 Then
                Dim timestamp As Date = reportKD.dpaTime.TimestampForIndex(i)

                '--- Get fuel flow unit of measure ---
                Dim volFlowUOM As VolumetricUnitsOfMeasureType = _
                 CType(Convert.ToInt32( _
                 reportKD.dpaOilFlowUOMCode.GetValue_Decimal(i).ValueOrZero), VolumetricUnitsOfMeasureType)

                '--- Check density data ---
                Dim density As TermiteDecimal = _
                 reportKD.dpaOilDensity.GetValue_Decimal(i)
                ' A missing or non-positive density is replaced. For example, an hour of "DSL" in
                ' GALHR gets 7.4 with source code 8. The hour is counted even when the default is
                ' Null, as for "OOL"; the hour then stays empty, and the warning after the loop
                ' fails the step.
                If density.IsNull OrElse density.ValueOrZero <= 0 Then
                    '...Oil density is missing ...
                    Dim defaultDensity As TermiteDecimal = _
                     DetermineDefaultDensity(fuelCode, volFlowUOM)
                    reportKD.dpaOilDensity.SetValue(i, defaultDensity)
                    reportKD.dpaOilDensityCode.SetValue(i, cGCVSampleCode_TableD6Default)
                    numSubstitutions += 1
                End If

                '--- Translate density units of measure ---
                Dim densityUOM As HourlyParameterFuelFlowUnitsOfMeasureCodeType = _
                 HourlyParameterFuelFlowUnitsOfMeasureCodeType.Undefined
                ' The density unit must match the flow unit, so that volume times density later
                ' gives pounds per hour. An Undefined flow unit raises one warning for each such
                ' hour and fails the step.
                Select Case volFlowUOM
                    Case VolumetricUnitsOfMeasureType.BBLHR
                        densityUOM = HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBBBL
                    Case VolumetricUnitsOfMeasureType.SCFH
                        densityUOM = HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBSCF
                    Case VolumetricUnitsOfMeasureType.M3HR
                        densityUOM = HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBM3
                    Case VolumetricUnitsOfMeasureType.GALHR
                        densityUOM = HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBGAL
                    Case Else
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0215",
                         String.Format("Can't determine {0} density UOM for {1}, because oil flow UOM={2}.", _
                         fuelCode, timestamp.ToString, FirstEnumName(volFlowUOM)),
                         "Key=" & reportKD.dpaOilDensityUOMCode.Key)
                        success = False
                End Select
                reportKD.dpaOilDensityUOMCode.SetValue(i, _
                 CType(densityUOM, TermiteDecimal))

            End If
        Next

        '--- Substitution limitations ---
        If numSubstitutions > 0 Then
            ' Only "DSL" and "OIL" have defaults in DetermineDefaultDensity, so substitutions for
            ' those are informational. Substitutions for any other fuel left hours empty and are
            ' treated as failures.
            If fuelCode = "DSL" OrElse fuelCode = "OIL" Then
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0216",
                 String.Format("{0} density is missing for {1} hours. " & _
                 "Substituted default density value.", _
                 fuelCode, numSubstitutions),
                 "Key=" & reportKD.dpaOilDensity.Key)
            Else
                '...Otherwise, don't allow substitution ...
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0217",
                 String.Format("{0} density is missing for {1} hours. " & _
                 "Can't substitute default value because 40CFR75 Appendix D Table " & _
                 "D-6 does not define a default density for {0}.", _
                 fuelCode, numSubstitutions),
                 "Key=" & reportKD.dpaOilDensity.Key)
                success = False
            End If
        End If


        '=== For fuel flow, there is no substitution for volumetric flow units ===
        '          (If there were, it would be handled above in density) ===

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function DetermineDefaultDensity _
     (ByVal fuelCode As String, _
      ByVal volFlowUOM As VolumetricUnitsOfMeasureType) _
     As TermiteDecimal
        '40CFR75 Appendix D Table D-6:

        Dim defaultDens As TermiteDecimal
        ' "OOL" returns Null before the unit is examined, and any fuel other than "DSL" or "OIL"
        ' also falls through to Null. The literal values equal the per-gallon densities times
        ' gallons per unit; for example, 7.4 × 42 = 310.8 for diesel in barrels.
        If fuelCode = "OOL" Then
            defaultDens = TermiteDecimal.Null
        Else
            Select Case volFlowUOM
                Case VolumetricUnitsOfMeasureType.GALHR
                    Select Case fuelCode
                        Case "DSL" : defaultDens = CType(7.4D, TermiteDecimal)
                        Case "OIL" : defaultDens = CType(8.5D, TermiteDecimal)
                        Case Else : defaultDens = TermiteDecimal.Null
                    End Select
                Case VolumetricUnitsOfMeasureType.BBLHR
                    Select Case fuelCode
                        Case "DSL" : defaultDens = CType(310.8D, TermiteDecimal)
                        Case "OIL" : defaultDens = CType(357.0D, TermiteDecimal)
                        Case Else : defaultDens = TermiteDecimal.Null
                    End Select
                Case VolumetricUnitsOfMeasureType.SCFH
                    Select Case fuelCode
                        Case "DSL" : defaultDens = CType(55.35584430D, TermiteDecimal)
                        Case "OIL" : defaultDens = CType(63.58441575D, TermiteDecimal)
                        Case Else : defaultDens = TermiteDecimal.Null
                    End Select
                Case VolumetricUnitsOfMeasureType.M3HR
                    Select Case fuelCode
                        Case "DSL" : defaultDens = CType(1954.87317888D, TermiteDecimal)
                        Case "OIL" : defaultDens = CType(2245.46243520D, TermiteDecimal)
                        Case Else : defaultDens = TermiteDecimal.Null
                    End Select
                Case Else
                    defaultDens = TermiteDecimal.Null
            End Select
        End If

        Return defaultDens
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function Prepare1GCVUOM _
     (ByVal rawKD As RawKeysAndDPAs, _
      ByVal reportKD As ReportKeysAndDPAs, _
      ByVal mp As MonitoringPlan, _
      ByVal usp As IUnitStackPipe, _
      ByVal fuelCode As String, _
      ByVal isMassFlowReported As Boolean) As Boolean
        ' Creates the GCV units array. It returns True in every case, so a failed unit translation
        ' shows up only as an Undefined value, never as a failure here. For volume reporting it
        ' reads dpaOilFlowUOMCode, so it must run after Prepare1VolFlowRateUOM.
        Dim success As Boolean = True

        '--- Setup DPA ---
        '(must be missingvaluesok, to allow substitution)
        reportKD.dpaGCVUOMCode = New DPANumeric( _
         Of TermiteDecimal)("BEM-0218", reportKD.dpaTime.BeginDate, reportKD.keyGCVUOMCode)

        ' For mass reporting every hour, including hours with no op time, is set to BTULB, because
        ' GCV is then per pound whatever the flow unit.
        If isMassFlowReported Then
            '...GCV is for mass flow ...
            '--- Set all values to BTULB ---
            reportKD.dpaGCVUOMCode.SetAllValues( _
             HourlyParameterFuelFlowUnitsOfMeasureCodeType.BTULB, False)
        Else
            '...GCV is for volumetric flow ...
            '--- Translate uoms to BTULB ---
            For i As Integer = 0 To reportKD.dpaTime.Count - 1
                If reportKD.dpaTime.GetValue_Decimal(i).ValueOrZero > 0 Then
                    Dim timestamp As Date = reportKD.dpaTime.TimestampForIndex(i)
                    Dim volUOM As VolumetricUnitsOfMeasureType = _
                     CType(Convert.ToInt32( _
                     reportKD.dpaOilFlowUOMCode.GetValue_Decimal(i).ValueOrZero), _
                     VolumetricUnitsOfMeasureType)
                    Dim massUOM As HourlyParameterFuelFlowUnitsOfMeasureCodeType = _
                     HourlyParameterFuelFlowUnitsOfMeasureCodeType.Undefined
                    ' Each volumetric flow unit maps to a per-volume GCV unit. HSCF and Undefined
                    ' have no case, so those hours stay Undefined without a message.
                    Select Case volUOM
                        Case VolumetricUnitsOfMeasureType.BBLHR
                            massUOM = HourlyParameterFuelFlowUnitsOfMeasureCodeType.TBH
                        Case VolumetricUnitsOfMeasureType.SCFH
                            massUOM = HourlyParameterFuelFlowUnitsOfMeasureCodeType.KSCF
                        Case VolumetricUnitsOfMeasureType.M3HR
                            massUOM = HourlyParameterFuelFlowUnitsOfMeasureCodeType.TM3
                        Case VolumetricUnitsOfMeasureType.GALHR
                            massUOM = HourlyParameterFuelFlowUnitsOfMeasureCodeType.KGAL
                    End Select
                    reportKD.dpaGCVUOMCode.SetValue(i, _
                     CType(massUOM, TermiteDecimal))
                End If
            Next
        End If

        Return success
    End Function

#End Region

#Region "Step 2 - Data substitution and heat input rate calculations"

    '------------------------------------------------------------------------------------------------
    Public Shared Function PrepareDataStep2 _
     (ByVal mp As MonitoringPlan, _
      ByVal firstDateInQuarter As Date, _
      ByVal rawHourlyData As DPADictionary, _
      ByVal reportHourlyData As DPADictionary, _
      ByVal history As HistoryData) As Boolean

        ' Visits the same locations as step 1 and uses the same dash-delimited fuel list. From the
        ' unit fuel list it takes only oils that are ignition-only at either end of the quarter,
        ' and it does not apply the date overlap test used in step 1. The quarter end here comes
        ' from GetLastDateInQuarter, not the date-time variant used elsewhere.
        Dim success As Boolean = True

        '--- Calculate the end of the quarter ---
        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateInQuarter(firstDateInQuarter)

        '=== Check whether data prep rule applies ===
        '=== Process every applicable unit or stack or pipe ===
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            If usp.IsMonMethodDefined_( _
             MonMethodCategory.HourlyOilFlow, firstDateInQuarter, lastDateInQuarter) = True Then
                Dim processedFuels As String = ""
                '--- Process every monitoring system ---
                For Each monSys As MonitoringSystemData In usp.MonitoringSystemData
                    Dim delimitedFuel As String = "-" & monSys.FuelCode_ & "-"
                    If monSys.IsOilFlowSystem_ AndAlso _
                     monSys.BeginDateHour_ <= lastDateInQuarter AndAlso _
                     monSys.EndDateHour_ >= firstDateInQuarter AndAlso _
                     processedFuels.IndexOf(delimitedFuel) = -1 Then

                        '--- Prepare data ---
                        success = success And PrepareDataStep2_OneOil( _
                         mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, _
                         monSys.FuelCode_, history)

                        processedFuels &= delimitedFuel
                    End If
                Next

                '--- Check fuel lists for various fuels used for igntion only ---
                If usp.IsUnit_ Then
                    Dim unit As UnitData = CType(usp, UnitData)
                    For Each uf As UnitFuelData In unit.UnitFuelData
                        Dim delimitedFuel As String = "-" & uf.FuelCode_ & "-"
                        If XmlMonPlan.FuelCodes.IsOil(uf.FuelCode_) AndAlso _
                         processedFuels.IndexOf(delimitedFuel) = -1 Then

                            '--- Make sure oil is used for ignition only ---
                            If unit.IsFuelForIgnitionOnly_(uf.FuelCode_, firstDateInQuarter) OrElse _
                             unit.IsFuelForIgnitionOnly_(uf.FuelCode_, lastDateInQuarter) Then

                                '--- Prepare data ---
                                success = success And PrepareDataStep2_OneOil( _
                                 mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, _
                                 uf.FuelCode_, history)

                                processedFuels &= delimitedFuel
                            End If
                        End If
                    Next
                End If
            End If
        Next

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function PrepareDataStep2_OneOil _
     (ByVal mp As MonitoringPlan, _
      ByVal usp As IUnitStackPipe, _
      ByVal firstDateInQuarter As Date, _
      ByVal rawHourlyData As DPADictionary, _
      ByVal reportHourlyData As DPADictionary, _
      ByVal fuelCode As String, _
      ByVal history As HistoryData) As Boolean

        ' Prepares one oil for step 2 from report data only. The flow flags are recomputed exactly
        ' as in step 1 so that Setup loads the same arrays step 1 saved. A failed Setup returns at
        ' once, and so does a quarter with no op time, without saving anything.
        Dim success As Boolean = True

        '--- Calculate the end of the quarter ---
        Dim lastDateTimeInQuarter As Date = _
         CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        '--- Create and set references to new raw and report data keys and DPAs ---
        Dim reportKD As New ReportKeysAndDPAs

        '--- Define/setup objects ---
        Dim isFlowMeasuredInVol As Boolean = _
         usp.IsMonitoringSystemDefined_( _
         SystemTypeCodeType.OILV, fuelCode, firstDateInQuarter, lastDateTimeInQuarter)
        If Not isFlowMeasuredInVol Then
            If usp.IsFuelForIgnitionOnly_(fuelCode, firstDateInQuarter) OrElse _
             usp.IsFuelForIgnitionOnly_(fuelCode, lastDateTimeInQuarter) Then
                Dim key As String = _
                 HourlyParameterFunctions.AssembleItemName( _
                 mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_VolFlowVMC, _
                 fuelCode)
                If rawHourlyData.ContainsKey(key) Then
                    isFlowMeasuredInVol = True
                End If
            End If
        End If
        Dim isFlowReportedInMass As Boolean = _
         usp.IsOilMassFlowReported_(fuelCode, firstDateInQuarter, lastDateTimeInQuarter)
        ' reportKD.dpaTime comes from the report data, so step 1 must have saved op time for this
        ' fuel; a failed Setup stops step 2.
        success = success And reportKD.Setup( _
         mp, usp, fuelCode, isFlowMeasuredInVol, isFlowReportedInMass, firstDateInQuarter, _
         reportHourlyData, KDStep.Step2_MDS)
        If Not success Then
            Return success
        End If

        '--- Deal with quarters in which fuel is not used at all ---
        If Not reportKD.dpaTime.IsAnyValueNonZero Then
            Return success
        End If

        '--- Substitute oil volume or mass flow data ---
        Dim dpaDefinitelyUsed As IDPANumeric = Nothing
        ' The source code array of whichever flow step 1 prepared is searched for the first hour
        ' whose code is 1. That hour becomes firstUsageTime for substitution. If no hour has code
        ' 1, substitution is skipped.
        If isFlowMeasuredInVol Then
            dpaDefinitelyUsed = reportKD.dpaOilVolFlowCode
        Else
            dpaDefinitelyUsed = reportKD.dpaOilMassFlowCode
        End If
        Dim isFirstUsageTimeFound As Boolean
        Dim firstUsageTime As Date
        With dpaDefinitelyUsed
            For i As Integer = 0 To .Count - 1
                If .GetValue_Decimal(i).ValueOrZero = 1 Then
                    isFirstUsageTimeFound = True
                    firstUsageTime = .TimestampForIndex(i)
                    Exit For
                End If
            Next
        End With
        If isFirstUsageTimeFound Then
            ' Only the earliest MDP start date is passed on. A count other than one is reported
            ' and fails the step, but substitution still runs with that earliest date.
            Dim mdpData As MDPStartDateList = usp.MDPStartDates_.Fuel(fuelCode)
            Dim firstMdpStartDate As Date = mdpData.EarliestDate
            If mdpData.Count <> 1 Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0219",
                 "Software is not prepared to handle multiple MDP start dates. " & _
                 "May not substitute missing oil flow data correctly.",
                 "Fuel=" & fuelCode)
                success = False
            End If
            ' Substitution works on the volumetric pair for volume-measured fuel and on the mass
            ' pair otherwise. SubstituteData also receives the whole report dictionary and
            ' history.
            Dim substituteValDPA As IDPANumeric = reportKD.dpaOilMassFlowRate
            Dim substituteCodeDPA As IDPANumeric = reportKD.dpaOilMassFlowCode
            If isFlowMeasuredInVol Then
                substituteValDPA = reportKD.dpaOilVolFlowRate
                substituteCodeDPA = reportKD.dpaOilVolFlowCode
            End If
            success = success And _
             AppendixDCommon.SubstituteData(reportKD.dpaTime, substituteValDPA, substituteCodeDPA, _
             reportHourlyData, mp, usp, fuelCode, history, firstMdpStartDate, firstUsageTime)
        End If

        ' Mass is computed after substitution, so substituted volumetric values are multiplied by
        ' density too. Heat input follows, because it reads the mass flow when mass is reported.
        If isFlowMeasuredInVol Then
            '--- Create mass tolume flow rate DPA by multiplication ---
            If isFlowReportedInMass Then
                success = success And Prepare2MassFlowRateFromVol(reportKD, usp, _
                 fuelCode)
            End If
        End If

        '--- Substitute or calculate heat input rate ---
        '- This is not simply a substitution. If there is an hour with no heat input,
        '  this is because there was no flow. If there were an hour with oil flow and GCV
        '  but no heat input rate, this would be an error and would be flagged by the
        '  validation rules.
        success = success And _
         Prepare2HIRate(mp, usp, fuelCode, reportKD, isFlowReportedInMass)

        '-- Save any newly created DPAs in the output list ---
        reportKD.SaveNewReportDPAs(isFuelUsedInThisQuarter:=True)

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function Prepare2MassFlowRateFromVol _
     (ByVal reportKD As ReportKeysAndDPAs, _
      ByVal usp As IUnitStackPipe, _
      ByVal fuelCode As String) _
     As Boolean
        ' Computes hourly mass flow as volumetric flow times density for fuel hours. The new
        ' arrays replace the Nothing fields that Setup left, so SaveNewReportDPAs finds their keys
        ' absent and adds them.
        Dim success As Boolean = True

        '=== Calculate mass flow from volumetric + density ===
        Dim justOneEquationMissing As Boolean = True
        '--- Setup DPAs ---
        With reportKD
            ' The mass flow code array is typed Of Integer, unlike the other code arrays, and is
            ' read through the same numeric interface.
            .dpaOilMassFlowRate = New DPANumeric( _
             Of TermiteDecimal)("BEM-0220", .dpaTime.BeginDate, _
             .keyOilMassFlowRate)
            .dpaOilMassFlowRate.RoundingDigits = 1
            .dpaOilMassFlowCode = New DPANumeric( _
             Of Integer)("BEM-0221", .dpaTime.BeginDate, _
             .keyOilMassFlowCode)
            For i As Integer = 0 To .dpaOilMassFlowRate.Count - 1
                ' The flag starts True here and becomes False after the first warning, the
                ' opposite sense from the same-named flag in Prepare2HIRate. Either way, a missing
                ' D-3 equation raises at most one warning per call, although the calculation still
                ' runs for every fuel hour.
                If .IsFuelUsageHour(i) Then

                    '--- Make sure equation is defined if DPA is populatable ---
                    '                     (But don't raise message every hour, for readibility) ---
                    If justOneEquationMissing AndAlso Not usp.IsFormulaDefined_( _
                     EquationCodeType.D3, .dpaTime.TimestampForIndex(i)) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0222",
                         String.Format("Software is using equation D-3 to calculate {0} mass oil flow from volumetric flow, but D-3 is not defined in the monitoring plan for {1}.", _
                         fuelCode,
                         .dpaTime.TimestampForIndex(i)),
                         "Key=" & .keyOilMassFlowRate,
                         "There may be more hours with this same problem, but only one error message will be generated.")
                        success = False
                        justOneEquationMissing = False
                    End If

                    '--- Calculate mass flow rate ---
                    Dim massFlow As TermiteDecimal = _
                     CType(.dpaOilVolFlowRate.GetValue_Decimal(i).ValueOrZero * _
                     .dpaOilDensity.GetValue_Decimal(i).ValueOrZero, TermiteDecimal)

                    '--- Assign value ---
                    .dpaOilMassFlowRate.SetValue(i, massFlow)
                    ' For example, 100 gal/hr × 7.4 lb/gal stores 740 and code 2. A missing volume
                    ' or density is read as zero through ValueOrZero, so that hour gets 0 rather
                    ' than an empty value.
                    .dpaOilMassFlowCode.SetValue(i, 2)
                End If
            Next
            ' Values are rounded to one digit once, after the loop; hours with no op time stay
            ' empty.
            .dpaOilMassFlowRate.RoundAllValues()
        End With


        Return success
    End Function

    '------------------------------------------------------------------------------------------------(s2d)
    Private Shared Function Prepare2HIRate _
     (ByVal mp As MonitoringPlan, _
      ByVal usp As IUnitStackPipe, _
      ByVal fuelCode As String, _
      ByVal reportKD As ReportKeysAndDPAs, _
      ByVal isMassFlowReported As Boolean) _
     As Boolean

        ' Computes hourly heat input as flow times GCV divided by one million and records which
        ' formula applies. Here justOneEquationMissing False means no warning has been raised yet.
        ' Hours with no op time are left empty.
        Dim success As Boolean = True
        Dim justOneEquationMissing As Boolean = False

        '--- Setup DPAs ---
        Dim flowDPA As IDPANumeric
        ' Mass-reported fuel uses mass flow, which for volume-measured fuel came from
        ' Prepare2MassFlowRateFromVol just before this. Otherwise the volumetric flow is used,
        ' paired with a per-volume GCV.
        With reportKD
            '--- Shorthand for whether oil is flow-reported in mass or volume ---
            If isMassFlowReported Then
                flowDPA = .dpaOilMassFlowRate
            Else
                flowDPA = .dpaOilVolFlowRate
            End If
            '--- Create and set DPAs --- 
            .dpaHIRate = New DPANumeric( _
             Of TermiteDecimal)("BEM-0223", .dpaTime.BeginDate, .keyHIRate)
            .dpaHIRate.RoundingDigits = 1
            .dpaHIRateFormulaID = New DPA( _
             Of String)("BEM-0224", .dpaTime.BeginDate, .keyHIRateFormulaID)

            For i As Integer = 0 To .dpaHIRate.Count - 1
                If .IsFuelUsageHour(i) Then

                    '--- Find formula ---
                    Dim timestamp As Date = .dpaTime.TimestampForIndex(i)
                    Dim formulaD8 As MonitoringFormulaData = Nothing
                    ' For mass reporting D-8 is tried first and then F-19; for volume reporting
                    ' only F-19V is tried. The rate is computed even when no formula is found, in
                    ' which case that hour's formula ID stays empty.
                    If isMassFlowReported Then
                        formulaD8 = _
                         usp.FindFormula_(EquationCodeType.D8, timestamp)
                        If formulaD8 Is Nothing Then
                            formulaD8 = _
                             usp.FindFormula_(EquationCodeType.F19, timestamp)
                        End If
                        If formulaD8 Is Nothing AndAlso justOneEquationMissing = False Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0225",
                             String.Format("Software is using equation D-8 or F-19 to calculate {0} heat input rate, but the equation is not defined in the monitoring plan for {1}.", _
                             fuelCode,
                             timestamp),
                             "Key=" & .keyHIRate,
                             "There may be more hours with this same problem, but only one error message will be generated.")
                            success = False
                            justOneEquationMissing = True
                        End If
                    Else
                        formulaD8 = _
                         usp.FindFormula_(EquationCodeType.F19V, timestamp)
                        If formulaD8 Is Nothing AndAlso justOneEquationMissing = False Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0226",
                             String.Format("Software is using equation F-19V to calculate {0} heat input rate, but the equation is not defined in the monitoring plan for {1}.", _
                             fuelCode,
                             timestamp),
                             "Key=" & .keyHIRate,
                             "There may be more hours with this same problem, but only one error message will be generated.")
                            success = False
                            justOneEquationMissing = True
                        End If
                    End If

                    '--- Calculate heat input rate ---
                    Dim flowVal As Decimal = _
                     flowDPA.GetValue_Decimal(i).ValueOrZero
                    Dim gcvVal As Decimal = _
                     .dpaGCV.GetValue_Decimal(i).ValueOrZero
                    ' For example, 740 lb/hr × 19500 / 1,000,000 = 14.43, which RoundAllValues
                    ' later rounds to one digit, 14.4. A missing flow or GCV is read as zero,
                    ' giving 0 for that hour.
                    Dim heatInputRate As TermiteDecimal = _
                     CType((flowVal * gcvVal) / 1000000D, TermiteDecimal)

                    '--- Assign value ---
                    .dpaHIRate.SetValue(i, heatInputRate)
                    If Not formulaD8 Is Nothing Then
                        .dpaHIRateFormulaID.SetValue(i, formulaD8.FormulaID)
                    End If
                End If
            Next
            .dpaHIRate.RoundAllValues()
        End With

        Return success
    End Function

#End Region

#Region "Step 3 - Periodic calculated values (Ap.D; SO2 mass emission rate)"

    '------------------------------------------------------------------------------------------------
    Public Shared Function PrepareDataStep3 _
     (ByVal mp As MonitoringPlan, _
      ByVal firstDateInQuarter As Date, _
      ByVal rawHourlyData As DPADictionary, _
      ByVal reportHourlyData As DPADictionary) As Boolean

        ' Visits locations with an SO2 monitoring method in the quarter, choosing fuels the same
        ' way as step 2: active oil flow systems first, then ignition-only oils from the unit fuel
        ' list. Each fuel is prepared at most once per location.
        Dim success As Boolean = True

        '--- Calculate the end of the quarter ---
        Dim lastDateTimeInQuarter As Date = _
         CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        '=== Check whether data prep rule applies ===
        '=== Process every applicable unit or stack or pipe ===
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            If usp.IsMonMethodDefined_( _
             MonMethodCategory.SO2, firstDateInQuarter, lastDateTimeInQuarter) = True Then
                Dim processedFuels As String = ""
                '--- Process every monitoring system ---
                For Each monSys As MonitoringSystemData In usp.MonitoringSystemData
                    Dim delimitedFuel As String = "-" & monSys.FuelCode_ & "-"
                    If monSys.IsOilFlowSystem_ AndAlso _
                     monSys.BeginDateHour_ <= lastDateTimeInQuarter AndAlso _
                     monSys.EndDateHour_ >= firstDateInQuarter AndAlso _
                     processedFuels.IndexOf(delimitedFuel) < 0 Then

                        '--- Prepare data ---
                        success = success And PrepareDataStep3_OneOil( _
                         mp, usp, firstDateInQuarter, _
                         rawHourlyData, reportHourlyData, _
                         monSys.FuelCode_)

                        processedFuels &= delimitedFuel
                    End If
                Next

                '--- Check fuel lists for various fuels used for igntion only ---
                If usp.IsUnit_ Then
                    Dim unit As UnitData = CType(usp, UnitData)
                    For Each uf As UnitFuelData In unit.UnitFuelData
                        Dim delimitedFuel As String = "-" & uf.FuelCode_ & "-"
                        If XmlMonPlan.FuelCodes.IsOil(uf.FuelCode_) AndAlso _
                         processedFuels.IndexOf(delimitedFuel) = -1 Then

                            '--- Make sure oil is used for ignition only ---
                            If unit.IsFuelForIgnitionOnly_(uf.FuelCode_, firstDateInQuarter) OrElse _
                             unit.IsFuelForIgnitionOnly_(uf.FuelCode_, lastDateTimeInQuarter) Then

                                '--- Prepare data ---
                                success = success And PrepareDataStep3_OneOil( _
                                 mp, usp, firstDateInQuarter, _
                                 rawHourlyData, reportHourlyData, _
                                 uf.FuelCode_)

                                processedFuels &= delimitedFuel
                            End If
                        End If
                    Next
                End If
            End If
        Next

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function PrepareDataStep3_OneOil _
     (ByVal mp As MonitoringPlan, _
      ByVal usp As IUnitStackPipe, _
      ByVal firstDateInQuarter As Date, _
      ByVal rawHourlyData As DPADictionary, _
      ByVal reportHourlyData As DPADictionary, _
      ByVal fuelCode As String) As Boolean

        ' Prepares sulfur content and the SO2 rate for one oil. The raw Setup passes True, so
        ' missing raw sulfur arrays become errors. The report Setup loads flow, GCV and heat input
        ' from earlier steps and requires that the sulfur and SO2 arrays are new. Any Setup
        ' failure, or a quarter with no op time, returns without saving.
        Dim success As Boolean = True

        '--- Calculate the end of the quarter ---
        Dim lastDateTimeInQuarter As Date = _
         CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        '--- Create and set references to new raw and report data keys and DPAs ---
        Dim rawKD As New RawKeysAndDPAs

        Dim reportKD As New ReportKeysAndDPAs

        '--- Set some flags ---
        Dim isFlowMeasuredInVol As Boolean = _
         usp.IsMonitoringSystemDefined_( _
         SystemTypeCodeType.OILV, fuelCode, firstDateInQuarter, lastDateTimeInQuarter)
        If Not isFlowMeasuredInVol Then
            If usp.IsFuelForIgnitionOnly_(fuelCode, firstDateInQuarter) OrElse _
             usp.IsFuelForIgnitionOnly_(fuelCode, lastDateTimeInQuarter) Then
                Dim key As String = _
                 HourlyParameterFunctions.AssembleItemName( _
                 mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Oil_VolFlowVMC, _
                 fuelCode)
                If rawHourlyData.ContainsKey(key) Then
                    isFlowMeasuredInVol = True
                End If
            End If
        End If
        Dim isFlowReportedInMass As Boolean = _
         usp.IsOilMassFlowReported_(fuelCode, firstDateInQuarter, lastDateTimeInQuarter)

        '--- Setup keys and DPAs ---
        success = success And rawKD.Setup( _
         mp, usp, fuelCode, isFlowMeasuredInVol, isFlowReportedInMass, firstDateInQuarter, _
         rawHourlyData, True)
        success = success And reportKD.Setup( _
         mp, usp, fuelCode, isFlowMeasuredInVol, isFlowReportedInMass, firstDateInQuarter, _
         reportHourlyData, KDStep.Step3_AppendixDSO2)
        If Not success Then
            Return success
        End If

        '--- Set flags ---
        Dim isFuelUsedInThisQuarter As Boolean = _
         reportKD.dpaTime.IsAnyValueNonZero

        '--- Deal with quarters in which fuel is not used at all ---
        If isFuelUsedInThisQuarter = False Then
            Return success
        End If


        '=== Prepare sulfur content ===
        '--- Reuse input values from appendix D. ---
        reportKD.dpaSulfurContent = CType(rawKD.dpaSulfurContent.Clone(reportKD.keySulfurContent), IDPANumeric)
        ' The raw sulfur values are cloned under the report key and rounded to 4 digits before
        ' substitution. The defaults of 1 and 3.5 need no further rounding.
        reportKD.dpaSulfurContent.RoundingDigits = 4
        reportKD.dpaSulfurContent.RoundAllValues()
        ' Substitution runs before the SO2 calculation so that defaulted hours feed the rate. Both
        ' results are combined with And, so the rate is computed even when substitution reported a
        ' problem.
        reportKD.dpaSulfurContentSOD = CType(rawKD.dpaSulfurContentSOD.Clone(reportKD.keySulfurContentSOD), IDPANumeric)

        '--- Look for missing sulfur content data ---
        success = success And LookForMissingSulfurContentData(reportKD, usp, fuelCode)
        '--- Calculate SO2 mass emission rate from sulfur content ---
        success = success And PrepareSO2MassEmissionRate(reportKD, usp, fuelCode)

        '-- Save any newly created DPAs in the output list ---
        reportKD.SaveNewReportDPAs(isFuelUsedInThisQuarter)

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function LookForMissingSulfurContentData _
     (ByVal reportKD As ReportKeysAndDPAs, _
      ByVal usp As IUnitStackPipe, _
      ByVal fuelCode As String) _
     As Boolean
        '(DPAs must allow missing data to allow substitution)
        Dim success As Boolean = True
        ' Fills missing or non-positive sulfur content on fuel hours with the fuel's default and
        ' marks those hours with source code 8. It then counts fuel hours whose sulfur source code
        ' is still empty. Either kind of unfilled data makes the result False.
        Dim numSubstitutions As Integer


        '=== Substitute for missing sulfur content data ===
        '--- Find substitution value ---
        Dim defaultSO2Content As TermiteDecimal = _
         DetermineDefaultSulfurContent(fuelCode)
        With reportKD.dpaSulfurContent
            For i As Integer = 0 To .Count - 1
                If reportKD.IsFuelUsageHour(i) Then

                    '--- Check raw data ---
                    Dim dataVal As TermiteDecimal = _
                     .GetValue_Decimal(i)

                    '--- Deal with sulfur content data missing or zero ---
                    If dataVal.IsNull OrElse dataVal.Value <= 0 Then
                        ' For example, a "DSL" hour with empty sulfur content gets 1 and code 8.
                        ' For a fuel without a default, the empty branch leaves both the value and
                        ' the code unset, but the hour is still counted for the message below.
                        numSubstitutions += 1

                        '--- Determine substituted value ---
                        dataVal = defaultSO2Content
                        If dataVal.IsNull Then
                        Else
                            '...Oil sulfur content data is zero or is missing
                            .SetValue(i, dataVal)
                            reportKD.dpaSulfurContentSOD.SetValue(i, cGCVSampleCode_TableD6Default)
                        End If

                    End If
                End If
            Next
        End With

        '=== Deal with substitution limitations ===
        If numSubstitutions > 0 Then
            ' Counted hours for "DSL" and "OIL" were all filled, so only an informational message
            ' follows. For any other fuel no hour was filled, and the summary-level critical
            ' message fails the step.
            If fuelCode = "DSL" OrElse fuelCode = "OIL" Then
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0260",
                 String.Format("{0} oil sulfur content is missing for {1} hours. " & _
                 "Substituted {2} (the default sulfur content for {0}).", _
                 fuelCode, numSubstitutions, defaultSO2Content),
                 "Key=" & reportKD.dpaSulfurContent.Key)
            Else
                '...Otherwise don't allow substitution ...
                MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Summary, "BEM-0261",
                 String.Format("{0} oil sulfur content is missing for {1} hours. " & _
                 "Can't substitute default value because 40CFR75 Appendix D Table D-6 " & _
                 "does not define a default value for this oil type.", _
                 fuelCode, numSubstitutions),
                 "Key=" & reportKD.dpaSulfurContent.Key)
                success = False
            End If
        End If

        '--- Deal with missing sulfur content SOD code ---
        With reportKD.dpaSulfurContentSOD
            ' Substituted hours already received a code above, so the hours counted here are those
            ' whose raw code was missing while the raw value was present, or hours left unfilled
            ' for a fuel without a default. Only the first such timestamp is kept for the message.
            Dim firstMissingCodeTime As Date
            Dim numMissingCode As Integer
            For i As Integer = 0 To reportKD.dpaSulfurContentSOD.Count - 1
                If reportKD.IsFuelUsageHour(i) Then
                    If .GetValue_Decimal(i).IsNull Then
                        numMissingCode += 1
                        If numMissingCode = 1 Then
                            firstMissingCodeTime = reportKD.dpaSulfurContentSOD.TimestampForIndex(i)
                        End If
                    End If
                End If
            Next
            If numMissingCode > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0262",
                 String.Format("{0} oil sulfur SOD code data is missing for {1} hours. First occurrence at {2}.", _
                 fuelCode, numMissingCode, firstMissingCodeTime),
                 "Key=" & reportKD.dpaSulfurContentSOD.Key)
                success = False
            End If
        End With

        Return success
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function DetermineDefaultSulfurContent _
     (ByVal fuelCode As String) _
     As TermiteDecimal
        '40CFR75 Appendix D Table D-6:
        Dim defaultSulfurContent As TermiteDecimal
        Select Case fuelCode
            Case "DSL" : defaultSulfurContent = cSulfurContent_Diesel
            Case "OIL" : defaultSulfurContent = cSulfurContent_ResidualOil
            Case Else : defaultSulfurContent = TermiteDecimal.Null
        End Select
        Return defaultSulfurContent
    End Function

    '------------------------------------------------------------------------------------------------
    Private Shared Function PrepareSO2MassEmissionRate _
     (ByVal reportKD As ReportKeysAndDPAs, _
      ByVal usp As IUnitStackPipe, _
      ByVal fuelCode As String) _
     As Boolean

        ' Computes the SO2 mass rate for each fuel hour from mass flow and sulfur content using
        ' equation D-2. The arrays are created only when Setup left them Nothing, which in step 3
        ' is the only case that reaches here. The result is False when D-2 is missing or when
        ' sulfur data or its code is still empty.
        Dim success As Boolean = True

        '--- Deal with when this is not the first time this is called ---
        Dim justOneEquationMissing As Boolean = False
        With reportKD
            If .dpaSO2MassRate Is Nothing Then
                '...This is the first time here ...
                .dpaSO2MassRate = New DPANumeric( _
                 Of TermiteDecimal)("BEM-0263", .dpaTime.BeginDate, _
                 .keySO2MassRate)
                .dpaSO2MassRate.RoundingDigits = 1
            End If
            If .dpaSO2MassRateFormulaID Is Nothing Then
                '...This is the first time here ...
                .dpaSO2MassRateFormulaID = New DPA( _
                 Of String)("BEM-0264", .dpaTime.BeginDate, _
                 .keySO2MassRateFormulaID)
            End If

            Dim firstMissingSulfurContent As Date
            Dim numMissingSulfurContent As Integer
            Dim firstMissingSodCode As Date
            Dim numMissingSodCode As Integer
            ' Hours without a D-2 formula are left empty in both arrays. Only one warning is
            ' raised per call, using the same flag sense as Prepare2HIRate.
            For i As Integer = 0 To .dpaSO2MassRate.Count - 1
                If .IsFuelUsageHour(i) Then

                    '--- Make sure equation is defined ---
                    Dim formulaD2 As MonitoringFormulaData = _
                     usp.FindFormula_(EquationCodeType.D2, .dpaTime.TimestampForIndex(i))
                    If formulaD2 Is Nothing AndAlso justOneEquationMissing = False Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0265",
                         String.Format("Software is using equation D-2 to calculate {0} SO2 " & _
                         "mass emission rate, but D-2 is not defined in the monitoring plan " & _
                         "for {1}.", _
                         fuelCode,
                         .dpaTime.TimestampForIndex(i)),
                         "Key=" & .keySO2MassRate,
                         "There may be more hours with this same problem, but only one error " & _
                         "message will be generated.")
                        success = False
                        justOneEquationMissing = True
                    End If

                    '--- Calculate substituted SO2 mass emission rate and formula ID ---
                    If Not formulaD2 Is Nothing Then
                        Dim massFlowVal As TermiteDecimal = .dpaOilMassFlowRate.GetValue_Decimal(i)
                        Dim sulfurContentVal As TermiteDecimal = _
                         .dpaSulfurContent.GetValue_Decimal(i)
                        ' For example, 740 lb/hr × 2 × (1 / 100) = 14.8 for diesel at its default
                        ' sulfur content. The value is rounded to one digit after the loop.
                        Dim so2MassEmissionRate As TermiteDecimal = _
                         CType(2D * massFlowVal * (sulfurContentVal / 100D), TermiteDecimal)
                        .dpaSO2MassRate.SetValue(i, so2MassEmissionRate)
                        .dpaSO2MassRateFormulaID.SetValue(i, formulaD2.FormulaID)

                        ' These counts include only hours that had a D-2 formula, so hours skipped
                        ' for a missing formula are not reported again as missing sulfur data.
                        If sulfurContentVal.IsNull Then
                            numMissingSulfurContent += 1
                            If numMissingSulfurContent = 1 Then
                                firstMissingSulfurContent = .dpaTime.TimestampForIndex(i)
                            End If
                        End If
                        If reportKD.dpaSulfurContentSOD.GetValue_Decimal(i).IsNull Then
                            numMissingSodCode += 1
                            If numMissingSodCode = 1 Then
                                firstMissingSodCode = .dpaTime.TimestampForIndex(i)
                            End If
                        End If
                    End If
                End If
            Next
            .dpaSO2MassRate.RoundAllValues()

            ' Any sulfur content still empty at this point belongs to a fuel without a default, or
            ' to an hour LookForMissingSulfurContentData left unfilled. One message is raised with
            ' the count and the first timestamp, not one message per hour.
            If numMissingSulfurContent > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0266",
                 String.Format("{0} sulfur content data is missing for {1} hours. " & _
                 "First occurrence at {2}. {3}", _
                 fuelCode, numMissingSulfurContent, firstMissingSulfurContent, _
                 "See Table D-6 in 40CFR75 Appendix D for instructions on how to " & _
                 "substitute missing gas sulfur content."),
                 "Key=" & .keySulfurContent)
                success = False
            End If
            If numMissingSodCode > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0267",
                 String.Format("{0} sulfur content SOD code is missing for {1} hours. " & _
                 "First occurrence at {2}.", _
                 fuelCode, numMissingSodCode, firstMissingSodCode),
                 "Key=" & .keySulfurContentSOD)
                success = False
            End If

        End With

        Return success
    End Function

#End Region

#End Region 'Data prep subroutines

End Class

End Namespace
