Namespace Global.Lantarel.BreezeGHG.XmlEggrt

''' <summary>
''' Default CH4 and N2O emission factors (kg per mmBtu) of 40 CFR 98 Table C-2 by fuel type.
''' Nothing for a fuel type the table does not cover.
''' </summary>
Public Class DefaultEmissionFactors

#Region " Public Class-Level Methods "

	''' <summary>
	''' With energyIndustry, coal and coke take the table note's 1 g CH4/mmBtu for the IPCC
	''' "Energy Industry" category.
	''' </summary>
	Public Shared Function GetDefaultCH4EmissionFactor(fuelType As SPCFuelList, energyIndustry As Boolean) As Decimal?
		' Both factor functions first map the fuel type through GetFuelGroup, so changing a group
		' assignment there changes the CH4 and N2O results together.
		Select Case GetFuelGroup(fuelType)
			' Coal and coke is the only group whose factor depends on energyIndustry: Bituminous
			' gives 0.001 with the flag set and 0.011 without it.
			Case FuelGroup.CoalAndCoke : Return If(energyIndustry, 0.001D, 0.011D)
			Case FuelGroup.NaturalGas : Return 0.001D
			Case FuelGroup.Petroleum, FuelGroup.FuelGas : Return 0.003D
			Case FuelGroup.OtherSolid, FuelGroup.BiomassSolid : Return 0.032D
			Case FuelGroup.Wood : Return 0.0072D
			Case FuelGroup.BlastFurnaceGas : Return 0.000022D
			Case FuelGroup.CokeOvenGas : Return 0.00048D
			Case FuelGroup.BiomassGas : Return 0.0032D
			Case FuelGroup.BiomassLiquid : Return 0.0011D
		End Select
		' A fuel type in no group reaches this line; in a Decimal? function Return Nothing yields
		' a value with no number, not 0, so callers can tell "not in the table" apart from a real
		' factor.
		Return Nothing
	End Function

	''' <summary>
	''' Unlike the CH4 lookup, the N2O factor takes no energyIndustry flag, so coal and coke always
	''' get 0.0016.
	''' </summary>
	Public Shared Function GetDefaultN2OEmissionFactor(fuelType As SPCFuelList) As Decimal?
		Select Case GetFuelGroup(fuelType)
			Case FuelGroup.CoalAndCoke : Return 0.0016D
			' Natural gas, blast furnace gas and coke oven gas share one N2O factor, while their
			' CH4 factors differ.
			Case FuelGroup.NaturalGas, FuelGroup.BlastFurnaceGas, FuelGroup.CokeOvenGas : Return 0.0001D
			Case FuelGroup.Petroleum, FuelGroup.FuelGas : Return 0.0006D
			Case FuelGroup.OtherSolid, FuelGroup.BiomassSolid : Return 0.0042D
			Case FuelGroup.Wood : Return 0.0036D
			Case FuelGroup.BiomassGas : Return 0.00063D
			Case FuelGroup.BiomassLiquid : Return 0.00011D
		End Select
		Return Nothing
	End Function

#End Region

#Region " Private Members "

	''' <summary>
	''' The rows of Table C-2.
	''' </summary>
	Private Enum FuelGroup
		''' <summary>
		''' None is the enum's 0 member and is what GetFuelGroup returns for any fuel type it does
		''' not list; neither factor function has a case for it.
		''' </summary>
		None
		CoalAndCoke
		NaturalGas
		Petroleum
		FuelGas
		OtherSolid
		BlastFurnaceGas
		CokeOvenGas
		''' <summary>
		''' BiomassSolid gets the same factors as OtherSolid in both lookups while staying a
		''' separate group.
		''' </summary>
		BiomassSolid
		Wood
		BiomassGas
		BiomassLiquid
	End Enum

	''' <summary>
	''' Any SPCFuelList member not named in a Case falls through to None, so a newly added fuel type
	''' gets no factor until it is listed here.
	''' </summary>
	Private Shared Function GetFuelGroup(fuelType As SPCFuelList) As FuelGroup
		Select Case fuelType
			Case SPCFuelList.Anthracite, SPCFuelList.Bituminous, SPCFuelList.Subbituminous, SPCFuelList.Lignite,
				 SPCFuelList.Coke, SPCFuelList.CoalCoke, SPCFuelList.MixedCommercialsector, SPCFuelList.MixedIndustrialcoking,
				 SPCFuelList.MixedIndustrialsector, SPCFuelList.MixedElectricPowersector, SPCFuelList.MixedElectricPowersector1
				Return FuelGroup.CoalAndCoke
			Case SPCFuelList.NaturalGasWeightedUSAverage
				Return FuelGroup.NaturalGas
			Case SPCFuelList.DistillateFuelOilNo1, SPCFuelList.DistillateFuelOilNo2, SPCFuelList.DistillateFuelOilNo4,
				 SPCFuelList.ResidualFuelOilNo5, SPCFuelList.ResidualFuelOilNo6, SPCFuelList.UsedOil, SPCFuelList.Kerosene,
				 SPCFuelList.LiquefiedpetroleumgasesLPG, SPCFuelList.Propylene, SPCFuelList.Ethane, SPCFuelList.Ethylene,
				 SPCFuelList.Isobutane, SPCFuelList.Isobutylene, SPCFuelList.Butane, SPCFuelList.Butylene,
				 SPCFuelList.Naphtha401degF, SPCFuelList.NaturalGasoline, SPCFuelList.OtherOil401degF, SPCFuelList.PentanesPlus,
				 SPCFuelList.PetrochemicalFeedstocks, SPCFuelList.PetroleumCoke1, SPCFuelList.SpecialNaphtha,
				 SPCFuelList.UnfinishedOils, SPCFuelList.HeavyGasOils, SPCFuelList.Lubricants, SPCFuelList.MotorGasoline,
				 SPCFuelList.AviationGasoline, SPCFuelList.KeroseneTypeJetFuel, SPCFuelList.AsphaltandRoadOil,
				 SPCFuelList.CrudeOil, SPCFuelList.Propane, SPCFuelList.PropaneGas
				Return FuelGroup.Petroleum
			Case SPCFuelList.FuelGas
				Return FuelGroup.FuelGas
			' PetroleumCoke maps to OtherSolid, while PetroleumCoke1 is listed under Petroleum, so
			' the two members get different factors.
			Case SPCFuelList.MunicipalSolidWaste, SPCFuelList.Tires, SPCFuelList.Plastics, SPCFuelList.PetroleumCoke
				Return FuelGroup.OtherSolid
			Case SPCFuelList.BlastFurnaceGas
				Return FuelGroup.BlastFurnaceGas
			Case SPCFuelList.CokeOvenGas
				Return FuelGroup.CokeOvenGas
			Case SPCFuelList.AgriculturalByproducts, SPCFuelList.Peat, SPCFuelList.SolidByproducts
				Return FuelGroup.BiomassSolid
			Case SPCFuelList.WoodandWoodResiduals, SPCFuelList.WoodandWoodResidualsdrybasis
				Return FuelGroup.Wood
			Case SPCFuelList.BiogasCapturedmethane, SPCFuelList.LandfillGas, SPCFuelList.OtherBiomassGases
				Return FuelGroup.BiomassGas
			Case SPCFuelList.Ethanol100, SPCFuelList.Ethanol, SPCFuelList.Biodiesel, SPCFuelList.Biodiesel100,
				 SPCFuelList.RenderedAnimalFat, SPCFuelList.VegetableOil
				Return FuelGroup.BiomassLiquid
		End Select
		Return FuelGroup.None
	End Function

	''' <summary>
	''' With only a private constructor and Shared members, callers can't create an instance and use
	''' the class only through its shared functions.
	''' </summary>
	Private Sub New()
	End Sub

#End Region

End Class

End Namespace
