' Paints text grid cells with the layered background shared by the custom viewers, deciding per
' field which cells are editable and which get a color strip. The parameter name cell takes its
' strip color from the row's CalibrationRowTag and never shows alert bands, while the span
' cylinder fields depend on the calibration's upscale injection record, test kind and component
' type. Alert flags come from the cell's CellTag.
Option Strict On
Option Explicit On
Option Infer On

Imports Xceed.Grid
Imports Xceed.Grid.Viewers
Imports Xceed.Editors
Imports Lantarel.Common

Public Class CustomTextViewer
	Inherits TextViewer

	Private mWarningColor As Color = Color.Gold
	Private mSeriousColor As Color = Color.Red

	Public Sub New(ByVal warningColor As Color, ByVal seriousColor As Color)
		mWarningColor = warningColor
		mSeriousColor = seriousColor
	End Sub

	Protected Overrides Sub PaintCellBackground(ByVal cell As Cell, ByVal e As GridPaintEventArgs, ByRef handled As Boolean)
		Dim showSerious As Boolean = False
		Dim showWarning As Boolean = False
		Dim unEditable As Boolean = True
		Dim fixedParamColor As Color? = Nothing    'If this is set to something else than nothing, it must be a color.

		Dim ct As CellTag = TryCast(cell.Tag, CellTag)
		Dim rt As CalibrationRowTag = TryCast(cell.ParentRow.Tag, CalibrationRowTag)

		If ct IsNot Nothing Then
			' A Nothing tool tip equals "" here, so it counts as no marker.
			showSerious = (ct.SeriousToolTip <> "")
			showWarning = (ct.WarningToolTip <> "")
		End If

		Select Case cell.FieldName

			Case "ParamName"
				unEditable = False
				' Alert flags are cleared for the name cell even if its tag carries tool tips.
				showSerious = False
				showWarning = False

				If rt IsNot Nothing Then
					' Without a row tag the name cell gets no strip.
					fixedParamColor = rt.ParameterFieldColor
				End If

			Case "Online", "CID", "Passed"
				unEditable = False

			Case "SpanCylVendor", "SpanCylID", "SpanCylGasType"
				If rt IsNot Nothing AndAlso rt.Calibration IsNot Nothing Then
					' Editable only with an upscale injection record, outside an interference
					' test, and when the component type is missing or is not O2, CO2 or SO2; a CO2
					' calibration with that record is hatched while one with no component type is
					' editable.
					unEditable = If(rt.Calibration.HasUpscaleInjectionRecord _
					  AndAlso Not rt.Calibration.IsInterferenceTest, _
					  rt.Calibration.ComponentType.HasValue _
					  AndAlso (rt.Calibration.ComponentType.Value = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.O2 _
					  OrElse rt.Calibration.ComponentType.Value = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.CO2 _
					  OrElse rt.Calibration.ComponentType.Value = Lantarel.Breeze.XmlMonPlan.ComponentTypeCodeType.SO2), True)
					' The strip appears only when the row has a calibration, unlike the name cell.
					fixedParamColor = cell.ParentColumn.BackColor
				End If
		End Select

		If cell.ParentRow.IsSelected Then
			e.Graphics.FillRectangle(Brushes.White, e.DisplayRectangle)
		End If

		If fixedParamColor IsNot Nothing Then
			Dim featureRect As Rectangle = e.DisplayRectangle
			' The 25-pixel fade is clipped to the cell width, so a 10-pixel cell shows only its
			' first 10 pixels.
			featureRect.Width = 25
			Dim smallerRect As Rectangle = featureRect
			If e.DisplayRectangle.Width < smallerRect.Width Then
				smallerRect.Width = e.DisplayRectangle.Width
			End If
			Using featureBrush As Brush = GetGradientBrush(featureRect, CType(fixedParamColor, Color), Color.Transparent)
				e.Graphics.FillRectangle(featureBrush, smallerRect)
			End Using
		End If

		' Both flags: 2 pixels of serious color at the bottom and 4 of warning color above it; one
		' flag alone draws a single band of 2 (serious) or 5 (warning) pixels, each starting a
		' pixel left of the cell.
		If showSerious AndAlso showWarning Then
			Dim warningRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 2, e.DisplayRectangle.Width + 1, 2)
			Dim warningBrush As New Drawing2D.LinearGradientBrush(warningRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Horizontal)
			e.Graphics.FillRectangle(warningBrush, warningRect)
			warningBrush.Dispose()

			Dim seriousRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 6, e.DisplayRectangle.Width + 1, 4)
			Dim seriousBrush As New Drawing2D.LinearGradientBrush(seriousRect, Color.Transparent, mWarningColor, Drawing2D.LinearGradientMode.Horizontal)
			e.Graphics.FillRectangle(seriousBrush, seriousRect)
			seriousBrush.Dispose()
		ElseIf showSerious Then
			Dim warningRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 2, e.DisplayRectangle.Width + 1, 2)
			Dim warningBrush As New Drawing2D.LinearGradientBrush(warningRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Horizontal)
			e.Graphics.FillRectangle(warningBrush, warningRect)
			warningBrush.Dispose()
		ElseIf showWarning Then
			Dim seriousRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 5, e.DisplayRectangle.Width + 1, 5)
			Dim seriousBrush As New Drawing2D.LinearGradientBrush(seriousRect, Color.Transparent, mWarningColor, Drawing2D.LinearGradientMode.Horizontal)
			e.Graphics.FillRectangle(seriousBrush, seriousRect)
			seriousBrush.Dispose()
		End If

		If showSerious Then
			' Right-edge serious line, drawn in addition to the bottom band.
			Dim lineRect As New Rectangle(e.DisplayRectangle.Right - 2, e.DisplayRectangle.Top, 2, e.DisplayRectangle.Height - 2)
			Dim lineBrush As New Drawing2D.LinearGradientBrush(lineRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Vertical)
			e.Graphics.FillRectangle(lineBrush, lineRect)
			lineBrush.Dispose()
		End If

		' The hatch is drawn whenever unEditable is True, which is the default for columns not
		' listed above.
		If unEditable Then
			' The 95-alpha black cross-hatch marks the cell as not editable while leaving its
			' color visible.
			Dim uneditableBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.FromArgb(95, Color.Black), Color.Transparent)
			e.Graphics.FillRectangle(uneditableBrush, e.DisplayRectangle)
			uneditableBrush.Dispose()
		End If

		' Selected rows get a translucent highlight on all cells but the current one, which keeps
		' the plain white base painted first.
		If cell.ParentRow.IsSelected AndAlso cell.IsCurrent = False Then
			Dim selRowBrush As New SolidBrush(Color.FromArgb(100, SystemColors.Highlight))
			e.Graphics.FillRectangle(selRowBrush, e.DisplayRectangle)
			selRowBrush.Dispose()
		End If

		' Reports the background as painted.
		handled = True
	End Sub

End Class
