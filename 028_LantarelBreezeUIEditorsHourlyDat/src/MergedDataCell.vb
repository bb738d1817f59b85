#Region "Option Statements"

Option Explicit On
Option Infer On

#End Region ' Option Statements

Namespace Lantarel.Breeze.UI.Editors.HourlyData

    ''' <summary>
    ''' A block of grid cells painted as one cell with its own text and colors, over the grid's
    ''' own painting: the first cell and the given number of columns and rows from it. The grid's
    ''' Paint handler calls CalculateRectangles and then Paint, since cells move as the grid
    ''' scrolls and resizes.
    ''' </summary>
    Friend Class MergedDataCell

        Private ReadOnly mFirstCell As Xceed.Grid.DataCell
        Private ReadOnly mColumnCount, mRowCount As Integer
        Private ReadOnly mText As String
        Private ReadOnly mBackColor, mForeColor As Color
        Private mRectangle As Rectangle = Rectangle.Empty

        Public Sub New(ByVal firstCell As Xceed.Grid.DataCell, ByVal columnCount As Integer, ByVal rowCount As Integer, ByVal text As String, ByVal backColor As Color, ByVal foreColor As Color)
            mFirstCell = firstCell
            mColumnCount = columnCount
            mRowCount = rowCount
            mText = text
            mBackColor = backColor
            mForeColor = foreColor
        End Sub

        ''' <summary>
        ''' The union of the shown cells of the block, in the grid's client coordinates; empty when
        ''' none of them is shown.
        ''' </summary>
        Public Sub CalculateRectangles()
            mRectangle = Rectangle.Empty
            Dim row As Xceed.Grid.CellRow = mFirstCell.ParentRow
            Dim grid As Xceed.Grid.DetailGrid = row.ParentGrid
            If grid Is Nothing Then Exit Sub
            Dim firstRow As Integer = grid.DataRows.IndexOf(CType(row, Xceed.Grid.DataRow))
            Dim firstColumn As Integer = mFirstCell.ParentColumn.Index
            For r As Integer = firstRow To Math.Min(firstRow + mRowCount, grid.DataRows.Count) - 1
                For c As Integer = firstColumn To Math.Min(firstColumn + mColumnCount, grid.Columns.Count) - 1
                    ' Late bound: the grid control's member that gives a cell's area on screen.
                    Dim cellRect As Rectangle = CType(CObj(grid.DataRows(r).Cells(c)).GetDisplayRectangle(), Rectangle)
                    If cellRect.IsEmpty Then Continue For
                    mRectangle = If(mRectangle.IsEmpty, cellRect, Rectangle.Union(mRectangle, cellRect))
                Next
            Next
        End Sub

        Public Sub Paint(ByVal e As PaintEventArgs)
            If mRectangle.IsEmpty Then Exit Sub
            Using back As New SolidBrush(mBackColor)
                e.Graphics.FillRectangle(back, mRectangle)
            End Using
            Dim font As Font = If(mFirstCell.ParentRow.Font, Control.DefaultFont)
            TextRenderer.DrawText(e.Graphics, mText, font, Rectangle.Inflate(mRectangle, -3, 0), mForeColor,
                                  TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub

    End Class

End Namespace
