Imports System.IO
Imports Lantarel.BreezeGHG.XmlEggrt

Public Class SubpartDReportTests

    ''' <summary>
    ''' A fossil fuel (natural gas, 1102.3 short tons CO2, 50,000 MMBtu) and a wood fuel (220.46
    ''' short tons CO2, no CH4/N2O), set up the way the Subpart D editor does it.
    ''' </summary>
    Private Shared Function NewReportWithSubpartDUnit(ByRef unit As UnitDDetailsDataType) As GHGWrapper
        Dim w = GHGWrapper.GetNewGhgWrapperWithBasicFieldsCompleted()
        ' The unit is created with CEMS. The read-back checks below expect this to give an acid
        ' rain indicator of Y, CEMS details, and an end date equal to the site's end date.
        unit = w.AddNewSubpartDUnit("U1", "ORIS 3, 1", Part75MethodologyList.CEMS, "")

        Dim gas As New ElectricityFuelDetailsDataType
        gas.P75FuelCode_ = "PNG"
        ' Fuel type and biogenic flag are looked up for both fuels: from a Part 75 fuel code here
        ' and from an Fc factor for wood. The biogenic split in the totals comes from these
        ' lookups, not from hand-set flags.
        gas.FuelType.Value = Part75FuelCodeTranslator.GetGhgFuelTypeForP75FuelCode(gas.P75FuelCode_)
        gas.IsBiogenicFuel_ = BiofuelDeterminations.IsBiogenicFuel(gas.FuelType.Value)
        gas.P75AnnualCO2Tons_ = "1102.3"
        gas.TotalHeatCombustionInput = "50000"
        gas.UICH4EmissionFactor_ = "0.0066"
        gas.UIN2OEmissionFactor_ = "0.0011"
        unit.ElectricityFuelDetails.Add(gas)

        Dim wood As New ElectricityFuelDetailsDataType
        wood.FuelType.Value = Part75FcFactorTranslator.GetGhgFuelTypeForP75FcFactor(1920D)
        wood.IsBiogenicFuel_ = BiofuelDeterminations.IsBiogenicFuel(wood.FuelType.Value)
        wood.P75AnnualCO2Tons_ = "220.46"
        ' Turning off the CH4/N2O calculation for wood is why its CH4 CO2e value stays empty
        ' below.
        wood.UICalculateCH4AndN2O_ = False
        unit.ElectricityFuelDetails.Add(wood)
        Return w
    End Function

    <Fact>
    Public Sub SubpartDUnitIsCalculatedWrittenAndReadBack()
        Dim unit As UnitDDetailsDataType = Nothing
        Dim w = NewReportWithSubpartDUnit(unit)
        Dim site = w.GHG.FacilitySiteInformation(0)
        ' A new wrapper's site starts in the previous calendar year.
        Assert.Equal(DateTime.Now.Year - 1, site.StartDate.Year)
        w.GHG.LantarelComment_ = "checked by test"

        Assert.True(unit.Calculate_())
        ' 1102.3 short tons is about 1000 metric tons and 220.46 is about 200. So the monitored
        ' location total is 1200, while the biomass total holds only the wood's 200.
        Assert.Equal(1200D, unit.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue_)
        Assert.Equal(200D, unit.AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue_)
        Dim gas = unit.ElectricityFuelDetails(0)
        ' 50,000 × 0.0066 / 1000 = 0.33 and 50,000 × 0.0011 / 1000 = 0.055. The CO2e values then
        ' come out as 8.25 → 8.2 and 16.39 → 16.4.
        Assert.Equal(0.33D, CDec(gas.UICH4AnnualTons_))
        Assert.Equal(8.2D, gas.CH4EmissionsCO2Equivalent.CalculatedValue_)  ' 8.25 rounds half to even
        Assert.Equal(0.055D, CDec(gas.UIN2OAnnualTons_))
        Assert.Equal(16.4D, gas.N2OEmissionsCO2Equivalent.CalculatedValue_)
        Assert.False(unit.ElectricityFuelDetails(1).CH4EmissionsCO2Equivalent.CalculatedValue_.HasValue)

        Dim details = site.FacilitySiteDetails
        Assert.True(details.Calculate_())
        ' Subpart D's CO2 gas entry carries only the fossil 1000, and the wood's 200 goes to the
        ' biogenic total. The unrounded non-biogenic sum 1024.64 is kept to one decimal.
        Assert.Equal(1000D, details.SubPartInformation.SubPartD.GetGhgGasDetail_(GHGasNameList.CarbonDioxide).GHGasQuantity.CalculatedValue_)
        Assert.Equal(1024.6D, details.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_) ' 1000 + 0.33 x 25 + 0.055 x 298
        Assert.Equal(200D, details.TotalBiogenicCO2FacilitySubpartsCtoJJ.Value_)

        ' GetTempFileName creates an empty file that WriteToFile overwrites, and Finally deletes
        ' it even when an assertion fails.
        Dim file = Path.GetTempFileName()
        Try
            Assert.True(w.WriteToFile(file))
            Dim text = IO.File.ReadAllText(file)
            ' The custom comment field is written as an XML comment rather than an element, and no
            ' xsi:type may appear. The read below still recovers the comment text.
            Assert.Contains("<!--<LantarelComment>checked by test</LantarelComment>-->", text)
            Assert.Contains("<ghg:UnitName>U1</ghg:UnitName>", text)
            Assert.DoesNotContain("xsi:type", text)

            Dim r As New GHGWrapper
            Assert.True(r.ReadFromFile(file))
            Assert.Equal("checked by test", r.GHG.LantarelComment_)
            ' Looking up "u1" finds the unit named "U1", so unit names match regardless of case.
            Dim back = r.FindSubpartDUnit("u1")
            Assert.NotNull(back)
            Assert.Equal("ORIS 3, 1", back.UnitIdentification.UnitDescription)
            Assert.Equal(UnitType.ElectricityGenerator, back.UnitIdentification.UnitType.Value)
            Assert.Equal(IndicatorDataType.Y, back.isAcidRainProgramIndicator.Value)
            Assert.Equal(site.EndDate, back.TierMethodologyEndDate.Value)
            Assert.NotNull(back.CEMSDetails)
            Assert.Equal(1200D, back.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue_)
            ' The short-ton CO2 element keeps its unit through the round trip.
            Assert.Equal(massUOM.ShortTons, back.AnnualCO2EmissionsMonitoredLocationShortTons.massUOM)
            Assert.Equal(2, back.ElectricityFuelDetails.Count)
            Assert.Equal(SPCFuelList.NaturalGasWeightedUSAverage, back.ElectricityFuelDetails(0).FuelType.Value)
            Assert.Equal(8.2D, back.ElectricityFuelDetails(0).CH4EmissionsCO2Equivalent.CalculatedValue_)
            Assert.Equal(16.4D, back.ElectricityFuelDetails(0).N2OEmissionsCO2Equivalent.CalculatedValue_)
            Assert.Equal(SPCFuelList.WoodandWoodResiduals, back.ElectricityFuelDetails(1).FuelType.Value)
            ' Facility-level gas and total values come back from the file unchanged without
            ' Calculate_ being called again.
            Assert.Equal(0.055D, r.GHG.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartD.GetGhgGasDetail_(GHGasNameList.NitrousOxide).GHGasQuantity.CalculatedValue_)
            Assert.Equal(1024.6D, r.GHG.FacilitySiteInformation(0).FacilitySiteDetails.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
