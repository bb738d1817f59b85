Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports Lantarel.BreezeGHG.XmlEggrt

Public Class SerializationTests

    ''' <summary>
    ''' Builds a Tier 4 details object whose biogenic CO2 element has no unit chosen, and checks
    ''' that XML serialization leaves out the massUOM attribute instead of writing it as an empty
    ''' string.
    ''' </summary>
    <Fact>
    Public Sub Tier4BiogenicCO2WithoutUnitWritesNoUnitAttribute()
        Dim t4 As New Tier4DetailsDataType
        t4.AnnualCO2Emissions = New Tier4DetailsDataTypeAnnualCO2Emissions
        t4.AnnualBiogenicCO2Emissions = New Tier4DetailsDataTypeAnnualBiogenicCO2Emissions
        Dim sw As New StringWriter
        Dim x As New XmlSerializer(GetType(Tier4DetailsDataType))
        x.Serialize(sw, t4)
        Assert.DoesNotContain("massUOM=""""", sw.ToString())
    End Sub

    <Fact>
    Public Sub FacilityTotalsKeepAPointDecimalUnderACommaCulture()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' German culture uses a comma as its decimal separator, so this shows that the string
        ' Value keeps a point whatever the thread culture is.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim nonBiogenic As New FacilitySiteAllDetailsTotalNonBiogenicCO2eFacilitySubpartsCtoJJ
            nonBiogenic.Value_ = 1234.5D
            ' Value_ holds the decimal and Value its text form; the checks go in both directions
            ' and cover all three total types.
            Assert.Equal("1234.5", nonBiogenic.Value)
            nonBiogenic.Value = "12.5"
            Assert.Equal(12.5D, nonBiogenic.Value_)

            Dim biogenic As New FacilitySiteAllDetailsTotalBiogenicCO2FacilitySubpartsCtoJJ
            biogenic.Value_ = 0.25D
            Assert.Equal("0.25", biogenic.Value)
            Dim supplier As New FacilitySiteAllDetailsTotalCO2eSupplierSubpartsKKtoPP
            supplier.Value = "7.5"
            Assert.Equal(7.5D, supplier.Value_)
        Finally
            ' The culture is restored in Finally, so a failed assertion cannot leave German
            ' formatting on the thread for later tests.
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

End Class
