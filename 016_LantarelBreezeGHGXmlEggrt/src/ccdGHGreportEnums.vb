' Defines the fixed choice lists of the GHG schema namespace as enums that XmlSerializer reads and
' writes as the exact strings in their XmlEnum attributes. When a field of one of these types is
' serialized, the member's value is written as its mapped text. On reading, the text must match
' one mapped string exactly, character for character, or deserialization fails. Several enums also
' carry alias members that reuse an existing member's value, so program code can use other names
' while the XML carries only the canonical text.
Imports System.Xml.Serialization

''' <summary>
''' Members have no explicit values, so they number from zero in declaration order: the Appendix D
''' and G method is 0, LME is 1 and CEMS is 2.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Enum PartCO2MethodList

    ''' <summary>
    ''' The mapped text, including the section sign and the triple hyphen, is what the XML must
    ''' hold; renaming the member is harmless as long as this string stays unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("Appendix D and G calculation method--- § 98.33(a)(5)(i)")> _
    AppendixDandGcalculationmethod9833a5i

    <System.Xml.Serialization.XmlEnumAttribute("LME calculation method in 40 CFR 75.19--- § 98.33(a)(5)(ii)")> _
    LMEcalculationmethodin40CFR75199833a5ii

    <System.Xml.Serialization.XmlEnumAttribute("CEMS calculation method--- § 98.33(a)(5)(iii)")> _
    CEMScalculationmethod9833a5iii
    ' Spellings used by the GHG program; XmlIgnore keeps them out of the XML mapping.
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("Appendix D and G calculation method--- § 98.33(a)(5)(i)")> AppendixG = AppendixDandGcalculationmethod9833a5i
    ''' <summary>
    ''' AppendixG equals 0 and CEMS_ equals 2, the same values as the canonical members, so both
    ''' names compare equal and serialize as the canonical text; Enum.ToString on such a value may
    ''' return either name, so compare values rather than names.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("CEMS calculation method--- § 98.33(a)(5)(iii)")> CEMS_ = CEMScalculationmethod9833a5iii
End Enum

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Enum Part75BiogenicEmissionsIndicatorList

    ''' <summary>
    ''' The string is split with &amp; only to keep the line short; the parts join into one
    ''' constant, so the XML text has no break at the join.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("Biogenic carbon dioxide emissions from Part 75 methods excluded from annual G" & _
        "HG emissions")> _
    BiogeniccarbondioxideemissionsfromPart75methodsexcludedfromannualGHGemissions

    <System.Xml.Serialization.XmlEnumAttribute("Biogenic carbon dioxide emissions from Part 75 methods included in annual GHG em" & _
        "issions")> _
    BiogeniccarbondioxideemissionsfromPart75methodsincludedinannualGHGemissions

    <System.Xml.Serialization.XmlEnumAttribute("No Part 75 methods used")> _
    NoPart75methodsused
End Enum

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Enum OtherGasGHGGroupList

    ''' <summary>
    ''' Being first, blank has value 0 and is therefore the value of any field of this type that was
    ''' never assigned.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    blank

    <System.Xml.Serialization.XmlEnumAttribute("Fully fluorinated GHGs")> _
    FullyfluorinatedGHGs

    <System.Xml.Serialization.XmlEnumAttribute("Saturated hydrofluorocarbons (HFCs) with 2 or fewer carbon-hydrogen bonds")> _
    SaturatedhydrofluorocarbonsHFCswith2orfewercarbonhydrogenbonds

    <System.Xml.Serialization.XmlEnumAttribute("Saturated HFCs with 3 or more carbon-hydrogen bonds")> _
    SaturatedHFCswith3ormorecarbonhydrogenbonds

    <System.Xml.Serialization.XmlEnumAttribute("Saturated hydrofluoroethers (HFEs) and hydrochlorofluoroethers (HCFEs) with 1 c" & _
        "arbon-hydrogen bond")> _
    SaturatedhydrofluoroethersHFEsandhydrochlorofluoroethersHCFEswith1carbonhydrogenbond

    <System.Xml.Serialization.XmlEnumAttribute("Saturated HFEs and HCFEs with 2 carbon-hydrogen bonds")> _
    SaturatedHFEsandHCFEswith2carbonhydrogenbonds

    <System.Xml.Serialization.XmlEnumAttribute("Saturated HFEs and HCFEs with 3 or more carbon-hydrogen bonds")> _
    SaturatedHFEsandHCFEswith3ormorecarbonhydrogenbonds

    <System.Xml.Serialization.XmlEnumAttribute("Fluorinated formates")> _
    Fluorinatedformates

    <System.Xml.Serialization.XmlEnumAttribute("Fluorinated acetates, carbonofluoridates, and fluorinated alcohols other than fl" & _
        "uorotelomer alcohols")> _
    Fluorinatedacetatescarbonofluoridatesandfluorinatedalcoholsotherthanfluorotelomeralcohols

    <System.Xml.Serialization.XmlEnumAttribute("Unsaturated perfluorocarbons (PFCs), unsaturated HFCs, unsaturated hydrochlorofluo" & _
        "rocarbons (HCFCs), unsaturated halogenated ethers, unsaturated halogenated esters" & _
        ", fluorinated aldehydes, and fluorinated ketones")> _
    UnsaturatedperfluorocarbonsPFCsunsaturatedHFCsunsaturatedhydrochlorofluorocarbonsHCFCsunsaturatedhalogenatedethersunsaturatedhalogenatedestersfluorinatedaldehydesandfluorinatedketones

    <System.Xml.Serialization.XmlEnumAttribute("Fluorotelomer alcohols")> _
    Fluorotelomeralcohols

    <System.Xml.Serialization.XmlEnumAttribute("Fluorinated GHGs with carbon-iodine bond(s)")> _
    FluorinatedGHGswithcarboniodinebonds

    <System.Xml.Serialization.XmlEnumAttribute("Other fluorinated GHGs")> _
    OtherfluorinatedGHGs
End Enum

''' <summary>
''' Numbered in declaration order: CEMS is 0, Equation G-1 is 1, Equation G-4 is 2 and LME is 3.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Enum Part75MethodologyList

    ''' <summary>
    ''' With no XmlEnum attribute, this member is written and read under its own name.
    ''' </summary>
    CEMS

    <System.Xml.Serialization.XmlEnumAttribute("Appendix G, Equation G-1")> _
    AppendixGEquationG1

    <System.Xml.Serialization.XmlEnumAttribute("Appendix G, Equation G-4")> _
    AppendixGEquationG4

    <System.Xml.Serialization.XmlEnumAttribute("LME (§75.19(c)(4)(iii))")> _
    LME7519c4iii
    ' Spellings used by the GHG program; XmlIgnore keeps them out of the XML mapping.
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("CEMS")> CEM = CEMS
    ''' <summary>
    ''' CEM is 0 and G4 is 2, matching CEMS and the Equation G-4 member, so setting either alias
    ''' yields the same XML as its canonical member.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("Appendix G, Equation G-4")> G4 = AppendixGEquationG4
End Enum

''' <summary>
''' Numbered Appendix D 0, LME 1 and CEMS 2; CEMS is 0 in Part75MethodologyList, so casting a value
''' between the two enums changes its meaning.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.SerializableAttribute(), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Enum Part75HeatInputMethodList

    <System.Xml.Serialization.XmlEnumAttribute("Appendix D")> _
    AppendixD

    <System.Xml.Serialization.XmlEnumAttribute("LME---40 CFR 75.19")> _
    LME40CFR7519

    ''' <summary>
    ''' CEMS has value 2 and is written under its own name; the CEM alias that follows shares that
    ''' value.
    ''' </summary>
    CEMS
    ' Spellings used by the GHG program; XmlIgnore keeps them out of the XML mapping.
    <System.Xml.Serialization.XmlIgnore(), System.Xml.Serialization.XmlEnum("CEMS")> CEM = CEMS
End Enum
