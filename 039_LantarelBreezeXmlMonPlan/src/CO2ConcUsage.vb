Option Explicit On
Option Strict On

''' <summary>
''' Shows which calculations take CO2 concentration at one unit, stack or pipe over a time range,
''' and whether that CO2 is measured or worked out from O2. All flags are worked out once in the
''' constructor, the same way as O2ConcUsage.
''' </summary>
Public Class CO2ConcUsage
    Public ReadOnly UnitStackPipe As IUnitStackPipe
    Public ReadOnly BeginDate As Date
    Public ReadOnly EndDate As Date
    Public ReadOnly IsUsedForCO2Mass As Boolean
    Public ReadOnly IsUsedForHeatInput As Boolean
    Public ReadOnly IsUsedForNOxRate As Boolean
    Public ReadOnly IsUsedForSO2Rate As Boolean
    ''' <summary>
    ''' CO2 mass takes CO2 worked out from O2 (F-14A/F-14B) during some part of the range.
    ''' </summary>
    Public ReadOnly IsCO2ConcFromO2Conc As Boolean
    ''' <summary>
    ''' CO2 mass takes CO2 worked out from O2 at both ends of the range.
    ''' </summary>
    Public ReadOnly IsCO2ConcFromO2ConcEntirePeriod As Boolean

    Public Sub New(ByVal usp As IUnitStackPipe, ByVal tstamp As Date)
        Me.New(usp, tstamp, tstamp)
    End Sub

    Public Sub New(ByVal usp As IUnitStackPipe, ByVal firstTStamp As Date, ByVal lastTStamp As Date)
        UnitStackPipe = usp
        BeginDate = firstTStamp
        EndDate = lastTStamp
        ' As for O2, each use needs both the monitoring method and the matching formula.
        IsUsedForCO2Mass = usp.IsMonMethodDefined_(MonMethodCategory.CO2_CEM, firstTStamp, lastTStamp)
        IsUsedForHeatInput = usp.IsMonMethodDefined_(MonMethodCategory.HI_CEM, firstTStamp, lastTStamp) _
            AndAlso usp.IsFormulaDefined_(FormulaCategory.HeatInputUsingCO2, firstTStamp, lastTStamp)
        IsUsedForNOxRate = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_CEM, firstTStamp, lastTStamp) _
            AndAlso usp.IsFormulaDefined_(FormulaCategory.NOxRateUsingCO2, firstTStamp, lastTStamp)
        IsUsedForSO2Rate = usp.IsMonMethodDefined_(MonMethodCategory.MATS_SO2_CEM, firstTStamp, lastTStamp) _
            AndAlso usp.IsFormulaDefined_(FormulaCategory.SO2RateUsingCO2, firstTStamp, lastTStamp)
        IsCO2ConcFromO2Conc = IsUsedForCO2Mass AndAlso usp.IsFormulaDefined_(FormulaCategory.CO2ConcUsingO2, firstTStamp, lastTStamp)
        IsCO2ConcFromO2ConcEntirePeriod = IsCO2ConcFromO2Conc _
            AndAlso usp.IsFormulaDefined_(FormulaCategory.CO2ConcUsingO2, firstTStamp) _
            AndAlso usp.IsFormulaDefined_(FormulaCategory.CO2ConcUsingO2, lastTStamp)
    End Sub

    ''' <summary>
    ''' A CO2 analyzer is needed for every use except CO2 mass worked out from O2 all through the
    ''' range.
    ''' </summary>
    Public ReadOnly Property IsCO2ConcMeasured() As Boolean
        Get
            Return (IsUsedForCO2Mass AndAlso Not IsCO2ConcFromO2ConcEntirePeriod) OrElse _
                   IsUsedForHeatInput OrElse IsUsedForNOxRate OrElse IsUsedForSO2Rate
        End Get
    End Property
End Class
