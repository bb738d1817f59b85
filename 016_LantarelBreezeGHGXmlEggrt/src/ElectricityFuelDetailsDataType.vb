' Models one fuel entry for the ghg namespace together with screen-side working values. Every
' property ending in an underscore is marked XmlIgnore, so it exists only in memory. These
' properties hold inputs and results as strings, with defaults for the tons divisor, the CH4 and
' N2O multipliers and the calculate-CH4-and-N2O switch. The serialized elements are paired with
' read-only Specified properties that the XmlSerializer consults, so a blank fuel type, an empty
' name, non-numeric heat input or an uncalculated CO2-equivalent is left out of the output.
' FuelType and the two CO2-equivalent holders start as new instances, so callers can set their
' values without creating them first.
Imports Lantarel.Common.General

<System.SerializableAttribute(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class ElectricityFuelDetailsDataType

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property IsBiogenicFuel_() As Boolean
        Get
            Return mIsBiogenicFuel
        End Get
        Set(ByVal value As Boolean)
            mIsBiogenicFuel = value
        End Set
    End Property
    Private mIsBiogenicFuel As Boolean

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75FuelCode_() As String
        Get
            Return mP75FuelCode
        End Get
        Set(ByVal value As String)
            mP75FuelCode = value
        End Set
    End Property
    Private mP75FuelCode As String

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75AnnualCO2Tons_() As String
        Get
            Return mP75AnnualCO2Tons
        End Get
        Set(ByVal value As String)
            mP75AnnualCO2Tons = value
        End Set
    End Property
    Private mP75AnnualCO2Tons As String

    ''' <summary>
    ''' Stored as text. Whatever divides by it must parse it first, and a caller may replace the
    ''' default with any string, including a non-numeric one.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIShortToMetricTonsDivisor_() As String
        Get
            Return mUIShortToMetricTonsDivisor
        End Get
        Set(ByVal value As String)
            mUIShortToMetricTonsDivisor = value
        End Set
    End Property
    Private mUIShortToMetricTonsDivisor As String = "1.1023"

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIAnnualCO2MetricTons_() As String
        Get
            Return mUIAnnualCO2MetricTons
        End Get
        Set(ByVal value As String)
            mUIAnnualCO2MetricTons = value
        End Set
    End Property
    Private mUIAnnualCO2MetricTons As String

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UICalculateCH4AndN2O_() As Boolean
        Get
            Return mUICalculateCH4AndN2O
        End Get
        Set(ByVal value As Boolean)
            mUICalculateCH4AndN2O = value
        End Set
    End Property
    ''' <summary>
    ''' Starts True, so a new entry is set up to have CH4 and N2O worked out unless a caller turns
    ''' it off.
    ''' </summary>
    Private mUICalculateCH4AndN2O As Boolean = True

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UICH4EmissionFactor_() As String
        Get
            Return mUICH4EmissionFactor
        End Get
        Set(ByVal value As String)
            mUICH4EmissionFactor = value
        End Set
    End Property
    Private mUICH4EmissionFactor As String

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UICH4AnnualTons_() As String
        Get
            Return mUICH4AnnualTons
        End Get
        Set(ByVal value As String)
            mUICH4AnnualTons = value
        End Set
    End Property
    Private mUICH4AnnualTons As String

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UICH4toCO2eMultiplier_() As String
        Get
            Return mUICH4toCO2eMultiplier
        End Get
        Set(ByVal value As String)
            mUICH4toCO2eMultiplier = value
        End Set
    End Property
    ''' <summary>
    ''' The default is the text of DefaultGlobalWarmingPotentials.CH4, taken when the object is
    ''' built. Later UI edits change only this string and never that shared value.
    ''' </summary>
    Private mUICH4toCO2eMultiplier As String = DefaultGlobalWarmingPotentials.CH4.ToString

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIN2OEmissionFactor_() As String
        Get
            Return mUIN2OEmissionFactor
        End Get
        Set(ByVal value As String)
            mUIN2OEmissionFactor = value
        End Set
    End Property
    Private mUIN2OEmissionFactor As String

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIN2OAnnualTons_() As String
        Get
            Return mUIN2OAnnualTons
        End Get
        Set(ByVal value As String)
            mUIN2OAnnualTons = value
        End Set
    End Property
    Private mUIN2OAnnualTons As String

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIN2OtoCO2eMultiplier_() As String
        Get
            Return mUIN2OtoCO2eMultiplier
        End Get
        Set(ByVal value As String)
            mUIN2OtoCO2eMultiplier = value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as the CH4 multiplier: a string snapshot of DefaultGlobalWarmingPotentials.N2O
    ''' made at construction.
    ''' </summary>
    Private mUIN2OtoCO2eMultiplier As String = DefaultGlobalWarmingPotentials.N2O.ToString

    Public Property FuelType() As ElectricityFuelDetailsDataTypeFuelType
        Get
            Return Me.fuelTypeField
        End Get
        Set(ByVal value As ElectricityFuelDetailsDataTypeFuelType)
            Me.fuelTypeField = value
        End Set
    End Property
    ''' <summary>
    ''' Created eagerly so FuelType.Value can be set at once. FuelTypeSpecified still hides the
    ''' element until that value is something other than blank.
    ''' </summary>
    Private fuelTypeField As ElectricityFuelDetailsDataTypeFuelType = New ElectricityFuelDetailsDataTypeFuelType

    ''' <summary>
    ''' If the Fuel Type is blank, this should always be zero length.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FuelTypeSpecified() As Boolean
        Get
            ' Computed on every read. The setter discards what it is given, so a Specified value
            ' read from XML never overrides this check. A Nothing FuelType and a blank one both
            ' mean no element.
            If Me.FuelType Is Nothing OrElse Me.FuelType.Value = SPCFuelList.blank Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property OtherFuelName() As ElectricityFuelDetailsDataTypeOtherFuelName
        Get
            Return Me.otherFuelNameField
        End Get
        Set(ByVal value As ElectricityFuelDetailsDataTypeOtherFuelName)
            Me.otherFuelNameField = value
        End Set
    End Property
    Private otherFuelNameField As ElectricityFuelDetailsDataTypeOtherFuelName

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property OtherFuelNameSpecified() As Boolean
        Get
            ' Only Nothing and the empty string count as missing, so a name made of spaces is
            ' still written.
            If Me.OtherFuelName Is Nothing OrElse String.IsNullOrEmpty(Me.OtherFuelName.Value) Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property BlendFuelName() As ElectricityFuelDetailsDataTypeBlendFuelName
        Get
            Return Me.blendFuelNameField
        End Get
        Set(ByVal value As ElectricityFuelDetailsDataTypeBlendFuelName)
            Me.blendFuelNameField = value
        End Set
    End Property
    Private blendFuelNameField As ElectricityFuelDetailsDataTypeBlendFuelName

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property BlendFuelNameSpecified() As Boolean
        Get
            ' Same test as OtherFuelNameSpecified, applied to the blend fuel name.
            If Me.BlendFuelName Is Nothing OrElse String.IsNullOrEmpty(Me.BlendFuelName.Value) Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property OtherBlendFuelType() As ElectricityFuelDetailsDataTypeOtherBlendFuelType
        Get
            Return Me.otherBlendFuelTypeField
        End Get
        Set(ByVal value As ElectricityFuelDetailsDataTypeOtherBlendFuelType)
            Me.otherBlendFuelTypeField = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Nothing, and no Specified companion gates it.
    ''' </summary>
    Private otherBlendFuelTypeField As ElectricityFuelDetailsDataTypeOtherBlendFuelType

    Public Property TotalHeatCombustionInput() As String
        Get
            Return Me.totalHeatCombustionInputField
        End Get
        Set(ByVal value As String)
            Me.totalHeatCombustionInputField = value
        End Set
    End Property
    ''' <summary>
    ''' Kept as raw text so whatever was entered can be held, even when it is not a valid number.
    ''' </summary>
    Private totalHeatCombustionInputField As String

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property TotalHeatCombustionInputSpecified() As Boolean
        Get
            ' Written only when the text is numeric. "12.5" is written, while Nothing, "" and
            ' "n/a" are left out. OrElse stops at the first test, so IsNumeric is reached only for
            ' non-empty text.
            If String.IsNullOrEmpty(Me.totalHeatCombustionInputField) OrElse (Not IsNumeric(totalHeatCombustionInputField)) Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property CH4EmissionsCO2Equivalent() As ElectricityFuelDetailsDataTypeCH4EmissionsCO2Equivalent
        Get
            Return Me.cH4EmissionsCO2EquivalentField
        End Get
        Set(ByVal value As ElectricityFuelDetailsDataTypeCH4EmissionsCO2Equivalent)
            Me.cH4EmissionsCO2EquivalentField = value
        End Set
    End Property
    ''' <summary>
    ''' Created eagerly, so the Nothing test in CH4EmissionsCO2EquivalentSpecified matters only
    ''' after a caller assigns Nothing.
    ''' </summary>
    Private cH4EmissionsCO2EquivalentField As ElectricityFuelDetailsDataTypeCH4EmissionsCO2Equivalent = New ElectricityFuelDetailsDataTypeCH4EmissionsCO2Equivalent

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property CH4EmissionsCO2EquivalentSpecified() As Boolean
        Get
            '' the design here is the element is only written when CH4 and N2O are calculated.
            If CH4EmissionsCO2Equivalent Is Nothing OrElse (Not Me.CH4EmissionsCO2Equivalent.CalculatedValue_.HasValue) Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property N2OEmissionsCO2Equivalent() As ElectricityFuelDetailsDataTypeN2OEmissionsCO2Equivalent
        Get
            Return Me.n2OEmissionsCO2EquivalentField
        End Get
        Set(ByVal value As ElectricityFuelDetailsDataTypeN2OEmissionsCO2Equivalent)
            Me.n2OEmissionsCO2EquivalentField = value
        End Set
    End Property
    ''' <summary>
    ''' Mirrors the CH4 holder: it is built with the object and written only once its
    ''' CalculatedValue_ holds a number.
    ''' </summary>
    Private n2OEmissionsCO2EquivalentField As ElectricityFuelDetailsDataTypeN2OEmissionsCO2Equivalent = New ElectricityFuelDetailsDataTypeN2OEmissionsCO2Equivalent

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property N2OEmissionsCO2EquivalentSpecified() As Boolean
        Get
            '' the design here is the element is only written when CH4 and N2O are calculated.
            If N2OEmissionsCO2Equivalent Is Nothing OrElse (Not Me.N2OEmissionsCO2Equivalent.CalculatedValue_.HasValue) Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

End Class
