Imports System.Xml.Linq
Imports O2DiluentTurbine

''' <summary>
''' The fixture's coal unit burning pipeline gas in six hours: SO2 method CEMF23 without a bypass
''' stack, the SO2 CEM formula F01 (F-1) in coal hours and F-23 (F06, the plan's SO2R default of
''' 0.0006 lb/mmBtu for PNG) in the gas-only hours, as SO2RATECEM.TIME and SO2RATEF23(PNG).TIME say.
''' </summary>
Partial Public Class EmissionsRunTests

    <Fact>
    Public Sub ACEMF23UnitTakesF23InItsGasOnlyHoursAndTheSO2CEMOtherwise()
        mPlant.EditPlan("<MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BypassApproachCode>BYMAX</BypassApproachCode>",
                 "<MonitoringMethodCode>CEMF23</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode>")
        mPlant.EditPlan("<MonitoringLoadData>", AppendixDERunTests.Formula("F06", "SO2", "F-23") &
                 Tag("MonitoringDefaultData", Field("ParameterCode", "SO2R"), Field("DefaultValue", "0.0006"), Field("DefaultUnitsOfMeasureCode", "LBMMBTU"),
                     Field("DefaultPurposeCode", "F23"), Field("FuelCode", "PNG"), Field("OperatingConditionCode", "A")) & "<MonitoringLoadData>")
        Const PidCEMTime As Integer = 130820001, PidF23Time As Integer = 130920001
        Dim gasOnly As Func(Of Integer, Boolean) = Function(h) h >= 12 AndAlso h <= 17
        mPlant.AddParams(PidCEMTime, PidF23Time)
        mPlant.AddConfig({"SO2RATECEM.TIME", "1-308-2-00-01"}, {"SO2RATEF23(PNG).TIME", "1-309-2-00-01"})
        mPlant.WriteValues(PidCEMTime, PlantFixture.OpHours, Function(h) If(gasOnly(h), 0D, 1D), Function(h) 0)
        mPlant.WriteValues(PidF23Time, PlantFixture.OpHours, Function(h) If(gasOnly(h), 1D, 0D), Function(h) 0)
        Dim doc As XDocument = RunQuarter()

        Dim first As XElement = Hour(doc, PlantFixture.Quarter)
        Assert.Equal(315.4D, Dec(Value(first, "DerivedHourlyValueData", "SO2", "AdjustedHourlyValue")))   ' F-1: 1.66E-7 * 190 * 1.0E7
        Assert.Equal("F01", Value(first, "DerivedHourlyValueData", "SO2", "FormulaIdentifier"))
        Dim gasHour As XElement = Hour(doc, PlantFixture.Quarter.AddHours(12))
        Assert.Equal(0.3D, Dec(Value(gasHour, "DerivedHourlyValueData", "SO2", "AdjustedHourlyValue")))   ' 0.0006 * 555.6 mmBtu
        Assert.Equal("F06", Value(gasHour, "DerivedHourlyValueData", "SO2", "FormulaIdentifier"))
        Assert.Equal(178.9D, Dec(Value(gasHour, "DerivedHourlyValueData", "NOX", "AdjustedHourlyValue")))
        Assert.Contains("using F-23 for 6 hours", mPlant.Messages.Single(Function(m) m.SourceLocation = "BEM-0553").BasicText)
    End Sub
End Class
