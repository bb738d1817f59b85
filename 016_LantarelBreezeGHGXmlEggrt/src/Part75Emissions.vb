' Holds Part 75 emissions data as objects that the XML serializer reads and writes, alongside
' working values that exist only in memory. Each property whose name ends in an underscore is
' marked to be ignored by the serializer. So import file names, user inputs and conversion
' settings are kept for the screen but never appear in the XML. The detail node class carries
' per-fuel figures and CO2-equivalent child objects, while the details class gathers method
' selections and tier dates, most created up front so their elements are present. Quantities are
' held as strings, and nothing here parses them except the numeric check on annual heat input.
Imports System.Xml.Serialization
Imports System.ComponentModel

''' <summary>
''' Describes one fuel row. The imported Part 75 CO2 total and the user's CH4 and N2O choices live
''' in ignored fields; only the heat input and the two CO2-equivalent objects reach the XML.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class Part75EmissionsDetailsNodeDataType


    ' Part 75 Fuel code for this row
    Dim mP75FuelCode As String
    ' If checkbox column is true, this row is a Biomass fuel
    Dim mIsBiogenicFuel As Boolean
    ' Part75 Emissions Total CO2 short tons for this fuel type
    Dim mP75AnnualCO2Tons As String
    ' Configuration - short to Metric tons divisor
    Dim mUIShortToMetricTonsDivisor As String = "1.1"
    ' User Input - Metric Tons CO2
    Dim mUIAnnualCO2MetricTons As String
    ' User Input - Calculate CH4 and N2O boolean
    Dim mUICalculateCH4AndN2O As Boolean = True

    ' User Input - CH4 Emission Factor (lb CH4/MMBtu)
    Dim mUICH4EmissionFactor As String
    ' User Input - CH4 Annual Tons
    Dim mUICH4AnnualTons As String
    ' User Input - CH4 Annual Tons Equivalent to CO2
    Dim mUICH4toCO2eMultiplier As String = DefaultGlobalWarmingPotentials.CH4.ToString
    ' User Input - N2O Emission Factor (lb N20/MMBtu)
    Dim mUIN2OEmissionFactor As String
    ' User Input - N2O Annual Tons
    Dim mUIN2OAnnualTons As String
    ' User Input - N2O Annual Tons Equivalent to CO2
    Dim mUIN2OtoCO2eMultiplier As String = DefaultGlobalWarmingPotentials.N2O.ToString

    ''' <summary>
    ''' Heat input kept as text; AnnualHeatCombustionInputSpecified decides whether it is written.
    ''' </summary>
    Private annualHeatCombustionInputField As String

    ''' <summary>
    ''' Created with the row, so the CH4 equivalent element exists and can be filled in place.
    ''' </summary>
    Private cH4EmissionsCO2EquivalentField As Part75EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent = New Part75EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent

    ''' <summary>
    ''' Created up front like the CH4 equivalent, so a new row also carries an N2O equivalent
    ''' object.
    ''' </summary>
    Private n2OEmissionsCO2EquivalentField As Part75EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent = New Part75EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent

    ''' <summary>
    ''' The trailing underscore marks members kept only for the user interface. XmlIgnore keeps them
    ''' out of both serialized output and input.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75FuelCode_() As String
        Get
            Return mP75FuelCode
        End Get
        Set(ByVal Value As String)
            mP75FuelCode = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property IsBiogenicFuel_() As Boolean
        Get
            Return mIsBiogenicFuel
        End Get
        Set(ByVal Value As Boolean)
            mIsBiogenicFuel = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75AnnualCO2Tons_() As String
        Get
            Return mP75AnnualCO2Tons
        End Get
        Set(ByVal Value As String)
            mP75AnnualCO2Tons = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the text "1.1". Used as a divisor, it turns 110 short tons into 100 metric tons.
    ''' This class only stores the value and does not apply it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIShortToMetricTonsDivisor_() As String
        Get
            Return mUIShortToMetricTonsDivisor
        End Get
        Set(ByVal Value As String)
            mUIShortToMetricTonsDivisor = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIAnnualCO2MetricTons_() As String
        Get
            Return mUIAnnualCO2MetricTons
        End Get
        Set(ByVal Value As String)
            mUIAnnualCO2MetricTons = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as True, so new rows begin with this option switched on.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UICalculateCH4AndN2O_() As Boolean
        Get
            Return mUICalculateCH4AndN2O
        End Get
        Set(ByVal Value As Boolean)
            mUICalculateCH4AndN2O = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UICH4EmissionFactor_() As String
        Get
            Return mUICH4EmissionFactor
        End Get
        Set(ByVal Value As String)
            mUICH4EmissionFactor = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UICH4AnnualTons_() As String
        Get
            Return mUICH4AnnualTons
        End Get
        Set(ByVal Value As String)
            mUICH4AnnualTons = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts from the text of DefaultGlobalWarmingPotentials.CH4, so a new row carries the default
    ''' multiplier until the user changes it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UICH4toCO2eMultiplier_() As String
        Get
            Return mUICH4toCO2eMultiplier
        End Get
        Set(ByVal Value As String)
            mUICH4toCO2eMultiplier = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIN2OEmissionFactor_() As String
        Get
            Return mUIN2OEmissionFactor
        End Get
        Set(ByVal Value As String)
            mUIN2OEmissionFactor = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIN2OAnnualTons_() As String
        Get
            Return mUIN2OAnnualTons
        End Get
        Set(ByVal Value As String)
            mUIN2OAnnualTons = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts from the text of DefaultGlobalWarmingPotentials.N2O, mirroring the CH4 multiplier.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIN2OtoCO2eMultiplier_() As String
        Get
            Return mUIN2OtoCO2eMultiplier
        End Get
        Set(ByVal Value As String)
            mUIN2OtoCO2eMultiplier = Value
        End Set
    End Property

    Public Property AnnualHeatCombustionInput() As String
        Get
            Return Me.annualHeatCombustionInputField
        End Get
        Set(ByVal Value As String)
            Me.annualHeatCombustionInputField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
   System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property AnnualHeatCombustionInputSpecified() As Boolean
        Get
            ' Written only when the text is present and IsNumeric accepts it. "1234.5" is written,
            ' while Nothing, "" or "n/a" leave the element out.
            If String.IsNullOrEmpty(annualHeatCombustionInputField) OrElse IsNumeric(annualHeatCombustionInputField) = False Then
                Return False
            End If
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' no op
        End Set
    End Property

    Public Property CH4EmissionsCO2Equivalent() As Part75EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent
        Get
            Return Me.cH4EmissionsCO2EquivalentField
        End Get
        Set(ByVal Value As Part75EmissionsDetailsNodeDataTypeCH4EmissionsCO2Equivalent)
            Me.cH4EmissionsCO2EquivalentField = Value
        End Set
    End Property

    Public Property N2OEmissionsCO2Equivalent() As Part75EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent
        Get
            Return Me.n2OEmissionsCO2EquivalentField
        End Get
        Set(ByVal Value As Part75EmissionsDetailsNodeDataTypeN2OEmissionsCO2Equivalent)
            Me.n2OEmissionsCO2EquivalentField = Value
        End Set
    End Property
End Class


''' <summary>
''' Part 75 method details for a monitoring location. Import settings and user totals stay in
''' memory, while method selections, tier dates and the optional appendix and CEMS details are
''' serialized.
''' </summary>
<System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class Part75DetailsDataType


    ''' <summary>
    ''' Parameterless constructor used by the serializer when reading XML.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ' Part 75 Details ORIS number
    Dim mP75ImportORIS As String
    ' Part 75 Details USP_ID (unit/stack/pipeId)
    Dim mP75ImportUspID As String
    ' Part 75 Details Import File Folder path
    Dim mP75ImportFileFolder As String
    ' Part 75 Details Imported Q1 file name
    Dim mP75ImportQ1File As String
    ' Part 75 Details Imported Q2 file name
    Dim mP75ImportQ2File As String
    ' Part 75 Details Imported Q3 file name
    Dim mP75ImportQ3File As String
    ' Part 75 Details Imported Q4 file name
    Dim mP75ImportQ4File As String
    ' Part 75 Details Calculated Overall Total Annual Heat Input
    Dim mUITotalAnnualHeatInput As String
    ' Part 75 Details Emissions Total CO2 from Umbrella Monitoring Location short tons
    Dim mUIAnnualCO2EmissionsMonitoredLocationShortTons As String
    ' Part 75 Details Biogenic portion of Total CO2 short tons
    Dim mUIAnnualBiogenicCO2ShortTons As String
    ' Configuration - short to Metric tons divisor
    Dim mUIShortToMetricTonsDivisor As String = "1.1"

    ''' <summary>
    ''' This field and the next four child objects are created with the object, so their elements
    ''' appear in the XML even if never filled. The appendix and CEMS details start as Nothing and
    ''' are omitted until assigned.
    ''' </summary>
    Private annualCO2EmissionsMeasuredByPart75MethodField As New Part75DetailsDataTypeAnnualCO2EmissionsMeasuredByPart75Method

    Private tierMethodologyStartDateField As New TierMethodologyStartDate

    Private tierMethodologyEndDateField As New TierMethodologyEndDate

    Private part75HeatInputMethodField As New Part75DetailsDataTypePart75HeatInputMethod

    Private partCO2MethodField As New Part75DetailsDataTypePartCO2Method

    Private appendixDGMethodDetailsField As AppendixDGMethodDetailsDataType

    ''' <summary>
    ''' The XML element name comes from the property, CEMSDetails, not from the type name.
    ''' </summary>
    Private cEMSDetailsField As OperatingHoursDetailsDataType


    ''' <summary>
    ''' ORIS and unit/stack/pipe identifiers of the imported data. Like the quarterly file names
    ''' below, they are never serialized.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportORIS_() As String
        Get
            Return mP75ImportORIS
        End Get
        Set(ByVal Value As String)
            mP75ImportORIS = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportUspID_() As String
        Get
            Return mP75ImportUspID
        End Get
        Set(ByVal Value As String)
            mP75ImportUspID = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportFileFolder_() As String
        Get
            Return mP75ImportFileFolder
        End Get
        Set(ByVal Value As String)
            mP75ImportFileFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' One file name per quarter; nothing here requires all four quarters to be set.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportQ1File_() As String
        Get
            Return mP75ImportQ1File
        End Get
        Set(ByVal Value As String)
            mP75ImportQ1File = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportQ2File_() As String
        Get
            Return mP75ImportQ2File
        End Get
        Set(ByVal Value As String)
            mP75ImportQ2File = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportQ3File_() As String
        Get
            Return mP75ImportQ3File
        End Get
        Set(ByVal Value As String)
            mP75ImportQ3File = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportQ4File_() As String
        Get
            Return mP75ImportQ4File
        End Get
        Set(ByVal Value As String)
            mP75ImportQ4File = Value
        End Set
    End Property

    ''' <summary>
    ''' Calculated total heat input, kept as text; this class does not copy it into any serialized
    ''' field.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UITotalAnnualHeatInput_() As String
        Get
            Return mUITotalAnnualHeatInput
        End Get
        Set(ByVal Value As String)
            mUITotalAnnualHeatInput = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIAnnualCO2EmissionsMonitoredLocationShortTons_() As String
        Get
            Return mUIAnnualCO2EmissionsMonitoredLocationShortTons
        End Get
        Set(ByVal Value As String)
            mUIAnnualCO2EmissionsMonitoredLocationShortTons = Value
        End Set
    End Property

    ''' <summary>
    ''' Biogenic share of the monitored-location CO2 in short tons, held beside the total above.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIAnnualBiogenicCO2ShortTons_() As String
        Get
            Return mUIAnnualBiogenicCO2ShortTons
        End Get
        Set(ByVal Value As String)
            mUIAnnualBiogenicCO2ShortTons = Value
        End Set
    End Property

    ''' <summary>
    ''' Has its own "1.1" default, separate from the divisor on each emissions row, so changing one
    ''' does not change the other.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIShortToMetricTonsDivisor_() As String
        Get
            Return mUIShortToMetricTonsDivisor
        End Get
        Set(ByVal Value As String)
            mUIShortToMetricTonsDivisor = Value
        End Set
    End Property

    Public Property AnnualCO2EmissionsMeasuredByPart75Method() As Part75DetailsDataTypeAnnualCO2EmissionsMeasuredByPart75Method
        Get
            Return Me.annualCO2EmissionsMeasuredByPart75MethodField
        End Get
        Set(ByVal Value As Part75DetailsDataTypeAnnualCO2EmissionsMeasuredByPart75Method)
            Me.annualCO2EmissionsMeasuredByPart75MethodField = Value
        End Set
    End Property

    Public Property TierMethodologyStartDate() As TierMethodologyStartDate
        Get
            Return Me.tierMethodologyStartDateField
        End Get
        Set(ByVal Value As TierMethodologyStartDate)
            Me.tierMethodologyStartDateField = Value
        End Set
    End Property

    Public Property TierMethodologyEndDate() As TierMethodologyEndDate
        Get
            Return Me.tierMethodologyEndDateField
        End Get
        Set(ByVal Value As TierMethodologyEndDate)
            Me.tierMethodologyEndDateField = Value
        End Set
    End Property

    Public Property Part75HeatInputMethod() As Part75DetailsDataTypePart75HeatInputMethod
        Get
            Return Me.part75HeatInputMethodField
        End Get
        Set(ByVal Value As Part75DetailsDataTypePart75HeatInputMethod)
            Me.part75HeatInputMethodField = Value
        End Set
    End Property

    Public Property PartCO2Method() As Part75DetailsDataTypePartCO2Method
        Get
            Return Me.partCO2MethodField
        End Get
        Set(ByVal Value As Part75DetailsDataTypePartCO2Method)
            Me.partCO2MethodField = Value
        End Set
    End Property

    Public Property AppendixDGMethodDetails() As AppendixDGMethodDetailsDataType
        Get
            Return Me.appendixDGMethodDetailsField
        End Get
        Set(ByVal Value As AppendixDGMethodDetailsDataType)
            Me.appendixDGMethodDetailsField = Value
        End Set
    End Property

    Public Property CEMSDetails() As OperatingHoursDetailsDataType
        Get
            Return Me.cEMSDetailsField
        End Get
        Set(ByVal Value As OperatingHoursDetailsDataType)
            Me.cEMSDetailsField = Value
        End Set
    End Property
End Class
