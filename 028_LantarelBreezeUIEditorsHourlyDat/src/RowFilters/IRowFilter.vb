#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region ' Option Statements

Namespace Lantarel.Breeze.UI.Editors.HourlyData.RowFilters

    Interface IRowFilter

        ''' <summary>
        ''' Key is read-only, while RowsToHide is settable, so the hidden-row set can be reassigned
        ''' from outside the filter.
        ''' </summary>
        ReadOnly Property Key As String

        ''' <summary>
        ''' Perhaps a row filter no longer refers to the data stored in the HourlyEditor (eg, a
        ''' PCs filter), so it decides which rows to hide and those rows are pushed to all our 
        ''' shadow grids here.
        ''' </summary>
        Property RowsToHide As Xceed.Grid.DataRow()

    End Interface

End Namespace
