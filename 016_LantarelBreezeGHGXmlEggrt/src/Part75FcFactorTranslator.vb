''' <summary>
''' Maps a Decimal factor to an SPCFuelList fuel type by exact value match. For example, 1840 gives
''' Subbituminous and 1850 gives PetroleumCoke. Both 1920 and 1830 give WoodandWoodResiduals. Any
''' other value, even a near one such as 1840.5, falls through and returns blank. The class is used
''' only through its shared method.
''' </summary>
Public Class Part75FcFactorTranslator

#Region " Public Class-Level Methods "

	Public Shared Function GetGhgFuelTypeForP75FcFactor(fcFactor As Decimal) As SPCFuelList
		Select Case fcFactor
			Case 1970 : Return SPCFuelList.Anthracite
			Case 1800 : Return SPCFuelList.Bituminous
			Case 1840 : Return SPCFuelList.Subbituminous
			Case 1910 : Return SPCFuelList.Lignite
			Case 1850 : Return SPCFuelList.PetroleumCoke
			Case 1040 : Return SPCFuelList.NaturalGasWeightedUSAverage
			Case 1190 : Return SPCFuelList.PropaneGas
			Case 1250 : Return SPCFuelList.Butane
			Case 1420 : Return SPCFuelList.DistillateFuelOilNo2
			Case 1820 : Return SPCFuelList.MunicipalSolidWaste
			Case 1920, 1830 : Return SPCFuelList.WoodandWoodResiduals
		End Select
		Return SPCFuelList.blank
	End Function

#End Region

#Region " Private Constructor Added to Enforce Static Usage "

	Private Sub New()
	End Sub

#End Region

End Class
