Option Strict On
Option Explicit On

' Code types of the monitoring plan schema. Where a code is not a plain name, XmlEnum gives
' the text the plan file holds.

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum AcquisitionMethodCodeType
    ''' <summary>
    ''' XmlEnum("") ties novalue to empty text in the file, and as the first member it is 0, the
    ''' default of any unset field; Enum.Parse goes by member names and ignores XmlEnum, so it
    ''' parses "novalue", not "".
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    CF
    DAHS
    GF
    PEI
    PT
    ' Caller spellings of the members above.
    AutomatedDataAcquisitionandHandlingSystem = DAHS
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum AnalyzerRangeCodeType
    ''' <summary>
    ''' There is no empty member here, so H is 0 and an unset AnalyzerRangeCodeType reads as H
    ''' rather than as absent.
    ''' </summary>
    H
    L
    DUAL
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum BasisCodeType
    ''' <summary>
    ''' Values: novalue 0, B 1, D 2, W 3, and H, which follows W, 4; H has no XmlEnum and is written
    ''' under its own name.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    B
    D
    W
    ' Caller spellings with no code of their own above.
    H
    ' Caller spellings of the members above.
    none = novalue
    ''' <summary>
    ''' none, UNDEFINED, NotSet, NULL, Unknown, NA, NA_ and _NONE all equal novalue (0), so testing
    ''' against any of them is the same test; ToString of 0 may return any of the nine names.
    ''' </summary>
    UNDEFINED = novalue
    NotSet = novalue
    NULL = novalue
    Unknown = novalue
    NA = novalue
    NA_ = novalue
    _NONE = novalue
    ''' <summary>
    ''' BOTH, DryAndWet, WetDry and DefaultNoMissing all equal B (1); DRY and DryBasis equal D (2);
    ''' WET and WetBasis equal W (3).
    ''' </summary>
    BOTH = B
    DryAndWet = B
    WetDry = B
    DRY = D
    DryBasis = D
    WET = W
    WetBasis = W
    DefaultNoMissing = B
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum BypassApproachCodeType
    ''' <summary>
    ''' novalue 0 for empty text, BYMAX 1, BYMAXFS 2.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    BYMAX
    BYMAXFS
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum CalibrationSourceCodeType
    ''' <summary>
    ''' novalue is the only member, so empty text is the only value here that XmlSerializer accepts
    ''' when reading; any other text is rejected.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum CalibrationStandardCodeType
    ''' <summary>
    ''' Same shape as CalibrationSourceCodeType: only empty text reads into it.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum ComponentTypeCodeType
    ''' <summary>
    ''' No empty member: CO2 is 0, so an unset ComponentTypeCodeType reads as CO2; TEMP is 17.
    ''' </summary>
    CO2
    DAHS
    DL
    DP
    FLOW
    GFFM
    H2O
    HCL
    HF
    HG
    NOX
    O2
    OFFM
    OP
    PM
    PRB
    SO2
    TEMP
    ' Caller spellings with no code of their own above.
    CO
    ''' <summary>
    ''' The spellings after TEMP continue the count, CO 18 and NH3 19 on to SO2_OUT 28, and are
    ''' written under their own names because they carry no XmlEnum.
    ''' </summary>
    NH3
    SO3
    DARS
    GC
    HGKS
    LOADLEVEL
    NonStandard
    REC
    REC_OUT
    SO2_OUT
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum ControlCodeType
    ''' <summary>
    ''' novalue 0 for empty text; H2O and NH3 here are separate from the same names in
    ''' ComponentTypeCodeType, whose numbers differ (H2O is 2 here, 6 there).
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    DLNB
    H2O
    NH3
    SCR
    SNCR
    STM
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum DefaultParameterCodeType
    ''' <summary>
    ''' No empty member: BFF is 0 and is what an unset DefaultParameterCodeType holds; StackFlow,
    ''' after SO2X (18), is 19.
    ''' </summary>
    BFF
    BOF
    CO2N
    CO2X
    H2O
    H2ON
    H2OX
    MNHI
    MNNX
    MNOF
    MXHI
    NOCX
    NORX
    NOX
    NOXR
    O2N
    O2X
    SO2R
    SO2X
    ' Caller spellings with no code of their own above.
    StackFlow
    ' Caller spellings of the members above.
    GFF = BFF
    ''' <summary>
    ''' OILM equals BOF (1); MER, NOxRate and MercuryEmissionRate all equal NORX (12), so they
    ''' cannot be told apart once stored.
    ''' </summary>
    OILM = BOF
    NOxConcentration = NOCX
    NOxRate = NORX
    MER = NORX
    MercuryEmissionRate = NORX
    CO2CAP = CO2N
    DM = CO2N
    MAFLG_ORCOMASSEMIRATE_DILUENTCAP = CO2N
    O2CAP = O2X
    MOIS = H2O
    MOS = H2O
    MOISTDEFAULT = H2O
    MOIST_ANNFS = H2O
    MNH2O = H2ON
    MXH2O = H2OX
    ''' <summary>
    ''' HIF and SO2 both equal SO2R (17).
    ''' </summary>
    HIF = SO2R
    SO2 = SO2R
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum DefaultPurposeCodeType
    ''' <summary>
    ''' novalue 0 for empty text, then DC 1 to PM 7; DFF and MXEM follow as 8 and 9.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    DC
    F23
    LM
    MD
    MO
    PC
    PM
    ' Caller spellings with no code of their own above.
    DFF
    MXEM
    ' Caller spellings of the members above.
    Maximum = MD
    ''' <summary>
    ''' Maximum and DATASUB equal MD (4); BACKUP, MATS and UseAtAllTimes equal DC (1); MS, MATSTACK
    ''' and NoReplacementAvail equal PM (7).
    ''' </summary>
    DATASUB = MD
    MEC = F23
    BACKUP = DC
    MATS = DC
    UseAtAllTimes = DC
    MS = PM
    MATSTACK = PM
    NoReplacementAvail = PM
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum DefaultSourceCodeType
    ''' <summary>
    ''' novalue 0 for empty text, then DATA 1, DEF 2, TEST 3.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    DATA
    DEF
    TEST
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum DefaultUnitsOfMeasureCodeType
    ''' <summary>
    ''' novalue 0 for empty text, then BBLHR 1 through SCFH 10.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    BBLHR
    GALHR
    HSCF
    LBHR
    LBMMBTU
    M3HR
    MMBTUHR
    PCT
    PPM
    SCFH
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum EquationCodeType
    ''' <summary>
    ''' Members carry XmlEnum text such as "19-1" or "F-23", which is what the file holds;
    ''' Enum.Parse and ToString use the member names (Item191, F23), so converting file text needs
    ''' the XmlEnum mapping rather than Enum.Parse.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> Blank
    ''' <summary>
    ''' Blank is 0 and stands for empty text; Item191 is 1, and the count runs to D15A at 48.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("19-1")> Item191
    <System.Xml.Serialization.XmlEnumAttribute("19-2")> Item192
    <System.Xml.Serialization.XmlEnumAttribute("19-3")> Item193
    <System.Xml.Serialization.XmlEnumAttribute("19-3D")> Item193D
    <System.Xml.Serialization.XmlEnumAttribute("19-4")> Item194
    <System.Xml.Serialization.XmlEnumAttribute("19-5")> Item195
    <System.Xml.Serialization.XmlEnumAttribute("19-5D")> Item195D
    <System.Xml.Serialization.XmlEnumAttribute("19-6")> Item196
    <System.Xml.Serialization.XmlEnumAttribute("19-7")> Item197
    <System.Xml.Serialization.XmlEnumAttribute("19-8")> Item198
    <System.Xml.Serialization.XmlEnumAttribute("19-9")> Item199
    <System.Xml.Serialization.XmlEnumAttribute("D-2")> D2
    <System.Xml.Serialization.XmlEnumAttribute("D-3")> D3
    <System.Xml.Serialization.XmlEnumAttribute("D-4")> D4
    <System.Xml.Serialization.XmlEnumAttribute("D-5")> D5
    <System.Xml.Serialization.XmlEnumAttribute("D-6")> D6
    <System.Xml.Serialization.XmlEnumAttribute("D-8")> D8
    <System.Xml.Serialization.XmlEnumAttribute("E-2")> E2
    <System.Xml.Serialization.XmlEnumAttribute("F-1")> F1
    <System.Xml.Serialization.XmlEnumAttribute("F-2")> F2
    <System.Xml.Serialization.XmlEnumAttribute("F-5")> F5
    <System.Xml.Serialization.XmlEnumAttribute("F-6")> F6
    <System.Xml.Serialization.XmlEnumAttribute("F-7A")> F7A
    <System.Xml.Serialization.XmlEnumAttribute("F-8")> F8
    <System.Xml.Serialization.XmlEnumAttribute("F-11")> F11
    <System.Xml.Serialization.XmlEnumAttribute("F-14A")> F14A
    <System.Xml.Serialization.XmlEnumAttribute("F-14B")> F14B
    <System.Xml.Serialization.XmlEnumAttribute("F-15")> F15
    <System.Xml.Serialization.XmlEnumAttribute("F-16")> F16
    <System.Xml.Serialization.XmlEnumAttribute("F-17")> F17
    <System.Xml.Serialization.XmlEnumAttribute("F-18")> F18
    <System.Xml.Serialization.XmlEnumAttribute("F-19")> F19
    <System.Xml.Serialization.XmlEnumAttribute("F-19V")> F19V
    <System.Xml.Serialization.XmlEnumAttribute("F-20")> F20
    <System.Xml.Serialization.XmlEnumAttribute("F-21D")> F21D
    <System.Xml.Serialization.XmlEnumAttribute("F-23")> F23
    <System.Xml.Serialization.XmlEnumAttribute("F-24A")> F24A
    <System.Xml.Serialization.XmlEnumAttribute("F-26A")> F26A
    <System.Xml.Serialization.XmlEnumAttribute("F-26B")> F26B
    <System.Xml.Serialization.XmlEnumAttribute("F-31")> F31
    <System.Xml.Serialization.XmlEnumAttribute("G-4")> G4
    <System.Xml.Serialization.XmlEnumAttribute("G-4A")> G4A
    <System.Xml.Serialization.XmlEnumAttribute("M-1K")> M1K
    <System.Xml.Serialization.XmlEnumAttribute("S-2")> S2
    <System.Xml.Serialization.XmlEnumAttribute("S-3")> S3
    <System.Xml.Serialization.XmlEnumAttribute("S-4")> S4
    <System.Xml.Serialization.XmlEnumAttribute("D-12")> D12
    <System.Xml.Serialization.XmlEnumAttribute("D-15A")> D15A
    ' Caller spellings with no code of their own above.
    PM1
    ''' <summary>
    ''' PM1 to EmissionRateDefaultNaturalGasSO2 continue as 49 to 52 and are written under their
    ''' member names since they carry no XmlEnum.
    ''' </summary>
    PM2
    PM3
    EmissionRateDefaultNaturalGasSO2
    ' Caller spellings of the members above.
    HeatInputFlow = F20
    ''' <summary>
    ''' Null equals Blank (0); F1996_19_6 and F19_6 equal Item196 (8), and the 19-7 and 19-8
    ''' spellings likewise equal 9 and 10.
    ''' </summary>
    Null = Blank
    F1996_19_6 = Item196
    F1996_19_7 = Item197
    F1996_19_8 = Item198
    F19_6 = Item196
    F19_7 = Item197
    F19_8 = Item198
    F_24A = F24A
    F_26A = F26A
    F_26B = F26B
    ''' <summary>
    ''' EmissionRateDefault is D5 (15), EmissionRateMolWtRICH D4 (14), HeatInputRateFromFuelFlow D6
    ''' (16).
    ''' </summary>
    EmissionRateDefault = D5
    EmissionRateMolWtRICH = D4
    HeatInputRateFromFuelFlow = D6
    F_21D_CommonPipeHeatInput_Appor_UnitLevelFuel_Flow_Meas = F21D
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum FormulaParameterCodeType
    ''' <summary>
    ''' Here the empty-text member is named none rather than novalue; it is still 0.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> none
    CO2
    CO2C
    FC
    FD
    FW
    H2O
    HI
    NOX
    NOXR
    OILM
    PMRE
    PMRH
    SO2
    SO2RE
    SO2RH
    ' Caller spellings with no code of their own above.
    LBMMBTU
    ''' <summary>
    ''' LBMMBTU and LBMWH continue after SO2RH as 16 and 17.
    ''' </summary>
    LBMWH
    ' Caller spellings of the members above.
    F25 = SO2RE
    ''' <summary>
    ''' F25 equals SO2RE (14) and F26 equals SO2RH (15).
    ''' </summary>
    F26 = SO2RH
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum FuelCodeType
    ''' <summary>
    ''' No empty member: NFS is 0 and MIX 29. The order matches SystemFuelCodeType member for
    ''' member, so those two convert by number, but UnitFuelCodeType lacks NFS and MIX and starts at
    ''' BFG 0, so conversions to it go by name, as FuelCodes.StringToUnitFuelCodeType does.
    ''' </summary>
    NFS
    BFG
    BUT
    C
    CDG
    COG
    CRF
    DGG
    DSL
    LFG
    LPG
    MSW
    NNG
    OGS
    OIL
    OOL
    OSF
    PDG
    PNG
    PRG
    PRP
    PRS
    PTC
    R
    RFG
    SRG
    TDF
    W
    WL
    MIX
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum IndicatorCodeType
    ''' <summary>
    ''' novalue 0, then E 1 to S 4; HighMass, LowMass and Units_13a2iMonitoringMethodNotPlanned
    ''' continue as 5 to 7.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    E
    I
    P
    S
    ' Caller spellings with no code of their own above.
    HighMass
    LowMass
    Units_13a2iMonitoringMethodNotPlanned
    ' Caller spellings of the members above.
    OperatedSeparately_1 = E
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum IndicatorType
    ''' <summary>
    ''' novalue is set to -1, so it is not the default: an unset IndicatorType is Value0, which the
    ''' file holds as "0", not as empty text.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue = -1
    <System.Xml.Serialization.XmlEnumAttribute("0")> Value0 = 0
    ''' <summary>
    ''' Value1 has no initializer and takes the next number after Value0, which is 1.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("1")> Value1
    ' Caller spellings of the members above.
    Blank = novalue
    ''' <summary>
    ''' Each alias lands on one of two values: OffLine, Pass, FALSE, No and N are all 0, while
    ''' OnLine, Fail, TRUE, Yes and Y are all 1, so Pass and FALSE are the same value.
    ''' </summary>
    OffLine = Value0
    Pass = Value0
    OnLine = Value1
    Fail = Value1
    Item0 = Value0
    [FALSE] = Value0
    No = Value0
    N = Value0
    Item1 = Value1
    [TRUE] = Value1
    Yes = Value1
    Y = Value1
    _1 = Value1
    Indicator_1 = Value1
    Rhinit = Value1
    OperatingHourOutsideDHR = Value1
    Used = Value1
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum LevelCodeType
    ''' <summary>
    ''' novalue 0 for empty text; ZERO is an alias of novalue, not a level, and None, NotDefined and
    ''' NotApplicable are the same 0.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    H
    L
    M
    ' Caller spellings of the members above.
    None = novalue
    ZERO = novalue
    NotDefined = novalue
    NotApplicable = novalue
    ''' <summary>
    ''' The HIGH spellings equal H (1), the LOW spellings L (2), and Medium, Mid, Normal and
    ''' NormalLoad equal M (3).
    ''' </summary>
    HIGH = H
    HIGH_LEVEL = H
    HighLevel = H
    LOW = L
    LOW_LEVEL = L
    LowLevel = L
    Medium = M
    Mid = M
    Normal = M
    NormalLoad = M
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum MaterialCodeType
    ''' <summary>
    ''' novalue 0 for empty text, then BRICK 1 through STEEL 6; NOTSET equals novalue.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    BRICK
    CONC
    CONCR
    COAL
    OTHER
    STEEL
    ' Caller spellings of the members above.
    NOTSET = novalue
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum MATSLEEParameterCodeType
    ''' <summary>
    ''' novalue 0, HCL 1, HF 2, HG 3; the same names in ComponentTypeCodeType are 7, 8 and 9, so
    ''' convert between the two by name.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    HCL
    HF
    HG
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum MaximumLoadUnitsOfMeasureCodeType
    ''' <summary>
    ''' novalue 0, KLBHR 1, MMBTUHR 2, MW 3; CFACTSUSD follows as 4.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    KLBHR
    MMBTUHR
    MW
    ' Caller spellings with no code of their own above.
    CFACTSUSD
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum MaxRateSourceCodeType
    ''' <summary>
    ''' novalue 0 for empty text, ADMIN 1, URV 2.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    ADMIN
    URV
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum MethodCodeType
    ''' <summary>
    ''' novalue 0, AD 1 up to PEM 15; CALC_NOXR, HG_SORBENT_MONITOR, AD4 and PMS continue as 16 to
    ''' 19.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    AD
    ADCALC
    AE
    AMS
    CALC
    CEM
    CEMF23
    F23
    LME
    MDF
    MMS
    MTB
    MWD
    NOXR
    PEM
    ' Caller spellings with no code of their own above.
    CALC_NOXR
    HG_SORBENT_MONITOR
    AD4
    PMS
    ' Caller spellings of the members above.
    Read_Directly_0 = AD
    ''' <summary>
    ''' DAHPF, F61, CPMS and CS all equal CEM (6), and Read_Directly_0 equals AD (1).
    ''' </summary>
    DAHPF = CEM
    F61 = CEM
    CPMS = CEM
    CS = CEM
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum MethodParameterCodeType
    ''' <summary>
    ''' No empty member: CO2 is 0 and the default, SO2RH is 20, and EP, INLHT2OA and the rest
    ''' continue from 21.
    ''' </summary>
    CO2
    CO2M
    H2O
    HCLRE
    HCLRH
    HFRE
    HFRH
    HGRE
    HGRH
    HI
    HIT
    NOX
    NOXM
    NOXR
    OP
    PMRE
    PMRH
    SO2
    SO2M
    SO2RE
    SO2RH
    ' Caller spellings with no code of their own above.
    EP
    INLHT2OA
    INLSPDA
    PM
    PMC
    PMR
    PM_CFR98_53_CORR_30BLR_OP
    PM_RATE_CFR98_53_CORR
    SO2C
    SO2R
    ' Caller spellings of the members above.
    MOIS = H2O
    ''' <summary>
    ''' NOXS and Load_Flow_9 both equal HI (9); MOIS equals H2O (2) and NOXC equals NOX (11).
    ''' </summary>
    NOXS = HI
    Load_Flow_9 = HI
    NOXC = NOX
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum OperatingConditionCodeType
    ''' <summary>
    ''' novalue 0 for empty text, A 1 to X 10, then MAX, MCR and NOR as 11 to 13; NotNull is an
    ''' alias of novalue, so it is 0 despite its name.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    A
    B
    C
    E
    M
    N
    P
    U
    W
    X
    ' Caller spellings with no code of their own above.
    MAX
    MCR
    NOR
    ' Caller spellings of the members above.
    NotNull = novalue
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum QualDataTypeCodeType
    ''' <summary>
    ''' No empty member: A is 0 and the default; Actual equals A and Projected equals P (2).
    ''' </summary>
    A
    D
    P
    ' Caller spellings of the members above.
    Actual = A
    Projected = P
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum QualLEEUnitsOfMeasureCodeType
    ''' <summary>
    ''' novalue 0 for empty text, then LBMMBTU 1 to LBGWH 4.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    LBMMBTU
    LBMWH
    LBTBTU
    LBGWH
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum QualTestCodeType
    ''' <summary>
    ''' novalue 0 for empty text, then INITIAL 1 and RETEST 2.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    INITIAL
    RETEST
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum QualTypeCodeType
    ''' <summary>
    ''' No empty member: COMPLEX is 0 and what an unset value holds; SK is 8, and C18 onward
    ''' continue from 9.
    ''' </summary>
    COMPLEX
    GF
    HGAVG
    LEEG
    LEECON
    LMEA
    LMES
    PK
    SK
    ' Caller spellings with no code of their own above.
    C18
    C1A
    C6A
    CONVERT
    Equivalency
    Frequent_Ops
    HgSorbentFiring
    LMEQA
    LMETEST
    ParameterWindBack
    PEAK_ONLY_BACKUP_SYSTEM
    PM
    ' Caller spellings of the members above.
    GasFiring = GF
    ''' <summary>
    ''' PEAK and Peaking equal PK (7); Seasonal and SeasonalPeaking equal SK (8); GasFiring equals
    ''' GF (1).
    ''' </summary>
    PEAK = PK
    Peaking = PK
    Seasonal = SK
    SeasonalPeaking = SK
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum ShapeCodeType
    ''' <summary>
    ''' novalue 0 for empty text, CIRCLE 1, RECT 2.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    CIRCLE
    RECT
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SpanComponentTypeCodeType
    ''' <summary>
    ''' No empty member: CO2 0, FLOW 1 to SO2 8, then LELNoSystems 9 to DILUENT 12; O2dry equals O2
    ''' (6). The numbers differ from ComponentTypeCodeType, where FLOW is 4.
    ''' </summary>
    CO2
    FLOW
    HCL
    HF
    HG
    NOX
    O2
    PM
    SO2
    ' Caller spellings with no code of their own above.
    LELNoSystems
    OpacityNoSystems
    Pressure
    DILUENT
    ' Caller spellings of the members above.
    O2dry = O2
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SpanMethodCodeType
    ''' <summary>
    ''' novalue 0 for empty text, DEF 1 through TR 10.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    DEF
    FSR
    HHV
    MAX
    MEC
    MHHV
    MPC
    MPF
    OTHER
    TR
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SpanUnitsOfMeasureCodeType
    ''' <summary>
    ''' novalue 0, then ACFH 1 through UGWSCM 27; AFSEC and the rest follow from 28.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    ACFH
    ACFM
    AFPM
    AMSEC
    GRSCF
    INH2O
    KACFH
    KACFM
    KAFPM
    KSCFH
    KSCFM
    KSFPM
    LBHR
    LBMMBTU
    MACFH
    MGSCM
    MSCFH
    NGSCM
    PCT
    PPB
    PPM
    SCFH
    SCFM
    SFPM
    SMSEC
    UGSCM
    UGWSCM
    ' Caller spellings with no code of their own above.
    AFSEC
    KPPM
    MGM3
    MGNM3
    UGM3
    UGNM3
    ' Caller spellings of the members above.
    _NONE = novalue
    H2O_NULL = novalue
    ''' <summary>
    ''' Like _NONE and H2O_NULL, which are both 0, these map onto units above: Delta_P_in_H2O to
    ''' INH2O (6), PERCENT and VOLP to PCT (19), PPMV to PPM (21).
    ''' </summary>
    Delta_P_in_H2O = INH2O
    PERCENT = PCT
    VOLP = PCT
    PPMV = PPM
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SubstituteDataCodeType
    ''' <summary>
    ''' novalue 0 for empty text, FSP75 1 through SPTS 8.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    FSP75
    FSP75C
    MHHI
    NLB
    NLBOP
    OZN75
    REV75
    SPTS
    ' Caller spellings of the members above.
    Blank = novalue
    ''' <summary>
    ''' Blank through Unknown all equal novalue (0); CEM, MS, SO2 and the Standard and MDS spellings
    ''' all equal SPTS (8); AV and F23 equal FSP75 (1), and F21 equals NLB (4).
    ''' </summary>
    NULL = novalue
    None = novalue
    NotSet = novalue
    NotRequired_0 = novalue
    undefined = novalue
    Unknown = novalue
    Standard_75 = SPTS
    AV = FSP75
    CEM = SPTS
    F21 = NLB
    F23 = FSP75
    F3 = FSP75C
    MS = SPTS
    SO2 = SPTS
    MDS_75_GroupA_Rev2 = SPTS
    Standard75PercentPlusSpanCheck = SPTS
    STANDARD75ROUTINES = SPTS
    NotLoadBasedMissDataProcSec2_4_2_3_AndApprovedBinsAlt_5 = NLBOP
    NotLoadBasedMissDataProcSec2_4_2_4 = NLB
    StdMissDataRtnMsgSftwr_8 = SPTS
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SupplementalMATSMethodCodeType
    ''' <summary>
    ''' Only novalue exists here and in SupplementalMATSParameterCodeType, so empty text is the only
    ''' value XmlSerializer reads into either type.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SupplementalMATSParameterCodeType
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SystemDesignationCodeType
    ''' <summary>
    ''' novalue 0 for empty text, then B 1, CI 2, DB 3, DP 4, P 5, PB 6, RB 7, RM 8; BYP and the
    ''' other spellings follow from 9.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    B
    CI
    DB
    DP
    P
    PB
    RB
    RM
    ' Caller spellings with no code of their own above.
    BYP
    DefaultHiGas
    FSAV
    ReservePrimaryGasFlowMoni
    ' Caller spellings of the members above.
    Null = novalue
    NONE = novalue
    NotSet = novalue
    undefined = novalue
    Unknown = novalue
    ''' <summary>
    ''' Primary and PRM equal P (5); PRIMARYBYPASS and BypassApproach equal PB (6); PrimaryBackup
    ''' and BAK equal B (1); DAHS equals RM (8).
    ''' </summary>
    Primary = P
    PRIMARYBYPASS = PB
    BypassApproach = PB
    PrimaryBackup = B
    BackupNonRedundant = DB
    RedundantBackup = RB
    PRM = P
    BAK = B
    DAHS = RM
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SystemFuelCodeType
    ''' <summary>
    ''' Same members in the same order as FuelCodeType, NFS 0 to MIX 29.
    ''' </summary>
    NFS
    BFG
    BUT
    C
    CDG
    COG
    CRF
    DGG
    DSL
    LFG
    LPG
    MSW
    NNG
    OGS
    OIL
    OOL
    OSF
    PDG
    PNG
    PRG
    PRP
    PRS
    PTC
    R
    RFG
    SRG
    TDF
    W
    WL
    MIX
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SystemFuelFlowUOMCodeType
    ''' <summary>
    ''' novalue 0 for empty text; each Bbl_hr-style alias below equals its upper-case code, for
    ''' example Scf_hr is SCFH (6).
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    BBLHR
    GALHR
    HSCF
    LBHR
    M3HR
    SCFH
    ' Caller spellings of the members above.
    Bbl_hr = BBLHR
    Gal_hr = GALHR
    Lb_hr = LBHR
    M3_hr = M3HR
    Scf_hr = SCFH
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum SystemTypeCodeType
    ''' <summary>
    ''' No empty member: CO2 is 0, so an unset value reads as CO2; ST is 21, and _36, ASCII and the
    ''' rest continue from 22.
    ''' </summary>
    CO2
    FLOW
    GAS
    H2O
    H2OM
    H2OT
    HCL
    HF
    HG
    LTGS
    LTOL
    NOX
    NOXC
    NOXE
    NOXP
    O2
    OILM
    OILV
    OP
    PM
    SO2
    ST
    ' Caller spellings with no code of their own above.
    _36
    ASCII
    BFL
    CH4
    DP
    FFM_Thermal
    GAD
    GFM_UncertifiedGCV_ParametricMonitoring
    MS
    NA
    NH3
    P
    SO2AndNOX
    THG
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum UnitControlParameterCodeType
    ''' <summary>
    ''' No empty member: HG is 0; the order differs from MATSLEEParameterCodeType, where HG is 3.
    ''' </summary>
    HG
    HCL
    NOX
    PM
    SO2
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum UnitFuelCodeType
    ''' <summary>
    ''' Starts at BFG 0, one lower than BFG 1 in FuelCodeType because NFS is absent, and has no MIX.
    ''' </summary>
    BFG
    BUT
    C
    CDG
    COG
    CRF
    DGG
    DSL
    LFG
    LPG
    MSW
    NNG
    OGS
    OIL
    OOL
    OSF
    PDG
    PNG
    PRG
    PRP
    PRS
    PTC
    R
    RFG
    SRG
    TDF
    W
    WL
End Enum

'''<remarks/>
<System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>
Public Enum WAFMethodCodeType
    ''' <summary>
    ''' novalue 0 for empty text, AT 1, FT 2.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("")> novalue
    AT
    FT
End Enum
