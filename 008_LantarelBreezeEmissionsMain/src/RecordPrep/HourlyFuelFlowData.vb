' Builds the hourly fuel flow records for one quarter and attaches them to the matching hourly
' operating data records. CreateRecords visits each unit, stack or pipe that has an HourlyFuelFlow
' method in the quarter. For each distinct fuel of a gas or oil flow system active in the quarter,
' and for each ignition-only oil fuel of a unit, it hands off to a gas or an oil builder. Each
' builder loads hour-indexed arrays from the reported hourly data dictionary, walks every
' fuel-usage hour and adds one HourlyFuelFlowData with its parameter children to the operating
' record that FindHODRecord returns. Success is one Boolean combined with a non-short-circuit And,
' so every builder and setup still runs after a failure. AEReportKeysAndDPAsForFuel loads the
' per-fuel NOx arrays that the builders read only when an LMEAppEEndOfPipe method is defined.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General.CalendarRoutines

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
  ''' <summary>
  ''' Holds only Shared members; the Private constructor keeps callers from creating instances, so
  ''' the only entry point is CreateRecords.
  ''' </summary>
  Public Class HourlyFuelFlowData
    Private Sub New()
      'prevent instantiating this class
    End Sub

    ''' <summary>
    ''' Returns True only if every per-fuel builder call returns True. It fills the
    ''' HourlyFuelFlowData lists of records already in hodRecords and does not add any operating
    ''' records of its own.
    ''' </summary>
    Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date _
                                             , ByVal reportHourlyData As Common.General.DPADictionary, ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
      Dim result As Boolean = True 'initialize assuming success
      ' The quarter window runs from firstDateInQuarter to this value, and every system, method
      ' and ignition check below is tested against it.
      Dim lastDateTimeInQuarter As Date = GetLastDateTimeInQuarter(firstDateInQuarter)
      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
        ' A location with no HourlyFuelFlow method anywhere in the window gets no records, even if
        ' it has gas or oil systems.
        If usp.IsMonMethodDefined_(MonMethodCategory.HourlyFuelFlow, firstDateInQuarter, lastDateTimeInQuarter) Then
          'go through each gas and oil system and create FFF records
          Dim gasFuels As String = "" 'dash-fuel-dash fuel codes used in this function
          ' The variable gasFuels holds both gas and oil codes, each wrapped in dashes, such as
          ' "-A--B-". It is reset for each location, so the same fuel can be processed again at
          ' another location.
          For Each msd As MonitoringSystemData In usp.MonitoringSystemData
            If msd.IsGasFlowSystem_ OrElse msd.IsOilFlowSystem_ Then
              ' This is an overlap test, so a system that ends or starts in the middle of the
              ' quarter still counts.
              If msd.BeginDateHour_ <= lastDateTimeInQuarter AndAlso msd.EndDateHour_ >= firstDateInQuarter Then
                Dim delimitedFuel As String = "-" & msd.FuelCode_ & "-"
                ' Two systems for the same fuel, such as a primary and a backup, produce only one
                ' set of records for that fuel. The dashes stop a partial match, so a code "AB" is
                ' not found inside "-XABX-".
                If gasFuels.IndexOf(delimitedFuel) < 0 Then
                  If msd.IsGasFlowSystem_ Then
                    ' Using And rather than AndAlso means the builder always runs, even when
                    ' result is already False.
                    result = result And CreateRecords_OneUnitGas(mp, usp, msd.FuelCode_, firstDateInQuarter, reportHourlyData, hodRecords)
                  ElseIf msd.IsOilFlowSystem_ Then
                    result = result And CreateRecords_OneUnitOil(mp, usp, msd.FuelCode_, firstDateInQuarter, reportHourlyData, hodRecords)
                  End If
                  ' The code is added after the builder call, so the oil pass below skips this
                  ' fuel even if the builder failed.
                  gasFuels &= delimitedFuel
                End If
              End If
            End If
          Next
          ' Only units carry UnitFuelData, and the CType relies on IsUnit_ having been true.
          If usp.IsUnit_ Then
            Dim unit As UnitData = CType(usp, UnitData)
            'now go through each ignition oil fuel (the non-ignition fuels were done above) and make FFF records
            For Each ufd As UnitFuelData In unit.UnitFuelData
              Dim delimitedFuel As String = "-" & ufd.FuelCode_ & "-"
              ' Skips fuels that are not oil and oil fuels already handled through a flow system
              ' above. Comparing with -1 is the same test as the < 0 used earlier.
              If FuelCodes.IsOil(ufd.FuelCode_) AndAlso gasFuels.IndexOf(delimitedFuel) = -1 Then 'then these fuels were not included above
                ' Ignition-only status is checked only at the first date and at the last date-time
                ' of the quarter. The fuel qualifies if either check is true.
                If unit.IsFuelForIgnitionOnly_(ufd.FuelCode_, firstDateInQuarter) OrElse _
                    unit.IsFuelForIgnitionOnly_(ufd.FuelCode_, lastDateTimeInQuarter) Then
                  result = result And CreateRecords_OneUnitOil(mp, usp, ufd.FuelCode_, firstDateInQuarter, reportHourlyData, hodRecords)
                  ' Marks the fuel as done, so a second UnitFuelData row with the same oil code
                  ' does not create duplicate records.
                  gasFuels &= delimitedFuel
                End If
              End If
            Next
          End If
        End If
      Next
      Return result
    End Function

    ''' <summary>
    ''' Gas builder for one location and fuel. It returns False if a setup fails or if any
    ''' fuel-usage hour has no operating record, and it still processes the remaining hours.
    ''' </summary>
    Private Shared Function CreateRecords_OneUnitGas(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal fuelCode As String _
                                             , ByVal firstDateInQuarter As Date, ByVal reportHourlyData As Common.General.DPADictionary _
                                             , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
      Dim result As Boolean = True 'initialize assuming success
      Dim lastDateTimeInQuarter As Date = GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim rk As New DataPrep.AppendixDGas.ReportKeysAndDPAs
      Dim aekf As New AEReportKeysAndDPAsForFuel
      ' These three flags are decided once for the whole quarter. They control which optional
      ' parameter arrays are looked at for every hour.
      Dim findSO2mass As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.LMEAppE, firstDateInQuarter, lastDateTimeInQuarter)
      Dim findCO2mass As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.EqP19, firstDateInQuarter, lastDateTimeInQuarter)
      Dim findNOx As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.LMEAppEEndOfPipe, firstDateInQuarter, lastDateTimeInQuarter)

      ' A setup failure is folded into result, but the method goes on. Because result is already
      ' False at that point, every NOx parameter below is written without values.
      result = result And rk.Setup(mp, usp, fuelCode, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep)
      If findNOx Then
        ' The isGas argument True makes the NOx setup read the gas fuel-time array.
        result = result And aekf.Setup(mp, usp, fuelCode, True, firstDateInQuarter, reportHourlyData)
      End If

      If rk.dpaTime.IsAnyValueNonZero = False Then Return result 'returns if there are no time values (because there is no FFF data to create records from)

      ' The index t is the position in the quarter's hourly arrays, and TimestampForIndex turns it
      ' into the hour used to find the operating record.
      For t As Integer = 0 To rk.dpaTime.Count - 1
        Dim timestamp As Date = rk.dpaTime.TimestampForIndex(t)
        If rk.IsFuelUsageHour(t) Then
          'NOTE: requirement says this record only needed when fuel was reported in quarter
          Dim hod As XmlEmissions.HourlyOperatingData = FindHODRecord(usp.ID_, timestamp, t, hodRecords)
          ' A missing operating record drops this hour's fuel flow record and marks the whole call
          ' as failed. The loop then moves on to the next hour.
          If hod Is Nothing Then
            result = False
          Else
            Dim fff As New XmlEmissions.HourlyFuelFlowData
            fff.FuelUsageTime_ = rk.dpaTime.GetValue_Decimal(t)
            fff.FuelCode = XmlEmissions.FuelCodes.StringToHourlyFuelFlowFuelCodeType(fuelCode)
            fff.MonitoringSystemID = rk.dpaMID.GetValue(t).ToString()
            ' ValueOrZero turns a missing source-of-data code into 0 rather than failing.
            fff.SourceOfDataVolumetricCode = CInt(rk.dpaGasFlowCode.GetValue_Decimal(t).ValueOrZero)
            fff.VolumetricFlowRate_ = rk.dpaGasFlowRate.GetValue_Decimal(t)
            ' For gas the volume unit is always SCF. The oil builder reads its unit from the data
            ' instead.
            fff.VolumetricUnitsOfMeasureCode = XmlEmissions.VolumetricUnitsOfMeasureType.SCF
            hod.HourlyFuelFlowData.Add(fff)

            ' Heat input and GCV children are added for every usage hour that has an operating
            ' record. The optional children below depend on the method flags and on each array
            ' having a value for this hour.
            Dim pfff As New XmlEmissions.HourlyParameterFuelFlowData
            pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.HI
            pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.MMBTUPHR
            pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(rk.dpaHIRate.GetValue_Decimal(t).Value)
            pfff.FormulaIdentifier = rk.dpaHIRateFormulaID.GetValue(t).ToString()
            pfff.SampleTypeCode = XmlEmissions.SulfurSampleTypeCodeType.novalue    'NA
            fff.HourlyParameterFuelFlowData.Add(pfff)

            pfff = New XmlEmissions.HourlyParameterFuelFlowData
            pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.GCV
            pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.BTUPSCF
            pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(rk.dpaGCV.GetValue_Decimal(t).Value)
            ' The GCV sample type comes from its own code array at the same hour index.
            pfff.SampleTypeCode = CInt(rk.dpaGCVCode.GetValue_Decimal(t).Value)
            fff.HourlyParameterFuelFlowData.Add(pfff)

            ' Each of the three SO2-related arrays is optional on its own. A child is added only
            ' when the array exists and holds a value at index t.
            If findSO2mass Then
              If rk.dpaSO2MassRate IsNot Nothing Then
                Dim d As Common.General.TermiteDecimal = rk.dpaSO2MassRate.GetValue_Decimal(t)
                If d.HasValue Then
                  pfff = New XmlEmissions.HourlyParameterFuelFlowData
                  pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.SO2_GAS_RATE
                  pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBPHR
                  pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                  pfff.FormulaIdentifier = rk.dpaSO2MassRateFormulaID.GetValue(t).ToString()
                  pfff.SampleTypeCode = XmlEmissions.SulfurSampleTypeCodeType.novalue    'NA
                  fff.HourlyParameterFuelFlowData.Add(pfff)
                End If
              End If
              If rk.dpaSO2DefaultRate IsNot Nothing Then
                Dim d As Common.General.TermiteDecimal = rk.dpaSO2DefaultRate.GetValue_Decimal(t)
                If d.HasValue Then
                  pfff = New XmlEmissions.HourlyParameterFuelFlowData
                  pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.SO2_DEFAULT_RATE
                  pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBMMBTU
                  pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                  pfff.SampleTypeCode = XmlEmissions.SulfurSampleTypeCodeType.novalue    'NA
                  ' Unlike the other children, the formula identifier for the default rate is set
                  ' only when the string is non-empty, so an empty value leaves the field unset.
                  Dim s As String = CStr(rk.dpaSO2DefaultRateFormulaID.GetValue(t))
                  If String.IsNullOrEmpty(s) = False Then
                    pfff.FormulaIdentifier = s
                  End If
                  fff.HourlyParameterFuelFlowData.Add(pfff)
                End If
              End If
              ' For gas, sulfur content uses the PCT unit, while the oil builder uses PCTWT.
              If rk.dpaSulfurContent IsNot Nothing Then
                Dim d As Common.General.TermiteDecimal = rk.dpaSulfurContent.GetValue_Decimal(t)
                If d.HasValue Then
                  pfff = New XmlEmissions.HourlyParameterFuelFlowData
                  pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.SULFURCONTENT
                  pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.PCT
                  pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                  pfff.SampleTypeCode = CInt(rk.dpaSulfurContentSOD.GetValue_Decimal(t).Value)
                  fff.HourlyParameterFuelFlowData.Add(pfff)
                End If
              End If
            End If

            ' CO2 mass rate and the Fc factor are each added only when their own array exists and
            ' has a value for this hour.
            If findCO2mass Then
              If rk.dpaCO2MassRate IsNot Nothing Then
                Dim d As Common.General.TermiteDecimal = rk.dpaCO2MassRate.GetValue_Decimal(t)
                If d.HasValue Then
                  pfff = New XmlEmissions.HourlyParameterFuelFlowData
                  pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.CO2_RATE
                  pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.TONPHR
                  pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                  pfff.FormulaIdentifier = rk.dpaCO2MassRateFormulaID.GetValue(t).ToString()
                  pfff.SampleTypeCode = XmlEmissions.SulfurSampleTypeCodeType.novalue    'NA
                  fff.HourlyParameterFuelFlowData.Add(pfff)
                End If
              End If
              If rk.dpaFcFactor IsNot Nothing Then
                Dim d As Common.General.TermiteDecimal = rk.dpaFcFactor.GetValue_Decimal(t)
                If d.HasValue Then
                  pfff = New XmlEmissions.HourlyParameterFuelFlowData
                  pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.FD_OR_FC_FACTOR
                  pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.SCFMMBTU
                  pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                  fff.HourlyParameterFuelFlowData.Add(pfff)
                End If
              End If
            End If

            ' Unlike findNOx, this test uses the single hour's timestamp. A method that covers
            ' only part of the quarter therefore adds the NOx child only for its own hours.
            If usp.IsMonMethodDefined_(MonMethodCategory.LMEAppEEndOfPipe, timestamp) Then
              'NOTE: requirement is that this record is only needed when fuel is reported in quarter.  But, if the timestamp is no reported
              'at all, then we have to say the data is not reported.
              Dim parm As New XmlEmissions.HourlyParameterFuelFlowData
              parm.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.NOXRATEAEPERFUELTYPE
              ' The value result covers everything so far in this call, including earlier hours.
              ' After one failure, this hour and all later ones get a NOx child that carries only
              ' its parameter code.
              If result Then
                parm.ParameterValueForFuel = aekf.dpaNOxRate.GetValue_Decimal(t)
                parm.MonitoringSystemID = aekf.dpaNOxMID.GetValue(t).ToString()
                parm.SegmentNumber = aekf.dpaNOxSegmentID.GetValue(t).ToString()
                parm.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBMMBTU
                Dim status As XmlEmissions.OperatingConditionCodeType
                Try
                  ' The status text is matched by enum name. Any exception in the lookup or the
                  ' parse, such as empty or unknown text, is caught and the code falls back to
                  ' enum value 0.
                  status = CType([Enum].Parse(GetType(XmlEmissions.OperatingConditionCodeType), aekf.dpaNOxParamStatus.GetValue(t).ToString()), XmlEmissions.OperatingConditionCodeType)
                Catch ex As Exception
                  status = 0 'NONE
                End Try
                parm.OperatingConditionCode = status
              End If
              fff.HourlyParameterFuelFlowData.Add(parm)
            End If

          End If
        End If
      Next
      Return result
    End Function

    ''' <summary>
    ''' Oil builder for one location and fuel. It follows the same hour loop and failure rules as
    ''' the gas builder, but volumetric flow, mass flow and density are optional and controlled by
    ''' findVF and findMF.
    ''' </summary>
    Private Shared Function CreateRecords_OneUnitOil(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal fuelCode As String _
                                             , ByVal firstDateInQuarter As Date, ByVal reportHourlyData As Common.General.DPADictionary _
                                             , ByVal hodRecords As IList(Of XmlEmissions.HourlyOperatingData)) As Boolean
      Dim result As Boolean = True 'initialize assuming success
      Dim lastDateTimeInQuarter As Date = GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim rk As New DataPrep.AppendixDOil.ReportKeysAndDPAs
      Dim aekf As New AEReportKeysAndDPAsForFuel
      ' Volumetric data is first looked for through an OILV system for this fuel that is active in
      ' the quarter.
      Dim findVF As Boolean = usp.IsMonitoringSystemDefined_(SystemTypeCodeType.OILV, fuelCode, firstDateInQuarter, lastDateTimeInQuarter)
      If findVF = False Then
        'may be using a HourlyFuelFlow method and the volumetric data is saved under the general system
        If usp.IsFuelForIgnitionOnly_(fuelCode, firstDateInQuarter) OrElse _
            usp.IsFuelForIgnitionOnly_(fuelCode, lastDateTimeInQuarter) Then
          ' For an ignition-only fuel with no OILV system, volumetric data counts as present when
          ' a volumetric flow-rate code array exists under this key in the reported data.
          Dim key As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Oil_VolFlowRateCode, fuelCode)
          If reportHourlyData.ContainsKey(key) Then
            findVF = True
          End If
        End If
      End If
      ' Mass flow is checked on its own, so a fuel can report volume only, mass only, both, or
      ' neither.
      Dim findMF As Boolean = usp.IsOilMassFlowReported_(fuelCode, firstDateInQuarter, lastDateTimeInQuarter)
      Dim findNOx As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.LMEAppEEndOfPipe, firstDateInQuarter, lastDateTimeInQuarter)
      Dim findSO2mass As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.LMEAppE, firstDateInQuarter, lastDateTimeInQuarter)
      Dim findCO2mass As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.EqP19, firstDateInQuarter, lastDateTimeInQuarter)

      ' The oil setup receives both flags, so it loads only the flow arrays that will be read
      ' below.
      result = result And rk.Setup(mp, usp, fuelCode, findVF, findMF, firstDateInQuarter, reportHourlyData, KDStep.Step4_RecordPrep)
      If findNOx Then
        ' The isGas argument False makes the NOx setup read the oil fuel-time array.
        result = result And aekf.Setup(mp, usp, fuelCode, False, firstDateInQuarter, reportHourlyData)
      End If

      If rk.dpaTime.IsAnyValueNonZero = False Then Return result 'returns if there are no time values (because there is no FFF data to create records from)

      For t As Integer = 0 To rk.dpaTime.Count - 1
        Dim timestamp As Date = rk.dpaTime.TimestampForIndex(t)
        If rk.IsFuelUsageHour(t) Then
          'NOTE: requirement says this record only needed when fuel was reported in quarter
          Dim hod As XmlEmissions.HourlyOperatingData = FindHODRecord(usp.ID_, timestamp, t, hodRecords)
          If hod Is Nothing Then
            result = False
          Else
            Dim fff As New XmlEmissions.HourlyFuelFlowData
            fff.FuelUsageTime_ = rk.dpaTime.GetValue_Decimal(t)
            fff.FuelCode = XmlEmissions.FuelCodes.StringToHourlyFuelFlowFuelCodeType(fuelCode)
            fff.MonitoringSystemID = rk.dpaMID.GetValue(t).ToString()
            ' The monitoring system ID is trimmed here, which the gas builder does not do.
            If String.IsNullOrEmpty(fff.MonitoringSystemID) = False Then
              fff.MonitoringSystemID = fff.MonitoringSystemID.Trim
            End If
            If findVF Then
              fff.VolumetricFlowRate_ = rk.dpaOilVolFlowRate.GetValue_Decimal(t)
              ' The volume unit comes from the data at this hour, and a missing value becomes 0.
              fff.VolumetricUnitsOfMeasureCode = CInt(rk.dpaOilFlowUOMCode.GetValue_Decimal(t).ValueOrZero)
              fff.SourceOfDataVolumetricCode = CInt(rk.dpaOilVolFlowCode.GetValue_Decimal(t).ValueOrZero)
            End If
            If findMF Then
              fff.MassFlowRate_ = rk.dpaOilMassFlowRate.GetValue_Decimal(t)
              fff.SourceOfDataMassCode = CInt(rk.dpaOilMassFlowCode.GetValue_Decimal(t).ValueOrZero)
            End If
            ' For oil, the GCV child is added before the heat input child, the reverse of the gas
            ' order, so the output keeps this order.
            hod.HourlyFuelFlowData.Add(fff)

            Dim pfff As New XmlEmissions.HourlyParameterFuelFlowData
            pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.GCV
            ' The GCV unit comes from the data here, while the gas builder fixes it to BTUPSCF.
            pfff.ParameterUOMCode = CInt(rk.dpaGCVUOMCode.GetValue_Decimal(t).ValueOrZero)
            pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(rk.dpaGCV.GetValue_Decimal(t).Value)
            pfff.SampleTypeCode = CInt(rk.dpaGCVCode.GetValue_Decimal(t).Value)
            fff.HourlyParameterFuelFlowData.Add(pfff)

            pfff = New XmlEmissions.HourlyParameterFuelFlowData
            pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.HI
            pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.MMBTUPHR
            pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(rk.dpaHIRate.GetValue_Decimal(t).Value)
            pfff.FormulaIdentifier = rk.dpaHIRateFormulaID.GetValue(t).ToString()
            fff.HourlyParameterFuelFlowData.Add(pfff)

            'NOTE: use of 'findVF' as the flag here is perplexing, but is as is in older code.
            If findVF Then
              'we are setting density data only when there is volumetric flow data?
              If findMF Then
                ' The density child needs both findVF and findMF. A fuel that reports only mass
                ' flow therefore gets no density.
                pfff = New XmlEmissions.HourlyParameterFuelFlowData
                pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.DENSITY
                pfff.ParameterUOMCode = CInt(rk.dpaOilDensityUOMCode.GetValue_Decimal(t).Value)
                pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(rk.dpaOilDensity.GetValue_Decimal(t).Value)
                pfff.SampleTypeCode = CInt(rk.dpaOilDensityCode.GetValue_Decimal(t).Value)
                fff.HourlyParameterFuelFlowData.Add(pfff)
              End If
            End If

            ' Sulfur content is read inside this block, so for oil it is written only when the SO2
            ' method is defined and the SO2 mass rate array exists.
            If findSO2mass AndAlso rk.dpaSO2MassRate IsNot Nothing Then
              Dim d As Common.General.TermiteDecimal = rk.dpaSO2MassRate.GetValue_Decimal(t)
              If d.HasValue Then
                pfff = New XmlEmissions.HourlyParameterFuelFlowData
                pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.SO2_GAS_RATE
                pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBPHR
                pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                pfff.FormulaIdentifier = rk.dpaSO2MassRateFormulaID.GetValue(t).ToString()
                pfff.SampleTypeCode = XmlEmissions.SulfurSampleTypeCodeType.novalue    'NA
                fff.HourlyParameterFuelFlowData.Add(pfff)
              End If
              d = rk.dpaSulfurContent.GetValue_Decimal(t)
              If d.HasValue Then
                pfff = New XmlEmissions.HourlyParameterFuelFlowData
                pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.SULFURCONTENT
                pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.PCTWT
                pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                ' The sample type is converted to Decimal and then to Integer. No HasValue check
                ' is made on it here.
                pfff.SampleTypeCode = CInt(CDec(rk.dpaSulfurContentSOD.GetValue_Decimal(t)))
                fff.HourlyParameterFuelFlowData.Add(pfff)
              End If
            End If

            ' Same as the gas CO2 block, except that the CO2 rate child gets no sample type code
            ' here.
            If findCO2mass Then
              If rk.dpaCO2MassRate IsNot Nothing Then
                Dim d As Common.General.TermiteDecimal = rk.dpaCO2MassRate.GetValue_Decimal(t)
                If d.HasValue Then
                  pfff = New XmlEmissions.HourlyParameterFuelFlowData
                  pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.CO2_RATE
                  pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.TONPHR
                  pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                  pfff.FormulaIdentifier = rk.dpaCO2MassRateFormulaID.GetValue(t).ToString()
                  fff.HourlyParameterFuelFlowData.Add(pfff)
                End If
              End If
              If rk.dpaFcFactor IsNot Nothing Then
                Dim d As Common.General.TermiteDecimal = rk.dpaFcFactor.GetValue_Decimal(t)
                If d.HasValue Then
                  pfff = New XmlEmissions.HourlyParameterFuelFlowData
                  pfff.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.FD_OR_FC_FACTOR
                  pfff.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.SCFMMBTU
                  pfff.ParameterValueForFuel = Common.General.Conversion.LateCType(Of Decimal?)(d)
                  fff.HourlyParameterFuelFlowData.Add(pfff)
                End If
              End If
            End If

            ' Same per-hour NOx handling as the gas builder. A result that is already False leaves
            ' the child with only its code.
            If usp.IsMonMethodDefined_(MonMethodCategory.LMEAppEEndOfPipe, timestamp) Then
              'NOTE: requirement is that this record is only needed when fuel is reported in quarter.  But, if the timestamp is no reported
              'at all, then we have to say the data is not reported.
              Dim parm As New XmlEmissions.HourlyParameterFuelFlowData
              parm.ParameterCode = XmlEmissions.HourlyParameterFuelFlowParameterCodeType.NOXRATEAEPERFUELTYPE
              If result Then
                parm.ParameterValueForFuel = aekf.dpaNOxRate.GetValue_Decimal(t)
                parm.MonitoringSystemID = aekf.dpaNOxMID.GetValue(t).ToString()
                parm.SegmentNumber = aekf.dpaNOxSegmentID.GetValue(t).ToString()
                parm.ParameterUOMCode = XmlEmissions.HourlyParameterFuelFlowUnitsOfMeasureCodeType.LBMMBTU
                Dim status As XmlEmissions.OperatingConditionCodeType
                Try
                  status = CType([Enum].Parse(GetType(XmlEmissions.OperatingConditionCodeType), aekf.dpaNOxParamStatus.GetValue(t).ToString()), XmlEmissions.OperatingConditionCodeType)
                Catch ex As Exception
                  status = 0 'NONE
                End Try
                parm.OperatingConditionCode = status
              End If
              fff.HourlyParameterFuelFlowData.Add(parm)
            End If

          End If
        End If
      Next
      Return result
    End Function

    ''' <summary>
    ''' Holds the dictionary keys and the loaded arrays for the per-fuel NOx rate. Setup fills them,
    ''' and the builders read the dpaNOx arrays by hour index.
    ''' </summary>
    Private Class AEReportKeysAndDPAsForFuel
      Public keyFuelTime, keyNOxMID, keyNOxParamStatus, keyNOxSegmentID, keyNOxRate As String
      Public dpaFuelTime As Common.General.IDPANumeric, dpaNOxMID As Common.General.IDPA, dpaNOxParamStatus As Common.General.IDPA _
             , dpaNOxSegmentID As Common.General.IDPANumeric, dpaNOxRate As Common.General.IDPANumeric
      ''' <summary>
      ''' Returns True when the fuel-time data is missing or all zero, because it treats the fuel as
      ''' not used. Otherwise it returns False if any of the four NOx arrays is missing.
      ''' </summary>
      Public Function Setup(ByVal mp As MonitoringPlan, ByVal unit As IUnitStackPipe _
                           , ByVal fuel As String, ByVal isGas As Boolean, ByVal firstDateInQuarter As Date _
                           , ByVal reportHourlyData As Common.General.DPADictionary) As Boolean
        Dim result As Boolean = True 'initialize assuming success
        ' Only the fuel-time key depends on isGas. The four NOx keys are assembled the same way
        ' for gas and oil.
        If isGas Then
          keyFuelTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_, ReportedHourlyDataParameterEnum.Gas_Time, fuel)
        Else
          keyFuelTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_, ReportedHourlyDataParameterEnum.Oil_Time, fuel)
        End If
        keyNOxMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_, ReportedHourlyDataParameterEnum.NOxRateAEPerFuel_MID, fuel)
        keyNOxParamStatus = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_, ReportedHourlyDataParameterEnum.NOxRateAEPerFuel_ParamStatus, fuel)
        keyNOxSegmentID = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_, ReportedHourlyDataParameterEnum.NOxRateAEPerFuel_SegmentID, fuel)
        keyNOxRate = ReportedHourlyData.AssembleKey(mp.ORISCode_, unit.ID_, ReportedHourlyDataParameterEnum.NOxRateAEPerFuel_Value, fuel)
        ' TryCast makes an entry that is not numeric act the same as a missing one.
        dpaFuelTime = TryCast(reportHourlyData.ItemOrNothing(keyFuelTime), Common.General.IDPANumeric)
        ' A missing time array is reported at INFORMATION level only and does not change result.
        If dpaFuelTime Is Nothing Then Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.INFORMATION _
                                                                            , "BEM-0740", "Fuel op time data is missing.  Software will assume fuel was not used in quarter." _
                                                                            , "Key=" & keyFuelTime)
        ' On this early return the four NOx arrays are left as Nothing.
        If dpaFuelTime Is Nothing OrElse dpaFuelTime.AreAllValuesNullOrZero Then Return result 'assuming fuel not used in quarter
        dpaNOxMID = reportHourlyData.ItemOrNothing(keyNOxMID)
        ' Each missing array raises its own critical message and clears result, but the checks go
        ' on. This way all the missing NOx arrays are reported in one pass.
        If dpaNOxMID Is Nothing Then Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.CRITICALERROR _
                                                                           , "BEM-0741", "Fuel AE MID data is missing.  Can't prepare Appendix E NOx emission rate records." _
                                                                           , "Key=" & keyNOxMID) : result = False
        ' The MID and status arrays are used as plain IDPA values, so no numeric cast is applied
        ' to them.
        dpaNOxParamStatus = reportHourlyData.ItemOrNothing(keyNOxParamStatus)
        If dpaNOxParamStatus Is Nothing Then Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.CRITICALERROR _
                                                                           , "BEM-0742", "Fuel AE parameter status data is missing.  Can't prepare Appendix E NOx emission rate records." _
                                                                           , "Key=" & keyNOxParamStatus) : result = False
        dpaNOxSegmentID = TryCast(reportHourlyData.ItemOrNothing(keyNOxSegmentID), Common.General.IDPANumeric)
        If dpaNOxSegmentID Is Nothing Then Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.CRITICALERROR _
                                                                           , "BEM-0743", "Fuel AE segment data is missing.  Can't prepare Appendix E NOx emission rate records." _
                                                                           , "Key=" & keyNOxSegmentID) : result = False
        dpaNOxRate = TryCast(reportHourlyData.ItemOrNothing(keyNOxRate), Common.General.IDPANumeric)
        If dpaNOxRate Is Nothing Then Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.CRITICALERROR _
                                                                           , "BEM-0744", "Fuel AE NOx rate data is missing.  Can't prepare Appendix E NOx emission rate records." _
                                                                           , "Key=" & keyNOxRate) : result = False
        Return result
      End Function

      ''' <summary>
      ''' As the Default property, it can be written as an indexer on an instance. An hour counts as
      ''' usage only when its fuel time is above zero, and a missing value is read as zero. It needs
      ''' dpaFuelTime from Setup, which is Nothing when the time data was missing.
      ''' </summary>
      Default Public ReadOnly Property IsFuelUsageHour(ByVal index As Integer) As Boolean
        Get
          Return dpaFuelTime.GetValue_Decimal(index).ValueOrZero > 0
        End Get
      End Property
    End Class

  End Class
End Namespace
