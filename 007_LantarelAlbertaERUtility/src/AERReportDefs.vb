''' <summary>
''' Defines the code tables, conversions and record classes used to build a pipe-delimited report
''' file, along with a keyed collection that orders and writes those records. Callers build one HH
''' header record, SS station-status records and RD reading records. They can do this directly or
''' through AERRecords.AddNew, and each record renders its own line through
''' IAERRecord.DelimitedText. AERRecords keeps records in a SortedDictionary keyed by a zero-padded
''' string, so the HH record sorts first, then each station's SS records ahead of its RD records,
''' then the EOF record last. WriteToFile needs an HH record with a FileName and writes one ASCII
''' line per record in key order.
''' </summary>
Public Module AERReportDefs
    ''' <summary>
    ''' Each IAERRecord reports one of these kinds; AERRecords.AssembleSortKey picks its key layout
    ''' from this value and throws for anything else.
    ''' </summary>
    Public Enum TransactionTypeEnum
        HH
        SS
        RD
        [EOF]
    End Enum
    ''' <summary>
    ''' Station status codes; SSRecord writes the member name itself, for example TRN, into the
    ''' status field, so renaming a member changes the file text.
    ''' </summary>
    Public Enum AERTable1Enum
        BYP
        NOP
        SHD
        TRN
        UOL
        AOL
    End Enum
    ''' <summary>
    ''' Measurement codes whose explicit numbers are written as integers into RD lines and into
    ''' AERRecords sort keys, so changing a value changes both output and key order. The lookup
    ''' functions below map each code to a variable code, unit and method, and some codes have no
    ''' entry in one or more of them.
    ''' </summary>
    Public Enum AERTable2VMVEnum
        Unknown = 0
        NH3_kg = 99917
        CO2_g = 99913
        CO_kg = 99910
        CO_mgm3 = 99911
        CO_ppm = 99912
        CO_ppmvd = 97928
        CL2_kg = 99908
        CL2_ppm = 99909
        CL2_ppm_summation = 99931
        C2H4_kg = 99906
        C2H4O_kg = 99907
        HCL_ppmv = 97929
        H2S_ppm = 99928
        NO2_t = 99903
        NO2_kg = 99904
        NO2_ppm = 99905
        NO2_kg_summation = 97930
        O2_percent = 99918
        PM_percent = 99919
        PM_t = 99886
        SO2_t = 99900
        SO2_kg = 99901
        SO2_ppm = 99902
        SO2_t_flare = 107195
        S_Inlet_t = 99882
        Temp_degC = 99929
        HydroCarbons_kg = 99927
        TRS_kg = 99921
        TRS_ppm = 99922
        VCM_kg = 99924
        VCM_ppm = 99925
        NH3_Avail = 99942
        CO_Avail = 99938
        CO2_Avail = 99939
        CL2_Avail = 99937
        C2H4_Avail = 99935
        C2H4O_Avail = 99936
        Flow_Avail = 99951
        HCL_Avail = 99941
        H2S_Avail = 99932
        NO2_Avail = 99934
        O2_Avail = 99943
        PM_Avail = 99944
        SO2_Avail = 99933
        Temp_Avail = 99950
        HydroCarbons_Avail = 99952
        TRS_Avail = 99946
        S_Avail = 99947
        VCM_Avail = 99948
        Flow_m3s = 99930
    End Enum
    ''' <summary>
    ''' Duration and interval codes. Their implicit ordinals, MIN_1 = 0 through DAY_365 = 14, go
    ''' into AERRecords sort keys, so reordering members reorders RD records; the written text comes
    ''' from Table3EnumToString instead.
    ''' </summary>
    Public Enum AERTable3Enum
        MIN_1
        MIN_6
        HR_1
        HR_2
        HR_3
        HR_4
        HR_12
        HR_24
        HR_48
        MON_1
        DAY_30
        DAY_90
        QTR_1
        HR_720
        DAY_365
    End Enum
    ''' <summary>
    ''' Units; the written text comes from Table4EnumToString, which spells some members
    ''' differently, percent as % and mgm3 as mg/m3.
    ''' </summary>
    Public Enum AERTable4Enum
        kg
        ppm
        ppmdv
        mgm3
        g
        percent
        degC
        m3s
        t
    End Enum
    ''' <summary>
    ''' Method codes whose explicit values RDRecord writes as integers; RDRecord.Method accepts any
    ''' underlying value from 0 to 9998, not only these members.
    ''' </summary>
    Public Enum AERTable5Enum
        CEM = 2438
        Calc_Avail = 2525
        Summ_Sources = 2529
        Calc_S30 = 2392
        Flare = 3440
        PEMS = 901
        Calc_Avail_PEMS = 902
    End Enum
    ''' <summary>
    ''' Analyzer comment codes, written by member name into the RD comment field when
    ''' RDRecord.AnalyzerCommentCode has a value.
    ''' </summary>
    Public Enum AERTable6Enum
        AMH
        AML
        ANM
        CAL
        CGA
        COM
        CP
        CSS
        GEN
        HEA
        OOC
        OTH
        PAR
        PRM
        RAT
        SSA
        TAD
        UOL
        ABA
        CCF
        ORD
    End Enum
    ''' <summary>
    ''' Reading types; RDRecord writes the member name, for example AVG, while sort keys use the
    ''' ordinal, MIN = 0 through CON = 6.
    ''' </summary>
    Public Enum AERTable7Enum
        MIN
        MAX
        TOT
        AVG
        RAV
        CML
        CON
    End Enum
    ''' <summary>
    ''' Operational mode codes, written by member name into RD lines when set; they share names such
    ''' as BYP, NOP, TRN and UOL with AERTable1Enum but are a separate type.
    ''' </summary>
    Public Enum AERTable8Enum
        AUF
        BDS
        BYP
        DIS
        EMC
        EOC
        HIS
        HTS
        MCG
        MCL
        NOP
        PET
        PHF
        PHO
        PUS
        SCH
        SC1
        SC2
        SGD
        SRF
        STU
        TRN
        UOL
        CLA
    End Enum
    ''' <summary>
    ''' Values accepted by the private RDRecord.Qualifier3 property.
    ''' </summary>
    Public Enum AERTable9Enum
        L
        G
        T
    End Enum
    ''' <summary>
    ''' Data quality flags, written by member name as the last filled field of an RD line.
    ''' </summary>
    Public Enum AERTable10Enum
        CTP
        OTP
        PCP
        MDA
        QAD
        QAA
        FPT
        RCP
        VBD
        RBU
        LFK
        NLK
        TPS
    End Enum

    ''' <summary>
    ''' Maps a measurement code to a variable code. Every unit variant of one pollutant shares a
    ''' code, so CO_kg, CO_mgm3, CO_ppm and CO_ppmvd all give 2612, while each availability code has
    ''' a code of its own.
    ''' </summary>
    Public Function VariableCodeFromTable2VMVCode(ByVal code As AERTable2VMVEnum) As Integer?
        Select Case code
            Case AERTable2VMVEnum.NO2_t, AERTable2VMVEnum.NO2_kg, AERTable2VMVEnum.NO2_ppm : Return 2615
            Case AERTable2VMVEnum.CO_ppmvd, AERTable2VMVEnum.CO_kg, AERTable2VMVEnum.CO_mgm3, AERTable2VMVEnum.CO_ppm : Return 2612
            Case AERTable2VMVEnum.SO2_t, AERTable2VMVEnum.SO2_kg, AERTable2VMVEnum.SO2_ppm, AERTable2VMVEnum.SO2_t_flare : Return 2616
            Case AERTable2VMVEnum.O2_percent : Return 2609
            Case AERTable2VMVEnum.CO2_g : Return 2819
            Case AERTable2VMVEnum.Flow_m3s : Return 2605
            Case AERTable2VMVEnum.Temp_degC : Return 1034
            Case AERTable2VMVEnum.NO2_Avail : Return 2602
            Case AERTable2VMVEnum.CO_Avail : Return 2598
            Case AERTable2VMVEnum.SO2_Avail : Return 2603
            Case AERTable2VMVEnum.O2_Avail : Return 2593
            Case AERTable2VMVEnum.CO2_Avail : Return 2597
            Case AERTable2VMVEnum.Flow_Avail : Return 2585
            Case AERTable2VMVEnum.Temp_Avail : Return 2586

            Case AERTable2VMVEnum.NH3_kg : Return 603
            Case AERTable2VMVEnum.PM_percent : Return 2608
            Case AERTable2VMVEnum.PM_t : Return 2617
            Case AERTable2VMVEnum.CL2_kg, AERTable2VMVEnum.CL2_ppm, AERTable2VMVEnum.CL2_ppm_summation : Return 423
            Case AERTable2VMVEnum.C2H4_kg : Return 2614
            Case AERTable2VMVEnum.C2H4O_kg : Return 2613
            Case AERTable2VMVEnum.H2S_ppm : Return 537
            Case AERTable2VMVEnum.HCL_ppmv : Return 2610
            Case AERTable2VMVEnum.HydroCarbons_kg : Return 1031
            Case AERTable2VMVEnum.TRS_kg, AERTable2VMVEnum.TRS_ppm : Return 2607
            Case AERTable2VMVEnum.VCM_kg, AERTable2VMVEnum.VCM_ppm : Return 271

            Case AERTable2VMVEnum.NH3_Avail : Return 2594
            Case AERTable2VMVEnum.CL2_Avail : Return 2599
            Case AERTable2VMVEnum.C2H4_Avail : Return 2601
            Case AERTable2VMVEnum.C2H4O_Avail : Return 2600
            Case AERTable2VMVEnum.HCL_Avail : Return 2595
            Case AERTable2VMVEnum.H2S_Avail : Return 2604
            Case AERTable2VMVEnum.HydroCarbons_Avail : Return 2584
            Case AERTable2VMVEnum.PM_Avail : Return 2592
            Case AERTable2VMVEnum.TRS_Avail : Return 2590
            Case AERTable2VMVEnum.VCM_Avail : Return 2588
        End Select
        ' Reached for Unknown, NO2_kg_summation, S_Inlet_t and S_Avail, and for undefined values;
        ' the Integer? result is then empty rather than zero.
        Return Nothing
    End Function
    ''' <summary>
    ''' Maps a measurement code to its unit. Every availability code that has a case maps to
    ''' percent, and the other codes follow their name suffix, so CO_ppmvd and HCL_ppmv both give
    ''' ppmdv.
    ''' </summary>
    Public Function UnitCodeFromTable2VMVCode(ByVal code As AERTable2VMVEnum) As AERTable4Enum?
        Select Case code
            Case AERTable2VMVEnum.SO2_kg, AERTable2VMVEnum.NO2_kg, AERTable2VMVEnum.CO_kg : Return AERTable4Enum.kg
            Case AERTable2VMVEnum.SO2_ppm, AERTable2VMVEnum.NO2_ppm, AERTable2VMVEnum.CO_ppm : Return AERTable4Enum.ppm
            Case AERTable2VMVEnum.SO2_t, AERTable2VMVEnum.NO2_t, AERTable2VMVEnum.SO2_t_flare : Return AERTable4Enum.t
            Case AERTable2VMVEnum.CO_mgm3 : Return AERTable4Enum.mgm3
            Case AERTable2VMVEnum.CO_ppmvd : Return AERTable4Enum.ppmdv
            Case AERTable2VMVEnum.O2_percent : Return AERTable4Enum.percent
            Case AERTable2VMVEnum.CO2_g : Return AERTable4Enum.g
            Case AERTable2VMVEnum.SO2_Avail, AERTable2VMVEnum.NO2_Avail, AERTable2VMVEnum.CO_Avail, AERTable2VMVEnum.CO2_Avail, AERTable2VMVEnum.O2_Avail : Return AERTable4Enum.percent

            Case AERTable2VMVEnum.NO2_kg_summation, AERTable2VMVEnum.C2H4_kg, AERTable2VMVEnum.C2H4O_kg, AERTable2VMVEnum.CL2_kg, AERTable2VMVEnum.NH3_kg, AERTable2VMVEnum.TRS_kg, AERTable2VMVEnum.VCM_kg, AERTable2VMVEnum.HydroCarbons_kg : Return AERTable4Enum.kg
            Case AERTable2VMVEnum.CL2_ppm, AERTable2VMVEnum.TRS_ppm, AERTable2VMVEnum.VCM_ppm, AERTable2VMVEnum.H2S_ppm, AERTable2VMVEnum.CL2_ppm_summation : Return AERTable4Enum.ppm
            Case AERTable2VMVEnum.HCL_ppmv : Return AERTable4Enum.ppmdv
            Case AERTable2VMVEnum.Temp_degC : Return AERTable4Enum.degC
            Case AERTable2VMVEnum.Flow_m3s : Return AERTable4Enum.m3s
            Case AERTable2VMVEnum.PM_percent : Return AERTable4Enum.percent
            Case AERTable2VMVEnum.PM_t, AERTable2VMVEnum.S_Inlet_t : Return AERTable4Enum.t
            Case AERTable2VMVEnum.H2S_Avail, _
            AERTable2VMVEnum.C2H4_Avail, _
            AERTable2VMVEnum.C2H4O_Avail, _
            AERTable2VMVEnum.CL2_Avail, _
            AERTable2VMVEnum.HCL_Avail, _
            AERTable2VMVEnum.NH3_Avail, _
            AERTable2VMVEnum.PM_Avail, _
            AERTable2VMVEnum.TRS_Avail, _
            AERTable2VMVEnum.VCM_Avail, _
            AERTable2VMVEnum.Temp_Avail, _
            AERTable2VMVEnum.Flow_Avail, _
            AERTable2VMVEnum.HydroCarbons_Avail : Return AERTable4Enum.percent
        End Select
        ' Reached for Unknown, S_Avail and undefined values.
        Return Nothing
    End Function
    ''' <summary>
    ''' Maps a measurement code to the method written in RD lines. Direct measurements give CEM,
    ''' availability codes give Calc_Avail, the two summation codes give Summ_Sources and
    ''' SO2_t_flare gives Flare; Calc_S30, PEMS and Calc_Avail_PEMS are never returned here.
    ''' </summary>
    Public Function MethodCodeFromTable2VMVCode(ByVal code As AERTable2VMVEnum) As AERTable5Enum?
        Select Case code
            Case AERTable2VMVEnum.CO_ppmvd, _
                AERTable2VMVEnum.SO2_t, AERTable2VMVEnum.SO2_kg, AERTable2VMVEnum.SO2_ppm, _
                AERTable2VMVEnum.NO2_t, AERTable2VMVEnum.NO2_kg, AERTable2VMVEnum.NO2_ppm, _
                AERTable2VMVEnum.CO_kg, AERTable2VMVEnum.CO_mgm3, AERTable2VMVEnum.CO_ppm, _
                AERTable2VMVEnum.CO2_g, AERTable2VMVEnum.O2_percent, _
                AERTable2VMVEnum.Temp_degC, AERTable2VMVEnum.Flow_m3s : Return AERTable5Enum.CEM
            Case AERTable2VMVEnum.SO2_Avail, AERTable2VMVEnum.NO2_Avail, AERTable2VMVEnum.CO_Avail, _
                AERTable2VMVEnum.O2_Avail, AERTable2VMVEnum.Temp_Avail, AERTable2VMVEnum.Flow_Avail : Return AERTable5Enum.Calc_Avail

            Case AERTable2VMVEnum.PM_t, AERTable2VMVEnum.NH3_kg, AERTable2VMVEnum.PM_percent : Return AERTable5Enum.CEM
            Case AERTable2VMVEnum.NH3_Avail, AERTable2VMVEnum.PM_Avail : Return AERTable5Enum.Calc_Avail

            Case AERTable2VMVEnum.HCL_ppmv, _
                AERTable2VMVEnum.C2H4_kg, AERTable2VMVEnum.C2H4O_kg, _
                AERTable2VMVEnum.CL2_kg, AERTable2VMVEnum.CL2_ppm, _
                AERTable2VMVEnum.TRS_kg, AERTable2VMVEnum.TRS_ppm, _
                AERTable2VMVEnum.VCM_kg, AERTable2VMVEnum.VCM_ppm, _
                AERTable2VMVEnum.HydroCarbons_kg, _
                AERTable2VMVEnum.H2S_ppm : Return AERTable5Enum.CEM

            Case AERTable2VMVEnum.H2S_Avail, _
            AERTable2VMVEnum.C2H4_Avail, _
            AERTable2VMVEnum.C2H4O_Avail, _
            AERTable2VMVEnum.CL2_Avail, _
            AERTable2VMVEnum.HCL_Avail, _
            AERTable2VMVEnum.TRS_Avail, _
            AERTable2VMVEnum.VCM_Avail, _
            AERTable2VMVEnum.HydroCarbons_Avail : Return AERTable5Enum.Calc_Avail

            Case AERTable2VMVEnum.NO2_kg_summation, AERTable2VMVEnum.CL2_ppm_summation : Return AERTable5Enum.Summ_Sources
            Case AERTable2VMVEnum.SO2_t_flare : Return AERTable5Enum.Flare
        End Select
        ' Reached for Unknown, CO2_Avail, S_Inlet_t, S_Avail and undefined values, so callers must
        ' handle an empty result.
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds a short pollutant-and-unit label for display. Codes that differ only in source share
    ''' a label, so NO2_kg_summation and NO2_kg both read NO2 kg, and availability codes read as the
    ''' pollutant followed by %.
    ''' </summary>
    Public Function UserFriendlyVMVCodeDescription(ByVal code As AERTable2VMVEnum) As String
        Select Case code
            Case AERTable2VMVEnum.NO2_kg_summation, AERTable2VMVEnum.NO2_kg : Return "NO2 kg"
            Case AERTable2VMVEnum.NO2_ppm : Return "NO2 ppm"
            Case AERTable2VMVEnum.NO2_t : Return "NO2 t"
            Case AERTable2VMVEnum.NO2_Avail : Return "NO2 %"

            Case AERTable2VMVEnum.SO2_kg : Return "SO2 kg"
            Case AERTable2VMVEnum.SO2_ppm : Return "SO2 ppm"
            Case AERTable2VMVEnum.SO2_t, AERTable2VMVEnum.SO2_t_flare : Return "SO2 t"
            Case AERTable2VMVEnum.SO2_Avail : Return "SO2 %"

            Case AERTable2VMVEnum.CO_kg : Return "CO kg"
            Case AERTable2VMVEnum.CO_ppmvd, AERTable2VMVEnum.CO_ppm : Return "CO ppm"
            Case AERTable2VMVEnum.CO_mgm3 : Return "CO mg/m3"
            Case AERTable2VMVEnum.CO_Avail : Return "CO %"

            Case AERTable2VMVEnum.CO2_g : Return "CO2 g"
            Case AERTable2VMVEnum.CO2_Avail : Return "CO2 %"

            Case AERTable2VMVEnum.Unknown : Return ""

            Case AERTable2VMVEnum.Temp_degC : Return "Temp degC"
            Case AERTable2VMVEnum.Temp_Avail : Return "Temp %"
            Case AERTable2VMVEnum.Flow_m3s : Return "Flow m3/s"
            Case AERTable2VMVEnum.Flow_Avail : Return "Flow %"

            Case AERTable2VMVEnum.NH3_kg : Return "NH3 kg"
            Case AERTable2VMVEnum.NH3_Avail : Return "NH3 %"
            Case AERTable2VMVEnum.CL2_kg : Return "CL2 kg"
            Case AERTable2VMVEnum.PM_percent, AERTable2VMVEnum.PM_Avail : Return "PM %"
            Case AERTable2VMVEnum.PM_t : Return "PM t"
            Case AERTable2VMVEnum.CL2_ppm, AERTable2VMVEnum.CL2_ppm_summation : Return "CL2 ppm"
            Case AERTable2VMVEnum.CL2_Avail : Return "CL2 %"
            Case AERTable2VMVEnum.HCL_ppmv : Return "HCL ppm"
            Case AERTable2VMVEnum.HCL_Avail : Return "HCL %"
            Case AERTable2VMVEnum.H2S_ppm : Return "H2S ppm"
            Case AERTable2VMVEnum.H2S_Avail : Return "H2S %"
            Case AERTable2VMVEnum.C2H4_kg : Return "C2H4 kg"
            Case AERTable2VMVEnum.C2H4_Avail : Return "C2H4 %"
            Case AERTable2VMVEnum.C2H4O_kg : Return "C2H4O kg"
            Case AERTable2VMVEnum.C2H4O_Avail : Return "C2H4O %"
            Case AERTable2VMVEnum.HydroCarbons_kg : Return "Hydro kg"
            Case AERTable2VMVEnum.HydroCarbons_Avail : Return "Hydro %"
            Case AERTable2VMVEnum.O2_percent, AERTable2VMVEnum.O2_Avail : Return "O2 %"

        End Select
        ' Codes with no case, such as the TRS, VCM, S_Inlet_t and S_Avail codes, also get an empty
        ' string, the same as Unknown.
        Return ""
    End Function

    ''' <summary>
    ''' Gives the duration text written into RD lines, with the count first and then the unit, so
    ''' HR_24 becomes 24HR; Table3EnumFromString reverses each of these mappings.
    ''' </summary>
    Public Function Table3EnumToString(ByVal code As AERTable3Enum) As String

        Select Case code
            Case AERTable3Enum.HR_1 : Return "1HR"
            Case AERTable3Enum.MON_1 : Return "1MON"
            Case AERTable3Enum.MIN_6 : Return "6MIN"
            Case AERTable3Enum.HR_2 : Return "2HR"
            Case AERTable3Enum.HR_3 : Return "3HR"
            Case AERTable3Enum.HR_4 : Return "4HR"
            Case AERTable3Enum.HR_12 : Return "12HR"
            Case AERTable3Enum.HR_24 : Return "24HR"
            Case AERTable3Enum.HR_48 : Return "48HR"
            Case AERTable3Enum.HR_720 : Return "720HR"
            Case AERTable3Enum.MIN_1 : Return "1MIN"
            Case AERTable3Enum.DAY_30 : Return "30DAY"
            Case AERTable3Enum.DAY_90 : Return "90DAY"
            Case AERTable3Enum.DAY_365 : Return "365DAY"
            Case AERTable3Enum.QTR_1 : Return "1QTR"
            Case Else : Return ""
        End Select

    End Function
    ''' <summary>
    ''' Parses duration text after trimming and upper-casing, so " 1hr " gives HR_1, and
    ''' unrecognised text returns Nothing. The argument must not be Nothing, because Trim is called
    ''' on it directly.
    ''' </summary>
    Public Function Table3EnumFromString(ByVal code As String) As AERTable3Enum?

        Select Case code.Trim.ToUpper
            Case "1HR" : Return AERTable3Enum.HR_1
            Case "1MON" : Return AERTable3Enum.MON_1
            Case "6MIN" : Return AERTable3Enum.MIN_6
            Case "2HR" : Return AERTable3Enum.HR_2
            Case "3HR" : Return AERTable3Enum.HR_3
            Case "4HR" : Return AERTable3Enum.HR_4
            Case "12HR" : Return AERTable3Enum.HR_12
            Case "24HR" : Return AERTable3Enum.HR_24
            Case "48HR" : Return AERTable3Enum.HR_48
            Case "720HR" : Return AERTable3Enum.HR_720
            Case "1MIN" : Return AERTable3Enum.MIN_1
            Case "30DAY" : Return AERTable3Enum.DAY_30
            Case "90DAY" : Return AERTable3Enum.DAY_90
            Case "365DAY" : Return AERTable3Enum.DAY_365
            Case "1QTR" : Return AERTable3Enum.QTR_1
            Case Else : Return Nothing
        End Select

    End Function
    ''' <summary>
    ''' Returns the step in minutes for a duration. For a fixed window the step is the whole window.
    ''' With isRolling set, MIN_6 steps by 1, most multi-hour windows by 60 and the 30- and 90-day
    ''' windows by 1440, while HR_24, HR_720, DAY_365 and MIN_1 give the same step either way. Month
    ''' and quarter lengths come from month when it is supplied.
    ''' </summary>
    Public Function Table3EnumMinuteInterval(ByVal code As AERTable3Enum, Optional ByVal isRolling As Boolean = False, _
                                              Optional ByVal month As Date? = Nothing) As Integer?
        Select Case code

            Case AERTable3Enum.HR_1 : Return 60
            ' With a month, counts the minutes from the first of that month to the first of the
            ' next, so a 31-day month gives 44640 and a 28-day February gives 40320.
            Case AERTable3Enum.MON_1 : If month.HasValue Then
                    Dim dtStart As New Date(month.Value.Year, month.Value.Month, 1)
                    Dim dtEnd As Date = dtStart.AddMonths(1)
                    Return CInt(dtEnd.Subtract(dtStart).TotalMinutes)
                Else
                    ' Without a month, assumes 30 days, which is 43200 minutes.
                    Return 60 * 24 * 30
                End If
            ' A rolling 6-minute window advances one minute at a time, so it gives 1; otherwise
            ' the step is the window length, 6.
            Case AERTable3Enum.MIN_6
                If isRolling Then Return 1 Else Return 6
            Case AERTable3Enum.HR_2
                If isRolling Then Return 60 Else Return 60 * 2
            Case AERTable3Enum.HR_3
                If isRolling Then Return 60 Else Return 60 * 3
            Case AERTable3Enum.HR_4
                If isRolling Then Return 60 Else Return 60 * 4
            Case AERTable3Enum.HR_12
                If isRolling Then Return 60 Else Return 60 * 12
            ' HR_24 gives 1440 whether or not isRolling is set.
            Case AERTable3Enum.HR_24 : Return 60 * 24
            Case AERTable3Enum.HR_48
                If isRolling Then Return 60 Else Return 60 * 48
            ' HR_720 always gives an hourly step and DAY_365 below always gives a daily one; their
            ' Table3EnumToCeDARInterval texts, 1h and 1d, match these steps.
            Case AERTable3Enum.HR_720 : Return 60
            Case AERTable3Enum.MIN_1 : Return 1
            Case AERTable3Enum.DAY_30
                If isRolling Then Return 60 * 24 Else Return 60 * 24 * 30
            Case AERTable3Enum.DAY_90
                If isRolling Then Return 60 * 24 Else Return 60 * 24 * 90
            Case AERTable3Enum.DAY_365 : Return 60 * 24
            ' Finds the calendar quarter that contains month and measures from its first day to
            ' three months later. Any date in July, August or September therefore gives 92 days,
            ' which is 132480 minutes; only the year and month of the argument matter.
            Case AERTable3Enum.QTR_1 : If month.HasValue Then
                    Dim dtQStart As Date
                    Select Case month.Value.Month
                        Case 1, 2, 3 : dtQStart = New Date(month.Value.Year, 1, 1)
                        Case 4, 5, 6 : dtQStart = New Date(month.Value.Year, 4, 1)
                        Case 7, 8, 9 : dtQStart = New Date(month.Value.Year, 7, 1)
                        Case 10, 11, 12 : dtQStart = New Date(month.Value.Year, 10, 1)
                    End Select
                    Return CInt(dtQStart.AddMonths(3).Subtract(dtQStart).TotalMinutes)
                Else
                    ' Without a month, assumes 91 days, which is 131040 minutes.
                    Return 60 * 24 * (30 * 3 + 1)
                End If


        End Select
        ' Only undefined enum values reach this line, since every member has a case.
        Return Nothing
    End Function
    ''' <summary>
    ''' Gives interval text in a second vocabulary, with lower-case m for minutes and upper-case M
    ''' for months, so MON_1 is 1M and QTR_1 is 3M. HR_720 and DAY_365 share 1h and 1d with HR_1 and
    ''' HR_24, and unmatched values give an empty string.
    ''' </summary>
    Public Function Table3EnumToCeDARInterval(ByVal code As AERTable3Enum) As String
        Select Case code
            Case AERTable3Enum.HR_1 : Return "1h"
            Case AERTable3Enum.MIN_1 : Return "1m"
            Case AERTable3Enum.MIN_6 : Return "6m"
            Case AERTable3Enum.HR_24 : Return "1d"
            Case AERTable3Enum.MON_1 : Return "1M"
            Case AERTable3Enum.QTR_1 : Return "3M"
            Case AERTable3Enum.HR_720 : Return "1h"
            Case AERTable3Enum.DAY_30 : Return "30d"
            Case AERTable3Enum.DAY_365 : Return "1d"
            Case AERTable3Enum.DAY_90 : Return "90d"
            Case AERTable3Enum.HR_2 : Return "2h"
            Case AERTable3Enum.HR_3 : Return "3h"
            Case AERTable3Enum.HR_4 : Return "4h"
            Case AERTable3Enum.HR_12 : Return "12h"
            Case AERTable3Enum.HR_48 : Return "48h"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Gives the unit text written into RD lines; undefined values give Nothing, which
    ''' RDRecord.DelimitedText turns into an empty field.
    ''' </summary>
    Public Function Table4EnumToString(ByVal code As AERTable4Enum) As String
        Select Case code
            Case AERTable4Enum.kg : Return "kg"
            Case AERTable4Enum.ppm : Return "ppm"
            Case AERTable4Enum.percent : Return "%"
            Case AERTable4Enum.t : Return "t"
            Case AERTable4Enum.ppmdv : Return "ppmdv"
            Case AERTable4Enum.mgm3 : Return "mg/m3"
            Case AERTable4Enum.degC : Return "deg C"
            Case AERTable4Enum.g : Return "g"
            Case AERTable4Enum.m3s : Return "m3/s"
            Case Else : Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Parses unit text case-insensitively and accepts both the written form and the member name,
    ''' such as mg/m3 or mgm3 and % or percent. Every Table4EnumToString result therefore parses
    ''' back to its unit. The argument must not be Nothing.
    ''' </summary>
    Public Function Table4EnumFromString(ByVal code As String) As AERTable4Enum?
        Select Case code.Trim.ToUpper
            Case "KG" : Return AERTable4Enum.kg
            Case "PPM" : Return AERTable4Enum.ppm
            Case "%", "PERCENT" : Return AERTable4Enum.percent
            Case "T" : Return AERTable4Enum.t
            Case "PPMDV" : Return AERTable4Enum.ppmdv
            Case "MG/M3", "MGM3" : Return AERTable4Enum.mgm3
            Case "DEG C", "DEGC" : Return AERTable4Enum.degC
            Case "G" : Return AERTable4Enum.g
            Case "M3/S", "M3S" : Return AERTable4Enum.m3s
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Header record holding the approval number, submittal date, contact address, data month, file
    ''' name and review comments. AERRecords gives every HH record the same key, so a collection
    ''' holds at most one, and its FileName names the output file.
    ''' </summary>
    Public Class HHRecord
        Implements IAERRecord

        Private mApprovalID As Integer
        Private mSubmittalDate As Date
        Private mEMailAddress As String
        Private mDataMonth As Date
        Private mFileName As String
        Private mMonthlyReviewComments As String

        ''' <summary>
        ''' Missing strings become empty text. The approval number is padded to eight digits, so
        ''' 1234 becomes 00001234, the submittal date is written as yyyyMMdd, and only the year and
        ''' month of DataMonth are written.
        ''' </summary>
        Public ReadOnly Property DelimitedText() As String Implements IAERRecord.DelimitedText
            Get
                Dim email As String = ""
                If mEMailAddress IsNot Nothing Then email = mEMailAddress

                Dim fil As String = ""
                If mFileName IsNot Nothing Then fil = mFileName

                Dim comments As String = ""
                If mMonthlyReviewComments IsNot Nothing Then comments = mMonthlyReviewComments

                Return String.Format("HH|{0:00000000}|{1:yyyyMMdd}|{2}|{3:yyyyMM}|{4}|{5}", _
                    mApprovalID, mSubmittalDate, email, mDataMonth, fil, comments)
            End Get
        End Property
        Public ReadOnly Property TransactionType() As TransactionTypeEnum Implements IAERRecord.TransactionType
            Get
                Return TransactionTypeEnum.HH
            End Get
        End Property

        ''' <summary>
        ''' Leaves every field at its default, which is how AERRecords.AddNew creates HH records.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Sets each value through its property, so the same range and content checks apply, and an
        ''' invalid argument throws before the record is complete.
        ''' </summary>
        Public Sub New(ByVal apprID As Integer, ByVal subDate As Date, ByVal email As String, ByVal reportDate As Date, ByVal file As String, ByVal comments As String)
            Me.ApprovalID = apprID
            Me.SubmittalDate = subDate
            Me.EMailAddress = email
            Me.DataMonth = reportDate
            Me.FileName = file
            Me.MonthlyReviewComment = comments
        End Sub

        Public Property ApprovalID() As Integer
            Get
                Return mApprovalID
            End Get
            Set(ByVal Value As Integer)
                ' The limit of 99999999 keeps the value within the eight zero-padded digits that
                ' DelimitedText writes.
                If Value >= 0 AndAlso Value <= 99999999 Then
                    Me.mApprovalID = Value
                Else
                    Throw New ArgumentOutOfRangeException
                End If
            End Set
        End Property
        Public Property SubmittalDate() As Date
            Get
                Return mSubmittalDate
            End Get
            Set(ByVal Value As Date)
                mSubmittalDate = Value
            End Set
        End Property
        Public Property EMailAddress() As String
            Get
                Return mEMailAddress
            End Get
            Set(ByVal Value As String)
                ' Nothing or empty is allowed. Otherwise the value must be at most 99 characters,
                ' with no pipe, since that is the field delimiter, and no CR-LF pair, which would
                ' split the line that WriteToFile writes.
                If String.IsNullOrEmpty(Value) OrElse (Value.Length <= 99 AndAlso Not Value.Contains("|") AndAlso Not Value.Contains(vbCrLf)) Then
                    mEMailAddress = Value
                Else
                    Throw New ArgumentException
                End If
            End Set
        End Property
        Public Property DataMonth() As Date
            Get
                Return mDataMonth
            End Get
            Set(ByVal Value As Date)
                mDataMonth = Value
            End Set
        End Property
        Public Property FileName() As String
            Get
                Return mFileName
            End Get
            Set(ByVal Value As String)
                ' Nothing or empty is allowed, otherwise at most 20 characters;
                ' AERRecords.FileName appends .mdf to this value to name the output file.
                If String.IsNullOrEmpty(Value) OrElse Value.Length <= 20 Then
                    mFileName = Value
                Else
                    Throw New ArgumentException
                End If
            End Set
        End Property
        Public Property MonthlyReviewComment() As String
            Get
                Return mMonthlyReviewComments
            End Get
            Set(ByVal Value As String)
                ' Same rule as EMailAddress with a 2000-character limit. AndAlso binds tighter
                ' than OrElse, so the length and content checks apply together to any non-empty
                ' value.
                If String.IsNullOrEmpty(Value) OrElse Value.Length <= 2000 AndAlso Not Value.Contains("|") _
                AndAlso Not Value.Contains(vbCrLf) Then
                    mMonthlyReviewComments = Value
                Else
                    Throw New ArgumentException
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Station status record holding a station number, the moment a status took effect, the status
    ''' code and an optional comment. AERRecords keys it by station and effective time to the
    ''' minute, so two statuses for one station in the same minute collide.
    ''' </summary>
    Public Class SSRecord
        Implements IAERRecord

        Private mStationID As Integer
        Private mEffectiveTStamp As Date
        Private mStationStatusCode As AERTable1Enum
        Private mComment As String

        Public ReadOnly Property DelimitedText() As String Implements IAERRecord.DelimitedText
            Get
                Return String.Format("SS|I|{0}|{1:yyyyMMdd}|{2:HHmm}|{3}|{4}", mStationID, mEffectiveTStamp, mEffectiveTStamp, _
                    mStationStatusCode.ToString, mComment)

            End Get
        End Property
        Public ReadOnly Property TransactionType() As TransactionTypeEnum Implements IAERRecord.TransactionType
            Get
                Return TransactionTypeEnum.SS
            End Get
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Sets values through the properties, so the station range, defined-status and comment
        ''' checks all run.
        ''' </summary>
        Public Sub New(ByVal staID As Integer, ByVal tstamp As Date, ByVal status As AERTable1Enum, ByVal comment As String)
            Me.StationID = staID
            Me.EffectiveDate = tstamp
            Me.StationStatusCode = status
            Me.StatusComment = comment
        End Sub

        Public Property StationID() As Integer
            Get
                Return mStationID
            End Get
            Set(ByVal Value As Integer)
                ' Station numbers run from 0 to 99999999, which fits within the nine-digit station
                ' field of the sort key.
                If Value >= 0 AndAlso Value <= 99999999 Then
                    Me.mStationID = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property EffectiveDate() As Date
            Get
                Return mEffectiveTStamp
            End Get
            Set(ByVal Value As Date)
                mEffectiveTStamp = Value
            End Set
        End Property
        Public Property StationStatusCode() As AERTable1Enum
            Get
                Return mStationStatusCode
            End Get
            Set(ByVal Value As AERTable1Enum)
                ' Only defined AERTable1Enum members are stored, so DelimitedText writes a known
                ' name; the default, 0, is BYP.
                If [Enum].IsDefined(GetType(AERTable1Enum), Value) Then
                    mStationStatusCode = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property StatusComment() As String
            Get
                Return mComment
            End Get
            Set(ByVal Value As String)
                ' Nothing or empty is allowed, otherwise at most 255 characters with no pipe and
                ' no CR-LF pair.
                If String.IsNullOrEmpty(Value) OrElse (Value.Length <= 255 AndAlso Not Value.Contains("|") AndAlso Not Value.Contains(vbCrLf)) Then
                    mComment = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Reading record: one value for a station, measurement code, duration, interval, reading type
    ''' and time, together with its unit, method and optional qualifiers. The property setters
    ''' validate each value, and DelimitedText assembles the fixed-position line.
    ''' </summary>
    Public Class RDRecord
        Implements IAERRecord

        Private mStationID As Integer
        Private mParameter As Integer
        Private mSampleDuration As AERTable3Enum
        Private mUnit As AERTable4Enum
        Private mMethod As AERTable5Enum
        Private mTStamp As Date
        ''' <summary>
        ''' Held as Decimal? so that an absent reading writes an empty value field.
        ''' </summary>
        Private mSampleValue As Decimal?
        ''' <summary>
        ''' Display precision for SampleValueText; Nothing means the value's own ToString text is
        ''' written.
        ''' </summary>
        Private mSampleValueDecimalPlaces As Integer? = Nothing
        Private mAnalyzerCommentCode As AERTable6Enum?
        Private mInterval As AERTable3Enum
        Private mVMVCode As AERTable2VMVEnum
        Private mReadingType As AERTable7Enum
        Private mQualifier3 As AERTable9Enum
        Private mQualifier4 As Decimal?
        Private mQualifier5 As String
        Private mOperationalModeCode As AERTable8Enum?
        Private mQualifier7 As Integer?
        Private mDataQuality As AERTable10Enum?
        Private mQualifier9 As Object
        Private mQualifier10 As Object

        ''' <summary>
        ''' Each optional piece is reduced to empty text first, so a missing analyzer comment,
        ''' qualifier, operating mode or data-quality flag leaves its field blank without shifting
        ''' the later fields.
        ''' </summary>
        Public ReadOnly Property DelimitedText() As String Implements IAERRecord.DelimitedText
            Get
                Dim duration As String = Table3EnumToString(mSampleDuration)
                If duration Is Nothing Then duration = ""
                Dim units As String = Table4EnumToString(mUnit)
                If units Is Nothing Then units = ""
                Dim sampleVal As String = Me.SampleValueText
                Dim sampleComment As String = ""
                If mAnalyzerCommentCode.HasValue Then sampleComment = mAnalyzerCommentCode.ToString
                Dim interval As String = Table3EnumToString(mInterval)
                If interval Is Nothing Then interval = ""
                Dim q5 As String = ""
                If mQualifier5 IsNot Nothing Then q5 = mQualifier5
                Dim operatingmode As String = ""
                If mOperationalModeCode.HasValue Then operatingmode = mOperationalModeCode.Value.ToString
                Dim q7 As String = ""
                If mQualifier7.HasValue Then q7 = mQualifier7.Value.ToString
                Dim dataquality As String = ""
                If mDataQuality.HasValue Then dataquality = mDataQuality.ToString


                Return String.Format("RD|I|{0}|{1}|1|{2}|{3}|{4}|{5:yyyyMMdd}|{6:HHmm}|{7}|{8}|{9}|{10}|{11}|||{12}|{13}|{14}|{15}||", _
                    mStationID, mParameter, duration, units, CInt(mMethod), mTStamp, mTStamp, sampleVal, _
                    sampleComment, interval, CInt(mVMVCode), mReadingType.ToString, q5, operatingmode, q7, dataquality)
            End Get
        End Property
        Public ReadOnly Property TransactionType() As TransactionTypeEnum Implements IAERRecord.TransactionType
            Get
                Return TransactionTypeEnum.RD
            End Get
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Sets each value through its property, so every range and membership check runs in order,
        ''' and the first invalid argument throws.
        ''' </summary>
        Public Sub New(ByVal staID As Integer, ByVal param As Integer, ByVal dur As AERTable3Enum, _
            ByVal uom As AERTable4Enum, ByVal meth As AERTable5Enum, ByVal reportTime As Date, _
            ByVal reportVal As Decimal?, ByVal analyzercode As AERTable6Enum?, _
            ByVal intrv As AERTable3Enum, ByVal vmc As AERTable2VMVEnum, ByVal reading As AERTable7Enum, _
            ByVal comment As String, ByVal opcode As AERTable8Enum?, ByVal ercCall As Integer?, _
            ByVal dataQual As AERTable10Enum?)

            Me.StationID = staID
            Me.Parameter = param
            Me.SampleDuration = dur
            Me.Unit = uom
            Me.Method = meth
            Me.TStamp = reportTime
            Me.SampleValue = reportVal
            Me.AnalyzerCommentCode = analyzercode
            Me.Interval = intrv
            Me.VMVCode = vmc
            Me.ReadingType = reading
            Me.Qualifier5 = comment
            Me.OperationalModeCode = opcode
            Me.Qualifier7 = ercCall
            Me.DataQualityFlag = dataQual
        End Sub

        Public Property StationID() As Integer
            Get
                Return mStationID
            End Get
            Set(ByVal Value As Integer)
                If Value >= 0 AndAlso Value <= 99999999 Then
                    Me.mStationID = Value
                Else
                    Throw New ArgumentOutOfRangeException()
                End If
            End Set
        End Property
        Public Property Parameter() As Integer
            Get
                Return mParameter
            End Get
            Set(ByVal Value As Integer)
                If Value >= 0 AndAlso Value <= 9999 Then
                    Me.mParameter = Value
                Else
                    Throw New ArgumentOutOfRangeException
                End If
            End Set
        End Property
        Public Property SampleDuration() As AERTable3Enum
            Get
                Return mSampleDuration
            End Get
            Set(ByVal Value As AERTable3Enum)
                ' Only defined members are stored; the ordinal goes into the sort key, and
                ' Table3EnumToString gives the written text.
                If [Enum].IsDefined(GetType(AERTable3Enum), Value) Then
                    mSampleDuration = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property Unit() As AERTable4Enum
            Get
                Return mUnit
            End Get
            Set(ByVal Value As AERTable4Enum)
                If [Enum].IsDefined(GetType(AERTable4Enum), Value) Then
                    mUnit = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property Method() As AERTable5Enum
            Get
                Return mMethod
            End Get
            Set(ByVal Value As AERTable5Enum)
                ' Checks only the numeric range 0 to 9998 and not membership, so a value outside
                ' AERTable5Enum is stored and written as its integer.
                If Value >= 0 AndAlso Value < 9999 Then
                    Me.mMethod = Value
                Else
                    Throw New ArgumentOutOfRangeException()
                End If
            End Set
        End Property
        Public Property TStamp() As Date
            Get
                Return mTStamp
            End Get
            Set(ByVal Value As Date)
                mTStamp = Value
            End Set
        End Property
        Public Property SampleValue() As Decimal?
            Get
                Return mSampleValue
            End Get
            Set(ByVal Value As Decimal?)
                If Not Value.HasValue Then
                    mSampleValue = Nothing
                ElseIf Value.Value.ToString.Length <= 10 AndAlso Math.Round(Value.Value, 5) = Value.Value Then
                    mSampleValue = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gives the value as written into RD lines: empty when there is no value, fixed decimals
        ''' when SampleValueDecimalPlaces is 0 to 5, and otherwise the Decimal's own text. With two
        ''' places, 3.14159 becomes 3.14; with no places set it stays 3.14159.
        ''' </summary>
        Public ReadOnly Property SampleValueText() As String
            Get
                If Not mSampleValue.HasValue Then Return String.Empty
                If mSampleValueDecimalPlaces.HasValue Then
                    Select Case mSampleValueDecimalPlaces.Value
                        Case 0 : Return String.Format("{0:0}", mSampleValue)
                        Case 1 : Return String.Format("{0:0.0}", mSampleValue)
                        Case 2 : Return String.Format("{0:0.00}", mSampleValue)
                        Case 3 : Return String.Format("{0:0.000}", mSampleValue)
                        Case 4 : Return String.Format("{0:0.0000}", mSampleValue)
                        Case 5 : Return String.Format("{0:0.00000}", mSampleValue)
                    End Select
                End If
                ' A Decimal keeps its scale in ToString, so a stored 1.50 is written as 1.50 here.
                Return mSampleValue.ToString
            End Get
        End Property
        Public Property SampleValueDecimalPlaces() As Integer?
            Get
                Return mSampleValueDecimalPlaces
            End Get
            Set(ByVal value As Integer?)
                ' Accepts Nothing or 0 to 5; Nothing passes because GetValueOrDefault gives 0.
                If value.GetValueOrDefault >= 0 AndAlso value.GetValueOrDefault <= 5 Then
                    mSampleValueDecimalPlaces = value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Turns a format string from 0 up to 0.00000 into a decimal-place count. Only those exact
        ''' strings match; anything else, including empty or Nothing, leaves the count at Nothing,
        ''' so SampleValueText falls back to plain text.
        ''' </summary>
        Public Sub SetSampleValueDecimalPlacesFromVB6FormatString(ByVal vb6FormatString As String)
            mSampleValueDecimalPlaces = Nothing
            If Not String.IsNullOrEmpty(vb6FormatString) Then
                Select Case vb6FormatString
                    Case "0" : mSampleValueDecimalPlaces = 0
                    Case "0.0" : mSampleValueDecimalPlaces = 1
                    Case "0.00" : mSampleValueDecimalPlaces = 2
                    Case "0.000" : mSampleValueDecimalPlaces = 3
                    Case "0.0000" : mSampleValueDecimalPlaces = 4
                    Case "0.00000" : mSampleValueDecimalPlaces = 5
                    Case Else : mSampleValueDecimalPlaces = Nothing
                End Select
            End If
        End Sub

        Public Property AnalyzerCommentCode() As AERTable6Enum?
            Get
                Return mAnalyzerCommentCode
            End Get
            Set(ByVal Value As AERTable6Enum?)
                ' Nothing clears the code; any other value must be a defined AERTable6Enum member.
                If Not Value.HasValue OrElse [Enum].IsDefined(GetType(AERTable6Enum), Value.Value) Then
                    mAnalyzerCommentCode = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property Interval() As AERTable3Enum
            Get
                Return mInterval
            End Get
            Set(ByVal Value As AERTable3Enum)
                ' Only defined members are stored; the value is written as Table3 text and enters
                ' the sort key by its ordinal.
                If [Enum].IsDefined(GetType(AERTable3Enum), Value) Then
                    mInterval = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property VMVCode() As AERTable2VMVEnum
            Get
                Return mVMVCode
            End Get
            Set(ByVal Value As AERTable2VMVEnum)
                ' Checks only the range 0 to 999999, which matches the six-digit measurement field
                ' of the sort key, so any number in that range is stored, including Unknown.
                If Value >= 0 AndAlso Value <= 999999 Then
                    Me.mVMVCode = Value
                Else
                    Throw New ArgumentOutOfRangeException()
                End If
            End Set
        End Property
        Public Property ReadingType() As AERTable7Enum
            Get
                Return mReadingType
            End Get
            Set(ByVal Value As AERTable7Enum)
                ' Only defined members are stored; the name is written, and the ordinal enters the
                ' sort key.
                If [Enum].IsDefined(GetType(AERTable7Enum), Value) Then
                    mReadingType = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Private Property Qualifier3() As AERTable9Enum
            Get
                Return mQualifier3
            End Get
            Set(ByVal Value As AERTable9Enum)
                If [Enum].IsDefined(GetType(AERTable9Enum), Value) Then
                    mQualifier3 = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Private Property Qualifier4() As Decimal?
            Get
                Return mQualifier4
            End Get
            Set(ByVal Value As Decimal?)
                If Not Value.HasValue Then
                    mQualifier4 = Nothing
                ElseIf Value.Value.ToString.Length <= 10 AndAlso Math.Round(Value.Value, 5) = Value.Value Then
                    mQualifier4 = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property Qualifier5() As String
            Get
                Return mQualifier5
            End Get
            Set(ByVal Value As String)
                ' Free-text comment: Nothing or empty, or at most 70 characters with no pipe and
                ' no CR-LF pair.
                If String.IsNullOrEmpty(Value) OrElse _
                    (Value.Length <= 70 AndAlso Not Value.Contains("|") AndAlso Not Value.Contains(vbCrLf)) Then
                    mQualifier5 = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property OperationalModeCode() As AERTable8Enum?
            Get
                Return mOperationalModeCode
            End Get
            Set(ByVal Value As AERTable8Enum?)
                If Not Value.HasValue OrElse [Enum].IsDefined(GetType(AERTable8Enum), Value.Value) Then
                    mOperationalModeCode = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property Qualifier7() As Integer?
            Get
                Return mQualifier7
            End Get
            Set(ByVal Value As Integer?)
                ' Accepts Nothing, or a value from 0 to 999999; AndAlso binds before OrElse, so
                ' both bounds apply together.
                If Not Value.HasValue OrElse Value.Value >= 0 AndAlso Value.Value <= 999999 Then
                    mQualifier7 = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Public Property DataQualityFlag() As AERTable10Enum?
            Get
                Return mDataQuality
            End Get
            Set(ByVal Value As AERTable10Enum?)
                ' Nothing clears the flag; otherwise only defined AERTable10Enum members are
                ' stored.
                If Not Value.HasValue OrElse [Enum].IsDefined(GetType(AERTable10Enum), Value.Value) Then
                    mDataQuality = Value
                Else
                    Throw New ArgumentException()
                End If
            End Set
        End Property
        Private Property Qualifier9() As Object
            Get
                Return mQualifier9
            End Get
            Set(ByVal Value As Object)
                mQualifier9 = Value
            End Set
        End Property
        Private Property Qualifier10() As Object
            Get
                Return mQualifier10
            End Get
            Set(ByVal Value As Object)
                mQualifier10 = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Trailer record whose whole line is EOF; its sort key places it after every other record.
    ''' </summary>
    Public Class EOFRecord
        Implements IAERRecord

        Public Sub New()

        End Sub

        Public ReadOnly Property DelimitedText() As String Implements IAERRecord.DelimitedText
            Get
                Return "EOF"
            End Get
        End Property
        Public ReadOnly Property TransactionType() As TransactionTypeEnum Implements IAERRecord.TransactionType
            Get
                Return TransactionTypeEnum.EOF
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Common contract for the four record kinds: TransactionType selects the key layout in
    ''' AERRecords, and DelimitedText is the line written to the file.
    ''' </summary>
    Public Interface IAERRecord
        ReadOnly Property TransactionType() As TransactionTypeEnum
        ReadOnly Property DelimitedText() As String
    End Interface


    ''' <summary>
    ''' Collection of report records keyed by a string built from each record's identifying fields.
    ''' The SortedDictionary keeps records in key order, which fixes the line order of the written
    ''' file, and it rejects a second record with the same key.
    ''' </summary>
    Public Class AERRecords

        ''' <summary>
        ''' A key is computed when its record is added. If a record's station, code, interval,
        ''' reading type, duration or time changes afterwards, it stays under its old key, and
        ''' Remove or Exists given that record will not find it.
        ''' </summary>
        Private mRecords As New SortedDictionary(Of String, IAERRecord)

        Public Sub New()

        End Sub

        Public ReadOnly Property Records() As SortedDictionary(Of String, IAERRecord).ValueCollection
            Get
                ' Returns the live value collection in key order: HH first, then each station's SS
                ' and RD records, then EOF.
                Return mRecords.Values
            End Get
        End Property

        ''' <summary>
        ''' Looks up a record using the same fields as AssembleSortKey, with enum codes passed as
        ''' integers. RD lookups need every optional argument and SS lookups need station and time;
        ''' otherwise AssembleSortKey throws instead of returning Nothing.
        ''' </summary>
        Public Function ItemOrNothing(ByVal transType As TransactionTypeEnum, Optional ByVal staID As Integer? = Nothing, _
            Optional ByVal vmcCode As Integer? = Nothing, Optional ByVal intervalCode As Integer? = Nothing, _
            Optional ByVal readingType As Integer? = Nothing, Optional ByVal durationCode As Integer? = Nothing, _
            Optional ByVal time As Date? = Nothing) As IAERRecord
            Dim skey As String = AssembleSortKey(transType, staID, vmcCode, intervalCode, readingType, durationCode, time)
            If mRecords.ContainsKey(skey) Then
                Return mRecords(skey)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Throws if the key is already present, for example for a second HH record or for two RD
        ''' records that agree on every key field down to the minute.
        ''' </summary>
        Public Sub Add(ByVal rec As IAERRecord)
            mRecords.Add(AssembleSortKey(rec), rec)
        End Sub
        ''' <summary>
        ''' Removes whatever is stored under the record's current key; nothing happens when that key
        ''' is absent.
        ''' </summary>
        Public Sub Remove(ByVal rec As IAERRecord)
            mRecords.Remove(AssembleSortKey(rec))
        End Sub
        ''' <summary>
        ''' Same argument rules as ItemOrNothing.
        ''' </summary>
        Public Function Exists(ByVal transType As TransactionTypeEnum, Optional ByVal staID As Integer? = Nothing, _
    Optional ByVal vmcCode As Integer? = Nothing, Optional ByVal intervalCode As Integer? = Nothing, _
    Optional ByVal readingType As Integer? = Nothing, Optional ByVal durationCode As Integer? = Nothing, _
    Optional ByVal time As Date? = Nothing) As Boolean

            Return (mRecords.ContainsKey(AssembleSortKey(transType, staID, vmcCode, intervalCode, readingType, durationCode, _
                time)))
        End Function
        ''' <summary>
        ''' Checks the key computed from the record's current fields, not whether this particular
        ''' instance is stored.
        ''' </summary>
        Public Function Exists(ByVal rec As IAERRecord) As Boolean
            Return (mRecords.ContainsKey(AssembleSortKey(rec)))
        End Function
        ''' <summary>
        ''' Creates a record of the requested kind with only its key fields set, stores it and
        ''' returns it for the caller to fill in. RD needs all six optional arguments and SS needs
        ''' station and time, while HH and EOF ignore them. Adding a kind whose key is already
        ''' present throws.
        ''' </summary>
        Public Function AddNew(ByVal transType As TransactionTypeEnum, Optional ByVal staID As Integer? = Nothing, _
            Optional ByVal vmcCode As AERTable2VMVEnum? = Nothing, Optional ByVal intervalCode As AERTable3Enum? = Nothing, _
            Optional ByVal readingType As AERTable7Enum? = Nothing, Optional ByVal durationCode As AERTable3Enum? = Nothing, _
            Optional ByVal time As Date? = Nothing) As IAERRecord
            Dim newRec As IAERRecord = Nothing
            Select Case transType
                Case TransactionTypeEnum.RD
                    If Not staID.HasValue OrElse Not vmcCode.HasValue OrElse Not time.HasValue OrElse _
                    Not intervalCode.HasValue OrElse Not readingType.HasValue OrElse Not durationCode.HasValue Then
                        Throw New ArgumentException()
                    End If
                    ' Object-initialiser assignments go through the validating setters, so an
                    ' out-of-range station or undefined code throws before anything is stored.
                    newRec = New RDRecord With {.StationID = staID.Value, .VMVCode = vmcCode.Value, .TStamp = time.Value, _
                        .Interval = intervalCode.Value, .ReadingType = readingType.Value, .SampleDuration = durationCode.Value}
                Case TransactionTypeEnum.SS
                    If Not staID.HasValue OrElse Not time.HasValue Then Throw New ArgumentException
                    newRec = New SSRecord With {.StationID = staID.Value, .EffectiveDate = time.Value}
                Case TransactionTypeEnum.HH
                    newRec = New HHRecord()
                Case TransactionTypeEnum.EOF
                    newRec = New EOFRecord()
            End Select

            ' The record is keyed from its own properties, the same way Add, Remove and Exists
            ' compute keys.
            mRecords.Add(AssembleSortKey(newRec), newRec)
            Return newRec
        End Function
        ''' <summary>
        ''' Builds a zero-padded key from station (9 digits), record kind (2), measurement code (6),
        ''' the interval, reading type and duration ordinals (4 each), and the time to the minute.
        ''' Padding makes string order follow numeric order, so records sort by station, then kind,
        ''' then code, and finally time.
        ''' </summary>
        Private Function AssembleSortKey(ByVal transType As TransactionTypeEnum, Optional ByVal staID As Integer? = Nothing, _
            Optional ByVal vmcCode As Integer? = Nothing, Optional ByVal intervalCode As Integer? = Nothing, _
            Optional ByVal readingType As Integer? = Nothing, Optional ByVal durationCode As Integer? = Nothing, _
            Optional ByVal time As Date? = Nothing) As String
            Dim sKeyFMTStr As String = "{0:000000000}|{1:00}|{2:000000}|{3:0000}|{4:0000}|{5:0000}|{6:yyyyMMdd HHmm}"
            Select Case transType
                Case TransactionTypeEnum.RD
                    If Not staID.HasValue OrElse Not time.HasValue OrElse _
                    Not vmcCode.HasValue OrElse Not readingType.HasValue OrElse _
                    Not intervalCode.HasValue OrElse Not durationCode.HasValue Then
                        Throw New ArgumentException()
                    End If
                    ' For example, station 123 with CO_ppm, interval HR_1, reading AVG and
                    ' duration HR_1 gives 000000123|02|099912|0002|0003|0002| followed by the time
                    ' as yyyyMMdd HHmm.
                    Return String.Format(sKeyFMTStr, staID.Value, 2, vmcCode.Value, intervalCode.Value, _
                        readingType.Value, durationCode.Value, time.Value)
                Case TransactionTypeEnum.SS
                    If Not staID.HasValue OrElse Not time.HasValue Then Throw New ArgumentException
                    ' Kind 01 places a station's status records ahead of its readings, which use
                    ' kind 02; the measurement fields are zero.
                    Return String.Format(sKeyFMTStr, staID.Value, 1, 0, 0, 0, 0, time.Value)
                Case TransactionTypeEnum.HH
                    ' A constant key with station 0 and kind 00 sorts before every station record
                    ' and allows only one HH record.
                    Return String.Format(sKeyFMTStr, 0, 0, 0, 0, 0, 0, New Date(1999, 1, 1))
                Case TransactionTypeEnum.EOF
                    ' Station 999999999 is above the highest station number the setters allow, so
                    ' EOF sorts last.
                    Return String.Format(sKeyFMTStr, 999999999, 0, 0, 0, 0, 0, New Date(1999, 1, 1))
                Case Else
                    Throw New ArgumentException()
            End Select
        End Function
        ''' <summary>
        ''' Pulls the key fields from a record and converts enum codes to integers. A record that
        ''' reports RD or SS but is not of the matching class throws.
        ''' </summary>
        Private Function AssembleSortKey(ByVal rec As IAERRecord) As String
            Select Case rec.TransactionType
                Case TransactionTypeEnum.RD
                    Dim r As RDRecord = TryCast(rec, RDRecord)
                    If r Is Nothing Then Throw New Exception
                    Return AssembleSortKey(r.TransactionType, r.StationID, CInt(r.VMVCode), CInt(r.Interval), _
                        CInt(r.ReadingType), CInt(r.SampleDuration), r.TStamp)
                Case TransactionTypeEnum.SS
                    Dim r As SSRecord = TryCast(rec, SSRecord)
                    If r Is Nothing Then Throw New Exception
                    Return AssembleSortKey(r.TransactionType, r.StationID, , , , , r.EffectiveDate)
                Case TransactionTypeEnum.HH
                    Return AssembleSortKey(rec.TransactionType)
                Case TransactionTypeEnum.EOF
                    Return AssembleSortKey(rec.TransactionType)
                Case Else
                    Throw New ArgumentException()
            End Select
        End Function

        ''' <summary>
        ''' Writes each record's line in key order to drivePath\FileName, replacing any existing
        ''' file. It returns False after reporting an error when there is no file name or when
        ''' creating or writing the file fails.
        ''' </summary>
        Public Function WriteToFile(ByVal drivePath As String) As Boolean
            Dim ret As Boolean = True
            Dim fs As IO.FileStream = Nothing
            Dim sw As IO.StreamWriter = Nothing
            ' The name comes from the HH record; without one, no file is opened.
            Dim fname As String = Me.FileName
            If String.IsNullOrEmpty(fname) Then
                Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERR, "AER-0010", "File name not specified")
                Return False
            End If
            Try
                ' FileMode.Create truncates an existing file, and FileShare.None keeps other
                ' handles out while writing. drivePath is joined to the name with a single
                ' backslash, exactly as given.
                fs = IO.File.Open(String.Format("{0}\{1}", drivePath, fname), IO.FileMode.Create, _
                    IO.FileAccess.Write, IO.FileShare.None)
                If fs Is Nothing Then
                    Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERR, "AER-0011", _
                        "Unable to open file stream.")
                    Return False
                End If
                ' ASCII encoding writes characters outside that range as question marks.
                sw = New IO.StreamWriter(fs, System.Text.Encoding.ASCII)
                If sw Is Nothing Then
                    Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERR, "AER-0012", _
                    "Unable to open stream writer.")
                    Return False
                End If
                ' Write failures are reported separately from open failures; in either case the
                ' Finally block closes the writer and stream, including after an early Return
                ' False.
                Try
                    For Each rec As IAERRecord In Records
                        sw.WriteLine(rec.DelimitedText)

                    Next
                Catch ex As Exception
                    Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERR, "AER-0013", _
                    "Error in writing records.", ex.Message)
                    ret = False
                End Try

            Catch ex As Exception
                Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERR, "AER-0014", _
                  "Error in creating file.", ex.Message)
                ret = False
            Finally
                ' Closing the writer first flushes its buffered lines into the stream before the
                ' stream is closed.
                If sw IsNot Nothing Then sw.Close()
                If fs IsNot Nothing Then fs.Close()
                sw = Nothing
                fs = Nothing
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Built from the HH record's FileName plus .mdf, so MAR01 gives MAR01.mdf; it is empty
        ''' when there is no HH record or its FileName is empty.
        ''' </summary>
        Public ReadOnly Property FileName() As String
            Get
                Dim ret As String = ""
                Dim hhr As HHRecord = TryCast(ItemOrNothing(TransactionTypeEnum.HH), HHRecord)
                If hhr IsNot Nothing AndAlso Not String.IsNullOrEmpty(hhr.FileName) Then
                    ret = hhr.FileName + ".mdf"
                End If
                Return ret
            End Get
        End Property
    End Class

End Module
