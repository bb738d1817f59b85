' Points are keyed by StartDate, so adding a second point with the same start date fails.
Imports System.Collections.ObjectModel

Public Class DataPointCollection
	Inherits KeyedCollection(Of Date, IDataPointBasic)

	Protected Overrides Function GetKeyForItem(ByVal item As IDataPointBasic) As Date
		Return item.StartDate
	End Function

End Class
