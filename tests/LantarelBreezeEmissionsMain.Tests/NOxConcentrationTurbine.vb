Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Partial Public Class EmissionsRunTests

    ''' <summary>
    ''' The O2-diluent turbine with NOx mass by F-26A (NOx ppm times flow): NOx by CEM from the NOx
    ''' concentration system 200, no NOx rate; heat input stays F-18 (dry O2, default moisture).
    ''' NOx reads 15.0 ppm rising 0.1 an hour; hour 20 is down.
    ''' </summary>
    <Fact>
    Public Sub ANOxConcentrationTurbineGetsNOxMassByF26AAndASubstituteForItsMissingHour()
        O2DiluentTurbine.Write(mPlant)
        Dim planFile As String = Path.Combine(mPlant.Root, "plan.xml")
        Dim plan As String = File.ReadAllText(planFile).Replace("<ParameterCode>NOXR</ParameterCode><MonitoringMethodCode>CEM", "<ParameterCode>NOX</ParameterCode><MonitoringMethodCode>CEM")
        ' The NOx mass by NOx rate method and the NOx rate formula go.
        plan = Regex.Replace(plan, "<(MonitoringMethodData|MonitoringFormulaData)>((?!</\1>).)*NOXR((?!</\1>).)*</\1>", "")
        File.WriteAllText(planFile, plan.Replace("F-24A", "F-26A").Replace(">200</MonitoringSystemID><SystemTypeCode>NOX<", ">200</MonitoringSystemID><SystemTypeCode>NOXC<"))
        Dim config As String()() = {({"UNIT.TIME", "1-405-2-00-01"}), ({"UNIT.LOAD", "1-406-2-00-01"}), ({"UNIT.FDFACTOR", "8710"}),
            ({"NOXPPM.VMC", "1-302-2-00-01"}), ({"NOXPPM.CID", "A02"}), ({"NOXPPM.MID", "200"}), ({"NOXPPM.BIAS", "1.000"}), ({"NOXPPM.MDPSTART", "2020-01-01"}),
            ({"O2DRY.VMC", "1-305-2-00-01"}), ({"O2DRY.CID", "A05"}), ({"O2DRY.MID", "500"}), ({"O2.MDPSTART", "2020-01-01"}),
            ({"FLOW.VMC", "1-304-2-00-01"}), ({"FLOW.CID", "A04"}), ({"FLOW.MID", "400"}), ({"FLOW.BIAS", "1.000"}), ({"FLOW.MDPSTART", "2020-01-01"})}
        mPlant.WriteTable("breezeecmps", config.Select(Function(c, i) "ID=" & (i + 1) & vbTab & "ItemName=001234.1." & c(0) & vbTab & "DataSource=" & c(1)).ToArray())
        Const missingHour As Integer = 20
        mPlant.WriteValues(PlantFixture.PidNOx, PlantFixture.OpHours, Function(h) If(h = missingHour, CType(Nothing, Decimal?), 15D + h / 10D),
                           Function(h) If(h = missingHour, MCFunctions.MCEnum.MC_PrimaryMalf, 0))
        Dim doc As XDocument = RunQuarter()

        For h As Integer = 0 To PlantFixture.OpHours - 1
            Dim hod As XElement = Hour(doc, PlantFixture.Quarter.AddHours(h))
            Dim ppm As Decimal = Dec(Value(hod, "MonitorHourlyValueData", "NOXC", "AdjustedHourlyValue"))
            If h <> missingHour Then
                Assert.Equal("01", Value(hod, "MonitorHourlyValueData", "NOXC", "MODCCode"))
                Assert.Equal(15D + h / 10D, Dec(Value(hod, "MonitorHourlyValueData", "NOXC", "UnadjustedHourlyValue")))
            End If
            ' F-26A: 1.194E-7 * ppm * 3.0E7 scfh.
            Assert.Equal(Math.Round(0.0000001194D * ppm * 30000000D, 1, MidpointRounding.AwayFromZero), Dec(Value(hod, "DerivedHourlyValueData", "NOX", "AdjustedHourlyValue")))
            Assert.Equal("F03", Value(hod, "DerivedHourlyValueData", "NOX", "FormulaIdentifier"))
        Next
        ' The initial procedure for the hour: the average of the earlier hours of its load range
        ' (100 MW, the even hours 0..18).
        Dim missing As XElement = Hour(doc, PlantFixture.Quarter.AddHours(missingHour))
        Assert.Equal("07", Value(missing, "MonitorHourlyValueData", "NOXC", "MODCCode"))
        Assert.Equal(15.9D, Dec(Value(missing, "MonitorHourlyValueData", "NOXC", "AdjustedHourlyValue")))
    End Sub

End Class
