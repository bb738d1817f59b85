''' <summary>
''' Maps a three-letter or shorter code string to an SPCFuelList fuel type by exact string match.
''' "PNG" and "NNG" both give the weighted US average natural gas type. "C" and the literal "C?"
''' both give Subbituminous, since Select Case compares strings for equality and does not treat "?"
''' as a pattern. Any other code, including Nothing, returns blank.
''' </summary>
Public Class Part75FuelCodeTranslator

#Region " Public Class-Level Methods "

	Public Shared Function GetGhgFuelTypeForP75FuelCode(part75FuelCode As String) As SPCFuelList
		Select Case part75FuelCode
			Case "PNG" : Return SPCFuelList.NaturalGasWeightedUSAverage
			Case "NNG" : Return SPCFuelList.NaturalGasWeightedUSAverage
			Case "DSL" : Return SPCFuelList.DistillateFuelOilNo2
			Case "OIL" : Return SPCFuelList.ResidualFuelOilNo6
			Case "C" : Return SPCFuelList.Subbituminous
			Case "C?" : Return SPCFuelList.Subbituminous
			Case "PRP" : Return SPCFuelList.PropaneGas
			Case "BUT" : Return SPCFuelList.Butane
			Case Else : Return SPCFuelList.blank
		End Select
	End Function

#End Region

#Region " Private Constructor Added to Enforce Static Usage "

	Private Sub New()
	End Sub

#End Region

End Class
