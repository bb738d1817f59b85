Option Strict On
Option Explicit On


Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum carboncontentUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("kgC/gallon")> _
    [kgCgallon]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("kgC/kg")> _
    [kgCkg]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("decimal fraction; kg carbon/kg flare gas")> _
    [decimalfractionkgcarbonkgflaregas]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum factorUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Pounds/ton")> _
    [Poundston]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("scf/kg-mole")> _
    [scfkgmole]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum fractionUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("cubicfeetgas/cubicfeetvessel")> _
    [cubicfeetgascubicfeetvessel]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("kg-mole C/kg-molegas")> _
    [kgmoleCkgmolegas]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("kg-mole CH4/kg-molegas")> _
    [kgmoleCH4kgmolegas]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("fraction (number between 0 and 1)")> _
    [fractionnumberbetween0and1]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("decimal fraction")> _
    [decimalfraction]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("volumetric fraction")> _
    [volumetricfraction]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("weight fraction")> _
    [weightfraction]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mass fraction")> _
    [massfraction]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("cubic feet of gas per barrel of oil")> _
    [cubicfeetofgasperbarrelofoil]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("cubic feet water per cubic feet biogas")> _
    [cubicfeetwaterpercubicfeetbiogas]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("percent mass basis")> _
    [percentmassbasis]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("percent volume basis")> _
    [percentvolumebasis]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("weight fraction, decimal")> _
    [weightfractiondecimal]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("metric tons per barrel")> _
    [metrictonsperbarrel]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum ThermsPerYearUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("therms/year")> _
    [thermsyear]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum energyUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    kWh

    '''<remarks/>
    BTU
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum YesNoNATypeList

    '''<remarks/>
    [Y]

    '''<remarks/>
    [N]

    '''<remarks/>
    [NA]
    ' Spellings used by the GHG program; XmlIgnore keeps them out of the XML mapping.
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("Y")> Yes = Y
    ''' <summary>
    ''' No and N are both 1, just as Yes and Y are both 0, so each alias is the same value and not a
    ''' separate state. Comparing with either name, or using either in Select Case, gives the same
    ''' result. Because the aliases are left out of the XML mapping, writing No produces "N", and
    ''' reading "N" returns 1, which equals both No and N. Enum.ToString and Enum.GetName on a value
    ''' shared by several members may return any of those names. Code that builds XML text from
    ''' ToString can therefore get "No" instead of "N".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("N")> No = N
    ''' <summary>
    ''' NotApplicable takes NA's value, 2, so reading "NA" returns a value equal to both names.
    ''' Explicit values keep these aliases from shifting Y, N and NA. A member appended after this
    ''' line with no explicit value gets 3, which is a new value with no XML text unless it is given
    ''' one. There is no blank member here, so Y (0) is the zero value. A field of this type that is
    ''' never set goes out as "Y", and code that reads Yes from such a field cannot tell it apart
    ''' from an explicit Y.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("NA")> NotApplicable = NA
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("TribalLandIndicator", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)>  _
Public Enum TribalLandIndicatorDataType

    '''<remarks/>
    [Y]

    '''<remarks/>
    [N]

    ''' <summary>
    ''' Item is the value written as an empty element, and an empty element is read back as Item
    ''' instead of raising an error. The text "" comes from the attribute here, not from the
    ''' member name. Y is listed first, so it is this enum's zero value. A field of this type
    ''' that is never assigned is therefore serialized as "Y", not as blank. The unit lists in
    ''' this file put blank first to get an empty default; this one does not. Moving Item to the
    ''' top, or reordering Y and N, changes the value that unset fields send and that stored
    ''' numeric values decode to. A text other than "Y", "N" or "" is not in the list, so
    ''' XmlSerializer rejects it on read.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    Item
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("RevisionIndicator", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Enum RevisionIndicatorDataType

    '''<remarks/>
    [Y]

    '''<remarks/>
    [N]

    ''' <summary>
    ''' This is the same mapping as in TribalLandIndicatorDataType. Item writes an empty
    ''' element, and an empty element reads back as Item. Y, as the first member, is the zero
    ''' value, so a revision flag that is never set goes out as "Y", not empty. Code that must
    ''' send a blank has to assign Item explicitly. Reordering the members changes both that
    ''' default and the meaning of any stored numeric values.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    Item
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum massUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Metric Tons")> _
    [MetricTons]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Short Tons")> _
    [ShortTons]

    '''<remarks/>
    Kilograms

    '''<remarks/>
    Pounds

    '''<remarks/>
    tons

    '''<remarks/>
    mtons
    ' Spellings used by the GHG program; XmlIgnore keeps them out of the XML mapping.
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("Metric Tons")> MT = MetricTons
    ''' <summary>
    ''' MT is 1, the value of MetricTons, so it is written as "Metric Tons". It is not the same as
    ''' mtons, which is 6 and is written as "mtons". A check such as value = massUOM.MT is false for
    ''' mtons, and tons (5) is likewise separate from ShortTons (2). Since MT and MetricTons share
    ''' 1, ToString on that value may give either "MT" or "MetricTons", neither of which is the XML
    ''' text "Metric Tons".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("Short Tons")> ST = ShortTons
    ''' <summary>
    ''' ST and Item_short_ton are both 2, the value of ShortTons. Reading "Short Tons" therefore
    ''' yields a value equal to all of them. A Select Case that lists ShortTons, ST or
    ''' Item_short_ton as separate cases only ever enters the first of those cases that matches 2.
    ''' The XmlEnum text on these ignored members does not take part in the mapping, so the text
    ''' written for 2 comes from ShortTons alone.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("Short Tons")> Item_short_ton = ShortTons
    ''' <summary>
    ''' Item2000pounds is a fourth name for 2. In Visual Basic, a member with no explicit value
    ''' takes the previous member's value plus one. A member appended after this line without a
    ''' value would get 3 and collide with Kilograms, so Kilograms data would read back under both
    ''' names. Inserting a member anywhere before mtons without a value shifts Kilograms, Pounds,
    ''' tons and mtons up by one. That changes what stored numeric values decode to, while the
    ''' explicit aliases stay pinned to MetricTons and ShortTons.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("Short Tons")> Item2000pounds = ShortTons
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum UnitType

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Electricity Generator")> _
    [ElectricityGenerator]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Adipic Acid Production Unit")> _
    [AdipicAcidProductionUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Aluminum Smelter")> _
    [AluminumSmelter]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Ammonia Manufacturing Process Unit")> _
    [AmmoniaManufacturingProcessUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Cement Kiln")> _
    [CementKiln]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Electric Arc Furnace (EAF)")> _
    [ElectricArcFurnaceEAF]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Continuous Glass Melting Furnace")> _
    [ContinuousGlassMeltingFurnace]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-23 destruction process")> _
    [HFC23destructionprocess]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Hydrogen production process unit")> _
    [Hydrogenproductionprocessunit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Taconite Indurating Furnace")> _
    [TaconiteInduratingFurnace]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Basic Oxygen Process Furnace")> _
    [BasicOxygenProcessFurnace]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Non-Recovery Coke Oven Battery")> _
    [NonRecoveryCokeOvenBattery]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Sinter Process")> _
    [SinterProcess]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Decarburization Vessel")> _
    [DecarburizationVessel]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Direct Reduction Furnace")> _
    [DirectReductionFurnace]

    '''<remarks/>
    [Flare]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Coke Pushing Operation")> _
    [CokePushingOperation]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Smelting furnace")> _
    [Smeltingfurnace]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Lime Kiln")> _
    [LimeKiln]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("N/A")> _
    [NA]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Nitric acid train")> _
    [Nitricacidtrain]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Petrochemical process unit")> _
    [Petrochemicalprocessunit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Coke Calcining Unit")> _
    [CokeCalciningUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Asphalt Blowing Unit")> _
    [AsphaltBlowingUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Flare")> _
    [Flare1]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Wet-process phosphoric acid line")> _
    [Wetprocessphosphoricacidline]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Chemical Recovery Furnace")> _
    [ChemicalRecoveryFurnace]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Chemical Recovery Combustion Unit")> _
    [ChemicalRecoveryCombustionUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Pulp Mill Lime Kiln")> _
    [PulpMillLimeKiln]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Make-up Chemical Use")> _
    [MakeupChemicalUse]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Soda Ash Manufacturing Line")> _
    [SodaAshManufacturingLine]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Titanium dioxide production line")> _
    [Titaniumdioxideproductionline]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("GHG process")> _
    [GHGprocess]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("CO2 Flow Meter")> _
    [CO2FlowMeter]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("CO2 Stream")> _
    [CO2Stream]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Fluid Catalytic Cracking Unit")> _
    [FluidCatalyticCrackingUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Thermal Catalytic Cracking Unit")> _
    [ThermalCatalyticCrackingUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Traditional Fluid Coking Unit")> _
    [TraditionalFluidCokingUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Catalytic Reforming Unit")> _
    [CatalyticReformingUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Fluid Coking Unit with Flexicoking Design")> _
    [FluidCokingUnitwithFlexicokingDesign]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Process Vent")> _
    [ProcessVent]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Delayed Coking Unit")> _
    [DelayedCokingUnit]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Sulfur Recovery Plant")> _
    [SulfurRecoveryPlant]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("EAF/Decarburization Vessel Exhausting to Common Stack/Vent")> _
    [EAFDecarburizationVesselExhaustingtoCommonStackVent]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Waelz Kiln")> _
    [WaelzKiln]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Electrothermic Furnace")> _
    [ElectrothermicFurnace]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Flow Meter")> _
    [FlowMeter]

    '''<remarks/>
    Container

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Anaerobic Reactor")> _
    [AnaerobicReactor]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Anaerobic Shallow Lagoon")> _
    [AnaerobicShallowLagoon]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Anaerobic Deep Lagoon")> _
    [AnaerobicDeepLagoon]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Anaerobic Sludge Digester")> _
    [AnaerobicSludgeDigester]

    '''<remarks/>
    Other
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum SubpartCUnitType

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PCWD (Pulverized coal, wall-fired, dry bottom)")> _
    [PCWDPulverizedcoalwallfireddrybottom]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PCWW (Pulverized coal, wall-fired, wet bottom)")> _
    [PCWWPulverizedcoalwallfiredwetbottom]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PCT (Pulverized coal, tangentially-fired)")> _
    [PCTPulverizedcoaltangentiallyfired]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PCO (Pulverized coal, other)")> _
    [PCOPulverizedcoalother]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("CF (Cyclone Furnace)")> _
    [CFCycloneFurnace]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("S (Stoker Boiler)")> _
    [SStokerBoiler]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("BFB (Boiler, bubbling fluidized bed)")> _
    [BFBBoilerbubblingfluidizedbed]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("CFB (Boiler, circulating fluidized bed)")> _
    [CFBBoilercirculatingfluidizedbed]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFB (Boiler, pressurized fluidized bed)")> _
    [PFBBoilerpressurizedfluidizedbed]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("OFB (Fluidized bed, other)")> _
    [OFBFluidizedbedother]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("OB (Boiler, other)")> _
    [OBBoilerother]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("FLR (Flare)")> _
    [FLRFlare]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("II (Incinerator, institutional)")> _
    [IIIncineratorinstitutional]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("ICI (Incinerator, commercial and industrial)")> _
    [ICIIncineratorcommercialandindustrial]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("IGCC (Integrated gasification combined cycle)")> _
    [IGCCIntegratedgasificationcombinedcycle]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("RICE (Reciprocating internal combustion engine)")> _
    [RICEReciprocatinginternalcombustionengine]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("MWC (Municipal waste combustor)")> _
    [MWCMunicipalwastecombustor]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PRH (Process Heater)")> _
    [PRHProcessHeater]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("TODF (Thermal oxidizer, direct fired, no heat recovery)")> _
    [TODFThermaloxidizerdirectfirednoheatrecovery]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("RTO (Regenerative thermal oxidizer)")> _
    [RTORegenerativethermaloxidizer]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("RCO (Regenerative catalytic oxidizer)")> _
    [RCORegenerativecatalyticoxidizer]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("CCCT (CC (Turbine, combined cycle))")> _
    [CCCTCCTurbinecombinedcycle]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("SCCT (CT (Turbine, simple cycle combustion))")> _
    [SCCTCTTurbinesimplecyclecombustion]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("CH (Comfort heater)")> _
    [CHComfortheater]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PD (Product or intermediate product dryer)")> _
    [PDProductorintermediateproductdryer]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("K (Kiln)")> _
    [KKiln]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("F (Furnace)")> _
    [FFurnace]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("C (Calciner)")> _
    [CCalciner]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("O (Oven)")> _
    [OOven]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HWH (Heater, hot water)")> _
    [HWHHeaterhotwater]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("IFCE (Direct fired industrial food cooking equipment)")> _
    [IFCEDirectfiredindustrialfoodcookingequipment]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("NGLH (Heater, natural gas line)")> _
    [NGLHHeaternaturalgasline]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("CatH (Heater,  catalytic)")> _
    [CatHHeatercatalytic]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HMH (Heater, heat medium for heat exchange)")> _
    [HMHHeaterheatmediumforheatexchange]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("COB (By-product recovery coke oven battery combustion stacks (§98.172))")> _
    [COBByproductrecoverycokeovenbatterycombustionstacks98172]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("FeFS (Subpart Q - flame suppression)")> _
    [FeFSSubpartQflamesuppression]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("FeFL (Subpart Q - ladle reheater)")> _
    [FeFLSubpartQladlereheater]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Q (Other Subpart Q combustion sources not otherwise listed.)")> _
    [QOtherSubpartQcombustionsourcesnototherwiselisted]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HPPU (hydrogen production process units)")> _
    [HPPUhydrogenproductionprocessunits]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("OCS (Other combustion source)")> _
    [OCSOthercombustionsource]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum heatUOM

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("MMBtu/Mscf")> _
    [MMBtuMscf]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("MMBtu/MMscf")> _
    [MMBtuMMscf]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("MMBtu/bbl")> _
    [MMBtubbl]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/ton")> _
    [mmBtuton]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/scf")> _
    [mmBtuscf]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/gallon")> _
    [mmBtugallon]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/hr")> _
    [mmBtuhr]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum heatUOM2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("mmBtu/hr")> _
    [mmBtuhr]

    '''<remarks/>
    Other
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum SPCFrequencyList

    '''<remarks/>
    [Hourly]

    '''<remarks/>
    [Daily]

    '''<remarks/>
    [Weekly]

    '''<remarks/>
    [Monthly]

    '''<remarks/>
    [Semiannually]

    '''<remarks/>
    [Quarterly]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Once per fuel lot")> _
    [Onceperfuellot]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Upon addition of oil to the storage tank")> _
    [Uponadditionofoiltothestoragetank]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Other (specify)")> _
    [Otherspecify]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum SPCFuelList

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    [Anthracite]

    '''<remarks/>
    [Bituminous]

    '''<remarks/>
    [Subbituminous]

    '''<remarks/>
    [Lignite]

    '''<remarks/>
    [Coke]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Coal Coke")> _
    [CoalCoke]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Mixed (Commercial sector)")> _
    [MixedCommercialsector]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Mixed (Industrial coking)")> _
    [MixedIndustrialcoking]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Mixed (Industrial sector)")> _
    [MixedIndustrialsector]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Mixed (Electric Power sector)")> _
    [MixedElectricPowersector]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Mixed (Electric Power sector)")> _
    [MixedElectricPowersector1]

    '''<remarks/>
    [Plastics]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Petroleum Coke")> _
    [PetroleumCoke]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Municipal Solid Waste")> _
    [MunicipalSolidWaste]

    '''<remarks/>
    [Tires]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Wood and Wood Residuals")> _
    [WoodandWoodResiduals]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Wood and Wood Residuals (dry basis)")> _
    [WoodandWoodResidualsdrybasis]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Agricultural Byproducts")> _
    [AgriculturalByproducts]

    '''<remarks/>
    [Peat]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Distillate Fuel Oil No. 1")> _
    [DistillateFuelOilNo1]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Distillate Fuel Oil No. 2")> _
    [DistillateFuelOilNo2]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Distillate Fuel Oil No. 4")> _
    [DistillateFuelOilNo4]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Residual Fuel Oil No. 5")> _
    [ResidualFuelOilNo5]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Residual Fuel Oil No. 6")> _
    [ResidualFuelOilNo6]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Used Oil")> _
    [UsedOil]

    '''<remarks/>
    [Kerosene]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Liquefied petroleum gases (LPG)")> _
    [LiquefiedpetroleumgasesLPG]

    '''<remarks/>
    [Propylene]

    '''<remarks/>
    [Ethane]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Ethanol (100%)")> _
    [Ethanol100]

    '''<remarks/>
    [Ethylene]

    '''<remarks/>
    [Isobutane]

    '''<remarks/>
    [Isobutylene]

    '''<remarks/>
    [Butane]

    '''<remarks/>
    [Butylene]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Naphtha (<401 deg F)")> _
    [Naphtha401degF]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Natural Gasoline")> _
    [NaturalGasoline]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Other Oil (>401 deg F)")> _
    [OtherOil401degF]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Pentanes Plus")> _
    [PentanesPlus]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Petrochemical Feedstocks")> _
    [PetrochemicalFeedstocks]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Petroleum Coke")> _
    [PetroleumCoke1]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Special Naphtha")> _
    [SpecialNaphtha]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Unfinished Oils")> _
    [UnfinishedOils]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Heavy Gas Oils")> _
    [HeavyGasOils]

    '''<remarks/>
    [Lubricants]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Motor Gasoline")> _
    [MotorGasoline]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Aviation Gasoline")> _
    [AviationGasoline]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Kerosene-Type Jet Fuel")> _
    [KeroseneTypeJetFuel]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Asphalt and Road Oil")> _
    [AsphaltandRoadOil]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Crude Oil")> _
    [CrudeOil]

    '''<remarks/>
    [Propane]

    '''<remarks/>
    [Ethanol]

    '''<remarks/>
    [Biodiesel]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Biodiesel (100%)")> _
    [Biodiesel100]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Rendered Animal Fat")> _
    [RenderedAnimalFat]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Vegetable Oil")> _
    [VegetableOil]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Natural Gas (Weighted U.S. Average)")> _
    [NaturalGasWeightedUSAverage]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Blast Furnace Gas")> _
    [BlastFurnaceGas]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Coke Oven Gas")> _
    [CokeOvenGas]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Propane Gas")> _
    [PropaneGas]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Fuel Gas")> _
    [FuelGas]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Biogas (Captured methane)")> _
    [BiogasCapturedmethane]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Landfill Gas")> _
    [LandfillGas]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Solid Byproducts")> _
    [SolidByproducts]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Other Biomass Gases")> _
    [OtherBiomassGases]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum SPCTierNamesList

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Tier 1 (Equation C-1)")> _
    [Tier1EquationC1]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Tier 1 (Equation C-1a, natural gas billing in therms)")> _
    [Tier1EquationC1anaturalgasbillingintherms]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Tier 1 (Equation C-1b, natural gas billing in mmBtu)")> _
    [Tier1EquationC1bnaturalgasbillinginmmBtu]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Tier 2 (Equation C-2a)")> _
    [Tier2EquationC2a]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Tier 2 (Equation C-2c, steam generation)")> _
    [Tier2EquationC2csteamgeneration]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Tier 3 (Equation C-3, solid fuel)")> _
    [Tier3EquationC3solidfuel]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Tier 3 (Equation C-4, liquid fuel)")> _
    [Tier3EquationC4liquidfuel]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Tier 3 (Equation C-5, gaseous fuel)")> _
    [Tier3EquationC5gaseousfuel]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum StateTerritoryList

    '''<remarks/>
    AB

    '''<remarks/>
    AK

    '''<remarks/>
    AL

    '''<remarks/>
    AR

    '''<remarks/>
    [AS]

    '''<remarks/>
    AZ

    '''<remarks/>
    BC

    '''<remarks/>
    CA

    '''<remarks/>
    CO

    '''<remarks/>
    CT

    '''<remarks/>
    DC

    '''<remarks/>
    DE

    '''<remarks/>
    FL

    '''<remarks/>
    GA

    '''<remarks/>
    GU

    '''<remarks/>
    HI

    '''<remarks/>
    IA

    '''<remarks/>
    ID

    '''<remarks/>
    IL

    '''<remarks/>
    [IN]

    '''<remarks/>
    KS

    '''<remarks/>
    KY

    '''<remarks/>
    LA

    '''<remarks/>
    MA

    '''<remarks/>
    MB

    '''<remarks/>
    MD

    '''<remarks/>
    [ME]

    '''<remarks/>
    MH

    '''<remarks/>
    MI

    '''<remarks/>
    MN

    '''<remarks/>
    MO

    '''<remarks/>
    MP

    '''<remarks/>
    MS

    '''<remarks/>
    MT

    '''<remarks/>
    NB

    '''<remarks/>
    NC

    '''<remarks/>
    ND

    '''<remarks/>
    NE

    '''<remarks/>
    NF

    '''<remarks/>
    NH

    '''<remarks/>
    NJ

    '''<remarks/>
    NM

    '''<remarks/>
    NN

    '''<remarks/>
    NS

    '''<remarks/>
    NT

    '''<remarks/>
    NU

    '''<remarks/>
    NV

    '''<remarks/>
    NY

    '''<remarks/>
    OH

    '''<remarks/>
    OK

    '''<remarks/>
    [ON]

    '''<remarks/>
    [OR]

    '''<remarks/>
    PA

    '''<remarks/>
    PE

    '''<remarks/>
    PR

    '''<remarks/>
    PW

    '''<remarks/>
    QC

    '''<remarks/>
    RI

    '''<remarks/>
    SC

    '''<remarks/>
    SD

    '''<remarks/>
    SK

    '''<remarks/>
    TN

    '''<remarks/>
    TX

    '''<remarks/>
    UT

    '''<remarks/>
    VA

    '''<remarks/>
    VI

    '''<remarks/>
    VT

    '''<remarks/>
    WA

    '''<remarks/>
    WI

    '''<remarks/>
    WV

    '''<remarks/>
    WY

    '''<remarks/>
    YT

    '''<remarks/>
    XX
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum QuarterNameList

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("First Quarter")> _
    [FirstQuarter]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Second Quarter")> _
    [SecondQuarter]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Third Quarter")> _
    [ThirdQuarter]

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Fourth Quarter")> _
    [FourthQuarter]
End Enum


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("SICPrimaryIndicator", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)>  _
Public Enum SICPrimaryIndicatorDataType

    '''<remarks/>
    Primary

    '''<remarks/>
    Secondary

    '''<remarks/>
    Unknown
End Enum
