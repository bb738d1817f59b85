' Paints numeric grid cells with the same layered background as the other custom viewers, but ties
' editability to the row's calibration: zero columns need a zero injection record, span columns an
' upscale injection record, and InstSpan is editable unless the calibration is an interference
' test. An info tool tip on InstSpan is shown as a warning band. Flags come from the cell's
' CellTag and the row's CalibrationRowTag.
Option Strict On
Option Explicit On
Option Infer On

Imports Xceed.Grid
Imports Xceed.Grid.Viewers
Imports Xceed.Editors
Imports Lantarel.Common

Public Class CustomNumericViewer
	Inherits NumericViewer

    Private mWarningColor As Color = Color.Gold
    Private mSeriousColor As Color = Color.Red

	Public Sub New(ByVal warningColor As Color, ByVal seriousColor As Color)
		mWarningColor = warningColor
		mSeriousColor = seriousColor
	End Sub

    Protected Overrides Sub PaintCellBackground(ByVal cell As Cell, ByVal e As GridPaintEventArgs, ByRef handled As Boolean)
		Dim showSerious As Boolean = False
		Dim showWarning As Boolean = False
		Dim showInfoCircle As Boolean = False
		Dim unEditable As Boolean = True
		Dim fixedParamColor As Color? = Nothing    'If this is set to something else than nothing, it must be a color.

		Dim ct As CellTag = TryCast(cell.Tag, CellTag)
		Dim rt As CalibrationRowTag = TryCast(cell.ParentRow.Tag, CalibrationRowTag)

		If ct IsNot Nothing Then
			showSerious = (ct.SeriousToolTip <> "")
			showWarning = (ct.WarningToolTip <> "")
			' The info tool tip only matters for InstSpan, where it is turned into a warning.
			showInfoCircle = (ct.InfoToolTip <> "")
		End If

		Select Case cell.ParentColumn.FieldName

			Case "ZeroRef", "ZeroMeas"
				If rt IsNot Nothing AndAlso rt.Calibration IsNot Nothing Then
					' With no row tag or calibration these cells keep the default and are hatched;
					' otherwise they are editable only when the calibration has a zero injection
					' record.
					unEditable = (Not rt.Calibration.HasZeroInjectionRecord)
				End If
				fixedParamColor = cell.ParentColumn.BackColor

			Case "SpanRef", "SpanMeas"
				If rt IsNot Nothing AndAlso rt.Calibration IsNot Nothing Then
					' Same rule for the span columns, keyed to the upscale injection record.
					unEditable = (Not rt.Calibration.HasUpscaleInjectionRecord)
				End If
				fixedParamColor = cell.ParentColumn.BackColor

			Case "InstSpan"
				unEditable = False

				' Editable by default, but an interference-test calibration makes InstSpan
				' read-only.
				If rt IsNot Nothing AndAlso rt.Calibration IsNot Nothing AndAlso rt.Calibration.IsInterferenceTest Then
					unEditable = True
				End If

				' An info note on InstSpan thus draws the warning band, or both bands when a
				' serious tool tip is also present.
				If showInfoCircle Then
					showWarning = True
				End If
		End Select

		If cell.ParentRow.IsSelected Then
			e.Graphics.FillRectangle(Brushes.White, e.DisplayRectangle)
		End If

		If fixedParamColor IsNot Nothing Then
			Dim featureRect As Rectangle = e.DisplayRectangle
			' The fade spans 25 pixels and is clipped to the cell width.
			featureRect.Width = 25
			Dim smallerRect As Rectangle = featureRect
			If e.DisplayRectangle.Width < smallerRect.Width Then
				smallerRect.Width = e.DisplayRectangle.Width
			End If
			Using featureBrush As Brush = GetGradientBrush(featureRect, CType(fixedParamColor, Color), Color.Transparent)
				e.Graphics.FillRectangle(featureBrush, smallerRect)
			End Using
		End If

		' Band layout: with both flags, 2 pixels of serious color at the bottom and 4 of warning
		' color above; serious alone gets 2, warning alone 5.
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
			' Right-edge vertical serious line, 2 pixels wide, stopping 2 pixels short of the
			' bottom.
			Dim lineRect As New Rectangle(e.DisplayRectangle.Right - 2, e.DisplayRectangle.Top, 2, e.DisplayRectangle.Height - 2)
			Dim lineBrush As New Drawing2D.LinearGradientBrush(lineRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Vertical)
			e.Graphics.FillRectangle(lineBrush, lineRect)
			lineBrush.Dispose()
		End If

		' Hatched whenever unEditable is True, including every column not named above.
		If unEditable Then
			' Black at alpha 95 over a transparent background lets the layers beneath show through
			' the cross-hatch.
			Dim uneditableBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.FromArgb(95, Color.Black), Color.Transparent)
			e.Graphics.FillRectangle(uneditableBrush, e.DisplayRectangle)
			uneditableBrush.Dispose()
		End If

		' Every cell of a selected row but the current one gets a 100-alpha highlight tint.
		If cell.ParentRow.IsSelected AndAlso cell.IsCurrent = False Then
			Dim selRowBrush As New SolidBrush(Color.FromArgb(100, SystemColors.Highlight))
			e.Graphics.FillRectangle(selRowBrush, e.DisplayRectangle)
			selRowBrush.Dispose()
		End If

		' Signals that the background has been painted.
		handled = True
	End Sub

End Class
