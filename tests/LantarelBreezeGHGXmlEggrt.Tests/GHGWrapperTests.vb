Imports System.IO
Imports Lantarel.BreezeGHG.XmlEggrt
Imports Lantarel.Common.General

''' <summary>
''' Each test builds its own wrapper, and every temp file is deleted in Finally.
''' </summary>
Public Class GHGWrapperTests

    ''' <summary>
    ''' Elements carry the ghg: prefix while the namespace is declared as the default one; the
    ''' reader rebinds it. The LantarelComment is stored inside an XML comment.
    ''' </summary>
    Private Const PrefixedFile As String =
        "<?xml version=""1.0"" encoding=""utf-8""?>" &
        "<ghg:GHG xmlns=""http://www.ccdsupport.com/schema/ghg""><ghg:FacilitySiteInformation>" &
        "<ghg:ReportingYear>2020</ghg:ReportingYear><ghg:FacilitySiteDetails><ghg:SubPartInformation><ghg:SubPartD>" &
        "<ghg:UnitDDetails><ghg:UnitIdentification><ghg:UnitName>GT-1</ghg:UnitName>" &
        "<ghg:UnitDescription>ORIS 55, GT-1</ghg:UnitDescription></ghg:UnitIdentification>" &
        "<ghg:Part75Methodology>Appendix G, Equation G-4</ghg:Part75Methodology>" &
        "<ghg:TierMethodologyStartDate>2020-01-01</ghg:TierMethodologyStartDate>" &
        "<ghg:AppendixGEquationG4><ghg:OperatingHoursFuelFlowRate>12</ghg:OperatingHoursFuelFlowRate></ghg:AppendixGEquationG4>" &
        "</ghg:UnitDDetails></ghg:SubPartD></ghg:SubPartInformation></ghg:FacilitySiteDetails>" &
        "<ghg:StartDate>2020-01-01</ghg:StartDate></ghg:FacilitySiteInformation>" &
        "<!--<LantarelComment>note</LantarelComment>--></ghg:GHG>"

    <Fact>
    Public Sub ImportedFileGetsPlantCodesAndNewReportYear()
        Dim file = Path.GetTempFileName()
        Try
            IO.File.WriteAllText(file, PrefixedFile)
            Dim w As New GHGWrapper
            Assert.True(w.ReadFromFile(file))
            ' The comment is read back from inside the XML comment at the end of the file.
            Assert.Equal("note", w.GHG.LantarelComment_)
            Dim site = w.GHG.FacilitySiteInformation(0)
            Assert.Equal("2020", site.ReportingYear)
            ' The lookup ignores case: "gt-1" finds unit GT-1.
            Dim unit = w.FindSubpartDUnit("gt-1")
            Assert.Equal(Part75MethodologyList.G4, unit.Part75Methodology.Value)
            Assert.Equal("12", unit.AppendixGEquationG4.OperatingHoursFuelFlowRate.Value)

            w.UpdatePlantCodesFromORISCodes()
            ' The plant code comes from the ORIS number in the description "ORIS 55, GT-1", padded
            ' to six digits.
            Assert.Equal("000055", unit.PlantCode)

            w.ChangeReportYear(2021)
            ' Changing the year moves the site's end date to December 31 of the new year, the tier
            ' start date to January 1, and clears the G-4 fuel flow rate hours.
            Assert.Equal(New Date(2021, 12, 31), site.EndDate)
            Assert.Equal(New Date(2021, 1, 1), unit.TierMethodologyStartDate.Value)
            Assert.Null(unit.AppendixGEquationG4.OperatingHoursFuelFlowRate.Value)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub FailedReadLeavesNoReport()
        Dim file = Path.GetTempFileName()
        Try
            IO.File.WriteAllText(file, PrefixedFile)
            Dim w As New GHGWrapper
            Assert.True(w.ReadFromFile(file))
            IO.File.WriteAllText(file, "<Other/>")
            Assert.False(w.ReadFromFile(file))
            ' A failed read leaves no report behind, not the one read before.
            Assert.Null(w.GHG)
            Assert.False(w.ReadFromFile(file & ".missing"))
            ' With no report loaded, GetXml returns Nothing.
            Assert.Null(w.GetXml())
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SubpartDUnitsAreAddedOnlyForG4AndCems()
        Dim w = GHGWrapper.GetNewGhgWrapperWithBasicFieldsCompleted()
        Dim subparts = w.GHG.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation
        ' A G-1 unit returns Nothing and does not create the Subpart D section.
        Assert.Null(w.AddNewSubpartDUnit("G1", "", Part75MethodologyList.AppendixGEquationG1, ""))
        Assert.Null(subparts.SubPartD)

        Dim g4 = w.AddNewSubpartDUnit("A", "", Part75MethodologyList.G4, "")
        ' A new G-4 unit starts with "0" HHV-substituted hours and no CEMS details.
        Assert.Equal("0", g4.AppendixGEquationG4.OperatingHoursHHVSubstituted.Value)
        Assert.Null(g4.CEMSDetails)
        w.AddNewSubpartDUnit("B", "", Part75MethodologyList.CEM, "")
        Assert.Equal(2, subparts.SubPartD.UnitDDetails.Count)
        ' Two units give four gas entries in the Subpart D section.
        Assert.Equal(4, subparts.SubPartD.GHGasInfoDetails.Count)
        Assert.Same(g4, w.FindSubpartDUnit("a"))
        ' Subpart C lookup does not find a Subpart D unit.
        Assert.Null(w.FindSubpartCUnit("a"))
        ' The written XML uses the ghg: prefix and the methodology's display text.
        Assert.Contains("<ghg:Part75Methodology>Appendix G, Equation G-4</ghg:Part75Methodology>", w.GetXml())
    End Sub

    <Fact>
    Public Sub SubpartDCalculationReportsBadInputs()
        Dim w = GHGWrapper.GetNewGhgWrapperWithBasicFieldsCompleted()
        Dim unit = w.AddNewSubpartDUnit("U", "", Part75MethodologyList.CEMS, "")
        Dim good As New ElectricityFuelDetailsDataType With {.P75AnnualCO2Tons_ = "110.23", .TotalHeatCombustionInput = "1000",
            .UICH4EmissionFactor_ = "abc", .UIN2OEmissionFactor_ = "0.001"}
        Dim bad As New ElectricityFuelDetailsDataType With {.P75AnnualCO2Tons_ = "n/a", .UICalculateCH4AndN2O_ = False}
        unit.ElectricityFuelDetails.Add(good)
        unit.ElectricityFuelDetails.Add(bad)

        Dim codes As New List(Of String)
        ' The message event is shared, so the handler is removed in Finally to keep other tests'
        ' messages out of this list.
        Dim handler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) codes.Add(e.SourceLocation)
        AddHandler MessageRaising.LantarelMessage, handler
        Try
            ' Returns False because of the bad CH4 factor "abc" and the "n/a" CO2 tons, while the
            ' good fuel is still calculated.
            Assert.False(unit.Calculate_())
        Finally
            RemoveHandler MessageRaising.LantarelMessage, handler
        End Try
        Assert.Contains("Lantarel.BreezeGHG.XmlEggrt-0035", codes)
        Assert.Contains("Lantarel.BreezeGHG.XmlEggrt-0039", codes)
        ' 110.23 short tons of the good fuel give 100 metric tons; the bad fuel adds nothing.
        Assert.Equal(100D, unit.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue_)
        Assert.Null(good.UICH4AnnualTons_)
        Assert.False(good.CH4EmissionsCO2EquivalentSpecified)
        Assert.Equal(0.3D, good.N2OEmissionsCO2Equivalent.CalculatedValue_) ' 0.001 t x 298
        Assert.Null(bad.UIAnnualCO2MetricTons_)
    End Sub

    <Fact>
    Public Sub SubpartCType6UnitAddsToFacilityTotals()
        Dim w = GHGWrapper.GetNewGhgWrapperWithBasicFieldsCompleted()
        Dim unit = w.AddNewSubpartCType6Unit_CEMS("C6", "ORIS 7, C6", "")
        Dim fuel As New TierFuelDetailsDataType
        unit.TierFuelDetails.Add(fuel)
        ' CH4: 0.003 × 1,000,000 mmBtu = 3000 kg = 3 t, × 25 = 75 t CO2e; N2O: 0.0006 × 1,000,000
        ' = 600 kg = 0.6 t.
        fuel.Part75FuelDetails = New Part75EmissionsDetailsNodeDataType With {.P75AnnualCO2Tons_ = "2200",
            .AnnualHeatCombustionInput = "1000000", .UICH4EmissionFactor_ = "0.003", .UIN2OEmissionFactor_ = "0.0006"}
        ' A second, Tier 2 unit of its own; the asserts below check only that it is kept.
        Assert.NotNull(w.AddNewSubpartCUnit_Tier2EqC2a("T2", "", ""))

        Dim details = w.GHG.FacilitySiteInformation(0).FacilitySiteDetails
        Assert.True(details.Calculate_())
        Assert.Equal(2000D, unit.Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_)
        Assert.Equal(75D, fuel.Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue_)
        Assert.Equal(3D, details.SubPartInformation.SubPartC.GetGhgGasDetail_(GHGasNameList.Methane).GHGasQuantity.CalculatedValue_)
        Assert.Equal(2253.8D, details.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_) ' 2000 + 3 x 25 + 0.6 x 298

        Dim r As New GHGWrapper
        Dim file = Path.GetTempFileName()
        Try
            ' Writing and reading back checks that the method, the CH4 figure and the tier name
            ' survive the file.
            Assert.True(w.WriteToFile(file))
            Assert.True(r.ReadFromFile(file))
        Finally
            IO.File.Delete(file)
        End Try
        Dim back = r.FindSubpartCUnit("c6")
        Assert.Equal(PartCO2MethodList.CEMScalculationmethod9833a5iii, back.Part75Details.PartCO2Method.Value)
        Assert.Equal(75D, back.TierFuelDetails(0).Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue_)
        Assert.Equal(SPCTierNamesList.Tier2EquationC2a, r.FindSubpartCUnit("T2").TierFuelDetails(0).Tier2FuelDetails.TierName)
    End Sub

    <Fact>
    Public Sub UndefinedEnumValueIsFoundAndNotWritten()
        Dim w = GHGWrapper.GetNewGhgWrapperWithBasicFieldsCompleted()
        Dim unit = w.AddNewSubpartDUnit("U", "", Part75MethodologyList.CEMS, "")
        Assert.True(w.GHG.CheckEnumValues_())
        unit.AnnualCO2EmissionsAllBiomassFuelsCombined.massUOM = CType(99, massUOM)
        ' An undefined mass unit value (99) makes the check fail.
        Assert.False(w.GHG.CheckEnumValues_())
        ' With an undefined enum value present, GetXml writes nothing and returns Nothing.
        Assert.Null(w.GetXml())
    End Sub

End Class
