Imports System.IO
Imports System.Xml.Linq
Imports O2DiluentTurbine

Partial Public Class EmissionsRunTests

    ''' <summary>
    ''' The O2-diluent turbine also reports CO2 mass with no CO2 analyzer: CO2 by CEM, its
    ''' concentration by F-14A from dry O2 (Fc 1040) and its mass by F-2 with the plan's moisture
    ''' default of purpose MO (10.0 %). O2 reads 14.0 %, 14.5 % in hours 19 and 21; hour 20 is down.
    ''' </summary>
    <Fact>
    Public Sub ATurbineWorkingItsCO2OutFromO2GetsCO2AndCO2MassEveryHour()
        O2DiluentTurbine.Write(mPlant)
        Dim planFile As String = Path.Combine(mPlant.Root, "plan.xml")
        File.WriteAllText(planFile, File.ReadAllText(planFile).Replace("</UnitData>",
            Tag("MonitoringMethodData", Field("ParameterCode", "CO2"), Field("MonitoringMethodCode", "CEM"), Field("SubstituteDataCode", "SPTS")) &
            AppendixDERunTests.Formula("C51", "CO2C", "F-14A") & AppendixDERunTests.Formula("C52", "CO2", "F-2") &
            Tag("MonitoringDefaultData", Field("ParameterCode", "H2O"), Field("DefaultValue", "10.0"), Field("DefaultPurposeCode", "MO"), Field("FuelCode", "NFS"), Field("OperatingConditionCode", "A")) &
            MonSystem("300", "CO2", "A05") & "</UnitData>"))
        mPlant.AddConfig({"UNIT.FCFACTOR", "1040"}, {"CO2.MID", "300"}, {"CO2.MDPSTART", "2020-01-01"})
        Const missingHour As Integer = 20
        mPlant.WriteValues(PidO2, PlantFixture.OpHours, Function(h) If(h = missingHour, CType(Nothing, Decimal?), If(h = 19 OrElse h = 21, 14.5D, 14D)),
                           Function(h) If(h = missingHour, MCFunctions.MCEnum.MC_PrimaryMalf, 0))
        Dim doc As XDocument = RunQuarter()

        Dim total As Decimal = 0
        For h As Integer = 0 To PlantFixture.OpHours - 1
            Dim hod As XElement = Hour(doc, PlantFixture.Quarter.AddHours(h))
            ' The CO2 is the derived value alone, with no monitor value of its own.
            Assert.DoesNotContain("CO2C", hod.Elements("MonitorHourlyValueData").Select(Function(m) m.Element("ParameterCode").Value))
            Dim o2 As Decimal = Dec(Value(hod, "MonitorHourlyValueData", "O2C", "UnadjustedHourlyValue"))
            Dim co2 As Decimal = Dec(Value(hod, "DerivedHourlyValueData", "CO2C", "AdjustedHourlyValue"))
            ' F-14A: 100 * 1040 / 8710 * (20.9 - O2) / 20.9; F-2: 5.7E-7 * CO2 * 0.9 * 3.0E7.
            Assert.Equal(Math.Round(100D * 1040D / 8710D * (20.9D - o2) / 20.9D, 1, MidpointRounding.AwayFromZero), co2)
            Assert.Equal("C51", Value(hod, "DerivedHourlyValueData", "CO2C", "FormulaIdentifier"))
            Assert.Equal(Math.Round(0.00000057D * co2 * 0.9D * 30000000D, 1, MidpointRounding.AwayFromZero), Dec(Value(hod, "DerivedHourlyValueData", "CO2", "AdjustedHourlyValue")))
            Assert.Equal("C52", Value(hod, "DerivedHourlyValueData", "CO2", "FormulaIdentifier"))
            total += Dec(Value(hod, "DerivedHourlyValueData", "CO2", "AdjustedHourlyValue"))
        Next
        Dim first As XElement = Hour(doc, PlantFixture.Quarter)
        Assert.Equal(3.9D, Dec(Value(first, "DerivedHourlyValueData", "CO2C", "AdjustedHourlyValue")))
        Assert.Equal(60D, Dec(Value(first, "DerivedHourlyValueData", "CO2", "AdjustedHourlyValue")))
        ' The missing hour: O2 substituted by the initial procedure (both neighbours 14.5), its CO2
        ' substituted the same way.
        Dim missing As XElement = Hour(doc, PlantFixture.Quarter.AddHours(missingHour))
        Assert.Equal("07", Value(missing, "MonitorHourlyValueData", "O2C", "MODCCode"))
        Assert.Equal("07", Value(missing, "DerivedHourlyValueData", "CO2C", "MODCCode"))
        Assert.Equal(3.7D, Dec(Value(missing, "DerivedHourlyValueData", "CO2C", "AdjustedHourlyValue")))
        Assert.Equal(56.9D, Dec(Value(missing, "DerivedHourlyValueData", "CO2", "AdjustedHourlyValue")))
        Assert.Equal(total, Summary(doc, "CO2M"))
    End Sub

End Class
