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

    ' Caller spellings of the members above.
    CO2HCA = CO2
    ''' <summary>
    ''' HIA holds 4, the value of HI. Each alias names an existing member rather than a number, so
    ''' if members are inserted above and the automatic numbering shifts, the alias still follows
    ''' its member.
    ''' </summary>
    HIA = HI
    ''' <summary>
    ''' CO2_MASS equals CO2 (0), not CO2M (2), so a comparison against it matches CO2. Two names now
    ''' share the value 0, so Enum.ToString or Enum.GetName on that value may give either name, and
    ''' text built from the name is not fixed.
    ''' </summary>
    CO2_MASS = CO2
    ''' <summary>
    ''' CO2_PCT equals CO2C, which is 1 here. MonitorHourlyParameterCodeType also has a CO2_PCT, but
    ''' there it is 0, so casting a value between the two enums by number does not keep the name.
    ''' </summary>
    CO2_PCT = CO2C
    ''' <summary>
    ''' SO2RMXP takes SO2R's value, 11. SO2R is the last plain member, so a member added below this
    ''' line without an initializer would get 12 and stay distinct.
    ''' </summary>
    SO2RMXP = SO2R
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

    ' Caller spellings of the members above.
    LowMassSO2ReleaseRate = MIX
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

    ' Caller spellings of the members above.
    CO2_RATE = CO2
    ''' <summary>
    ''' DENSITY equals DENSOIL (1). The aliases add no new values: the enum still has nine distinct
    ''' numbers, 0 for CO2 through 8 for SULFUR, and GCV (3) and HI (4) have no second name.
    ''' </summary>
    DENSITY = DENSOIL
    ''' <summary>
    ''' FD_OR_FC_FACTOR equals FC, value 2.
    ''' </summary>
    FD_OR_FC_FACTOR = FC
    ''' <summary>
    ''' NOXRATEAEPERFUELTYPE equals NOXR, value 5.
    ''' </summary>
    NOXRATEAEPERFUELTYPE = NOXR
    ''' <summary>
    ''' SO2_DEFAULT_RATE equals SO2R (7), while SO2_GAS_RATE below equals SO2 (6); the two aliases
    ''' point at different members.
    ''' </summary>
    SO2_DEFAULT_RATE = SO2R
    SO2_GAS_RATE = SO2
    ''' <summary>
    ''' SULFURCONTENT equals SULFUR (8), the highest value, so a plain member added after it would
    ''' get 9 and stay distinct.
    ''' </summary>
    SULFURCONTENT = SULFUR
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

    ' Caller spellings of the members above.
    Undefined = novalue
    ''' <summary>
    ''' BTUPSCF equals BTUHSCF, value 3. That count starts with novalue at 0, and each plain member
    ''' is one higher than the member before it.
    ''' </summary>
    BTUPSCF = BTUHSCF
    ''' <summary>
    ''' KSCF equals BTUSCF (7). KGAL below equals BTUGAL (2), and TBH equals BTUBBL (1). Each alias
    ''' takes its target's number and nothing else.
    ''' </summary>
    KSCF = BTUSCF
    KGAL = BTUGAL
    TBH = BTUBBL
    ''' <summary>
    ''' TM3 equals BTUM3, value 6.
    ''' </summary>
    TM3 = BTUM3
    ''' <summary>
    ''' LBPHR equals LBHR (11), and MMBTUPHR below equals MMBTUHR (15).
    ''' </summary>
    LBPHR = LBHR
    MMBTUPHR = MMBTUHR
    ''' <summary>
    ''' PCTWT equals PCT, value 16.
    ''' </summary>
    PCTWT = PCT
    SCFMMBTU = SCFCBTU
    ''' <summary>
    ''' TONPHR equals TNHR (18), the last plain member, so a member added after this line without an
    ''' initializer would get 19.
    ''' </summary>
    TONPHR = TNHR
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

    ' Caller spellings of the members above.
    Item0 = value0
    ''' <summary>
    ''' Item1 equals value1 (1). value0 and value1 carry explicit numbers and the XmlEnumAttribute
    ''' texts "0" and "1", so the stored number and the written text match.
    ''' </summary>
    Item1 = value1
    ''' <summary>
    ''' OffLine, Item0 and Pass below all equal value0 (0). A test such as x = IndicatorType.Pass is
    ''' therefore also true when x was set through OffLine or Item0, or never set, since an unset
    ''' field of this type holds 0.
    ''' </summary>
    OffLine = value0
    ''' <summary>
    ''' OnLine, Item1 and Fail all equal value1 (1), and they cannot be told apart once stored.
    ''' </summary>
    OnLine = value1
    Pass = value0
    ''' <summary>
    ''' Fail is 1 and Pass is 0. novalue (-1) has no alias, so it is reached only by its own name or
    ''' by casting -1.
    ''' </summary>
    Fail = value1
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

    ' Caller spellings of the members above.
    SO2_LME_MASS = SO2RH
    SO2_MATS_HOUR_REP = SO2RE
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

    ' Caller spellings of the members above.
    Item = novalue
    ''' <summary>
    ''' None, Item and Operating all hold 0, the same number as novalue, and cannot be told apart
    ''' from it once stored.
    ''' </summary>
    None = novalue
    ''' <summary>
    ''' Operating is 0, so an operating hour and an unset flag are the same value.
    ''' </summary>
    Operating = novalue
    ''' <summary>
    ''' Shutdown equals D (1).
    ''' </summary>
    Shutdown = D
    ''' <summary>
    ''' Startup equals U (2), the highest value. A member added after this line without an
    ''' initializer would get 3.
    ''' </summary>
    Startup = U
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

    ' Caller spellings of the members above.
    Item0 = novalue
    ''' <summary>
    ''' MOD1 equals modc01. novalue is 0, and each modcNN is numbered to match its code, with
    ''' explicit jumps at modc32 and modc53. The underlying number therefore equals the code: modc17
    ''' is 17 and modc53 is 53. No member has 27 to 31 or 49 to 52.
    ''' </summary>
    MOD1 = modc01
    MOD2 = modc02
    MOD3 = modc03
    MOD4 = modc04
    ''' <summary>
    ''' MOD14 equals modc14 (14). Not every code has a MOD alias; among others, 5 to 13, 15 and 23
    ''' to 26 have none.
    ''' </summary>
    MOD14 = modc14
    MOD16 = modc16
    MOD17 = modc17
    ''' <summary>
    ''' Item17 and MOD17 both equal modc17 (17).
    ''' </summary>
    Item17 = modc17
    MOD18 = modc18
    MOD19 = modc19
    MOD20 = modc20
    MOD21 = modc21
    MOD22 = modc22
    ''' <summary>
    ''' MOD53 equals modc53. Its 53 comes from the explicit initializer on modc53, not from counting
    ''' on after modc48.
    ''' </summary>
    MOD53 = modc53
    MOD54 = modc54
    ''' <summary>
    ''' This alias and MOD21 both equal modc21 (21).
    ''' </summary>
    ValueAdjustedtoSubstitutetoData = modc21
    ''' <summary>
    ''' Equals modc06 (6). Each descriptive alias from here down maps to one modcNN and adds no
    ''' numbers.
    ''' </summary>
    RATARelativeAccuracyTestAuditPeriod = modc06
    FailureofRAQAAFailureofRATAasrequiredbyQA = modc07
    FailureofRACGAFailureof7DayPurgeCheck = modc08
    ''' <summary>
    ''' Equals modc09 (9).
    ''' </summary>
    Failureof7DayCal = modc09
    InabilitytoValidateRATAorSAQA = modc10
    Inabilitytovalidatedataforsubstitution = modc11
    DataInvalidbecauseoftheeffectsofNOxw2 = modc12
    ''' <summary>
    ''' Equals modc13 (13).
    ''' </summary>
    Pollutantratedataorcorrectionfactornotavailable = modc13
    ''' <summary>
    ''' Equals modc15 (15). This is the last entry, so a plain member added after it with no
    ''' initializer would get 16 and share that number with modc16; give any new member an explicit
    ''' value.
    ''' </summary>
    FailureofDataInvalidationPeriodinitiatedbyanyotherPollutantMonitoringSystem = modc15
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

    ' Caller spellings of the members above.
    Item = novalue
    ''' <summary>
    ''' Unknown and Item both equal novalue (0), which is also the value of an unset field of this
    ''' type.
    ''' </summary>
    Unknown = novalue
    ''' <summary>
    ''' Dry equals D (1).
    ''' </summary>
    Dry = D
    ''' <summary>
    ''' Wet equals W (2). A member added after it with no initializer would get 3, a new number.
    ''' </summary>
    Wet = W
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

    ' Caller spellings of the members above.
    CO2 = CO2C
    ''' <summary>
    ''' CO2_PCT equals CO2C, which is 0 here because CO2C is the first member; the same name is 1 in
    ''' DerivedHourlyParameterCodeType. An unset field of this type therefore reads as CO2C.
    ''' </summary>
    CO2_PCT = CO2C
    ''' <summary>
    ''' FlowRate equals FLOW (1).
    ''' </summary>
    FlowRate = FLOW
    ''' <summary>
    ''' Moisture equals H2O (2).
    ''' </summary>
    Moisture = H2O
    ''' <summary>
    ''' NOX equals NOXC (3). DerivedHourlyParameterCodeType has its own NOX member with value 6, so
    ''' the name means a different number in each enum.
    ''' </summary>
    NOX = NOXC
    ''' <summary>
    ''' O2 equals O2C (4).
    ''' </summary>
    O2 = O2C
    ''' <summary>
    ''' SO2 equals SO2C (5), the highest value.
    ''' </summary>
    SO2 = SO2C
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum MonthType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1")> _
    Item1 = 1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2")> _
    Item2 = 2
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3")> _
    Item3 = 3
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("4")> _
    Item4 = 4
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("5")> _
    Item5 = 5
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("6")> _
    Item6 = 6
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("7")> _
    Item7 = 7
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("8")> _
    Item8 = 8
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("9")> _
    Item9 = 9
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("10")> _
    Item10 = 10
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("11")> _
    Item11 = 11
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("12")> _
    Item12 = 12
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum NSPS4TCO2EmissionRateUOMCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    KgPerMegawattHour
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum NSPS4TElectricalLoadCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    N
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum NSPS4TEmissionStandardCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    T12OM
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum NSPS4TMODUSUOMCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum OperatingConditionCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    E
    
    '''<remarks/>
    M
    
    '''<remarks/>
    N
    
    '''<remarks/>
    U
    
    '''<remarks/>
    W
    
    '''<remarks/>
    X
    
    '''<remarks/>
    Y
    
    '''<remarks/>
    Z
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum QuarterType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1")> _
    Q1 = 1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2")> _
    Q2 = 2
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3")> _
    Q3 = 3
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("4")> _
    Q4 = 4

    ' Caller spellings of the members above.
    Quarter1 = Q1
    ''' <summary>
    ''' Quarter2 equals Q2 (2). Q1 to Q4 are numbered 1 to 4 to match their XML text, so no member
    ''' has 0, and an unset field of this type holds a value that matches no name.
    ''' </summary>
    Quarter2 = Q2
    Quarter3 = Q3
    ''' <summary>
    ''' Quarter4 equals Q4 (4).
    ''' </summary>
    Quarter4 = Q4
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum SamplingRateUOMCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum SODMassCodeType As Integer
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue = -1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("0")> _
    Item0 = 0
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1")> _
    Item1 = 1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2")> _
    Item2 = 2
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3")> _
    Item3 = 3
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("4")> _
    Item4 = 4
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("5")> _
    Item5 = 5
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("6")> _
    Item6 = 6
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("7")> _
    Item7 = 7
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("8")> _
    Item8 = 8
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("9")> _
    Item9 = 9

    ' Caller spellings of the members above.
    FuelAnalysisCalculatedfromHourlyMassMeasurement = Item2
    ''' <summary>
    ''' This alias equals Item4 (4). Because it comes after an explicit alias, a plain member added
    ''' after it would be numbered 5 and collide with Item5.
    ''' </summary>
    DefaultValueorlookuptableorfixedvalue = Item4
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum SODVolumetricCodeType As Integer
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue = -1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("0")> _
    Item0 = 0
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1")> _
    Item1 = 1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2")> _
    Item2 = 2
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3")> _
    Item3 = 3
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("4")> _
    Item4 = 4
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("5")> _
    Item5 = 5
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("6")> _
    Item6 = 6
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("7")> _
    Item7 = 7
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("8")> _
    Item8 = 8
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("9")> _
    Item9 = 9

    ' Caller spellings of the members above.
    None_Code0 = Item0
    ''' <summary>
    ''' Equals Item2 (2). None_Code0 above equals Item0 (0), which is the value of an unset field,
    ''' while novalue is -1.
    ''' </summary>
    FuelAnalysisCalculatedfromHourlyMassMeasurement = Item2
    DefaultValueorlookuptableorfixedvalue = Item4
    ''' <summary>
    ''' Equals Item6 (6). A plain member added after this line with no initializer would get 7, the
    ''' same as Item7.
    ''' </summary>
    FuelUseAndMonitorCertification_Code6 = Item6
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum SorbentTrapAPSCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum SummaryValueParameterCodeType
    
    '''<remarks/>
    CO2M
    
    '''<remarks/>
    CO2MS
    
    '''<remarks/>
    HIT
    
    '''<remarks/>
    MATS_TEST_REPORTED
    
    '''<remarks/>
    NOXM
    
    '''<remarks/>
    NOXR
    
    '''<remarks/>
    OPMASS
    
    '''<remarks/>
    OPTIME
    
    '''<remarks/>
    SO2M

    ' Caller spellings of the members above.
    CO2 = CO2M
    ''' <summary>
    ''' co2bio equals CO2MS (1). VB identifiers ignore case, so code may also write it as CO2BIO and
    ''' reach the same member.
    ''' </summary>
    co2bio = CO2MS
    ''' <summary>
    ''' HEAT equals HIT (2).
    ''' </summary>
    HEAT = HIT
    ''' <summary>
    ''' H2MR also equals HIT (2).
    ''' </summary>
    H2MR = HIT
    ''' <summary>
    ''' hi is a third alias of HIT (2). Since VB ignores case, SummaryValueParameterCodeType.HI in
    ''' code resolves to this member. A plain member added below would get 3, the value of
    ''' MATS_TEST_REPORTED.
    ''' </summary>
    hi = HIT
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum TestResultCodeType
    
    '''<remarks/>
    ABORTED
    
    '''<remarks/>
    FAILED
    
    '''<remarks/>
    FAILEDOOC
    
    '''<remarks/>
    INC
    
    '''<remarks/>
    PASSAPS
    
    '''<remarks/>
    PASSED

    ' Caller spellings of the members above.
    AbortedTestPassing = ABORTED
    ''' <summary>
    ''' Fail equals FAILED (1). An unset field of this type holds 0, which is ABORTED.
    ''' </summary>
    Fail = FAILED
    ''' <summary>
    ''' FailureOneOrMoreGases also equals FAILED (1).
    ''' </summary>
    FailureOneOrMoreGases = FAILED
    ''' <summary>
    ''' Invalid and NotComplete below both equal INC (3).
    ''' </summary>
    Invalid = INC
    NotComplete = INC
    ''' <summary>
    ''' AccuracyAndAPS equals PASSAPS (4).
    ''' </summary>
    AccuracyAndAPS = PASSAPS
    ''' <summary>
    ''' This alias also equals PASSAPS (4), so comparing a result against it is true for PASSAPS.
    ''' </summary>
    Failure20PercentReadingOrGreater = PASSAPS
    ''' <summary>
    ''' Pass equals PASSED (5). FAILEDOOC (2) has no alias.
    ''' </summary>
    Pass = PASSED
    ''' <summary>
    ''' PassOnInitialTest also equals PASSED (5), the highest value.
    ''' </summary>
    PassOnInitialTest = PASSED
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum TrainQAStatusCodeType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute()> _
Public Enum VolumetricUnitsOfMeasureType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")> _
    novalue
    
    '''<remarks/>
    BBLHR
    
    '''<remarks/>
    GALHR
    
    '''<remarks/>
    HSCF
    
    '''<remarks/>
    M3HR
    
    '''<remarks/>
    SCF
    
    '''<remarks/>
    SCFH

    ' Caller spellings of the members above.
    Undefined = novalue
End Enum
