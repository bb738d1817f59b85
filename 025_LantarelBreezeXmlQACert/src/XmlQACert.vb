Option Strict Off
Option Explicit On
Imports System.Xml.Serialization


Namespace Lantarel.Breeze.XmlQACert
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.Xml.Serialization.XmlTypeAttribute(IncludeInSchema:=False)>  _
    Public Enum USPIDChoiceType
        
        '''<remarks/>
        StackPipeID
        
        '''<remarks/>
        UnitID
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum UnitDefaultTestFuelCodeType
        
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
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum UnitDefaultTestOperatingConditionCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        A
        
        '''<remarks/>
        B
        
        '''<remarks/>
        P
        
        '''<remarks/>
        E
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum RefMethodCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2")>  _
        Item2
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("20")>  _
        Item20
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("20,3")>  _
        Item203
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("20,3A")>  _
        Item203A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("20,3B")>  _
        Item203B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("26")>  _
        Item26
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("26A")>  _
        Item26A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("29")>  _
        Item29
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2F")>  _
        Item2F
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2FH")>  _
        Item2FH
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2FJ")>  _
        Item2FJ
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2G")>  _
        Item2G
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2GH")>  _
        Item2GH
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2GJ")>  _
        Item2GJ
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2J")>  _
        Item2J
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3")>  _
        Item3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("30A")>  _
        Item30A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("30B")>  _
        Item30B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("320")>  _
        Item320
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3A")>  _
        Item3A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3B")>  _
        Item3B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("4")>  _
        Item4
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6")>  _
        Item6
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6,3")>  _
        Item63
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6,3A")>  _
        Item63A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6,3B")>  _
        Item63B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6A")>  _
        Item6A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6A,3")>  _
        Item6A3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6A,3A")>  _
        Item6A3A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6A,3B")>  _
        Item6A3B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6C")>  _
        Item6C
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6C,3")>  _
        Item6C3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6C,3A")>  _
        Item6C3A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6C,3B")>  _
        Item6C3B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7")>  _
        Item7
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7,3")>  _
        Item73
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7,3A")>  _
        Item73A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7,3B")>  _
        Item73B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7A")>  _
        Item7A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7A,3")>  _
        Item7A3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7A,3A")>  _
        Item7A3A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7A,3B")>  _
        Item7A3B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7C")>  _
        Item7C
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7C,3")>  _
        Item7C3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7C,3A")>  _
        Item7C3A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7C,3B")>  _
        Item7C3B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7D")>  _
        Item7D
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7D,3")>  _
        Item7D3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7D,3A")>  _
        Item7D3A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7D,3B")>  _
        Item7D3B
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7E")>  _
        Item7E
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7E,3")>  _
        Item7E3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7E,3A")>  _
        Item7E3A
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7E,3B")>  _
        Item7E3B
        
        '''<remarks/>
        D2H
        
        '''<remarks/>
        D6348
        
        '''<remarks/>
        M2H
        
        '''<remarks/>
        OH
        ''' <summary>
        ''' Each member from here down to Item7E19 has no initializer, so it takes the value one
        ''' above the member before it. Counting Blank as 0, OH is 58, Item2H is 59 and Item7E19 is
        ''' 65. The XmlEnumAttribute supplies the XML text "2H", because a VB name can't begin with
        ''' a digit. Inserting a plain member anywhere above shifts every one of these numbers,
        ''' which matters wherever the integer is stored or compared instead of the name.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("2H")> Item2H
        ''' <summary>
        ''' The enum has no Flags attribute, so "20,19" is a single code whose text happens to
        ''' contain a comma. It is not a combination of the members for "20" and "19", just as the
        ''' existing "20,3" entries are single codes.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("20,19")> Item2019
        <System.Xml.Serialization.XmlEnumAttribute("7,19")> Item719
        <System.Xml.Serialization.XmlEnumAttribute("7A,19")> Item7A19
        <System.Xml.Serialization.XmlEnumAttribute("7C,19")> Item7C19
        <System.Xml.Serialization.XmlEnumAttribute("7D,19")> Item7D19
        ''' <summary>
        ''' Item7E19 is the last implicitly numbered member, with value 65. New codes that need
        ''' their own number belong above the alias block that follows.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("7E,19")> Item7E19

        ' Caller spellings of the members above.
        NA = Blank
        ''' <summary>
        ''' Each alias reuses its target's value through an initializer and adds no new number.
        ''' CO2O2 and M2F both equal Item2F, which is 9. A Select Case or comparison on the value
        ''' can't tell an alias from its target, and Enum.GetName or ToString on a shared value may
        ''' return any of the names that share it.
        ''' </summary>
        CO2O2 = Item2F
        ''' <summary>
        ''' CO2O2HF and M2FH both land on Item2FH (10), and CO2O2LF and M2FJ both land on Item2FJ
        ''' (11), so each of these values has three names.
        ''' </summary>
        CO2O2HF = Item2FH
        CO2O2LF = Item2FJ
        ''' <summary>
        ''' CO2O2M2 takes Item2G's value, 12, which is the same value as M2G a few lines below.
        ''' CO2O2HB and CO2O2LB follow with 13 and 14.
        ''' </summary>
        CO2O2M2 = Item2G
        CO2O2HB = Item2GH
        CO2O2LB = Item2GJ
        ''' <summary>
        ''' The M-prefixed names give letter-led spellings of digit-led codes. M2 is Item2 (1), M3
        ''' is Item3 (16) and M4 is Item4 (22).
        ''' </summary>
        M2 = Item2
        M2F = Item2F
        M2FH = Item2FH
        M2FJ = Item2FJ
        M2G = Item2G
        M2GH = Item2GH
        M2GJ = Item2GJ
        ''' <summary>
        ''' M2J equals Item2J, 15, the last of the "2" family before the "3" codes start.
        ''' </summary>
        M2J = Item2J
        M3 = Item3
        ''' <summary>
        ''' M3A and M3B equal Item3A (20) and Item3B (21), not Item30A or Item30B (17 and 18), even
        ''' though those names sit closer to M3 in the declaration order.
        ''' </summary>
        M3A = Item3A
        M3B = Item3B
        M4 = Item4
        ''' <summary>
        ''' M6C is Item6C (31) and M6C3A is Item6C3A (33). Item6C3 (32) and Item6C3B (34) have no M
        ''' spelling here, so they can be named only through their Item members.
        ''' </summary>
        M6C = Item6C
        M6C3A = Item6C3A
        ''' <summary>
        ''' M7E equals Item7E, 51. None of the other "7" codes gets an alias in this block.
        ''' </summary>
        M7E = Item7E
        ''' <summary>
        ''' M20M3A maps to Item203A, value 4, whose XML text is "20,3A".
        ''' </summary>
        M20M3A = Item203A
        ''' <summary>
        ''' ItemM2H and ItemD2H point at the plain members M2H (57) and D2H (55), not at the
        ''' appended Item2H (59). So ItemM2H and Item2H compare unequal despite their similar names.
        ''' </summary>
        ItemM2H = M2H
        ItemD2H = D2H
        ''' <summary>
        ''' None, NOTSET and _0 join NA as further names for Blank, value 0. Zero is also what an
        ''' uninitialized field of this enum holds, and Blank's XmlEnumAttribute gives it empty XML
        ''' text.
        ''' </summary>
        None = Blank
        NOTSET = Blank
        ''' <summary>
        ''' A plain member written after this line would continue from _0, giving Blank + 1 = 1,
        ''' which is Item2's value. Any new code therefore goes with the plain members above the
        ''' aliases, or it needs an explicit initializer.
        ''' </summary>
        _0 = Blank
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum TestTypeCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7DAY")>  _
        Item7DAY
        
        '''<remarks/>
        APPE
        
        '''<remarks/>
        BCAL
        
        '''<remarks/>
        CYCLE
        
        '''<remarks/>
        DAHS
        
        '''<remarks/>
        DGFMCAL
        
        '''<remarks/>
        F2LCHK
        
        '''<remarks/>
        F2LREF
        
        '''<remarks/>
        FF2LBAS
        
        '''<remarks/>
        FF2LTST
        
        '''<remarks/>
        FFACC
        
        '''<remarks/>
        FFACCTT
        
        '''<remarks/>
        HGLINE
        
        '''<remarks/>
        HGSI3
        
        '''<remarks/>
        LEAK
        
        '''<remarks/>
        LINE
        
        '''<remarks/>
        MFMCAL
        
        '''<remarks/>
        ONOFF
        
        '''<remarks/>
        OTHER
        
        '''<remarks/>
        PEI
        
        '''<remarks/>
        PEMSACC
        
        '''<remarks/>
        QGA
        
        '''<remarks/>
        RATA
        
        '''<remarks/>
        TSCAL
        
        '''<remarks/>
        UNITDEF

        ' Daily calibration codes of the emissions file, which shares this type.
        DAYCAL
        ''' <summary>
        ''' DAYCAL and INTCHK follow UNITDEF without initializers, so counting Item7DAY as 0 they
        ''' take 25 and 26. Neither has an XmlEnumAttribute, so its XML text is the member name.
        ''' This enum has no Blank member, so an unset field of this type holds 0, which is
        ''' Item7DAY.
        ''' </summary>
        INTCHK

        ' Caller spellings of the members above.
        CAL = DAYCAL
        ''' <summary>
        ''' Item0 is an alias whose value is DAYCAL's 25, and Item2 below is INTCHK's 26. The digits
        ''' in these two names are not their values, unlike the XmlEnumAttribute-backed Item members
        ''' elsewhere in this namespace.
        ''' </summary>
        Item0 = DAYCAL
        ''' <summary>
        ''' LinearityCheck takes DAYCAL's value, 25. Linearity, LINEAR, LinearityTest and LINI all
        ''' take LINE's 15, so a comparison against LINE does not match LinearityCheck.
        ''' </summary>
        LinearityCheck = DAYCAL
        Item2 = INTCHK
        Linearity = LINE
        LINEAR = LINE
        LinearityTest = LINE
        ''' <summary>
        ''' StackFlowToLoadCheck, C06_STACK_FLOW_TO_LOAD_CHECK and SFT equal F2LCHK, 6. PREPDATA
        ''' further down is a fourth name for the same value.
        ''' </summary>
        StackFlowToLoadCheck = F2LCHK
        C06_STACK_FLOW_TO_LOAD_CHECK = F2LCHK
        SFT = F2LCHK
        ''' <summary>
        ''' F2LREF (7) is shared by C12_0_STACK_FLOW_TO_LOAD_REF, FlowToLoadReference and SFTL here,
        ''' and later by StackFlowToLoadAnalysis and FT.
        ''' </summary>
        C12_0_STACK_FLOW_TO_LOAD_REF = F2LREF
        FlowToLoadReference = F2LREF
        SFTL = F2LREF
        ''' <summary>
        ''' C22_0_RATA and RELAT below both equal RATA, 22.
        ''' </summary>
        C22_0_RATA = RATA
        ''' <summary>
        ''' FF2LTST is 9, and FuelFlowToLoadRatio further down is another name for it.
        ''' FuelFlow2LoadAnalysis and FuelFlowmeterBaseline go to FF2LBAS, 8, instead, even though
        ''' they sit among similar names.
        ''' </summary>
        FuelFlow2LoadCheck = FF2LTST
        FuelFlowtoLoadCheck = FF2LTST
        FFTL = FF2LTST
        FuelFlowToLoad = FF2LTST
        ''' <summary>
        ''' FuelFlow2LoadBaseline, FuelFlowtoLoadBaseline, FFTLBaseline, FFTLB and
        ''' Baseline_Fuel_Flow_to_Load all resolve to FF2LBAS, 8.
        ''' </summary>
        FuelFlow2LoadBaseline = FF2LBAS
        FuelFlowtoLoadBaseline = FF2LBAS
        FFTLBaseline = FF2LBAS
        FFTLB = FF2LBAS
        Baseline_Fuel_Flow_to_Load = FF2LBAS
        ''' <summary>
        ''' FFACC is 10, and FuelFlow2LoadCommissioningTest and AA also land on it. FFACC07 and
        ''' ACCTDA land on FFACCTT, 11, so the two groups stay one apart.
        ''' </summary>
        FuelFlowmeterAccuracy = FFACC
        FuelFlowAccuracy = FFACC
        FuelFlowmeterAccuracyTest = FFACC
        ''' <summary>
        ''' PEI is 19. It is shared by this alias and by BiasTest, FuelFlowBiasParameters and
        ''' PeiMatsTest.
        ''' </summary>
        FuelFlowmeteronCenterlinePEIAccuracy = PEI
        ''' <summary>
        ''' AppECorrelationTest equals APPE (1), and UnitDefaultTest equals UNITDEF (24).
        ''' </summary>
        AppECorrelationTest = APPE
        UnitDefaultTest = UNITDEF
        RELAT = RATA
        ''' <summary>
        ''' MULTI equals HGLINE, 12, not LINE, 15.
        ''' </summary>
        MULTI = HGLINE
        FFACC07 = FFACCTT
        LINI = LINE
        ''' <summary>
        ''' GAS2, LBAF and ProtocolGasVerification all resolve to OTHER, 18. Nothing in the stored
        ''' value records which of these spellings produced it.
        ''' </summary>
        GAS2 = OTHER
        LBAF = OTHER
        BiasTest = PEI
        ProtocolGasVerification = OTHER
        StackFlowToLoadAnalysis = F2LREF
        FT = F2LREF
        ''' <summary>
        ''' PREPDATA takes F2LCHK's 6.
        ''' </summary>
        PREPDATA = F2LCHK
        FuelFlow2LoadAnalysis = FF2LBAS
        FuelFlowmeterBaseline = FF2LBAS
        FuelFlowToLoadRatio = FF2LTST
        FuelFlow2LoadCommissioningTest = FFACC
        AA = FFACC
        ACCTDA = FFACCTT
        FuelFlowBiasParameters = PEI
        ''' <summary>
        ''' This is the last alias of the type. A plain member added after it would continue from
        ''' PEI, giving 20, which collides with PEMSACC.
        ''' </summary>
        PeiMatsTest = PEI
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum TestReasonCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        DIAG
        
        '''<remarks/>
        INITIAL
        
        '''<remarks/>
        QA
        
        '''<remarks/>
        RECERT

        ' Caller spellings of the members above.
        Quality_Assurance = QA
        ''' <summary>
        ''' The plain members are numbered Blank 0, DIAG 1, INITIAL 2, QA 3 and RECERT 4.
        ''' C4_RECERTIFICATION sits on 4, and the remaining aliases from Item down to
        ''' C6_RULE_MODIFICATION all sit on Blank, 0.
        ''' </summary>
        C4_RECERTIFICATION = RECERT
        ''' <summary>
        ''' Item carries no number of its own and simply equals Blank.
        ''' </summary>
        Item = Blank
        NA = Blank
        None = Blank
        NOTSET = Blank
        NoValue = Blank
        NullValue = Blank
        NoCodeApplies = Blank
        Unknown = Blank
        Missing = Blank
        ''' <summary>
        ''' MEE, NewBaseline and C6_RULE_MODIFICATION also equal Blank. Once converted, they read
        ''' the same as an empty reason code or an unset field.
        ''' </summary>
        MEE = Blank
        NewBaseline = Blank
        ''' <summary>
        ''' A plain member appended after this alias would continue from Blank and take 1, colliding
        ''' with DIAG.
        ''' </summary>
        C6_RULE_MODIFICATION = Blank
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum TestBasisCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        H
        
        '''<remarks/>
        Q

        ' Caller spellings of the members above.
        HR = H
        ''' <summary>
        ''' The plain members are numbered Blank 0, H 1 and Q 2. C01_GROSS_HEAT_RATE,
        ''' GrossHeatRateRatio and HeatRateRatio join HR on H.
        ''' </summary>
        C01_GROSS_HEAT_RATE = H
        GrossHeatRateRatio = H
        HeatRateRatio = H
        ''' <summary>
        ''' FLOW, C02_FLOW_TO_LOAD_RATIO, FuelFlowToLoadRatio and FuelFlowToLoad all equal Q, 2. The
        ''' last two spellings also exist in TestTypeCodeType, where they equal FF2LTST, 9. Because
        ''' these are separate types, the same name yields unrelated values in each.
        ''' </summary>
        FLOW = Q
        C02_FLOW_TO_LOAD_RATIO = Q
        FuelFlowToLoadRatio = Q
        FuelFlowToLoad = Q
        ''' <summary>
        ''' NA through FirstOperatingQuarterOnly all equal Blank, 0.
        ''' </summary>
        NA = Blank
        None = Blank
        NullValue = Blank
        UNKNOWN = Blank
        _UNDEFINED = Blank
        ''' <summary>
        ''' A plain member written after FirstOperatingQuarterOnly would take 1 and collide with H.
        ''' </summary>
        FirstOperatingQuarterOnly = Blank
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum RunStatusCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        NOTUSED
        
        '''<remarks/>
        RUNUSED

        ' Caller spellings of the members above.
        USED = RUNUSED
        ''' <summary>
        ''' The plain members are numbered Blank 0, NOTUSED 1 and RUNUSED 2. USED, Accepted and
        ''' CompProduction equal RUNUSED, and Rejected equals NOTUSED.
        ''' </summary>
        Accepted = RUNUSED
        Rejected = NOTUSED
        ''' <summary>
        ''' None equals Blank, the same 0 an unset field of this type holds.
        ''' </summary>
        None = Blank
        ''' <summary>
        ''' A plain member appended after CompProduction would take 3, one above RUNUSED's 2.
        ''' </summary>
        CompProduction = RUNUSED
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum TestSummaryTestResultCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        ABORTED
        
        '''<remarks/>
        EXC168H
        
        '''<remarks/>
        FAILED
        
        '''<remarks/>
        FEW168H
        
        '''<remarks/>
        INPROG
        
        '''<remarks/>
        PASSAPS
        
        '''<remarks/>
        PASSED
        ''' <summary>
        ''' INC and IGNORED follow PASSED without initializers. With Blank at 0 through PASSED at 7,
        ''' they take 8 and 9. Neither has an XmlEnumAttribute, so each is written with its member
        ''' name as XML text.
        ''' </summary>
        INC
        IGNORED

        ' Caller spellings of the members above.
        ABORT = ABORTED
        ''' <summary>
        ''' ABORT, ABT and PA equal ABORTED, 1, and PerformedNotAllCAN further down does too.
        ''' </summary>
        ABT = ABORTED
        PA = ABORTED
        ''' <summary>
        ''' Fail and C03_FAILED equal FAILED, 3, which PerformedSomeNotAllCAN below shares.
        ''' </summary>
        Fail = FAILED
        C03_FAILED = FAILED
        ''' <summary>
        ''' PS equals PASSED, 7, and INCOMPLETE equals INC, 8.
        ''' </summary>
        PS = PASSED
        INCOMPLETE = INC
        ''' <summary>
        ''' FewerThan168Hours equals FEW168H (4), and BaselineInProgress equals INPROG (5).
        ''' </summary>
        FewerThan168Hours = FEW168H
        BaselineInProgress = INPROG
        ''' <summary>
        ''' NA, None, NoCodeApplies, NullValue, Unknown, _UNDEFINED and __ all equal Blank, 0.
        ''' </summary>
        NA = Blank
        None = Blank
        NoCodeApplies = Blank
        NullValue = Blank
        Unknown = Blank
        _UNDEFINED = Blank
        __ = Blank
        ''' <summary>
        ''' C02_CHECK_NA and NoTestResultAvailable equal FEW168H, 4. C04_RECALC_FS and
        ''' WaitingForAdditionalQualifiedHours equal EXC168H, 2.
        ''' </summary>
        C02_CHECK_NA = FEW168H
        C04_RECALC_FS = EXC168H
        ''' <summary>
        ''' C07_CHECK_NA_3_RUN, PassWithBaseline and PerformedAll all take PASSED's 7.
        ''' </summary>
        C07_CHECK_NA_3_RUN = PASSED
        ''' <summary>
        ''' Pending takes INPROG's 5, the same value as BaselineInProgress.
        ''' </summary>
        Pending = INPROG
        WaitingForAdditionalQualifiedHours = EXC168H
        NoTestResultAvailable = FEW168H
        PassWithBaseline = PASSED
        PerformedAll = PASSED
        ''' <summary>
        ''' The Performed names spread over four results. PerformedAll goes to PASSED (7),
        ''' PerformedSomeNotAllPassed to PASSAPS (6), PerformedSomeNotAllCAN to FAILED (3) and
        ''' PerformedNotAllCAN to ABORTED (1).
        ''' </summary>
        PerformedSomeNotAllPassed = PASSAPS
        PerformedSomeNotAllCAN = FAILED
        PerformedNotAllCAN = ABORTED
        ''' <summary>
        ''' Every alias from PassedbywaiverofRATACorBAAS down to Diagnostic equals Blank, 0. After
        ''' conversion, these names can't be told apart from an empty result code.
        ''' </summary>
        PassedbywaiverofRATACorBAAS = Blank
        Discontinued = Blank
        NOLONGERAPPLICABLE = Blank
        Calibration = Blank
        ''' <summary>
        ''' A plain member appended after Diagnostic would continue from Blank and take 1, colliding
        ''' with ABORTED.
        ''' </summary>
        Diagnostic = Blank
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum UpscaleGasCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        HIGH
        
        '''<remarks/>
        MID
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum VolumeUnitsOfMeasureCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        BBL
        
        '''<remarks/>
        GAL
        
        '''<remarks/>
        M3
        
        '''<remarks/>
        SCF

        ' Caller spellings of the members above.
        Not_Used = Blank
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum SpanScaleCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        H
        
        '''<remarks/>
        L

        ' Caller spellings of the members above.
        HIGH = H
        ''' <summary>
        ''' The plain members are numbered Blank 0, H 1 and L 2. HIGH, HighConcScale, HighScale,
        ''' HighSpan and _1 equal H, while LOW, LowConcScale, _2 and DualRange_LowConcScale equal L.
        ''' </summary>
        LOW = L
        HighConcScale = H
        LowConcScale = L
        HighScale = H
        HighSpan = H
        ''' <summary>
        ''' _1 and _2 carry the numbers in their names, 1 and 2, and _0 below carries 0. This holds
        ''' only because Blank, H and L are declared in that order; reordering those three members
        ''' would break the match.
        ''' </summary>
        _1 = H
        _2 = L
        ''' <summary>
        ''' DualRange_LowConcScale maps to L, while DUAL at the end maps to Blank. So these two
        ''' names yield different values, 2 and 0.
        ''' </summary>
        DualRange_LowConcScale = L
        ''' <summary>
        ''' Item, NA, None, _NONE, _0, NoCodeApplies, NullValue and Unknown all resolve to Blank, 0.
        ''' </summary>
        Item = Blank
        NA = Blank
        None = Blank
        _NONE = Blank
        _0 = Blank
        NoCodeApplies = Blank
        NullValue = Blank
        Unknown = Blank
        ''' <summary>
        ''' A plain member written after DUAL would take 1, which is H's value.
        ''' </summary>
        DUAL = Blank
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum RATAFrequencyCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2QTRS")>  _
        Item2QTRS
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("4QTRS")>  _
        Item4QTRS
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("8QTRS")>  _
        Item8QTRS
        
        '''<remarks/>
        ALTSL
        
        '''<remarks/>
        OS

        ' Caller spellings of the members above.
        TWOQUARTERS = Item2QTRS
        ''' <summary>
        ''' The plain members are numbered Blank 0, Item2QTRS 1, Item4QTRS 2, Item8QTRS 3, ALTSL 4
        ''' and OS 5. TWOQUARTERS, FOURQUARTERS and EIGHTQUARTERS give letter-led names to the three
        ''' digit-led codes.
        ''' </summary>
        FOURQUARTERS = Item4QTRS
        EIGHTQUARTERS = Item8QTRS
        ''' <summary>
        ''' Biennial equals Item8QTRS, 3, the same value as EIGHTQUARTERS.
        ''' </summary>
        Biennial = Item8QTRS
        ''' <summary>
        ''' AnnualSingleLoad equals ALTSL (4), and OzoneSeasonOnlyRATA equals OS (5).
        ''' </summary>
        AnnualSingleLoad = ALTSL
        OzoneSeasonOnlyRATA = OS
        None = Blank
        _0 = Blank
        ''' <summary>
        ''' Quarterly equals Item4QTRS (2) and Annual equals Item2QTRS (1). Only these initializers
        ''' set the pairing, so a value read through Annual is the member whose XML text is "2QTRS".
        ''' </summary>
        Quarterly = Item4QTRS
        ''' <summary>
        ''' A plain member appended after Annual would continue from Item2QTRS and take 2, colliding
        ''' with Item4QTRS.
        ''' </summary>
        Annual = Item2QTRS
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum RequiredTestCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("1")>  _
        Item1
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2")>  _
        Item2
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3")>  _
        Item3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("4")>  _
        Item4
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("5")>  _
        Item5
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6")>  _
        Item6
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7")>  _
        Item7
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("8")>  _
        Item8
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("9")>  _
        Item9
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("13")>  _
        Item13
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("14")>  _
        Item14
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("15")>  _
        Item15
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("16")>  _
        Item16
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("17")>  _
        Item17
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("18")>  _
        Item18
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("19")>  _
        Item19
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("20")>  _
        Item20
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("21")>  _
        Item21
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("22")>  _
        Item22
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("23")>  _
        Item23
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("24")>  _
        Item24
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("25")>  _
        Item25
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("26")>  _
        Item26
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("27")>  _
        Item27
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("28")>  _
        Item28
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("29")>  _
        Item29
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("30")>  _
        Item30
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("31")>  _
        Item31
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("32")>  _
        Item32
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("33")>  _
        Item33
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("34")>  _
        Item34
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("40")>  _
        Item40
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("42")>  _
        Item42
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("51")>  _
        Item51
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("52")>  _
        Item52
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("53")>  _
        Item53
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("54")>  _
        Item54
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("55")>  _
        Item55
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("56")>  _
        Item56
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("57")>  _
        Item57
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("75")>  _
        Item75
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("76")>  _
        Item76
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("77")>  _
        Item77
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("80")>  _
        Item80
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("81")>  _
        Item81
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("82")>  _
        Item82
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("99")>  _
        Item99
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum TestExtensionExemptionFuelCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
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
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum TestClaimCodeType
        
        '''<remarks/>
        NLE
        
        '''<remarks/>
        ORE
        
        '''<remarks/>
        SLC

        ' Caller spellings of the members above.
        NormalLoadExempt = NLE
        ''' <summary>
        ''' With no Blank member, NLE is 0, and 0 is what an unset field of this type holds. ORE is
        ''' 1 and SLC is 2. NormalLoadExempt and OpRangeExempt map onto the first two.
        ''' </summary>
        OpRangeExempt = ORE
        SINGLELOAD = SLC
        ''' <summary>
        ''' SINGLELOAD and SINGLELOAD_QUAL both equal SLC, 2, so a stored 2 can't show which
        ''' spelling produced it. Because SLC is also the highest value here, a plain member added
        ''' below would take 3, a number no other member uses.
        ''' </summary>
        SINGLELOAD_QUAL = SLC
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum QACertEventCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("1")>  _
        Item1
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2")>  _
        Item2
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3")>  _
        Item3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("5")>  _
        Item5
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("15")>  _
        Item15
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("20")>  _
        Item20
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("25")>  _
        Item25
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("26")>  _
        Item26
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("27")>  _
        Item27
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("30")>  _
        Item30
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("35")>  _
        Item35
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("40")>  _
        Item40
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("50")>  _
        Item50
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("51")>  _
        Item51
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("99")>  _
        Item99
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("100")>  _
        Item100
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("101")>  _
        Item101
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("102")>  _
        Item102
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("105")>  _
        Item105
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("106")>  _
        Item106
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("107")>  _
        Item107
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("108")>  _
        Item108
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("109")>  _
        Item109
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("110")>  _
        Item110
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("120")>  _
        Item120
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("125")>  _
        Item125
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("130")>  _
        Item130
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("140")>  _
        Item140
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("141")>  _
        Item141
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("150")>  _
        Item150
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("151")>  _
        Item151
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("160")>  _
        Item160
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("170")>  _
        Item170
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("171")>  _
        Item171
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("172")>  _
        Item172
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("175")>  _
        Item175
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("180")>  _
        Item180
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("185")>  _
        Item185
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("190")>  _
        Item190
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("191")>  _
        Item191
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("192")>  _
        Item192
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("195")>  _
        Item195
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("200")>  _
        Item200
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("250")>  _
        Item250
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("251")>  _
        Item251
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("252")>  _
        Item252
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("253")>  _
        Item253
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("254")>  _
        Item254
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("255")>  _
        Item255
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("300")>  _
        Item300
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("301")>  _
        Item301
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("302")>  _
        Item302
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("305")>  _
        Item305
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("310")>  _
        Item310
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("311")>  _
        Item311
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("312")>  _
        Item312
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("400")>  _
        Item400
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("401")>  _
        Item401
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("402")>  _
        Item402
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("403")>  _
        Item403
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("405")>  _
        Item405
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("410")>  _
        Item410
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("501")>  _
        Item501
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("502")>  _
        Item502
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("503")>  _
        Item503
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("504")>  _
        Item504
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("600")>  _
        Item600
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("605")>  _
        Item605
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("610")>  _
        Item610
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("620")>  _
        Item620
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("630")>  _
        Item630
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("700")>  _
        Item700
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("800")>  _
        Item800
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("900")>  _
        Item900
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("950")>  _
        Item950
    End Enum
    
    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")>  _
    Public Enum QuarterType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("1")>  _
        Item1
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2")>  _
        Item2
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3")>  _
        Item3
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("4")>  _
        Item4
    End Enum
End Namespace
