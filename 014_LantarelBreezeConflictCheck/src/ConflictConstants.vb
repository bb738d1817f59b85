''' <summary>
''' These constants contain the end points that the software uses to check the unit
''' </summary>
''' <remarks></remarks>
Module ConflictConstants
	' Diluent Cap
	'is the Diluent Cap in percent 0.96% < 1% even
	Public Const DiluentCap_TurbineCO2 As Integer = 1
	''' <summary>
	''' Turbine and boiler caps differ: CO2 is 1 for a turbine and 5 for a boiler, O2 is 19 for a
	''' turbine and 14 for a boiler. All are whole percent.
	''' </summary>
	Public Const DiluentCap_BoilerCO2 As Integer = 5
	Public Const DiluentCap_TurbineO2 As Integer = 19			 'O2 for a Turbine
	Public Const DiluentCap_BoilerO2 As Integer = 14			  '14% for O2 for a boiler

#Region " F & B Factor ranges "
	''' <summary>
	''' Each Min/Max pair bounds a plausibility range for one factor.
	''' </summary>
	Public Const MinValue_UnitFdFactor As Integer = 7000		' Unit Fd factor range (scf/MMBTU)
	Public Const MaxValue_UnitFdFactor As Integer = 10100
	Public Const MinValue_UnitFcFactor As Integer = 900		   ' Unit Fc factor range (scf/MMBTU)
	Public Const MaxValue_UnitFcFactor As Integer = 1970
	Public Const MinValue_UnitFwFactor As Integer = 10000	   ' Unit Fw factor range (scf/MMBTU)
	Public Const MaxValue_UnitFwFactor As Integer = 11950
	Public Const MinValue_GasFdFactor As Integer = 7000		 ' Natural Gas, taken from tables 1, 2  (scf/MMBTU)
	Public Const MaxValue_GasFdFactor As Integer = 9000
	Public Const MinValue_OilFdFactor As Integer = 9000		 '  Wood Waste fuels (dry basis), taken from tables 1, 2
	Public Const MaxValue_OilFdFactor As Integer = 9500
	Public Const MinValue_GasFcFactor As Integer = 900		  ' Natural Gas, taken from tables 1, 2  (scf/MMBTU)
	Public Const MaxValue_GasFcFactor As Integer = 1300
	Public Const MinValue_OilFcFactor As Integer = 1320		 '  Wood Waste fuels (dry basis), taken from tables 1, 2
	Public Const MaxValue_OilFcFactor As Integer = 1520
#End Region

#Region " PNG Range "
	''' <summary>
	''' This range sits inside the any-gas range below, so a value can fail this check and still
	''' pass that one.
	''' </summary>
	Public Const MinValue_PNGGasGCV As Integer = 90000		  ' tables 1 PNG Gas lower limit (BTU/scf)
	Public Const MaxValue_PNGGasGCV As Integer = 110000
#End Region

#Region " Gas GCV Range "
	Public Const MinValue_AnyGasGCV As Integer = 30000
	Public Const MaxValue_AnyGasGCV As Integer = 210000
#End Region


#Region " Oil GVC ranges "
	Public Const MinValue_OilGCV_BtuLB As Integer = 18000	   'range for #2 oil is 19000-20000
	Public Const MaxValue_OilGCV_BtuLB As Integer = 22000
	Public Const MinValue_OilGCV_BtuGAL As Integer = 125000	 'range for #2 oil is 129000-145000
	Public Const MaxValue_OilGCV_BtuGAL As Integer = 160000

	''' <summary>
	''' These bounds follow from the per-gallon range. Per barrel they are 42 times it: 125000 × 42
	''' = 5250000 and 160000 × 42 = 6720000. Per cubic foot they are about 7.481 times it: 125000 ×
	''' 7.481 = 935125. Per cubic metre they are about 35.31 times the cubic-foot bounds.
	''' </summary>
	Public Const MinValue_OilGCV_BtuBBL As Decimal = 5250000D
	Public Const MaxValue_OilGCV_BtuBBL As Decimal = 6720000D
	Public Const MinValue_OilGCV_BtuSCF As Decimal = 935125.000D
	Public Const MaxValue_OilGCV_BtuSCF As Decimal = 1196960.000D
	Public Const MinValue_OilGCV_BtuM3 As Decimal = 33021500.000D
	Public Const MaxValue_OilGCV_BtuM3 As Decimal = 42267520.000D
#End Region

#Region " Oil Density ranges "
	Public Const MinValue_OilDensity_LbGal As Decimal = 6.6D
	Public Const MaxValue_OilDensity_LbGal As Decimal = 7.5D
#End Region

#Region " Bias Factor ranges "
	''' <summary>
	''' The bias factor must lie between 1 and 1.111.
	''' </summary>
	Public Const MinValue_BiasFactor As Decimal = 1
	Public Const MaxValue_BiasFactor As Decimal = 1.111D
#End Region

#Region " Gas Defaults "
	Public Const MinValue_GasDefaultSO2Rate As Decimal = 0.0006D
	Public Const MaxValue_GasDefaultSO2Rate As Decimal = 1
#End Region

#Region " Gas Defaults "
	Public Const MinValue_GasSulfurContent As Decimal = 0.1D
	Public Const MaxValue_GasSulfurContent As Decimal = 500
#End Region

#Region " Gas Defaults "
	Public Const MinValue_OilSulfurContent As Decimal = 0.0001D
	Public Const MaxValue_OilSulfurContent As Decimal = 5
#End Region

	Public Const cDownCO2Limit As Integer = 1
	Public Const cDownO2Limit As Integer = 19
	Public Const cDownFlowLimit As Integer = 5
	Public Const cDownNOxLimit As Integer = 10
	Public Const cDownNOxLimitPPM As Integer = 5
	Public Const cDownSO2Limit As Integer = 10
	Public Const cDownSO2LimitPPM As Integer = 10
	Public Const cDownPMLimit As Integer = 10
	Public Const cDownFuelFlowLimit As Integer = 5
	Public Const cDownUnitLoadLimit_MW As Integer = 1
	Public Const cDownUnitLoadLimit_MWPercent As Integer = 3
	Public Const cDownUnitLoadLimit_Steam As Integer = 4
	Public Const cDownUnitLoadLimit_HI As Integer = 8 	'# MMBTU/HR

	Public Const cDownHIRateLimit As Integer = 8	'# MMBTU/HR

End Module
