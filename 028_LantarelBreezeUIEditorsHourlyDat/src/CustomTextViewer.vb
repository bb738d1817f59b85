' Paints the background of grid text cells in layers that reflect tags on the cell and on its row.
' PaintCellBackground reads the row's HourRowTag to decide whether the hour is offline. It reads
' the cell's CellTag to decide whether serious or warning conflicts exist. It then draws, in a
' fixed order, a selection base, bottom conflict bands, a right serious border, a left glare, an
' offline hatch and a selection tint. Each layer covers the ones before it. The serious and
' warning colors come only from the two-color constructor and stay fixed for the viewer's
' lifetime.
Imports Xceed.Grid
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Lantarel.Breeze.UI.Editors.HourlyData
Public Class CustomTextViewer
    Inherits Xceed.Grid.Viewers.TextViewer

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal mask As String)
        MyBase.New(mask)
    End Sub

    ''' <summary>
    ''' Assigned only by the two-color constructor and read-only afterwards, so one viewer always
    ''' paints with one palette.
    ''' </summary>
    Private ReadOnly WarningColor As Color
    Private ReadOnly SeriousColor As Color
    Public Sub New(ByVal warningColor As Color, ByVal seriousColor As Color)
        MyBase.New()
        Me.WarningColor = warningColor
        Me.SeriousColor = seriousColor
    End Sub

    Public Sub New(ByVal control As Xceed.Editors.WinTextBox)
        MyBase.New(control)
    End Sub

    ''' <summary>
    ''' Sets handled to True at the end so the base viewer does not paint its own background over
    ''' these layers; the semi-transparent selection tint is drawn last so it overlays everything
    ''' else.
    ''' </summary>
    Protected Overrides Sub PaintCellBackground(ByVal cell As Xceed.Grid.Cell, ByVal e As Xceed.Grid.GridPaintEventArgs, ByRef handled As Boolean)
        ' Get a base color to work with.
        Dim clr As Color = cell.BackColor
        ' A white cell color is treated as "no cell color" and falls back to the column's color,
        ' so the left glare still picks up a column tint.
        If clr = Color.White Then
            clr = cell.ParentColumn.BackColor
        End If

        Dim offline As Boolean = False
        If cell.ParentRow.Tag IsNot Nothing AndAlso TypeOf cell.ParentRow.Tag Is HourRowTag Then
            Dim rowTag As HourRowTag = CType(cell.ParentRow.Tag, HourRowTag)
            ' Offline only when both flags are False; for example IsOnline False with IsOnlineNA
            ' True gives no hatch.
            offline = Not rowTag.IsOnline AndAlso Not rowTag.IsOnlineNA
        End If

        Dim hasWarningConflicts As Boolean = False
        Dim hasSeriousConflicts As Boolean = False
        If cell.Tag IsNot Nothing AndAlso TypeOf cell.Tag Is CellTag Then
            Dim tag As CellTag = CType(cell.Tag, CellTag)
            ' Serious is keyed on SeriousToolTip being set at all, so even an empty string counts;
            ' warning needs at least one non-empty online warning, offline warning or info tip.
            hasSeriousConflicts = tag.SeriousToolTip IsNot Nothing
            hasWarningConflicts = Not String.IsNullOrEmpty(tag.OnlineWarningToolTip) OrElse Not String.IsNullOrEmpty(tag.OfflineWarningToolTip) OrElse Not String.IsNullOrEmpty(tag.InfoToolTip)
        End If

        ' Selected rows get an opaque white base, which the highlight tint at the end then covers.
        If cell.ParentRow.IsSelected() Then
            e.Graphics.FillRectangle(System.Drawing.Brushes.White, e.DisplayRectangle)
        End If

        If hasSeriousConflicts AndAlso hasWarningConflicts Then
            ' Fill in the bottom border with serious & warning colors.
            Dim bSerious As SolidBrush = New SolidBrush(SeriousColor)
            ' With both kinds present the bands stack at the bottom. For a display bottom of 100,
            ' serious fills rows 98–99 and warning fills the 4 rows 94–97 above it.
            Dim rSerious As Rectangle = New Rectangle(e.DisplayRectangle.X, e.DisplayRectangle.Bottom - 2, e.DisplayRectangle.Width, 2)
            e.Graphics.FillRectangle(bSerious, rSerious)
            bSerious.Dispose()

            Dim bWarning As SolidBrush = New SolidBrush(WarningColor)
            Dim rWarning As Rectangle = New Rectangle(e.DisplayRectangle.X, e.DisplayRectangle.Bottom - 6, e.DisplayRectangle.Width, 4)
            e.Graphics.FillRectangle(bWarning, rWarning)
            bWarning.Dispose()
        ElseIf hasSeriousConflicts Then
            ' Fill in the bottom border with serious color.
            Dim bSerious As SolidBrush = New SolidBrush(SeriousColor)
            Dim rSerious As Rectangle = New Rectangle(e.DisplayRectangle.X, e.DisplayRectangle.Bottom - 2, e.DisplayRectangle.Width, 2)
            e.Graphics.FillRectangle(bSerious, rSerious)
            bSerious.Dispose()
        ElseIf hasWarningConflicts Then
            ' Fill in the bottom border with warning color.
            Dim bWarning As SolidBrush = New SolidBrush(WarningColor)
            ' On its own the warning band is 5 pixels tall, one taller than when it shares space
            ' with the serious band.
            Dim rWarning As Rectangle = New Rectangle(e.DisplayRectangle.X, e.DisplayRectangle.Bottom - 5, e.DisplayRectangle.Width, 5)
            e.Graphics.FillRectangle(bWarning, rWarning)
            bWarning.Dispose()
        End If

        'Draw a border on the right side to match the row
        If hasSeriousConflicts Then
            ' Height minus 2 stops the right border just above the 2-pixel serious band at the
            ' bottom.
            Dim rectBorder As Rectangle = New Rectangle(e.DisplayRectangle.Right - 2, _
                                                    e.DisplayRectangle.Top, 2, e.DisplayRectangle.Height - 2)

            ' Vertical gradient runs from transparent at the top of the cell to the serious color
            ' at the bottom.
            Dim borderBrush As LinearGradientBrush = New LinearGradientBrush(rectBorder, Color.Transparent, SeriousColor, LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(borderBrush, rectBorder)
            borderBrush.Dispose()
        End If

        ' Create a glare effect on the left border.
        Dim r As Rectangle = e.DisplayRectangle
        ' The glare gradient always spans 25 pixels, but clipRect limits the fill to the cell
        ' width; a 10-pixel cell shows only the first 10 pixels of the fade.
        r.Width = 25
        Dim clipRect As Rectangle = r
        If e.DisplayRectangle.Width < clipRect.Width Then
            clipRect.Width = e.DisplayRectangle.Width
        End If

        Using glareBrush As Brush = GetGradientBrush(r, clr, Color.Transparent)
            e.Graphics.FillRectangle(glareBrush, clipRect)
        End Using

        If offline Then
            ' An alpha-40 black hatch over the whole cell dims it without hiding the text or the
            ' earlier marks.
            Dim brush As HatchBrush = New HatchBrush(HatchStyle.DarkDownwardDiagonal, Color.FromArgb(40, Color.Black), Color.Transparent)
            e.Graphics.FillRectangle(brush, e.DisplayRectangle)
            brush.Dispose()
        End If

        ' The current cell is left untinted so it stays distinguishable inside a selected row.
        If cell.ParentRow.IsSelected AndAlso Not cell.IsCurrent Then
            Dim br As New SolidBrush(Color.FromArgb(100, SystemColors.Highlight))
            e.Graphics.FillRectangle(br, e.DisplayRectangle)
            br.Dispose()
        End If

        handled = True
    End Sub

    Private Function GetGradientBrush(ByVal rect As Rectangle, ByVal startColor As Color, ByVal endColor As Color) As Brush
        ' Starts the gradient one pixel left of the fill area, so the filled region begins just
        ' inside the gradient rather than on its edge.
        rect.X -= 1
        Return New LinearGradientBrush(rect, startColor, endColor, LinearGradientMode.Horizontal)
    End Function

    Private Function GetGradientBrushForRightSide(ByVal rect As Rectangle) As Brush
        Return New LinearGradientBrush(rect, Color.Transparent, Color.White, LinearGradientMode.Horizontal)
    End Function

End Class
End Namespace
