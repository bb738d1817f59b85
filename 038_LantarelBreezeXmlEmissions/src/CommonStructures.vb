Imports System.Xml.Serialization
Imports System.Xml

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum BeginEndHourFlagType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    F
    
    '''<remarks/>
    I
    
    '''<remarks/>
    N
    
    '''<remarks/>
    T
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum DailyEmissionParameterCodeType
    
    '''<remarks/>
    CO2M
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum DerivedHourlyFuelCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    BFG
    
    '''<remarks/>
    BUT
    
    '''<remarks/>
    CDG
    
    '''<remarks/>
    COG
    
    '''<remarks/>
    DGG
    
    '''<remarks/>
    DSL
    
    '''<remarks/>
    LFG
    
    '''<remarks/>
    LPG
    
    '''<remarks/>
    MIX
    
    '''<remarks/>
    NNG
    
    '''<remarks/>
    OGS
    
    '''<remarks/>
    OIL
    
    '''<remarks/>
    OOL
    
    '''<remarks/>
    PDG
    
    '''<remarks/>
    PNG
    
    '''<remarks/>
    PRG
    
    '''<remarks/>
    PRP
    
    '''<remarks/>
    RFG
    
    '''<remarks/>
    SRG
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum DerivedHourlyParameterCodeType
    
    '''<remarks/>
    CO2
    
    '''<remarks/>
    CO2C
    
    '''<remarks/>
    CO2M
    
    '''<remarks/>
    H2O
    
    '''<remarks/>
    HI
    
    '''<remarks/>
    HIT
    
    '''<remarks/>
    NOX
    
    '''<remarks/>
    NOXM
    
    '''<remarks/>
    NOXR
    
    '''<remarks/>
    SO2
    
    '''<remarks/>
    SO2M
    
    '''<remarks/>
    SO2R
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum FuelPeriodCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    A
    
    '''<remarks/>
    MJ
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum GCVUnitsOfMeasureCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    BTUGAL
    
    '''<remarks/>
    BTULB
    
    '''<remarks/>
    BTUSCF
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum HourlyFuelFlowFuelCodeType
    
    '''<remarks/>
    BFG
    
    '''<remarks/>
    BUT
    
    '''<remarks/>
    CDG
    
    '''<remarks/>
    COG
    
    '''<remarks/>
    DGG
    
    '''<remarks/>
    DSL
    
    '''<remarks/>
    LFG
    
    '''<remarks/>
    LPG
    
    '''<remarks/>
    NNG
    
    '''<remarks/>
    OGS
    
    '''<remarks/>
    OIL
    
    '''<remarks/>
    OOL
    
    '''<remarks/>
    PDG
    
    '''<remarks/>
    PNG
    
    '''<remarks/>
    PRG
    
    '''<remarks/>
    PRP
    
    '''<remarks/>
    RFG
    
    '''<remarks/>
    SRG
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum HourlyOperatingFuelCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    BFG
    
    '''<remarks/>
    BUT
    
    '''<remarks/>
    C
    
    '''<remarks/>
    CDG
    
    '''<remarks/>
    COG
    
    '''<remarks/>
    CRF
    
    '''<remarks/>
    DGG
    
    '''<remarks/>
    DSL
    
    '''<remarks/>
    LFG
    
    '''<remarks/>
    LPG
    
    '''<remarks/>
    MIX
    
    '''<remarks/>
    NNG
    
    '''<remarks/>
    OGS
    
    '''<remarks/>
    OIL
    
    '''<remarks/>
    OOL
    
    '''<remarks/>
    OSF
    
    '''<remarks/>
    PDG
    
    '''<remarks/>
    PNG
    
    '''<remarks/>
    PRG
    
    '''<remarks/>
    PRP
    
    '''<remarks/>
    PRS
    
    '''<remarks/>
    PTC
    
    '''<remarks/>
    R
    
    '''<remarks/>
    RFG
    
    '''<remarks/>
    SRG
    
    '''<remarks/>
    TDF
    
    '''<remarks/>
    W
    
    '''<remarks/>
    WL
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum HourlyParameterFuelFlowParameterCodeType
    
    '''<remarks/>
    CO2
    
    '''<remarks/>
    DENSOIL
    
    '''<remarks/>
    FC
    
    '''<remarks/>
    GCV
    
    '''<remarks/>
    HI
    
    '''<remarks/>
    NOXR
    
    '''<remarks/>
    SO2
    
    '''<remarks/>
    SO2R
    
    '''<remarks/>
    SULFUR
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum HourlyParameterFuelFlowUnitsOfMeasureCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    BTUBBL
    
    '''<remarks/>
    BTUGAL
    
    '''<remarks/>
    BTUHSCF
    
    '''<remarks/>
    BTUKWH
    
    '''<remarks/>
    BTULB
    
    '''<remarks/>
    BTUM3
    
    '''<remarks/>
    BTUSCF
    
    '''<remarks/>
    GRHSCF
    
    '''<remarks/>
    LBBBL
    
    '''<remarks/>
    LBGAL
    
    '''<remarks/>
    LBHR
    
    '''<remarks/>
    LBM3
    
    '''<remarks/>
    LBMMBTU
    
    '''<remarks/>
    LBSCF
    
    '''<remarks/>
    MMBTUHR
    
    '''<remarks/>
    PCT
    
    '''<remarks/>
    SCFCBTU
    
    '''<remarks/>
    TNHR
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum IndicatorType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue = -1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("0")> _
    value0 = 0
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1")> _
    value1 = 1
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum InjectionProtocolCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    HGE
    
    '''<remarks/>
    HGO
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum LoadUnitsOfMeasureCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    KLBHR
    
    '''<remarks/>
    MMBTUHR
    
    '''<remarks/>
    MW
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum LongTermFuelFlowUOMCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    GAL
    
    '''<remarks/>
    LB
    
    '''<remarks/>
    SCF
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum MATSDerivedHourlyParameterCodeType
    
    '''<remarks/>
    HCLRE
    
    '''<remarks/>
    HCLRH
    
    '''<remarks/>
    HFRE
    
    '''<remarks/>
    HFRH
    
    '''<remarks/>
    HGRE
    
    '''<remarks/>
    HGRH
    
    '''<remarks/>
    SO2RE
    
    '''<remarks/>
    SO2RH
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum MATSMonitorHourlyParameterCodeType
    
    '''<remarks/>
    HCLC
    
    '''<remarks/>
    HFC
    
    '''<remarks/>
    HGC
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum MATSStartupShutdownFlagType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    D
    
    '''<remarks/>
    U
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum MODCCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("01")> _
    modc01
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("02")> _
    modc02
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("03")> _
    modc03
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("04")> _
    modc04
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("05")> _
    modc05
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("06")> _
    modc06
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("07")> _
    modc07
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("08")> _
    modc08
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("09")> _
    modc09
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("10")> _
    modc10
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("11")> _
    modc11
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("12")> _
    modc12
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("13")> _
    modc13
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("14")> _
    modc14
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("15")> _
    modc15
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("16")> _
    modc16
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("17")> _
    modc17
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("18")> _
    modc18
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("19")> _
    modc19
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("20")> _
    modc20
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("21")> _
    modc21
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("22")> _
    modc22
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("23")> _
    modc23
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("24")> _
    modc24
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("25")> _
    modc25
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("26")> _
    modc26
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("32")> _
    modc32 = 32
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("33")> _
    modc33
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("34")> _
    modc34
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("35")> _
    modc35
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("36")> _
    modc36
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("37")> _
    modc37
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("38")> _
    modc38
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("39")> _
    modc39
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("40")> _
    modc40
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("41")> _
    modc41
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("42")> _
    modc42
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("43")> _
    modc43
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("44")> _
    modc44
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("45")> _
    modc45
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("46")> _
    modc46
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("47")> _
    modc47
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("48")> _
    modc48
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("53")> _
    modc53 = 53
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("54")> _
    modc54
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("55")> _
    modc55
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum MoistureBasisType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    D
    
    '''<remarks/>
    W
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum MonitorHourlyParameterCodeType
    
    '''<remarks/>
    CO2C
    
    '''<remarks/>
    FLOW
    
    '''<remarks/>
    H2O
    
    '''<remarks/>
    NOXC
    
    '''<remarks/>
    O2C
    
    '''<remarks/>
    SO2C
End Enum
