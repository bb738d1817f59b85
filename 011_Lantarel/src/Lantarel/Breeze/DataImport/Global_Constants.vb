Namespace Lantarel.Breeze.DataImport

    ''' <summary>
    ''' Description of the different sources for data used in this import/export app
    ''' </summary>
    ''' <remarks>
    ''' These values correspond to fields on the Lantarel.Breeze.General DataSource table and should not be
    ''' modified without reviewing all functionality in the Delegation pages (Systems, Configuration)
    ''' </remarks>
    Public Enum DataSourceConstantEnum As Integer
        ''' <summary>
        ''' None is 0 so an enum variable that was never assigned reads as None rather than as a
        ''' real source.
        ''' </summary>
        None = 0

        FromMonPlan = 5001
        FromFuel = 5002
        FromO2 = 5003
        FromCalData = 5004
        FromUnits = 5005
        Standard = 5006 'numbers and dash in the options
        FromPNG = 5007 'numbers, letters and dash in the options
        ''' <summary>
        ''' CTOUT lies outside the 5001 to 5007 run, so a range check from FromMonPlan to FromPNG
        ''' does not include it.
        ''' </summary>
        CTOUT = 5050 'monitoring plan fields using CT chain schema
        VerbatimPassThruNoDefaultForDryBasisFactors = 5051 ' caller spelling: the record's data source text names it
        cInputLoadNonLoadBased = 5052 ' caller spelling: the record's data source text names it
        USPOpSuccessCountContingent = 5053 ' caller spelling (028's ColumnTag): the record's data source text names it
    End Enum
    Public Enum DataSourceTypeEnum As Integer
        Unknown = 0
        PID = 1 'only number and require to map to CEDR PID
        Number = 2
        [String] = 3
        [Date] = 4
        Constant = 5
        NumberList = 6
        StringList = 7
        ' Caller spellings of the members above.
        Cedar = PID
        CEM = PID
        InstrumentTag = PID
        IOPID = PID
        MiscConstant = Constant
        Gaps = PID
        Operating = PID
        DIValue = Constant ' caller spelling (028's ColumnTag)
    End Enum

End Namespace
