Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' The fixture's coal unit in two plans a user writes: SO2 by CEM with no bypass stack (no bypass
''' approach code, no UNIT.SO2BYPASS record), and CO2 mass by F-2 under its parameter CO2; and its
''' hour with the CO2 analyzer down.
''' </summary>
Partial Public Class EmissionsRunTests

    <Fact>
    Public Sub AnSO2CEMUnitWithoutABypassStackGetsItsValuesEveryHour()
        mPlant.EditPlan("<BypassApproachCode>BYMAX</BypassApproachCode>", "")
        Dim config As String = Path.Combine(mPlant.DataFolder(1), "breezeecmps.txt")
        File.WriteAllLines(config, File.ReadAllLines(config).Where(Function(l) Not l.Contains(".UNIT.SO2BYPASS")).ToArray())
        Dim doc As XDocument = RunQuarter()

        Dim operating = doc.Root.Elements("HourlyOperatingData").Where(Function(h) h.Element("OperatingTime").Value <> "0").ToList()
        Assert.Equal(PlantFixture.OpHours, operating.Count)
        For Each hod As XElement In operating
            Assert.NotEqual("", Value(hod, "DerivedHourlyValueData", "SO2", "AdjustedHourlyValue"))
            Assert.Equal(0.322D, Dec(Value(hod, "DerivedHourlyValueData", "NOXR", "AdjustedHourlyValue")))
            Assert.Equal(555.6D, Dec(Value(hod, "DerivedHourlyValueData", "HI", "AdjustedHourlyValue")))
        Next
        Assert.Equal(315.4D, Dec(Value(Hour(doc, PlantFixture.Quarter), "DerivedHourlyValueData", "SO2", "AdjustedHourlyValue")))   ' F-1: 1.66E-7 * 190 * 1.0E7
        Assert.False(mPlant.HasMessage("BEM-0535"))
    End Sub

    <Fact>
    Public Sub CO2MassByF2UnderParameterCO2GetsItsValueAndFormulaID()
        ' F-2 with the plan's moisture default of 10.0 % (H2O, purpose MO, as 008's CO2 mass reads it).
        mPlant.EditPlan("<FormulaID>F04</FormulaID><FormulaCode>F-11</FormulaCode>", "<FormulaID>F04</FormulaID><ParameterCode>CO2</ParameterCode><FormulaCode>F-2</FormulaCode>")
        mPlant.EditPlan("<MonitoringFormulaData><FormulaID>F01<",
            "<MonitoringMethodData><ParameterCode>H2O</ParameterCode><MonitoringMethodCode>MDF</MonitoringMethodCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
            "<MonitoringDefaultData><ParameterCode>H2O</ParameterCode><DefaultValue>10.0</DefaultValue><DefaultPurposeCode>MO</DefaultPurposeCode><FuelCode>NFS</FuelCode><OperatingConditionCode>A</OperatingConditionCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringDefaultData>" &
            "<MonitoringFormulaData><FormulaID>F01<")
        Dim doc As XDocument = RunQuarter()

        Dim first As XElement = Hour(doc, PlantFixture.Quarter)
        Assert.Equal(51.3D, Dec(Value(first, "DerivedHourlyValueData", "CO2", "AdjustedHourlyValue")))   ' F-2: 5.7E-7 * 10 * 1.0E7 * (100 - 10) / 100
        Assert.Equal("F04", Value(first, "DerivedHourlyValueData", "CO2", "FormulaIdentifier"))
        Assert.Equal(3693.6D, Summary(doc, "CO2M"))   ' 72 hours
    End Sub

    <Fact>
    Public Sub AMissingCO2HourIsSubstitutedAndGivesHeatInputAndCO2Mass()
        Const missingHour As Integer = 40
        mPlant.WriteValues(PlantFixture.PidCO2, PlantFixture.OpHours, Function(h) If(h = missingHour, CType(Nothing, Decimal?), 11D),
                           Function(h) If(h = missingHour, MCFunctions.MCEnum.MC_PrimaryMalf, 0))
        Dim doc As XDocument = RunQuarter()

        ' The initial procedure (MODC 07): the average of the hours before and after, 11 %.
        Dim missing As XElement = Hour(doc, PlantFixture.Quarter.AddHours(missingHour))
        Assert.Equal("07", Value(missing, "MonitorHourlyValueData", "CO2C", "MODCCode"))
        Assert.Equal(11D, Dec(Value(missing, "MonitorHourlyValueData", "CO2C", "UnadjustedHourlyValue")))
        Assert.Equal(611.1D, Dec(Value(missing, "DerivedHourlyValueData", "HI", "AdjustedHourlyValue")))   ' F-15: 1.0E7 * 11 / 100 / 1800
        Assert.Equal(62.7D, Dec(Value(missing, "DerivedHourlyValueData", "CO2", "AdjustedHourlyValue")))   ' F-11: 5.7E-7 * 11 * 1.0E7
    End Sub
End Class
