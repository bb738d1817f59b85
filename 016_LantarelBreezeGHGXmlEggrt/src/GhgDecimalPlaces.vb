''' <summary>
''' Shared read-only Integer decimal-place counts for metric-ton quantities: one for CO2 and CO2e,
''' two for CH4, three for N2O. Instances cannot be created.
''' </summary>
Public Class GhgDecimalPlaces

#Region " Public Class-Level Constants "

	Public Shared ReadOnly CO2_MetricTons As Integer = 1
	Public Shared ReadOnly CO2e_MetricTons As Integer = 1
	Public Shared ReadOnly CH4_MetricTons As Integer = 2
	Public Shared ReadOnly N2O_MetricTons As Integer = 3

#End Region

#Region " Private Constructor Added to Enforce Static Usage "

	Private Sub New()
	End Sub

#End Region

End Class
