Imports System.Xml.Serialization

''' <summary>
''' Subpart C section: its gas totals and its units. CUnitDataType is the same section under the
''' name SubPartInfoDataType gives it.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class SubpartCDetailsDataType
    Implements ISubpartRecognizedByBreeze

    ''' <summary>
    ''' Starts as an empty list, so FindGas always has a list to walk when the section was read
    ''' without any GHGasInfoDetails element; Calculate_ then just finds no entry to write into.
    ''' </summary>
    Private gHGasInfoDetailsField As New List(Of GHGasInfoDetailsDataType)

    ''' <summary>
    ''' Also starts empty; with no units Calculate_ still calls SetGasQuantities and writes 0 into
    ''' each gas entry that exists.
    ''' </summary>
    Private unitsCDetailsField As New List(Of UnitsCDetailsDataType)

    ''' <summary>
    ''' XmlElement on a list writes each item as its own repeated GHGasInfoDetails element, with no
    ''' wrapper element around them.
    ''' </summary>
    <XmlElement("GHGasInfoDetails")> _
    Public Property GHGasInfoDetails() As List(Of GHGasInfoDetailsDataType)
        Get
            Return Me.gHGasInfoDetailsField
        End Get
        Set(ByVal value As List(Of GHGasInfoDetailsDataType))
            Me.gHGasInfoDetailsField = value
        End Set
    End Property

    <XmlElement("UnitsCDetails")> _
    Public Property UnitsCDetails() As List(Of UnitsCDetailsDataType)
        Get
            Return Me.unitsCDetailsField
        End Get
        Set(ByVal value As List(Of UnitsCDetailsDataType))
            Me.unitsCDetailsField = value
        End Set
    End Property

    ''' <summary>
    ''' Calculates every Part 75 (type 6) unit, then puts the subpart sums into the gas entries
    ''' that exist: CO2 without biogenic CO2, biogenic CO2, and metric tons of CH4 and N2O.
    ''' Units without Part75Details have no calculation here and add nothing.
    ''' </summary>
    Public Function Calculate_() As Boolean Implements ISubpartRecognizedByBreeze.Calculate_
        ' Stays True only if every calculated unit succeeds; a single failure makes the result
        ' False.
        Dim success As Boolean = True
        ' The Decimal sums start at 0, so a gas with nothing to add is set to 0 rather than left
        ' as it was.
        Dim co2, biogenicCO2, ch4, n2o As Decimal
        For Each unit In Me.UnitsCDetails
            If unit.Part75Details Is Nothing Then Continue For
            ' And, not AndAlso, evaluates both sides, so CalculateType6_ still runs for the later
            ' Part 75 units after an earlier one returned False.
            success = success And unit.CalculateType6_()
            ' Read after CalculateType6_ so the just-calculated biomass CO2 is used; a value that
            ' is still missing counts as 0.
            Dim unitBiogenic = unit.CO2EmissionsAllBiomassFuelsCombined.CalculatedValue_.GetValueOrDefault()
            ' The biogenic part is moved out of the CO2 sum: a unit measuring 1000 with 150 from
            ' biomass adds 850 to co2 and 150 to biogenicCO2.
            co2 += unit.Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_.GetValueOrDefault() - unitBiogenic
            biogenicCO2 += unitBiogenic
            For Each fuel In unit.TierFuelDetails
                ' CH4 and N2O come from text values on each fuel, so SumValue turns text that is
                ' not a number into 0 instead of failing.
                ch4 += SumValue(fuel.Part75FuelDetails.UICH4AnnualTons_)
                n2o += SumValue(fuel.Part75FuelDetails.UIN2OAnnualTons_)
            Next
        Next
        ' Called once, after every unit is summed, so each gas entry gets the subpart total and
        ' not a partial one.
        SetGasQuantities(Me, co2, biogenicCO2, ch4, n2o)
        Return success
    End Function

    Public Function GetGhgGasDetail_(ByVal theGasName As GHGasNameList) As GHGasInfoDetailsDataType Implements ISubpartRecognizedByBreeze.GetGhgGasDetail_
        ' FindGas is shared with SubpartDDetailsDataType, so both subparts look up gas entries the
        ' same way.
        Return FindGas(Me.GHGasInfoDetails, theGasName)
    End Function

    ''' <summary>
    ''' Nothing, empty or non-numeric text gives 0; "12.5" gives 12.5.
    ''' </summary>
    Friend Shared Function SumValue(ByVal text As String) As Decimal
        If IsNumeric(text) Then Return CDec(text)
        Return 0
    End Function

    ''' <summary>
    ''' Returns the first entry whose GHGasName matches; entries without a GHGasName are skipped, a
    ''' later entry with the same name is never returned, and Nothing means no match.
    ''' </summary>
    Friend Shared Function FindGas(ByVal gases As List(Of GHGasInfoDetailsDataType), ByVal theGasName As GHGasNameList) As GHGasInfoDetailsDataType
        For Each gas In gases
            If gas.GHGasName IsNot Nothing AndAlso gas.GHGasName.Value = theGasName Then Return gas
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes the interface so that each subpart's own GetGhgGasDetail_ chooses the entries; both
    ''' the subpart C and subpart D calculations end here.
    ''' </summary>
    Friend Shared Sub SetGasQuantities(ByVal subpart As ISubpartRecognizedByBreeze, ByVal co2 As Decimal, ByVal biogenicCO2 As Decimal, ByVal ch4 As Decimal, ByVal n2o As Decimal)
        SetGasQuantity(subpart.GetGhgGasDetail_(GHGasNameList.CarbonDioxide), co2)
        SetGasQuantity(subpart.GetGhgGasDetail_(GHGasNameList.BiogenicCarbondioxide), biogenicCO2)
        SetGasQuantity(subpart.GetGhgGasDetail_(GHGasNameList.Methane), ch4)
        SetGasQuantity(subpart.GetGhgGasDetail_(GHGasNameList.NitrousOxide), n2o)
    End Sub

    Private Shared Sub SetGasQuantity(ByVal gas As GHGasInfoDetailsDataType, ByVal quantity As Decimal)
        ' A gas with no entry in the section is not added, so its total is dropped.
        If gas Is Nothing Then Return
        ' Each value written here gets its mass unit set to metric tons in the same step.
        gas.GHGasQuantity.CalculatedValue_ = quantity
        gas.GHGasQuantity.massUOM = massUOM.MetricTons
    End Sub

End Class

''' <summary>
''' Adds no members: it reads, writes and calculates exactly like SubpartCDetailsDataType, under its
''' own XML type name.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CUnitDataType
    Inherits SubpartCDetailsDataType
End Class

''' <summary>
''' Subpart D section: its gas totals and its units. DUnitDataType is the same section under the
''' name SubPartInfoDataType gives it.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class SubpartDDetailsDataType
    Implements ISubpartRecognizedByBreeze

    Private gHGasInfoDetailsField As New List(Of GHGasInfoDetailsDataType)

    ''' <summary>
    ''' Starts empty; with no units the existing gas entries are set to 0.
    ''' </summary>
    Private unitDDetailsField As New List(Of UnitDDetailsDataType)

    <XmlElement("GHGasInfoDetails")> _
    Public Property GHGasInfoDetails() As List(Of GHGasInfoDetailsDataType)
        Get
            Return Me.gHGasInfoDetailsField
        End Get
        Set(ByVal value As List(Of GHGasInfoDetailsDataType))
            Me.gHGasInfoDetailsField = value
        End Set
    End Property

    <XmlElement("UnitDDetails")> _
    Public Property UnitDDetails() As List(Of UnitDDetailsDataType)
        Get
            Return Me.unitDDetailsField
        End Get
        Set(ByVal value As List(Of UnitDDetailsDataType))
            Me.unitDDetailsField = value
        End Set
    End Property

    ''' <summary>
    ''' Calculates every unit, then puts the subpart sums into the gas entries that exist: the
    ''' monitored CO2 less its biogenic part, biogenic CO2, and metric tons of CH4 and N2O.
    ''' </summary>
    Public Function Calculate_() As Boolean Implements ISubpartRecognizedByBreeze.Calculate_
        Dim success As Boolean = True
        Dim co2, biogenicCO2, ch4, n2o As Decimal
        For Each unit In Me.UnitDDetails
            ' Unlike subpart C, every unit is calculated, not only those with Part 75 details; And
            ' keeps the loop calculating after a failure.
            success = success And unit.Calculate_()
            Dim unitBiogenic = unit.AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue_.GetValueOrDefault()
            ' Same split as subpart C: a unit monitoring 500 with 40 from biomass adds 460 to co2
            ' and 40 to biogenicCO2.
            co2 += unit.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue_.GetValueOrDefault() - unitBiogenic
            biogenicCO2 += unitBiogenic
            ' The check comes after the CO2 sums, so a unit without an electricity fuel list still
            ' counts toward CO2 and biogenic CO2, adding only no CH4 or N2O.
            If unit.ElectricityFuelDetails Is Nothing Then Continue For
            For Each fuel In unit.ElectricityFuelDetails
                ch4 += SubpartCDetailsDataType.SumValue(fuel.UICH4AnnualTons_)
                n2o += SubpartCDetailsDataType.SumValue(fuel.UIN2OAnnualTons_)
            Next
        Next
        ' Uses subpart C's writer, which finds the entries through this class's GetGhgGasDetail_.
        SubpartCDetailsDataType.SetGasQuantities(Me, co2, biogenicCO2, ch4, n2o)
        Return success
    End Function

    Public Function GetGhgGasDetail_(ByVal theGasName As GHGasNameList) As GHGasInfoDetailsDataType Implements ISubpartRecognizedByBreeze.GetGhgGasDetail_
        Return SubpartCDetailsDataType.FindGas(Me.GHGasInfoDetails, theGasName)
    End Function

End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class DUnitDataType
    Inherits SubpartDDetailsDataType
End Class
