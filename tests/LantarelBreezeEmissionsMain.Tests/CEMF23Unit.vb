Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' The fixture's coal unit burning pipeline gas in six hours: SO2 method CEMF23 without a bypass
''' stack, the SO2 CEM formula F01 (F-1) in coal hours and F-23 (F06, the plan's SO2R default of
''' 0.0006 lb/mmBtu for PNG) in the gas-only hours, as SO2RATECEM.TIME and SO2RATEF23(PNG).TIME say.
''' </summary>
Partial Public Class EmissionsRunTests

    <Fact>
    Public Sub ACEMF23UnitTakesF23InItsGasOnlyHoursAndTheSO2CEMOtherwise()
        EditPlan("<MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BypassApproachCode>BYMAX</BypassApproachCode>",
                 "<MonitoringMethodCode>CEMF23</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode>")
        EditPlan("<MonitoringLoadData>",
                 O2DiluentTurbine.Tag("MonitoringFormulaData", O2DiluentTurbine.Field("FormulaID", "F06"), O2DiluentTurbine.Field("ParameterCode", "SO2"), O2DiluentTurbine.Field("FormulaCode", "F-23")) &
                 O2DiluentTurbine.Tag("MonitoringDefaultData", O2DiluentTurbine.Field("ParameterCode", "SO2R"), O2DiluentTurbine.Field("DefaultValue", "0.0006"), O2DiluentTurbine.Field("DefaultUnitsOfMeasureCode", "LBMMBTU"),
                                      O2DiluentTurbine.Field("DefaultPurposeCode", "F23"), O2DiluentTurbine.Field("FuelCode", "PNG"), O2DiluentTurbine.Field("OperatingConditionCode", "A")) & "<MonitoringLoadData>")
        Const PidCEMTime As Integer = 130820001, PidF23Time As Integer = 130920001
        Dim gasOnly As Func(Of Integer, Boolean) = Function(h) h >= 12 AndAlso h <= 17
        File.AppendAllLines(Path.Combine(mPlant.DataFolder(1), "params.txt"), {PidCEMTime, PidF23Time}.Select(Function(p) "PID=" & p & vbTab & "Name=P" & p & vbTab & "IntervalType=h"))
        File.AppendAllLines(Path.Combine(mPlant.DataFolder(1), "breezeecmps.txt"), {"ID=100" & vbTab & "ItemName=001234.1.SO2RATECEM.TIME" & vbTab & "DataSource=1-308-2-00-01",
                                                                                   "ID=101" & vbTab & "ItemName=001234.1.SO2RATEF23(PNG).TIME" & vbTab & "DataSource=1-309-2-00-01"})
        mPlant.WriteValues(PidCEMTime, PlantFixture.OpHours, Function(h) If(gasOnly(h), 0D, 1D), Function(h) 0)
        mPlant.WriteValues(PidF23Time, PlantFixture.OpHours, Function(h) If(gasOnly(h), 1D, 0D), Function(h) 0)
        Dim doc As XDocument = AppendixDERunTests.RunQuarter(mPlant, mPlant.Options().BreezeOfficialDataFolder)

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
