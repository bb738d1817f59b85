' Checks a grid row of flow run data just before its edit is committed. Each numeric cell is
' tested against a fixed inclusive range, and the edit is cancelled if any value falls outside its
' range. The checks run only while the run-data panel is visible and test data is loaded, and only
' on rows tagged with a FlowRATARunData. Empty or non-numeric cells pass unchecked. A single
' message is shown after all cells are tested, and any exception during the checks also cancels
' the edit.
Namespace Lantarel.Breeze.UI.Editors.QA
Partial Class RATA
	Inherits System.Windows.Forms.UserControl
	Implements IQATestDataView

	''' <summary>
	''' The sender is treated as the grid DataRow whose editing is ending. Setting Cancel on the
	''' event args keeps the row in edit mode instead of committing it.
	''' </summary>
	Private Sub FlowRowEndingEdit(ByVal sender As Object, _
	 ByVal e As System.ComponentModel.CancelEventArgs)
		' Outside run-data mode, or when no test data is loaded, the handler does nothing and the
		' edit goes through as entered.
		If Me.pnlRunData.Visible = True AndAlso _
		 Me.mtsdTestData IsNot Nothing Then
			Dim drwChanged As Xceed.Grid.DataRow = Nothing
			Dim rrsChanged As Lantarel.Breeze.XmlQACert.FlowRATARunData = Nothing
			drwChanged = TryCast(sender, Xceed.Grid.DataRow)
			' A sender that is not a DataRow, or a row whose Tag is not a FlowRATARunData, skips
			' every check and ends editing normally.
			If drwChanged IsNot Nothing Then rrsChanged = TryCast(drwChanged.Tag, _
			 Lantarel.Breeze.XmlQACert.FlowRATARunData)
			If rrsChanged IsNot Nothing Then
				Try
					' Every block below uses the same pattern: a null or non-numeric cell is
					' skipped; otherwise CDec converts it and an out-of-range value sets Cancel.
					' No block returns early, so all cells are tested. Example: a traverse count
					' of 100 cancels, while 99 and 0 pass.
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_TRAVCOUNT).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_TRAVCOUNT).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_TRAVCOUNT).Value)
							If decVal < Decimal.Zero OrElse decVal > 99 Then
								e.Cancel = True
							End If
						End If
					End If
					' The bounds are inclusive, so -999.99 and 999.99 are accepted and 1000
					' cancels.
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_BAR).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_BAR).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_BAR).Value)
							If decVal < -999.99 OrElse decVal > 999.99 Then
								e.Cancel = True
							End If
						End If
					End If
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_STATIC).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_STATIC).Value) = True Then
							Dim decVal As Decimal = CDec(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_STATIC).Value)
							If decVal < -999.99 OrElse decVal > 999.99 Then
								e.Cancel = True
							End If
						End If
					End If
					' The O2, CO2 and H2O cells each share the range 0 through 100. A value of
					' 100.01 cancels, and so does -0.5.
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_O2).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_O2).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_O2).Value)
							If decVal < Decimal.Zero OrElse decVal > 100 Then
								e.Cancel = True
							End If
						End If
					End If
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_CO2).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_CO2).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_CO2).Value)
							If decVal < Decimal.Zero OrElse decVal > 100 Then
								e.Cancel = True
							End If
						End If
					End If
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_H2O).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_H2O).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_H2O).Value)
							If decVal < Decimal.Zero OrElse decVal > 100 Then
								e.Cancel = True
							End If
						End If
					End If
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_DRYMOL).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_DRYMOL).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_DRYMOL).Value)
							If decVal < -999.99 OrElse decVal > 999.99 Then
								e.Cancel = True
							End If
						End If
					End If
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_WETMOL).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_WETMOL).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_WETMOL).Value)
							If decVal < -999.99 OrElse decVal > 999.99 Then
								e.Cancel = True
							End If
						End If
					End If
					' Both velocity cells allow a wider range than the molecular-weight cells, up
					' to ±9999.99.
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_VELNOWAF).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_VELNOWAF).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_VELNOWAF).Value)
							If decVal < -9999.99 OrElse decVal > 9999.99 Then
								e.Cancel = True
							End If
						End If
					End If
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_VELWITHWAF).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_VELWITHWAF).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_VELWITHWAF).Value)
							If decVal < -9999.99 OrElse decVal > 9999.99 Then
								e.Cancel = True
							End If
						End If
					End If
					' This range is narrower but keeps four decimal places, so 99.9999 passes and
					' 100 cancels.
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_CALWAF).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_CALWAF).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_CALWAF).Value)
							If decVal < -99.9999 OrElse decVal > 99.9999 Then
								e.Cancel = True
							End If
						End If
					End If
					' Only negative values are rejected here in practice, because the upper limit
					' of 9,999,999,999 leaves wide headroom.
					If drwChanged.Cells.Item(MCONST_FLOWRUNCOL_FLOW).Value IsNot Nothing Then
						If IsNumeric(drwChanged.Cells.Item(MCONST_FLOWRUNCOL_FLOW).Value) = True Then
							Dim decVal As Decimal = CDec( _
							 drwChanged.Cells.Item(MCONST_FLOWRUNCOL_FLOW).Value)
							If decVal < Decimal.Zero OrElse decVal > 9999999999D Then
								e.Cancel = True
							End If
						End If
					End If
					' The message is shown once, however many cells failed, and it does not say
					' which cell was out of range.
					If e.Cancel = True Then _
					 MsgBox("Invalid RATA Flow Run entry found.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
				Catch exExcep As Exception
					' A thrown check refuses the row; the error is shown and also raised as
					' BUIQA-0187.
					e.Cancel = True
					MsgBox("Error in validating flow row:  " & exExcep.Message, _
					 MsgBoxStyle.Critical)
					Lantarel.Common.General.MessageRaising.RaiseMessage( _
					 Lantarel.Common.General.SeverityLevel.Error, "BUIQA-0187", exExcep.Message)
				End Try
			End If
		End If
	End Sub
End Class
End Namespace
