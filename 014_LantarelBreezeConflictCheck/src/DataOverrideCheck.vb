' Reports each hour where imported data matches a configured override value, as Info conflicts.
' Run takes every config record that has override periods and finds its hourly series. It clips
' each period to the series' date range and compares the values hour by hour, ignoring case,
' adding one conflict per matching hour.
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Common.MathFunctions
Imports Lantarel.Common.MCFunctions
Imports Lantarel.Common.ConvertTypeCode
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.Math
Imports Lantarel.Breeze.DataImport.CommonFunctions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan.XmlMonPlanTypes
Imports Lantarel.Breeze.XmlMonPlan.XmlMonPlanEnums
Imports Lantarel.Breeze.XmlQACert ' just for stats calculatins

''' <summary>
''' If the data receives any data override, the data needs to be checked to make sure the data is not the same as the current reading value.
''' </summary>
''' <remarks></remarks>
Public Class DataOverrideCheck

#Region " Messages "
	Const cValueOverridesTypicalValue As String = "'{0}' overrides the typical value."
#End Region

	Public Shared Function Run(ByVal mp As MonitoringPlan, ByVal breezeRecords As BreezeHourlyConfigDictionary, _
	 ByVal rawHourlyData As DPADictionary, ByVal conflicts As ConflictCollection) As Boolean

		Dim result As Boolean = True

		' Run the data override check
		For Each breezeRecord As BreezeHourlyConfigRecord In breezeRecords.Values

			' Records without override periods, or whose series is absent, are skipped and do not
			' affect the result.
			If breezeRecord.DataImportOverridePeriods Is Nothing OrElse breezeRecord.DataImportOverridePeriods.Count = 0 Then
				Continue For
			End If

			Dim iDpa As IDPA = rawHourlyData.ItemOrNothing(breezeRecord.ItemName)
			If iDpa Is Nothing Then
				Continue For
			End If

			Dim conflictItemNamesOnline() As OneConflict.OneConflictItemName = New OneConflict.OneConflictItemName() _
				  {New OneConflict.OneConflictItemName(breezeRecord.ItemName, True)}

			For Each dataOverride As IDataImportOverridePeriod In breezeRecord.DataImportOverridePeriods
				Dim firstDate As Date = dataOverride.FirstDateHour
				Dim lastDate As Date = dataOverride.LastDateHour
				' Clipping to the series' begin and end keeps GetValue within the loaded hours.
				' Example: a period from 00:00 to 23:00 over a series starting at 06:00 checks
				' 06:00 through 23:00, which is 18 hours. A period lying wholly outside the series
				' leaves firstDate after lastDate, so the loop does not run.
				If firstDate < iDpa.BeginDate Then
					firstDate = iDpa.BeginDate
				End If
				If lastDate > iDpa.EndDate Then
					lastDate = iDpa.EndDate
				End If
				Dim dt As Date = firstDate
				Do While dt <= lastDate
					Dim value As String = CStr(iDpa.GetValue(dt))
					' The third argument makes the comparison ignore case, so an override of "ok"
					' matches a stored "OK".
					If String.Compare(value, dataOverride.OverrideValue, True) = 0 Then
						conflicts.Add("BCC-0432", String.Format(cValueOverridesTypicalValue, value), ConflictSeverity.Info, dt, conflictItemNamesOnline)
					End If
					dt = dt.AddHours(1)
				Loop
			Next

		Next


		Return result

	End Function

End Class
