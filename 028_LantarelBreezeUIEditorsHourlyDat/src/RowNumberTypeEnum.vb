#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region ' Option Statements

Namespace Lantarel.Breeze.UI.Editors.HourlyData

    ''' <summary>
    ''' Provides options for how an HourlyUnitDataEditor assigns row numbers to each row.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum RowNumberTypeEnum

        ''' <summary>
        ''' Do not assign row numbers at all.
        ''' </summary>
        ''' <remarks></remarks>
        None

        ''' <summary>
        ''' Assign row numbers to the rows based on the 0-based row indexes.
        ''' </summary>
        ''' <remarks></remarks>
        RowIndex

        ''' <summary>
        ''' Assign row numbers to the rows based on the op hours range.
        ''' </summary>
        ''' <remarks></remarks>
        OpHours

    End Enum

End Namespace
