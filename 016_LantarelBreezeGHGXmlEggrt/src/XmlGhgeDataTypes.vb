' Maps the StateReportingDataDetails XML element and everything nested under it to objects that
' XmlSerializer can read and write, all in the ghg schema namespace.
' StateReportingDataDetailsDataType is the root. It holds single measurement objects directly and
' repeated detail groups in lists, and those groups nest further measurements and lists
' (cogeneration units, supplemental energy, fuel firing, coal storage and coal sources). Each
' measurement class extends MeasurementDetailsDataType and adds one unit-of-measure XML attribute.
' A read-only Specified flag beside it keeps that attribute out of the output while the unit
' equals blank. No class here validates, converts or cross-checks the values it carries, so
' callers fill the tree by assigning properties or adding to the pre-created lists.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Xml.Serialization

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlRootAttribute("StateReportingDataDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class StateReportingDataDetailsDataType
    ''' <summary>
    ''' Nothing until assigned. A null reference here makes XmlSerializer leave the
    ''' TotalAnnualCO2RecycledForAllTowers element out entirely, because the element is not marked
    ''' nullable.
    ''' </summary>
    Private totalAnnualCO2RecycledForAllTowersField As StateReportingDataDetailsDataTypeTotalAnnualCO2RecycledForAllTowers

    ''' <summary>
    ''' Held as text, so any string is written as-is, including a non-numeric one. Nothing here
    ''' checks it against the number of items in CogenerationUnitsDetails.
    ''' </summary>
    Private numberCogenerationUnitsField As String

    ''' <summary>
    ''' Created along with the root object, so callers can Add items at once without a null check.
    ''' Because of XmlElementAttribute, each item becomes its own CogenerationUnitsDetails element
    ''' directly under the root with no wrapper element, and an empty list writes no elements at
    ''' all.
    ''' </summary>
    Private cogenerationUnitsDetailsField As New List(Of CogenerationUnitsDetailsDataType)

    ''' <summary>
    ''' Free text. Nothing in this class ties its value to whether SupplementalEnergyDetails holds
    ''' any items, so keeping the two consistent is left to whoever fills the object.
    ''' </summary>
    Private receiveSuplementalEnergyField As String

    ''' <summary>
    ''' Pre-created like the cogeneration list. Each item is written as one
    ''' SupplementalEnergyDetails element, and none are written when the list is empty.
    ''' </summary>
    Private supplementalEnergyDetailsField As New List(Of SupplementalEnergyDetailsDataType)

    ''' <summary>
    ''' Pre-created list. Each item becomes one FacilityCogenerationDetails element, and each of
    ''' those carries its own FiringFuelDetails list.
    ''' </summary>
    Private facilityCogenerationDetailsField As New List(Of FacilityCogenerationDetailsDataType)

    ''' <summary>
    ''' Nothing until assigned. When it stays null, the AnnualHFCFugitiveEmmissionsFromCoolingUnits
    ''' element is omitted rather than written empty.
    ''' </summary>
    Private annualHFCFugitiveEmmissionsFromCoolingUnitsField As StateReportingDataDetailsDataTypeAnnualHFCFugitiveEmmissionsFromCoolingUnits

    ''' <summary>
    ''' Pre-created list of coal storage groups. Each item is written as a
    ''' FacilityCoalStorageDetails element with its own nested CoalSourceDetails list.
    ''' </summary>
    Private facilityCoalStorageDetailsField As New List(Of FacilityCoalStorageDetailsDataType)

    ''' <summary>
    ''' Nothing until assigned, and omitted from the XML while null.
    ''' </summary>
    Private carbonAccountedForElsewhereField As StateReportingDataDetailsDataTypeCarbonAccountedForElsewhere

    ''' <summary>
    ''' Nothing until assigned, and omitted from the XML while null. Its unit is an energy unit,
    ''' unlike the mass units used by the other single measurements on this root.
    ''' </summary>
    Private indirectEnergyUseField As StateReportingDataDetailsDataTypeIndirectEnergyUse

    '''<remarks/>
    Public Property TotalAnnualCO2RecycledForAllTowers() As StateReportingDataDetailsDataTypeTotalAnnualCO2RecycledForAllTowers
        Get
            ' Returns the stored reference itself, so changes made through the returned object
            ' alter what will be serialized.
            Return Me.totalAnnualCO2RecycledForAllTowersField
        End Get
        Set(ByVal value As StateReportingDataDetailsDataTypeTotalAnnualCO2RecycledForAllTowers)
            ' Stores the reference without copying. Assigning Nothing removes the element from
            ' later output.
            Me.totalAnnualCO2RecycledForAllTowersField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NumberCogenerationUnits() As String
        Get
            ' Returns the text exactly as stored; no parsing to a number happens here.
            Return Me.numberCogenerationUnitsField
        End Get
        Set(ByVal value As String)
            Me.numberCogenerationUnitsField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("CogenerationUnitsDetails")> _
    Public Property CogenerationUnitsDetails() As List(Of CogenerationUnitsDetailsDataType)
        Get
            ' Returns the live list rather than a copy, so adding to or removing from the returned
            ' list changes what gets written.
            Return Me.cogenerationUnitsDetailsField
        End Get
        Set(ByVal value As List(Of CogenerationUnitsDetailsDataType))
            ' Replacing the list discards the pre-created one. After assigning Nothing, the getter
            ' returns Nothing, so code that calls Add on it without a check would throw
            ' NullReferenceException.
            Me.cogenerationUnitsDetailsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ReceiveSuplementalEnergy() As String
        Get
            Return Me.receiveSuplementalEnergyField
        End Get
        Set(ByVal value As String)
            Me.receiveSuplementalEnergyField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("SupplementalEnergyDetails")> _
    Public Property SupplementalEnergyDetails() As List(Of SupplementalEnergyDetailsDataType)
        Get
            ' Hands out the live list, so items added through it are serialized.
            Return Me.supplementalEnergyDetailsField
        End Get
        Set(ByVal value As List(Of SupplementalEnergyDetailsDataType))
            ' After Nothing is assigned, the getter returns Nothing and callers that Add directly
            ' would fail.
            Me.supplementalEnergyDetailsField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("FacilityCogenerationDetails")> _
    Public Property FacilityCogenerationDetails() As List(Of FacilityCogenerationDetailsDataType)
        Get
            ' Returns the live list; each entry's FiringFuelDetails list is reached through the
            ' entry itself.
            Return Me.facilityCogenerationDetailsField
        End Get
        Set(ByVal value As List(Of FacilityCogenerationDetailsDataType))
            Me.facilityCogenerationDetailsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property AnnualHFCFugitiveEmmissionsFromCoolingUnits() As StateReportingDataDetailsDataTypeAnnualHFCFugitiveEmmissionsFromCoolingUnits
        Get
            ' Returns the stored measurement or Nothing; callers must check before reading its
            ' unit.
            Return Me.annualHFCFugitiveEmmissionsFromCoolingUnitsField
        End Get
        Set(ByVal value As StateReportingDataDetailsDataTypeAnnualHFCFugitiveEmmissionsFromCoolingUnits)
            Me.annualHFCFugitiveEmmissionsFromCoolingUnitsField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("FacilityCoalStorageDetails")> _
    Public Property FacilityCoalStorageDetails() As List(Of FacilityCoalStorageDetailsDataType)
        Get
            ' Returns the live list of coal storage groups.
            Return Me.facilityCoalStorageDetailsField
        End Get
        Set(ByVal value As List(Of FacilityCoalStorageDetailsDataType))
            Me.facilityCoalStorageDetailsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CarbonAccountedForElsewhere() As StateReportingDataDetailsDataTypeCarbonAccountedForElsewhere
        Get
            ' Returns the stored measurement or Nothing.
            Return Me.carbonAccountedForElsewhereField
        End Get
        Set(ByVal value As StateReportingDataDetailsDataTypeCarbonAccountedForElsewhere)
            Me.carbonAccountedForElsewhereField = value
        End Set
    End Property

    '''<remarks/>
    Public Property IndirectEnergyUse() As StateReportingDataDetailsDataTypeIndirectEnergyUse
        Get
            ' Returns the stored measurement or Nothing.
            Return Me.indirectEnergyUseField
        End Get
        Set(ByVal value As StateReportingDataDetailsDataTypeIndirectEnergyUse)
            Me.indirectEnergyUseField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class StateReportingDataDetailsDataTypeTotalAnnualCO2RecycledForAllTowers
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as an XML attribute named massUOM on the TotalAnnualCO2RecycledForAllTowers element,
    ''' because the property carries XmlAttributeAttribute. Nothing in this class assigns it an
    ''' initial value, so a new instance holds the enum's default value.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to create this object while reading
    ''' XML; this one only runs the base constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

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
            ' XmlSerializer treats a Boolean member named massUOMSpecified as the switch for
            ' writing massUOM. While the unit equals massUOM.blank, this returns Not (True) =
            ' False and the attribute is left out; any other unit returns True and is written. The
            ' setter discards its value, so the flag follows the stored unit and assigning it
            ' changes nothing. XmlIgnoreAttribute keeps the flag itself out of the XML.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("CogenerationUnitsDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class CogenerationUnitsDetailsDataType

    ''' <summary>
    ''' Plain text copied straight to the CogenerationUnitIdentifier element; nothing here enforces
    ''' uniqueness across the list it belongs to.
    ''' </summary>
    Private cogenerationUnitIdentifierField As String

    ''' <summary>
    ''' Free text; no check that it is one of a fixed set of cycle types.
    ''' </summary>
    Private cogenerationUnitCycleTypeField As String

    ''' <summary>
    ''' Nothing until assigned, and omitted from the XML while null.
    ''' </summary>
    Private usefulThermalOutputField As CogenerationUnitsDetailsDataTypeUsefulThermalOutput

    ''' <summary>
    ''' Public parameterless constructor required by XmlSerializer. XmlRootAttribute on the class
    ''' also lets a single instance be serialized on its own as a CogenerationUnitsDetails document.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    Public Property CogenerationUnitIdentifier() As String
        Get
            Return Me.cogenerationUnitIdentifierField
        End Get
        Set(ByVal value As String)
            Me.cogenerationUnitIdentifierField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CogenerationUnitCycleType() As String
        Get
            Return Me.cogenerationUnitCycleTypeField
        End Get
        Set(ByVal value As String)
            Me.cogenerationUnitCycleTypeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property UsefulThermalOutput() As CogenerationUnitsDetailsDataTypeUsefulThermalOutput
        Get
            ' Returns the stored measurement or Nothing.
            Return Me.usefulThermalOutputField
        End Get
        Set(ByVal value As CogenerationUnitsDetailsDataTypeUsefulThermalOutput)
            Me.usefulThermalOutputField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class CogenerationUnitsDetailsDataTypeUsefulThermalOutput
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the energyUOM attribute on the UsefulThermalOutput element.
    ''' </summary>
    Private energyUOMField As energyUOM

    ''' <summary>
    ''' Lets XmlSerializer create the object when reading a UsefulThermalOutput element.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property energyUOM() As energyUOM
        Get
            Return Me.energyUOMField
        End Get
        Set(ByVal value As energyUOM)
            Me.energyUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property energyUOMSpecified() As Boolean
        Get
            ' Controls whether energyUOM is written: False while the unit equals energyUOM.blank,
            ' True otherwise. Assignments are ignored by the empty setter, so the flag cannot be
            ' forced on for a blank unit.
            Return Not (Me.energyUOMField = energyUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("SupplementalEnergyDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class SupplementalEnergyDetailsDataType

    ''' <summary>
    ''' Nothing until assigned. A supplemental energy entry can carry SteamQuantity, HeatInput, both
    ''' or neither, since nothing here requires either one.
    ''' </summary>
    Private steamQuantityField As SupplementalEnergyDetailsDataTypeSteamQuantity

    ''' <summary>
    ''' Nothing until assigned; omitted from the XML while null.
    ''' </summary>
    Private heatInputField As SupplementalEnergyDetailsDataTypeHeatInput

    ''' <summary>
    ''' Free text written to the Provider element as given.
    ''' </summary>
    Private providerField As String

    ''' <summary>
    ''' Required by XmlSerializer for reading SupplementalEnergyDetails elements.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    Public Property SteamQuantity() As SupplementalEnergyDetailsDataTypeSteamQuantity
        Get
            Return Me.steamQuantityField
        End Get
        Set(ByVal value As SupplementalEnergyDetailsDataTypeSteamQuantity)
            Me.steamQuantityField = value
        End Set
    End Property

    '''<remarks/>
    Public Property HeatInput() As SupplementalEnergyDetailsDataTypeHeatInput
        Get
            Return Me.heatInputField
        End Get
        Set(ByVal value As SupplementalEnergyDetailsDataTypeHeatInput)
            Me.heatInputField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Provider() As String
        Get
            Return Me.providerField
        End Get
        Set(ByVal value As String)
            Me.providerField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class SupplementalEnergyDetailsDataTypeSteamQuantity
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Uses the volUOM enum, but the XML attribute is named volumeUOM after the property, not after
    ''' the enum type.
    ''' </summary>
    Private volumeUOMField As volUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property volumeUOM() As volUOM
        Get
            Return Me.volumeUOMField
        End Get
        Set(ByVal value As volUOM)
            Me.volumeUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property volumeUOMSpecified() As Boolean
        Get
            ' False while the unit equals volUOM.blank, which drops the volumeUOM attribute from
            ' the SteamQuantity element. The setter ignores assignments.
            Return Not (Me.volumeUOMField = volUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class SupplementalEnergyDetailsDataTypeHeatInput
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the energyUOM attribute on the HeatInput element.
    ''' </summary>
    Private energyUOMField As energyUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property energyUOM() As energyUOM
        Get
            Return Me.energyUOMField
        End Get
        Set(ByVal value As energyUOM)
            Me.energyUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property energyUOMSpecified() As Boolean
        Get
            ' Same rule as the other energy measurements: the attribute is left out exactly when
            ' energyUOM is blank, and assignments are discarded.
            Return Not (Me.energyUOMField = energyUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("FacilityCogenerationDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class FacilityCogenerationDetailsDataType

    ''' <summary>
    ''' Free text; nothing here ties it to whether FiringFuelDetails holds items.
    ''' </summary>
    Private supplementalFiringField As String

    ''' <summary>
    ''' Pre-created so fuel entries can be added at once. Each item becomes one FiringFuelDetails
    ''' element directly inside this FacilityCogenerationDetails element.
    ''' </summary>
    Private firingFuelDetailsField As New List(Of FiringFuelDetailsDataType)

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    Public Property SupplementalFiring() As String
        Get
            Return Me.supplementalFiringField
        End Get
        Set(ByVal value As String)
            Me.supplementalFiringField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("FiringFuelDetails")> _
    Public Property FiringFuelDetails() As List(Of FiringFuelDetailsDataType)
        Get
            ' Returns the live list, so additions are serialized with this cogeneration entry.
            Return Me.firingFuelDetailsField
        End Get
        Set(ByVal value As List(Of FiringFuelDetailsDataType))
            ' Assigning Nothing makes later Add calls through the getter fail.
            Me.firingFuelDetailsField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("FiringFuelDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class FiringFuelDetailsDataType
    ''' <summary>
    ''' Free text for the fuel name; no lookup or validation happens here.
    ''' </summary>
    Private fuelTypeField As String

    ''' <summary>
    ''' Nothing until assigned. Volume and mass are held separately, so an entry may carry either,
    ''' both or neither.
    ''' </summary>
    Private fuelVolumeField As FiringFuelDetailsDataTypeFuelVolume

    ''' <summary>
    ''' Nothing until assigned; omitted from the XML while null.
    ''' </summary>
    Private fuelMassField As FiringFuelDetailsDataTypeFuelMass

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    Public Property FuelType() As String
        Get
            Return Me.fuelTypeField
        End Get
        Set(ByVal value As String)
            Me.fuelTypeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property FuelVolume() As FiringFuelDetailsDataTypeFuelVolume
        Get
            Return Me.fuelVolumeField
        End Get
        Set(ByVal value As FiringFuelDetailsDataTypeFuelVolume)
            Me.fuelVolumeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property FuelMass() As FiringFuelDetailsDataTypeFuelMass
        Get
            Return Me.fuelMassField
        End Get
        Set(ByVal value As FiringFuelDetailsDataTypeFuelMass)
            Me.fuelMassField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FiringFuelDetailsDataTypeFuelVolume
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the volumeUOM attribute on the FuelVolume element.
    ''' </summary>
    Private volumeUOMField As volUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property volumeUOM() As volUOM
        Get
            Return Me.volumeUOMField
        End Get
        Set(ByVal value As volUOM)
            Me.volumeUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property volumeUOMSpecified() As Boolean
        Get
            ' Omits volumeUOM from FuelVolume while the unit is volUOM.blank. The setter does
            ' nothing.
            Return Not (Me.volumeUOMField = volUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FiringFuelDetailsDataTypeFuelMass
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the massUOM attribute on the FuelMass element.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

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
            ' False only when massUOM is blank, which suppresses the attribute on FuelMass; the
            ' value passed to the setter is dropped.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class StateReportingDataDetailsDataTypeAnnualHFCFugitiveEmmissionsFromCoolingUnits
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the massUOM attribute on the AnnualHFCFugitiveEmmissionsFromCoolingUnits element.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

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
            ' Omits massUOM while it is blank; assigning the flag has no effect.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("FacilityCoalStorageDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class FacilityCoalStorageDetailsDataType

    ''' <summary>
    ''' Nothing until assigned; omitted from the XML while null.
    ''' </summary>
    Private totalCH4EmissionsField As FacilityCoalStorageDetailsDataTypeTotalCH4Emissions

    ''' <summary>
    ''' Nothing until assigned; omitted from the XML while null.
    ''' </summary>
    Private coalPurchasesField As FacilityCoalStorageDetailsDataTypeCoalPurchases

    ''' <summary>
    ''' Pre-created list. Each item becomes a CoalSourceDetails element inside this
    ''' FacilityCoalStorageDetails element, and none are written when it is empty.
    ''' </summary>
    Private coalSourceDetailsField As New List(Of CoalSourceDetailsDataType)

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer. XmlRootAttribute also allows one coal storage
    ''' group to be serialized as its own document.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    Public Property TotalCH4Emissions() As FacilityCoalStorageDetailsDataTypeTotalCH4Emissions
        Get
            Return Me.totalCH4EmissionsField
        End Get
        Set(ByVal value As FacilityCoalStorageDetailsDataTypeTotalCH4Emissions)
            Me.totalCH4EmissionsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CoalPurchases() As FacilityCoalStorageDetailsDataTypeCoalPurchases
        Get
            Return Me.coalPurchasesField
        End Get
        Set(ByVal value As FacilityCoalStorageDetailsDataTypeCoalPurchases)
            Me.coalPurchasesField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("CoalSourceDetails")> _
    Public Property CoalSourceDetails() As List(Of CoalSourceDetailsDataType)
        Get
            ' Returns the live list of coal sources for this storage group.
            Return Me.coalSourceDetailsField
        End Get
        Set(ByVal value As List(Of CoalSourceDetailsDataType))
            ' Replacing with Nothing leaves the getter returning Nothing for later callers.
            Me.coalSourceDetailsField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilityCoalStorageDetailsDataTypeTotalCH4Emissions
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the massUOM attribute on the TotalCH4Emissions element.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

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
            ' False while massUOM is blank, so TotalCH4Emissions is written without a unit
            ' attribute in that case. The setter is ignored.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilityCoalStorageDetailsDataTypeCoalPurchases
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the massUOM attribute on the CoalPurchases element.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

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
            ' Suppresses the massUOM attribute on CoalPurchases while it is blank; the setter is
            ' ignored.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("CoalSourceDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class CoalSourceDetailsDataType

    ''' <summary>
    ''' Free text written to CoalBasin as given.
    ''' </summary>
    Private coalBasinField As String

    ''' <summary>
    ''' Free text; no check that it names a real state or province.
    ''' </summary>
    Private stateProvinceField As String

    ''' <summary>
    ''' Free text; no check against a fixed list of mine types.
    ''' </summary>
    Private coalMineTypeField As String

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer, also used when CoalSourceDetails is serialized
    ''' as its own root.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    Public Property CoalBasin() As String
        Get
            Return Me.coalBasinField
        End Get
        Set(ByVal value As String)
            Me.coalBasinField = value
        End Set
    End Property

    '''<remarks/>
    Public Property StateProvince() As String
        Get
            Return Me.stateProvinceField
        End Get
        Set(ByVal value As String)
            Me.stateProvinceField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CoalMineType() As String
        Get
            Return Me.coalMineTypeField
        End Get
        Set(ByVal value As String)
            Me.coalMineTypeField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class StateReportingDataDetailsDataTypeCarbonAccountedForElsewhere
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the massUOM attribute on the CarbonAccountedForElsewhere element.
    ''' </summary>
    Private massUOMField As massUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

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
            ' Drops massUOM from CarbonAccountedForElsewhere while it is blank; assignments to the
            ' flag are discarded.
            Return Not (Me.massUOMField = massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class StateReportingDataDetailsDataTypeIndirectEnergyUse
    Inherits MeasurementDetailsDataType

    ''' <summary>
    ''' Written as the energyUOM attribute on the IndirectEnergyUse element.
    ''' </summary>
    Private energyUOMField As energyUOM

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property energyUOM() As energyUOM
        Get
            Return Me.energyUOMField
        End Get
        Set(ByVal value As energyUOM)
            Me.energyUOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property energyUOMSpecified() As Boolean
        Get
            ' False while energyUOM is blank, so IndirectEnergyUse is written without its unit
            ' attribute. The empty setter means the flag follows the stored unit.
            Return Not (Me.energyUOMField = energyUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
End Class
