' Holds the annual and ozone season totals of hourly values for one summary parameter, keyed by a
' string built from an ORIS number, a uspID, the year and quarter of a date, and the parameter. It
' also declares enums for the moisture basis wanted from history data, the history file format
' versions, and the hourly parameters that can be loaded from history.
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.OfficialData

  Public Class HistorySummaryData
    ''' <summary>
    ''' Key and Parameter are fixed at construction, while both totals stay writable so they can be
    ''' filled in later.
    ''' </summary>
    Public ReadOnly Key As String
    Public ReadOnly Parameter As SummaryValueParameterCodeType

    ''' <summary>
    ''' The annual sum of hourly values. Null if not yet run.
    ''' </summary>
    Public AnnualTotal As Decimal?

    ''' <summary>
    ''' The ozone season sum of hourly values. Null if not yet run.
    ''' </summary>
    Public OzoneSeasonTotal As Decimal?

    Sub New(key As String, parameter As SummaryValueParameterCodeType)
      Me.Key = key
      Me.Parameter = parameter
    End Sub

    Public Shared Function AssembleKey(oris As Integer, uspID As String, anyDateInQtr As Date, parameter As SummaryValueParameterCodeType) As String
      ' The ORIS number is padded to six digits, so 1234 becomes 001234, but a value over 999999
      ' prints in full. Any date in the same year and quarter yields the same key.
      Return String.Format("histsumm:{0:000000}.{1}.{2}qtr{3}.{4}", oris, uspID, anyDateInQtr.Year, CalendarRoutines.GetQuarterNumber(anyDateInQtr), parameter.ToString)
    End Function

  End Class

  ''' <summary>
  ''' NA comes first, so it is the value 0 and the default for an unset field.
  ''' </summary>
  Public Enum DesiredHistoryMoistureBasis
    NA
    Dry
    Wet
  End Enum

  ''' <summary>
  ''' The explicit values group the format families: EDR is 2, emissions formats run from 100 to 180
  ''' and QA cert formats from 200 to 230.
  ''' </summary>
  Public Enum HistoryFileFormatVersion
    Unknown
    'Legacy
    EDR = 2

    'ECMPS
    ECMPS_Emissions_10 = 100
    ECMPS_Emissions_11 = 110
    ECMPS_Emissions_12 = 120
    ECMPS_Emissions_13 = 130
    ECMPS_Emissions_14 = 140
    ECMPS_Emissions_15 = 150
    ECMPS_Emissions_16 = 160
    ECMPS_Emissions_17 = 170
    ECMPS_Emissions_18 = 180

    ECMPS_QACert_10 = 200
    ECMPS_QACert_11 = 210
    ECMPS_QACert_12 = 220
    ECMPS_QACert_13 = 230

  End Enum

  ''' <summary>
  ''' Unknown is 0, and every later member numbers on by one in declaration order, so inserting a
  ''' member shifts all values after it.
  ''' </summary>
  Public Enum HistoryLoadableHourlyParameter
    Unknown = 0

    SO2ppm_ValueAdjWithMC
    SO2ppm_ValueRawWithMC
    SO2ppm_MPC
    SO2ppm_MODC
    SO2lbhr_FormulaID

    SO2MATSlbmmBtu_ValueRawWithMC '2012
    SO2MATSlbMW_ValueRawWithMC '2012


    NOx_AddOnControlsOk
    NOxppm_ValueAdjWithMC
    NOxppm_ValueRawWithMC
    NOxppm_MPC
    NOxppm_MODC

    NOxRate_ValueAdjWithMC
    NOxRate_MER
    NOxRate_MERFuelSpecific
    NOxRate_MCR
    NOxRate_MainStack_ValueAdjWithMC
    NOxRate_PrimaryBypass_ValueAdjWithMC
    NOxRate_MID
    NOxRate_StackType

    CO2_ValueWithMC
    CO2_MPC
    CO2_MODC

    PMconc_ValueWithMC
    PMconc_MODC

    PMMATSlbmmBtu_ValueRawWithMC '2012
    PMMATSlbMW_ValueRawWithMC '2012


    O2Dry_ValueWithMC
    O2Dry_MODC
    O2Wet_ValueWithMC
    O2Wet_MODC
    O2_MPC

    Moisture_ValueWithMC
    Moisture_MinPC
    Moisture_MaxPC

    Flow_ValueAdjWithMC
    Flow_ValueRawWithMC
    Flow_MPF

    Unit_Time
    Unit_HIRate
    Unit_Load

    Unit_LoadBin
    Unit_CommonStackLoadBin

    Unit_FuelCode

    Unit_MATSOpCode

    Oil_MassFlowRate
    Oil_MassFlowRateCode
    Oil_MassFlowRateWithMC
    Oil_MassFlowRateMax
    Oil_HIRate
    Oil_VolFlowRate
    Oil_VolFlowRateCode
    Oil_VolFlowRateWithMC
    Oil_VolFlowRateMax
    Oil_Time
    Oil_VolFlowRateUOM
    Oil_Density
    Oil_DensityUOM

    Gas_FlowRate
    Gas_FlowRateCode
    Gas_FlowRateWithMC
    Gas_FlowRateMax
    Gas_HIRate
    Gas_Time
    NOxRate_ValueRawWithMC
    NOxRate_AppEMER

  End Enum

End Namespace
