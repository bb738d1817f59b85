''' <summary>
''' Classifies fuel types as biogenic. The shared method returns True for six SPCFuelList members:
''' agricultural byproducts, biodiesel, captured biogas, rendered animal fat, vegetable oil, and
''' wood and wood residuals. It returns False for every other member, including blank. The empty
''' public constructor holds no state.
''' </summary>
Public Class BiofuelDeterminations

#Region " Public Class-Level Methods "

	Public Shared Function IsBiogenicFuel(fuelType As SPCFuelList) As Boolean
		Select Case fuelType
			Case SPCFuelList.AgriculturalByproducts : Return True
			Case SPCFuelList.Biodiesel : Return True
			Case SPCFuelList.BiogasCapturedmethane : Return True
			Case SPCFuelList.RenderedAnimalFat : Return True
			Case SPCFuelList.VegetableOil : Return True
			Case SPCFuelList.WoodandWoodResiduals : Return True
		End Select

		Return False
	End Function

#End Region

#Region " Public Constructor "

	Public Sub New()
	End Sub

#End Region

End Class
