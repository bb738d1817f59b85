''' <summary>
''' Shared read-only Decimal multipliers: CO2 is 1, CH4 is 25 and N2O is 298. The private
''' constructor prevents instances.
''' </summary>
Public Class DefaultGlobalWarmingPotentials

#Region " Public Class-Level Constants "

	Public Shared ReadOnly CO2 As Decimal = 1
	Public Shared ReadOnly CH4 As Decimal = 25
	Public Shared ReadOnly N2O As Decimal = 298

#End Region

#Region " Private Constructor Added to Enforce Static Usage "

	Private Sub New()
	End Sub

#End Region

End Class
