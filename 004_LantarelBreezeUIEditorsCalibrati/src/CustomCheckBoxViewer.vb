' Paints check-box grid cells in fixed layers, each over the last: a white base for selected rows,
' a fading strip in the column's color for the duplicate columns, gradient bands for serious and
' warning tool tips, a diagonal hatch for cells treated as read-only, and a translucent highlight
' for selected cells that are not current. Flags come from the cell's CellTag and the row's
' CalibrationRowTag, and the alert colors come from the constructor.
Option Strict On
Option Explicit On
Option Infer On

Imports Xceed.Grid
Imports Xceed.Grid.Viewers
Imports Xceed.Editors
Imports Lantarel.Common

Public Class CustomCheckBoxViewer
	Inherits CheckBoxViewer

    ''' <summary>
    ''' These initial values are replaced by the constructor arguments.
    ''' </summary>
    Private mWarningColor As Color = Color.Gold
    Private mSeriousColor As Color = Color.Red

	Public Sub New(ByVal warningColor As Color, ByVal seriousColor As Color)
		mWarningColor = warningColor
		mSeriousColor = seriousColor
	End Sub

    Protected Overrides Sub PaintCellBackground(ByVal cell As Cell, ByVal e As GridPaintEventArgs, ByRef handled As Boolean)
		Dim showSerious As Boolean = False
		Dim showWarning As Boolean = False
		' Starts True, so any field not matched below is hatched.
		Dim unEditable As Boolean = True
		Dim fixedParamColor As Color? = Nothing    'If this is set to something else than nothing, it must be a color.

		Dim ct As CellTag = TryCast(cell.Tag, CellTag)
		Dim rt As CalibrationRowTag = TryCast(cell.ParentRow.Tag, CalibrationRowTag)

		If ct IsNot Nothing Then
			' Any non-empty tool tip turns the marker on; a Nothing string equals "" in VB
			' comparison, so it counts as absent.
			showSerious = (ct.SeriousToolTip <> "")
			showWarning = (ct.WarningToolTip <> "")
		End If

		Select Case cell.FieldName
			Case "ZeroDuplicate", "SpanDuplicate"
				If rt IsNot Nothing AndAlso rt.Calibration IsNot Nothing Then
					' A duplicate cell is editable only if the row has a calibration and the cell
					' holds a value; without a calibration it stays hatched.
					unEditable = (cell.Value Is Nothing)
				End If
				fixedParamColor = cell.ParentColumn.BackColor

			Case "Online"
				unEditable = False
		End Select

		' White goes down first so the translucent layers drawn later blend over a known base.
		If cell.ParentRow.IsSelected Then
			e.Graphics.FillRectangle(Brushes.White, e.DisplayRectangle)
		End If

		If fixedParamColor IsNot Nothing Then
			Dim featureRect As Rectangle = e.DisplayRectangle
			' The fade always spans 40 pixels; the fill is clipped to the cell, so a 30-pixel-wide
			' cell shows only the first three quarters of it.
			featureRect.Width = 40
			Dim smallerRect As Rectangle = featureRect
			If e.DisplayRectangle.Width < smallerRect.Width Then
				smallerRect.Width = e.DisplayRectangle.Width
			End If
			Using featureBrush As Brush = GetGradientBrush(featureRect, CType(fixedParamColor, Color), Color.Transparent)
				e.Graphics.FillRectangle(featureBrush, smallerRect)
			End Using
		End If

		' With both flags, a 2-pixel band in the serious color sits at the bottom and a 4-pixel
		' band in the warning color above it; alone, serious keeps its 2 pixels and warning gets
		' 5, each band starting one pixel left of the cell.
		If showSerious AndAlso showWarning Then
			Dim warningRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 2, e.DisplayRectangle.Width + 1, 2)
			Using warningBrush As New Drawing2D.LinearGradientBrush(warningRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Horizontal)
				e.Graphics.FillRectangle(warningBrush, warningRect)
			End Using

			Dim seriousRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 6, e.DisplayRectangle.Width + 1, 4)
			Using seriousBrush As New Drawing2D.LinearGradientBrush(seriousRect, Color.Transparent, mWarningColor, Drawing2D.LinearGradientMode.Horizontal)
				e.Graphics.FillRectangle(seriousBrush, seriousRect)
			End Using
		ElseIf showSerious Then
			Dim warningRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 2, e.DisplayRectangle.Width + 1, 2)
			Using warningBrush As New Drawing2D.LinearGradientBrush(warningRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Horizontal)
				e.Graphics.FillRectangle(warningBrush, warningRect)
			End Using
		ElseIf showWarning Then
			Dim seriousRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 5, e.DisplayRectangle.Width + 1, 5)
			Using seriousBrush As New Drawing2D.LinearGradientBrush(seriousRect, Color.Transparent, mWarningColor, Drawing2D.LinearGradientMode.Horizontal)
				e.Graphics.FillRectangle(seriousBrush, seriousRect)
			End Using
		End If

		If showSerious Then
			' A 2-pixel vertical fade on the right edge, ending 2 pixels above the bottom, adds a
			' second serious marker.
			Dim lineRect As New Rectangle(e.DisplayRectangle.Right - 2, e.DisplayRectangle.Top, 2, e.DisplayRectangle.Height - 2)
			Using lineBrush As New Drawing2D.LinearGradientBrush(lineRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Vertical)
				e.Graphics.FillRectangle(lineBrush, lineRect)
			End Using
		End If

		If unEditable Then
			Using uneditableBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.FromArgb(95, Color.Black), Color.Transparent)
				e.Graphics.FillRectangle(uneditableBrush, e.DisplayRectangle)
			End Using
		End If

		' The current cell is skipped, so only the other cells of a selected row get the 100-alpha
		' highlight.
		If cell.ParentRow.IsSelected AndAlso cell.IsCurrent = False Then
			Using selRowBrush As New SolidBrush(Color.FromArgb(100, SystemColors.Highlight))
				e.Graphics.FillRectangle(selRowBrush, e.DisplayRectangle)
			End Using
		End If

		handled = True
	End Sub

End Class
