Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("UnitsCDetails", Namespace:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Partial Public Class UnitsCDetailsDataType
    
    ''' <summary>
    ''' Two XML-serializable data classes describe one reporting unit and its per-fuel tier details
    ''' for a greenhouse gas document. UnitsCDetailsDataType is a root element that holds the unit's
    ''' identification, plant code, CO2 totals, verification and tier details, plus a list of
    ''' TierFuelDetailsDataType entries, one per fuel. Each choice between mutually exclusive child
    ''' elements is stored in a single Object field, and the serializer picks the element name from
    ''' that object's runtime type. TierFuelDetailsDataType adds typed, XmlIgnore views over its two
    ''' choice fields. Code can then read and write one case at a time, while XML passes only
    ''' through Item and Item1.
    ''' </summary>
    Private unitIdentificationField As UnitIdentificationDetailsDataType2

    ''' <summary>
    ''' Holds the unit's single layout detail. The serializer names its element after the
    ''' runtime type, so the value must be Nothing or one of the four types listed on Item.
    ''' </summary>
    Private itemField As Object

    ''' <summary>
    ''' Kept as text even though its element is typed as a schema integer, so this class does no
    ''' numeric conversion or range check on it.
    ''' </summary>
    Private plantCodeField As String

    Private cO2EmissionsGeneratedUsingSorbentInjectionDetailsField As CO2EmissionsGeneratedUsingSorbentInjectionDetailsDataType

    ''' <summary>
    ''' Nothing here means the element is left out when serialized. The same holds for every other
    ''' reference field that the constructor does not assign.
    ''' </summary>
    Private sorbentCO2EmissionsQuantityField As UnitsCDetailsDataTypeSorbentCO2EmissionsQuantity

    Private cO2EmissionsAllBiomassFuelsCombinedField As UnitsCDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined

    Private cO2EmissionsAllFossilFuelsCombinedField As UnitsCDetailsDataTypeCO2EmissionsAllFossilFuelsCombined

    ''' <summary>
    ''' The list is serialized without a wrapper element. Each entry becomes its own TierFuelDetails
    ''' element directly under the unit, in list order.
    ''' </summary>
    Private tierFuelDetailsField As System.Collections.Generic.List(Of TierFuelDetailsDataType)

    Private bioGenicCO2VerificationDetailsField As UnitsCDetailsDataTypeBioGenicCO2VerificationDetails

    Private tier4DetailsField As UnitTier4DetailsDataType

    Private part75DetailsField As Part75DetailsDataType

    ''' <summary>
    ''' Deserialization runs this constructor first. The identification object made here stays in
    ''' place unless the XML carries a UnitIdentification element that replaces it.
    ''' </summary>
    Public Sub New()
        MyBase.New
        ' The identification and the fuel list exist from the start, so error messages and
        ' fuel loops work on a fresh object. Other parts, including Part75Details and the
        ' biomass total, start as Nothing.
        Me.unitIdentificationField = New UnitIdentificationDetailsDataType2
        ' With an empty list, the calculations find no fuels and give zero totals without a
        ' "No fuels" error. Only a list set to Nothing raises that error.
        Me.tierFuelDetailsField = New System.Collections.Generic.List(Of TierFuelDetailsDataType)
    End Sub

    '''<remarks/>
    Public Property UnitIdentification() As UnitIdentificationDetailsDataType2
        Get
            Return Me.unitIdentificationField
        End Get
        Set
            ' Assigning Nothing undoes the constructor's default, and the element then drops out
            ' of serialized output.
            Me.unitIdentificationField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("CommonPipeDetails", GetType(CommonPipeDetailsDataType)),  _
     System.Xml.Serialization.XmlElementAttribute("SmallUnitAggregationDetails", GetType(SmallUnitAggregationDetailsDataType)),  _
     System.Xml.Serialization.XmlElementAttribute("IndividualUnitDetails", GetType(IndividualUnitDetailsDataType)),  _
     System.Xml.Serialization.XmlElementAttribute("CommonStackDetails", GetType(CommonStackDataType)),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property Item() As Object
        Get
            ' This class has no typed views for the four layout cases, so callers must test the
            ' runtime type, for example with TypeOf, before casting.
            Return Me.itemField
        End Get
        Set
            ' If the value's type is not one of the four listed, serialization throws, because the
            ' serializer finds no element name for that type.
            Me.itemField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
    Public Property PlantCode() As String
        Get
            Return Me.plantCodeField
        End Get
        Set
            Me.plantCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CO2EmissionsGeneratedUsingSorbentInjectionDetails() As CO2EmissionsGeneratedUsingSorbentInjectionDetailsDataType
        Get
            Return Me.cO2EmissionsGeneratedUsingSorbentInjectionDetailsField
        End Get
        Set
            Me.cO2EmissionsGeneratedUsingSorbentInjectionDetailsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SorbentCO2EmissionsQuantity() As UnitsCDetailsDataTypeSorbentCO2EmissionsQuantity
        Get
            Return Me.sorbentCO2EmissionsQuantityField
        End Get
        Set
            Me.sorbentCO2EmissionsQuantityField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CO2EmissionsAllBiomassFuelsCombined() As UnitsCDetailsDataTypeCO2EmissionsAllBiomassFuelsCombined
        Get
            Return Me.cO2EmissionsAllBiomassFuelsCombinedField
        End Get
        Set
            Me.cO2EmissionsAllBiomassFuelsCombinedField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CO2EmissionsAllFossilFuelsCombined() As UnitsCDetailsDataTypeCO2EmissionsAllFossilFuelsCombined
        Get
            Return Me.cO2EmissionsAllFossilFuelsCombinedField
        End Get
        Set
            Me.cO2EmissionsAllFossilFuelsCombinedField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("TierFuelDetails")>  _
    Public Property TierFuelDetails() As System.Collections.Generic.List(Of TierFuelDetailsDataType)
        Get
            Return Me.tierFuelDetailsField
        End Get
        Set
            ' Assigning Nothing gives the same XML as an empty list, meaning no TierFuelDetails
            ' elements. Code that loops over the list must then check for Nothing first.
            Me.tierFuelDetailsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BioGenicCO2VerificationDetails() As UnitsCDetailsDataTypeBioGenicCO2VerificationDetails
        Get
            Return Me.bioGenicCO2VerificationDetailsField
        End Get
        Set
            Me.bioGenicCO2VerificationDetailsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Tier4Details() As UnitTier4DetailsDataType
        Get
            Return Me.tier4DetailsField
        End Get
        Set
            Me.tier4DetailsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Part75Details() As Part75DetailsDataType
        Get
            Return Me.part75DetailsField
        End Get
        Set
            Me.part75DetailsField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("TierFuelDetails", Namespace:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Partial Public Class TierFuelDetailsDataType

    ''' <summary>
    ''' Free text. Nothing in this class checks that it is unique across a unit's fuel list, so
    ''' duplicates serialize as given.
    ''' </summary>
    Private fuelInputsIdField As String

    ''' <summary>
    ''' Kept apart from the fuel identity choice, so it can be set whether itemField holds a
    ''' FuelType, a BlendFuelName or an OtherFuelName.
    ''' </summary>
    Private otherBlendFuelTypeField As TierFuelDetailsDataTypeOtherBlendFuelType

    ''' <summary>
    ''' Holds the fuel's identity: one of FuelType, BlendFuelName or OtherFuelName, chosen by
    ''' runtime type.
    ''' </summary>
    Private itemField As Object

    ''' <summary>
    ''' Holds the fuel's single tier detail: Tier1 to Tier4 or Part75. The unit calculations
    ''' read only the Part75 case.
    ''' </summary>
    Private item1Field As Object

    '''<remarks/>
    Public Property FuelInputsId() As String
        Get
            Return Me.fuelInputsIdField
        End Get
        Set
            Me.fuelInputsIdField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("FuelType", GetType(TierFuelDetailsDataTypeFuelType)),  _
     System.Xml.Serialization.XmlElementAttribute("BlendFuelName", GetType(TierFuelDetailsDataTypeBlendFuelName)),  _
     System.Xml.Serialization.XmlElementAttribute("OtherFuelName", GetType(TierFuelDetailsDataTypeOtherFuelName)),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            ' All four properties share itemField, so writing through any of the three typed views
            ' below also changes what this returns.
            Me.itemField = value
        End Set
    End Property

    ''' <summary>
    ''' These typed views over itemField are excluded from serialization, so the choice is
    ''' written once through Item. Each getter returns Nothing when another type is held.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BlendFuelName() As TierFuelDetailsDataTypeBlendFuelName
        Get
            ' TypeOf is false for Nothing, so an unset choice also gives Nothing here. For
            ' example, when itemField holds an OtherFuelName, BlendFuelName returns Nothing while
            ' OtherFuelName returns that object.
            Return If(TypeOf (Me.itemField) Is TierFuelDetailsDataTypeBlendFuelName,
                DirectCast(Me.itemField, TierFuelDetailsDataTypeBlendFuelName), Nothing)
        End Get
        Set(value As TierFuelDetailsDataTypeBlendFuelName)
            ' Assigning Nothing clears itemField whatever it held. Setting BlendFuelName to
            ' Nothing therefore also removes a FuelType or an OtherFuelName.
            Me.itemField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property FuelType() As TierFuelDetailsDataTypeFuelType
        Get
            Return If(TypeOf (Me.itemField) Is TierFuelDetailsDataTypeFuelType,
                DirectCast(Me.itemField, TierFuelDetailsDataTypeFuelType), Nothing)
        End Get
        Set(value As TierFuelDetailsDataTypeFuelType)
            ' Assigning a value drops any BlendFuelName or OtherFuelName held before.
            ' FuelType_NotNothing_ is the call that keeps a FuelType already present.
            Me.itemField = value
        End Set
    End Property

    ''' <summary>
    ''' A BlendFuelName or OtherFuelName already held is replaced by a new empty FuelType, and
    ''' that name is lost. An existing FuelType is returned unchanged.
    ''' </summary>
    Public Function FuelType_NotNothing_() As TierFuelDetailsDataTypeFuelType
        ' TypeOf is also false when itemField is Nothing, so an empty choice is filled the same
        ' way. After this call, FuelType does not return Nothing until itemField is reassigned.
        If Not TypeOf (Me.itemField) Is TierFuelDetailsDataTypeFuelType Then
            Me.itemField = New TierFuelDetailsDataTypeFuelType
        End If
        ' The cast cannot fail here, because the branch above has ensured that itemField holds a
        ' FuelType.
        Return DirectCast(Me.itemField, TierFuelDetailsDataTypeFuelType)
    End Function

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property OtherFuelName() As TierFuelDetailsDataTypeOtherFuelName
        Get
            Return If(TypeOf (Me.itemField) Is TierFuelDetailsDataTypeOtherFuelName,
                DirectCast(Me.itemField, TierFuelDetailsDataTypeOtherFuelName), Nothing)
        End Get
        Set(value As TierFuelDetailsDataTypeOtherFuelName)
            ' Like the other identity setters, this drops any FuelType or BlendFuelName held
            ' before.
            Me.itemField = value
        End Set
    End Property

    '''<remarks/>
    Public Property OtherBlendFuelType() As TierFuelDetailsDataTypeOtherBlendFuelType
        Get
            Return Me.otherBlendFuelTypeField
        End Get
        Set
            Me.otherBlendFuelTypeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Tier1FuelDetails", GetType(Tier1FuelDetailsDataType)),  _
     System.Xml.Serialization.XmlElementAttribute("Tier4FuelDetails", GetType(Tier4FuelDetailsDataType)),  _
     System.Xml.Serialization.XmlElementAttribute("Part75FuelDetails", GetType(Part75EmissionsDetailsNodeDataType)),  _
     System.Xml.Serialization.XmlElementAttribute("Tier3FuelDetails", GetType(Tier3FuelDetailsDataType)),  _
     System.Xml.Serialization.XmlElementAttribute("Tier2FuelDetails", GetType(Tier2FuelDetailsDataType)),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property Item1() As Object
        Get
            ' Five cases share this one field. An object whose type is not among the five listed
            ' makes serialization throw, and callers who skip the typed views must test the
            ' runtime type themselves.
            Return Me.item1Field
        End Get
        Set
            Me.item1Field = value
        End Set
    End Property

    ''' <summary>
    ''' Setting any of these tier views replaces the tier detail held before.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Tier1FuelDetails() As Tier1FuelDetailsDataType
        Get
            ' Example: after Part75FuelDetails is set, this returns Nothing. Setting this property
            ' then makes Part75FuelDetails return Nothing, since both read and write item1Field.
            Return If(TypeOf (Me.item1Field) Is Tier1FuelDetailsDataType,
                DirectCast(Me.item1Field, Tier1FuelDetailsDataType), Nothing)
        End Get
        Set(value As Tier1FuelDetailsDataType)
            ' Assigning Nothing clears the tier choice whatever case it held, so the fuel then has
            ' no tier element in the XML.
            Me.item1Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Tier2FuelDetails() As Tier2FuelDetailsDataType
        Get
            Return If(TypeOf (Me.item1Field) Is Tier2FuelDetailsDataType,
                DirectCast(Me.item1Field, Tier2FuelDetailsDataType), Nothing)
        End Get
        Set(value As Tier2FuelDetailsDataType)
            Me.item1Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Tier3FuelDetails() As Tier3FuelDetailsDataType
        Get
            Return If(TypeOf (Me.item1Field) Is Tier3FuelDetailsDataType,
                DirectCast(Me.item1Field, Tier3FuelDetailsDataType), Nothing)
        End Get
        Set(value As Tier3FuelDetailsDataType)
            Me.item1Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Tier4FuelDetails() As Tier4FuelDetailsDataType
        Get
            Return If(TypeOf (Me.item1Field) Is Tier4FuelDetailsDataType,
                DirectCast(Me.item1Field, Tier4FuelDetailsDataType), Nothing)
        End Get
        Set(value As Tier4FuelDetailsDataType)
            ' No tier setter looks at the fuel's identity in itemField, so any tier case can be
            ' paired with any fuel identity.
            Me.item1Field = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for a fuel that holds a Tier1 to Tier4 detail, and the unit calculations
    ''' use the result without checking it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Part75FuelDetails() As Part75EmissionsDetailsNodeDataType
        Get
            ' TypeOf also fails when item1Field is Nothing, so a fuel with no tier detail at all
            ' gives Nothing here too.
            Return If(TypeOf (Me.item1Field) Is Part75EmissionsDetailsNodeDataType,
                DirectCast(Me.item1Field, Part75EmissionsDetailsNodeDataType), Nothing)
        End Get
        Set(value As Part75EmissionsDetailsNodeDataType)
            Me.item1Field = value
        End Set
    End Property
End Class
