' Defines XmlSerializer-mapped classes for pieces of a greenhouse-gas report: a sub-part
' container, gas name and quantity details, unit identification, common-pipe, common-stack and
' individual-unit heat-input details, measurement details, and small wrappers that hold an enum,
' string or date as element text. Capacity and quantity elements inherit a measurement or
' calculated-details base and add a unit-of-measure attribute on top. Optional enum members are
' paired with an XSpecified property whose getter returns True only when the value differs from
' the enum's blank member. XmlSerializer uses that property to decide whether to write the element
' or attribute, and setting it has no effect. Some constructors pre-create child wrappers, so
' those elements exist by default, while other children stay Nothing and are omitted until
' assigned.
#Region "common"

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization


''' <summary>
''' Wraps a Part75BiogenicEmissionsIndicatorList value as element text. With no Specified companion,
''' the current member, whatever it is, is always written once the wrapper exists.
''' </summary>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilitySiteAllDetailsPart75BiogenicEmissionsIndicator
    Inherits System.Object

    Private valueField As Part75BiogenicEmissionsIndicatorList

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Part75BiogenicEmissionsIndicatorList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Part75BiogenicEmissionsIndicatorList)
            Me.valueField = value
        End Set
    End Property
End Class


''' <summary>
''' Same text-wrapper pattern over IndicatorDataType. Unlike the UseIvtIndicator properties below,
''' nothing here suppresses IndicatorDataType.blank, so that member would be written like any other.
''' </summary>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilitySiteAllDetailsPlantCodeIndicator
    Inherits System.Object

    Private valueField As IndicatorDataType

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As IndicatorDataType
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 Global.System.Xml.Serialization.XmlRootAttribute("SubPartInformation", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class SubPartInfoDataType

    ''' <summary>
    ''' Neither sub-part object is created up front, so each stays Nothing, and is left out of the
    ''' XML, until a caller assigns one. The class's XmlRoot names the document element
    ''' SubPartInformation when an instance is serialized on its own.
    ''' </summary>
    Private subPartCField As CUnitDataType

    Private subPartDField As DUnitDataType

    '''<remarks/>
    Public Property SubPartC() As CUnitDataType
        Get
            Return Me.subPartCField
        End Get
        Set(ByVal value As CUnitDataType)
            Me.subPartCField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SubPartD() As DUnitDataType
        Get
            Return Me.subPartDField
        End Get
        Set(ByVal value As DUnitDataType)
            Me.subPartDField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
Global.System.Xml.Serialization.XmlRootAttribute("GHGasInfoDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class GHGasInfoDetailsDataType

    ''' <summary>
    ''' The XmlRoot on this class makes GHGasInfoDetails the element name when it is serialized
    ''' standalone.
    ''' </summary>
    Private gHGasNameField As GHGasInfoDetailsDataTypeGHGasName

    Private otherGHGasNameField As GHGasInfoDetailsDataTypeOtherGHGasName

    ''' <summary>
    ''' This field is an enum, not a wrapper. Whether it is written is decided by
    ''' OtherGasGHGGroupSpecified, not by being Nothing.
    ''' </summary>
    Private otherGasGHGGroupField As OtherGasGHGGroupList

    Private gHGasQuantityField As GHGasInfoDetailsDataTypeGHGasQuantity

    ''' <summary>
    ''' Only the gas-name and quantity wrappers are created. A new instance therefore writes
    ''' GHGasName and GHGasQuantity, but omits OtherGHGasName until it is assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.gHGasNameField = New GHGasInfoDetailsDataTypeGHGasName()
        Me.gHGasQuantityField = New GHGasInfoDetailsDataTypeGHGasQuantity()
    End Sub

    '''<remarks/>
    Public Property GHGasName() As GHGasInfoDetailsDataTypeGHGasName
        Get
            Return Me.gHGasNameField
        End Get
        Set(ByVal value As GHGasInfoDetailsDataTypeGHGasName)
            Me.gHGasNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property OtherGHGasName() As GHGasInfoDetailsDataTypeOtherGHGasName
        Get
            Return Me.otherGHGasNameField
        End Get
        Set(ByVal value As GHGasInfoDetailsDataTypeOtherGHGasName)
            Me.otherGHGasNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property OtherGasGHGGroup() As OtherGasGHGGroupList
        Get
            Return Me.otherGasGHGGroupField
        End Get
        Set(ByVal value As OtherGasGHGGroupList)
            Me.otherGasGHGGroupField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property OtherGasGHGGroupSpecified() As Boolean
        Get
            ' The result is derived from the stored value rather than kept as a flag. For example,
            ' with OtherGasGHGGroup set to OtherGasGHGGroupList.blank this returns False and no
            ' OtherGasGHGGroup element is written; any other member returns True. The empty setter
            ' discards the True that XmlSerializer assigns while reading, so the read value alone
            ' decides.
            Return Not Me.otherGasGHGGroupField = OtherGasGHGGroupList.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '''<remarks/>
    Public Property GHGasQuantity() As GHGasInfoDetailsDataTypeGHGasQuantity
        Get
            Return Me.gHGasQuantityField
        End Get
        Set(ByVal value As GHGasInfoDetailsDataTypeGHGasQuantity)
            Me.gHGasQuantityField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class GHGasInfoDetailsDataTypeGHGasName

    Private valueField As GHGasNameList

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As GHGasNameList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As GHGasNameList)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class GHGasInfoDetailsDataTypeOtherGHGasName

    Private valueField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class GHGasInfoDetailsDataTypeGHGasQuantity
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Written as a massUOM attribute on the quantity element, next to whatever
    ''' CalculatedDetailsDataType contributes.
    ''' </summary>
    Private massUOMField As massUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' The enum is named by its full Global path because, inside this class, the bare name
            ' massUOM binds to the property of that name, not the enum type. For example,
            ' massUOM.blank is omitted from output, and any other unit is written.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitIdentificationDetailsDataType2
    Inherits SubpartCUnitIdentificationDetailsDataType

    ''' <summary>
    ''' Extra element written after the inherited UnitName, UnitDescription and UnitType. A Nothing
    ''' value omits it.
    ''' </summary>
    Private otherUnitNameField As String

    '''<remarks/>
    Public Property OtherUnitName() As String
        Get
            Return Me.otherUnitNameField
        End Get
        Set(ByVal value As String)
            Me.otherUnitNameField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlIncludeAttribute(GetType(UnitIdentificationDetailsDataType2)), _
  System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class SubpartCUnitIdentificationDetailsDataType

    ''' <summary>
    ''' XmlInclude on this class lets a UnitIdentificationDetailsDataType2 stored in a member of
    ''' this base type serialize with an xsi:type marker and deserialize back as the derived class.
    ''' </summary>
    Private unitNameField As String

    Private unitDescriptionField As String

    Private unitTypeField As SubpartCUnitIdentificationDetailsDataTypeUnitType

    ''' <summary>
    ''' Only the UnitType wrapper is pre-created. UnitName and UnitDescription are plain strings
    ''' that stay Nothing, and are not written, until set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.unitTypeField = New SubpartCUnitIdentificationDetailsDataTypeUnitType()
    End Sub

    '''<remarks/>
    Public Property UnitName() As String
        Get
            Return Me.unitNameField
        End Get
        Set(ByVal value As String)
            Me.unitNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property UnitDescription() As String
        Get
            Return Me.unitDescriptionField
        End Get
        Set(ByVal value As String)
            Me.unitDescriptionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property UnitType() As SubpartCUnitIdentificationDetailsDataTypeUnitType
        Get
            Return Me.unitTypeField
        End Get
        Set(ByVal value As SubpartCUnitIdentificationDetailsDataTypeUnitType)
            Me.unitTypeField = value
        End Set
    End Property

End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class SubpartCUnitIdentificationDetailsDataTypeUnitType

    Private valueField As SubpartCUnitType

    Public Sub New()
        MyBase.New()
        ' Value starts as a freshly constructed SubpartCUnitType, so the wrapper's text is defined
        ' from construction on.
        Me.valueField = New SubpartCUnitType()
    End Sub

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As SubpartCUnitType
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As SubpartCUnitType)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CommonPipeDetailsDataType

    ''' <summary>
    ''' The indicator is a plain enum field whose output is governed by UseIvtIndicatorSpecified.
    ''' The capacity wrapper below is not created by any constructor, so it is omitted until
    ''' assigned.
    ''' </summary>
    Private useIvtIndicatorField As IndicatorDataType

    Private highestMaxRatedHeatInputCapacityField As CommonPipeDetailsDataTypeHighestMaxRatedHeatInputCapacity

    '''<remarks/>
    Public Property UseIvtIndicator() As IndicatorDataType
        Get
            Return Me.useIvtIndicatorField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.useIvtIndicatorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property UseIvtIndicatorSpecified() As Boolean
        Get
            ' EditorBrowsable(Never) hides this from IntelliSense, but XmlSerializer still reads
            ' it. A UseIvtIndicator equal to IndicatorDataType.blank suppresses the element, and
            ' any other member writes it.
            Return Not Me.useIvtIndicatorField = IndicatorDataType.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '''<remarks/>
    Public Property HighestMaxRatedHeatInputCapacity() As CommonPipeDetailsDataTypeHighestMaxRatedHeatInputCapacity
        Get
            Return Me.highestMaxRatedHeatInputCapacityField
        End Get
        Set(ByVal value As CommonPipeDetailsDataTypeHighestMaxRatedHeatInputCapacity)
            Me.highestMaxRatedHeatInputCapacityField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CommonPipeDetailsDataTypeHighestMaxRatedHeatInputCapacity
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as a heatUOM attribute on top of the MeasurementDetailsDataType elements this class
    ''' inherits.
    ''' </summary>
    Private heatUOMField As heatUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property heatUOM() As heatUOM
        Get
            Return Me.heatUOMField
        End Get
        Set(ByVal value As heatUOM)
            Me.heatUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property heatUOMSpecified() As Boolean
        Get
            ' As with massUOM, the Global path is needed because the property named heatUOM hides
            ' the enum's bare name within this class.
            Return Not Me.heatUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.heatUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 XmlInclude(GetType(ComplexMeasurementDetailsDataType))> _
<XmlRoot("MeasurementDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", [IsNullable]:=False)> _
Public Class MeasurementDetailsDataType

    ''' <summary>
    ''' XmlInclude lets ComplexMeasurementDetailsDataType instances pass through members typed as
    ''' this base class. XmlRoot names the element MeasurementDetails when this type is the document
    ''' root. MeasureValue is kept as text, so no number parsing or range check happens here.
    ''' </summary>
    Private measureValueField As String

    Private isSubstitutedIndicatorField As IndicatorDataType

    ''' <summary>
    ''' Declared with schema type integer but stored as a string. This class performs no conversion
    ''' or check, so whatever text is held is what gets written.
    ''' </summary>
    Private numberofTimesSubstitutedField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property MeasureValue() As String
        Get
            Return Me.measureValueField
        End Get
        Set(ByVal value As String)
            Me.measureValueField = value
        End Set
    End Property

    '''<remarks/>
    Public Property IsSubstitutedIndicator() As IndicatorDataType
        Get
            Return Me.isSubstitutedIndicatorField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.isSubstitutedIndicatorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property IsSubstitutedIndicatorSpecified() As Boolean
        Get
            ' A value of IndicatorDataType.blank omits IsSubstitutedIndicator from the XML, and
            ' every other member writes it. The empty setter ignores what XmlSerializer assigns on
            ' read.
            Return Not Me.isSubstitutedIndicatorField = IndicatorDataType.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property NumberofTimesSubstituted() As String
        Get
            Return Me.numberofTimesSubstitutedField
        End Get
        Set(ByVal value As String)
            Me.numberofTimesSubstitutedField = value
        End Set
    End Property

End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class ComplexMeasurementDetailsDataType
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' This class adds missing-data details after the inherited measurement elements. Only
    ''' MassDeterminedUsingmissData and MissingDataMethod have Specified companions.
    ''' </summary>
    Private massDeterminedUsingmissDataField As String

    ''' <summary>
    ''' The two free-text reason and method strings have no Specified property. They are omitted
    ''' only while Nothing, so an empty string still produces an empty element.
    ''' </summary>
    Private reasonMissingDataUsedField As String

    Private missingDataMethodField As MissingDataMethodList

    Private otherMissingDataMethodField As String

    '''<remarks/>
    Public Property MassDeterminedUsingmissData() As String
        Get
            Return Me.massDeterminedUsingmissDataField
        End Get
        Set(ByVal value As String)
            Me.massDeterminedUsingmissDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MassDeterminedUsingmissDataSpecified() As Boolean
        Get
            ' Requires text that is both non-empty and numeric. For example, "12.5" is written,
            ' while Nothing, "" or "n/a" leave the element out. IsNumeric follows current-culture
            ' rules, so a decimal separator the culture rejects also suppresses the element.
            Return Not String.IsNullOrEmpty(Me.massDeterminedUsingmissDataField) AndAlso IsNumeric(Me.massDeterminedUsingmissDataField)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '''<remarks/>
    Public Property ReasonMissingDataUsed() As String
        Get
            Return Me.reasonMissingDataUsedField
        End Get
        Set(ByVal value As String)
            Me.reasonMissingDataUsedField = value
        End Set
    End Property

    '''<remarks/>
    Public Property MissingDataMethod() As MissingDataMethodList
        Get
            Return Me.missingDataMethodField
        End Get
        Set(ByVal value As MissingDataMethodList)
            Me.missingDataMethodField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MissingDataMethodSpecified() As Boolean
        Get
            ' A value of MissingDataMethodList.blank keeps MissingDataMethod out of the output.
            ' Any other member is written, and the empty setter ignores the serializer.
            Return Not Me.missingDataMethodField = MissingDataMethodList.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '''<remarks/>
    Public Property OtherMissingDataMethod() As String
        Get
            Return Me.otherMissingDataMethodField
        End Get
        Set(ByVal value As String)
            Me.otherMissingDataMethodField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CommonStackDataType

    ''' <summary>
    ''' The stack indicator follows the same blank-suppression rule as in CommonPipeDetailsDataType.
    ''' The two wrapper fields below start as Nothing and are omitted until assigned.
    ''' </summary>
    Private useIvtIndicatorField As IndicatorDataType

    Private numberofUnitsField As CommonStackDataTypeNumberofUnits

    Private combinedMaxRatedHeatInputCapacityField As CommonStackDataTypeCombinedMaxRatedHeatInputCapacity

    '''<remarks/>
    Public Property UseIvtIndicator() As IndicatorDataType
        Get
            Return Me.useIvtIndicatorField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.useIvtIndicatorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property UseIvtIndicatorSpecified() As Boolean
        Get
            Return Not Me.useIvtIndicatorField = IndicatorDataType.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '''<remarks/>
    Public Property NumberofUnits() As CommonStackDataTypeNumberofUnits
        Get
            Return Me.numberofUnitsField
        End Get
        Set(ByVal value As CommonStackDataTypeNumberofUnits)
            Me.numberofUnitsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CombinedMaxRatedHeatInputCapacity() As CommonStackDataTypeCombinedMaxRatedHeatInputCapacity
        Get
            Return Me.combinedMaxRatedHeatInputCapacityField
        End Get
        Set(ByVal value As CommonStackDataTypeCombinedMaxRatedHeatInputCapacity)
            Me.combinedMaxRatedHeatInputCapacityField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CommonStackDataTypeNumberofUnits

    ''' <summary>
    ''' XmlText with DataType integer over a string property. The stored text is emitted as is, so
    ''' the caller supplies the integer form.
    ''' </summary>
    Private valueField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="integer")> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CommonStackDataTypeCombinedMaxRatedHeatInputCapacity
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' This second capacity wrapper has the same shape as the common-pipe one: inherited
    ''' measurement elements plus an optional heatUOM attribute.
    ''' </summary>
    Private heatUOMField As heatUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property heatUOM() As heatUOM
        Get
            Return Me.heatUOMField
        End Get
        Set(ByVal value As heatUOM)
            Me.heatUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property heatUOMSpecified() As Boolean
        Get
            ' Full Global path for the same name-hiding reason as the other heatUOM properties. A
            ' value of heatUOM.blank drops the attribute.
            Return Not Me.heatUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.heatUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class IndividualUnitDetailsDataType

    ''' <summary>
    ''' Same indicator pattern as the pipe and stack types. Here the capacity element uses its own
    ''' wrapper, which has a different unit enumeration.
    ''' </summary>
    Private useIvtIndicatorField As IndicatorDataType

    Private maxRatedheatInputCapacityField As IndividualUnitDetailsDataTypeMaxRatedheatInputCapacity

    '''<remarks/>
    Public Property UseIvtIndicator() As IndicatorDataType
        Get
            Return Me.useIvtIndicatorField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.useIvtIndicatorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property UseIvtIndicatorSpecified() As Boolean
        Get
            Return Not Me.useIvtIndicatorField = IndicatorDataType.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '''<remarks/>
    Public Property MaxRatedheatInputCapacity() As IndividualUnitDetailsDataTypeMaxRatedheatInputCapacity
        Get
            Return Me.maxRatedheatInputCapacityField
        End Get
        Set(ByVal value As IndividualUnitDetailsDataTypeMaxRatedheatInputCapacity)
            Me.maxRatedheatInputCapacityField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class IndividualUnitDetailsDataTypeMaxRatedheatInputCapacity
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Typed heatUOM2 rather than heatUOM, so this capacity draws its unit from a different
    ''' enumeration than the common-pipe and common-stack capacities.
    ''' </summary>
    Private heatUOMField As heatUOM2

    ''' <summary>
    ''' Second attribute, with no Specified companion. XmlSerializer omits a Nothing string
    ''' attribute, so otherheatUOM appears only once assigned.
    ''' </summary>
    Private otherheatUOMField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property heatUOM() As heatUOM2
        Get
            Return Me.heatUOMField
        End Get
        Set(ByVal value As heatUOM2)
            Me.heatUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property heatUOMSpecified() As Boolean
        Get
            ' No Global qualification is needed here: the enum is heatUOM2 while the property is
            ' heatUOM, so the names do not clash.
            Return Not Me.heatUOMField = heatUOM2.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property otherheatUOM() As String
        Get
            Return Me.otherheatUOMField
        End Get
        Set(ByVal value As String)
            Me.otherheatUOMField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Part75DetailsDataTypeAnnualCO2EmissionsMeasuredByPart75Method
    Inherits CalculatedDetailsDataType

    ''' <summary>
    ''' Adds a massUOM attribute to the calculated-details members inherited from the base class.
    ''' </summary>
    Private massUOMField As massUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
     EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Hidden from IntelliSense but still used by XmlSerializer. A value of massUOM.blank
            ' suppresses the attribute, and the Global path avoids the clash with the property
            ' name.
            Return Not Me.massUOMField = Global.Lantarel.BreezeGHG.XmlEggrt.massUOM.blank
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 XmlRoot([Namespace]:="http://www.ccdsupport.com/schema/ghg", [IsNullable]:=False)> _
Public Class TierMethodologyStartDate

    ''' <summary>
    ''' DataType date makes XmlSerializer write only the calendar date and drop any time of day.
    ''' With no ElementName in XmlRoot, a standalone instance uses the class name as its element
    ''' name.
    ''' </summary>
    Private valueField As Date
    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="date")> _
    Public Property Value() As Date
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Date)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 XmlRoot([Namespace]:="http://www.ccdsupport.com/schema/ghg", [IsNullable]:=False)> _
Public Class TierMethodologyEndDate

    ''' <summary>
    ''' Same date-only text as the start-date wrapper. Nothing here checks that the end date falls
    ''' after the start date.
    ''' </summary>
    Private valueField As Date
    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="date")> _
    Public Property Value() As Date
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Date)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Part75DetailsDataTypePart75HeatInputMethod

    ''' <summary>
    ''' Wraps a Part75HeatInputMethodList member as element text. It has no Specified companion, so
    ''' the current member is always written.
    ''' </summary>
    Private valueField As Part75HeatInputMethodList

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As Part75HeatInputMethodList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As Part75HeatInputMethodList)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class Part75DetailsDataTypePartCO2Method

    ''' <summary>
    ''' Wraps a PartCO2MethodList member as element text in the same way. Text that matches no
    ''' member makes deserialization fail.
    ''' </summary>
    Private valueField As PartCO2MethodList

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As PartCO2MethodList
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As PartCO2MethodList)
            Me.valueField = value
        End Set
    End Property
End Class
#End Region
