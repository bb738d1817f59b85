Option Explicit On
Option Strict On

Imports Lantarel.Breeze.General

''' <summary>
''' Shows which calculations take measured O2 at one unit, stack or pipe over a time range. All
''' flags are worked out once in the constructor and do not follow later plan changes.
''' </summary>
Public Class O2ConcUsage
    Public ReadOnly UnitStackPipe As IUnitStackPipe
    Public ReadOnly BeginDate As Date
    Public ReadOnly EndDate As Date
    Public ReadOnly IsO2DryUsedForCO2Conc As Boolean
    Public ReadOnly IsO2WetUsedForCO2Conc As Boolean
    Public ReadOnly IsO2DryUsedForNOxRate As Boolean
    Public ReadOnly IsO2WetUsedForNOxRate As Boolean
    Public ReadOnly IsO2DryUsedForHeatInput As Boolean
    Public ReadOnly IsO2WetUsedForHeatInput As Boolean
    Public ReadOnly IsO2DryUsedForSO2Rate As Boolean
    Public ReadOnly IsO2WetUsedForSO2Rate As Boolean
    Public ReadOnly IsUsedForMoisture As Boolean

    ''' <summary>
    ''' One timestamp is treated as a range whose first and last ends are that same timestamp.
    ''' </summary>
    Public Sub New(ByVal usp As IUnitStackPipe, ByVal tstamp As Date)
        Me.New(usp, tstamp, tstamp)
    End Sub
    ''' <summary>
    ''' usp must not be Nothing; the first IsMonMethodDefined_ call needs it.
    ''' </summary>
    Public Sub New(ByVal usp As IUnitStackPipe, ByVal firstTStamp As Date, ByVal lastTStamp As Date)
        UnitStackPipe = usp
        BeginDate = firstTStamp
        EndDate = lastTStamp
        ' Each flag needs both the monitoring method and the matching formula in the range. A
        ' formula without its method, or a method without the formula, gives False. The dry and
        ' wet flags are worked out separately, so both can be True.
        Dim isCO2Defined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.CO2_CEM, firstTStamp, lastTStamp)
        IsO2DryUsedForCO2Conc = isCO2Defined AndAlso usp.IsFormulaDefined_(FormulaCategory.CO2ConcUsingO2Dry, firstTStamp, lastTStamp)
        IsO2WetUsedForCO2Conc = isCO2Defined AndAlso usp.IsFormulaDefined_(FormulaCategory.CO2ConcUsingO2Wet, firstTStamp, lastTStamp)
        Dim isNOxDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_CEM, firstTStamp, lastTStamp)
        IsO2DryUsedForNOxRate = isNOxDefined AndAlso usp.IsFormulaDefined_(FormulaCategory.NOxRateUsingO2Dry, firstTStamp, lastTStamp)
        IsO2WetUsedForNOxRate = isNOxDefined AndAlso usp.IsFormulaDefined_(FormulaCategory.NOxRateUsingO2Wet, firstTStamp, lastTStamp)
        Dim isHIDefined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.HI_CEM, firstTStamp, lastTStamp)
        IsO2DryUsedForHeatInput = isHIDefined AndAlso usp.IsFormulaDefined_(FormulaCategory.HeatInputUsingO2Dry, firstTStamp, lastTStamp)
        IsO2WetUsedForHeatInput = isHIDefined AndAlso usp.IsFormulaDefined_(FormulaCategory.HeatInputUsingO2Wet, firstTStamp, lastTStamp)
        Dim isSO2Defined As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.MATS_SO2_CEM, firstTStamp, lastTStamp)
        'SO2 can be calculated on an hourly basis with either hourly O2 data or a default value, so exclude case where SO2_R is using default O2.
        IsO2DryUsedForSO2Rate = isSO2Defined AndAlso usp.IsFormulaDefined_(FormulaCategory.SO2RateUsingO2Dry, firstTStamp, lastTStamp)
        IsO2WetUsedForSO2Rate = isSO2Defined AndAlso usp.IsFormulaDefined_(FormulaCategory.SO2RateUsingO2Wet, firstTStamp, lastTStamp)
        'Moisture can use hourly wet and dry O2 or wet O2 and a default value, so exclude case where Moisture is using the default O2 value.
        IsUsedForMoisture = usp.IsMonMethodDefined_(MonMethodCategory.Moisture_WetDryO2, firstTStamp, lastTStamp) _
            AndAlso usp.IsFormulaDefined_(FormulaCategory.MoistureUsingWetDryO2, firstTStamp, lastTStamp)
    End Sub

    ''' <summary>
    ''' True when either dry or wet O2 feeds the CO2 concentration.
    ''' </summary>
    Public ReadOnly Property IsUsedForCO2Conc() As Boolean
        Get
            Return IsO2DryUsedForCO2Conc OrElse IsO2WetUsedForCO2Conc
        End Get
    End Property
    ''' <summary>
    ''' True when either dry or wet O2 feeds the NOx rate.
    ''' </summary>
    Public ReadOnly Property IsUsedForNOxRate() As Boolean
        Get
            Return IsO2DryUsedForNOxRate OrElse IsO2WetUsedForNOxRate
        End Get
    End Property
    ''' <summary>
    ''' True when either dry or wet O2 feeds heat input.
    ''' </summary>
    Public ReadOnly Property IsUsedForHeatInput() As Boolean
        Get
            Return IsO2DryUsedForHeatInput OrElse IsO2WetUsedForHeatInput
        End Get
    End Property
    Public ReadOnly Property IsUsedForSO2Rate() As Boolean
        Get
            'SO2 can be calculated on an hourly basis with either hourly O2 data or a default value, so exclude case where SO2_R is using default O2.
            Return IsO2WetUsedForSO2Rate OrElse IsO2DryUsedForSO2Rate
        End Get
    End Property
End Class
